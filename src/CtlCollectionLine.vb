' A Windows Forms panel that forms one row of a collection editor: a selection button on the left
' plus child parameter controls that it hosts and whose events it relays. The line type decides
' how the row looks and what it may do: Sample rows show "*", Label rows are disabled and plain,
' and only Numbered and UnNumbered rows can be selected, deleted or moved. Selection changes
' through clicks, Tab and Delete keys, and focus entering or leaving the button. SetColorAndAlign
' repaints the row and raises SelectionChanged. RegisterEventsForChildren must run after the
' children are added, so that their update, explanation and size events are re-raised with this
' row as sender.
Partial Public Class CtlCollectionLine
    Inherits System.Windows.Forms.Panel
    Implements IWADParameterUC

#Region "for debugging purposes"


    ''' <summary>
    ''' This constructor sets no line type, so fLineType keeps its Numbered default and
    ''' mInitializing stays True.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        InitializeComponent()
        Me.pnlSelectionBtn.Image = PropColors.cImgHeadNotSelected
    End Sub

#End Region

    Friend Sub New(ByVal iNr As String, ByVal iLineType As EnumLineType)
        MyBase.new()
        InitializeComponent()
        ' An UnNumbered row wraps its number in parentheses, so "3" is shown as "(3)"; other types
        ' show it unchanged.
        Me.pnlSelectionBtn.Text = CStr(IIf(iLineType = EnumLineType.UnNumbered, "(" & iNr & ")", iNr))
        Me.mInitializing = False
        ' A disabled button gets no click, key or focus events, so a Label row cannot be selected
        ' or deleted through it.
        If iLineType = EnumLineType.Label Then
            Me.pnlSelectionBtn.Image = Nothing
            Me.pnlSelectionBtn.BackColor = System.Drawing.Color.Red
            Me.pnlSelectionBtn.Text = " "
            Me.pnlSelectionBtn.Enabled = False
        End If
        fLineType = iLineType
        ' Runs after fLineType is set and only deselects, so no SelectionChanged is raised while
        ' constructing.
        Me.Selected = False
        ' Selected = False has already set this image; the Label branch below replaces it with the
        ' plain one.
        Me.pnlSelectionBtn.Image = PropColors.cImgHeadNotSelected
        If iLineType = EnumLineType.Label Then
            Me.pnlSelectionBtn.Image = PropColors.cImgHeadPlain
            Me.pnlSelectionBtn.BackColor = WADServices.WADPropertyGridColors.cBGCompositeLineUnSelected
        End If
    End Sub

    Private mInitializing As Boolean = True


#Region "public declarations "
    Friend Delegate Sub RowDeletedEventHandler(ByVal Sender As Object, ByVal eArgs As EventArgs)
    Friend Delegate Sub MoveUpEventHandler(ByVal Sender As Object, ByVal eArgs As EventArgs)
    Friend Delegate Sub MoveDownEventHandler(ByVal Sender As Object, ByVal eArgs As EventArgs)
    Friend Delegate Sub SelectionChangedEventHandler(ByVal Sender As Object, ByVal eArgs As EventArgs)

    ''' <summary>
    ''' The Numbered and UnNumbered types gate selection, deletion and moving; Tab2 only excludes
    ''' Sample.
    ''' </summary>
    Friend Enum EnumLineType
        Sample = 1          'is a sample line
        Numbered = 2        'normal line
        UnNumbered = 3      'Closing line
        Label = 4           'for composite label
    End Enum


    Friend Shadows Event RowDeleted As RowDeletedEventHandler
    Friend Shadows Event MoveUp As MoveUpEventHandler
    Friend Shadows Event MoveDown As MoveDownEventHandler
    Friend Shadows Event SelectionChanged As SelectionChangedEventHandler

#End Region


#Region "Private declarations "

    ''' <summary>
    ''' Defaults to Numbered, which is what the parameterless constructor leaves in place.
    ''' </summary>
    Friend fLineType As EnumLineType = EnumLineType.Numbered

    Protected oSelected As Boolean

#End Region

