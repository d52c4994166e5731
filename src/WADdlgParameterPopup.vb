' A form hosts a property table for one parameter instance and acts as an IWADParameterUC itself.
' The constructor places and sizes the form, then SetNode loads the parameter into ctlPropTable.
' Update events from the table or from child controls are raised again through the interface
' events. Refresh and detach calls are passed down to each direct child that implements
' IWADParameterUC. The form closes only after OK is pressed; any other close is cancelled after a
' message.
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.wadconst


Partial Public Class WADdlgParameterPopup
    Inherits com.sap.bi.et.wad.ui.Forms.Form
    Implements IWADParameterUC

    Private Property mColWidth() As Integer
        Get
            ' With mColumns at 0 the divisor becomes 1, so a 400-pixel-wide form gives 400 \ 1 -
            ' 10 = 390 per column.
            Return (MyBase.Width \ Math.Max(1, mColumns)) - 10
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property
    ''' <summary>
    ''' Holds the optional first-column width from the constructor, -1 when the caller gives none.
    ''' </summary>
    Private mFirstColWidthRec As Integer = -1
    Private mColumns As Integer = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Top = iY
        Me.Left = iX
        ' MyBase is used because this class shadows Height with a fixed value of 16, and its
        ' setter would throw for any other height.
        MyBase.Width = iWidth
        MyBase.Height = iHeight
        mFirstColWidthRec = iFirstColWidth
        ' isRoot is passed as False, so the table is loaded as a non-root parameter set.
        SetNode(iParam, False)
    End Sub

    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub
    Private mAttributeVal As IWADParameterUC

    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PostUpdate(Me, args)
    End Sub

    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        ' The sender is converted to the Control and the tag to the parameter instance; DirectCast
        ' throws InvalidCastException if the tag is any other type.
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), DirectCast(eTag, WADcParameterInstance)))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), DirectCast(eTag, WADcParameterInstance)))
    End Sub

    Friend ReadOnly Property UC() As System.Windows.Forms.Control Implements IWADParameterUC.UC
        Get
            ' The form itself is the control that callers place and size through the interface.
            UC = Me
        End Get
    End Property


    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged


    Public Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return 16
        End Get
        Set(ByVal Value As Integer)
            ' Only 16 is accepted, which matches what the getter reports; any other value raises
            ' ParameterSetResizeException.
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

    '-----------------------------------------------------------------------------------------------
    Private mXP As Integer
    Private mYP As Integer
    '-----------------------------------------------------------------------------------------------

    Friend Overloads Sub SetNode(ByVal iNode As WADcParameterInstance, Optional ByVal isRoot As Boolean = False)
        If iNode IsNot Nothing Then
            ' The layout origin goes back to 0,0 before each load, so Control_resized places
            ' columns from the left edge.
            mXP = 0
            mYP = 0
            Me.Text = WADR3Text.WADText("939", "Edit Parameter")
            ' The Load handler sets this label again when the form is shown, so this heading is
            ' replaced by the generic one.
            Me.txtTopName.Text = WADR3Text.WADText("940", "Edit the Parameter '&1'", iNode.LabelText)
            ' The load into the table is wrapped between SetRefresh(True) and SetRefresh(False).
            Me.ctlPropTable.SetRefresh(True)
            Me.ctlPropTable.SetParameterset(iNode, 0, isRoot)
            Me.ctlPropTable.SetRefresh(False)
        End If
    End Sub

    Private Sub Control_resized(ByVal e As Object, ByVal u As EventArgs) Handles MyBase.Resize
        Dim ctl As Control
        Dim lPUC As IWADParameterUC
        Dim lColIndex As Integer
        Dim lX As Integer

        lColIndex = 0
        For Each ctl In Me.Controls
            If TypeOf (ctl) Is IWADParameterUC Then
                lPUC = CType(ctl, IWADParameterUC)
                ' The controls are placed side by side in Controls order; with a column width of
                ' 390, the second matching control gets Left = 0 + 390 * 1 = 390. Children that do
                ' not implement the interface are skipped and do not use up a column.
                lX = mXP + mColWidth * lColIndex

                lPUC.UC.Left = lX
                lPUC.UC.Width = mColWidth
                lColIndex += 1
            End If
        Next
    End Sub

    Friend Sub RefreshControl()
        Dim ctl As Control
        For Each ctl In Me.Controls
            If TypeOf (ctl) Is IWADParameterUC Then
                ' Only direct children are refreshed; each child handles its own nested controls.
                DirectCast(ctl, IWADParameterUC).RefreshControl()
            End If
        Next

    End Sub

    Private Sub RefreshControl1() Implements IWADParameterUC.RefreshControl
        RefreshControl()

    End Sub

    Friend Sub DetachNode()
        Dim ctl As Control
        Try
            For Each ctl In Me.Controls
                If TypeOf (ctl) Is IWADParameterUC Then
                    ' Each child releases its parameter before the controls are removed, so
                    ' nothing stays bound to a disposed control.
                    DirectCast(ctl, IWADParameterUC).DetachNode()
                End If
            Next
            WADctlPropertiesPanel.ClearControlsRecursive(Me)

        Catch ex As Exception
            ' Failures are logged and then swallowed, so a detach never throws to the caller.
            Log.Debug.Exception(ex, Nothing)
        End Try

    End Sub

    Private Sub DetachNode1() Implements IWADParameterUC.DetachNode
        DetachNode()
    End Sub

    Private mClosingWithOk As Boolean = False
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The flag must be set before Close, or the closing check cancels the close.
        mClosingWithOk = True
        Me.Close()

    End Sub

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" + Me.GetType.Name, "")
    End Sub


    '---------------------------------------------------------------------
    Private Sub ctlPropTable_PriorUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs) Handles ctlPropTable.PriorUpdate
        ' Unlike the Echo methods, these handlers pass on the table's own sender rather than Me.
        RaiseEvent PriorUpdate(e, eArgs)
    End Sub

    Private Sub ctlPropTable_PostUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs) Handles ctlPropTable.PostUpdate
        RaiseEvent PostUpdate(e, eArgs)
    End Sub

    Private Sub WADdlgParameterPopup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.btnCancel.Text = WADConst.WADR3Text.cCANCEL
        Me.btnOK.Text = WADConst.WADR3Text.cOK
        Me.txtTopName.Text = WADR3Text.WADText("926", "Determine the Parameters for the Web Item")
        Me.txtTopDescription.Text = WADR3Text.WADText("820", "Assign the required values to the parameters. ") + " " + WADR3Text.WADText("828", "To copy the default value, leave the entry as it is.") + " " + WADR3Text.WADText("941", "Changes taken in this window cannot be cancelled. All changes will be applied.")
        ' The flag is reset each time the form loads, so a form that is shown again still needs OK
        ' to close.
        mClosingWithOk = False
    End Sub
    Private Sub WADdlgParameterPopup_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not (mClosingWithOk) Then
            Message.MsgBox(WADConst.WADR3Text.WADText("941", "Changes taken in this window cannot be cancelled. All changes will be applied."), MsgBoxStyle.OkOnly, Nothing)
            ' Cancelling keeps the form open; edits are already applied, so OK is the only way
            ' out.
            e.Cancel = True
        End If
    End Sub
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        ' Without OK, the message is shown and the close is cancelled.
        If Not (mClosingWithOk) Then
            Message.MsgBox(WADConst.WADR3Text.WADText("941", "Changes taken in this window cannot be cancelled. All changes will be applied."), MsgBoxStyle.OkOnly, Nothing)
            e.Cancel = True
        End If
    End Sub
End Class
