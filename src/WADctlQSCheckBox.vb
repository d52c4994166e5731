' Implements a check box with three logical states (on, off and not set), held in its own fields
' instead of the base CheckBox state. AutoCheck is off, so OnClick chooses the next state relative
' to the original value OrgChecked. SetValue then copies that state into the base control's
' Checked, style, colors, font and text. Each click writes the new value to the
' WADcParameterInstance held in Tag, between a PriorUpdate and a PostUpdate event.
Imports com.sap.bi.et.wad.wadconst
Imports com.sap.bi.et.common.HelperFunctions
Public Class WADctlQSCheckBox
    Inherits System.Windows.Forms.CheckBox

    ''' <summary>
    ''' When False, SetValue leaves BackColor, ForeColor and Font untouched.
    ''' </summary>
    Public ChangeBCFont As Boolean = True
    Public TextChecked As String = "On"
    Public TextUnChecked As String = "Off"

    'Original Checked 
    Private oOrgChecked As Boolean
    'Requit property to set Checked Property
    Protected oChecked As Boolean = False
    ''' <summary>
    ''' Setting this alone does not repaint, because neither this setter nor the Indeterminate case
    ''' of CheckState calls SetValue.
    ''' </summary>
    Private oIndetermined As Boolean

#Region "Events To Surround the Update Event"
    'Events
    Friend Event PriorUpdate(ByVal e As Object, ByVal eTag As Object)
    Friend Event PostUpdate(ByVal e As Object, ByVal eTag As Object)

#End Region

#Region " Properties and Methods "

    Public Sub New()
        ' Stops the base class from toggling itself on click, so only OnClick changes the state.
        Me.AutoCheck = False
    End Sub

    ''' <summary>
    ''' The value the control started with. SetValue compares against it to pick the same or
    ''' different colors, and shows it while the control is not set.
    ''' </summary>
    Public Property OrgChecked() As Boolean
        Get
            Return oOrgChecked
        End Get
        Set(ByVal Value As Boolean)
            oOrgChecked = Value
            SetValue()
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base property. While the control is not set, this returns oChecked, which can
    ''' differ from the base Checked that SetValue shows.
    ''' </summary>
    Public Overloads Property Checked() As Boolean
        Get
            Return oChecked
        End Get
        Set(ByVal Value As Boolean)
            oChecked = Value
            SetValue()
        End Set
    End Property

    Public Property Indetermined() As Boolean
        Get
            Return oIndetermined
        End Get
        Set(ByVal Value As Boolean)
            oIndetermined = Value
        End Set
    End Property

    ''' <summary>
    ''' A not-set state wins over oChecked, and setting it leaves oChecked as it was.
    ''' </summary>
    Public Overloads Property CheckState() As CheckState
        Get
            If oIndetermined Then
                Return CheckState.Indeterminate
            ElseIf Checked Then
                Return CheckState.Checked
            Else

                Return CheckState.Unchecked
            End If
        End Get
        Set(ByVal Value As CheckState)
            Select Case Value
                Case CheckState.Checked
                    oIndetermined = False
                    Checked = True
                Case CheckState.Unchecked
                    oIndetermined = False
                    Checked = False
                Case CheckState.Indeterminate
                    oIndetermined = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' For example OrgChecked True and oChecked False while set: the box is unchecked, gets the
    ''' different colors and shows "Off". In the not-set state it shows OrgChecked with Popup style
    ''' and the not-set colors.
    ''' </summary>
    Friend Sub SetValue()
        If oIndetermined Then
            MyBase.Checked = OrgChecked
            If ChangeBCFont Then
                Me.BackColor = wadservices.WADPropertyGridColors.cBGColorNotSet
                Me.Font = wadservices.WADPropertyGridColors.cFontNotSet
                Me.ForeColor = wadservices.WADPropertyGridColors.cFGColorNotSet
            End If

            'or Base.Checked is true but should print not applicable
            Me.FlatStyle = Windows.Forms.FlatStyle.Popup
        Else
            Me.FlatStyle = Windows.Forms.FlatStyle.Standard
            MyBase.Checked = oChecked

            If ChangeBCFont Then
                If oOrgChecked <> Checked Then
                    Me.BackColor = wadservices.WADPropertyGridColors.cBGColorDifferent
                    Me.ForeColor = wadservices.WADPropertyGridColors.cFGColorDifferent
                    Me.Font = wadservices.WADPropertyGridColors.cFontDifferent
                Else
                    Me.BackColor = wadservices.WADPropertyGridColors.cBGColorSame
                    Me.ForeColor = wadservices.WADPropertyGridColors.cFGColorSame
                    Me.Font = wadservices.WADPropertyGridColors.cFontSame
                End If
            End If
        End If

        ' Text follows the base Checked, which in the not-set state is OrgChecked, passed through
        ' GlobalConst.cNoValueText.
        If oIndetermined Then
            If MyBase.Checked Then
                Me.Text = GlobalConst.cNoValueText(Me.TextChecked)
            Else
                Me.Text = GlobalConst.cNoValueText(Me.TextUnChecked)
            End If
        Else
            If MyBase.Checked Then
                Me.Text = Me.TextChecked
            Else
                Me.Text = Me.TextUnChecked
            End If
        End If

    End Sub


#End Region

    ''' <summary>
    ''' The base OnClick is not called, so the Click event is not raised. The cycle is always not
    ''' set, then the opposite of OrgChecked, then OrgChecked, then not set again. For example, with
    ''' OrgChecked False the steps are not set, on, off, not set.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Me.AutoCheck = False

        If oIndetermined Then
            oIndetermined = False
            If Not oOrgChecked Then
                oChecked = True
            Else
                oChecked = False
            End If
        ElseIf Not oChecked Then
            If oOrgChecked Then
                oChecked = True
            Else
                oIndetermined = True
            End If
        ElseIf oChecked Then
            If Not oOrgChecked Then
                oChecked = False
            Else
                oIndetermined = True
            End If
        Else
            Common.appl.Log.Trace.Fail("Not Possible", "")
        End If

        SetValue()

        RaiseEvent PriorUpdate(Me, Me.Tag)
        ' Tag must hold a WADcParameterInstance or the cast throws. The value written is "X" when
        ' checked and an empty string otherwise, together with the not-set flag.
        DirectCast(Me.Tag, WADServices.WADcParameterInstance).setValue(IIfString(Me.oChecked, "X", ""), Me.oIndetermined)
        RaiseEvent PostUpdate(Me, Me.Tag)

    End Sub
End Class
