' A Windows Forms user control that edits one parameter in a single row of fixed 16-pixel height,
' built from a panel, text box, check box, combo box, color field and a "..." button. Almost all
' behavior lives in the shared WADfieldctlServices routines, which reach the inner controls and
' the parameter through the IWADFieldCtl properties this class implements. GetField decides which
' control class represents a parameter. The constructor sets position, size and the sub-dialog
' flag, then SetNode binds the parameter and lays out the inner controls. Events from the inner
' controls or the service routines are re-raised with this control as sender.
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst

Public Class WADctlParameterField
    Implements IWADParameterUC
    Implements WADfieldctlServices.IWADFieldCtl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub AddCtlTSDD()
        Me.ctlTSDD.Location = New System.Drawing.Point(-2, -3)
        Me.ctlTSDD.TabIndex = 9

        CType(Me.ctlText, System.Windows.Forms.TextBoxBase).Select(0, 1)
    End Sub

    ''' <summary>
    ''' Width and the sub-dialog flag are assigned before SetNode on purpose, because SetNode sizes
    ''' the inner panel from Width and hands this control to SetNodeCommon.
    ''' </summary>
    Public Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal iASSubDialog As Boolean, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Me.Top = iY
        Me.Left = iX
        MyBase.Width = iWidth
        ' Writes the base Height directly because the shadowed Height setter throws for any value
        ' other than 16; SetNode forces 16 afterwards anyway.
        MyBase.Height = iHeight
        Me.mVHSubDialog = iASSubDialog
        SetNode(iParam)
    End Sub

    'Declare the events that the Parameter UC can generate - the delegate types 
    'come from the IWADParameterUC interface.

#Region " IWADParameterUC Events "

    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation

    ''' <summary>
    ''' Passes the caller's args through unchanged but replaces the sender with this control, so
    ''' listeners always see the parameter field rather than an inner control.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub

    ''' <summary>
    ''' Implemented for IWADFieldCtl so the shared service routines can raise this control's events,
    ''' which they cannot raise directly.
    ''' </summary>
    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) _
     Implements WADfieldctlServices.IWADFieldCtl.EchoPriorUpdate
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) _
     Implements WADfieldctlServices.IWADFieldCtl.EchoPostUpdate
        RaiseEvent PostUpdate(Me, args)
    End Sub

    ''' <summary>
    ''' Builds fresh event args from e cast to Control and eTag cast to WADcParameterInstance; a
    ''' value of any other type makes CType throw InvalidCastException.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object) _
    Implements WADfieldctlServices.IWADFieldCtl.EchoPriorUpdate2
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object) _
           Implements WADfieldctlServices.IWADFieldCtl.EchoPostUpdate2
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub

