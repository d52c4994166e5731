' A collapsible group box for a parameter grid: a 16-pixel heading with a label and expand button,
' and below it a child panel (pnlChildren) that SetNode fills from the parameter instance. The
' constructor places the box, calls SetNode to build the children and derive the expanded height,
' and then reads the registry to restore a collapsed state through the click handler. Expansion
' state is kept in btnExpand.Tag ("-" expanded, "+" collapsed) and mirrored to the registry under
' the parameter's ExpansionKey. Update, explanation and size events from the children are raised
' again as this control's own. The collection-line handlers reorder or delete rows both on screen
' and in the underlying XML.
Option Explicit On 

Imports System.Xml
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl


Public Class WADctlParameterCompositeVerticalBox
    Inherits System.Windows.Forms.UserControl
    Implements IWADParameterUC

    ''' <summary>
    ''' Pixel gap left below the children. It is added both to the expanded height and to the
    ''' content panel's height.
    ''' </summary>
    Public Const cExtraSpaceAfterGroup As Integer = 2
    Private mPSParameter As WADServices.WADcParameterInstance
    Friend Event UCSizeChanged() Implements IWADParameterUC.UCSizeChanged
    Friend Event PostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs) Implements _
        IWADParameterUC.DisplayParameterExplanation

    'Field
    Public mFirstColWidthRec As Integer = -1

    Private mXP As Integer = 0
    ''' <summary>
    ''' Total height of the child controls. SetNode takes it from pnlChildren, RenumberControls
    ''' re-sums it, and SetHeightFrommYP derives every other height from it.
    ''' </summary>
    Private mYP As Integer = 0
    Private mWidth As Integer = 500
    ''' <summary>
    ''' Height the expand button restores: mYP plus the 16-pixel heading plus cExtraSpaceAfterGroup.
    ''' For children 50 high this is 68.
    ''' </summary>
    Private mExpandedHeight As Integer = 66
    Private mCount As Integer = 0

    ''' <summary>
    ''' Accessibility text fragments that MakeExpansionDescription joins behind the base
    ''' description.
    ''' </summary>
    Private cAccDescriptionCollapsed As String = WADR3Text.WADText("933", "State: Collapsed.")
    Private cAccDescriptionExpanded As String = WADR3Text.WADText("934", "State: Expanded.")
    Private cAccDescriptionToDo As String = WADR3Text.WADText("935", "Press spacebar to change state.")


    'This Contructor is only for the Page Designer
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub 'New


    ''' <summary>
    ''' eHeight returns the final height after any collapse from the registry, so the caller can
    ''' place the next control directly below.
    ''' </summary>
    Public Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, _
        ByVal iWidth As Integer, ByRef eHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Top = iY
        Left = iX
        MyBase.Width = iWidth
        mWidth = iWidth
        ' Starts at heading height; SetNode raises it to the expanded height unless the button tag
        ' reads "+".
        MyBase.Height = 16
        mFirstColWidthRec = iFirstColWidth
        btnExpand.Image = PropColors.cImgExpanded
        SetNode(iParam)
        ' The stored value defaults to True (expanded). The click handler toggles on
        ' btnExpand.Tag, so this collapses the box only while the tag reads "-". It also writes
        ' False back to the registry and raises UCSizeChanged.
        If Not Common.BExRegistryServices.RegistryGetBool("WAD\Expansion", iParam.ExpansionKey, True) Then
            btnExpand_Click(Nothing, Nothing)
        End If
        ' Read after the possible collapse, so a collapsed box reports 16.
        eHeight = MyBase.Height
        txtLabel.Font = WADPropertyGridColors.cFontCompositeLabel

    End Sub