#Region " Implementation of  IWADParameterUC"


    Friend ReadOnly Property UC() As System.Windows.Forms.Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property


    Friend Event UCSizeChanged() Implements IWADParameterUC.UCSizeChanged


    ''' <summary>
    ''' Through the interface the row always reports a height of 16. Any other value throws, so
    ''' setting 20 fails with "Height must be fixed20". The real panel height is changed only
    ''' through MyBase in Handle_UCSizeChanged.
    ''' </summary>
    Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return 16 'AutoHeight and Runtime only
        End Get
        Set(ByVal Value As Integer)
            If Value <> 16 Then
                Throw New WADServices.ParameterSetResizeException("Height must be fixed" & Value.ToString)
            Else
                'do nothing
            End If
        End Set
    End Property

    Shadows Property Width() As Integer Implements IWADParameterUC.Width
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property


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

    Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements IWADParameterUC.ForceReSize
        'nothing to do
    End Sub


    Friend Event PostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PriorUpdate

    Friend Event DisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs) Implements IWADParameterUC.DisplayParameterExplanation
    ''' <summary>
    ''' Re-raises the child's event with this row as sender and drops the child's own sender.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub

    ''' <summary>
    ''' Adds up the heights of every child except the selection button and gives the sum to both the
    ''' panel and the button. For example, children of 16 and 32 give 48. It then raises
    ''' UCSizeChanged so the container can lay out again.
    ''' </summary>
    Friend Sub Handle_UCSizeChanged()
        Dim ichildht As Integer
        For Each iControl As Control In Me.Controls
            If iControl IsNot pnlSelectionBtn Then
                ichildht = ichildht + iControl.Height
            End If
        Next
        MyBase.Height = ichildht
        Me.pnlSelectionBtn.Height = ichildht
        RaiseEvent UCSizeChanged()
    End Sub


    Friend Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PriorUpdate(Me, args)
    End Sub
    Friend Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PostUpdate(Me, args)
    End Sub
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        ' If e is not a Control or eTag is not a WADcParameterInstance, CType throws
        ' InvalidCastException.
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, System.Windows.Forms.Control), CType(eTag, WADServices.WADcParameterInstance)))
    End Sub
    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, System.Windows.Forms.Control), CType(eTag, WADServices.WADcParameterInstance)))
    End Sub
    ''' <summary>
    ''' Children that do not implement IWADParameterUC make CType throw; the Catch skips them. Each
    ''' call adds the handlers again, so calling it twice makes every child event relay twice.
    ''' </summary>
    Friend Sub RegisterEventsForChildren()
        Dim iCtl As Control
        For Each iCtl In Me.Controls
            Try
                With CType(iCtl, IWADParameterUC)
                    AddHandler .PostUpdate, AddressOf EchoPostUpdate
                    AddHandler .PriorUpdate, AddressOf EchoPriorUpdate
                    AddHandler .DisplayParameterExplanation, AddressOf EchoDisplayParameterExplanation

                    AddHandler .UCSizeChanged, AddressOf Handle_UCSizeChanged
                End With
            Catch IgnoredEx As Exception
                'object hat anderen Typ (tab-control?)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Only children that implement IWADParameterUC are refreshed; the others are left alone.
    ''' </summary>
    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        Dim iCtl As Control
        For Each iCtl In Me.Controls
            If TypeOf iCtl Is IWADParameterUC Then
                CType(iCtl, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    Friend Sub DetachNode() Implements IWADParameterUC.DetachNode
        Dim iCtl As Control
        ' The Try wraps the whole loop, so one child that throws stops DetachNode for the children
        ' after it; the exception is only logged.
        Try
            For Each iCtl In Me.Controls
                If TypeOf iCtl Is IWADParameterUC Then
                    CType(iCtl, IWADParameterUC).DetachNode()
                End If
            Next
        Catch ex As Exception
            com.sap.bi.et.common.appl.Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADServices.WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        ' Only logs a debug failure; the node is not replaced.
        com.sap.bi.et.common.appl.Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType().Name, "")
    End Sub

#End Region

#Region "Selection Methods"

    ''' <summary>
    ''' The setter always repaints, even when the value does not change. Through SetColorAndAlign it
    ''' raises SelectionChanged only when the new value is True.
    ''' </summary>
    Friend Property Selected() As Boolean
        Get
            Return oSelected
        End Get
        Set(ByVal Value As Boolean)
            oSelected = Value
            SetColorAndAlign()
        End Set
    End Property

    Public Sub Clicked(ByVal e As Object, ByVal iargs As System.EventArgs) Handles pnlSelectionBtn.Click
        ' Sample and Label rows ignore clicks; the other two types toggle their selection.
        If (Me.fLineType = EnumLineType.Numbered OrElse Me.fLineType = EnumLineType.UnNumbered) Then
            oSelected = Not oSelected
            SetColorAndAlign()
        End If
    End Sub

    ''' <summary>
    ''' Handles keys pressed on the panel itself: Tab toggles the selection like a click, and Delete
    ''' asks to remove the row.
    ''' </summary>
    Public Sub Tab(ByVal e As Object, ByVal iargs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (Me.fLineType = EnumLineType.Numbered OrElse Me.fLineType = EnumLineType.UnNumbered) Then
            If WADconst.GlobalConst.KeyShortCuts.cTab.isKey(iargs) Then
                Clicked(Nothing, Nothing)
            End If
            If WADconst.GlobalConst.KeyShortCuts.cDelete.isKey(iargs) Then
                RaiseRowDeleted()
            End If
        End If
    End Sub

    Public Sub Tab2(ByVal e As Object, ByVal iargs As System.Windows.Forms.KeyEventArgs) Handles pnlSelectionBtn.KeyDown
        ' Label rows pass this check, but Clicked and RaiseRowDeleted test the type again, so for
        ' them nothing happens.
        If (Not (Me.fLineType = EnumLineType.Sample)) Then
            If WADconst.GlobalConst.KeyShortCuts.cTab.isKey(iargs) Then
                Clicked(Nothing, Nothing)
            End If
            If WADconst.GlobalConst.KeyShortCuts.cDelete.isKey(iargs) Then
                RaiseRowDeleted()
            End If
        End If
    End Sub


    Public Sub Handle_Enter(ByVal e As Object, ByVal iargs As System.EventArgs) Handles pnlSelectionBtn.Enter
        If (Me.fLineType = EnumLineType.Numbered OrElse Me.fLineType = EnumLineType.UnNumbered) Then
            ' The row is selected on focus only when no mouse button is down. A click already
            ' toggles through Clicked, and selecting here as well would let that toggle undo it.
            If System.Windows.Forms.Control.MouseButtons = Windows.Forms.MouseButtons.None Then
                Selected = True
            End If
        End If
    End Sub

    Public Sub Handle_leave(ByVal e As Object, ByVal iargs As System.EventArgs) Handles pnlSelectionBtn.Leave
        If (Me.fLineType = EnumLineType.Numbered OrElse Me.fLineType = EnumLineType.UnNumbered) Then
            ' Holding Shift, or pressing a mouse button, keeps the row selected when focus leaves,
            ' so several rows can stay selected.
            If (System.Windows.Forms.Control.MouseButtons = Windows.Forms.MouseButtons.None) AndAlso (Control.ModifierKeys And Keys.Shift) = 0 Then
                Selected = False
            End If
        End If
    End Sub


#End Region

#Region "Align"

    Friend Sub SetColorAndAlign()
        If oSelected Then
            Me.BackColor = WADServices.WADPropertyGridColors.cBGCompositeLineSelected
            pnlSelectionBtn.BackColor = WADServices.WADPropertyGridColors.cBGCompositeLineSelected
            pnlSelectionBtn.Image = PropColors.cImgHeadSelected
        Else
            Me.BackColor = WADServices.WADPropertyGridColors.cBGColorTopline
            pnlSelectionBtn.BackColor = WADServices.WADPropertyGridColors.cBGCompositeLineUnSelected
            pnlSelectionBtn.Image = PropColors.cImgHeadNotSelected


        End If
        ' Deselecting raises no event, so listeners only hear about rows that become selected.
        If oSelected Then
            RaiseEvent SelectionChanged(Me, Nothing)
        End If
    End Sub

#End Region

#Region "Row-related"

    Friend Sub RaiseRowDeleted()
        If (Me.fLineType = EnumLineType.Numbered OrElse Me.fLineType = EnumLineType.UnNumbered) Then
            RaiseEvent RowDeleted(Me, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Closing (UnNumbered) rows may move up, but RaiseMoveDown below accepts only Numbered rows.
    ''' </summary>
    Friend Sub RaiseMoveUp()
        If (Me.fLineType = EnumLineType.Numbered OrElse Me.fLineType = EnumLineType.UnNumbered) Then
            RaiseEvent MoveUp(Me, Nothing)
        End If
    End Sub
    Friend Sub RaiseMoveDown()
        If (Me.fLineType = EnumLineType.Numbered) Then
            RaiseEvent MoveDown(Me, Nothing)
        End If
    End Sub


