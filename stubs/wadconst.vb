' Stand-in for the host program (the designer): its constants and settings
' (namespace com.sap.bi.et.wad.wadconst) - application settings and their toggles, fonts,
' fixed texts, keyboard shortcuts, the dialog starter and the text catalogue.

Imports System.Windows.Forms

Namespace com.sap.bi.et.wad.wadconst

    ''' <summary>The designer's settings, reached through PubSettings.AppSettings.</summary>
    Public Class AppSettingsType
        ''' <summary>Editable dropdowns for parameters whose value help is not a fixed list.</summary>
        Public ExpertMode As Boolean = False
        ''' <summary>Shows hidden parameters too.</summary>
        Public UnhideHidden As Boolean = False
        ''' <summary>Keeps the index attributes of collection rows when rows move.</summary>
        Public CollectionsStableIndex As Boolean = False
        ''' <summary>Labels show the technical parameter names instead of the descriptions.</summary>
        Friend TechNameMode As Boolean = False

        Public Sub ToggleExpertMode()
            ExpertMode = Not ExpertMode
            com.sap.bi.et.common.appl.Log.Push("Expert mode " & If(ExpertMode, "on", "off"))
        End Sub

        Public Sub ToggleTechNameMode()
            TechNameMode = Not TechNameMode
            com.sap.bi.et.common.appl.Log.Push("Technical names " & If(TechNameMode, "on", "off"))
        End Sub
    End Class

    Public Class PubSettings
        Public Shared AppSettings As New AppSettingsType
    End Class

    ''' <summary>A key combination: a key code together with exactly these modifier keys.</summary>
    Public Class KeyShortCut
        Private ReadOnly mKeyCode As Keys
        Private ReadOnly mModifiers As Keys

        Friend Sub New(ByVal iKeyCode As Keys, ByVal iModifiers As Keys)
            mKeyCode = iKeyCode
            mModifiers = iModifiers
        End Sub

        ''' <summary>True when the event's key code and modifiers are this combination.</summary>
        Public Function isKey(ByVal e As KeyEventArgs) As Boolean
            If e Is Nothing Then Return False
            Return e.KeyCode = mKeyCode AndAlso e.Modifiers = mModifiers
        End Function
    End Class

    Public Class GlobalConst
        ''' <summary>Shown in a dropdown for a parameter that has no value ("??").</summary>
        Public Const cNOVALUEFixText As String = "<no value>"
        ''' <summary>Shown in a dropdown for a mandatory parameter that has no value.</summary>
        Public Const cMANDATORYFixText As String = "<mandatory>"

        ''' <summary>The text of a state that is only the default, e.g. "On" gives "On (Default)".</summary>
        Public Shared Function cNoValueText(ByVal iText As String) As String
            Return iText & " (" & WADR3Text.cDEFAULT & ")"
        End Function

        Public Class Fonts
            ''' <summary>The family of the platform's default dialog font.</summary>
            Public Shared ReadOnly EnhancedFontFamily As String = Control.DefaultFont.FontFamily.Name
        End Class

        ''' <summary>
        ''' The designer's keyboard shortcuts:
        '''   cHelpBIParameters   F1                help on the parameter
        '''   cHelpBIItems        Shift+F1          help on the web item (component)
        '''   cToggleExpertMode   Ctrl+Shift+E      expert mode on/off
        '''   cToggleDisplayMode  Ctrl+Shift+T      technical names on/off
        '''   cSpace              Space             expand/collapse
        '''   cTab                Tab               select a collection row
        '''   cDelete             Delete            delete a collection row
        ''' </summary>
        Public Class KeyShortCuts
            Public Shared ReadOnly cHelpBIParameters As New KeyShortCut(Keys.F1, Keys.None)
            Public Shared ReadOnly cHelpBIItems As New KeyShortCut(Keys.F1, Keys.Shift)
            Public Shared ReadOnly cToggleExpertMode As New KeyShortCut(Keys.E, Keys.Control Or Keys.Shift)
            Public Shared ReadOnly cToggleDisplayMode As New KeyShortCut(Keys.T, Keys.Control Or Keys.Shift)
            Public Shared ReadOnly cSpace As New KeyShortCut(Keys.Space, Keys.None)
            Public Shared ReadOnly cTab As New KeyShortCut(Keys.Tab, Keys.None)
            Public Shared ReadOnly cDelete As New KeyShortCut(Keys.Delete, Keys.None)
        End Class
    End Class

    ''' <summary>Shows forms and common dialogs modally.</summary>
    Public Class WADDialogStarter
        ''' <summary>
        ''' Shows iDialog (a Form or a CommonDialog such as ColorDialog) modally over iOwner (the
        ''' active window when Nothing) and returns its result. A non-empty iTitle becomes the
        ''' form's caption. When iRestoreFocus is True, the control that had the focus before
        ''' gets it back afterwards.
        ''' </summary>
        Public Shared Function ShowDialog(ByVal iDialog As Object, Optional ByVal iOwner As IWin32Window = Nothing,
                                          Optional ByVal iTitle As String = Nothing,
                                          Optional ByVal iRestoreFocus As Object = Nothing) As DialogResult
            Dim lFocused As Control = Nothing
            If iRestoreFocus IsNot Nothing AndAlso CBool(iRestoreFocus) Then lFocused = FocusedControl()
            Dim lResult As DialogResult = DialogResult.None
            If TypeOf iDialog Is Form Then
                Dim lForm As Form = DirectCast(iDialog, Form)
                If Not String.IsNullOrEmpty(iTitle) Then lForm.Text = iTitle
                lResult = If(iOwner Is Nothing, lForm.ShowDialog(), lForm.ShowDialog(iOwner))
            ElseIf TypeOf iDialog Is CommonDialog Then
                Dim lDialog As CommonDialog = DirectCast(iDialog, CommonDialog)
                lResult = If(iOwner Is Nothing, lDialog.ShowDialog(), lDialog.ShowDialog(iOwner))
            Else
                com.sap.bi.et.common.appl.Log.Debug.Fail("ShowDialog: not a form or dialog", If(iDialog Is Nothing, "Nothing", iDialog.GetType().Name))
            End If
            If lFocused IsNot Nothing AndAlso Not lFocused.IsDisposed AndAlso lFocused.CanFocus Then lFocused.Focus()
            Return lResult
        End Function

        Private Shared Function FocusedControl() As Control
            Dim lForm As Form = Form.ActiveForm
            If lForm Is Nothing Then Return Nothing
            Dim lControl As Control = lForm.ActiveControl
            While TypeOf lControl Is ContainerControl AndAlso DirectCast(lControl, ContainerControl).ActiveControl IsNot Nothing
                lControl = DirectCast(lControl, ContainerControl).ActiveControl
            End While
            Return lControl
        End Function
    End Class

    ''' <summary>
    ''' The text catalogue. The stand-in has no translations: a text is returned as given, with
    ''' its placeholders filled in.
    ''' </summary>
    Public Class WADR3Text
        Public Const cOK As String = "OK"
        Public Const cCANCEL As String = "Cancel"
        Public Const cDEFAULT As String = "Default"

        ''' <summary>
        ''' Returns iText with &amp;1, &amp;2, ... replaced by the 1st, 2nd, ... argument. A
        ''' placeholder without an argument stays; an argument without a placeholder is ignored.
        ''' iId is the number of the text in the catalogue.
        ''' </summary>
        Public Shared Function WADText(ByVal iId As String, ByVal iText As String, ByVal ParamArray iArgs() As String) As String
            Dim lResult As String = If(iText, "")
            ' From the last to the first, so &1 does not eat the start of &10.
            For i As Integer = iArgs.Length To 1 Step -1
                lResult = lResult.Replace("&" & i.ToString(), If(iArgs(i - 1), ""))
            Next
            Return lResult
        End Function
    End Class

End Namespace
