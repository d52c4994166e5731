''' <summary>
''' Steuerbares Element zur Darstellung von ODKlammem in einem WAD Property
''' </summary>
Public Class WADODKlammer

    ''' <summary>
    ''' Sets ResizeRedraw so that every size change repaints the whole control. All drawing modes
    ''' compute their shapes from the current Width and Height, so without it a resized control
    ''' would keep pieces of the old shape.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Der Standard-Designer-Aufruf.
        InitializeComponent()

        'Füge jegliche Initialisierung nach dem InitializeComponent()-Aufruf hinzu.
        Me.ResizeRedraw = True

    End Sub

    ''' <summary>
    ''' Runs once for the type, before the first instance is created or a shared member is used.
    ''' Both bitmaps are therefore loaded and recolored a single time and then reused by every
    ''' instance that paints in Image mode.
    ''' </summary>
    Shared Sub New()
        ' Looks up the resource set by its full base name in the running assembly. GetObject
        ' returns Object, and the two assignments below convert it to Bitmap implicitly.
        Dim tRes As New System.Resources.ResourceManager("com.sap.bi.et.wad.prop3.WADQUAD", System.Reflection.Assembly.GetExecutingAssembly)
        smImgTop = tRes.GetObject("IMGTOP")
        smImgBottom = tRes.GetObject("IMGBOTTOM")

        ' Each call passes one bitmap with an old color, parsed from an HTML hex string, and a new
        ' color. The first three old colors go to White and the last one to
        ' SystemColors.Highlight, and every pair is applied to both the top and the bottom image,
        ' so a new color pair needs a line for each bitmap.
        PropColors.ExchangeColor(smImgTop, ColorTranslator.FromHtml("#D4D0C8"), System.Drawing.Color.White)
        PropColors.ExchangeColor(smImgBottom, ColorTranslator.FromHtml("#D4D0C8"), System.Drawing.Color.White)
        PropColors.ExchangeColor(smImgTop, ColorTranslator.FromHtml("#C0C0C0"), System.Drawing.Color.White)
        PropColors.ExchangeColor(smImgBottom, ColorTranslator.FromHtml("#C0C0C0"), System.Drawing.Color.White)
        PropColors.ExchangeColor(smImgTop, ColorTranslator.FromHtml("#404040"), System.Drawing.Color.White)
        PropColors.ExchangeColor(smImgBottom, ColorTranslator.FromHtml("#404040"), System.Drawing.Color.White)
        PropColors.ExchangeColor(smImgTop, ColorTranslator.FromHtml("#225A8D"), System.Drawing.SystemColors.Highlight)
        PropColors.ExchangeColor(smImgBottom, ColorTranslator.FromHtml("#225A8D"), System.Drawing.SystemColors.Highlight)

    End Sub

    ''' <summary>
    ''' These are shared by all instances and publicly writable. OnPaint in Image mode reads them
    ''' without a null check, so they must hold bitmaps before any control paints in that mode.
    ''' </summary>
    Public Shared smImgTop As System.Drawing.Bitmap
    Public Shared smImgBottom As System.Drawing.Bitmap

    ''' <summary>
    ''' mColor1 is used only as the pen color of the outline modes and mColor2 only as the brush
    ''' color of the filled modes. Neither has a default, so both start as Color.Empty until
    ''' assigned.
    ''' </summary>
    Dim mColor1 As System.Drawing.Color
    Dim mColor2 As System.Drawing.Color
    Dim mHasFocus As Boolean
    ''' <summary>
    ''' Selects which single shape OnPaint draws. A value outside these members matches no Case, so
    ''' only the base painting happens.
    ''' </summary>
    Public Enum EnumDrawingType
        Ellipse
        DiagCirc
        DiagCircLine
        DiagCirc2
        Image
    End Enum
    Dim mDrawingType As EnumDrawingType
    Dim mMouseOver As Boolean

    ''' <summary>
    ''' Like the other properties here, the setter only stores the value and does not invalidate, so
    ''' a change becomes visible at the next repaint.
    ''' </summary>
    Public Property Color1() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor1 = Value
        End Set
    End Property
    Public Property Color2() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor2 = Value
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

    Public Property DrawingType() As EnumDrawingType
        Get
            Return mDrawingType
        End Get
        Set(ByVal Value As EnumDrawingType)
            mDrawingType = Value
        End Set
    End Property


    Protected Sub OnPaintXXX(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' The base paint runs first so its drawing lies under the shape; then exactly one shape chosen
    ''' by DrawingType is drawn. Every brush and pen is created per paint and disposed inside the
    ''' same Case.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Select Case mDrawingType
            Case EnumDrawingType.Ellipse
                Dim tfill As New SolidBrush(Color2)
                ' The bounding box is twice the control size and shifted up by one height, so the
                ' ellipse center sits at the top-right corner (Width, 0). The pie sweeps clockwise
                ' from 90 degrees (down) to 180 degrees (left), which is the lower-left quarter
                ' and exactly covers the client area. With Width 20 and Height 30 the box is (0,
                ' -30, 40, 60), the center is (20, 0), and the curve runs from (20, 30) to (0, 0),
                ' leaving the bottom-left corner unfilled.
                e.Graphics.FillPie(tfill, 0, 0 - Me.Height, 2 * Me.Width, 2 * Me.Height, 90, 90)
                tfill.Dispose()
            Case EnumDrawingType.DiagCirc
                Dim tfill As New SolidBrush(Color2)
                ' tKick is one third of the width and also the circle radius. With Width 30 and
                ' Height 60 it is 10.
                Dim tKick As Integer = Me.Width \ 3
                ' The square box of side two thirds of the width puts the circle center at (Width,
                ' Height - Width/3). The 90-to-180 quarter runs from (Width, Height) to the
                ' circle's left point. With Width 30 and Height 60 the box is (20, 40, 20, 20),
                ' the center is (30, 50), and the arc runs from (30, 60) to (20, 50). The operator
                ' \ truncates while CInt rounds, so for widths not divisible by three the position
                ' and size can differ by a pixel; Width 31 gives x 20 but size 21.
                e.Graphics.FillPie(tfill, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                ' The polygon covers everything above the circle's center line: with Width 30 and
                ' Height 60 its points are (0,0), (30,0), (30,50) and (20,50). Its slanted edge
                ' ends at the pie's left point, so polygon and pie form one filled shape whose
                ' left side runs diagonally from the top-left corner and curves into the
                ' bottom-right corner.
                e.Graphics.FillPolygon(tfill, New PointF() {New PointF(0, 0), New PointF(Me.Width, 0), New PointF(Me.Width, Me.Height - tKick), New PointF(Me.Width - tKick, Me.Height - tKick)})
                tfill.Dispose()
            Case EnumDrawingType.Image
                ' Only the first pixel row of the top image (a source rectangle one pixel high) is
                ' stretched to the full control height at the image's own width. The bottom image
                ' is then drawn at its pixel size over the last rows; if the control is shorter
                ' than that image, its top part lies above the client area and is clipped.
                e.Graphics.DrawImage(smImgTop, New Rectangle(0, 0, smImgTop.Width, Me.Height), New Rectangle(0, 0, smImgTop.Width, 1), System.Drawing.GraphicsUnit.Pixel)
                e.Graphics.DrawImage(smImgBottom, New Rectangle(0, Me.Height - smImgBottom.Height, smImgBottom.Width, smImgBottom.Height))
            ' Fills the same shape as DiagCirc and then traces its curved and diagonal edges in
            ' Color1, so the outline sits on top of the fill.
            Case EnumDrawingType.DiagCirc2
                Dim tfill As New SolidBrush(Color2)
                Dim tKick As Integer = Me.Width \ 3
                e.Graphics.FillPie(tfill, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.FillPolygon(tfill, New PointF() {New PointF(0, 0), New PointF(Me.Width, 0), New PointF(Me.Width, Me.Height - tKick), New PointF(Me.Width - tKick, Me.Height - tKick)})

                Dim tpen As New Pen(Color1)
                ' The arc uses the same box as the fill, so it lies on the curved edge. The line
                ' runs from (0,0) to (Width*2\3, Height - Width\3), for example (20, 50) with
                ' Width 30 and Height 60, which meets the arc's upper end.
                e.Graphics.DrawArc(tpen, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.DrawLine(tpen, 0, 0, Me.Width * 2 \ 3, Me.Height - Me.Width \ 3)
                tpen.Dispose()

                tfill.Dispose()
            Case EnumDrawingType.DiagCircLine
                ' Outline only: the arc and diagonal of DiagCirc2 without any fill, so Color2
                ' plays no part in this mode.
                Dim tpen As New Pen(Color1)
                e.Graphics.DrawArc(tpen, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.DrawLine(tpen, 0, 0, Me.Width * 2 \ 3, Me.Height - Me.Width \ 3)
                tpen.Dispose()

        End Select

    End Sub

    ''' <summary>
    ''' Raises the base event first and then records the hover state; nothing here triggers a
    ''' repaint.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False
    End Sub

