' Two owner-drawn button classes paint their own face over the standard button, and an interface
' sets out the members a parameter control must expose. Each button calls the base OnPaint first,
' then fills the interior, draws an image, a dotted focus rectangle and top-left text. Mouse enter
' and leave only set a flag that OnPaint reads to choose the silver hover fill.
' WADODQuadButtonIcon2 also draws a black outline with two-colour bevel lines, while
' WADODQuadIconButton does not.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Partial Public Class WADODQuadButtonIcon2
    Inherits Button

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mTextKickY As Integer = 0
    Private mTextKickX As Integer = 0
    ''' <summary>
    ''' Color1 paints the top and left highlight lines in OnPaint, and Color2 paints the bottom and
    ''' right shadow lines.
    ''' </summary>
    Private mColor1 As Color = SystemColors.ControlLightLight
    Private mColor2 As Color = SystemColors.ControlDarkDark
    Private mColor3 As Color = Color.Silver
    Private mHasFocus As Boolean
    ''' <summary>
    ''' Written only by OnMouseEnter and OnMouseLeave and read by OnPaint. Setting it does not
    ''' repaint the control.
    ''' </summary>
    Private mMouseOver As Boolean

    Public Property TextKickY() As Integer
        Get
            Return mTextKickY
        End Get
        Set(ByVal Value As Integer)
            mTextKickY = Value
        End Set
    End Property

    Public Property TextKickX() As Integer
        Get
            Return mTextKickX
        End Get
        Set(ByVal Value As Integer)
            mTextKickX = Value
        End Set
    End Property

    Public Property Color1() As Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As Color)
            mColor1 = Value
        End Set
    End Property

    Public Property Color2() As Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As Color)
            mColor2 = Value
        End Set
    End Property

    Public Property Color3() As Color
        Get
            Return mColor3
        End Get
        Set(ByVal Value As Color)
            mColor3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets a caller force the dotted focus rectangle even when the control lacks real focus,
    ''' because OnPaint tests this flag or Focused.
    ''' </summary>
    Public Property HasFocus() As Boolean
        Get
            Return mHasFocus
        End Get
        Set(ByVal Value As Boolean)
            mHasFocus = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' The base button paints first, so every step below draws over the standard look.
        MyBase.OnPaint(e)

        Dim sb As SolidBrush
        sb = New SolidBrush(MyBase.BackColor)

        ' Hover turns the face silver only while BackColor equals SystemColors.Control, so a
        ' custom back colour stays unchanged under the mouse.
        If MyBase.BackColor.Equals(SystemColors.Control) And mMouseOver Then
            ' Draw the interior (totally filled)
            e.Graphics.FillRectangle(Brushes.Silver, 1, 1, Width - 2, Height - 2)
        Else
            e.Graphics.FillRectangle(sb, 1, 1, Width - 2, Height - 2)
        End If

        ' draw Icon if it is there
        If MyBase.ImageList IsNot Nothing Then
            ' The image is offset one pixel up and left, and the outline drawn afterwards covers
            ' its edge pixels.
            e.Graphics.DrawImage(MyBase.ImageList.Images(MyBase.ImageIndex), -1, -1)
        End If

        ' Draw the outline
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Width - 1, Height - 1)

        ' Draw the highlights
        Dim p As New Pen(Color1)
        e.Graphics.DrawLine(p, 1, 1, Width - 2, 1)
        e.Graphics.DrawLine(p, 1, 1, 1, Height - 2)

        p.Dispose()
        p = New Pen(Color2)
        ' Shadow lines sit one pixel inside the outline. For a 20 by 10 button the bottom line
        ' runs along y = 8 from x = 0 to 18, and the right line along x = 18.
        e.Graphics.DrawLine(p, 0, Height - 2, Width - 2, Height - 2)
        e.Graphics.DrawLine(p, Width - 2, 1, Width - 2, Height - 2)

        ' draw focus

        p.Dispose()
        If mHasFocus Or MyBase.Focused Then
            p = New Pen(Color.Black, 1)
            p.DashStyle = Drawing2D.DashStyle.Dot
            ' The inset keeps the rectangle inside the bevel. With width 20, Width - 5 = 15, so it
            ' spans x = 2 to 17, just inside the shadow at x = 18.
            e.Graphics.DrawRectangle(p, 2, 2, Width - 5, Height - 5)
        Else
            p = New Pen(SystemColors.InactiveBorder)
        End If

        ' Only Nothing is skipped here, so an empty Text still reaches DrawString.
        If Not Me.Text Is Nothing Then
            Dim tb As SolidBrush
            tb = New SolidBrush(MyBase.ForeColor)
            ' Text is drawn from the top-left corner at (2, -1), not centred, and ForeColor
            ' supplies its brush.
            e.Graphics.DrawString(Me.Text, Me.Font, tb, 2, -1)
            tb.Dispose()
        End If

        p.Dispose()
        sb.Dispose()

    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)

        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True

    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)

        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False

    End Sub

