' Builds a stacked list of parameter-editing controls inside pnlChildren and presents the whole
' list as one IWADParameterUC to its own container. SetParameterset first calls ClearScreen, which
' unsubscribes from and disposes the previous children. It then asks
' WADctlPropertiesTable.AddControl for one control for the root instance, or one per visible child
' instance, passing the shared mXP/mYP position and mFirstColWidthRec. Every child's size,
' explanation and update events are subscribed and re-raised with this panel as sender. When a
' child resizes, Handle_UCSizeChanged re-sums the child heights into mYP, resizes the panel and
' raises UCSizeChanged upward.
Imports com.sap.bi.et.wad.WADServices

Public Class WADctlPropertiesPanel 'A Panel where we will add the  propertie-Table 
    Inherits System.Windows.Forms.UserControl
    Implements com.sap.bi.et.wad.prop3.IWADParameterUC

    Private Const sSrcollbarWidth = 32

    Private mXP As Integer = 0
    Private mYP As Integer = 0
    ''' <summary>
    ''' Fallback width handed to AddControl when the base Width is negative.
    ''' </summary>
    Private mWidth As Integer = 200 'width.min
    ''' <summary>
    ''' Stays -1 until FirstColWidthRec is set, and is passed unchanged to every AddControl call.
    ''' </summary>
    Private mFirstColWidthRec As Integer = -1

    ''' <summary>
    ''' Holds the instance last given to SetParameterset, including Nothing after a clear.
    ''' </summary>
    Private mActualParameterinstance As WADcParameterInstance = Nothing
    ''' <summary>
    ''' Remembers whether pnlInfo is currently shown, so SetRefresh acts only on a real change.
    ''' </summary>
    Private mActualState As Boolean = False


#Region "Start"

    Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#End Region


#Region " Vom Windows Form Designer generierter Code "


