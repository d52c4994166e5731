' Shows one parameter as a fixed 16-pixel row in a property grid, with a label in the first column
' and the value editors in a panel to its right. GetLine picks between this row and a label-only
' row; the constructor places and sizes the control, then SetNode binds the parameter, lays out
' both columns from the computed first-column width, and hands shared setup to
' WADfieldctlServices. The E-prefixed properties give those shared services access to the inner
' controls through IWADFieldCtl. Editor key presses go to the shared dispatcher, and changes come
' back through the Echo methods, which re-raise them with this row as sender. Focus and label
' clicks raise DisplayParameterExplanation for the bound parameter.
Imports System.ComponentModel
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst

Public Class WADctlParameterLine
    Implements IWADParameterUC, WADfieldctlServices.IWADFieldCtl
    ''' <summary>
    ''' ParameterLine is a Usercontrol in propertyset for all WAD.
    ''' Shows a single Parameter and its ParameterSet as label text box etc.
    ''' </summary>
    Private mFirstColWidthRec As Integer = -1
    ''' <summary>
    ''' Parameter names whose computed column width is written to the log on every read of
    ''' mFirstColWidth.
    ''' </summary>
    Private ReadOnly mPNAMES As String() = {"CAPTION", "WITH_TRAY", "TARGET_DATA_PROVIDER_REF", "COLOR"}
    ''' <summary>
    ''' Set once, lazily, to 100 minus the requested width, so a request of 90 gives 10 and a
    ''' request of 120 gives -20.
    ''' </summary>
    Private xCOlOff As Integer = 0 'The value we skip to get to the first column position

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub AddCtlColField()
    End Sub

    ''' <summary>
    ''' First-column width derived from the current Width and xCOlOff as (Width + xCOlOff) \ 2 -
    ''' xCOlOff. For a request of 90 (offset 10) and Width 300 this gives 155 - 10 = 145. At Width
    ''' 30 it gives 20 - 10 = 10, which is not above 20, so Width \ 2 = 15 is used instead. The
    ''' logging reads mPSParameter, so the parameter should be bound before the first read.
    ''' </summary>
    Private Property mFirstColWidth() As Integer
        Get
            ' xCOlOff is computed only while it is still 0 and a positive width was requested,
            ' then kept for all later reads. A request of exactly 100 leaves it at 0, so the check
            ' passes again on each read.
            If xCOlOff = 0 And mFirstColWidthRec > 0 AndAlso _
                mFirstColWidth < Me.Width Then
                'get the difference from 100
                xCOlOff = 100 - mFirstColWidthRec

                Log.Push("XWidth=" & vbTab & CStr(Me.Width) & vbTab & CStr(xCOlOff) _
                    & vbTab & CStr(mFirstColWidthRec) _
                    & vbTab & CStr(mFirstColWidthRec Mod 15) _
                    & vbTab & HelperFunctions.IIfString(mPSParameter Is Nothing, "-", mPSParameter.ParamName))
            End If

            If Not mPSParameter Is Nothing Then
                If Array.IndexOf(mPNAMES, mPSParameter.ParamName) > -1 Then
                    Log.Push(" Width=" & vbTab & CStr(Me.Width) & vbTab & CStr(xCOlOff) _
                    & vbTab & CStr((Me.Width + xCOlOff) \ 2 - xCOlOff) _
                    & vbTab & CStr(((Me.Width + xCOlOff) \ 2 - xCOlOff) Mod 15) _
                    & vbTab & HelperFunctions.IIfString(mPSParameter Is Nothing, "-", mPSParameter.ParamName))
                End If
            End If
            Dim RetVal As Integer = (Me.Width + xCOlOff) \ 2 - xCOlOff

            ' A result of 20 or less falls back to an even split, so a narrow row still gets a
            ' usable label.
            If RetVal > 20 Then
                Return RetVal
            Else
                Return Me.Width \ 2
            End If

        End Get
        Set(ByVal Value As Integer)
            Log.Trace.Fail("Why here?")
        End Set
    End Property

    ' Sub New called as first step
    Friend Sub New _
        (ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer _
        , ByVal iAsSubDialog As Boolean, ByVal iFirstColWidth As Integer, ByVal iLevel As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ctlPanelHead.BackColor = WADPropertyGridColors.cBGColorLabel
        ctlPanel.BackColor = WADPropertyGridColors.cBGColorLabel

        'Add any initialization after the InitializeComponent() call

        Me.Top = iY
        Me.Left = iX
        Me.Width = iWidth
        MyBase.Height = iHeight
        mFirstColWidthRec = iFirstColWidth
        mVHSubDialog = iAsSubDialog

        ' Initialize the Field, generic function does almost everything
        SetNode(iParam, iLevel)

    End Sub

#Region "exits thru events"
    ''' <summary>
    ''' The events PostUpdate, PriorUpdate and DisplayParameterExplanation are raised by the Echo
    ''' methods below, always with this row as sender.
    ''' </summary>
    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate

    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate

    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation
    ''' <summary>
    ''' Passes on an explanation request from a child, replacing the original sender with this row.
    ''' </summary>
    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub
    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements WADfieldctlServices.IWADFieldCtl.EchoPriorUpdate
        RaiseEvent PriorUpdate(Me, args)
    End Sub
    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs) Implements WADfieldctlServices.IWADFieldCtl.EchoPostUpdate
        RaiseEvent PostUpdate(Me, args)
    End Sub

    ''' <summary>
    ''' Builds the update arguments from the sending control and its tag. A tag that is not a
    ''' WADcParameterInstance makes the CType throw InvalidCastException.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object) Implements WADfieldctlServices.IWADFieldCtl.EchoPriorUpdate2
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub
    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object) Implements WADfieldctlServices.IWADFieldCtl.EchoPostUpdate2
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub
#End Region

