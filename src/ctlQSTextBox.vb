' A text box for one parameter value that also has an indetermined (not set) state, shown as
' placeholder text in the not-set colors and font. Init loads the text and state from a parameter
' instance. A user edit clears the state and writes the typed text to the instance held in Tag,
' between PriorUpdate and PostUpdate. Double-click or Ctrl+Space puts the box back into the
' indetermined state. The mInitializing flag keeps text set by code from being handled as an edit.
Imports System.Resources
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.common.BExControls

Public Class WADctlQSTextBox
    Inherits BExBCTextBox

#Region " Public Class Variables "

    Friend Event PriorUpdate(ByVal e As Object, ByVal eTag As Object)
    Friend Event PostUpdate(ByVal e As Object, ByVal eTag As Object)

#End Region

#Region " Class Varailbles and Properties "

    Public ChangeBCFont As Boolean = True

    Private oOrgChecked As Boolean

    ''' <summary>
    ''' While indetermined, the getter returns the marker %NV% instead of the shown placeholder, so
    ''' callers can tell not set from a typed value.
    ''' </summary>
    Public Overloads Property Text() As String
        Get
            If oIndetermined Then
                Return "%NV%"
            End If
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' AndAlso binds tighter than OrElse. With IndeterminedText "x", setting "x" or %NV%
            ' switches to indetermined, while an empty placeholder never matches.
            If value = "%NV%" OrElse oIndeterminedText <> String.Empty AndAlso value = IndeterminedText Then
                Indetermined = True
            Else
                mInitializing = True
                oIndetermined = False
                MyBase.Text = value
                mInitializing = False
            End If
        End Set
    End Property

    Private pOrgValue As String

    Protected oIndeterminedText As String

    Friend Property IndeterminedText() As String
        Get
            Return oIndeterminedText
        End Get
        Set(ByVal value As String)
            oIndeterminedText = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: IndeterminedText comes first so the Text setter can recognize the
    ''' placeholder, and Indetermined comes last so IsNotSet decides the final state and repaints.
    ''' </summary>
    Friend Sub Init(ByVal iWPI As WADcParameterInstance)
        IndeterminedText = iWPI.IndeterminedText
        pOrgValue = iWPI.PrevValue
        Text = iWPI.Value
        Indetermined = iWPI.IsNotSet
    End Sub


    Public Sub New()

        MyBase.UseNativeCasing = False

    End Sub

#End Region

    ''' <summary>
    ''' Starts True, so TextChanged is ignored until a Text set or an indetermined repaint resets it
    ''' to False.
    ''' </summary>
    Friend mInitializing As Boolean = True

#Region " Property Indetermined "

    Private oIndetermined As Boolean = False

    Public Property Indetermined() As Boolean
        Get
            Return oIndetermined
        End Get
        Set(ByVal value As Boolean)
            oIndetermined = value
            SetValue()
        End Set
    End Property

    ''' <summary>
    ''' When not indetermined, compares the text to the placeholder; typing the placeholder text
    ''' itself shows the same style, but the box stays set.
    ''' </summary>
    Private Sub SetValue(Optional ByVal iSettingDefaultValue As Boolean = False)
        If oIndetermined Then
            If ChangeBCFont Then
                MyBase.BackColor = WADPropertyGridColors.cBGColorNotSet
                MyBase.Font = WADPropertyGridColors.cFontNotSet
                MyBase.ForeColor = WADPropertyGridColors.cFGColorNotSet
                mInitializing = True
                MyBase.SetTextForced(oIndeterminedText, iSettingDefaultValue)
                mInitializing = False
            End If
        ElseIf ChangeBCFont Then
            If oIndeterminedText <> Text Then
                MyBase.BackColor = WADPropertyGridColors.cBGColorDifferent
                MyBase.ForeColor = WADPropertyGridColors.cFGColorDifferent
                MyBase.Font = WADPropertyGridColors.cFontDifferent
            Else
                MyBase.BackColor = WADPropertyGridColors.cBGColorSame
                MyBase.ForeColor = WADPropertyGridColors.cFGColorSame
                MyBase.Font = WADPropertyGridColors.cFontSame
            End If
        End If
    End Sub

#End Region

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        SetTheDefaultValue()
    End Sub

    Private Sub SetTheDefaultValue()
        ' The flag is set after Text, whose setter clears it for an empty indetermined text.
        Text = oIndeterminedText
        oIndetermined = True
        SetValue(True)
        RaiseEvent PriorUpdate(Me, Tag)
        ' Text returns %NV% here because oIndetermined is True, so the not-set marker goes to
        ' SetTagNode rather than the placeholder.
        PSParameterSet.SetTagNode(Me, Text, oIndetermined)
        RaiseEvent PostUpdate(Me, Tag)
    End Sub

    Protected Sub On_TextChanged(ByVal es As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        If Not mInitializing Then
            oIndetermined = False
            SetValue()
            RaiseEvent PriorUpdate(Me, Tag)
            ' Tag must hold a WADcParameterInstance or this cast throws; the value is always
            ' written as set.
            CType(Tag, WADcParameterInstance).setValue(Text, oIndetermined)
            RaiseEvent PostUpdate(Me, Tag)
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub

    Public IntOnly As Boolean

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Ctrl with any key but Space skips the base handler entirely.
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If e.KeyChar = " "c Then
                SetTheDefaultValue()
                e.Handled = True
            End If
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub

End Class

Friend Class IParameterExplanationEventArgs

    Friend mDescription As String

    ''' <summary>
    ''' A Nothing instance gives an empty description instead of failing.
    ''' </summary>
    Public Sub New(ByVal iPSP As WADcParameterInstance)
        If iPSP Is Nothing Then
            mDescription = ""
        Else
            mDescription = iPSP.ParameterExplanation
        End If
    End Sub

End Class