#End Region

    ''' <summary>
    ''' Factory for one parameter row. iAsLabel wins over the parameter type; otherwise only
    ''' PARAMTYPE.COLOR gets a CtlColorField and every other type gets this class, the only one that
    ''' receives iAsSubDialog. Example: a COLOR parameter with iAsLabel True still yields a
    ''' WADctlParameterLabel.
    ''' </summary>
    Friend Shared Function GetField(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal iAsSubDialog As Boolean, _
            Optional ByVal iFirstColWidth As Integer = -1, Optional ByVal iAsLabel As Boolean = False) As IWADParameterUC
        Dim mReportField As IWADParameterUC
        If iAsLabel Then
            mReportField = New WADctlParameterLabel(iParam, iX, iY, iWidth, iHeight, iFirstColWidth)
        Else
            Select Case iParam.PARAMTYPE
                Case PSParameterSet.PARAMTYPE.COLOR
                    mReportField = New CtlColorField(iParam, iX, iY, iWidth, iHeight, iFirstColWidth)
                Case Else
                    mReportField = New WADctlParameterField(iParam, iX, iY, iWidth, iHeight, iAsSubDialog, iFirstColWidth)
            End Select
        End If
        Return mReportField

    End Function

    'IWADParameterUC implementation

    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            UC = Me
        End Get
    End Property

    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged

    ''' <summary>
    ''' The getter always reports 16 whatever the base Height holds; the setter accepts 16 as a
    ''' no-op and throws otherwise, e.g. setting 20 raises ParameterSetResizeException with the
    ''' message "Height must be fixed20".
    ''' </summary>
    Public Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Height = 16
        End Get
        Set(ByVal Value As Integer)
            If Value <> 16 Then
                Throw New ParameterSetResizeException("Height must be fixed" & Value.ToString)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through to the base Width, so layout code can resize this control freely in X.
    ''' </summary>
    Public Shadows Property Width() As Integer Implements IWADParameterUC.Width
        Get
            Width = MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property

    Public ReadOnly Property CanXShrink() As Boolean Implements IWADParameterUC.CanXShrink
        Get
            CanXShrink = True
        End Get
    End Property

    Public ReadOnly Property CanYShrink() As Boolean Implements IWADParameterUC.CanYShrink
        Get
            CanYShrink = True
        End Get
    End Property

    Public Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) _
    Implements IWADParameterUC.ForceReSize
        ' Fixed height, hence no additional intialization necessary at this point
    End Sub

    Private Sub SetNode(ByVal iel As WADcParameterInstance)
        Me.mPSParameter = iel
        MyBase.Height = 16 ' fixed height - like in BEx
        ' mPSParameter must already be set here, since SetNodeCommon receives this control and can
        ' read the parameter back through the IWADFieldCtl properties.
        WADfieldctlServices.SetNodeCommon(Me, iel)


        ' Offsets the panel one pixel right and makes it one pixel narrower, so its right edge
        ' matches the control's: with Width 200 the panel spans x = 1 to 200.
        Me.ctlPanel.Width = Me.Width - 1
        Me.ctlPanel.Left = 1
        ' Runs after the panel geometry is fixed, so the formatting sees the final panel width.
        WADfieldctlServices.FormatInner(Me)

        btnMoreFH.AccessibleName = wadconst.WADR3Text.WADText("938", "Open custom dialog")
        ' Skips the tooltip when no text box exists; the tooltip component is shared through
        ' PSParameterSet.ctlTooltip.
        If Not ctlText Is Nothing Then
            PSParameterSet.ctlTooltip.SetToolTip(ctlText, wadconst.WADR3Text.WADText("767", "Double-click or use Ctrl+Space to return to default value"))
        End If

    End Sub

    'click on the button with ... - call the subdialog.managing actions
    Private Sub btnMoreFH_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoreFH.Click
        WADfieldctlServices.btnMoreFH_Click(Me, sender, e)
    End Sub

    ''' <summary>
    ''' Re-reads the parameter into the text box only while it is visible, then refreshes direct
    ''' child controls that are themselves parameter UCs; deeper controls are reached only if those
    ''' children recurse.
    ''' </summary>
    Friend Sub RefreshControl() _
     Implements IWADParameterUC.RefreshControl
        Dim ctl As Control
        If ctlText.Visible Then ctlText.Init(Me.mPSParameter)

        For Each ctl In MyBase.Controls
            If TypeOf ctl Is IWADParameterUC Then
                CType(ctl, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Children are detached before the parameter reference is cleared; if any child throws, the
    ''' exception is only logged, and mPSParameter keeps its value because the clearing step is
    ''' skipped.
    ''' </summary>
    Friend Sub DetachNode() _
     Implements IWADParameterUC.DetachNode
        Dim ctl As Control
        Try


        For Each ctl In MyBase.Controls
            If TypeOf ctl Is IWADParameterUC Then
                CType(ctl, IWADParameterUC).DetachNode()
            End If
        Next
        Me.mPSParameter = Nothing
        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' All key handlers forward this control rather than the sender, so DispatchKey handles keys
    ''' the same way whichever inner control had focus.
    ''' </summary>
    Private Sub ctlCheck_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ctlCheck.KeyDown
        WADfieldctlServices.DispatchKey(Me, e)
    End Sub
    Private Sub ctlText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ctlText.KeyDown
        WADfieldctlServices.DispatchKey(Me, e)
    End Sub

    Private Sub ctlTSDD_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ctlTSDD.KeyDown
        WADfieldctlServices.DispatchKey(Me, e)
    End Sub


    ''' <summary>
    ''' Also wired to ctlColField.Enter, so tabbing into the color field shows the same parameter
    ''' explanation as focusing the text box.
    ''' </summary>
    Private Sub ctlText_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ctlText.GotFocus, ctlColField.Enter
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Private Sub ctlTSDD_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ctlTSDD.GotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Private Sub ctlTSDD_TSDDGotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ctlTSDD.GotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Private Sub ctlCheck_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ctlCheck.GotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

#Region " Tabbing "

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType.Name, "")

    End Sub

#End Region

