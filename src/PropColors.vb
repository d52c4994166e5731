' Loads glyph bitmaps from an embedded resource set once and recolors them in place by swapping
' exact pixel colors, so the glyphs follow system and property-grid colors. All recoloring goes
' through ExchangeColor, which other code can also call on its own bitmaps. Swaps on one bitmap
' run in sequence, so a later swap also sees pixels written by an earlier one. Any exception
' during loading or recoloring is swallowed, and every field not yet assigned stays Nothing.
Imports System.Drawing.Graphics
Imports System.Drawing.Color
Imports System.Resources
Imports System.Reflection
Imports com.sap.bi.et.wad.WADServices

Friend Class PropColors
    ' collection related
    Friend Shared cImgHeadPlain As Bitmap
    Friend Shared cImgHeadNotSelected As Bitmap
    Friend Shared cImgHeadSelected As Bitmap
    Public Shared cImgDeleteRow As Bitmap
    Public Shared cImgInsertRow As Bitmap
    Public Shared cImgMoveDown As Bitmap
    Public Shared cImgMoveUp As Bitmap
    Friend Shared cImgExpand As Bitmap
    Friend Shared cImgExpanded As Bitmap
    Friend Shared cImgExpandDisabled As Bitmap
    ''' <summary>
    ''' The initializer runs before the shared constructor body, so this keeps its value even when
    ''' resource loading fails.
    ''' </summary>
    Friend Shared cColorCollPanelHugeBackColor As Color = RosyBrown
    ''' <summary>
    ''' Runs once, before the first use of any shared member; the fields are shared, so every user
    ''' gets the same recolored bitmaps.
    ''' </summary>
    Shared Sub New()
        Dim PropRM As ResourceManager
        ' Resources are looked up in the assembly that contains ctlOrderedCollectionBox.
        Dim PropAsm As Assembly = GetType(ctlOrderedCollectionBox).Assembly
        Try
            PropRM = New ResourceManager("com.sap.bi.et.wad.prop3.WADODQUAD", PropAsm)
            ' GetObject returns Nothing for an unknown name, so that field stays Nothing; the
            ' first ExchangeColor call on it then throws, and the empty Catch absorbs this,
            ' skipping all later swaps.
            cImgInsertRow = CType(PropRM.GetObject("XIMGINSERTROW"), Bitmap)
            cImgDeleteRow = CType(PropRM.GetObject("XIMGDELETEROW"), Bitmap)
            cImgMoveUp = CType(PropRM.GetObject("XIMGMOVEUP"), Bitmap)
            cImgMoveDown = CType(PropRM.GetObject("XIMGMOVEDOWN"), Bitmap)
            cImgExpand = CType(PropRM.GetObject("XIMGEXPAND"), Bitmap)
            cImgExpanded = CType(PropRM.GetObject("XIMGEXPANDED"), Bitmap)
            cImgExpandDisabled = CType(PropRM.GetObject("XIMGEXPANDDISABLED"), Bitmap)
            cImgHeadSelected = CType(PropRM.GetObject("XIMGHEADSELECTED"), Bitmap)
            cImgHeadNotSelected = CType(PropRM.GetObject("XIMGHEADNOTSELECTED"), Bitmap)
            cImgHeadPlain = CType(PropRM.GetObject("XIMGHEADPLAIN"), Bitmap)
            ' these are background colors of the glyphs 
            ExchangeColor(cImgInsertRow, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgDeleteRow, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ' these are the foreground colors of the glyphs 
            ExchangeColor(cImgInsertRow, System.Drawing.ColorTranslator.FromHtml("#64879F"), Black)
            ExchangeColor(cImgDeleteRow, System.Drawing.ColorTranslator.FromHtml("#64879F"), Black)
            '... same for the move up/ move down tables (WADULARROW)
            ExchangeColor(cImgMoveUp, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgMoveDown, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ' Move glyphs get three swaps in turn; if the system Highlight color equalled a later
            ' source color, pixels set by the first swap would be replaced again.
            ExchangeColor(cImgMoveUp, System.Drawing.ColorTranslator.FromHtml("#B2CBE2"), White)
            ExchangeColor(cImgMoveDown, System.Drawing.ColorTranslator.FromHtml("#B2CBE2"), White)
            ExchangeColor(cImgMoveUp, System.Drawing.ColorTranslator.FromHtml("#64879F"), Black)
            ExchangeColor(cImgMoveDown, System.Drawing.ColorTranslator.FromHtml("#64879F"), Black)
            ExchangeColor(cImgExpand, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgExpanded, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgExpandDisabled, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ' headline labels
            ExchangeColor(cImgHeadSelected, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgHeadNotSelected, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgHeadPlain, System.Drawing.ColorTranslator.FromHtml("#225A8D"), SystemColors.Highlight)
            ExchangeColor(cImgHeadSelected, System.Drawing.ColorTranslator.FromHtml("#FFA500"), WADPropertyGridColors.cBGCompositeLineSelected)
            ExchangeColor(cImgHeadNotSelected, System.Drawing.ColorTranslator.FromHtml("#E9F2FA"), WADPropertyGridColors.cBGCompositeLineUnSelected)
            ExchangeColor(cImgHeadPlain, System.Drawing.ColorTranslator.FromHtml("#D6D3CE"), WADPropertyGridColors.cBGCompositeLineUnSelected)
            ' points 
            ExchangeColor(cImgHeadSelected, System.Drawing.ColorTranslator.FromHtml("#64879F"), SystemColors.Highlight)
            ExchangeColor(cImgHeadNotSelected, System.Drawing.ColorTranslator.FromHtml("#64879F"), SystemColors.Highlight)
            ExchangeColor(cImgHeadPlain, System.Drawing.ColorTranslator.FromHtml("#64879F"), SystemColors.Highlight)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Changes the bitmap in place, visiting every pixel with GetPixel and SetPixel; a 16×16 glyph
    ''' costs 256 reads. A zero-size bitmap is left as is, and a Nothing bitmap throws.
    ''' </summary>
    Public Shared Sub ExchangeColor(ByVal iBitmap As Bitmap, ByVal iColorToReplace As Color, ByVal iNewColor As Color)
        For lX As Integer = 0 To iBitmap.Width - 1
            For lY As Integer = 0 To iBitmap.Height - 1
                ' Compares ARGB integers rather than Color values, because Color equality also
                ' compares names; a color from FromHtml would never equal a pixel read by
                ' GetPixel. Alpha must match too.
                If iBitmap.GetPixel(lX, lY).ToArgb = iColorToReplace.ToArgb Then
                    iBitmap.SetPixel(lX, lY, iNewColor)
                End If
            Next
        Next
    End Sub

End Class