#Region "Create"
    ''' <summary>
    ''' Factory for a row. With iAsLabel it builds a WADctlParameterLabel, which does not receive
    ''' iAsSubDialog or iLevel.
    ''' </summary>
    Friend Shared Function GetLine _
        (ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer _
        , ByVal iAsSubDialog As Boolean, ByVal iFirstColWidth As Integer, ByVal iLevel As Integer, Optional ByVal iAsLabel As Boolean = False) As IWADParameterUC

        If iAsLabel Then
            Return New WADctlParameterLabel _
            (iParam, iX, iY, iWidth, iHeight _
            , iFirstColWidth)
        Else
            Return New WADctlParameterLine _
            (iParam, iX, iY, iWidth, iHeight _
            , iAsSubDialog, iFirstColWidth, iLevel)
        End If
    End Function
    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property
#End Region
#Region " Size="
    Private mAttributeVal As IWADParameterUC

    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged

    ''' <summary>
    ''' Height always reads 16. Setting any other value throws ParameterSetResizeException, so
    ''' callers cannot resize rows vertically through the interface.
    ''' </summary>
    Public Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return 16
        End Get
        Set(ByVal Value As Integer)
            If Value <> 16 Then
                Throw New WADServices.ParameterSetResizeException("Height must be fixed" & Value.ToString)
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
#End Region

#Region " SetNode, and Shared Stuff"
    Private m_mPSParameter As WADcParameterInstance

    ''' <summary>
    ''' The bound parameter. It is Nothing before SetNode and after DetachNode, and the Resize
    ''' handler relies on that to skip layout.
    ''' </summary>
    Private Property mPSParameter() As WADcParameterInstance Implements WADfieldctlServices.IWADFieldCtl.mPSParameter
        Get
            Return m_mPSParameter
        End Get
        Set(ByVal Value As WADcParameterInstance)
            m_mPSParameter = Value
        End Set
    End Property
#End Region