#Region " IWADfieldCtl Members3 "

    ''' <summary>
    ''' The Handles clauses in this class make these fields WithEvents, so assigning a new control
    ''' through these setters moves the click, key and focus handlers to it; the setters do not add
    ''' the new control to Controls.
    ''' </summary>
    Public Property EbtnMoreFH() As System.Windows.Forms.Button Implements WADfieldctlServices.IWADFieldCtl.EbtnMoreFH
        Get
            Return Me.btnMoreFH
        End Get
        Set(ByVal Value As System.Windows.Forms.Button)
            Me.btnMoreFH = Value
        End Set
    End Property

    Public Property EctlCheck() As WADctlQSCheckBox Implements WADfieldctlServices.IWADFieldCtl.EctlCheck
        Get
            Return Me.ctlCheck
        End Get
        Set(ByVal Value As WADctlQSCheckBox)
            Me.ctlCheck = Value
        End Set
    End Property

    Public Property EctlColField() As CtlColorField Implements WADfieldctlServices.IWADFieldCtl.EctlColField
        Get
            Return Me.ctlColField
        End Get
        Set(ByVal Value As CtlColorField)
            Me.ctlColField = Value
        End Set
    End Property

    Public Property EctlPanel() As System.Windows.Forms.Panel Implements WADfieldctlServices.IWADFieldCtl.EctlPanel
        Get
            Return Me.ctlPanel
        End Get
        Set(ByVal Value As System.Windows.Forms.Panel)
            Me.ctlPanel = Value
        End Set
    End Property

    Public Property EctlText() As WADctlQSTextBox Implements WADfieldctlServices.IWADFieldCtl.EctlText
        Get
            Return Me.ctlText
        End Get
        Set(ByVal Value As WADctlQSTextBox)
            Me.ctlText = Value
        End Set
    End Property

    Public Property EctlTSDD() As WADctlTSDDComboBox Implements WADfieldctlServices.IWADFieldCtl.EctlTSDD
        Get
            Return Me.ctlTSDD
        End Get
        Set(ByVal Value As WADctlTSDDComboBox)
            Me.ctlTSDD = Value
        End Set
    End Property

    Public ReadOnly Property EmFirstColWidth() As Integer Implements WADfieldctlServices.IWADFieldCtl.EmFirstColWidth
        Get
            Return mFirstColWidth
        End Get
    End Property

    ''' <summary>
    ''' Walks up the parent chain while a parent exists. A UserControl parent yields that
    ''' UserControl's ParentForm, a Form parent is returned itself, and any other parent becomes the
    ''' next step. Example: field inside a Panel inside a Form returns the Form on the second step.
    ''' Without either ancestor the getter ends and returns Nothing.
    ''' </summary>
    Public ReadOnly Property EParentForm() As Form Implements WADfieldctlServices.IWADFieldCtl.EParentForm
        Get
            Dim ctl As Control
            ctl = Me
            While Not ctl.Parent Is Nothing _
            AndAlso (TypeOf ctl Is Control OrElse TypeOf ctl.Parent Is UserControl)
                If TypeOf ctl.Parent Is UserControl Then
                    Return CType(ctl.Parent, UserControl).ParentForm
                ElseIf TypeOf ctl.Parent Is Form Then
                    Return CType(ctl.Parent, Form)
                Else : ctl = ctl.Parent
                End If
            End While
            If ctl Is Nothing Then Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reports the base width, independent of the shadowed Width property.
    ''' </summary>
    Public ReadOnly Property EWidth() As Integer Implements WADfieldctlServices.IWADFieldCtl.EWidth
        Get
            Return MyBase.Width
        End Get
    End Property

    ''' <summary>
    ''' Backing field for the bound parameter: set by SetNode, cleared by DetachNode, and read by
    ''' the focus handlers and RefreshControl.
    ''' </summary>
    Private m_mPSParameter As WADcParameterInstance
    Public Property mPSParameter() As WADcParameterInstance Implements WADfieldctlServices.IWADFieldCtl.mPSParameter
        Get
            Return m_mPSParameter
        End Get
        Set(ByVal Value As WADcParameterInstance)
            m_mPSParameter = Value
        End Set
    End Property

    Private mFirstColWidth As Integer = 0
    ''' <summary>
    ''' Set by the constructor from iASSubDialog before SetNode runs, so the shared setup code can
    ''' read it.
    ''' </summary>
    Private m_mVHSubDialog As Boolean = False
    Public Property mVHSubDialog() As Boolean Implements WADfieldctlServices.IWADFieldCtl.mVHSubDialog
        Get
            Return m_mVHSubDialog
        End Get
        Set(ByVal Value As Boolean)
            m_mVHSubDialog = Value
        End Set
    End Property


#End Region

End Class