End Class


Partial Public Class WADODQuadIconButton
    Inherits System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mColor1 As Color
    Private mColor2 As Color
    Private mColor3 As Color
    Private mHasFocus As Boolean
    Private mMouseOver As Boolean

    Public Property Color1() As Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As Color)
            mColor1 = Value
        End Set
    End Property

    Public Property Color2() As Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As Color)
            mColor2 = Value
        End Set
    End Property

    Public Property Color3() As Color
        Get
            Return mColor3
        End Get
        Set(ByVal Value As Color)
            mColor3 = Value
        End Set
    End Property

    Public Property HasFocus() As Boolean
        Get
            Return mHasFocus
        End Get
        Set(ByVal Value As Boolean)
            mHasFocus = Value
        End Set
    End Property

    ''' <summary>
    ''' Paints no outline or bevel lines, so Color1, Color2 and Color3 do not affect the drawing.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim sb As SolidBrush
        sb = New SolidBrush(MyBase.BackColor)

        If MyBase.BackColor.Equals(SystemColors.Control) And mMouseOver Then
            ' Draw the interior (totally filled)
            e.Graphics.FillRectangle(Brushes.Silver, 1, 1, Width - 2, Height - 2)
        Else
            e.Graphics.FillRectangle(sb, 1, 1, Width - 2, Height - 2)
        End If

        ' draw image if there is one
        If MyBase.Image Is Nothing Then
            If MyBase.ImageList IsNot Nothing Then
                e.Graphics.DrawImage(MyBase.ImageList.Images(MyBase.ImageIndex), -1, -1)
            End If
        Else
            e.Graphics.DrawImage(MyBase.Image, 0, 0, MyBase.Image.Width, MyBase.Image.Height)
        End If


        ' draw focus

        If mHasFocus Or MyBase.Focused Then
            Dim PenFoc As New Pen(Color.Black, 1)
            PenFoc.DashStyle = Drawing2D.DashStyle.Dot
            e.Graphics.DrawRectangle(PenFoc, 2, 2, Width - 5, Height - 5)
            PenFoc.Dispose()
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so both a null and an
        ' empty Text skip the drawing.
        If Me.Text <> String.Empty Then
            Dim tb As SolidBrush
            tb = New SolidBrush(MyBase.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, tb, 2, -1)
            tb.Dispose()

        End If

        sb.Dispose()

    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)

        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True

    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)

        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False

    End Sub

End Class

''' <summary>
''' Declares the contract for a parameter control that its host can refresh, rebind and resize, with
''' events raised around updates and size changes.
''' </summary>
Friend Interface IWADParameterUC
    Event UCSizeChanged()
    Event PostUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs)
    Event PriorUpdate(ByVal e As Object, ByVal eArgs As IPUCUpdateChangeEventArgs)
    Event DisplayParameterExplanation(ByVal eSender As Object, ByVal iExplanation As IParameterExplanationEventArgs)
    Sub DetachNode()
    Sub RefreshControl()
    Sub setNodeAgain(ByVal iNewWadParameterInstance As com.sap.bi.et.wad.WADServices.WADcParameterInstance)

    Property Width() As Integer
    Property Height() As Integer
    ReadOnly Property CanXShrink() As Boolean
    ReadOnly Property CanYShrink() As Boolean
    ReadOnly Property UC() As System.Windows.Forms.Control
    ''' <summary>
    ''' Takes the height before the width, which is the reverse of the Width and Height property
    ''' order above.
    ''' </summary>
    Sub ForceReSize(ByVal heigth As Integer, ByVal width As Integer)
End Interface