#Region " PSParameter Set (as label) and mousescroll "

    ''' <summary>
    ''' Binds the parameter and lays out the row. Order matters: the parameter is stored first
    ''' because the width getter logs its name, and SetNodeCommon runs before the column sizing and
    ''' FormatInner.
    ''' </summary>
    Private Sub SetNode(ByVal iel As WADcParameterInstance, ByVal iLevel As Integer)
        mPSParameter = iel

        ' Top-level rows show the head panel and indent the label by 16 pixels; nested rows hide
        ' it and start the label at 0.
        If iLevel = 0 Then
            ctlPanelHead.Visible = True
            xOff = 16
        Else
            ctlPanelHead.Visible = False
            xOff = 0
        End If
        ctlLabel.Left = xOff
        MyBase.Height = 16
        WADfieldctlServices.SetNodeCommon(Me, iel) 'baseclass stuff. we set mode to ParamSet here

        'Is a property
        ctlLabel.Width = mFirstColWidth - xOff
        ctlPanel.Width = Me.Width - mFirstColWidth
        ctlPanel.Left = mFirstColWidth + 1 'keep 1 pixel blank

        ' Panel height is one less than the fixed 16-pixel row height.
        ctlPanel.Height = 15
        WADfieldctlServices.FormatInner(Me)

        If mPSParameter.LabelText Is Nothing Then
            ctlLabel.Text = mPSParameter.ParamName
        Else
            ctlLabel.Text = mPSParameter.LabelText
        End If

        ctlLabel.BackColor = WADPropertyGridColors.cBGColorLabel
        btnMoreFH.AccessibleName = WADR3Text.WADText("938", "Open custom dialog")

        ' The tooltip is the description, or the name when there is no description, followed by
        ' the parameter name in brackets.
        If mPSParameter.LabelDescription Is Nothing Then
            PSParameterSet.ctlTooltip.SetToolTip(ctlLabel _
                , mPSParameter.ParamName & " [" & mPSParameter.ParamName & "]")
        Else
            PSParameterSet.ctlTooltip.SetToolTip(ctlLabel _
                , mPSParameter.LabelDescription & " [" & mPSParameter.ParamName & "]")
        End If

        If Not Me.ctlText Is Nothing Then
            PSParameterSet.ctlTooltip.SetToolTip(Me.ctlText, WADR3Text.WADText("767", "Double-click or use Ctrl+Space to return to default value"))
        End If
    End Sub
    ''' <summary>
    ''' Runs the shared more-select handler only when the application state is not blocked, marking
    ''' the state busy with this button around the call and freeing it afterwards.
    ''' </summary>
    Private Sub btnMoreFH_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoreFH.Click

        If Not appl.State.isBlocked(True) Then
            appl.State.Busy(appl.Call.MoreSelectFromField, Me.btnMoreFH.Text, Me.btnMoreFH)
            WADfieldctlServices.btnMoreFH_Click(Me, sender, e)
            appl.State.Free()
        End If
    End Sub

#End Region

#Region "Init, ReInit, DetachNode Workfields"
    ''' <summary>
    ''' Refreshes only direct child controls that implement IWADParameterUC; the private interface
    ''' method below routes to this one.
    ''' </summary>
    Friend Sub RefreshControl()
        Dim c As Control

        For Each c In Me.Controls
            If TypeOf c Is IWADParameterUC Then
                CType(c, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    Private Sub RefreshControl1() Implements IWADParameterUC.RefreshControl
        Me.RefreshControl()
    End Sub

    ''' <summary>
    ''' Detaches direct IWADParameterUC children and then unbinds the parameter. Any exception is
    ''' logged and not rethrown, so after a failure the parameter may still be bound.
    ''' </summary>
    Friend Sub DetachNode()
        Try
            Dim c As Control

            For Each c In Me.Controls
                If TypeOf c Is IWADParameterUC Then
                    CType(c, IWADParameterUC).DetachNode()
                End If
            Next

            mPSParameter = Nothing
        Catch ex As System.Exception
            com.sap.bi.et.common.appl.Log.Debug.Exception(ex)
        End Try
    End Sub
    Private Sub DetachNode1() Implements IWADParameterUC.DetachNode
        Me.DetachNode()
    End Sub
#End Region
#Region "Keyboard focus"

    ''' <summary>
    ''' Key presses from all three editors go to the shared dispatcher with this row, so keyboard
    ''' handling lives in one place.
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
    ''' Also handles the color field's Enter event. Every focus handler below raises the same
    ''' explanation request for the bound parameter.
    ''' </summary>
    Private Sub ctlText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlText.GotFocus, ctlColField.Enter
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Private Sub ctlTSDD_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlTSDD.GotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Private Sub ctlTSDD_TSDDGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlTSDD.TSDDGotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub


    Private Sub ctlCheck_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlCheck.GotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub
    Private Sub btnMoreFH_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoreFH.GotFocus
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

#End Region

#Region "Hidden for later use"

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType.Name)
    End Sub

    ''' <summary>
    ''' Runs the shared label-click handling first, then asks for the parameter's explanation to be
    ''' shown.
    ''' </summary>
    Private Sub ctlLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlLabel.Click
        WADfieldctlServices.ctlLabel_Click(Me, sender, e)
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub
    ''' <summary>
    ''' Re-lays out the columns with the same formulas as SetNode. The Nothing check skips layout
    ''' when Resize fires during construction, before SetNode, or after DetachNode.
    ''' </summary>
    Private Sub Control_resized(ByVal e As System.Object, ByVal u As System.EventArgs) _
        Handles MyBase.Resize

        If Not (mPSParameter Is Nothing) Then
            ctlLabel.Width = mFirstColWidth - xOff
            ctlPanel.Width = Me.Width - mFirstColWidth
            ctlPanel.Left = mFirstColWidth + 1
            WADfieldctlServices.FormatInner(Me)
        End If
    End Sub
#End Region

#Region "TestAccess"
    ''' <summary>
    ''' These accessor properties expose the inner controls and sizes to WADfieldctlServices through
    ''' IWADFieldCtl; their setters replace the designer-created control references.
    ''' </summary>
    Public Property EbtnMoreFH() As Button Implements WADfieldctlServices.IWADFieldCtl.EbtnMoreFH
        Get
            Return Me.btnMoreFH
        End Get
        Set(ByVal Value As Button)
            btnMoreFH = Value
        End Set
    End Property

    Public Property EctlCheck() As WADctlQSCheckBox Implements WADfieldctlServices.IWADFieldCtl.EctlCheck
        Get
            Return ctlCheck
        End Get
        Set(ByVal Value As WADctlQSCheckBox)
            ctlCheck = Value
        End Set
    End Property

    Public Property EctlColField() As CtlColorField Implements WADfieldctlServices.IWADFieldCtl.EctlColField
        Get
            Return Me.ctlColField
        End Get
        Set(ByVal Value As CtlColorField)
            ctlColField = Value
        End Set
    End Property

    Friend Property EctlPanel() As System.Windows.Forms.Panel Implements WADfieldctlServices.IWADFieldCtl.EctlPanel
        Get
            Return ctlPanel
        End Get
        Set(ByVal Value As System.Windows.Forms.Panel)
            ctlPanel = Value
        End Set
    End Property

    Friend Property EctlText() As WADctlQSTextBox Implements WADfieldctlServices.IWADFieldCtl.EctlText
        Get
            Return ctlText
        End Get
        Set(ByVal Value As WADctlQSTextBox)
            ctlText = Value
        End Set
    End Property

    Friend Property EctlTSDD() As WADctlTSDDComboBox Implements WADfieldctlServices.IWADFieldCtl.EctlTSDD
        Get
            Return ctlTSDD
        End Get
        Set(ByVal Value As WADctlTSDDComboBox)
            ctlTSDD = Value
        End Set
    End Property

    Public ReadOnly Property EmFirstColWidth() As Integer Implements WADfieldctlServices.IWADFieldCtl.EmFirstColWidth
        Get
            Return mFirstColWidth
        End Get
    End Property
    ''' <summary>
    ''' Returns the base Width directly, bypassing the shadowing Width property.
    ''' </summary>
    Public ReadOnly Property EWidth() As Integer Implements WADfieldctlServices.IWADFieldCtl.EWidth
        Get
            Return MyBase.Width
        End Get
    End Property
    Public ReadOnly Property EParentForm() As System.Windows.Forms.Form Implements WADfieldctlServices.IWADFieldCtl.EParentForm
        Get
            Return Me.ParentForm
        End Get
    End Property
    Private m_mVHSubDialog As Boolean = False

#End Region

    ''' <summary>
    ''' Set from the constructor's iAsSubDialog argument and read by the shared services through
    ''' IWADFieldCtl.
    ''' </summary>
    Public Property mVHSubDialog() As Boolean Implements WADfieldctlServices.IWADFieldCtl.mVHSubDialog
        Get
            Return m_mVHSubDialog
        End Get
        Set(ByVal Value As Boolean)
            m_mVHSubDialog = Value
        End Set
    End Property
    ''' <summary>
    ''' Label indent in pixels, 16 for top-level rows and 0 otherwise. It is set in SetNode and
    ''' reused by the Resize handler.
    ''' </summary>
    Private xOff As Integer = 0

End Class
