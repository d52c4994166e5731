' Shows a collection parameter as a collapsible group of rows, with one CtlCollectionLine per
' child parameter stacked in pnlPanelContent. An optional label line sits on top, and an editable
' sample line sits at the bottom and becomes a real row once it is edited. SetNode builds the
' lines from ChildParams, where item 0 is the template and items 1..n are the rows. Toolbar
' buttons and line events change the model first (insertRow, moveRowUp/Down, DeleteRow);
' alignCollectionMembers and RenumberControls then make the lines match, renumber them and resize
' the group. Lines are docked to the top and each new one goes in at child index 0, so a higher
' child index sits higher on screen: the label line, when present, is the last child and the
' sample line is index 0. mYP, mCount and mLabelLineOffset are the shared layout state, and
' inserts, deletes and expansion changes raise UCSizeChanged so the host can relayout.
Option Explicit On

Imports System.Xml
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst.PubSettings
Imports com.sap.bi.et.wad.wadconst

Partial Public Class ctlOrderedCollectionBox
    Implements IWADParameterUC

#Region "Properties"
    ''' <summary>
    ''' Pixels of extra space below the expanded group; SetHeightFrommYP adds it to mExpandedHeight
    ''' and subtracts it again from the left clipper's height.
    ''' </summary>
    Public Const cExtraSpaceAfterGroup As Integer = 2

    ''' <summary>
    ''' First-column width handed to each row editor in AddControl; the constructor stores the
    ''' caller's value minus 32, so the default -1 arrives as -33.
    ''' </summary>
    Public mFirstColWidthRec As Integer = -1
#End Region
#Region "Private"
    ''' <summary>
    ''' Left offset passed to AddControl for each row; SetNode sets it to 16 before adding any line.
    ''' </summary>
    Dim mXP As Integer = 0
    ''' <summary>
    ''' Running vertical extent of the rows. SetNode starts it at 0 and AddLine adds one pixel per
    ''' row; RenumberControls rebuilds it as the sum of child heights, and SetHeightFrommYP derives
    ''' the group height from it.
    ''' </summary>
    Dim mYP As Integer = 0
    ''' <summary>
    ''' Width used to size new lines (mWidth - 16) and their editors (mWidth - 32); only the
    ''' constructor sets it, so the Width property setter does not affect lines added later.
    ''' </summary>
    Dim mWidth As Integer = 500
    ''' <summary>
    ''' Height restored on expanding; SetHeightFrommYP recomputes it.
    ''' </summary>
    Dim mExpandedHeight As Integer = 64

    ''' <summary>
    ''' 1 once a label line exists, else 0; every index-to-row-number calculation subtracts it so
    ''' the label line at the top is not counted as a row.
    ''' </summary>
    Dim mLabelLineOffset As Integer = 0

    ''' <summary>
    ''' Number of data rows shown, without the sample and label lines; RenumberControls resets it
    ''' from the child count.
    ''' </summary>
    Dim mCount As Integer = 0
#End Region
    ''' <summary>
    ''' Localized fragments that MakeExpansionDescription joins into the expand button's accessible
    ''' name.
    ''' </summary>
    Private cAccDescriptionCollapsed As String = WADR3Text.WADText("933", "State: Collapsed.")
    Private cAccDescriptionExpanded As String = WADR3Text.WADText("934", "State: Expanded.")
    Private cAccDescriptionToDo As String = WADR3Text.WADText("935", "Press spacebar to change state.")

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Places and sizes the control, builds all lines through SetNode, then restores the saved
    ''' expansion state. mFirstColWidthRec must be set before SetNode because AddLine and
    ''' AddLabelLine pass it to every row editor.
    ''' </summary>
    Public Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Top = iY
        Left = iX
        MyBase.Width = iWidth
        mWidth = iWidth
        ' The content panel is 16 pixels narrower than the control.
        pnlPanelContent.Width = iWidth - 16

        mFirstColWidthRec = iFirstColWidth - 32
        SetNode(iParam)

        btnDeleteRow.Image = PropColors.cImgDeleteRow
        btnExpand.Image = PropColors.cImgExpanded
        btnMoveRowDown.Image = PropColors.cImgMoveDown
        btnMoveRowUp.Image = PropColors.cImgMoveUp
        btnNewRow.Image = PropColors.cImgInsertRow
        txtLabel.BackColor = WADPropertyGridColors.cBGColorLabel

        ' Expansion state is stored per ExpansionKey under "WAD\Expansion" and defaults to
        ' expanded. When it was saved as collapsed, the click handler is reused; it collapses only
        ' while btnExpand.Tag reads "-", and it writes the same False value back.
        If BExRegistryServices.RegistryGetBool("WAD\Expansion", iParam.ExpansionKey, True) = False Then
            btnExpand_Click(Nothing, Nothing)
        End If
    End Sub

