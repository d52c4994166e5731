' A user control that shows one parameter as a 16-pixel header line with an expand/collapse button
' and, below it, a property panel holding the parameter's child settings. SetNode builds the
' header line and fills the panel, and SetNodeChildren sizes the control and panels from the
' panel's height. The button's Tag records the state ("-" expanded, "+" collapsed), and each
' toggle is saved in the registry under "WAD\Expansion" with the parameter's ExpansionKey so that
' the next construction restores it. Update, size and explanation events from the header line and
' the panel are raised again with this control as sender.
Imports System.Drawing
Imports System
Imports System.Diagnostics
Imports System.Windows.Forms
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExSB
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.wad.WADServices
Imports PSParameterSet = com.sap.bi.et.wad.WADServices.PSParameterSet

Public Class ctlChoiceVertical
    Inherits System.Windows.Forms.UserControl
    Implements IWADParameterUC

    Dim mPSParameter As com.sap.bi.et.wad.WADServices.WADcParameterInstance
    ''' <summary>
    ''' Width of the first (label) column, passed down to the header line and, less one pixel, to
    ''' the child panel.
    ''' </summary>
    Public mFirstColWidthRec As Integer = 100
    Dim mXP As Integer = 0
    Dim mYP As Integer = 0
    Dim mWidth As Integer = 500
    ''' <summary>
    ''' Height applied to the whole control: 16 when collapsed or childless, otherwise the panel
    ''' height plus header and gap.
    ''' </summary>
    Dim mExpandedHeight As Integer = 64
    Dim mCount As Integer = 0
    ''' <summary>
    ''' Mirrors btnExpand.Enabled so that SetExpansionEnabledState can skip calls that would change
    ''' nothing.
    ''' </summary>
    Dim mExpansionEnabled As Boolean = True
    ''' <summary>
    ''' Pixels of empty space kept below the child panel when the group is expanded.
    ''' </summary>
    Public Const cExtraSpaceAfterGroup As Int32 = 2

    ''' <summary>
    ''' These state and hint texts are appended to the button's accessible name by
    ''' MakeExpansionDescription.
    ''' </summary>
    Private cAccDescriptionCollapsed As String = WADR3Text.WADText("933", "State: Collapsed.")
    Private cAccDescriptionExpanded As String = WADR3Text.WADText("934", "State: Expanded.")
    Private cAccDescriptionToDo As String = WADR3Text.WADText("935", "Press spacebar to change state.")

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        btnExpand.Image = PropColors.cImgExpanded

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Sub SetChoiceLine()
        ' The header line starts at x = 16, after the button column, and is anchored left and
        ' right, so it stretches with the control's width minus those 16 pixels.
        Me.mChoiceLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mChoiceLine.BackColor = WADServices.WADPropertyGridColors.cBGColorColumnHeadLabel
        Me.mChoiceLine.Font = New System.Drawing.Font(com.sap.bi.et.wad.wadconst.GlobalConst.Fonts.EnhancedFontFamily, 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mChoiceLine.Location = New System.Drawing.Point(16, 0)
        Me.mChoiceLine.Name = "choiceLine"
        Me.mChoiceLine.Size = New System.Drawing.Size(MyBase.Width - 16, 16)
        Me.mChoiceLine.TabIndex = 2

    End Sub

    ''' <summary>
    ''' The control is always built expanded; SetNode fills the panel, and the saved registry state
    ''' may then collapse it.
    ''' </summary>
    Public Sub New(ByVal iParam As WADServices.WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        Me.InitializeComponent()
        Me.btnExpand.Image = PropColors.cImgExpand


        Me.Top = iY
        Me.Left = iX
        MyBase.Width = iWidth
        Me.mWidth = iWidth

        ' The 16-pixel button column is taken off the first column; e.g. iFirstColWidth 120 gives
        ' 104 for the header line and 103 for the child panel.
        Me.mFirstColWidthRec = iFirstColWidth - 16
        btnExpand.Image = PropColors.cImgExpanded
        SetNode(iParam)

        ' The child panel's events reach the owner through the Handles clauses below.

        If Not BExRegistryServices.RegistryGetBool("WAD\Expansion", mPSParameter.ExpansionKey, True) Then
            ' Calling the click handler with Tag "-" collapses the group, so a stored False is
            ' restored here; the registry default of True leaves a new key expanded.
            btnExpand_Click(Nothing, Nothing)
        End If
        ' For boolean parameters this enables or disables the button from the current value.
        SetExpansionState()
    End Sub

    Public Property Level() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' The host gets the control itself to place and size.
    ''' </summary>
    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property

    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged

    Public Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return MyBase.Height
        End Get
        Set(ByVal Value As Integer)
            ' Any height other than 16 throws; the setter never changes the height, because the
            ' height is derived from the child panel.
            If Value <> 16 Then
                Throw New ParameterSetResizeException("Height must be fixed" + Value.ToString)
            End If
        End Set
    End Property

    Public Shadows Property Width() As Integer Implements IWADParameterUC.Width
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property

    Public ReadOnly Property CanXShrink() As Boolean Implements IWADParameterUC.CanXShrink
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanYShrink() As Boolean Implements IWADParameterUC.CanYShrink
        Get
            Return True
        End Get
    End Property

    Public Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements IWADParameterUC.ForceReSize

    End Sub

    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation

    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PostUpdate(Me, args)
    End Sub

    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADServices.WADcParameterInstance)))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADServices.WADcParameterInstance)))
    End Sub

    Public Sub SetNode(ByVal iNode As com.sap.bi.et.wad.WADServices.WADcParameterInstance)
        If iNode Is Nothing Then
            Exit Sub
        End If
        mPSParameter = iNode
        ' mChoiceLine is reassigned here, so its Handles clauses below follow the new instance;
        ' the line sits at x 16, row 0, 16 pixels high.
        Me.mChoiceLine = New WADctlParameterLine(iNode, 16, 0, MyBase.Width - 16, 16, False, mFirstColWidthRec, 1)
        SetChoiceLine()
        Me.Controls.Add(Me.mChoiceLine)

        ' PriorUpdate is echoed by mChoiceLine_PriorUpdate; these two are forwarded here:
        AddHandler Me.mChoiceLine.UCSizeChanged, AddressOf Me.Handle_UCSizeChanged
        AddHandler Me.mChoiceLine.PostUpdate, AddressOf EchoPostUpdate

        ' The tooltip shows the label description, or the parameter name if there is none,
        ' followed by the name in brackets, e.g. "Size [SIZE]".
        If iNode.LabelDescription Is Nothing Then
            PSParameterSet.ctlTooltip.SetToolTip(Me.mChoiceLine, iNode.ParamName + " [" + iNode.ParamName + "]")
        Else
            PSParameterSet.ctlTooltip.SetToolTip(Me.mChoiceLine, iNode.LabelDescription + " [" + iNode.ParamName + "]")
        End If


        ' The children must be built after the header line, because SetNodeChildren ends by
        ' styling mChoiceLine through SetLabelFont.
        SetNodeChildren(iNode)

        MakeExpansionDescription()
    End Sub

    Private Sub Handle_UCSizeChanged()
        RaiseEvent UCSizeChanged()
    End Sub

    Private Sub SetNodeChildren(ByVal iNode As WADServices.WADcParameterInstance)
        Me.mXP = 16
        Me.mYP = 0

        ' The child panel sits one pixel narrower in its first column than the header line.
        Me.pnlPropPanel.FirstColWidthRec = Me.mFirstColWidthRec - 1
        pnlPropPanel.SetParameterset(iNode, 1, False)
        Me.mYP += Me.pnlPropPanel.Height

        ' A panel height of 1 is treated as "no children": the control shrinks to the 16-pixel
        ' header, the panels are zeroed, and the Tag is set to "+".
        If Me.pnlPropPanel.Height = 1 Then
            Me.mExpandedHeight = 16
            Me.mExpandedHeight = Math.Max(16, Me.mExpandedHeight)
            MyBase.Height = Me.mExpandedHeight
            CType(Me.pnlPropPanel, Control).Height = 0
            Me.pnlPanelContent.Height = 0
            Me.pnlLeftGraphics.Height = Me.mExpandedHeight - 16
            btnExpand.Tag = "+"
        Else
            ' e.g. a panel 40 high gives 40 + 16 + 2 = 58 for the control, 42 for the content
            ' panel, and 58 - 16 - 2 = 40 for the left graphics strip.
            Me.mExpandedHeight = Me.pnlPropPanel.Height + 16 + cExtraSpaceAfterGroup
            Me.mExpandedHeight = Math.Max(16, Me.mExpandedHeight)
            MyBase.Height = Me.mExpandedHeight
            Me.pnlPanelContent.Height = Me.pnlPropPanel.Height + cExtraSpaceAfterGroup
            Me.pnlLeftGraphics.Height = Me.mExpandedHeight - 16 - cExtraSpaceAfterGroup
            CType(Me.pnlPropPanel, Control).Height = Me.pnlPropPanel.Height
            btnExpand.Tag = "-"
        End If
        Me.SetLabelFont()

    End Sub

    Public Sub ClearControls()
        pnlPropPanel.ClearScreen()
    End Sub

    ''' <summary>
    ''' Applies mExpandedHeight to the control; the inner panels keep their expanded size, so a
    ''' collapsed height of 16 shows only the header row.
    ''' </summary>
    Private Sub SetHeightFrommYP()
        MyBase.Height = mExpandedHeight
        Me.pnlPanelContent.Height = Me.pnlPropPanel.Height + cExtraSpaceAfterGroup
        Me.pnlLeftGraphics.Height = Me.mExpandedHeight - 16 - cExtraSpaceAfterGroup
        CType(Me.pnlPropPanel, Control).Height = Me.pnlPropPanel.Height
    End Sub

    Public Sub SetLabelFont()
        Me.mChoiceLine.BackColor = WADPropertyGridColors.cBGColorLabel
    End Sub

    Private Sub btnExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpand.Click
        ' "-" means expanded, so this branch collapses the group to the header height and saves
        ' False for the parameter.
        If (CStr(btnExpand.Tag) = "-") Then
            Me.mExpandedHeight = 16
            Me.SetHeightFrommYP()
            btnExpand.Image = PropColors.cImgExpand
            btnExpand.Tag = "+"
            BExRegistryServices.RegistrySetBool("WAD\Expansion", mPSParameter.ExpansionKey, False)
            RaiseEvent UCSizeChanged()
        ElseIf (CStr(btnExpand.Tag) = "x") Then
            Log.Debug.Assert(False, "Should not happen", "")
        Else
            ' The expanded height is recomputed from the panel's current height, since the panel
            ' may have been rebuilt while collapsed.
            If pnlPropPanel.Height = 1 Then
                Me.mExpandedHeight = 16
            Else
                Me.mExpandedHeight = Me.pnlPropPanel.Height + 16 + cExtraSpaceAfterGroup
            End If
            Me.mExpandedHeight = Math.Max(16, Me.mExpandedHeight)
            Me.SetHeightFrommYP()
            MyBase.Height = Me.mExpandedHeight
            btnExpand.Image = PropColors.cImgExpanded
            btnExpand.Tag = "-"
            BExRegistryServices.RegistrySetBool("WAD\Expansion", mPSParameter.ExpansionKey, True)
            RaiseEvent UCSizeChanged()
        End If
        Me.MakeExpansionDescription()
    End Sub

    ''' <summary>
    ''' When the child panel resizes, the expanded height is recomputed from it and the new size is
    ''' reported to the host.
    ''' </summary>
    Private Sub pnlPropPanel_UCSizeChanged() Handles pnlPropPanel.UCSizeChanged
        Me.mExpandedHeight = Me.pnlPropPanel.Height + 16 + cExtraSpaceAfterGroup
        mExpandedHeight = Math.Max(16, Me.mExpandedHeight)
        Me.SetHeightFrommYP()
        RaiseEvent UCSizeChanged()
    End Sub

    ''' <summary>
    ''' A change of the header value can change which children exist, so the panel is rebuilt and
    ''' the button state is re-evaluated while the busy indicator shows.
    ''' </summary>
    Private Sub mChoiceLine_PostUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs) Handles mChoiceLine.PostUpdate
        BExSBMgr.StartBusy(BExTrace.APPPrefix)
        AlignChoiceChildrenAndControls()
        Me.SetExpansionState()
        BExSBMgr.StopBusy(BExTrace.APPPrefix)
    End Sub

    Private Sub mChoiceLine_DisplayParameterExplanation(ByVal eSender As Object, ByVal iExplanation As IParameterExplanationEventArgs) Handles mChoiceLine.DisplayParameterExplanation
        RaiseEvent DisplayParameterExplanation(eSender, iExplanation)
    End Sub


    ''' <summary>
    ''' Disabling swaps only the image and leaves the Tag, and with it the height, as it is, so
    ''' re-enabling can pick the expand or expanded image from the Tag.
    ''' </summary>
    Private Sub SetExpansionEnabledState(ByVal iEnabled As Boolean)
        ' Enables the expansion presentation but preserves the correct open/closed state.
        If iEnabled = Me.mExpansionEnabled Then
            Return
        End If
        If iEnabled = False Then

            Me.btnExpand.Enabled = False
            Me.mExpansionEnabled = False
            Me.btnExpand.Image = PropColors.cImgExpandDisabled
        Else
            Me.btnExpand.Enabled = True
            Me.mExpansionEnabled = True
            If CStr(Me.btnExpand.Tag) = "+" Then
                Me.btnExpand.Image = PropColors.cImgExpand
            Else
                Me.btnExpand.Image = PropColors.cImgExpanded
            End If
        End If
    End Sub


    Private Sub AlignChoiceChildrenAndControls()

        ' The state is set before and after rebuilding (the caller calls it again), and the host
        ' is told of the new height once the rebuild is done.
        Me.SetExpansionState()
        Me.ClearControls()
        Me.SetNodeChildren(Me.mPSParameter)
        RaiseEvent UCSizeChanged()

    End Sub


    Private Sub SetExpansionState()

        ' Only boolean parameters gate the button; for other types it keeps whatever enabled state
        ' it has.
        If mPSParameter.PARAMTYPE Is PSParameterSet.PARAMTYPE.BOOLEAN Then

            Select Case mPSParameter.Value
                ' For these two values the previous value decides: e.g. Value "%NM%" with
                ' PrevValue "X" enables the button, and any other PrevValue disables it.
                Case "%NV%", "%NM%"
                    Select Case mPSParameter.PrevValue
                        Case "X"
                            SetExpansionEnabledState(True)
                        Case Else
                            SetExpansionEnabledState(False)
                    End Select
                ' The values "X" and "true" enable expansion; every other value disables it.
                Case "X", "true"
                    SetExpansionEnabledState(True)
                Case Else
                    SetExpansionEnabledState(False)
            End Select
        End If
        Me.MakeExpansionDescription()
    End Sub


    Private Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        Me.pnlPropPanel.RefreshControl()

    End Sub


    ''' <summary>
    ''' The parameter reference is dropped first; a failure while detaching the panel is logged and
    ''' not passed on.
    ''' </summary>
    Private Sub DetachNode() Implements IWADParameterUC.DetachNode
        mPSParameter = Nothing
        Try
            pnlPropPanel.DetachNode()
        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Focusing the button asks the host to show this parameter's explanation.
    ''' </summary>
    Private Sub btnExpand_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpand.GotFocus
        RaiseEvent DisplayParameterExplanation(e, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" + Me.GetType.Name, "")
    End Sub

    ''' <summary>
    ''' Both the header line's and the panel's PriorUpdate, and the panel's PostUpdate, reach the
    ''' host with this control as sender.
    ''' </summary>
    Private Sub mChoiceLine_PriorUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs) Handles mChoiceLine.PriorUpdate
        EchoPriorUpdate(e, eArgs)
    End Sub

    Private Sub pnlPropPanel_PriorUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs) Handles pnlPropPanel.PriorUpdate
        EchoPriorUpdate(e, eArgs)
    End Sub

    Private Sub pnlPropPanel_PostUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs) Handles pnlPropPanel.PostUpdate
        EchoPostUpdate(e, eArgs)
    End Sub

    Private Sub pnlPropPanel_DisplayParameterExplanation(ByVal eSender As Object, ByVal iExplanation As IParameterExplanationEventArgs) Handles pnlPropPanel.DisplayParameterExplanation
        RaiseEvent DisplayParameterExplanation(eSender, iExplanation)
    End Sub

    ''' <summary>
    ''' The accessible name joins the group text (the header line's caption, inserted at &amp;1)
    ''' with the current state and the spacebar hint, e.g. "Collapse - Expand Button for Group
    ''' Layout. State: Expanded. Press spacebar to change state."
    ''' </summary>
    Private Sub MakeExpansionDescription()

        Dim lAccDescription As String
        lAccDescription = WADR3Text.WADText("936", "Collapse - Expand Button for Group &1.", Me.mChoiceLine.ctlText.Text)
        ' This is rerun after each toggle and state check so that screen readers hear the current
        ' state.
        If CStr(Me.btnExpand.Tag) = "-" Then
            Me.btnExpand.AccessibleName = lAccDescription + " " + Me.cAccDescriptionExpanded + " " + Me.cAccDescriptionToDo
        ElseIf CStr(Me.btnExpand.Tag) = "x" Then
            Log.Debug.Assert(False, "Should not happen", "")
        Else
            Me.btnExpand.AccessibleName = lAccDescription + " " + Me.cAccDescriptionCollapsed + " " + Me.cAccDescriptionToDo
        End If


    End Sub

    Private Sub btnExpand_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnExpand.KeyDown
        GlobalConst.KeyShortCuts.cSpace.isKey(e)
    End Sub

End Class