#End Region

#Region " Set Number on Line"

    ''' <summary>
    ''' The number from the last SetNumber call; it decides whether the children need a refresh.
    ''' </summary>
    Private pLastNumber As String = ""
    ''' <summary>
    ''' Shows iString according to the line type and sets the tooltip, ignoring any tooltip errors.
    ''' The children are refreshed only when the number differs from pLastNumber and iRefreshing is
    ''' True. For an UnNumbered row, "4" is shown as "(4)" but "4" is compared. Sample rows always
    ''' compare "*".
    ''' </summary>
    Friend Sub SetNumber(ByVal iString As String, ByVal iRefreshing As Boolean)
        Dim iNeueString As String = iString
        Select Case Me.fLineType
            Case EnumLineType.Sample
                pnlSelectionBtn.Text = "*"
                iNeueString = "*"
            Case EnumLineType.Numbered
                pnlSelectionBtn.Text = iString
                Try
                    WADServices.PSParameterSet.ctlTooltip.SetToolTip(pnlSelectionBtn, iString)
                Catch ex As Exception
                    'pass 
                End Try
            Case EnumLineType.UnNumbered
                pnlSelectionBtn.Text = "(" & iString & ")"
                Try
                    WADServices.PSParameterSet.ctlTooltip.SetToolTip(pnlSelectionBtn, "(" & iString & ")")
                Catch ex As Exception
                    'pass 
                End Try
            Case EnumLineType.Label
                pnlSelectionBtn.Text = ""

                Try
                    WADServices.PSParameterSet.ctlTooltip.SetToolTip(pnlSelectionBtn, "Label line")
                Catch ex As Exception
                    'pass 
                End Try
        End Select
        If iNeueString <> pLastNumber Then
            If iRefreshing Then
                RefreshControl()
                pLastNumber = iNeueString
            End If
        End If
        ' The number is stored even when no refresh ran. So ("2", False) and then ("2", True)
        ' never refresh, because the second call sees no change.
        pLastNumber = iNeueString
    End Sub
#End Region
End Class
