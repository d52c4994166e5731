' Stand-in for the host program (the designer): its own window classes
' (namespace com.sap.bi.et.wad.ui.Forms), here the plain WinForms classes.

Imports System.Windows.Forms

Namespace com.sap.bi.et.wad.ui.Forms

    ''' <summary>Laid out as designed: no scaling by the font's size (which on Mono would
    ''' stretch the controls a dialog holds when it loads).</summary>
    Public Class Form
        Inherits System.Windows.Forms.Form

        Public Sub New()
            AutoScaleMode = AutoScaleMode.None
        End Sub
    End Class

    Public Class Panel
        Inherits System.Windows.Forms.Panel
    End Class

    Public Class PictureBox
        Inherits System.Windows.Forms.PictureBox
    End Class

    ''' <summary>A label whose accessible name follows its text, so screen readers read it.</summary>
    Public Class AccessibleLabel
        Inherits System.Windows.Forms.Label

        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            AccessibleName = Text
            MyBase.OnTextChanged(e)
        End Sub
    End Class

End Namespace