#Region "Object|Properties"
    Private WithEvents mPSParameter As WADcParameterInstance = Nothing

    ''' <summary>
    ''' The getter returns the Integer default 0 and the setter discards the value.
    ''' </summary>
    Public Property Level() As Integer
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Friend ReadOnly Property UC() As System.Windows.Forms.Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property
    Friend Event UCSizeChanged() Implements IWADParameterUC.UCSizeChanged

    ''' <summary>
    ''' Height cannot be set from outside: any value other than 16 throws, and 16 is accepted
    ''' without changing anything. The control sets MyBase.Height itself when expanding, collapsing
    ''' or resizing.
    ''' </summary>
    Public Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return MyBase.Height
        End Get
        Set(ByVal Value As Integer)
            If Value <> 16 Then
                Throw New ParameterSetResizeException("Height must be fixed" & Value.ToString)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes only the outer width; mWidth and pnlPanelContent keep their constructor values.
    ''' </summary>
    Public Overloads Property Width() As Integer Implements IWADParameterUC.Width
        Get

            Return MyBase.Width

        End Get
        Set(ByVal Value As Integer)

            MyBase.Width = Value

        End Set
    End Property

    ''' <summary>
    ''' The control reports that it can shrink in both directions.
    ''' </summary>
    ReadOnly Property CanXShrink() As Boolean Implements IWADParameterUC.CanXShrink
        Get
            Return True
        End Get
    End Property

    ReadOnly Property CanYShrink() As Boolean Implements IWADParameterUC.CanYShrink
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Empty: this control sizes itself from its rows, so forced sizes have no effect.
    ''' </summary>
    Public Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements IWADParameterUC.ForceReSize
    End Sub
#End Region

#Region "Events|Echo"
    Friend Event PostUpdate(ByVal sender As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate(ByVal sender As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation(ByVal sender As Object, ByVal args As IParameterExplanationEventArgs) Implements IWADParameterUC.DisplayParameterExplanation
    ''' <summary>
    ''' These re-raise a child line's events with this control as sender, so listeners above see the
    ''' collection control as the source.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub

    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        'Pass the info
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        'Pass the info
        RaiseEvent PostUpdate(Me, args)
    End Sub

    ''' <summary>
    ''' These variants build the update args themselves from a control and the node passed in eTag.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        'Pass the info
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, System.Windows.Forms.Control), CType(eTag, WADcParameterInstance)))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        'Pass the info
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, System.Windows.Forms.Control), CType(eTag, WADcParameterInstance)))
    End Sub

#End Region

