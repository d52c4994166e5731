' Stand-in for the host program (the designer): the colours, fonts and button style of its
' property grid (com.sap.bi.et.wad.WADServices.WADPropertyGridColors). Plain fixed values.

Imports System.Drawing
Imports System.Windows.Forms
Imports com.sap.bi.et.wad.wadconst

Namespace com.sap.bi.et.wad.WADServices

    Public NotInheritable Class WADPropertyGridColors

        ' Backgrounds of the grid's parts
        Public Shared ReadOnly cBGColorCollectionPanel As Color = Color.FromArgb(240, 243, 248)
        Public Shared ReadOnly cBGColorColumnHeadLabel As Color = Color.FromArgb(225, 230, 240)
        Public Shared ReadOnly cBGColorCompositePanel As Color = Color.FromArgb(245, 246, 250)
        Public Shared ReadOnly cBGColorEntry As Color = Color.White
        Public Shared ReadOnly cBGColorLabel As Color = Color.FromArgb(232, 236, 244)
        Public Shared ReadOnly cBGColorReadonly As Color = SystemColors.Control
        Public Shared ReadOnly cBGColorTopline As Color = Color.FromArgb(215, 222, 235)
        Public Shared ReadOnly cBGCompositeLineSelected As Color = Color.LightSteelBlue
        Public Shared ReadOnly cBGCompositeLineUnSelected As Color = Color.FromArgb(225, 230, 240)
        Public Shared ReadOnly cBGMoreButtonFill As Color = SystemColors.Control
        Public Shared ReadOnly cBGMoreButtonFlatStyle As FlatStyle = FlatStyle.Flat
        Public Shared ReadOnly cColorLabelBack As Color = Color.FromArgb(232, 236, 244)
        Public Shared ReadOnly cTopLineVisible As Boolean = True

        ' Value states: not set (default in force), same as the default, different, mandatory
        Public Shared ReadOnly cBGColorNotSet As Color = Color.FromArgb(242, 242, 242)
        Public Shared ReadOnly cBGColorSame As Color = Color.White
        Public Shared ReadOnly cBGColorDifferent As Color = Color.FromArgb(255, 252, 220)
        Public Shared ReadOnly cBGColorMandatory As Color = Color.FromArgb(255, 228, 225)
        Public Shared ReadOnly cFGColorNotSet As Color = Color.Gray
        Public Shared ReadOnly cFGColorSame As Color = Color.Black
        Public Shared ReadOnly cFGColorDifferent As Color = Color.Navy
        Public Shared ReadOnly cFGColorMandatory As Color = Color.DarkRed
        Public Shared ReadOnly cFGColorWarning As Color = Color.Red

        ' Fonts
        Public Shared ReadOnly cFontLabel As Font = New Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Regular)
        Public Shared ReadOnly cFontCompositeLabel As Font = New Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Bold)
        Public Shared ReadOnly cFontNotSet As Font = New Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Italic)
        Public Shared ReadOnly cFontSame As Font = New Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Regular)
        Public Shared ReadOnly cFontDifferent As Font = New Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Bold)
        Public Shared ReadOnly cFontMandatory As Font = New Font(GlobalConst.Fonts.EnhancedFontFamily, 8.25!, FontStyle.Bold Or FontStyle.Italic)

    End Class

End Namespace
