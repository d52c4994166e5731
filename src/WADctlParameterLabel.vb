' Shows a parameter instance's label text as a panel row that is always 16 pixels high and fits
' into the parameter grid through IWADParameterUC. The positioning constructor places and sizes
' the panel. SetNode then binds the instance, and SetValue applies the label font and background,
' the label text and a tooltip built from the value description. The shared GetField factory
' builds the editable counterpart for a parameter instead: a colour field or a general parameter
' field. Refresh and detach calls are passed on to any child controls that implement the same
' interface.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.WADConst
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl

Partial Public Class WADctlParameterLabel
    Inherits System.Windows.Forms.Panel
    Implements IWADParameterUC


#Region " Windows-Formular-Designer generierter Code "

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " declarations "
    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation


    Dim mAttributeVal As IWADParameterUC
#End Region

#Region " Events "
#End Region

#Region " EventHandler "
#End Region

#Region " Constructor / Destructor "
    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged

#End Region

#Region " properties "

    ''' <summary>
    ''' Parameter instance bound by SetNode or setNodeAgain. SetValue reads it, so it must be
    ''' assigned before SetValue runs. DetachNode sets it back to Nothing.
    ''' </summary>
    Private mPSParameter As WADcParameterInstance    ' Element

#End Region

#Region " methods "

    ''' <summary>
    ''' Re-raises a child's event with this panel as the sender, so listeners see the parameter row
    ''' rather than the inner control. The args pass through unchanged.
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
    ''' Variant for handlers that supply only a sender and a tag. e must be a Control and eTag a
    ''' WADcParameterInstance, otherwise CType throws InvalidCastException.
    ''' </summary>
    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, System.Windows.Forms.Control), CType(eTag, WADcParameterInstance)))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, System.Windows.Forms.Control), CType(eTag, WADcParameterInstance)))
    End Sub

    Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
        MyBase.new()
        InitializeComponent()
        Me.Top = iY
        Me.Left = iX
        ' Writes the base Panel size directly because the Shadows properties below hide it.
        ' SetNode then forces the base height to 16 whatever iHeight was.
        MyBase.Width = iWidth
        MyBase.Height = iHeight
        SetNode(iParam)
    End Sub

    Friend Shared Function GetField( _
          ByVal iParam As WADcParameterInstance _
        , ByVal iX As Integer _
        , ByVal iY As Integer _
        , ByVal iWidth As Integer _
        , ByVal iHeight As Integer _
        , Optional ByVal iFirstColWidth As Integer = -1 _
    ) As IWADParameterUC
        ' COLOR parameters get the colour field. Every other parameter type falls through to the
        ' general field, with its Boolean argument False.
        If iParam.PARAMTYPE Is PSParameterSet.PARAMTYPE.COLOR Then
            Return New CtlColorField(iParam, iX, iY, iWidth, iHeight, iFirstColWidth)
        Else
            Return New WADctlParameterField(iParam, iX, iY, iWidth, iHeight, False, iFirstColWidth)
        End If
    End Function

    Friend ReadOnly Property UC() As System.Windows.Forms.Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The height is fixed: the getter always reports 16, and the setter accepts only 16. Setting
    ''' 20, for example, throws ParameterSetResizeException, while setting 16 does nothing.
    ''' </summary>
    Shadows Property Height() As Integer Implements IWADParameterUC.Height
        Get
            Return 16
        End Get
        Set(ByVal Value As Integer)
            If Value <> 16 Then
                Throw New ParameterSetResizeException("Height must be fixed" & Value.ToString)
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

    ''' <summary>
    ''' Both shrink flags report True, so layout code may narrow or shorten this row.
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

    Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements IWADParameterUC.ForceReSize
    End Sub


    Private Sub SetNode(ByVal iel As WADcParameterInstance)
        mPSParameter = iel
        MyBase.Height = 16
        ctlText.Text = "tEXT"

        MyBase.Height = 16
        ' The label stretches to the panel width set in the constructor, and its Tag carries the
        ' parameter instance.
        ctlText.Width = MyBase.Width
        ctlText.Visible = True
        ctlText.Tag = iel
        ' Must follow the assignment of mPSParameter above, because SetValue dereferences it.
        SetValue()
        ctlText.Enabled = True
        ctlPanel.BackColor = WADPropertyGridColors.cBGColorColumnHeadLabel

    End Sub

    ''' <summary>
    ''' Sets both the font and the background colour; SetFont below sets only the font.
    ''' </summary>
    Private Shared Sub SetBCFont( _
      ByVal iControl As System.Windows.Forms.Control _
    , ByVal iPSPar As WADcParameterInstance)
        iControl.Font = WADPropertyGridColors.cFontLabel
        iControl.BackColor = WADPropertyGridColors.cBGColorLabel
    End Sub

    Private Shared Sub SetFont( _
                                      ByVal iControl As System.Windows.Forms.Control _
                                    , ByVal iPSPar As WADcParameterInstance)
        iControl.Font = WADPropertyGridColors.cFontLabel
    End Sub


    Private Sub SetValue()
        SetBCFont(Me.ctlText, mPSParameter)
        ctlText.Text = mPSParameter.LabelText
        ' The tooltip is registered on the shared ctlTooltip of PSParameterSet and shows
        ' ValueDescription(False) of the bound instance.
        PSParameterSet.ctlTooltip.SetToolTip(ctlText, mPSParameter.ValueDescription(False))

    End Sub

    Friend Sub RefreshControl() Implements IWADParameterUC.RefreshControl
        ' Refreshes only child controls that implement IWADParameterUC. The label text itself is
        ' not re-read here; it is set only through SetNode and SetValue.
        For Each lCtl As System.Windows.Forms.Control In Me.Controls
            If TypeOf lCtl Is IWADParameterUC Then
                CType(lCtl, IWADParameterUC).RefreshControl()
            End If
        Next
    End Sub

    Friend Sub DetachNode() Implements IWADParameterUC.DetachNode
        ' Children are detached first, then the reference is dropped. Any exception is logged at
        ' debug level and swallowed, so mPSParameter stays set if a child throws.
        Try
            For Each lCtl As System.Windows.Forms.Control In Me.Controls
                If TypeOf lCtl Is IWADParameterUC Then
                    CType(lCtl, IWADParameterUC).DetachNode()
                End If
            Next
            mPSParameter = Nothing
        Catch ex As Exception
            com.sap.bi.et.common.appl.Log.Debug.Exception(ex, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the bound instance without calling SetValue. The text and tooltip keep showing the
    ''' previous instance's values until SetNode runs again.
    ''' </summary>
    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        mPSParameter = iNewWadParameterInstance
    End Sub

#End Region

End Class