#End Region


    Friend WriteOnly Property FirstColWidthRec() As Integer
        Set(ByVal Value As Integer)
            mFirstColWidthRec = Value
        End Set
    End Property


    ''' <summary>
    ''' Handlers are removed before DetachNode disposes the children, so the discarded controls no
    ''' longer call back into this panel. mYP is reset so the next fill starts stacking from the
    ''' top.
    ''' </summary>
    Protected Friend Sub ClearScreen()


        mYP = 0
        For Each ctl As IWADParameterUC In Me.pnlChildren.Controls

            RemoveHandler ctl.UCSizeChanged, AddressOf Me.Handle_UCSizeChanged
            RemoveHandler ctl.DisplayParameterExplanation, AddressOf Me.EchoDisplayParameterExplanation
            RemoveHandler ctl.PriorUpdate, AddressOf Me.EchoPriorUpdate
            RemoveHandler ctl.PostUpdate, AddressOf Me.EchoPostUpdate

        Next ctl
        ' Besides detaching each child from its parameter instance, this disposes and empties
        ' pnlChildren.
        DetachNode()

    End Sub

    ''' <summary>
    ''' With isRoot one control is built for iXMLNode itself, otherwise one for each entry of
    ''' VisibleChildParams, and iLevel is passed through unchanged. Passing Nothing leaves an empty
    ''' panel whose height SetSizeOfTheChildren sets to mYP + 1, that is 1. Exceptions are logged
    ''' rather than rethrown.
    ''' </summary>
    Public Sub SetParameterset(ByVal iXMLNode As wadservices.WADcParameterInstance, ByVal iLevel As Integer, Optional ByVal isRoot As Boolean = False)
        Try
            ' Both suspends are matched by the ResumeLayout calls in SetSizeOfTheChildren, which the
            ' early exits call too, or by those in the Catch.
            Me.SuspendLayout()
            Me.pnlChildren.SuspendLayout()
            ClearScreen()

            'MODEL:
            '----------------
            mActualParameterinstance = iXMLNode

            '----------------
            If iXMLNode Is Nothing Then SetSizeOfTheChildren() : Exit Sub

            'VIEW:
            Dim lParent As Control
            Dim lEntity As WADcParameterInstance
            Dim lParameterInstanceList As ArrayList
            Dim lWidth As Integer

            ' For example a base Width of -5 makes the children 200 wide, while a Width of 0 is
            ' used as is.
            If MyBase.Width < 0 Then lWidth = mWidth Else lWidth = MyBase.Width

            If isRoot Then
                lParent = Me.pnlChildren
                ' The root control's result is subscribed without a Nothing check, unlike the
                ' children below.
                Dim lRootUC As IWADParameterUC = WADctlPropertiesTable.AddControl(lParent, mXP, mYP, lWidth, mFirstColWidthRec, iXMLNode, iLevel, False, False, False)
                AddHandler lRootUC.UCSizeChanged, AddressOf Me.Handle_UCSizeChanged
                AddHandler lRootUC.DisplayParameterExplanation, AddressOf Me.EchoDisplayParameterExplanation
                AddHandler lRootUC.PriorUpdate, AddressOf Me.EchoPriorUpdate
                AddHandler lRootUC.PostUpdate, AddressOf Me.EchoPostUpdate
            Else
                lParameterInstanceList = iXMLNode.VisibleChildParams
                ' A null list leaves the panel empty but still cleared and sized.
                If lParameterInstanceList Is Nothing Then SetSizeOfTheChildren() : Exit Sub
                For Each lEntity In lParameterInstanceList
                    lParent = Me.pnlChildren
                    Dim lChildUC As IWADParameterUC = WADctlPropertiesTable.AddControl(lParent, mXP, mYP, lWidth, mFirstColWidthRec, lEntity, iLevel, False, False, False)
                    ' AddControl can return Nothing for an entry, and such entries get no
                    ' handlers.
                    If lChildUC IsNot Nothing Then AddHandler lChildUC.UCSizeChanged, AddressOf Me.Handle_UCSizeChanged
                    If lChildUC IsNot Nothing Then AddHandler lChildUC.DisplayParameterExplanation, AddressOf Me.EchoDisplayParameterExplanation
                    If lChildUC IsNot Nothing Then AddHandler lChildUC.PriorUpdate, AddressOf Me.EchoPriorUpdate
                    If lChildUC IsNot Nothing Then AddHandler lChildUC.PostUpdate, AddressOf Me.EchoPostUpdate
                Next

            End If

            SetSizeOfTheChildren()

        Catch ex As Exception
            Common.appl.Log.Trace.Exception(ex, "Filling Properties Panel")
            ' Resumes layout here because the exception may have skipped SetSizeOfTheChildren,
            ' which would otherwise leave both controls suspended.
            Me.pnlChildren.ResumeLayout() : Me.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Shows or hides the pnlInfo overlay, sized to cover pnlChildren. Calling SetRefresh(True)
    ''' twice resizes and repaints only on the first call.
    ''' </summary>
    Public Sub SetRefresh(ByVal iOnOff As Boolean)

        If mActualState <> iOnOff Then
            Me.pnlInfo.Size = Me.pnlChildren.Size
            Me.pnlInfo.Visible = iOnOff
            Me.pnlInfo.Refresh()
            mActualState = iOnOff
        End If
    End Sub

    ''' <summary>
    ''' Stores this panel's ToolTip1 in PSParameterSet.ctlTooltip, and a panel loaded later
    ''' overwrites that value.
    ''' </summary>
    Private Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' set Tooltipcontrol
        PSParameterSet.ctlTooltip = Me.ToolTip1
    End Sub

#Region " Controls"

    ''' <summary>
    ''' Returns the panel itself, so a container can place it like any other parameter control.
    ''' </summary>
    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property

    Friend Event UCSizeChanged() Implements IWADParameterUC.UCSizeChanged