#Region "Tools|Helper"
    ''' <summary>
    ''' Creates a line control and docks it to the top of pnlPanelContent. Moving it to child index
    ''' 0 places it below every existing line, because top-docked controls are laid out from the
    ''' highest index down. Its height starts at mYP - iyprev, which is 0 when called with the
    ''' current mYP; callers resize the line after its editor is added, and docking overrides Top
    ''' and Left.
    ''' </summary>
    Private Function AddSelectButtonPanel(ByVal ixprev As Integer, ByVal iyprev As Integer, ByVal iText As String, ByVal iLineType As CtlCollectionLine.EnumLineType) As CtlCollectionLine
        Dim ip As New CtlCollectionLine(iText, iLineType)
        ip.Top = iyprev
        ip.Left = 0
        CType(ip, System.Windows.Forms.Control).Width = 16
        CType(ip, System.Windows.Forms.Control).Height = mYP - iyprev
        ip.Dock = DockStyle.Top
        pnlPanelContent.Controls.Add(ip)
        pnlPanelContent.Controls.SetChildIndex(ip, 0)
        Return ip
    End Function

    ' Returns 1 if the line is a Collection Line
    Private Function AddLine(ByVal nd As WADcParameterInstance, ByVal iText As String, ByVal iSample As Boolean) As Integer
        ' The line type is Sample for the template line, Numbered for ordered collections and
        ' UnNumbered otherwise, so mPSParameter must already be set. A Nothing node, a failed
        ' editor or the "*" sample all return 0, so callers can add the result straight to mCount.
        If nd Is Nothing Then
            Return 0
        Else
            Dim lYP As Integer = mYP
            Dim lXP As Integer = mXP
            Dim lWidth As Integer = mWidth - 2 * 16

            Dim iLine As CtlCollectionLine

            If iSample Then
                iLine = AddSelectButtonPanel(lXP, lYP, iText, CtlCollectionLine.EnumLineType.Sample)
            ElseIf (mPSParameter.MDParam.isOrdered) Then
                iLine = AddSelectButtonPanel(lXP, lYP, iText, CtlCollectionLine.EnumLineType.Numbered)
            Else
                iLine = AddSelectButtonPanel(lXP, lYP, iText, CtlCollectionLine.EnumLineType.UnNumbered)
            End If

            ' The editor control is created inside the line at the current mXP/mYP.
            Dim ic As IWADParameterUC = WADctlPropertiesTable.AddControl(iLine, mXP, mYP, lWidth, mFirstColWidthRec, nd, 1, False, False, False)

            If ic Is Nothing Then
                Log.Debug.Fail("WHY", "")
                Return 0
            Else
                ' One pixel of gap after each row.
                mYP = mYP + 1
                ' This Tag chain is used throughout: the line's Tag holds its editor and the
                ' editor's Tag holds the node, so handlers find a line's node with CType(line.Tag,
                ' IWADParameterUC).UC.Tag.
                ic.UC.Tag = nd
                iLine.Tag = ic

                ' The height spans from the row's starting mYP to the current mYP, so it includes
                ' the one-pixel gap added above.
                CType(iLine, System.Windows.Forms.Control).Width = mWidth - 16
                CType(iLine, System.Windows.Forms.Control).Height = mYP - lYP

                iLine.RegisterEventsForChildren()

                ' Each line's own events route back here; the toolbar buttons raise these same
                ' events on the selected line.
                AddHandler iLine.RowDeleted, AddressOf Me.Handle_RowDeleted
                AddHandler iLine.SelectionChanged, AddressOf Me.Handle_SelectionChanged
                AddHandler iLine.MoveDown, AddressOf Me.Handle_MoveDown
                AddHandler iLine.MoveUp, AddressOf Me.Handle_MoveUp

                AddHandler iLine.PriorUpdate, AddressOf Me.EchoPriorUpdate
                AddHandler iLine.PostUpdate, AddressOf Me.EchoPostUpdate

                ' This handler is registered after EchoPriorUpdate, so outside listeners get
                ' PriorUpdate before Handle_PriorUpdate turns an edited sample line into a row.
                AddHandler iLine.PriorUpdate, AddressOf Me.Handle_PriorUpdate
                AddHandler iLine.DisplayParameterExplanation, AddressOf Me.EchoDisplayParameterExplanation

                AddHandler iLine.UCSizeChanged, AddressOf Me.Handle_UCSizeChanged

                ' The sample line is not counted as a row.
                If iText = "*" Then
                    Return 0
                Else
                    Return 1
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Works like AddLine but for the composite collection's Label line, which does not advance
    ''' mYP, gets one extra pixel of height and has no explanation echo wired. Setting
    ''' mLabelLineOffset here makes all later numbering skip this line; as the first line added it
    ''' stays the last child and so the topmost.
    ''' </summary>
    Private Function AddLabelLine(ByVal nd As WADcParameterInstance, ByVal iText As String, ByVal iSample As Boolean) As Integer
        If nd Is Nothing Then
            Return 0
        Else
            Dim lYP As Integer = mYP
            Dim lXP As Integer = mXP
            Dim lWidth As Integer = mWidth - 2 * 16

            Dim iLine As CtlCollectionLine
            iLine = AddSelectButtonPanel(lXP, lYP, iText, CtlCollectionLine.EnumLineType.Label)

            Dim ic As IWADParameterUC = WADctlPropertiesTable.AddControl(iLine, mXP, mYP, lWidth, mFirstColWidthRec, nd, 1, False, False, True)

            If ic Is Nothing Then
                Return 0
            Else
                mLabelLineOffset = 1
                ic.UC.Tag = nd
                iLine.Tag = ic

                CType(iLine, System.Windows.Forms.Control).Width = mWidth - 16
                CType(iLine, System.Windows.Forms.Control).Height = mYP - lYP + 1

                iLine.RegisterEventsForChildren()

                AddHandler iLine.RowDeleted, AddressOf Me.Handle_RowDeleted
                AddHandler iLine.SelectionChanged, AddressOf Me.Handle_SelectionChanged
                AddHandler iLine.MoveDown, AddressOf Me.Handle_MoveDown
                AddHandler iLine.MoveUp, AddressOf Me.Handle_MoveUp

                AddHandler iLine.PriorUpdate, AddressOf Me.EchoPriorUpdate
                AddHandler iLine.PostUpdate, AddressOf Me.EchoPostUpdate

                AddHandler iLine.PriorUpdate, AddressOf Me.Handle_PriorUpdate
                AddHandler iLine.UCSizeChanged, AddressOf Me.Handle_UCSizeChanged

                If iText = "*" Then
                    Return 0
                Else
                    Return 1
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Binds the collection node and builds the whole content once. Huge collections get only a
    ''' disabled toolbar and a notice label filling the panel. Otherwise the header text and tooltip
    ''' are set, an optional label line is added, then one line per row and the sample line, and
    ''' finally the height, the row count text and the accessible name are derived.
    ''' </summary>
    Private Sub SetNode(ByVal iNode As WADcParameterInstance)
        If Not iNode Is Nothing Then
            mPSParameter = iNode

            If mPSParameter.IsHugeCollection Then

                btnDeleteRow.Enabled = False
                btnMoveRowDown.Enabled = False
                btnMoveRowUp.Enabled = False
                btnNewRow.Enabled = False

                Dim lLabel As New Label()
                lLabel.Text = WADR3Text.WADText("545", "The collection is too large to be maintained with this control") & ". " & WADR3Text.WADText("546", "Please use a textual edit method and check your index attributes! (XHTML)")
                pnlPanelContent.Controls.Add(lLabel)
                lLabel.Dock = DockStyle.Fill
                lLabel.BackColor = PropColors.cColorCollPanelHugeBackColor
                PSParameterSet.ctlTooltip.SetToolTip(lLabel, lLabel.Text)
            Else
                pnlPanelContent.BackColor = WADPropertyGridColors.cBGColorCollectionPanel

                'Adjust All Buttons and so forth
                If mPSParameter.MDParam.isOrdered = False OrElse mPSParameter.IsReadOnly Then
                    btnMoveRowUp.Visible = False
                    btnMoveRowDown.Visible = False
                    pnlLeftClipper.Top = btnMoveRowUp.Top
                    pnlLeftClipper.Height += 31
                ElseIf mPSParameter.ChildParamsCount < 2 OrElse mPSParameter.IsReadOnly Then
                    btnMoveRowUp.Visible = False
                    btnMoveRowDown.Visible = False
                    pnlLeftClipper.Top = btnMoveRowUp.Top
                    pnlLeftClipper.Height += 31
                End If

                ' In VB, = Nothing on a string is true for both Nothing and "", so an empty label
                ' also falls back to ParamName.
                If iNode.LabelText = Nothing Then
                    txtLabel.Text = iNode.ParamName
                Else
                    txtLabel.Text = iNode.LabelText
                End If
                ' Is Nothing is true only for a null description; an empty one gives a tooltip
                ' that starts with " [".
                If iNode.LabelDescription Is Nothing Then
                    PSParameterSet.ctlTooltip.SetToolTip(txtLabel, iNode.ParamName & " [" & iNode.ParamName & "]")
                Else
                    PSParameterSet.ctlTooltip.SetToolTip(txtLabel, iNode.LabelDescription & " [" & iNode.ParamName & "]")
                End If
                mXP = 16
                mYP = 0
                ' Composite collections show child item 0 as a label line above the rows; the
                ' count AddLabelLine returns is dropped when mCount is reset to 0.
                If mPSParameter.MDParam.isCompositeCollection Then
                    Dim ixlabelline As WADcParameterInstance = CType(iNode.ChildParams.Item(0), WADcParameterInstance)
                    If ixlabelline Is Nothing Then
                        Log.Debug.Fail("No Sampleline / empty collection " & mPSParameter.DEBUGSTRING, "")
                        Exit Sub
                    End If
                    mCount += AddLabelLine(ixlabelline, (mCount + 1).ToString, False)
                    mCount = 0
                End If

                Dim ilCont As ArrayList = iNode.ChildParams
                Dim iTemplate As WADcParameterInstance = Nothing
                If Not ilCont Is Nothing Then

                    ' Item 0 is the template; the loop skips it and it is reused later for the
                    ' sample line. Each real row gets its 1-based display number as its index, so
                    ' three rows become 1, 2 and 3 and leave mCount at 3.
                    iTemplate = CType(ilCont.Item(0), WADcParameterInstance)
                    Dim i As Integer = 0
                    Dim iRow As WADcParameterInstance
                    For Each iRow In ilCont
                        If i <> 0 Then
                            iRow.setIndex(mCount + 1)
                            mCount += AddLine(iRow, (mCount + 1).ToString, False)
                        End If
                        i += 1
                    Next
                Else
                    ' With no child list the method returns before sizing or labelling.
                    Exit Sub
                End If

                ' The sample line "*" is added last, so it sits at child index 0, at the bottom of
                ' the group, and is not counted.
                AddLine(iTemplate, "*", True)
            End If

            ' Read-only also disables the buttons that were only hidden above.
            If mPSParameter.IsReadOnly Then
                btnDeleteRow.Enabled = False

                btnMoveRowDown.Enabled = False
                btnMoveRowUp.Enabled = False

                btnNewRow.Enabled = False
            End If
            SetHeightFrommYP()

            'Determine the Label Text 
            txtLabel.Text = iNode.LabelText & " (" & mCount & ")"
            SetLabelFont()
            MakeExpansionDescription()
        End If
    End Sub

    ''' <summary>
    ''' The expanded height is the rows' extent plus 16 for the header. It is at least 80 when an
    ''' ordered collection has two or more rows, so the move buttons fit, and at least 48 otherwise;
    ''' cExtraSpaceAfterGroup is then added. Example: ordered, 3 rows, mYP 100 gives 118; unordered
    ''' with mYP 20 gives 48 + 2 = 50. Huge collections use a fixed 80. The height is applied at
    ''' once, and the content panel and left clipper are sized to it.
    ''' </summary>
    Private Sub SetHeightFrommYP()
        If mPSParameter.IsHugeCollection Then
            mExpandedHeight = 80
        Else
            If (mPSParameter.MDParam.isOrdered And mCount >= 2) Then
                If mYP + 16 > 80 Then
                    mExpandedHeight = mYP + 16
                Else
                    mExpandedHeight = 80
                End If
            Else
                If mYP + 16 > 48 Then
                    mExpandedHeight = mYP + 16
                Else
                    mExpandedHeight = 48
                End If
            End If

            mExpandedHeight = mExpandedHeight + cExtraSpaceAfterGroup
        End If
        MyBase.Height = mExpandedHeight

        pnlPanelContent.Height = MyBase.Height
        pnlLeftClipper.Height = MyBase.Height - 16 - cExtraSpaceAfterGroup

    End Sub

    ''' <summary>
    ''' Empty; it is called after each label text change.
    ''' </summary>
    Private Sub SetLabelFont()
    End Sub

    ''' <summary>
    ''' btnExpand.Tag "-" means expanded. Collapsing shrinks the control to the 16-pixel header;
    ''' expanding first recomputes the numbering and height. Either way the state is saved to the
    ''' registry for the next construction and the host is told to relayout.
    ''' </summary>
    Private Sub btnExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpand.Click
        If CStr(btnExpand.Tag) = "-" Then
            MyBase.Height = 16
            btnExpand.Tag = "+"
            btnExpand.Image = PropColors.cImgExpand
            Call BExRegistryServices.RegistrySetBool("WAD\Expansion", mPSParameter.ExpansionKey, False)
            RaiseEvent UCSizeChanged()
        Else
            RecalcHeightRenumbering()
            MyBase.Height = mExpandedHeight
            btnExpand.Image = PropColors.cImgExpanded
            btnExpand.Tag = "-"
            Call BExRegistryServices.RegistrySetBool("WAD\Expansion", mPSParameter.ExpansionKey, True)
            RaiseEvent UCSizeChanged()
        End If

        Call MakeExpansionDescription()
    End Sub

    ''' <summary>
    ''' The buttons act on the selected line by raising that line's own event, so button moves and
    ''' line-initiated moves share Handle_MoveUp, Handle_MoveDown and Handle_RowDeleted; nothing
    ''' happens when no line is selected.
    ''' </summary>
    Private Sub btnMoveRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveRowUp.Click
        Dim iLine As CtlCollectionLine = GetSelectedRow()
        If Not iLine Is Nothing Then
            iLine.RaiseMoveUp()
        End If
    End Sub

    Private Sub btnMoveRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveRowDown.Click
        Dim iLine As CtlCollectionLine = GetSelectedRow()
        If Not iLine Is Nothing Then
            iLine.RaiseMoveDown()
        End If
    End Sub

    Private Sub btnDeleteRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRow.Click
        Dim iLine As CtlCollectionLine = GetSelectedRow()
        If Not iLine Is Nothing Then
            iLine.RaiseRowDeleted()
            ' Renumbers again after the delete handler; with CollectionsStableIndex on, the line
            ' stays on screen and only the numbers and height are refreshed.
            RecalcHeightRenumbering()
        End If
    End Sub

    ''' <summary>
    ''' Moving up on screen means a higher child index, and the check keeps the line below the label
    ''' line. With a label line and Count 5, the top row at index 3 may move only if 4 &lt; 4, which
    ''' fails, so it stays put. The screen is changed first, then the model, then the numbers.
    ''' </summary>
    Private Sub Handle_MoveUp(ByVal Sender As System.Object, ByVal eArgs As System.EventArgs)
        Dim eLine As CtlCollectionLine = CType(Sender, CtlCollectionLine)
        Dim lSelPos As Integer = pnlPanelContent.Controls.IndexOf(eLine)
        If lSelPos + 1 < pnlPanelContent.Controls.Count - mLabelLineOffset Then
            pnlPanelContent.Controls.SetChildIndex(eLine, lSelPos + 1)
            MoveNodeUp(CType(CType(eLine.Tag, IWADParameterUC).UC.Tag, WADcParameterInstance))
            Me.RenumberControls(True)
        Else
            Log.Debug.Fail("This should happen", "")
        End If
    End Sub

    ''' <summary>
    ''' Moving down means a lower child index, and lSelPos &gt; 1 keeps a row from passing the
    ''' sample line at index 0. After the model swap, alignCollectionMembers checks the screen
    ''' against ChildParams and renumbers.
    ''' </summary>
    Private Sub Handle_MoveDown(ByVal Sender As System.Object, ByVal eArgs As System.EventArgs)
        Log.Debug.Assert(Not mPSParameter.IsReadOnly, "Attempt to modify Readonly Collection " & mPSParameter.ParamName, "")

        Dim eLine As CtlCollectionLine = CType(Sender, CtlCollectionLine)
        Dim lSelPos As Integer = pnlPanelContent.Controls.IndexOf(eLine)
        If lSelPos > 1 Then
            pnlPanelContent.Controls.SetChildIndex(eLine, lSelPos - 1)
            MoveNodeDown(CType(CType(eLine.Tag, IWADParameterUC).UC.Tag, WADcParameterInstance))
            Me.alignCollectionMembers()
        Else
            Log.Debug.Fail("This should happen", "")
        End If
    End Sub

    ''' <summary>
    ''' Handlers are removed before the line may be disposed, so it cannot call back. The model row
    ''' is deleted first; only when CollectionsStableIndex is off is the line removed and disposed
    ''' and the rest realigned and resized.
    ''' </summary>
    Private Sub Handle_RowDeleted(ByVal Sender As System.Object, ByVal eArgs As System.EventArgs)
        Log.Debug.Assert(Not mPSParameter.IsReadOnly, "Attempt to modify Readonly Collection " & mPSParameter.ParamName, "")

        'Deregister the MoveUp/Down Handlers
        RemoveHandler CType(Sender, CtlCollectionLine).RowDeleted, AddressOf Handle_RowDeleted
        RemoveHandler CType(Sender, CtlCollectionLine).MoveDown, AddressOf Handle_MoveDown
        RemoveHandler CType(Sender, CtlCollectionLine).MoveUp, AddressOf Handle_MoveUp

        Dim iNode As WADcParameterInstance = CType(CType(CType(Sender, CtlCollectionLine).Tag, IWADParameterUC).UC.Tag, WADcParameterInstance)
        mPSParameter.DeleteRow(iNode)

        If Not PubSettings.AppSettings.CollectionsStableIndex Then
            pnlPanelContent.Controls.Remove(CType(Sender, System.Windows.Forms.Control))
            CType(Sender, System.Windows.Forms.Control).Dispose()
            alignCollectionMembers()
            RecalcHeightRenumbering()
            RaiseEvent UCSizeChanged()
        End If
    End Sub

    ''' <summary>
    ''' A line changed size, so mYP and the group height are recomputed and the change is passed up.
    ''' </summary>
    Private Sub Handle_UCSizeChanged()
        RecalcHeightRenumbering()
        RaiseEvent UCSizeChanged()
    End Sub

    ''' <summary>
    ''' Keeps at most one line selected, like radio buttons.
    ''' </summary>
    Private Sub Handle_SelectionChanged(ByVal Sender As System.Object, ByVal eArgs As System.EventArgs)
        Dim eLine As CtlCollectionLine = CType(Sender, CtlCollectionLine)
        AssureRadioSelection(eLine)
    End Sub


    ''' <summary>
    ''' Fires before a line's value changes. When the edited line is the sample line, it becomes a
    ''' real row: it takes the numbered or unnumbered type, gets a provisional number and its node
    ''' is made a non-sample row. ChildParams item 0 is then read again as the template, the label
    ''' line is rebound to it when present, and a new sample line is added at the bottom.
    ''' </summary>
    Private Sub Handle_PriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        'Generate a new Sampleline...
        Log.Debug.Assert(Not mPSParameter.IsReadOnly, "Attempt to modify Readonly Collection " & mPSParameter.ParamName, "")

        Dim eLine As CtlCollectionLine = CType(e, CtlCollectionLine)
        If eLine.fLineType = CtlCollectionLine.EnumLineType.Sample Then
            eLine.fLineType = CType(IIf(mPSParameter.MDParam.isOrdered, CtlCollectionLine.EnumLineType.Numbered, CtlCollectionLine.EnumLineType.UnNumbered), CtlCollectionLine.EnumLineType)
            Dim nd As WADcParameterInstance
            ' Provisional number, replaced by RecalcHeightRenumbering below. Without a label line,
            ' two rows plus the sample give Count 3, so the line shows "3".
            eLine.SetNumber((pnlPanelContent.Controls.Count + mLabelLineOffset).ToString, False)

            Dim iUpdatedNode As WADcParameterInstance = CType(CType(eLine.Tag, System.Windows.Forms.Control).Tag, WADcParameterInstance)
            iUpdatedNode.MakeNonSampleRow()

            nd = CType(mPSParameter.ChildParams.Item(0), WADcParameterInstance)
            If mLabelLineOffset = 1 Then
                Dim ictrl As IWADParameterUC = CType(CType(pnlPanelContent.Controls.Item(pnlPanelContent.Controls.Count - 1), CtlCollectionLine).Tag, IWADParameterUC)
                ictrl.setNodeAgain(nd)
                CType(ictrl, System.Windows.Forms.Control).Tag = nd
            End If

            AddLine(nd, "*", True)

            ' False is passed on to each line's SetNumber, unlike the default True.
            RecalcHeightRenumbering(False)

            RaiseEvent UCSizeChanged()

        End If
    End Sub

    ''' <summary>
    ''' Deselects every selected line except iObj.
    ''' </summary>
    Private Sub AssureRadioSelection(ByVal iObj As CtlCollectionLine)

        Dim issel As Boolean
        For Each eUcLine As System.Windows.Forms.Control In pnlPanelContent.Controls
            issel = False
            If IsSelectionButton(eUcLine, issel) Then
                If issel And eUcLine IsNot iObj Then
                    CType(eUcLine, CtlCollectionLine).Selected = False
                End If
            End If
        Next
    End Sub

#Region "Moving|Deleting|Rows"
    Private Sub MoveNodeUp(ByVal iNode As WADcParameterInstance)
        mPSParameter.moveRowUp(iNode)
    End Sub

    Private Sub MoveNodeDown(ByVal iNode As WADcParameterInstance)
        mPSParameter.moveRowDown(iNode)
    End Sub

    ''' <summary>
    ''' Returns the first selected line in child order, which is the lowest on screen, or Nothing
    ''' when none is selected.
    ''' </summary>
    Private Function GetSelectedRow() As CtlCollectionLine

        Dim eSel As Boolean

        For Each eUcLine As System.Windows.Forms.Control In pnlPanelContent.Controls
            eSel = False
            If IsSelectionButton(eUcLine, eSel) Then
                If eSel Then
                    Return CType(eUcLine, CtlCollectionLine)
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when ic is a line and hands back its selection state through eSel; for other
    ''' children eSel is left unchanged.
    ''' </summary>
    Private Function IsSelectionButton(ByVal ic As System.Windows.Forms.Control, ByRef eSel As Boolean) As Boolean

        If TypeOf (ic) Is CtlCollectionLine Then
            eSel = CType(ic, CtlCollectionLine).Selected
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts iIndex down over the IWADParameterUC children in child order; when the children run
    ''' out, it logs how many were found (iIndex - i).
    ''' </summary>
    Private Sub GetNthRow(ByVal iIndex As Integer, ByVal eLine As System.Windows.Forms.Control, ByVal eNode As System.Xml.XmlNode)
        Dim i As Integer = iIndex
        Dim iNode As IWADParameterUC
        For Each ic As System.Windows.Forms.Control In pnlPanelContent.Controls
            If TypeOf ic Is IWADParameterUC Then
                iNode = CType(ic, IWADParameterUC)
                If i = 0 Then
                    eLine = iNode.UC
                    eNode = CType(iNode.UC.Tag, XmlNode)
                    Exit Sub
                Else
                    i -= 1
                End If
            End If
        Next
        Log.Debug.Fail("Node Not found " & iIndex & " /found only:  " & iIndex - i, "")
    End Sub

    ''' <summary>
    ''' Renumbering also recomputes mYP and mCount, and SetHeightFrommYP reads both, so the order of
    ''' these two calls matters.
    ''' </summary>
    Private Sub RecalcHeightRenumbering(Optional ByVal irefreshing As Boolean = True)
        RenumberControls(irefreshing)

        SetHeightFrommYP()
    End Sub

#End Region

    ''' <summary>
    ''' Walks the children from index 0 (bottom) upward, and each line's row number is Count -
    ''' mLabelLineOffset - index. Without a label line, the sample plus two rows give Count 3, so
    ''' index 0 (the sample) gets 3, index 1 gets 2 and index 2 gets 1; with a label line, the label
    ''' gets 0. TabIndex is 5 plus that number, and mYP is rebuilt as the sum of child heights.
    ''' </summary>
    Private Sub RenumberControls(ByVal iRefreshing As Boolean)

        Dim i As Integer = 0
        Dim iUcLine As IWADParameterUC

        mYP = 0 'Height of the Whole Table
        For Each eUcLine As System.Windows.Forms.Control In pnlPanelContent.Controls

            If TypeOf eUcLine Is IWADParameterUC Then
                iUcLine = CType(eUcLine, IWADParameterUC)
                If TypeOf iUcLine Is CtlCollectionLine Then
                    Dim iCtlLine As CtlCollectionLine = CType(iUcLine, CtlCollectionLine)
                    iCtlLine.SetNumber((pnlPanelContent.Controls.Count() - mLabelLineOffset - i).ToString, iRefreshing)

                    eUcLine.TabIndex = 5 + pnlPanelContent.Controls.Count() - mLabelLineOffset - i
                End If
                mYP += iUcLine.UC.Height
                i += 1
            End If
        Next
        ' Excludes the sample and label lines; the example above gives 3 - 0 - 1 = 2.
        mCount = pnlPanelContent.Controls.Count - mLabelLineOffset - 1

        AdjustButtonVisibility()

        txtLabel.Text = mPSParameter.LabelText & " (" & mCount & ")"
        SetLabelFont()
    End Sub

    ''' <summary>
    ''' Only ordered collections react. pnlLeftClipper.Top = btnMoveRowUp.Top marks the move buttons
    ''' as hidden. With two or more rows they are shown and the clipper moves to 80; below two rows
    ''' they are hidden again. The clipper then fills the remaining height, at least 3 pixels.
    ''' </summary>
    Private Sub AdjustButtonVisibility()
        If Me.mPSParameter.MDParam.isOrdered Then
            If mCount >= 2 AndAlso pnlLeftClipper.Top = btnMoveRowUp.Top Then
                btnMoveRowDown.Visible = True
                btnMoveRowUp.Visible = True
                pnlLeftClipper.Top = 80
                pnlLeftClipper.Height = Math.Max(MyBase.Height - pnlLeftClipper.Top, 3)


            ElseIf mCount < 2 AndAlso pnlLeftClipper.Top <> btnMoveRowUp.Top Then
                btnMoveRowDown.Visible = False
                btnMoveRowUp.Visible = False

                pnlLeftClipper.Top = btnMoveRowUp.Top

                pnlLeftClipper.Height = Math.Max(MyBase.Height - pnlLeftClipper.Top, 3)
            End If
            pnlLeftClipper.Height = Math.Max(MyBase.Height - pnlLeftClipper.Top, 3)
        End If

    End Sub

