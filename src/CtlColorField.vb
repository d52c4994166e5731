' Edits one color-valued parameter instance inside a property grid, showing it as a color swatch
' (ctlPanel) plus an editable text box (ctlText), with a button or a double-click on the swatch
' that opens a shared color dialog. Typed text and dialog choices become an ExtendedColor in
' oColor, and SetColor writes it back to the parameter between PriorUpdate and PostUpdate events.
' The mInitializing flag blocks write-back while the constructor runs, and while SetColor rewrites
' the text box, so myTextChanged does not re-enter. ExtendedColor converts between parameter
' strings (the "%NV%" marker, "-1", "-2", color names, hex triples) and System.Drawing.Color. An
' empty oColor makes the control show the previous value (oOrgColor) with a default suffix.
Option Explicit On 
Option Strict On
Imports System.Windows.Forms
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.common.appl
Imports System.Text.RegularExpressions

' **********************************************************************************************
'
' Class/Module  : CtlColorField
' Description   : Single UserControl for handling a PS Parameter with an explicit value
'
' **********************************************************************************************
Partial Public Class CtlColorField
    Inherits Panel
    Implements IWADParameterUC

#Region "Declarations / Properties"
   ''' <summary>
   ''' While True, SetColor only refreshes the display and myTextChanged ignores edits. The
   ''' parameterized constructor clears it after SetNode, and SetColor sets it briefly around its
   ''' own text writes.
   ''' </summary>
   Private mInitializing As Boolean = True

    Friend Event PostUpdate As IWADParameterUC.PostUpdateEventHandler Implements IWADParameterUC.PostUpdate
    Friend Event PriorUpdate As IWADParameterUC.PriorUpdateEventHandler Implements IWADParameterUC.PriorUpdate
    Friend Event DisplayParameterExplanation As IWADParameterUC.DisplayParameterExplanationEventHandler Implements IWADParameterUC.DisplayParameterExplanation

   Private mAttributeVal As IWADParameterUC

    Friend Sub EchoDisplayParameterExplanation(ByVal e As Object, ByVal args As IParameterExplanationEventArgs)
        RaiseEvent DisplayParameterExplanation(Me, args)
    End Sub
    Private Sub EchoPriorUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PriorUpdate(Me, args)
    End Sub

    Private Sub EchoPostUpdate(ByVal e As Object, ByVal args As IPUCUpdateChangeEventArgs)
        RaiseEvent PostUpdate(Me, args)
    End Sub

    Private Sub EchoPriorUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub

    Private Sub EchoPostUpdate2(ByVal e As Object, ByVal eTag As Object)
        RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, CType(e, Control), CType(eTag, WADcParameterInstance)))
    End Sub

    Friend ReadOnly Property UC() As Control Implements IWADParameterUC.UC
        Get
            Return Me
        End Get
    End Property

    Friend Event UCSizeChanged As IWADParameterUC.UCSizeChangedEventHandler Implements IWADParameterUC.UCSizeChanged
#End Region


#Region "Construction / Destruction"
   Public Sub New()
      MyBase.New
      'Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()
   End Sub

    ''' <summary>
    ''' Keeps the panel's and the text box's accessible descriptions identical, so the setter writes
    ''' both.
    ''' </summary>
    Private Property AccessibleDescription() As String
        Get
            Return MyBase.AccessibleDescription
        End Get
        Set(ByVal value As String)
            MyBase.AccessibleDescription = value
            Me.ctlText.AccessibleDescription = value
        End Set
    End Property

   ''' <summary>
   ''' SetNode runs while mInitializing is still True, so loading the value does not write it back
   ''' or raise update events. Only afterwards is the flag cleared.
   ''' </summary>
   Public Sub New(ByVal iParam As WADcParameterInstance, ByVal iX As Integer, ByVal iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, Optional ByVal iFirstColWidth As Integer = -1)
      MyBase.New
      InitializeComponent()
      Me.Top = iY
      Me.Left = iX

      MyBase.Width = iWidth
      MyBase.Height = iHeight

      SetNode(iParam)
      mInitializing = False

   End Sub
#End Region

   ''' <summary>
   ''' The height is fixed: the getter reports 16 whatever the base height is, assigning 16 does
   ''' nothing, and any other value throws ParameterSetResizeException.
   ''' </summary>
   Public Property Height() As Integer Implements iWADParameterUC.Height
      Get
            Return 16
      End Get
      Set(ByVal value As Integer)
         If value = 16 Then Exit Property
         Throw New ParameterSetResizeException("Height must be fixed" & value.ToString)
      End Set
   End Property

   Public Property Width() As Integer Implements iWADParameterUC.Width
      Get
         Return MyBase.Width
      End Get
      Set(ByVal value As Integer)
           MyBase.Width = value
      End Set
   End Property

   Public ReadOnly Property CanXShrink() As Boolean Implements iWADParameterUC.CanXShrink
      Get
         Return True
      End Get
   End Property

   Public ReadOnly Property CanYShrink() As Boolean Implements iWADParameterUC.CanYShrink
      Get
         Return True
      End Get
   End Property

   Public Sub ForceReSize(ByVal iWidth As Integer, ByVal iheight As Integer) Implements iWADParameterUC.ForceReSize
        'nothing to be done to resize
   End Sub

    ' **********************************************************************************************
    '
    ' Function      : Private Sub SetNode
    ' Description   : Setup for this particular UserControl
    '
    ' **********************************************************************************************
    Private mPSParameter As WADcParameterInstance
    ''' <summary>
    ''' Height is forced to 16 around the text assignment. Copying the raw Value into ctlText does
    ''' not reach the parameter, because the TextChanged handler exits while mInitializing is set.
    ''' </summary>
    Private Sub SetNode(ByVal iel As WADcParameterInstance)
        mPSParameter = iel
        MyBase.Height = 16
        Me.ctlText.Text = mPSParameter.Value
        MyBase.Height = 16
        SetValue()
    End Sub

    ''' <summary>
    ''' oOrgColor holds the parameter's previous value and is what the swatch and text show whenever
    ''' oColor is empty. oIndetermined starts True and chooses which of the two colors the dialog
    ''' opens with.
    ''' </summary>
    Protected oOrgColor As New ExtendedColor(Color.Transparent)
    Protected oColor As New ExtendedColor(Color.Transparent)
    Protected oIndetermined As Boolean = True

    Public Property Indetermined As Boolean
        Get
            Return oIndetermined
        End Get
        Set(value As Boolean)
            ' SetColor runs on every assignment, so once construction is over, setting this
            ' property also writes the current oColor to the parameter.
            oIndetermined = value
            SetColor()
        End Set
    End Property

    ''' <summary>
    ''' Precedence is not-set, then different, then same; both the font and the back color come from
    ''' the matching WADPropertyGridColors pair.
    ''' </summary>
    Friend Shared Sub SetBCFont(ByVal iControl As Control, ByVal iPSPar As WADcParameterInstance)
      If iPSPar.IsNotSet = True Then
         iControl.Font = WADPropertyGridColors.cFontNotSet
         iControl.BackColor = WADPropertyGridColors.cBGColorNotSet
      ElseIf iPSPar.IsDifferent = True Then
         iControl.Font = WADPropertyGridColors.cFontDifferent
         iControl.BackColor = WADPropertyGridColors.cBGColorDifferent
      Else
         iControl.Font = WADPropertyGridColors.cFontSame
         iControl.BackColor = WADPropertyGridColors.cBGColorSame
      End If
   End Sub
   Friend Shared Sub SetFont(ByVal iControl As Control, ByVal iPSPar As WADcParameterInstance)
        If iPSPar.IsNotSet = True Then
            iControl.Font = WADPropertyGridColors.cFontNotSet
        ElseIf iPSPar.IsDifferent = True Then
            iControl.Font = WADPropertyGridColors.cFontDifferent
        Else
            iControl.Font = WADPropertyGridColors.cFontSame
        End If
    End Sub
   Private Sub SetValue()
      SetBCFont(Me.ctlText, mPSParameter)
      SetBCFont(Me, mPSParameter)
        ' Both colors are rebuilt from the parameter's strings, for example a Value of "#1A2B3C"
        ' gives oColor the RGB value 26,43,60.
        oOrgColor = New ExtendedColor(mPSParameter.PrevValue)
        oColor = New ExtendedColor(mPSParameter.Value)
        SetColor()
      ' This runs after SetColor, so the tooltip it leaves is ValueDescription(False), replacing
      ' the one SetColor just set.
      PSParameterSet.ctlTooltip.SetToolTip(Me, mPSParameter.ValueDescription(False))
   End Sub

   ''' <summary>
   ''' Outside initialization, the value string is written along with a flag that is True exactly
   ''' when oColor is empty. The swatch and text then follow the rule that an empty color displays
   ''' the previous value.
   ''' </summary>
   Private Sub SetColor()
        If Not mInitializing Then
            RaiseEvent PriorUpdate(Me, New IPUCUpdateChangeEventArgs(Me, Me, mPSParameter))
            mPSParameter.setValue(oColor.ToColorValueString, oColor.GetColor.Equals(Color.Empty))
            RaiseEvent PostUpdate(Me, New IPUCUpdateChangeEventArgs(Me, Me, mPSParameter))
        End If
        If oColor.GetColor.Equals(Color.Empty) Then
            ctlPanel.BackColor = oOrgColor.GetColor
            mInitializing = True
            ' For an empty oColor with a previous value of "#FF0000", the text becomes "#FF0000"
            ' followed by a space and WADR3Text.cDEFAULT.
            ctlText.Text = oOrgColor.ToColorTextString & " " & WADR3Text.cDEFAULT
            mInitializing = False
        Else
            ctlPanel.BackColor = oColor.GetColor
            ' The flag guards this text write so that myTextChanged does not parse the text back
            ' in and call SetColor again.
            mInitializing = True
            ctlText.Text = oColor.ToColorTextString
            mInitializing = False
        End If

        SetBCFont(Me.ctlText, mPSParameter)
        SetBCFont(Me, mPSParameter)
        PSParameterSet.ctlTooltip.SetToolTip(Me, mPSParameter.ValueDescription)
    End Sub

    Private Function ToColor(iStr As String) As ExtendedColor
        Return New ExtendedColor(iStr)
    End Function


   '******************************************************************************************
   '
   ' Function      : Public Sub btnMoreClicked
   ' Description   : Launch extended Dialog (if long functionality is needed)
   '
   '******************************************************************************************
   Public Sub btnMoreClicked(ByVal e As Object, ByVal iargs As EventArgs) Handles btnMore.Click
        ' An indetermined control starts the dialog on the previous value, otherwise on the
        ' current color.
        If Indetermined Then
            PSParameterSet.cColorDialog1.Color = oOrgColor.GetColor
        Else
            PSParameterSet.cColorDialog1.Color = oColor.GetColor
        End If
      If WADDialogStarter.ShowDialog(PSParameterSet.cColorDialog1, Nothing, Nothing, True) = DialogResult.OK Then
            ' Setting Indetermined already calls SetColor with the old oColor. The new color is
            ' then stored and written by a second SetColor, so OK produces two update cycles.
            Indetermined = False
            oColor = New ExtendedColor(PSParameterSet.cColorDialog1.Color)
            ctlText.ForeColor = Color.Black
            SetColor()

        End If
   End Sub

   '******************************************************************************************
   '
   ' Function      : Public Sub btnLabelClicked
   ' Description   : Launch extended Dialog (if long functionality is needed)
   '
   '******************************************************************************************
   Public Sub btnLabelClicked(ByVal e As Object, ByVal iargs As EventArgs) Handles ctlPanel.DoubleClick
      ' A double-click on the swatch takes the same path as the button, with no sender or
      ' arguments.
      btnMoreClicked(Nothing, Nothing)
   End Sub

   Public Sub myTextChanged(ByVal e As Object, ByVal iargs As EventArgs) Handles ctlText.TextChanged
      If mInitializing Then Exit Sub
        ' ExtendedColor yields Color.Empty for any text it cannot parse, including the "%NV%"
        ' marker itself.
        Dim lColor As New ExtendedColor(ctlText.Text)

      If lColor.GetColor.Equals(Color.Empty) Then
         ' Unparsable text is only shown in red, and the parameter and oColor stay unchanged until
         ' the text parses.
         ctlText.ForeColor = Color.Red
      Else
            oColor = lColor
            SetColor()
         ctlText.ForeColor = Color.Black
      End If
   End Sub

   Friend Sub RefreshControl()
      ' Only direct child controls that implement IWADParameterUC are refreshed; this control's
      ' own display is not rebuilt.
      For Each lControl As Control In Me.Controls
         If TypeOf lControl Is IWADParameterUC Then CType(lControl, IWADParameterUC).RefreshControl()
      Next

   End Sub

   Private Sub RefreshControl2() Implements IWADParameterUC.RefreshControl
        RefreshControl()
   End Sub

    Friend Sub DetachNode()
        Try
            ' Only the parameter reference is dropped; the displayed colors and text stay as they
            ' were.
            mPSParameter = Nothing
        Catch ex As Exception
            Log.Debug.Exception(ex, Nothing)
        End Try
    End Sub

   Private Sub DetachNode2() Implements iWADParameterUC.DetachNode
      DetachNode()
   End Sub

    Private Sub CtlColorField_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        ' Focus passes the current parameter to listeners so they can show its explanation.
        RaiseEvent DisplayParameterExplanation(Me, New IParameterExplanationEventArgs(mPSParameter))
    End Sub

    Public Sub setNodeAgain(ByVal iNewWadParameterInstance As WADcParameterInstance) Implements IWADParameterUC.setNodeAgain
        Log.Debug.Fail("NIY: setNodeAgain" & Me.GetType().Name, "")
    End Sub

    Private Sub CtlColorField_EnabledChanged(sender As Object, e As System.EventArgs) Handles Me.EnabledChanged
        ' Disabling also turns off the text box and the dialog button and gives the text the
        ' read-only background; enabling restores the entry background.
        If Me.Enabled = False Then
            Me.ctlText.Enabled = False
            Me.btnMore.Enabled = False

            Me.ctlText.BackColor = WADPropertyGridColors.cBGColorReadonly
        Else
            Me.ctlText.Enabled = True
            Me.btnMore.Enabled = True
            Me.ctlText.BackColor = WADPropertyGridColors.cBGColorEntry
        End If

    End Sub

    ''' <summary>
    ''' Wraps a Color with flags recording how it was parsed, and the automatic and transparent
    ''' flags select the strings written back.
    ''' </summary>
    Protected Class ExtendedColor
        Private mColor As Color
        Friend mNamedColor As Boolean
        Friend mHexNumber As Boolean
        Friend mAutomatic As Boolean
        Friend mTransparent As Boolean

        Public Sub New(iColor As Color)
            mColor = iColor
        End Sub
        ''' <summary>
        ''' Checks run in order and a later match overwrites mColor. Text matching nothing leaves
        ''' mColor at its default, Color.Empty.
        ''' </summary>
        Public Sub New(iStr As String)
            'convert string to color (if parsable)
            Dim lC As System.Drawing.Color
            'string is bad
            If iStr = "%NV%" Then
                lC = Color.Empty
                mNamedColor = False
                mColor = Color.Empty
            End If

            If iStr.ToLower() = "automatic" Or iStr = "-2" Then
                mColor = Color.Transparent
                mAutomatic = True
            End If
            If iStr.ToLower() = "transparent" Or iStr = "-1" Then
                mColor = Color.Transparent
                mTransparent = True
            End If

            ' Unknown names give a color with alpha 0, so only known color names such as "Red" set
            ' mNamedColor.
            lC = Color.FromName(iStr)
            If lC.A <> 0 Then
                mNamedColor = True
                mColor = lC
            End If

            ' Any three two-digit hex groups with non-hex separators match, for example "12 34 56"
            ' gives RGB 18,52,86, and "#1A2B3C" gives 26,43,60.
            Dim lMatch As Match = Regex.Match(iStr, "[^0-9A-Fa-f]*([0-9A-Fa-f]{2})[^0-9A-Fa-f]*([0-9A-Fa-f]{2})[^0-9A-Fa-f]*([0-9A-Fa-f]{2})")
            If lMatch.Success Then
                Dim lR As Integer = Integer.Parse(lMatch.Groups(1).Value, Globalization.NumberStyles.HexNumber)
                Dim lG As Integer = Integer.Parse(lMatch.Groups(2).Value, Globalization.NumberStyles.HexNumber)
                Dim lB As Integer = Integer.Parse(lMatch.Groups(3).Value, Globalization.NumberStyles.HexNumber)
                If lR <= 255 And lG <= 255 And lB <= 255 Then
                    lC = Color.FromArgb(lR, lG, lB)
                    mHexNumber = True
                    mColor = lC
                End If
            End If

        End Sub
        Friend ReadOnly Property GetColor As Color
            Get
                Return mColor
            End Get
        End Property
        Friend Function ToColorValueString() As String
            'val writing: Hex
            If mAutomatic Then Return "-2"
            If mTransparent Then Return "-1"
            If mColor.Equals(Color.Transparent) Then Return "%NV%"
            Dim lStr As String = mColor.Name
            ' Colors built from RGB have an eight-digit lowercase hex Name such as "ff1a2b3c",
            ' which becomes "#1A2B3C". Named colors keep their name, such as "Red".
            If lStr.StartsWith("ff") Then lStr = "#" & lStr.Substring(2).ToUpper()
            Return lStr
        End Function
        ''' <summary>
        ''' Same rules as ToColorValueString, except that the automatic and transparent flags give
        ''' the words "automatic" and "transparent" instead of "-2" and "-1".
        ''' </summary>
        Friend Function ToColorTextString() As String
            'val writing: Hex
            If mAutomatic Then Return "automatic"
            If mTransparent Then Return "transparent"
            If mColor.Equals(Color.Transparent) Then Return "%NV%"
            Dim lStr As String = mColor.Name
            If lStr.StartsWith("ff") Then lStr = "#" & lStr.Substring(2).ToUpper()
            Return lStr
        End Function

    End Class

End Class