#Region "Properties"

    ''' <summary>
    ''' Returns mYP, which after SetSizeOfTheChildren equals the height written to the base control.
    ''' </summary>
    Public Property Height() As Integer Implements wad.prop3.IWADParameterUC.Height
        Get
            Return mYP
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Overloads Property Width() As Integer Implements wad.prop3.IWADParameterUC.Width
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property

    Public ReadOnly Property CanXShrink() As Boolean Implements wad.prop3.IWADParameterUC.CanXShrink
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanYShrink() As Boolean Implements wad.prop3.IWADParameterUC.CanYShrink
        Get
            Return True
        End Get
    End Property

    Public Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements wad.prop3.IWADParameterUC.ForceReSize

    End Sub
#End Region

    ''' <summary>
    ''' Called by any child whose size changed. For example children 20 and 30 high give mYP = 50,
    ''' and SetSizeOfTheChildren then makes the panel 51 high before the event passes the change to
    ''' this panel's own container.
    ''' </summary>
    Public Sub Handle_UCSizeChanged()

        'What children want us to do here:

        Me.SuspendLayout()
        Me.pnlChildren.SuspendLayout()
        ' Reset first, or every call would add the heights onto the previous total.
        mYP = 0
        Dim lCtl As Control
        For Each lCtl In Me.pnlChildren.Controls
            mYP += lCtl.Height
        Next
        SetSizeOfTheChildren()
        ' Raised after the resize so listeners read the new Height.
        RaiseEvent UCSizeChanged()

        Me.pnlChildren.ResumeLayout()
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Adds one pixel to the stacked height and applies it to both panels. It resumes the layout
    ''' its callers suspended, so every caller suspends both controls first.
    ''' </summary>
    Private Sub SetSizeOfTheChildren()
        'Set Children Positions and Size
        mYP += 1
        Me.pnlChildren.Height = mYP
        MyBase.Height = mYP
        Me.pnlChildren.ResumeLayout()
        Me.ResumeLayout()

    End Sub


    Friend Event PostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs) _
    Implements IWADParameterUC.DisplayParameterExplanation

    ''' <summary>
    ''' Re-raises a child's explanation with this panel as sender and the child's args unchanged.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)

        RaiseEvent DisplayParameterExplanation(Me, args)

    End Sub

    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PostUpdate(Me, args)
    End Sub

    ''' <summary>
    ''' Adapts the (sender, tag) signature of WADctlQSCheckBox's update events into
    ''' IPUCUpdateChangeEventArgs, with this panel as sender.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, e, eTag))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, e, eTag))
    End Sub


    ' refresh all Controls without changing the parameter data
    Friend Overloads Sub RefreshControl()

        Dim ctlIWADParameterUC As Control
        ' Only direct children that implement IWADParameterUC are refreshed. Deeper levels depend
        ' on each child's own RefreshControl.
        For Each ctlIWADParameterUC In Me.pnlChildren.Controls
            If TypeOf ctlIWADParameterUC Is wad.prop3.IWADParameterUC Then
                DirectCast(ctlIWADParameterUC, wad.prop3.IWADParameterUC).RefreshControl()
            End If

        Next ctlIWADParameterUC

    End Sub

    ''' <summary>
    ''' The interface member forwards to the overload so both entry points behave the same.
    ''' </summary>
    Friend Sub IWADParameterUC_RefreshControl() _
    Implements wad.prop3.IWADParameterUC.RefreshControl
        RefreshControl()
    End Sub

    ' disconnect all links to parameter instances
    Friend Overloads Sub DetachNode()
        ' Children are detached from their parameter instances before ClearControlsRecursive
        ' disposes them. Any exception is logged at debug level and swallowed, so the panel can be
        ' left partly cleared.
        Try
            Dim ctlIWADParameterUC As Control
            For Each ctlIWADParameterUC In Me.pnlChildren.Controls
                If TypeOf ctlIWADParameterUC Is IWADParameterUC Then
                    DirectCast(ctlIWADParameterUC, wad.prop3.IWADParameterUC).DetachNode()
                End If
            Next ctlIWADParameterUC

            ClearControlsRecursive(Me.pnlChildren)

        Catch ex As Exception
            Common.appl.Log.Debug.Exception(ex, Nothing)
        End Try

    End Sub
    Friend Sub IWADParameterUC_DetachNode() Implements wad.prop3.IWADParameterUC.DetachNode
        DetachNode()
    End Sub

    ''' <summary>
    ''' Works depth first. In WinForms, disposing a control removes it from its parent's Controls,
    ''' so the index grows only past kept WADctlQSCheckBox children. For example [A, C (check box),
    ''' B]: A is disposed leaving [C, B], C is kept and the counter becomes 1, B is disposed leaving
    ''' [C], and the loop ends.
    ''' </summary>
    Public Shared Sub ClearControlsRecursive(ByVal lControl As Control)
        'Bug 1505 : The WADctlQSCheckBox control was not removed from Controls collection. 
        '           It is getting added through XXX_Properties.add().
        '           This causes performance problem.
        Dim lCounter As Integer = 0
        Do While lControl.Controls.Count > lCounter
            Dim lChildControl As Control = lControl.Controls(lCounter)
            ClearControlsRecursive(lChildControl)
            If TypeOf (lChildControl) Is WADctlQSCheckBox Then
                lCounter += 1
            Else
                If Not (lChildControl.Disposing Or lChildControl.IsDisposed) Then
                    lChildControl.Dispose()
                End If
            End If
            lChildControl = Nothing
        Loop
        ' Detaches the kept check boxes from the parent without disposing them.
        lControl.Controls.Clear()
    End Sub

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADServices.WADcParameterInstance) Implements prop3.IWADParameterUC.setNodeAgain
        Common.appl.Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType.Name, "")
    End Sub
#End Region

End Class
