' Shared helpers that drive one parameter-editing row for any host implementing IWADFieldCtl: the
' host owns the child controls and the bound parameter instance, and these methods choose which
' children show, fill them, size them, lock them and answer clicks and keys. SetNodeCommon is the
' entry point; it stores the parameter, sets visibility and wires update events by display type,
' then calls SetValue, which fills the controls and creates the combo box or color field on
' demand, and SetEnabled, which locks everything for read-only parameters. FormatInner relies on
' the visibility chosen there, and btnMoreFH_Click, DispatchKey and ctlLabel_Click all read the
' parameter stored by SetNodeCommon, so that call has to come first.
Option Explicit On

Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.wadconst.GlobalConst.KeyShortCuts
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.WADBackend.WADBackendServices.EnumHelpServiceType
Imports com.sap.bi.et.wad.WADBackend.WADBackendServices

Partial Friend Class WADfieldctlServices


    Partial Friend Interface IWADFieldCtl

        ''' <summary>
        ''' Contract a host control fulfils so the shared helpers can work on it; EctlTSDD and
        ''' EctlColField are also written by SetValue, which creates them only for some display
        ''' types, so both can be Nothing.
        ''' </summary>
        Property EctlColField() As CtlColorField
        Property EctlCheck() As WADctlQSCheckBox
        Property EctlText() As WADctlQSTextBox
        Property EctlTSDD() As WADctlTSDDComboBox
        Property EctlPanel() As Panel
        Property EbtnMoreFH() As Button
        ''' <summary>
        ''' The parameter being edited; SetNodeCommon sets it and every other helper reads it
        ''' without a Nothing check.
        ''' </summary>
        Property mPSParameter() As WADServices.WADcParameterInstance
        ''' <summary>
        ''' Row width and first-column width that FormatInner subtracts from each other to size the
        ''' text box.
        ''' </summary>
        ReadOnly Property EWidth As Integer
        ReadOnly Property EmFirstColWidth As Integer
        ''' <summary>
        ''' Owner window handed to the value-help service in btnMoreFH_Click.
        ''' </summary>
        ReadOnly Property EParentForm As Form

        ''' <summary>
        ''' When True the row only shows the raw value in a disabled text box, and the button opens
        ''' a parameter popup instead of the value help.
        ''' </summary>
        Property mVHSubDialog() As Boolean

        ''' <summary>
        ''' Callbacks subscribed to the child controls' PriorUpdate and PostUpdate events; the ...2
        ''' pair receives a tag object, and SetNodeCommon stores the parameter instance in each
        ''' control's Tag for it. btnMoreFH_Click also calls the ...2 pair directly around the value
        ''' help.
        ''' </summary>
        Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)

    End Interface

    Dim xOff As Integer = 0


    ''' <summary>
    ''' Left offset, in pixels, of the color field that SetValue creates inside the panel.
    ''' </summary>
    Const cColorFieldIndent As Integer = 3
    ''' <summary>
    ''' Text fragments for accessible names and tooltips, each fetched once through WADText when the
    ''' class is first used; SetValue joins them as prefix, label, type text and hint.
    ''' </summary>
    Private Shared cStringParameter As String = wadconst.WADR3Text.WADText("942", "Parameter")


    Private Shared cStringCheckBox As String = wadconst.WADR3Text.WADText("943", "Multivalued CheckBox. Default - True - False. Press space to toggle.")
    Private Shared cStringTextBoxNone As String = wadconst.WADR3Text.WADText("944", "Text Input Field.")
    Private Shared cStringTextBoxNumber As String = wadconst.WADR3Text.WADText("945", "Number Input Field.")
    Private Shared cStringTextBoxDecimalNumber As String = wadconst.WADR3Text.WADText("946", "Decimal Number Input Field.")
    Private Shared cStringTextBoxDefaultValueTogle As String = wadconst.WADR3Text.WADText("947", "Enter Value or press Contol-Space for default value.")
    Private Shared cStringDropDown As String = wadconst.WADR3Text.WADText("948", "Dropdown.")
    Private Shared cStringDynamicDropDown As String = wadconst.WADR3Text.WADText("949", "Dropdown with dynamic value help.")
    Private Shared cStringDropDownPick As String = wadconst.WADR3Text.WADText("950", "Pick one of the offered values.")
    Private Shared cStringColor As String = wadconst.WADR3Text.WADText("951", "Color. Enter Color Value as hex string or color name.")

    ''' <summary>
    ''' Places a newly created combo box at a small negative offset in the panel and gives it tab
    ''' index 9, the same as the color field, then selects the first character of the text box.
    ''' </summary>
    Private Shared Sub AddCtlTSDD(ByVal E As IWADFieldCtl)
        CType(E.EctlTSDD, Control).Location = New Point(-2, -3)
        CType(E.EctlTSDD, Control).TabIndex = 9
        CType(E.EctlText, TextBoxBase).Select(0, 1)
    End Sub

    ''' <summary>
    ''' Binds the parameter to the host and configures the row; the sub-dialog branch ignores the
    ''' display type entirely. Handlers are added on every call and nothing here removes them.
    ''' </summary>
    Friend Shared Sub SetNodeCommon(ByVal E As IWADFieldCtl, ByVal iel As WADServices.WADcParameterInstance)
        E.mPSParameter = iel
        If E.mVHSubDialog = True Then
            ' Sub-dialog mode: the text box is display only, and its Tag carries the parameter
            ' instance that btnMoreFH_Click later reads back to open the popup.
            CType(E.EctlText, Control).Visible = True

            CType(E.EctlText, Control).Tag = iel
            CType(E.EctlText, Control).Enabled = False
            ' Only a positive MaxLength is copied; zero or less leaves the text box limit as it
            ' was. The same guard repeats in the branches below.
            If E.mPSParameter.MaxLength > 0 Then
                CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
            End If
            E.EctlCheck.Visible = False
            E.EbtnMoreFH.Visible = True
        Else
            ' Each branch decides which of text box, check box and button shows; Text, TSSDD and
            ' Color hide the text box because SetValue builds a combo box or color field for them
            ' instead.
            Select Case E.mPSParameter.MDParam.DisplayType
                ' Boolean rows use only the check box, which gets the tag and the update handlers
                ' in place of the text box.
                Case WADServices.WADcMDParam.ENUMTypeName.Boolean
                    CType(E.EctlText, Control).Visible = False
                    E.EbtnMoreFH.Visible = False
                    E.EctlCheck.Visible = True
                    E.EctlCheck.Tag = iel 'wichtig für die Parameterübergabe in preUpdate!
                    AddHandler E.EctlCheck.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlCheck.PostUpdate, AddressOf E.EchoPostUpdate2
                ' Number and DECi4 differ only in the restriction mode; SetValue labels DECi4 as a
                ' decimal number field and sets the same modes again after Init.
                Case WADServices.WADcMDParam.ENUMTypeName.Number
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel

                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2

                    E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NumEntry
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = False
                Case WADServices.WADcMDParam.ENUMTypeName.DECi4
                    CType(E.EctlText, Control).Visible = True

                    CType(E.EctlText, Control).Tag = iel

                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2

                    E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NumEntryKomma
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = False
                ' Of the plain text types, String, Int2 and DECt show the value-help button while
                ' Curr, Range and DECi2 hide it.
                Case WADServices.WADcMDParam.ENUMTypeName.String
                    CType(E.EctlText, Control).Visible = True

                    CType(E.EctlText, Control).Tag = iel

                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2

                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = True

                Case WADServices.WADcMDParam.ENUMTypeName.Curr
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel

                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = False

                Case WADServices.WADcMDParam.ENUMTypeName.Range
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel
                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = False
                Case WADServices.WADcMDParam.ENUMTypeName.DECi2
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel
                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = False
                Case WADServices.WADcMDParam.ENUMTypeName.Int2
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel
                    ' Int2 and DECt set Enabled to True explicitly; SetEnabled turns it off again
                    ' only for read-only parameters.
                    CType(E.EctlText, Control).Enabled = True 'bis auf weiteres
                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = True
                Case WADServices.WADcMDParam.ENUMTypeName.DECt
                    CType(E.EctlText, Control).Tag = iel
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Enabled = True 'bis auf weiteres
                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = True
                ' The dtl text box is disabled and only the button stays usable; the text box also
                ' takes over the parameter's IndeterminedText.
                Case WADServices.WADcMDParam.ENUMTypeName.dtl

                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel
                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    CType(E.EctlText, Control).Enabled = False 'bis auf weiteres

                    E.EctlCheck.Visible = False
                    E.EbtnMoreFH.Visible = True
                    E.EctlText.IndeterminedText = E.mPSParameter.IndeterminedText

                    E.EbtnMoreFH.Visible = True
                Case WADServices.WADcMDParam.ENUMTypeName.Value
                    CType(E.EctlText, Control).Visible = True
                    CType(E.EctlText, Control).Tag = iel
                    AddHandler E.EctlText.PriorUpdate, AddressOf E.EchoPriorUpdate2
                    AddHandler E.EctlText.PostUpdate, AddressOf E.EchoPostUpdate2
                    If E.mPSParameter.MaxLength > 0 Then

                        CType(E.EctlText, TextBoxBase).MaxLength = E.mPSParameter.MaxLength
                    End If
                    E.EctlCheck.Visible = False

                    ' The button appears only when F4TYPE is neither Nothing nor empty, so a Value
                    ' parameter without a value-help type gets no button.
                    If E.mPSParameter.MDParam.F4TYPE IsNot Nothing AndAlso Not E.mPSParameter.MDParam.F4TYPE.Equals(String.Empty) Then
                        E.EbtnMoreFH.Visible = True
                    Else
                        E.EbtnMoreFH.Visible = False
                    End If
                Case WADServices.WADcMDParam.ENUMTypeName.Text
                    CType(E.EctlText, Control).Visible = False
                    E.EbtnMoreFH.Visible = False
                    E.EctlCheck.Visible = False

                ' TSSDD keeps the button visible for the value help while the combo box created in
                ' SetValue holds the value.
                Case WADServices.WADcMDParam.ENUMTypeName.TSSDD
                    CType(E.EctlText, Control).Visible = False
                    E.EbtnMoreFH.Visible = True
                    E.EctlCheck.Visible = False

                Case WADServices.WADcMDParam.ENUMTypeName.Color
                    CType(E.EctlText, Control).Visible = False
                    E.EbtnMoreFH.Visible = False
                    E.EctlCheck.Visible = False
                ' An unrecognised type leaves visibility unchanged, logs, and still goes on to
                ' SetValue and SetEnabled.
                Case Else
                    Log.Debug.Fail("Unknown Displaytype! ", "")
                    Log.Push("Unknown Displaytype for Parameter " & iel.DEBUGSTRING & " : " & E.mPSParameter.MDParam.DisplayType.ToString)

            End Select
        End If

        ' SetValue must come first: it creates the combo box or color field, and SetEnabled then
        ' locks those new controls too when the parameter is read-only.
        SetValue(E)
        SetEnabled(E)
    End Sub
    ''' <summary>
    ''' Sizes the inputs from the host widths; run it after SetNodeCommon because the text box and
    ''' combo box widths depend on the button's visibility. With EWidth 200, first column 80 and a
    ''' 20-pixel button: visible gives 200 - 80 - 5 - 20 = 95, hidden gives 200 - 80 + 2 = 122; with
    ''' EWidth 90 the visible case would be -15 and Math.Max makes it 0.
    ''' </summary>
    Friend Shared Sub FormatInner(ByVal E As IWADFieldCtl)
        If E.EbtnMoreFH.Visible Then
            CType(E.EctlText, Control).Width = Math.Max(0, E.EWidth - E.EmFirstColWidth - 5 - E.EbtnMoreFH.Width)
        Else
            CType(E.EctlText, Control).Width = E.EWidth - E.EmFirstColWidth + 2
        End If

        ' The check box width follows the panel width, not EWidth.
        E.EctlCheck.Width = E.EctlPanel.Width + 3

        ' With a 120-pixel panel and a visible 20-pixel button the combo box gets 120 + 3 - 20 =
        ' 103; IIf returns Object, hence the CInt.
        If Not E.EctlTSDD Is Nothing Then
            CType(E.EctlTSDD, Control).Width = E.EctlPanel.Width + 3 + CInt(IIf(E.EbtnMoreFH.Visible, -E.EbtnMoreFH.Width, 0))
        End If
        If Not E.EctlColField Is Nothing Then
            CType(E.EctlColField, Control).Width = E.EctlPanel.Width - 2
        End If

    End Sub

    ''' <summary>
    ''' Acts only for read-only parameters: it disables the button if visible and each existing text
    ''' box, check box, combo box and color field, painting them in the read-only color. For
    ''' editable parameters nothing changes, so controls disabled earlier, such as the dtl text box,
    ''' stay disabled.
    ''' </summary>
    Friend Shared Sub SetEnabled(ByVal E As IWADFieldCtl)
        Dim [readonly] As Boolean = E.mPSParameter.IsReadOnly
        If [readonly] Then
            If E.EbtnMoreFH.Visible Then E.EbtnMoreFH.Enabled = Not [readonly]
            If Not (E.EctlText Is Nothing) Then
                CType(E.EctlText, Control).Enabled = Not [readonly]
                If [readonly] Then CType(E.EctlText, TextBoxBase).BackColor = wadservices.WADPropertyGridColors.cBGColorReadonly
            End If
            If Not (E.EctlCheck Is Nothing) Then
                E.EctlCheck.Enabled = Not [readonly]
                If [readonly] Then E.EctlCheck.BackColor = wadservices.WADPropertyGridColors.cBGColorReadonly
            End If
            If Not [readonly] Then E.EctlCheck.BackColor = wadservices.WADPropertyGridColors.cBGColorReadonly

            If Not (E.EctlTSDD Is Nothing) Then
                CType(E.EctlTSDD, Control).Enabled = Not [readonly]
                If [readonly] Then E.EctlTSDD.BackColor = WADPropertyGridColors.cBGColorReadonly

            End If
            ' Also reapplies the color field width that FormatInner uses.
            If Not E.EctlColField Is Nothing Then
                E.EctlColField.Enabled = Not [readonly]
                If [readonly] Then E.EctlColField.BackColor = wadservices.WADPropertyGridColors.cBGColorReadonly
                CType(E.EctlColField, Control).Width = E.EctlPanel.Width - 2

            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows the parameter state by font and back color; IsNotSet is tested before IsDifferent, so
    ''' a parameter reporting both is styled as not set.
    ''' </summary>
    Friend Shared Sub SetBCFont(ByVal iControl As Control, ByVal iPSPar As WADServices.WADcParameterInstance)


        If iPSPar.IsNotSet Then
            iControl.Font = wadservices.WADPropertyGridColors.cFontNotSet
            iControl.BackColor = wadservices.WADPropertyGridColors.cBGColorNotSet
        ElseIf iPSPar.IsDifferent Then
            iControl.Font = wadservices.WADPropertyGridColors.cFontDifferent
            iControl.BackColor = wadservices.WADPropertyGridColors.cBGColorDifferent
        Else
            iControl.Font = wadservices.WADPropertyGridColors.cFontSame
            iControl.BackColor = wadservices.WADPropertyGridColors.cBGColorSame
        End If

    End Sub

    ''' <summary>
    ''' Same state order as SetBCFont but changes only the font and leaves the back color alone.
    ''' </summary>
    Friend Shared Sub SetFont(ByVal iControl As Control, ByVal iPSPar As WADServices.WADcParameterInstance)


        If iPSPar.IsNotSet Then
            iControl.Font = wadservices.WADPropertyGridColors.cFontNotSet

        ElseIf iPSPar.IsDifferent Then
            iControl.Font = wadservices.WADPropertyGridColors.cFontDifferent

        Else
            iControl.Font = wadservices.WADPropertyGridColors.cFontSame
        End If

    End Sub



    ''' <summary>
    ''' Case-sensitive: True.ToString yields True, so True, true and X count as set, and anything
    ''' else, including the empty string, TRUE or x, returns False.
    ''' </summary>
    Private Shared Function IsTrue(ByVal iText As String) As Boolean
        Return iText = True.ToString OrElse iText = "X" OrElse iText = "true" '#104237
    End Function

    ''' <summary>
    ''' Fills the controls from the parameter by display type and creates the combo box or color
    ''' field those types need; it runs at the end of SetNodeCommon and again after each dialog in
    ''' btnMoreFH_Click.
    ''' </summary>
    Private Shared Sub SetValue(ByVal E As IWADFieldCtl)

        ' Only the text box is checked for disposal, and a disposed one skips the whole refresh,
        ' even for types that show another control.
        If Not (CType(E.EctlText, Control).IsDisposed) Then

            ' The not-set, different or same styling goes on the text box for every type,
            ' including those where it is hidden.
            SetBCFont(E.EctlText, E.mPSParameter)

            If E.mVHSubDialog = True Then
                E.EctlText.Text = E.mPSParameter.Value
                CType(E.EctlText, Control).Enabled = False
            Else


                Select Case E.mPSParameter.MDParam.DisplayType
                    Case WADServices.WADcMDParam.ENUMTypeName.Number
                        ' Number, String, DECi4 and dtl fill the text box through Init; the other
                        ' text types set IndeterminedText, Text and Indetermined one by one.
                        E.EctlText.Init(E.mPSParameter)
                        E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NumEntry

                        ' Accessible name example: with label Width it reads the prefix, a space,
                        ' Width, a period and space, then the number type text and the hint,
                        ' separated by a space; the tooltip shows the value description.
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxNumber, " ", cStringTextBoxDefaultValueTogle)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))

                    Case WADServices.WADcMDParam.ENUMTypeName.Boolean
                        ' Checked reflects the current value and OrgChecked the previous one, both
                        ' through IsTrue; Indetermined marks an unset parameter, and all three are
                        ' set before the check box's own SetValue is called.
                        E.EctlCheck.Checked = IsTrue(E.mPSParameter.Value)
                        E.EctlCheck.OrgChecked = IsTrue(E.mPSParameter.PrevValue)

                        E.EctlCheck.Indetermined = E.mPSParameter.IsNotSet

                        E.EctlCheck.SetValue()

                        E.EctlCheck.AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ".", cStringCheckBox)
                        PSParameterSet.ctlTooltip.SetToolTip(E.EctlCheck, E.mPSParameter.ValueDescription(False))
                    Case WADServices.WADcMDParam.ENUMTypeName.String
                        E.EctlText.Init(E.mPSParameter)

                        E.EctlText.Indetermined = E.mPSParameter.IsNotSet

                        E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.FreeText
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxNone, " ", cStringTextBoxDefaultValueTogle)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))
                    Case WADServices.WADcMDParam.ENUMTypeName.Text
                        ' A new combo box bound to the panel is created on each pass through this
                        ' branch, wired to the host's ...2 callbacks, then positioned by
                        ' AddCtlTSDD.
                        E.EctlTSDD = New WADctlTSDDComboBox(E.mPSParameter, E.EctlPanel)

                        AddHandler E.EctlTSDD.PriorUpdate, AddressOf E.EchoPriorUpdate2

                        AddHandler E.EctlTSDD.PostUpdate, AddressOf E.EchoPostUpdate2

                        E.EctlTSDD.AccessibleNameLocal = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringDropDown, " ", cStringDropDownPick)
                        E.EctlTSDD.AccessibleNameBeginning = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringDropDown, " ", cStringDropDownPick)
                        AddCtlTSDD(E)

                    Case WADServices.WADcMDParam.ENUMTypeName.Color
                        E.EctlCheck.Visible = False
                        CType(E.EctlText, Control).Visible = False
                        ' The color field sits at the indent and top 0 with width panel minus 5
                        ' (115 for a 120-pixel panel) and height 16; anchoring left and right lets
                        ' it stretch with the panel, and it is added to the panel here.
                        E.EctlColField = New CtlColorField(E.mPSParameter, cColorFieldIndent, 0, E.EctlPanel.Width - 5, 16, -1)
                        E.EctlColField.ctlText.AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringColor)
                        PSParameterSet.ctlTooltip.SetToolTip(E.EctlColField.btnMore, cStringColor)
                        ' The color field raises events with IPUCUpdateChangeEventArgs, so it uses
                        ' the EchoPriorUpdate and EchoPostUpdate pair instead of the ...2 pair.
                        AddHandler E.EctlColField.PriorUpdate, AddressOf E.EchoPriorUpdate
                        AddHandler E.EctlColField.PostUpdate, AddressOf E.EchoPostUpdate
                        E.EctlColField.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                        E.EctlColField.TabIndex = 9
                        E.EctlPanel.Controls.Add(E.EctlColField)
                    Case WADServices.WADcMDParam.ENUMTypeName.dtl
                        E.EctlText.Init(E.mPSParameter)
                        CType(E.EctlText, Control).Enabled = False
                        ' dtl gets its own accessible names for the disabled text box and for the
                        ' button that opens the custom dialog.
                        CType(E.EctlText, Control).AccessibleName = wadconst.WADR3Text.WADText("250", "Complex Parameter &1 with custom maintenance Dialog", E.mPSParameter.LabelText)
                        E.EbtnMoreFH.Visible = True
                        E.EbtnMoreFH.AccessibleName = wadconst.WADR3Text.WADText("938", "Open custom dialog", E.mPSParameter.LabelText)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))

                    ' These three types share handling; the CLASS restriction applies only to the
                    ' one parameter name compared here, all others get NotForbiddenChars.
                    Case WADServices.WADcMDParam.ENUMTypeName.Curr, WADServices.WADcMDParam.ENUMTypeName.Int2, WADServices.WADcMDParam.ENUMTypeName.DECi2
                        E.EctlText.IndeterminedText = E.mPSParameter.IndeterminedText
                        E.EctlText.Text = E.mPSParameter.Value
                        E.EctlText.Indetermined = E.mPSParameter.IsNotSet
                        If E.mPSParameter.MDParam.ParamName = "ABAP_CLASS_NAME" Then
                            E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.CLASS
                        Else
                            E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NotForbiddenChars
                        End If
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxNone, " ", cStringTextBoxDefaultValueTogle)
                        E.EbtnMoreFH.AccessibleName = WADR3Text.WADText("952", "Open custom dialog for parameter &1", E.mPSParameter.LabelText)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))
                    Case WADServices.WADcMDParam.ENUMTypeName.TSSDD
                        ' After the value help the existing combo box was already refreshed.
                        If E.EctlTSDD IsNot Nothing Then Exit Sub
                        E.EctlTSDD = New WADctlTSDDComboBox(E.mPSParameter, E.EctlPanel)

                        AddHandler E.EctlTSDD.PriorUpdate, AddressOf E.EchoPriorUpdate2

                        AddHandler E.EctlTSDD.PostUpdate, AddressOf E.EchoPostUpdate2

                        E.EctlTSDD.AccessibleNameLocal = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringDropDown, " ", cStringDropDownPick)

                        E.EctlTSDD.AccessibleNameBeginning = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringDropDown, " ", cStringDropDownPick)
                        AddCtlTSDD(E)

                    Case WADServices.WADcMDParam.ENUMTypeName.DECi4
                        E.EctlText.Init(E.mPSParameter)

                        E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NumEntryKomma
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxDecimalNumber, " ", cStringTextBoxDefaultValueTogle)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))

                    Case WADServices.WADcMDParam.ENUMTypeName.DECt
                        E.EctlText.IndeterminedText = E.mPSParameter.IndeterminedText
                        E.EctlText.Text = E.mPSParameter.Value
                        E.EctlText.Indetermined = E.mPSParameter.IsNotSet
                        E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NotForbiddenChars
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxNone, " ", cStringTextBoxDefaultValueTogle)
                        E.EbtnMoreFH.AccessibleName = WADR3Text.WADText("952", "Open custom dialog for parameter &1", E.mPSParameter.LabelText)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))
                    ' Range differs from DECt only in its restriction mode,
                    ' NotForbiddenRangeChars.
                    Case WADServices.WADcMDParam.ENUMTypeName.Range

                        E.EctlText.IndeterminedText = E.mPSParameter.IndeterminedText
                        E.EctlText.Text = E.mPSParameter.Value
                        E.EctlText.Indetermined = E.mPSParameter.IsNotSet
                        E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.NotForbiddenRangeChars
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxNone, " ", cStringTextBoxDefaultValueTogle)
                        E.EbtnMoreFH.AccessibleName = WADR3Text.WADText("952", "Open custom dialog for parameter &1", E.mPSParameter.LabelText)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))
                    ' Value takes free text, like String, but is filled field by field instead of
                    ' through Init.
                    Case WADServices.WADcMDParam.ENUMTypeName.Value
                        E.EctlText.IndeterminedText = E.mPSParameter.IndeterminedText
                        E.EctlText.Text = E.mPSParameter.Value
                        E.EctlText.Indetermined = E.mPSParameter.IsNotSet
                        E.EctlText.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.FreeText
                        CType(E.EctlText, Control).AccessibleName = String.Concat(cStringParameter, " ", E.mPSParameter.LabelText, ". ", cStringTextBoxNone, " ", cStringTextBoxDefaultValueTogle)
                        E.EbtnMoreFH.AccessibleName = WADR3Text.WADText("952", "Open custom dialog for parameter &1", E.mPSParameter.LabelText)
                        PSParameterSet.ctlTooltip.SetToolTip(CType(E.EctlText, Control), E.mPSParameter.ValueDescription(False))
                    ' An unknown type logs its numeric value and leaves the controls as they are.
                    Case Else
                        Log.Debug.Fail("Unknown paramtertype", "")
                        Log.Push("$ unknown paramtertype  " & E.mPSParameter.DEBUGSTRING & " " & CType(E.mPSParameter.MDParam.DisplayType, Integer))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the row's button: in sub-dialog mode it opens a parameter popup, otherwise the value
    ''' help; any exception is logged and not passed on.
    ''' </summary>
    Friend Shared Sub btnMoreFH_Click(ByVal e As IWADFieldCtl, ByVal sender As Object, ByVal eX As EventArgs)


        Try
            ' The popup edits the parameter taken back from the text box Tag set in
            ' SetNodeCommon's sub-dialog branch; popup PriorUpdate events reach the host only
            ' while the modal dialog is open.
            If e.mVHSubDialog Then
                Dim mPop As New WADdlgParameterPopup
                mPop.SetNode(CType(CType(e.EctlText, Control).Tag, WADServices.WADcParameterInstance), True)

                AddHandler mPop.PriorUpdate, AddressOf e.EchoPriorUpdate


                'Das ist ein Sonderfall. Ich muss den Parameter aus dem Subnode 

                wadconst.WADDialogStarter.ShowDialog(mPop, Nothing, Nothing, Nothing)

                ' After the dialog returns, the handler is removed and the popup detached and
                ' disposed before the row is refreshed; Exit Sub keeps the value help below from
                ' running.
                RemoveHandler mPop.PriorUpdate, AddressOf e.EchoPriorUpdate

                mPop.DetachNode()

                mPop.Dispose()
                SetValue(e)
                Exit Sub

            End If

            Dim mF4Service As com.sap.bi.et.common.F4Service.IF_F4StandardInterfaces.F4DialogReturnValuesService

            ' If no service is registered for this key the click only logs, and no update
            ' callbacks are echoed.
            mF4Service = CType(com.sap.bi.et.common.F4Service.F4DefaultServiceProvider.DefInstance.ObtainF4Service("F4:PARAM",
            Nothing), com.sap.bi.et.common.F4Service.IF_F4StandardInterfaces.F4DialogReturnValuesService)

            If mF4Service Is Nothing Then
                Log.Push("Value Help 'PARAM' not found !")
                Exit Sub
            End If


            ' The host is told before the value help opens and after it closes, whether or not a
            ' value came back; if Invoke throws, the Catch logs and the after-callback is skipped.
            e.EchoPriorUpdate2(e, e.mPSParameter)

            ' A non-Nothing result means a value was returned: the combo box reloads its data, the
            ' host refreshes itself and SetValue refills the row. The cast requires the host to
            ' also implement IWADParameterUC; otherwise the InvalidCastException ends up in the
            ' Catch.
            If Not mF4Service.Invoke(New Object() {"F4:PARAMINSTANCE", e.mPSParameter, e.mPSParameter, Nothing}, e.EParentForm) Is Nothing Then  ' Returnwert
                If Not e.EctlTSDD Is Nothing Then e.EctlTSDD.RefreshDTS()

                CType(e, IWADParameterUC).RefreshControl()
                SetValue(e)
            End If

            e.EchoPostUpdate2(e, e.mPSParameter)
        Catch exc As Exception
            Log.Trace.Exception(exc, Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Handles four help and mode shortcuts in fixed order; each acts only if the event is not yet
    ''' handled and then marks it handled, so an already handled event does nothing and one key
    ''' press triggers at most one action.
    ''' </summary>
    Friend Shared Sub DispatchKey(ByVal e As IWADFieldCtl, ByVal ev As System.Windows.Forms.KeyEventArgs)
        If cHelpBIParameters.isKey(ev) Then
            If Not ev.Handled Then
                ' Parameter help opens by parameter name; the item help below uses the type
                ' attribute of the parameter's context node instead.
                WADBackend.WADBackendServices.LaunchBIDocu(e.mPSParameter.ParamName, docuParameter)
                ev.Handled = True
            End If
        End If

        If cHelpBIItems.isKey(ev) Then
            If Not ev.Handled Then
                WADBackend.WADBackendServices.LaunchBIDocu(e.mPSParameter.ContextNode.GetAttribute("type"), EnumHelpServiceType.docuComponent)
                ev.Handled = True
            End If
        End If

        If cToggleExpertMode.isKey(ev) Then
            If Not ev.Handled Then
                WADconst.PubSettings.AppSettings.ToggleExpertMode()
                ev.Handled = True
            End If
        End If

        If cToggleDisplayMode.isKey(ev) Then
            If Not ev.Handled Then
                PubSettings.AppSettings.ToggleTechNameMode()
                ev.Handled = True
            End If

        End If

    End Sub

    'TASK #106955
    Friend Shared Sub ctlLabel_Click(ByVal e As IWADFieldCtl, ByVal sender As Object, ByVal eargs As EventArgs)
        ' Moves focus from the label to the first usable input: the combo box whenever it exists,
        ' then an enabled visible color field or check box, then a visible text box even if
        ' disabled, then an enabled visible button, falling back to the text box.
        If Not e.EctlTSDD Is Nothing Then
            CType(e.EctlTSDD, Control).Focus()
        ElseIf Not e.EctlColField Is Nothing AndAlso e.EctlColField.Visible AndAlso e.EctlColField.Enabled Then
            e.EctlColField.Focus()
        ElseIf e.EctlCheck.Visible AndAlso e.EctlCheck.Enabled Then
            e.EctlCheck.Focus()
        ElseIf CType(e.EctlText, Control).Visible Then
            CType(e.EctlText, Control).Focus()
        ElseIf e.EbtnMoreFH.Visible AndAlso e.EbtnMoreFH.Enabled Then
            e.EbtnMoreFH.Focus()
        Else
            CType(e.EctlText, Control).Focus()
        End If
    End Sub


End Class
'eof