#Region "Collections|Sorting"
    ''' <summary>
    ''' Makes the lines match ChildParams after the model changed, in three passes. The first walks
    ''' lines from the top and model positions from 1, inserting a line wherever the model has a
    ''' node the screen lacks. The second only asserts that each line's row number equals its node's
    ''' index, and the third appends lines for trailing model rows. The method ends by renumbering,
    ''' resizing and raising UCSizeChanged.
    ''' </summary>
    Private Sub alignCollectionMembers()
        Dim lLineIdx As Integer = 0
        Dim lCtrlIdx As Integer = pnlPanelContent.Controls.Count - 1
        Dim iNode As WADcParameterInstance
        Dim ic As IWADParameterUC
        If mLabelLineOffset = 1 Then
            'Adjust Label Control Line 
            ic = CType(pnlPanelContent.Controls.Item(lCtrlIdx), IWADParameterUC)
            ' The label line must be bound to item 0; the cursor then starts on the top row.
            iNode = CType(CType(CType(ic, CtlCollectionLine).Tag, IWADParameterUC).UC.Tag, WADcParameterInstance)
            Log.Trace.Assert(mPSParameter.ChildParams.IndexOf(iNode) = 0 AndAlso CType(ic, CtlCollectionLine).fLineType = CtlCollectionLine.EnumLineType.Label, "No information provided")
            lCtrlIdx -= 1
        End If
        Dim iup As Integer
        ' Walks the lines from the top (the label line is already skipped) and the model positions
        ' from 1. lCtrlIdx stops at 1, so the sample line at index 0 is never compared.
        For iup = 1 To mPSParameter.ChildParams.Count - 1
            Dim lLevelMatch As Boolean = False
            Do
                If lCtrlIdx < 1 Then
                    Exit For
                End If
                ic = CType(pnlPanelContent.Controls.Item(lCtrlIdx), IWADParameterUC)
                iNode = CType(CType(CType(ic, CtlCollectionLine).Tag, IWADParameterUC).UC.Tag, WADcParameterInstance)
                Dim ichildpos As Integer = mPSParameter.ChildParams.IndexOf(iNode)
                ' Line and model agree at this position, so the cursor moves one line down.
                If ichildpos = iup Then
                    lCtrlIdx -= 1
                    lLevelMatch = False
                ElseIf ichildpos > iup Then
                    'Insert a new Control after the Newly moved line
                    iNode = CType(mPSParameter.ChildParams.Item(iup), WADcParameterInstance)
                    ' The model has a node here with no line, as after insertRow. The new line
                    ' appears at index 0 and is moved to index Count - offset - iup, the slot of
                    ' row iup. Example: rows A and B are shown and X is inserted at model position
                    ' 2; Count becomes 4 and X goes to index 2, between A (3) and B (1). The
                    ' insertion lands above the cursor, so lCtrlIdx still points at B.
                    AddLine(iNode, iup.ToString, False)
                    pnlPanelContent.Controls.SetChildIndex(pnlPanelContent.Controls.Item(0), pnlPanelContent.Controls.Count - mLabelLineOffset - iup)
                Else
                    'Problem: ichildpos < iup
                    Log.Debug.Fail("Mismatch", "")
                    Log.Push("Mismatch in order " & ichildpos.ToString & "-" & iup.ToString)
                    lLevelMatch = False
                    lCtrlIdx -= 1
                End If

            Loop While lLevelMatch
        Next

        Dim ncheck As Integer
        Dim ucRowNr As Integer
        ' lLineIdx counts every IWADParameterUC child from the bottom. Item 0 may appear only as
        ' the sample line at index 0 or as the label line at row 0.
        For Each ucpi As System.Windows.Forms.Control In pnlPanelContent.Controls
            If TypeOf ucpi Is IWADParameterUC Then
                ic = CType(ucpi, IWADParameterUC)
                If TypeOf ic Is CtlCollectionLine Then
                    ucRowNr = pnlPanelContent.Controls.Count - mLabelLineOffset - lLineIdx
                    iNode = CType(CType(CType(ic, CtlCollectionLine).Tag, IWADParameterUC).UC.Tag, WADcParameterInstance)
                    ncheck = mPSParameter.ChildParams.IndexOf(iNode)
                    If ncheck = 0 Then
                        Log.Debug.Assert(lLineIdx = 0 AndAlso CType(ic, CtlCollectionLine).fLineType = CtlCollectionLine.EnumLineType.Sample OrElse (mLabelLineOffset = 1 AndAlso ucRowNr = 0 AndAlso CType(ic, CtlCollectionLine).fLineType = CtlCollectionLine.EnumLineType.Label), "No information provided", "")
                    Else
                        Log.Debug.Assert(ncheck = ucRowNr, "Misalignment in index!", "")
                    End If
                End If
                lLineIdx += 1
            End If
        Next

        Dim ip As System.Windows.Forms.Control
        Dim iNum As Integer
        ' Appends lines for model rows that still have none. Example without a label line: the
        ' sample plus 2 rows gives lLineIdx 3; a template plus 3 rows gives a count of 4, so node 3 is
        ' added as row 3.
        Do While (lLineIdx - mLabelLineOffset) < mPSParameter.ChildParams.Count
            iNode = CType(mPSParameter.ChildParams.Item(lLineIdx - mLabelLineOffset), WADcParameterInstance)
            iNum = lLineIdx - mLabelLineOffset
            lLineIdx += AddLine(iNode, iNum.ToString, False)
            ' The new line lands at index 0; moving it to index 1 puts the sample line back at 0,
            ' which keeps it at the bottom.
            ip = pnlPanelContent.Controls.Item(0)
            Log.Debug.Assert(CType(CType(ip, CtlCollectionLine).Tag, System.Windows.Forms.Control).Tag Is CType(mPSParameter.ChildParams.Item(lLineIdx - 1 - mLabelLineOffset), WADcParameterInstance), "No information provided", "")
            pnlPanelContent.Controls.SetChildIndex(ip, 1)
        Loop

        RecalcHeightRenumbering()
        RaiseEvent UCSizeChanged()
    End Sub
#End Region


#Region "Deletion|Creation|Controll|Management"
    ''' <summary>
    ''' Inserts a model row relative to the selected line's node, passing Nothing when none is
    ''' selected and leaving the position to insertRow. alignCollectionMembers then adds the
    ''' matching line.
    ''' </summary>
    Private Sub btnNewRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewRow.Click
        Log.Debug.Assert(Not mPSParameter.IsReadOnly, "Attempt to modify Readonly Collection " & mPSParameter.ParamName, "")

        Dim iSNode As WADcParameterInstance = Nothing
        Dim selcont As CtlCollectionLine = GetSelectedRow()
        If Not selcont Is Nothing Then
            iSNode = CType(CType(selcont.Tag, IWADParameterUC).UC.Tag, WADcParameterInstance)
        End If
        Call mPSParameter.insertRow(iSNode)
        alignCollectionMembers()
        RecalcHeightRenumbering()
    End Sub