#Region "Expansion"                                     ' All routines for hiding and showing contents'

    Public Property Level() As Integer
        Get
            ' Returning Nothing from an Integer property yields 0, and the setter discards its
            ' value.
            Return Nothing
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The shadowing setter rejects any value other than 16 with an exception and stores nothing
    ''' even for 16. Real height changes go through MyBase.Height.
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


    ''' <summary>
    ''' Re-raises the explanation with this control as sender and the arguments unchanged.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub

    ''' <summary>
    ''' Child updates are passed on with this group as sender, so the parent sees the group as the
    ''' source.
    ''' </summary>
    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Handles pnlChildren.PriorUpdate
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Handles pnlChildren.PostUpdate
        RaiseEvent PostUpdate(Me, args)
    End Sub

    ''' <summary>
    ''' Builds fresh arguments from a raw source object and tag, with this control as their owner.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, e, eTag))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, e, eTag))
    End Sub

    ''' <summary>
    ''' A Nothing node is ignored and the previous state is kept. The label falls back to ParamName
    ''' when LabelText is Nothing.
    ''' </summary>
    Public Sub SetNode(ByVal iNode As WADServices.WADcParameterInstance)
        If iNode Is Nothing Then
        Else
            mPSParameter = iNode
            'TEXT
            If iNode.LabelText Is Nothing Then txtLabel.Text = iNode.ParamName Else txtLabel.Text = iNode.LabelText

            ' The tooltip shows the description, or the parameter name when there is none,
            ' followed by LabelText in brackets.
            If iNode.LabelDescription Is Nothing Then
                PSParameterSet.ctlTooltip.SetToolTip(txtLabel, iNode.ParamName & " [" & iNode.LabelText & "]")
            Else
                PSParameterSet.ctlTooltip.SetToolTip(txtLabel, iNode.LabelDescription & " [" & iNode.LabelText & "]")
            End If
            mXP = 16
            mYP = 0
            ' The content sits to the right of the 16-pixel indent column.
            pnlPanelContent.Width = MyBase.Width - 16
            pnlChildren.FirstColWidthRec = mFirstColWidthRec - 16 'Bug 1026276
            pnlChildren.SetParameterset(iNode, 1, False)
            ' Read after SetParameterset so it reflects the rows that the child panel laid out.
            mYP = CType(pnlChildren, Control).Height
            SetHeightFrommYP()
            SetLabelFont()
            MakeExpansionDescription()
        End If
    End Sub

    Private Sub SetHeightFrommYP()
        ' Example: children 40 high give an expanded height of 40 + 16 + 2 = 58.
        mExpandedHeight = mYP + 16 + cExtraSpaceAfterGroup
        ' A collapsed box keeps its heading height; the expand button restores mExpandedHeight.
        If CStr(btnExpand.Tag) <> "+" Then MyBase.Height = mExpandedHeight
        ' The content panel includes the gap below the children; the child panel itself does not.
        pnlPanelContent.Height = mYP + cExtraSpaceAfterGroup
        CType(pnlChildren, Control).Height = mYP
        ' The bracket spans only the children: the expanded height minus the header and the gap,
        ' which equals mYP.
        pnlWADODKL.Height = mExpandedHeight - 16 - cExtraSpaceAfterGroup
        BackColor = WADPropertyGridColors.cBGColorLabel
        pnlChildren.BackColor = WADPropertyGridColors.cBGColorCompositePanel

    End Sub

    Public Sub SetLabelFont()
    End Sub


    ''' <summary>
    ''' Toggles expansion on the button tag and persists the new state. Exceptions, including any
    ''' from handlers of the raised events, are traced and not passed to the caller.
    ''' </summary>
    Private Sub btnExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpand.Click
        Try
            ' Every toggle first shows this group's explanation.
            RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
            If CStr(btnExpand.Tag) = "-" Then
                MyBase.Height = 16
                btnExpand.Image = PropColors.cImgExpand
                btnExpand.Tag = "+"
                Common.BExRegistryServices.RegistrySetBool("WAD\Expansion", mPSParameter.ExpansionKey, False)
                RaiseEvent UCSizeChanged()
            Else
                ' Restores the height most recently computed by SetHeightFrommYP.
                MyBase.Height = mExpandedHeight 'only temporary ( always use original height)
                btnExpand.Image = PropColors.cImgExpanded
                btnExpand.Tag = "-"
                Common.BExRegistryServices.RegistrySetBool("WAD\Expansion", mPSParameter.ExpansionKey, True)
                RaiseEvent UCSizeChanged()
            End If
            ' Rebuilt after the tag changes, so screen readers announce the new state.
            MakeExpansionDescription()
        Catch ex As Exception
            Log.Trace.Exception(ex, Nothing)
        End Try

    End Sub

#End Region

#Region "CollectionLine Handler"

    ''' <summary>
    ''' Acts on the first selected line in control order and does nothing when no line is selected.
    ''' The down and delete buttons below work the same way.
    ''' </summary>
    Private Sub btnMVUP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lLine As CtlCollectionLine = GetSelectedRow()
        If lLine Is Nothing Then
            'OK
        Else : lLine.RaiseMoveUp()
        End If
    End Sub

    Private Sub btnMVDOWN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lLine As CtlCollectionLine = GetSelectedRow()
        If lLine Is Nothing Then
            'OK
        Else : lLine.RaiseMoveDown()
        End If
    End Sub

    Private Sub btnDEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lLine As CtlCollectionLine = GetSelectedRow()
        If lLine Is Nothing Then
            'OK
        Else : lLine.RaiseRowDeleted()
        End If
    End Sub

    'Handle Move UP for Row - Move the Object UP in the Screen
    Private Sub Handle_MoveUp(ByVal Sender As Object, ByVal eArgs As EventArgs)
        Dim lLine As CtlCollectionLine = CType(Sender, CtlCollectionLine)
        ' In this control a higher child index pairs with an earlier position in the XML: moving
        ' up raises the index by one and moves the node before its previous sibling.
        Dim lIndex As Integer = pnlPanelContent.Controls.IndexOf(lLine)
        ' The last index cannot be raised any further, so nothing happens there.
        If lIndex < pnlPanelContent.Controls.Count - 1 Then 'first row 0 - 1 see next line !!
            pnlPanelContent.Controls.SetChildIndex(lLine, lIndex + 1)
            ' The XmlNode is reached through the line's Tag, an IWADParameterUC whose UC.Tag holds
            ' the node.
            MoveNodeUp(CType(CType(lLine.Tag, IWADParameterUC).UC.Tag, XmlNode))
        End If
    End Sub

    'Handle Move Down for Row - Move the Object Down in the Screen
    Private Sub Handle_MoveDown(ByVal Sender As Object, ByVal eArgs As EventArgs)
        Dim lLine As CtlCollectionLine = CType(Sender, CtlCollectionLine)
        Dim lIndex As Integer = pnlPanelContent.Controls.IndexOf(lLine)
        ' Only lines at index 2 or above move, to index - 1, so a moved line never takes index 0.
        If lIndex > 1 Then 'first row 0 - 1 see next line !!
            pnlPanelContent.Controls.SetChildIndex(lLine, lIndex - 1)
            MoveNodeDown(CType(CType(lLine.Tag, IWADParameterUC).UC.Tag, XmlNode))
        End If
    End Sub

    'handle delete row - Delete current row from screen and from XML
    Private Sub Handle_RowDeleted(ByVal Sender As Object, ByVal eArgs As EventArgs)
        ' The handlers are detached before disposal so no events reach the disposed line. Then the
        ' XML node is removed, the control removed and disposed, and heights and numbers are
        ' recomputed.
        RemoveHandler CType(Sender, CtlCollectionLine).RowDeleted, AddressOf Handle_RowDeleted
        RemoveHandler CType(Sender, CtlCollectionLine).MoveDown, AddressOf Handle_MoveDown
        RemoveHandler CType(Sender, CtlCollectionLine).MoveUp, AddressOf Handle_MoveUp
        Dim lNode As System.Xml.XmlNode = CType(CType(CType(Sender, CtlCollectionLine).Tag, IWADParameterUC).UC.Tag, XmlNode)
        lNode.ParentNode.RemoveChild(lNode)
        pnlPanelContent.Controls.Remove(CType(Sender, Control))
        CType(Sender, Control).Dispose()
        RecalcHeight(True)
    End Sub

    'Handle change of selection - if I como clicked then remove selection from all other line buttons
    Private Sub Handle_SelectionChanged(ByVal Sender As Object, ByVal eArgs As EventArgs)
        Dim lLine As CtlCollectionLine = CType(Sender, CtlCollectionLine)
        ' With Shift held, other selections stay, which allows multiple selection. Otherwise this
        ' line becomes the only selected one.
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) <> 0 Then Exit Sub
        AssureRadioSelection(lLine)
    End Sub
    'Handle PrioUpdate just swallow it
    Private Sub Handle_PriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        Log.Debug.Fail("TODO SAMPLELINEMOVE2", "")
    End Sub

    ''' <summary>
    ''' Clears Selected on every other selected collection line, leaving iObj as the one selection.
    ''' </summary>
    Private Sub AssureRadioSelection(ByVal iObj As CtlCollectionLine)
        Dim lCtl As Control, lSel As Boolean
        For Each lCtl In pnlPanelContent.Controls
            lSel = False
            If IsSelectionButton(lCtl, lSel) Then
                If lSel And lCtl IsNot iObj Then
                    CType(lCtl, CtlCollectionLine).Selected = False
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Removes the node and reinserts it before its previous sibling, which swaps the two. Callers
    ''' are expected to pass a node that has a previous sibling.
    ''' </summary>
    Private Sub MoveNodeUp(ByVal iNode As XmlNode)
        Dim lColl As XmlNode
        Dim lPrev As XmlNode
        lColl = iNode.ParentNode
        lPrev = iNode.PreviousSibling
        If lPrev Is Nothing Then
            Log.Debug.Fail("Attempt to move past beginning of colleciton " & iNode.OuterXml & vbCrLf & " Coll=" & lColl.OuterXml, "")
            Log.Push("$ Attempt to move past beginning of colleciton " & iNode.OuterXml & vbCrLf & " Coll=" & lColl.OuterXml)
        End If
        lColl.RemoveChild(iNode)
        lColl.InsertBefore(iNode, lPrev)
    End Sub

    ''' <summary>
    ''' Mirror of MoveNodeUp: reinserts the node after its next sibling, so it expects a node that
    ''' has one.
    ''' </summary>
    Private Sub MoveNodeDown(ByVal iNode As XmlNode)
        Dim lColl As XmlNode
        Dim lNex As XmlNode
        lColl = iNode.ParentNode
        lNex = iNode.NextSibling
        If lNex Is Nothing Then
            Log.Debug.Fail("Attempt to move past end of colleciton " & iNode.OuterXml & vbCrLf & " Coll=" & lColl.OuterXml, "")
            Log.Push("$ Attempt to move past beginning of colleciton " & iNode.OuterXml & vbCrLf & " Coll=" & lColl.OuterXml)
        End If
        lColl.RemoveChild(iNode)
        lColl.InsertAfter(iNode, lNex)
    End Sub

    ''' <summary>
    ''' Returns the first selected collection line in control order, or Nothing.
    ''' </summary>
    Private Function GetSelectedRow() As CtlCollectionLine
        For Each lCont As Control In pnlPanelContent.Controls
            Dim lSel As Boolean = False
            If IsSelectionButton(lCont, lSel) Then
                If lSel Then
                    Return CType(lCont, CtlCollectionLine)
                End If
            End If
        Next
        Return Nothing
    End Function

    'Is current Control a selection button (= Radio Button) and which selection state
    Private Function IsSelectionButton(ByVal ic As Control, ByRef eSel As Boolean) As Boolean
        If TypeOf ic Is CtlCollectionLine Then
            eSel = CType(ic, CtlCollectionLine).Selected
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Counts only parameter controls and skips others. Example: iIndex 5 with 3 such controls
    ''' leaves lCall at 2, and the log reports that 3 were found.
    ''' </summary>
    Private Sub GetNthRow(ByVal iIndex As Integer, ByVal eLine As Control, ByVal eNode As XmlNode)
        Dim lCall As Integer = iIndex
        For Each lC As Control In pnlPanelContent.Controls
            If TypeOf lC Is IWADParameterUC Then
                Dim lUC As IWADParameterUC = CType(lC, IWADParameterUC)
                If lCall = 0 Then
                    eLine = lUC.UC
                    eNode = CType(lUC.UC.Tag, XmlNode)
                    Exit Sub
                Else : lCall -= 1
                End If
            End If
        Next
        Log.Debug.Fail("Node Not found " & iIndex & " /found only:  " & iIndex - lCall, "")
    End Sub

    ''' <summary>
    ''' Renumbering runs first because it recomputes mYP, which SetHeightFrommYP needs.
    ''' </summary>
    Private Sub RecalcHeight(ByVal iRefreshing As Boolean)
        RenumberControls(iRefreshing)
        SetHeightFrommYP()
    End Sub

    ''' <summary>
    ''' Row numbers are Count minus the running count of parameter controls. With three lines and no
    ''' other controls, indices 0, 1 and 2 get 3, 2 and 1. mYP becomes the summed height of every
    ''' parameter control.
    ''' </summary>
    Private Sub RenumberControls(ByVal iRefreshing As Boolean)
        Dim lCtl As Control
        Dim lCnt As Integer = 0
        mYP = 0
        For Each lCtl In pnlPanelContent.Controls
            If TypeOf lCtl Is IWADParameterUC Then
                Dim lUC As IWADParameterUC = CType(lCtl, IWADParameterUC)
                If TypeOf lUC Is CtlCollectionLine Then   'not generic for composite container
                    CType(lUC, CtlCollectionLine).SetNumber((pnlPanelContent.Controls.Count - lCnt).ToString, iRefreshing)
                End If

                mYP += lUC.UC.Height
                lCnt += 1
            End If
        Next
    End Sub

#End Region

    Private Sub btnNewRow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    'Refresh. Esp for the Dropdowns 
    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        ' Forwards the refresh to each parameter control directly in the content panel; those
        ' controls handle their own children.
        For Each lCont As Control In pnlPanelContent.Controls
            If TypeOf lCont Is IWADParameterUC Then
                CType(lCont, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    'Detach Parameterset from visible controls
    Friend Sub DetachNode() Implements IWADParameterUC.DetachNode
        ' Walks pnlChildren, not pnlPanelContent, then drops the parameter reference. Errors are
        ' logged and not rethrown.
        Try
            For Each lCont As Control In pnlChildren.Controls
                If TypeOf lCont Is IWADParameterUC Then
                    CType(lCont, IWADParameterUC).DetachNode()
                End If
            Next
            mPSParameter = Nothing
        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Giving focus to the button shows the group's explanation, as a click does.
    ''' </summary>
    Private Sub btnExpand_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpand.GotFocus
        RaiseEvent DisplayParameterExplanation(e, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Private Sub pnlChildren_DisplayParameterExplanation(ByVal eSender As System.Object, ByVal iExplanation As IParameterExplanationEventArgs) Handles pnlChildren.DisplayParameterExplanation
        RaiseEvent DisplayParameterExplanation(eSender, iExplanation)
    End Sub

    ''' <summary>
    ''' A child size change recomputes this group's heights and then passes the change up, so
    ''' enclosing containers lay out again.
    ''' </summary>
    Private Sub pnlChildren_UCSizeChanged() Handles pnlChildren.UCSizeChanged
        RecalcHeight(False)
        RaiseEvent UCSizeChanged()      'not sure if we should feed back event
    End Sub


    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As com.sap.bi.et.wad.WADServices.WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType.Name, "")
    End Sub

    Private Sub txtLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLabel.Click
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    ''' <summary>
    ''' Keeps the content beside the bracket panel and stretches the child panel to the same width.
    ''' </summary>
    Private Sub WADctlParameterCompositeVerticalBox_Resize( _
        ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        pnlPanelContent.Width = MyBase.Width - pnlWADODKL.Width
        CType(pnlChildren, Control).Width = pnlPanelContent.Width
    End Sub


    ''' <summary>
    ''' Builds the button's accessible name from the label text plus the state: "-" gives the
    ''' expanded text, "x" is asserted never to occur, and any other tag gives the collapsed text.
    ''' </summary>
    Private Sub MakeExpansionDescription()

        Dim ldescBase As String = WADR3Text.WADText("936", "Collapse - Expand Button for Group &1.", txtLabel.Text)
        If CStr(btnExpand.Tag) = "-" Then
            btnExpand.AccessibleName = ldescBase & " " & cAccDescriptionExpanded & " " & cAccDescriptionToDo
        ElseIf CStr(btnExpand.Tag) = "x" Then
            Log.Debug.Assert(False, "Should not happen", "")
        Else
            btnExpand.AccessibleName = ldescBase & " " & cAccDescriptionCollapsed & " " & cAccDescriptionToDo
        End If
    End Sub


    ''' <summary>
    ''' Passes each key press on the expand button to the shared space-key shortcut check.
    ''' </summary>
    Private Sub btnExpand_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnExpand.KeyDown
        GlobalConst.KeyShortCuts.cSpace.isKey(e)
    End Sub
End Class