End Class


''' <summary>
''' Draws the same corner shapes as WADODKlammer but without the Image mode and its shared bitmaps.
''' Its colors are exposed as ColorLine and ColorFill, it adds an outlined ellipse mode, and it
''' repaints on resize through an Invalidate in the Resize handler instead of ResizeRedraw.
''' </summary>
Public Class WADODKlammer2

    Public Sub New()
        MyBase.New()

        'Der Standard-Designer-Aufruf.
        InitializeComponent()

        'Füge jegliche Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' mColor1 backs ColorLine and feeds every pen; mColor2 backs ColorFill and feeds every brush.
    ''' Both start as Color.Empty.
    ''' </summary>
    Dim mColor1 As System.Drawing.Color
    Dim mColor2 As System.Drawing.Color
    Dim mHasFocus As Boolean
    ''' <summary>
    ''' Explicit values keep 0 to 3 equal to the members of the same names in WADODKlammer's enum.
    ''' Ellipse2 takes 5 and no member has 4, so a DrawingType of 4 matches no Case and draws
    ''' nothing.
    ''' </summary>
    Public Enum EnumDrawingType
        Ellipse = 0
        Ellipse2 = 5
        DiagCirc = 1
        DiagCircLine = 2
        DiagCirc2 = 3
    End Enum
    Dim mDrawingType As EnumDrawingType
    Dim mMouseOver As Boolean

    Public Property ColorLine() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor1 = Value
        End Set
    End Property
    Public Property ColorFill() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor2 = Value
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

    Public Property DrawingType() As EnumDrawingType
        Get
            Return mDrawingType
        End Get
        Set(ByVal Value As EnumDrawingType)
            mDrawingType = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Select Case mDrawingType
            Case EnumDrawingType.Ellipse
                Dim tfill As New SolidBrush(mColor2)
                e.Graphics.FillPie(tfill, 0, 0 - Me.Height, 2 * Me.Width, 2 * Me.Height, 90, 90)
                tfill.Dispose()
            ' Paints the same quarter as Ellipse and then strokes its curved edge in ColorLine
            ' over the fill, from (Width, Height) to (0, 0).
            Case EnumDrawingType.Ellipse2
                Dim tfill As New SolidBrush(mColor2)
                e.Graphics.FillPie(tfill, 0, 0 - Me.Height, 2 * Me.Width, 2 * Me.Height, 90, 90)
                tfill.Dispose()
                Dim tpen As New System.Drawing.Pen(mColor1)
                e.Graphics.DrawArc(tpen, 0, 0 - Me.Height, 2 * Me.Width, 2 * Me.Height, 90, 90)
                tpen.Dispose()
            Case EnumDrawingType.DiagCirc
                Dim tfill As New SolidBrush(mColor2)
                Dim tKick As Integer = Me.Width \ 3
                e.Graphics.FillPie(tfill, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.FillPolygon(tfill, New PointF() {New PointF(0, 0), New PointF(Me.Width, 0), New PointF(Me.Width, Me.Height - tKick), New PointF(Me.Width - tKick, Me.Height - tKick)})
                tfill.Dispose()

            ' Fill first and outline second, so the arc and the diagonal stay visible on top of
            ' the filled area.
            Case EnumDrawingType.DiagCirc2
                Dim tfill As New SolidBrush(mColor2)
                Dim tKick As Integer = Me.Width \ 3
                e.Graphics.FillPie(tfill, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.FillPolygon(tfill, New PointF() {New PointF(0, 0), New PointF(Me.Width, 0), New PointF(Me.Width, Me.Height - tKick), New PointF(Me.Width - tKick, Me.Height - tKick)})

                Dim tpen As New System.Drawing.Pen(mColor1)
                e.Graphics.DrawArc(tpen, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.DrawLine(tpen, 0, 0, Me.Width * 2 \ 3, Me.Height - Me.Width \ 3)
                tpen.Dispose()

                tfill.Dispose()

            Case EnumDrawingType.DiagCircLine
                Dim tpen As New System.Drawing.Pen(mColor1)
                e.Graphics.DrawArc(tpen, Me.Width * 2 \ 3, CInt(Me.Height - 2 * Me.Width / 3), CInt(2 * Me.Width / 3), CInt(2 * Me.Width / 3), 90, 90)
                e.Graphics.DrawLine(tpen, 0, 0, Me.Width * 2 \ 3, Me.Height - Me.Width \ 3)
                tpen.Dispose()

        End Select

    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False
    End Sub


    ''' <summary>
    ''' Marks the whole client area for repainting on every resize. The shapes scale with Width and
    ''' Height, so without this only newly exposed areas would be redrawn.
    ''' </summary>
    Private Sub WADODKlammer2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Invalidate()
    End Sub
End Class


''' <summary>
''' Steuerbares Element zur Darstellung von ODQuads in einem WAD Property
''' </summary>
Public Class WADODQuadButton

    Public Sub New()
        MyBase.New()

        'Der Standard-Designer-Aufruf.
        InitializeComponent()

        'Füge jegliche Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' mColor1 draws the top and left inner edges and mColor2 the bottom and right ones. Neither
    ''' has a default, so both are Color.Empty until set.
    ''' </summary>
    Dim mColor1 As System.Drawing.Color
    Dim mColor2 As System.Drawing.Color
    Dim mColor3 As System.Drawing.Color
    Dim mHasFocus As Boolean
    Dim mMouseOver As Boolean

    Public Property Color1() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor1 = Value
        End Set
    End Property
    Public Property Color2() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor2 = Value
        End Set
    End Property
    Public Property Color3() As System.Drawing.Color
        Get
            Return mColor3
        End Get
        Set(ByVal Value As System.Drawing.Color)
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
    ''' Paints in layers from back to front: interior fill, black frame, two-color inner bevel,
    ''' optional dotted focus rectangle, then the text. Later layers overdraw earlier ones where
    ''' they touch.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The Silver hover fill is used only when BackColor Equals SystemColors.Control.
        ' Color.Equals also compares the known-color identity, so a color built from the same ARGB
        ' value does not match and keeps its own fill. Both operands of And are always evaluated.
        MyBase.OnPaint(e)

        'Selected es ist was passiert?
        If Me.BackColor.Equals(System.Drawing.SystemColors.Control) And mMouseOver Then
            'yes: Display grey
            e.Graphics.FillRectangle(Brushes.Silver, 1, 1, Me.Width - 2, Me.Height - 2)
        Else
            'no: Display default color
            Using tBack As New SolidBrush(Me.BackColor)
                ' The interior fill starts at (1,1) and is two pixels smaller than the control,
                ' leaving the outermost pixel ring for the black frame.
                e.Graphics.FillRectangle(tBack, 1, 1, Me.Width - 2, Me.Height - 2)
            End Using
        End If

        ' Umrandung
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Me.Width - 1, Me.Height - 1)

        ' die Spielerei eben, um nicht unbedingt schwarz...
        Dim tPen As Pen
        ' The frame uses Width-1 and Height-1 because a one-pixel outline covers one pixel more
        ' than its given size. The bevel sits one pixel inside it. With Width 20 and Height 10,
        ' the frame covers x 0..19 and y 0..9, the light edges are row 1 and column 1, and the
        ' dark edges are row 8 and column 18.
        tPen = New Pen(mColor1)
        e.Graphics.DrawLine(tPen, 1, 1, Me.Width - 2, 1)
        e.Graphics.DrawLine(tPen, 1, 1, 1, Me.Height - 2)

        ' Each pen is disposed before the variable is reassigned, so only one pen is held at a
        ' time.
        tPen.Dispose()
        tPen = New Pen(mColor2)
        e.Graphics.DrawLine(tPen, 0, Me.Height - 2, Me.Width - 2, Me.Height - 2)
        e.Graphics.DrawLine(tPen, Me.Width - 2, 1, Me.Width - 2, Me.Height - 2)

        tPen.Dispose()
        ' The dotted rectangle appears when either the HasFocus property or the real keyboard
        ' focus is set. At (2,2) with size Width-5 by Height-5 it spans x 2..17 and y 2..7 for a
        ' 20 by 10 control, just inside the bevel lines.
        If mHasFocus Or Me.Focused Then
            tPen = New Pen(Color.Black, 1)
            tPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            e.Graphics.DrawRectangle(tPen, 2, 2, Me.Width - 5, Me.Height - 5)
        Else
            tPen = New Pen(SystemColors.InactiveBorder)
        End If

        ' Den Text...
        If Not Me.Text Is Nothing Then
            ' The text is drawn last in ForeColor at (2,-1), one pixel above the top edge, so it
            ' lies over the frame, bevel and focus lines.
            Dim tTextBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, tTextBrush, 2, -1)
            tTextBrush.Dispose()
        End If

        ' Releases the pen created in whichever focus branch ran.
        tPen.Dispose()
    End Sub

    ''' <summary>
    ''' Only the flag changes and no Invalidate is issued, so the Silver hover fill shows at the
    ''' next repaint of the control.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False
    End Sub
End Class


''' <summary>
''' Steuerbares Element zur Darstellung von ODQuads in einem WAD Property
''' </summary>
Public Class WADODQuadButton2

    Public Sub New()
        MyBase.New()

        'Der Standard-Designer-Aufruf.
        InitializeComponent()

        'Füge jegliche Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Pixel offsets added to the text origin (2,-1) in OnPaint. Negative values move the text left
    ''' or up.
    ''' </summary>
    Dim mTextKickY As Integer = 0
    Dim mTextKickX As Integer = 0
    ''' <summary>
    ''' These defaults give a light top-left and dark bottom-right bevel from the start, unlike
    ''' WADODQuadButton, whose colors start empty.
    ''' </summary>
    Dim mColor1 As System.Drawing.Color = SystemColors.ControlLightLight
    Dim mColor2 As System.Drawing.Color = SystemColors.ControlDarkDark
    Dim mColor3 As System.Drawing.Color = Color.Silver
    Dim mHasFocus As Boolean
    Dim mMouseOver As Boolean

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

    Public Property Color1() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor1 = Value
        End Set
    End Property
    Public Property Color2() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor2 = Value
        End Set
    End Property
    Public Property Color3() As System.Drawing.Color
        Get
            Return mColor3
        End Get
        Set(ByVal Value As System.Drawing.Color)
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
    ''' Same layering and geometry as WADODQuadButton; only the text position takes the kick offsets
    ''' into account.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        'Selected es ist was passiert?
        If Me.BackColor.Equals(System.Drawing.SystemColors.Control) And mMouseOver Then
            'yes: Display grey
            e.Graphics.FillRectangle(Brushes.Silver, 1, 1, Me.Width - 2, Me.Height - 2)
        Else
            'no: Display default color
            Using tBack As New SolidBrush(Me.BackColor)
                e.Graphics.FillRectangle(tBack, 1, 1, Me.Width - 2, Me.Height - 2)
            End Using
        End If

        ' Umrandung
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Me.Width - 1, Me.Height - 1)

        ' die Spielerei eben, um nicht unbedingt schwarz...
        Dim tPen As Pen
        ' Reads through the Color1 and Color2 properties, which only wrap the fields, so the
        ' result matches reading the fields directly.
        tPen = New Pen(Color1)
        e.Graphics.DrawLine(tPen, 1, 1, Me.Width - 2, 1)
        e.Graphics.DrawLine(tPen, 1, 1, 1, Me.Height - 2)

        tPen.Dispose()
        tPen = New Pen(Color2)
        e.Graphics.DrawLine(tPen, 0, Me.Height - 2, Me.Width - 2, Me.Height - 2)
        e.Graphics.DrawLine(tPen, Me.Width - 2, 1, Me.Width - 2, Me.Height - 2)

        tPen.Dispose()
        If mHasFocus Or Me.Focused Then
            tPen = New Pen(Color.Black, 1)
            tPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            e.Graphics.DrawRectangle(tPen, 2, 2, Me.Width - 5, Me.Height - 5)
        Else
            tPen = New Pen(SystemColors.InactiveBorder)
        End If

        ' Den Text...
        If Not Me.Text Is Nothing Then
            Dim tTextBrush As New SolidBrush(Me.ForeColor)
            ' With TextKickX 3 and TextKickY 2 the text origin becomes (5, 1).
            e.Graphics.DrawString(Me.Text, Me.Font, tTextBrush, 2 + mTextKickX, -1 + mTextKickY)
            tTextBrush.Dispose()
        End If

        tPen.Dispose()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False
    End Sub