#Region "IWADParameterUC"

    Private Sub ctlOrderedCollection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
#End Region
#End Region
#End Region

    ''' <summary>
    ''' Passes the refresh on to every child line.
    ''' </summary>
    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        'Steuerung an den nächsten Knoten weitergeben auf der nächsttieferen Ebene
        For Each icnt As System.Windows.Forms.Control In pnlPanelContent.Controls
            If TypeOf icnt Is IWADParameterUC Then
                Call CType(icnt, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Detaches every child first, then drops the node; exceptions are logged and not rethrown.
    ''' </summary>
    Friend Sub DetachNode() Implements IWADParameterUC.DetachNode
        Try
            Dim ieCont As System.Windows.Forms.Control
            For Each ieCont In pnlPanelContent.Controls
                If TypeOf ieCont Is IWADParameterUC Then
                    CType(ieCont, IWADParameterUC).DetachNode()
                End If
            Next
            mPSParameter = Nothing

        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Focus on any of the five toolbar buttons shows the collection's explanation.
    ''' </summary>
    Private Sub btnExpand_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpand.GotFocus, btnNewRow.GotFocus, btnMoveRowUp.GotFocus, btnMoveRowDown.GotFocus, btnDeleteRow.GotFocus
        RaiseEvent DisplayParameterExplanation(e, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    ''' <summary>
    ''' Only logs a debug failure; no line is rebuilt.
    ''' </summary>
    Private Sub mPSParameter_RecreateDefaultLine(ByVal iSender As Object, ByVal eEventArgs As WADcParameterInstance.WADcParameterInstanceEventArgs) Handles mPSParameter.RecreateDefaultLine
        Log.Debug.Fail("WHYHERE", "")

    End Sub

