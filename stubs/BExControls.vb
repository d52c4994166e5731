' Stand-in for the host program (the designer): its input controls
' (namespaces com.sap.bi.et.common.BExControls and ...BExControls.BExBCTwoColumnDD) - a text
' box that filters typed characters by a restriction mode, a read-only text box, and a
' dropdown of key/text entries with a per-parameter history.

Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace com.sap.bi.et.common.BExControls

    Public Class BExControlsConst
        ''' <summary>Whether a text box keeps its entries in the registry; the stand-in knows only NO.</summary>
        Public Enum EnumRegMode
            [NO] = 0
        End Enum
    End Class

    ''' <summary>A control that restricts what can be typed into it.</summary>
    Public Interface IBExBCRestriction
        ''' <summary>
        ''' What typing accepts (control keys such as Backspace always pass):
        '''   None, FreeText          any character
        '''   NumEntry                the digits 0-9
        '''   NumEntryKomma           the digits 0-9 and one decimal separator, "," or "."
        '''   NotForbiddenChars       anything but  &lt; &gt; " ' &amp; %  * ! ; [ ] |
        '''                           (markup, the %..% value markers, selection operators);
        '''                           a non-empty Charlist replaces this set
        '''   NotForbiddenRangeChars  anything but  &lt; &gt; " ' &amp; %  (ranges need the operators)
        '''   CLASS                   class-name characters: A-Z, a-z, 0-9, "_" and the
        '''                           namespace slash "/"
        ''' </summary>
        Enum BExBCRestrictionMode
            None = 0
            FreeText
            NumEntry
            NumEntryKomma
            NotForbiddenChars
            NotForbiddenRangeChars
            [CLASS]
        End Enum

        Property RestrictionMode As BExBCRestrictionMode
    End Interface

    ''' <summary>A text box whose RestrictionMode filters the characters typed into it.</summary>
    Public Class BExBCTextBox
        Inherits TextBox
        Implements IBExBCRestriction

        Private Const cMarkupAndMarkerChars As String = "<>""'&%"
        Private Const cOperatorChars As String = "*!;[]|"

        Private mRestrictionMode As IBExBCRestriction.BExBCRestrictionMode = IBExBCRestriction.BExBCRestrictionMode.None
        Private mUseNativeCasing As Boolean = True

        ''' <summary>Registry use of the entries (see BExControlsConst.EnumRegMode).</summary>
        Public Property RegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.NO
        ''' <summary>Initial registry entry (not used while RegMode is NO).</summary>
        Public Property InitReg As String = ""
        ''' <summary>Registry application key (not used while RegMode is NO).</summary>
        Public Property RegKeyAppKey As String = ""
        ''' <summary>Registry value key (not used while RegMode is NO).</summary>
        Public Property RegKeyValueKey As String = ""
        ''' <summary>The characters NotForbiddenChars refuses; Nothing or empty means the standard set.</summary>
        Public Property Charlist As String

        Public Property RestrictionMode As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode
            Get
                Return mRestrictionMode
            End Get
            Set(ByVal value As IBExBCRestriction.BExBCRestrictionMode)
                mRestrictionMode = value
                ApplyCasing()
            End Set
        End Property

        ''' <summary>
        ''' True (the default): the mode's own casing applies through the text box's
        ''' CharacterCasing - class names are upper case. False: text keeps the case typed.
        ''' </summary>
        Public Property UseNativeCasing As Boolean
            Get
                Return mUseNativeCasing
            End Get
            Set(ByVal value As Boolean)
                mUseNativeCasing = value
                ApplyCasing()
            End Set
        End Property

        ''' <summary>
        ''' Puts iText into the box whatever the restriction mode would let one type. With
        ''' iIsDefault (the text is a default value) the whole text is selected, so typing replaces it.
        ''' </summary>
        Protected Sub SetTextForced(ByVal iText As String, ByVal iIsDefault As Boolean)
            MyBase.Text = iText
            If iIsDefault Then SelectAll()
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If Not e.Handled AndAlso Not Char.IsControl(e.KeyChar) AndAlso Not IsAllowed(e.KeyChar) Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

        ''' <summary>
        ''' Mono's X11 driver sends no KeyPress for Ctrl+Space (Windows sends a space), so on Mono
        ''' the box raises that KeyPress itself.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If sOnMono AndAlso Not e.Handled AndAlso e.KeyCode = Keys.Space AndAlso e.Modifiers = Keys.Control Then
                OnKeyPress(New KeyPressEventArgs(" "c))
            End If
        End Sub

        Private Shared ReadOnly sOnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

        Private Function IsAllowed(ByVal c As Char) As Boolean
            Select Case mRestrictionMode
                Case IBExBCRestriction.BExBCRestrictionMode.NumEntry
                    Return IsDigit(c)
                Case IBExBCRestriction.BExBCRestrictionMode.NumEntryKomma
                    If IsDigit(c) Then Return True
                    If c <> ","c AndAlso c <> "."c Then Return False
                    ' Only one separator: the selected text is replaced, so it does not count.
                    Dim lRest As String = MyBase.Text.Remove(SelectionStart, SelectionLength)
                    Return lRest.IndexOfAny(New Char() {","c, "."c}) < 0
                Case IBExBCRestriction.BExBCRestrictionMode.NotForbiddenChars
                    Dim lForbidden As String = If(String.IsNullOrEmpty(Charlist), cMarkupAndMarkerChars & cOperatorChars, Charlist)
                    Return lForbidden.IndexOf(c) < 0
                Case IBExBCRestriction.BExBCRestrictionMode.NotForbiddenRangeChars
                    Return cMarkupAndMarkerChars.IndexOf(c) < 0
                Case IBExBCRestriction.BExBCRestrictionMode.CLASS
                    Return IsDigit(c) OrElse (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) _
                        OrElse c = "_"c OrElse c = "/"c
                Case Else
                    Return True
            End Select
        End Function

        Private Shared Function IsDigit(ByVal c As Char) As Boolean
            Return c >= "0"c AndAlso c <= "9"c
        End Function

        Private Sub ApplyCasing()
            If mUseNativeCasing AndAlso mRestrictionMode = IBExBCRestriction.BExBCRestrictionMode.CLASS Then
                CharacterCasing = CharacterCasing.Upper
            Else
                CharacterCasing = CharacterCasing.Normal
            End If
        End Sub
    End Class

    ''' <summary>A text box for showing text: read-only.</summary>
    Public Class BExBCReadOnlyTextBox
        Inherits TextBox

        Public Sub New()
            [ReadOnly] = True
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExControls.BExBCTwoColumnDD

    ''' <summary>
    ''' An entry of a BExBCTwoColumnDetachedDropDown: getKey gives its key, ToString its text.
    ''' </summary>
    Public Interface IBExCBItemKeyText
        Function getKey() As String
    End Interface

    Public NotInheritable Class BExBCTwoColumnDropDown
        Private Sub New()
        End Sub

        ''' <summary>What the dropdown shows of an entry: its text, or its key and text.</summary>
        Public Enum EnumDDKeyValueMode
            ValuesOnly
            KeysAndValues
        End Enum
    End Class

    ''' <summary>
    ''' A list of entries followed by the keys chosen earlier for the same (application, name)
    ''' that the list does not hold. The history lives as long as the program, newest first, at
    ''' most 20 keys per name.
    ''' </summary>
    Public Class BExHistoryEnabledSet
        Inherits ArrayList

        Private Const cMaxHistory As Integer = 20
        Private Shared ReadOnly sHistory As New Dictionary(Of String, List(Of HistoryEntry))

        Friend Sub New(ByVal iApplication As String, ByVal iName As String, ByVal iList As IList)
            If iList IsNot Nothing Then AddRange(iList)
            Dim lHistory As List(Of HistoryEntry) = Nothing
            If sHistory.TryGetValue(HistoryName(iApplication, iName), lHistory) Then
                For Each lEntry As HistoryEntry In lHistory
                    If IListGetKeyEntry(Me, lEntry.getKey()) Is Nothing Then Add(lEntry)
                Next
            End If
        End Sub

        ''' <summary>The first entry of iList whose key is iKey, or Nothing.</summary>
        Public Shared Function IListGetKeyEntry(ByVal iList As IList, ByVal iKey As String) As IBExCBItemKeyText
            If iList Is Nothing Then Return Nothing
            For Each lItem As Object In iList
                Dim lEntry As IBExCBItemKeyText = TryCast(lItem, IBExCBItemKeyText)
                If lEntry IsNot Nothing AndAlso lEntry.getKey() = iKey Then Return lEntry
            Next
            Return Nothing
        End Function

        Friend Shared Sub Remember(ByVal iApplication As String, ByVal iName As String, ByVal iKey As String, ByVal iText As String)
            Dim lName As String = HistoryName(iApplication, iName)
            Dim lHistory As List(Of HistoryEntry) = Nothing
            If Not sHistory.TryGetValue(lName, lHistory) Then
                lHistory = New List(Of HistoryEntry)
                sHistory(lName) = lHistory
            End If
            lHistory.RemoveAll(Function(h) h.getKey() = iKey)
            lHistory.Insert(0, New HistoryEntry(iKey, iText))
            If lHistory.Count > cMaxHistory Then lHistory.RemoveRange(cMaxHistory, lHistory.Count - cMaxHistory)
        End Sub

        Private Shared Function HistoryName(ByVal iApplication As String, ByVal iName As String) As String
            Return iApplication & "\" & iName
        End Function

        Friend Class HistoryEntry
            Implements IBExCBItemKeyText
            Private ReadOnly mKey As String
            Private ReadOnly mText As String

            Friend Sub New(ByVal iKey As String, ByVal iText As String)
                mKey = iKey
                mText = iText
            End Sub

            Public Function getKey() As String Implements IBExCBItemKeyText.getKey
                Return mKey
            End Function

            Public Overrides Function ToString() As String
                Return mText
            End Function
        End Class
    End Class

    ''' <summary>
    ''' A ComboBox of key/text entries (IBExCBItemKeyText: getKey is the key, ToString the
    ''' text). DataSource holds the entries; Key is the key chosen or typed. SelectedKeyChanged
    ''' is raised whenever Key changes (while the control fills a new data source,
    ''' oDataSourceSetByMe is True); TCKeyDown follows every KeyDown, after the box has handled
    ''' the key.
    ''' </summary>
    Public Class BExBCTwoColumnDetachedDropDown
        Inherits ComboBox

        Public Event SelectedKeyChanged(ByVal sender As Object, ByVal e As EventArgs)
        Public Event TCKeyDown(ByVal e As KeyEventArgs)

        ''' <summary>True while the control puts the entries of a new data source into the list.</summary>
        Protected oDataSourceSetByMe As Boolean

        Private mDataSource As IList
        Private mMode As BExBCTwoColumnDropDown.EnumDDKeyValueMode = BExBCTwoColumnDropDown.EnumDDKeyValueMode.ValuesOnly
        ''' <summary>A key set through SetKey that no entry holds; it stands until the user types.</summary>
        Private mFreeKey As String
        ''' <summary>The entry SetKeyValue added for a key the data source does not hold.</summary>
        Private mFreeEntry As Entry
        ''' <summary>Above 0 while this class changes the list, selection or text itself.</summary>
        Private mOwnChange As Integer
        Private mLastKey As String
        Private mHistoryApplication As String
        Private mHistoryName As String
        Private mRecordChoices As Boolean
        Private mAccessibleNameLocal As String
        Private mAccessibleNameBeginning As String

        ''' <summary>A line of the list: the key, the text and the data-source item it shows.</summary>
        Private Class Entry
            Public ReadOnly Key As String
            Public ReadOnly Text As String
            Public ReadOnly Item As Object
            Private ReadOnly mDisplay As String

            Public Sub New(ByVal iKey As String, ByVal iText As String, ByVal iItem As Object, ByVal iMode As BExBCTwoColumnDropDown.EnumDDKeyValueMode)
                Key = If(iKey, "")
                Text = If(iText, "")
                Item = iItem
                If Text = "" OrElse Text = Key Then
                    mDisplay = Key
                ElseIf iMode = BExBCTwoColumnDropDown.EnumDDKeyValueMode.KeysAndValues Then
                    mDisplay = Key & " - " & Text
                Else
                    mDisplay = Text
                End If
            End Sub

            Public Overrides Function ToString() As String
                Return mDisplay
            End Function
        End Class

        ''' <summary>The entries (IBExCBItemKeyText, or any object: then its text is also its key).</summary>
        Public Shadows Property DataSource As IList
            Get
                Return mDataSource
            End Get
            Set(ByVal value As IList)
                mHistoryApplication = Nothing
                mDataSource = value
                Fill()
            End Set
        End Property

        ''' <summary>
        ''' Uses iList followed by the keys chosen earlier for (iApplication, iName). With
        ''' iRecordChoices the keys the user chooses or types in this box join that history.
        ''' </summary>
        Public Sub SetDataSourceWithHistoryOn(ByVal iApplication As String, ByVal iName As String, ByVal iList As IList, ByVal iRecordChoices As Boolean)
            mDataSource = New BExHistoryEnabledSet(iApplication, iName, iList)
            mHistoryApplication = If(iApplication, "")
            mHistoryName = iName
            mRecordChoices = iRecordChoices
            Fill()
        End Sub

        Public Property DDKeyValueMode As BExBCTwoColumnDropDown.EnumDDKeyValueMode
            Get
                Return mMode
            End Get
            Set(ByVal value As BExBCTwoColumnDropDown.EnumDDKeyValueMode)
                If value = mMode Then Return
                mMode = value
                mOwnChange += 1
                Try
                    Dim lIndex As Integer = SelectedIndex
                    For i As Integer = 0 To Items.Count - 1
                        Dim lOld As Entry = DirectCast(Items(i), Entry)
                        Dim lNew As New Entry(lOld.Key, lOld.Text, lOld.Item, mMode)
                        If lOld Is mFreeEntry Then mFreeEntry = lNew
                        Items(i) = lNew
                    Next
                    SelectedIndex = lIndex
                Finally
                    mOwnChange -= 1
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The key of the chosen entry; else the key SetKey set; else the key of the entry whose
        ''' text was typed, or the typed text itself.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Dim lEntry As Entry = CurrentEntry()
                If lEntry IsNot Nothing Then Return lEntry.Key
                If mFreeKey IsNot Nothing Then Return mFreeKey
                lEntry = EntryOfText(MyBase.Text)
                If lEntry IsNot Nothing Then Return lEntry.Key
                Return If(MyBase.Text, "")
            End Get
        End Property

        ''' <summary>The text belonging to Key (the typed text when no entry matches).</summary>
        Public ReadOnly Property ValueText As String
            Get
                Dim lEntry As Entry = CurrentEntry()
                If lEntry Is Nothing AndAlso mFreeKey Is Nothing Then lEntry = EntryOfText(MyBase.Text)
                If lEntry IsNot Nothing Then Return lEntry.Text
                If mFreeKey IsNot Nothing Then Return ""
                Return If(MyBase.Text, "")
            End Get
        End Property

        ''' <summary>The data-source item chosen, the text of a SetKeyValue entry or the typed text (a String), or Nothing.</summary>
        Public ReadOnly Property MySelectedItem As Object
            Get
                Dim lEntry As Entry = CurrentEntry()
                If lEntry IsNot Nothing Then Return lEntry.Item
                If DropDownStyle <> ComboBoxStyle.DropDownList AndAlso Not String.IsNullOrEmpty(MyBase.Text) Then Return MyBase.Text
                Return Nothing
            End Get
        End Property

        ''' <summary>Selects the entry with key iKey; for a key no entry holds, nothing is shown and Key is iKey.</summary>
        Public Sub SetKey(ByVal iKey As String)
            SetKeyValue(iKey, Nothing)
        End Sub

        ''' <summary>
        ''' Selects the entry with key iKey; for a key no entry holds, an extra line with iText
        ''' (iKey when iText is empty) is added and selected. With iText Nothing, as SetKey.
        ''' </summary>
        Public Sub SetKeyValue(ByVal iKey As String, ByVal iText As String)
            Dim lKey As String = If(iKey, "")
            mOwnChange += 1
            Try
                If mFreeEntry IsNot Nothing Then
                    Items.Remove(mFreeEntry)
                    mFreeEntry = Nothing
                End If
                mFreeKey = Nothing
                Dim lIndex As Integer = IndexOfKey(lKey)
                If lIndex >= 0 Then
                    SelectedIndex = lIndex
                ElseIf iText Is Nothing Then
                    SelectedIndex = -1
                    If DropDownStyle <> ComboBoxStyle.DropDownList Then MyBase.Text = ""
                    mFreeKey = lKey
                Else
                    mFreeEntry = New Entry(lKey, iText, iText, mMode)
                    SelectedIndex = Items.Add(mFreeEntry)
                End If
            Finally
                mOwnChange -= 1
            End Try
            CheckKeyChanged()
        End Sub

        ''' <summary>The full accessible name; setting it sets AccessibleName.</summary>
        Public Property AccessibleNameLocal As String
            Get
                Return mAccessibleNameLocal
            End Get
            Set(ByVal value As String)
                mAccessibleNameLocal = value
                AccessibleName = value
            End Set
        End Property

        ''' <summary>The fixed first part of the accessible name (the part before the chosen entry).</summary>
        Public Property AccessibleNameBeginning As String
            Get
                Return mAccessibleNameBeginning
            End Get
            Set(ByVal value As String)
                mAccessibleNameBeginning = value
            End Set
        End Property

        ''' <summary>Setting a text no line shows but an entry's key selects that entry.</summary>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                If Not String.IsNullOrEmpty(value) AndAlso Items.Count > 0 AndAlso FindStringExact(value) < 0 Then
                    Dim lIndex As Integer = IndexOfKey(value)
                    If lIndex >= 0 Then
                        SelectedIndex = lIndex
                        Return
                    End If
                End If
                MyBase.Text = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If mOwnChange = 0 Then CheckKeyChanged()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If mOwnChange = 0 Then
                ' Typing replaces a key set through SetKey.
                If Focused AndAlso DropDownStyle <> ComboBoxStyle.DropDownList AndAlso CurrentEntry() Is Nothing Then mFreeKey = Nothing
                CheckKeyChanged()
            End If
        End Sub

        Protected Overrides Sub OnSelectionChangeCommitted(ByVal e As EventArgs)
            MyBase.OnSelectionChangeCommitted(e)
            RememberChoice()
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            ' A typed key joins the history when the user leaves the box.
            If CurrentEntry() Is Nothing AndAlso mFreeKey Is Nothing Then RememberChoice()
            MyBase.OnLeave(e)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            RaiseEvent TCKeyDown(e)
        End Sub

        ''' <summary>Puts the data source's entries into the list, keeping the key chosen if it is still there.</summary>
        Private Sub Fill()
            Dim lKey As String = Key
            mOwnChange += 1
            oDataSourceSetByMe = True
            Try
                Items.Clear()
                mFreeEntry = Nothing
                mFreeKey = Nothing
                If mDataSource IsNot Nothing Then
                    Dim lEntries As New List(Of Object)
                    For Each lItem As Object In mDataSource
                        lEntries.Add(MakeEntry(lItem))
                    Next
                    Items.AddRange(lEntries.ToArray())
                End If
                ' Like a bound ComboBox, the first entry is chosen when the old key is gone.
                Dim lIndex As Integer = IndexOfKey(lKey)
                If lIndex < 0 AndAlso Items.Count > 0 Then lIndex = 0
                SelectedIndex = lIndex
                If lIndex < 0 AndAlso DropDownStyle <> ComboBoxStyle.DropDownList Then MyBase.Text = ""
                CheckKeyChanged()
            Finally
                oDataSourceSetByMe = False
                mOwnChange -= 1
            End Try
        End Sub

        Private Function MakeEntry(ByVal iItem As Object) As Entry
            Dim lText As String = If(iItem Is Nothing, "", iItem.ToString())
            Dim lKeyText As IBExCBItemKeyText = TryCast(iItem, IBExCBItemKeyText)
            If lKeyText Is Nothing Then Return New Entry(lText, lText, iItem, mMode)
            Dim lKey As String = If(lKeyText.getKey(), "")
            ' An item whose text already shows its key ("key - text") has the part after it as text.
            If lKey <> "" AndAlso lText.StartsWith(lKey & " - ") Then lText = lText.Substring(lKey.Length + 3)
            Return New Entry(lKey, lText, iItem, mMode)
        End Function

        ''' <summary>The selected line, unless the user has typed over it.</summary>
        Private Function CurrentEntry() As Entry
            Dim lIndex As Integer = SelectedIndex
            If lIndex < 0 OrElse lIndex >= Items.Count Then Return Nothing
            Dim lEntry As Entry = TryCast(Items(lIndex), Entry)
            If lEntry Is Nothing Then Return Nothing
            If DropDownStyle <> ComboBoxStyle.DropDownList AndAlso MyBase.Text <> lEntry.ToString() Then Return Nothing
            Return lEntry
        End Function

        Private Function IndexOfKey(ByVal iKey As String) As Integer
            For i As Integer = 0 To Items.Count - 1
                Dim lEntry As Entry = TryCast(Items(i), Entry)
                If lEntry IsNot Nothing AndAlso lEntry.Key = iKey Then Return i
            Next
            Return -1
        End Function

        Private Function EntryOfText(ByVal iText As String) As Entry
            If String.IsNullOrEmpty(iText) Then Return Nothing
            For Each lItem As Object In Items
                Dim lEntry As Entry = TryCast(lItem, Entry)
                If lEntry IsNot Nothing AndAlso (lEntry.ToString() = iText OrElse lEntry.Text = iText) Then Return lEntry
            Next
            Return Nothing
        End Function

        Private Sub CheckKeyChanged()
            Dim lKey As String = Key
            If lKey <> mLastKey Then
                mLastKey = lKey
                RaiseEvent SelectedKeyChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub RememberChoice()
            If mHistoryApplication Is Nothing OrElse Not mRecordChoices Then Return
            Dim lKey As String = Key
            If lKey <> "" Then BExHistoryEnabledSet.Remember(mHistoryApplication, mHistoryName, lKey, ValueText)
        End Sub
    End Class

End Namespace
