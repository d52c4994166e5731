''' <summary>
''' Presents one parameter instance's value as a drop-down list. Until the user enters or opens the
''' control, it shows a one-row placeholder list; it then loads the full key/value list from
''' WADF4HelpProvider.getDtv and reselects the parameter's value in it. Every programmatic selection
''' or text change saves, sets and restores mInitializing, so the TextChanged and
''' SelectedIndexChanged handlers ignore it, except that SelectedIndexChanged then takes the current
''' key as the baseline OrgKey. User changes whose key differs from OrgKey are recoloured by
''' SetValue and written back by RecordChange, which raises PriorUpdate and PostUpdate around the
''' write. The keys "%NV%" and "%NM%" mark an indeterminate value with their own colours and row.
''' </summary>
Public Class WADctlTSDDListBox
    Inherits System.Windows.Forms.ComboBox

    ''' <summary>
    ''' When False, SetValue and SetValueColor leave the background, font and normal foreground
    ''' alone; only the warning foreground is still applied.
    ''' </summary>
    Friend ChangeBCFont As Boolean = True
    ''' <summary>
    ''' Text that a double-click restores when it switches the control out of the indeterminate
    ''' state.
    ''' </summary>
    Friend OrgText As String = Global.com.sap.bi.et.wad.wadconst.WADR3Text.cDEFAULT
    ''' <summary>
    ''' Baseline key against which every change is compared; RecordChange only acts when KeyText
    ''' differs from it, then moves it to the new key.
    ''' </summary>
    Friend OrgKey As String = "%NV%"
    Private oOrgChecked As Boolean
    ''' <summary>
    ''' True once the full list from getDtv is bound; until then DataSource holds only the one-row
    ''' placeholder and IsKey accepts any key.
    ''' </summary>
    Private mDTVInitialized As Boolean = False
    ''' <summary>
    ''' Set for the duration of the parameterless InitializeDTV so that OnDropDown waits instead of
    ''' starting a second load.
    ''' </summary>
    Private mActualizingRightNow As Boolean
    Private mDisplayMember As String
    ''' <summary>
    ''' Assigned only at the end of the constructor, so during construction InitializeDTV cannot see
    ''' the volatile flag.
    ''' </summary>
    Private mPSParameter As Global.com.sap.bi.et.wad.WADServices.WADcParameterInstance

    '----------- changeable portion
    '' changeable portion refers to the values that can be changed

    Public WriteOnly Property Node() As com.sap.bi.et.wad.WADServices.WADcParameterInstance
        Set(ByVal Value As com.sap.bi.et.wad.WADServices.WADcParameterInstance)
            ' Tag keeps the parameter for the parameterless InitializeDTV and
            ' SetValueFromNodeAgain; binding the placeholder list forces a real load on the next
            ' enter or drop-down.
            Me.Tag = Value
            mDTVInitialized = False
            BeginUpdate()
            Dim oStored As Boolean = mInitializing
            mInitializing = True
            ' The assignment is guarded because binding a new DataSource can change the selection
            ' and fire the change handlers.
            DataSource = GetDefaultTrivialDTV(Value)
            mInitializing = oStored
            EndUpdate()
        End Set
    End Property

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        ' Loads on every enter, not only the first, although the overload skips the work when the
        ' list is already bound and the parameter is not volatile.
        InitializeDTV()
    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
        MyBase.OnDropDown(e)
        ' Polls every 20 ms until a running InitializeDTV clears the flag, then loads only if
        ' nothing has loaded yet.
        While mActualizingRightNow
            System.Threading.Thread.Sleep(20)
        End While
        If mDTVInitialized = False Then
            InitializeDTV()
        End If

    End Sub

    Public Sub InitializeDTV()
        ' The Finally block clears this flag and restores mInitializing even when the load throws;
        ' mDTVInitialized is then left as the failed call set it.
        mActualizingRightNow = True
        Dim oStored As Boolean = mInitializing
        Try
            InitializeDTV(CType(Me.Tag, com.sap.bi.et.wad.WADServices.WADcParameterInstance))
            mDTVInitialized = True
        Finally
            mInitializing = oStored
            mActualizingRightNow = False
        End Try
    End Sub

    Public Sub InitializeDTV(ByVal iValue As com.sap.bi.et.wad.WADServices.WADcParameterInstance)

        ' A volatile parameter forces a reload each time this is called, so its list is never
        ' reused.
        If mPSParameter Is Nothing = False Then
            If mPSParameter.MDParam.isVolatile Then mDTVInitialized = False
        End If

        If mDTVInitialized = False Then
            Dim dtvStored As WADServices.WADKeyValueSet
            Dim oStored As Boolean = mInitializing
            mInitializing = True
            ' The fetch and the binding each save and restore mInitializing, so any nested handler
            ' stays inert and the outer state comes back unchanged.
            dtvStored = WADServices.WADF4HelpProvider.getDtv(iValue)
            mInitializing = oStored
            BeginUpdate()
            oStored = mInitializing
            mInitializing = True
            DataSource = dtvStored
            mDTVInitialized = True
            EndUpdate()
            ' Reselects the node's value inside the newly bound list, because the old selection
            ' referred to a row of the previous list.
            SetValueFromNode(iValue)
            mInitializing = oStored
        End If
    End Sub

    ''' <summary>
    ''' If the DD list box is instantiated - show the value in the DD List
    ''' If it is a non artificial start up value - KeyText = Text
    ''' </summary>
    Public ReadOnly Property KeyText() As String
        Get
            ' Selected rows yield their key rather than their display text; with no selection the
            ' raw displayed text serves as the key.
            If Not SelectedItem Is Nothing Then
                Return GetCurrentDataRow.KeyValue
            Else
                Return MyBase.Text
            End If
        End Get
    End Property
    ''' <summary>
    ''' Shadows ComboBox.Text: reading it reports "%NV%" while indeterminate, and writing "%NV%"
    ''' only sets the indeterminate flag without changing what is displayed.
    ''' </summary>
    Public Overloads Property Text() As String
        Get
            If oIndetermined Then
                Return "%NV%"
            Else
                Return MyBase.Text
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "%NV%" Then
                oIndetermined = True
            Else
                Dim oStored As Boolean = mInitializing
                mInitializing = True
                MyBase.Text = Value
                mInitializing = oStored
            End If
        End Set
    End Property

    Public Sub New(ByVal ips As com.sap.bi.et.wad.WADServices.WADcParameterInstance,
                   ByVal ictl As System.Windows.Forms.Control)
        ' mInitializing stays True until the initial value is placed, so none of the setup below
        ' is recorded as a user change.
        MyBase.New()
        mInitializing = True
        Me.Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Right Or Windows.Forms.AnchorStyles.Top
        Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Font = New System.Drawing.Font(WADConst.GlobalConst.Fonts.EnhancedFontFamily, 8.25!,
                                          System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.BackColor = System.Drawing.Color.Turquoise
        Me.Location = New System.Drawing.Point(-2, -3)
        Me.Name = "ctlTSDDListBox" & ips.ParamName & "_" & ips.getUniqueTreePosition
        Me.Size = New System.Drawing.Size(109, 20)
        Me.TabIndex = 9
        If Not ictl Is Nothing Then
            ictl.Controls.Add(Me)
        End If
        ' OrgKey is set before binding and again at the end, because guarded SelectedIndexChanged
        ' events during setup overwrite it with whatever key is momentarily selected.
        OrgKey = ips.Value
        Node = ips
        If ips.IsNotSet Then
            SetDefaultItem()
        Else
            SetInitialValue(ips.Value, ips.ValueText)
        End If
        mInitializing = False
        ' Runs with mInitializing False, so the colours reflect the final state; the selection it
        ' makes still sets the baseline only through the handler.
        SetValue()
        mPSParameter = ips
        ' Node may have rewritten ips.Value ("??" becomes "%NV%", and a mandatory "%NV%" becomes
        ' "%NM%"), so the baseline is the normalised value.
        OrgKey = ips.Value

    End Sub

    Private Function SetKey(ByVal iKey As String) As Boolean
        If DataSource Is Nothing Then
            Dim oStored As Boolean = mInitializing
            mInitializing = True
            ' Without a list the key is shown as text, through the shadowing Text property; a key
            ' of "%NV%" therefore only sets the indeterminate flag.
            Text = iKey
            mInitializing = oStored
            Return False
        Else
            Dim i As Int32 = 0
            Dim ikv As WADServices.WADKeyValue
            For Each ikv In CType(DataSource, IList)
                If ikv.KeyValue = iKey Then
                    Dim oStored As Boolean = mInitializing
                    mInitializing = True
                    ' The matching index is kept so OnCreateControl can reapply it once the window
                    ' handle exists; with duplicate keys the first match wins.
                    mSafeInitialIndex = i
                    SelectedItem = ikv
                    MyBase.Text = ikv.Text
                    mInitializing = oStored
                    Return True
                End If
                i += 1
            Next
            Return False
        End If
    End Function

    'V2700 Fixing Bug 235 - Adding Artificial keys to DTV
    Private Function IsKey(ByVal iKey As String) As Boolean
        ' Before the full list is loaded every key counts as valid, so a freshly entered value is
        ' not shown in the warning colour.
        If mDTVInitialized = False Then
            Return True 'V2700 Fixing Bug 198 - So that warning color is not applied (Foreground:red) to new Filter value
        End If
        For Each ikv As WADServices.WADKeyValue In CType(DataSource, IList)
            If ikv.KeyValue = iKey Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub SetInitialValue(ByVal iKey As String, ByVal iText As String)
        ' A key absent from the list is still displayed as raw text, and the tooltip shows it with
        ' its description, for example "A1 (Alpha)".
        If SetKey(iKey) = False Then
            Dim oStored As Boolean = mInitializing
            mInitializing = True
            MyBase.Text = iKey
            mInitializing = oStored
            com.sap.bi.et.wad.WADServices.PSParameterSet.ctlTooltip.SetToolTip(Me, iKey & " (" & iText & ")")
        End If
        SetValue()
    End Sub

    Friend mInitializing As Boolean = True
    Private mSafeInitialIndex As Int32 = -1
    Private oIndetermined As Boolean
    Public Property Indetermined() As Boolean
        Get
            Return oIndetermined
        End Get
        Set(ByVal Value As Boolean)
            oIndetermined = Value
            ' Setting the flag selects the first row only outside initialisation; clearing it
            ' changes nothing visible.
            If mInitializing = False Then
                If oIndetermined Then
                    SetDefaultItem()
                End If
            End If
        End Set
    End Property

    Private ReadOnly Property IsArtificial() As Boolean
        Get
            ' Only a selected row can be artificial; with no selection the answer is False.
            If SelectedItem Is Nothing Then
                Return False
            Else
                If GetCurrentDataRow().mArtificial Then Return True
            End If
            Return False
        End Get
    End Property

    Private Function GetCurrentDataRow() As WADServices.WADKeyValue
        Return SelectedItem
    End Function

    Private Sub SetValue()

        ' Both "%NV%" and "%NM%" count as indeterminate; "%NM%" gets the mandatory colours and
        ' "%NV%" the not-set colours.
        oIndetermined = (KeyText = "%NV%") OrElse (KeyText = "%NM%")
        If oIndetermined Then
            If ChangeBCFont = True Then
                If KeyText = "%NM%" Then
                    BackColor = WADServices.WADPropertyGridColors.cBGColorMandatory
                    Font = WADServices.WADPropertyGridColors.cFontMandatory
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorMandatory
                Else
                    BackColor = WADServices.WADPropertyGridColors.cBGColorNotSet
                    Font = WADServices.WADPropertyGridColors.cFontNotSet
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorNotSet
                End If
                Dim oStored As Boolean = mInitializing
                mInitializing = True
                Dim idesc As Global.com.sap.bi.et.common.BExControls.BExBCTwoColumnDD.IBExCBItemKeyText
                ' Prefers the "%NV%" row; if the list has none, the first row is selected instead.
                idesc = com.sap.bi.et.wad.WADServices.WADKeyValueSet.GetValueKey(CType(DataSource, System.Collections.IList), "%NV%")
                If idesc Is Nothing Then
                    SelectedItem = CType(DataSource, System.Collections.IList).Item(0)
                Else
                    SelectedItem = idesc
                End If
                mInitializing = oStored
                ' The early return fires only when ChangeBCFont is True; otherwise the
                ' indeterminate case ends with no recolouring and no reselection.
                Return
            End If
        Else

            If ChangeBCFont = True Then

                ' Colours show whether the current key differs from the baseline, for example
                ' OrgKey "A" with KeyText "B" gives the different colours.
                If OrgKey <> KeyText Then
                    BackColor = WADServices.WADPropertyGridColors.cBGColorDifferent
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorDifferent
                    Font = WADServices.WADPropertyGridColors.cFontDifferent
                Else
                    BackColor = WADServices.WADPropertyGridColors.cBGColorSame
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorSame
                    Font = WADServices.WADPropertyGridColors.cFontSame
                End If
            End If

            ' Artificial rows and keys missing from a loaded list override the foreground set just
            ' above with the warning colour.
            If IsArtificial Or Not IsKey(KeyText) Then
                ForeColor = WADServices.WADPropertyGridColors.cFGColorWarning
            End If

            ' Reselects the row whose key equals KeyText; this assignment is not guarded, so it
            ' can fire SelectedIndexChanged.
            SelectedItem = com.sap.bi.et.wad.WADServices.WADKeyValueSet.GetValueKey(CType(DataSource, System.Collections.IList), KeyText)
        End If

    End Sub

    Private Sub SetValueColor()
        ' Applies the same colouring as SetValue but never touches the selection, which lets
        ' SetDefaultItem call it without reselecting.
        oIndetermined = (KeyText = "%NV%") OrElse (KeyText = "%NM%")
        If oIndetermined Then
            If ChangeBCFont = True Then
                If KeyText = "%NM%" Then
                    BackColor = WADServices.WADPropertyGridColors.cBGColorMandatory
                    Font = WADServices.WADPropertyGridColors.cFontMandatory
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorMandatory
                Else
                    BackColor = WADServices.WADPropertyGridColors.cBGColorNotSet
                    Font = WADServices.WADPropertyGridColors.cFontNotSet
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorNotSet
                End If
                Return
            End If
        Else

            If ChangeBCFont = True Then

                If OrgKey <> KeyText Then
                    BackColor = WADServices.WADPropertyGridColors.cBGColorDifferent
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorDifferent
                    Font = WADServices.WADPropertyGridColors.cFontDifferent
                Else
                    BackColor = WADServices.WADPropertyGridColors.cBGColorSame
                    ForeColor = WADServices.WADPropertyGridColors.cFGColorSame
                    Font = WADServices.WADPropertyGridColors.cFontSame
                End If

            End If

            If IsArtificial Or Not IsKey(KeyText) Then
                ForeColor = WADServices.WADPropertyGridColors.cFGColorWarning
            End If
        End If
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        ' Toggles the indeterminate state: leaving it restores OrgText, entering it selects the
        ' first row; the result is then written to the Tag node.
        If oIndetermined Then
            oIndetermined = False
            Text = OrgText
        Else
            oIndetermined = True
            SetDefaultItem()
        End If
        SetValue()
        ' Me.Text here is the shadowing property, so "%NV%" is written while indeterminate.
        com.sap.bi.et.wad.WADServices.PSParameterSet.SetTagNode(Me, Me.Text, oIndetermined)
    End Sub

    Private Sub SetDefaultItem()
        If DataSource Is Nothing = False Then
            Dim oStored As Boolean = mInitializing
            mInitializing = True
            Try
                ' The first row is the default; exceptions are logged and swallowed, and
                ' mInitializing is restored after the Try because the Catch handles every
                ' exception.
                SelectedItem = CType(DataSource, System.Collections.IList).Item(0)
                If (SelectedItem Is Nothing) = False Then
                    SetValueColor()
                    RefreshItem(0)
                End If
                ' Clears any text highlight left by the selection change.
                Me.Select(0, 0)
            Catch ex As Exception
                Global.com.sap.bi.et.common.appl.Log.Debug.Fail("WHY", "")
            End Try


            mInitializing = oStored
        End If
    End Sub

    Protected Sub On_TextChanged(ByVal es As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        If mInitializing = True Then
            Exit Sub
        End If
        ' With the full list loaded but no row selected, typed text is matched exactly against the
        ' items; "%NV%" switches to the default row, and anything else clears indeterminate.
        If mDTVInitialized AndAlso SelectedItem Is Nothing Then
            If Me.FindStringExact(MyBase.Text) >= 0 Then
                Dim oStored As Boolean = mInitializing
                mInitializing = True
                Me.SelectedIndex = Me.FindStringExact(MyBase.Text)
                mInitializing = oStored
            ElseIf MyBase.Text = "%NV%" Then
                oIndetermined = True
                SetDefaultItem()
            Else
                oIndetermined = False
            End If
        End If

        ' An empty key or the baseline key is ignored; only a real difference is recoloured and
        ' recorded.
        If KeyText = "" Then

        ElseIf KeyText = OrgKey Then

        Else
            SetValue()
            RecordChange()
        End If
    End Sub

    Protected Sub On_SelectedIndexChanged(ByVal es As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedIndexChanged
        If mInitializing = True Then
            ' During programmatic changes the new selection becomes the baseline, so it is never
            ' recorded as an edit.
            OrgKey = KeyText
            SetValue()
            Exit Sub
        End If
        If KeyText = "" Then

        ElseIf KeyText = OrgKey Then

        Else
            SetValue()
            RecordChange()
        End If
    End Sub

    Public Event PriorUpdate(ByVal e As Object, ByVal eTag As Object)
    Public Event PostUpdate(ByVal e As Object, ByVal eTag As Object)

    ''' <summary>
    ''' Public callers may invoke this directly; it is a no-op whenever KeyText already equals
    ''' OrgKey.
    ''' </summary>
    Public Sub RecordChange()
        If KeyText <> OrgKey Then
            RaiseEvent PriorUpdate(Me, Me.Tag)
            ' A selected row is written through the parameter instance; with no selection the key
            ' goes to the Tag node and the text to Tag's "text" attribute, with cast or write
            ' failures logged and swallowed.
            If SelectedIndex >= 0 Then
                oIndetermined = (KeyText = "%NV%")
                mPSParameter.setValue(KeyText, Text)
            Else
                oIndetermined = False
                com.sap.bi.et.wad.WADServices.PSParameterSet.SetTagNode(Me, KeyText, oIndetermined)
                Try
                    CType(Me.Tag, System.Xml.XmlElement).SetAttribute("text", Text)
                Catch ex As Exception
                    Global.com.sap.bi.et.common.appl.Log.Debug.Fail("WHY", "")
                    Global.com.sap.bi.et.common.appl.Log.Debug.Exception(ex, "$")
                End Try
            End If


            RaiseEvent PostUpdate(Me, Me.Tag)
            ' Moving the baseline makes repeated calls for the same key do nothing.
            OrgKey = KeyText
        End If
    End Sub

    '----------- non changeable portion
    ' non changeable portion refers to those that are global across all instances of the same property name
    Private Shared smCnt As Int64


    Protected Overrides Sub OnCreateControl()
        ' Reapplies the index recorded by SetKey now that the handle exists; the guard makes the
        ' resulting SelectedIndexChanged only reset the baseline.
        mInitializing = True
        MyBase.OnCreateControl()
        If mSafeInitialIndex <> -1 Then
            SelectedIndex = mSafeInitialIndex
            SetValue()
        End If
        mInitializing = False
    End Sub


    Public Sub RefreshDTS()

        ' Dropping DataSource and clearing the loaded flag makes the following InitializeDTV fetch
        ' a fresh list.
        mDTVInitialized = False
        Dim oStored As Boolean = mInitializing
        mInitializing = True
        DataSource = Nothing
        mInitializing = oStored

        InitializeDTV()

    End Sub

    Public Sub SetValueFromNodeAgain()
        ' Tag may hold either a parameter instance or an XmlElement; the matching overload reads
        ' the value from it.
        If TypeOf Me.Tag Is com.sap.bi.et.wad.WADServices.WADcParameterInstance Then
            SetValueFromNode(DirectCast(Me.Tag, WADServices.WADcParameterInstance))
        Else
            SetValueFromNode(DirectCast(Me.Tag, System.Xml.XmlElement))
        End If


    End Sub
    Private Sub SetValueFromNode(ByVal iNode As System.Xml.XmlElement)
        Dim oStored As Boolean = mInitializing
        mInitializing = True
        ' An XML value of "%NV%" selects the default row; otherwise the "value" and "text"
        ' attributes are placed like an initial value.
        If iNode.GetAttribute("value") = "%NV%" Then
            SetDefaultItem()
        Else
            SetInitialValue(iNode.GetAttribute("value"), iNode.GetAttribute("text"))
        End If
        mInitializing = oStored
    End Sub
    Private Sub SetValueFromNode(ByVal iNode As com.sap.bi.et.wad.WADServices.WADcParameterInstance)
        Dim oStored As Boolean = mInitializing
        mInitializing = True
        ' Both overloads run guarded, so reselecting a value only refreshes colours and the
        ' baseline.
        If iNode.IsNotSet Then
            SetDefaultItem()
        Else
            SetInitialValue(iNode.Value, iNode.ValueText)
        End If
        mInitializing = oStored
    End Sub
    Private Function GetDefaultTrivialDTV(ByVal iNode As com.sap.bi.et.wad.WADServices.WADcParameterInstance) As com.sap.bi.et.wad.WADServices.WADKeyValueSet
        Dim idtv As com.sap.bi.et.wad.WADServices.WADKeyValueSet = New com.sap.bi.et.wad.WADServices.WADKeyValueSet("dummy", iNode.MDParam.isKeyValue)
        ' The shared counter gives each placeholder row a distinct id across instances; past
        ' Int64.MaxValue - 5 it wraps to Int64.MinValue + 1 instead of overflowing.
        smCnt += 1
        If smCnt > Int64.MaxValue - 5 Then smCnt = Int64.MinValue + 1
        Dim guid As String = Global.com.sap.bi.et.common.BExGUID.GetGuid25()
        Dim iValueText As String = iNode.ValueText
        Dim iValueDescr As String = iNode.ValueDescription
        ' Fix for 848720
        If (iNode.hasValue AndAlso iNode.Value = "??") Then
            ' This changes the parameter instance itself, not just the displayed row.
            iNode.Value = "%NV%"
            iValueText = WADConst.GlobalConst.cNOVALUEFixText
            iValueDescr = WADConst.GlobalConst.cNOVALUEFixText
        End If
        ' Fix for 848720 - end

        ' Fix for 848720 is not enough, need to handle WAD dependency

        If (iNode.hasValue AndAlso ((iNode.Value = "%NV%" And iNode.MDParam.MANDATORY) OrElse iNode.Value = "%NM%")) Then
            iNode.Value = "%NM%"
            iValueText = WADConst.GlobalConst.cMANDATORYFixText
            iValueDescr = WADConst.GlobalConst.cMANDATORYFixText
        End If

        ' For an "LI" help type with no text, the row looked up from the help provider supplies
        ' the key, text and artificial flag, and becomes the only row.
        If iValueText = String.Empty AndAlso iNode.hasValue AndAlso iNode.Value <> "%NV%" AndAlso iNode.MDParam.F4TYPE = "LI" Then
            Dim ivalueRow As com.sap.bi.et.wad.WADServices.WADKeyValue = com.sap.bi.et.wad.WADServices.WADF4HelpProvider.GetValueRow(iNode)
            If Not ivalueRow Is Nothing Then
                ivalueRow = idtv.Add(smCnt, 1, "dummy", ivalueRow.KeyValue, ivalueRow.Text, "", True, Date.Now, ivalueRow.mF4Type, ivalueRow.mArtificial)
                idtv.EndInit()
                Return idtv
            End If
        End If

        ' Otherwise the single row uses the node's own key, text and description, passing True
        ' where the branch above passes the looked-up row's mArtificial.
        idtv.Add(smCnt, 1, guid, iNode.Value, iValueText, iValueDescr, True, Date.Now, "", True)
        idtv.EndInit()
        Return idtv
    End Function

End Class