End Class


''' <summary>
''' Steuerbares Element zur Darstellung von ODQuads in einem WAD Property
''' </summary>
''' <remarks>Design flach, ohne äußeren Rahmen</remarks>
Public Class WADODQuadButtonBorderless

    Public Sub New()
        MyBase.New()

        'Der Standard-Designer-Aufruf.
        InitializeComponent()

        'Füge jegliche Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Offsets added to this variant's text origin (1,-1).
    ''' </summary>
    Dim mTextKickY As Integer = 0
    Dim mTextKickX As Integer = 0
    Dim mColor1 As System.Drawing.Color = SystemColors.ControlLightLight
    Dim mColor2 As System.Drawing.Color = SystemColors.ControlDarkDark
    Dim mColor3 As System.Drawing.Color = Color.Silver
    Dim mHasFocus As Boolean
    Dim mMouseOver As Boolean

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

    Public Property Color1() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor1 = Value
        End Set
    End Property
    Public Property Color2() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor2 = Value
        End Set
    End Property
    Public Property Color3() As System.Drawing.Color
        Get
            Return mColor3
        End Get
        Set(ByVal Value As System.Drawing.Color)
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
    ''' Flat variant: there is no black frame, so the bevel takes the outermost pixel ring and the
    ''' focus rectangle moves one pixel outward.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' The brush is created before the branch and disposed at the end of the method, whether or
        ' not the non-hover fill used it.
        Dim tBack As New SolidBrush(Me.BackColor)

        ' A fill of Width-1 by Height-1 covers x 0..Width-2 and y 0..Height-2. The last column and
        ' row are covered afterwards by the Color2 lines at Width-1 and Height-1.
        If Me.BackColor.Equals(System.Drawing.SystemColors.Control) And mMouseOver Then
            'yes: Display grey
            e.Graphics.FillRectangle(Brushes.Silver, 0, 0, Me.Width - 1, Me.Height - 1)
        Else
            'no: Display default color
            e.Graphics.FillRectangle(tBack, 0, 0, Me.Width - 1, Me.Height - 1)
        End If

        ' die Spielerei eben, um nicht unbedingt schwarz...
        Dim tPen As Pen
        ' With Width 20 and Height 10 the light edges are row 0 and column 0, and the dark edges
        ' are row 9 and column 19. The dark lines are drawn later, so they take the corners (19,0)
        ' and (0,9).
        tPen = New Pen(Color1)
        e.Graphics.DrawLine(tPen, 0, 0, Me.Width - 1, 0)
        e.Graphics.DrawLine(tPen, 0, 0, 0, Me.Height - 1)

        tPen.Dispose()
        tPen = New Pen(Color2)
        e.Graphics.DrawLine(tPen, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawLine(tPen, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)

        tPen.Dispose()
        ' At (1,1) with size Width-3 by Height-3, the dotted rectangle spans x 1..Width-2 and y
        ' 1..Height-2, directly inside the bevel; for Width 20 that is x 1..18.
        If mHasFocus Or Me.Focused Then
            tPen = New Pen(Color.Black, 1)
            tPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            e.Graphics.DrawRectangle(tPen, 1, 1, Me.Width - 3, Me.Height - 3)
        Else
            tPen = New Pen(SystemColors.InactiveBorder)
        End If

        ' Den Text...
        If Not Me.Text Is Nothing Then
            Dim tTextBrush As New SolidBrush(Me.ForeColor)
            ' The text origin is (1,-1) plus the kick offsets, one pixel further left than in the
            ' framed buttons.
            e.Graphics.DrawString(Me.Text, Me.Font, tTextBrush, 1 + mTextKickX, -1 + mTextKickY)
            tTextBrush.Dispose()
        End If

        tPen.Dispose()
        tBack.Dispose()
    End Sub

    ''' <summary>
    ''' Only the flag changes; the hover fill appears at the control's next repaint.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False
    End Sub

End Class


''' <summary>
''' Steuerbares Element zur Darstellung von ODQuads in einem WAD Property
''' </summary>
''' <remarks>Design flach, ohne äußeren Rahmen, mit Bild</remarks>
Public Class WADODQuadButtonBorderlessImage

    Public Sub New()
        MyBase.New()

        'Der Standard-Designer-Aufruf.
        InitializeComponent()

        'Füge jegliche Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Dim mTextKickY As Integer = 0
    Dim mTextKickX As Integer = 0
    Dim mColor1 As System.Drawing.Color = SystemColors.ControlLightLight
    Dim mColor2 As System.Drawing.Color = SystemColors.ControlDarkDark
    Dim mColor3 As System.Drawing.Color = Color.Silver
    Dim mHasFocus As Boolean
    Dim mMouseOver As Boolean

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

    Public Property Color1() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor1 = Value
        End Set
    End Property
    Public Property Color2() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor2 = Value
        End Set
    End Property
    Public Property Color3() As System.Drawing.Color
        Get
            Return mColor3
        End Get
        Set(ByVal Value As System.Drawing.Color)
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
    ''' Same layering as WADODQuadButtonBorderless, with Image drawn between the focus rectangle and
    ''' the text.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim tBack As New SolidBrush(Me.BackColor)

        If Me.BackColor.Equals(System.Drawing.SystemColors.Control) And mMouseOver Then
            'yes: Display grey
            e.Graphics.FillRectangle(Brushes.Silver, 0, 0, Me.Width - 1, Me.Height - 1)
        Else
            'no: Display default color
            e.Graphics.FillRectangle(tBack, 0, 0, Me.Width - 1, Me.Height - 1)
        End If

        ' die Spielerei eben, um nicht unbedingt schwarz...
        Dim tPen As Pen
        tPen = New Pen(Color1)
        e.Graphics.DrawLine(tPen, 0, 0, Me.Width - 1, 0)
        e.Graphics.DrawLine(tPen, 0, 0, 0, Me.Height - 1)

        tPen.Dispose()
        tPen = New Pen(Color2)
        e.Graphics.DrawLine(tPen, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawLine(tPen, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)

        tPen.Dispose()
        If mHasFocus Or Me.Focused Then
            tPen = New Pen(Color.Black, 1)
            tPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            e.Graphics.DrawRectangle(tPen, 1, 1, Me.Width - 3, Me.Height - 3)
        Else
            tPen = New Pen(SystemColors.InactiveBorder)
        End If

        ' The image is drawn from the top-left corner at its own size, not fitted to the control.
        ' It covers the bevel and focus lines where it overlaps, the text still lies on top, and
        ' nothing is drawn when Image is Nothing.
        If Not Me.Image Is Nothing Then
            e.Graphics.DrawImage(Me.Image, New PointF(0, 0))
        End If

        ' Den Text...
        If Not Me.Text Is Nothing Then
            Dim tTextBrush As New SolidBrush(Me.ForeColor)
            ' The text origin is (1,-1) plus the kick offsets, so text placed over the image can
            ' be moved clear of it.
            e.Graphics.DrawString(Me.Text, Me.Font, tTextBrush, 1 + mTextKickX, -1 + mTextKickY)
            tTextBrush.Dispose()
        End If

        tPen.Dispose()
        tBack.Dispose()
    End Sub

    ''' <summary>
    ''' Only the flag changes; the hover fill appears at the control's next repaint.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        mMouseOver = True
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        mMouseOver = False
    End Sub

End Class