#Region "Interface|IWADParameterUC"
    ''' <summary>
    ''' Only logs a debug failure; the control keeps its current node.
    ''' </summary>
    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType().Name, "")
    End Sub
#End Region

    ''' <summary>
    ''' Clicking the header shows the collection's explanation.
    ''' </summary>
    Private Sub txtLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLabel.Click
        RaiseEvent DisplayParameterExplanation(e, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    ''' <summary>
    ''' The accessible name combines the header text with the current state and the spacebar hint.
    ''' It is rebuilt after each toggle and at the end of SetNode, so count changes from renumbering
    ''' appear in it only at the next toggle. Tag "x" is asserted never to occur.
    ''' </summary>
    Private Sub MakeExpansionDescription()
        Dim lAccDescription As String = WADR3Text.WADText("936", "Collapse - Expand Button for Group &1.", txtLabel.Text)
        If CStr(btnExpand.Tag) = "-" Then
            btnExpand.AccessibleName = lAccDescription & " " & cAccDescriptionExpanded & " " & cAccDescriptionToDo
        ElseIf CStr(btnExpand.Tag) = "x" Then
            Log.Debug.Assert(False, "Should not happen", "")
        Else
            btnExpand.AccessibleName = lAccDescription & " " & cAccDescriptionCollapsed & " " & cAccDescriptionToDo
        End If
    End Sub
    Private Sub btnExpand_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnExpand.KeyDown
        GlobalConst.KeyShortCuts.cSpace.isKey(e)
    End Sub
End Class
