Imports System.Reflection
Imports com.sap.bi.et.wad.prop3
Imports com.sap.bi.et.wad.WADServices
Imports com.sap.bi.et.wad.wadconst
Imports C = com.sap.bi.et.wad.WADServices.WADPropertyGridColors

''' <summary>Editing values in the grid (jobs 3-8 and 15), on the shipped sample.</summary>
Public Class FieldTests

    ''' <summary>
    ''' The GENERAL expansion key is set before the sample loads, so that group's lines are built
    ''' open.
    ''' </summary>
    Private Shared Function Sample() As TestHost
        com.sap.bi.et.common.BExRegistryServices.RegistrySetBool("WAD\Expansion", "GENERAL", True)
        Return New TestHost(TestHost.SamplePath)
    End Function

    ''' <summary>Calls a protected On... method, as the control's window would.</summary>
    Private Shared Sub Raise(ByVal iCtl As Control, ByVal iName As String, ByVal iArgs As EventArgs)
        ' Finds the non-public instance method by name and by the exact runtime type of iArgs,
        ' then invokes it on iCtl. When no such overload exists, GetMethod gives Nothing and the
        ' Invoke call throws.
        iCtl.GetType().GetMethod(iName, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {iArgs.GetType()}, Nothing).Invoke(iCtl, {iArgs})
    End Sub

    Private Shared Function LineOf(ByVal iCtl As Control) As WADctlParameterLine
        ' Climbs the parent chain to the enclosing parameter line; a control without such an
        ' ancestor ends in a null reference.
        While Not TypeOf iCtl Is WADctlParameterLine
            iCtl = iCtl.Parent
        End While
        Return DirectCast(iCtl, WADctlParameterLine)
    End Function

    Private Shared Function Keyed(ByVal iBox As TextBox, ByVal iChar As Char) As Boolean
        ' Handled set to True after OnKeyPress means the box refused the character.
        Dim lArgs As New KeyPressEventArgs(iChar)
        Raise(iBox, "OnKeyPress", lArgs)
        Return lArgs.Handled
    End Function

    <Fact>
    Public Sub TypedTextGoesIntoParameterBetweenUpdateEvents()
        Using host = Sample()
            Dim box = host.Find(Of WADctlQSTextBox)("CAPTION")
            Dim seen As New List(Of String)
            ' The handlers capture the model value at each event. The expected list shows
            ' PriorUpdate still sees the old "Sales" and PostUpdate already sees "Report".
            AddHandler LineOf(box).PriorUpdate, Sub(s, a) seen.Add("prior " & host.Param("CAPTION").Value)
            AddHandler LineOf(box).PostUpdate, Sub(s, a) seen.Add("post " & host.Param("CAPTION").Value)
            DirectCast(box, TextBox).Text = "Report"
            Assert.Equal({"prior Sales", "post Report"}, seen.ToArray())
            Assert.Equal(C.cFontDifferent, box.Font)
        End Using
    End Sub

    <Fact>
    Public Sub RestrictionModesRefuseWhatTheyForbid()
        Using host = Sample()
            Dim count = host.Find(Of WADctlQSTextBox)("COUNT"), factor = host.Find(Of WADctlQSTextBox)("FACTOR")
            ' COUNT refuses a letter and lets a digit through.
            Assert.True(Keyed(count, "a"c)) : Assert.False(Keyed(count, "7"c))
            ' With "0,5" already typed, FACTOR refuses a second comma but still takes a digit.
            DirectCast(factor, TextBox).Text = "0,5"
            Assert.True(Keyed(factor, ","c)) : Assert.False(Keyed(factor, "3"c))
            ' AMOUNT refuses "<", while the free-text CAPTION accepts it.
            Assert.True(Keyed(host.Find(Of WADctlQSTextBox)("AMOUNT"), "<"c))
            Assert.False(Keyed(host.Find(Of WADctlQSTextBox)("CAPTION"), "<"c))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickResetsToTheDefault()
        Using host = Sample()
            ' posts counts PostUpdate events, so the test can check that the reset raises exactly
            ' one.
            Dim box = host.Find(Of WADctlQSTextBox)("WIDTH"), posts = 0
            AddHandler LineOf(box).PostUpdate, Sub(s, a) posts += 1
            Raise(box, "OnDoubleClick", EventArgs.Empty)
            Assert.True(host.Param("WIDTH").IsNotSet)
            ' After the reset the box shows the default 300, with the not-set colour and font,
            ' while the parameter itself is unset.
            Assert.Equal("300", DirectCast(box, TextBox).Text)
            Assert.Equal(C.cBGColorNotSet, box.BackColor) : Assert.Equal(C.cFontNotSet, box.Font)
            Assert.Equal(1, posts)
        End Using
        ' Without a default, a double click must still unset the value, not write an empty string.
        Using host As New TestHost(TestHost.Wrap("<bi:param name='N' type='String' label='N' value='abc'/>"))
            Raise(host.Find(Of WADctlQSTextBox)("N"), "OnDoubleClick", EventArgs.Empty)
            Assert.True(host.Param("N").IsNotSet)  ' no default: still not set, not an empty value
        End Using
    End Sub

    <Fact>
    Public Sub TextStatesLengthAndReadOnly()
        Using host = Sample()
            Dim ratio = host.Find(Of WADctlQSTextBox)("RATIO"), width = host.Find(Of WADctlQSTextBox)("WIDTH")
            ' RATIO's text is "1,50" in the not-set font.
            Assert.Equal("1,50", DirectCast(ratio, TextBox).Text) : Assert.Equal(C.cFontNotSet, ratio.Font)
            ' WIDTH starts in the "different" state. Typing the default 300 back switches both its
            ' colour and its font to the "same" state.
            Assert.Equal(C.cBGColorDifferent, width.BackColor) : Assert.Equal(C.cFontDifferent, width.Font)
            DirectCast(width, TextBox).Text = "300"
            Assert.Equal(C.cBGColorSame, width.BackColor) : Assert.Equal(C.cFontSame, width.Font)
            ' The sample limits CAPTION to 20 characters.
            Assert.Equal(20, host.Find(Of WADctlQSTextBox)("CAPTION").MaxLength)
            Dim id = host.Find(Of WADctlQSTextBox)("ITEM_ID")
            ' ITEM_ID is read-only: its editor is disabled and painted with the read-only
            ' background.
            Assert.False(id.Enabled) : Assert.Equal(C.cBGColorReadonly, id.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub CheckBoxCyclesFromDefaultThroughOffAndOn()
        Using host = Sample()
            Dim box = host.Find(Of WADctlQSCheckBox)("VISIBLE"), seen As New List(Of String)
            ' Each of the three clicks records the model value and the box text as "value|text".
            For i = 1 To 3
                Raise(box, "OnClick", EventArgs.Empty)
                seen.Add(host.Param("VISIBLE").Value & "|" & box.Text)
            Next
            ' The cycle goes: empty value shown as Off, then X shown as On, then back to %NV%
            ' shown as "On (Default)".
            Assert.Equal({"|Off", "X|On", "%NV%|On (Default)"}, seen.ToArray())
            ' Setting CheckState directly gives the plain "On" text.
            box.CheckState = CheckState.Checked
            Assert.Equal("On", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DropdownLoadsValueHelpOnEnterAndWritesChosenKey()
        Using host = Sample()
            Dim dd = host.Find(Of WADctlTSDDComboBox)("ALIGNMENT"), posts = 0
            AddHandler LineOf(dd).PostUpdate, Sub(s, a) posts += 1
            ' Before focus, the dropdown holds only the current entry. OnEnter loads the value
            ' help, which has four entries in the sample.
            Assert.Equal("Left", DirectCast(dd, ComboBox).Text) : Assert.Single(dd.Items)
            Raise(dd, "OnEnter", EventArgs.Empty)
            Assert.Equal(4, dd.Items.Count)
            ' Resets the counter so only the selection's PostUpdate is counted.
            posts = 0
            ' The user picks the text "Right", and the key "RIGHT" is what reaches the model.
            dd.SelectedIndex = dd.FindStringExact("Right")
            Assert.Equal("RIGHT", host.Param("ALIGNMENT").Value) : Assert.Equal(1, posts)
        End Using
    End Sub

    <Fact>
    Public Sub DropdownStatesShowTheirTextsAndColours()
        Using host As New TestHost(TestHost.Wrap(
            "<bi:param name='M' type='TSSDD' mandatory='X'><bi:value key='A' text='Ay'/></bi:param>" &
            "<bi:param name='U' type='Text' default='A'><bi:value key='A' text='Ay'/></bi:param>" &
            "<bi:param name='K' type='Text' value='Q'><bi:value key='A' text='Ay'/></bi:param>"))
            Dim m = host.Find(Of WADctlTSDDComboBox)("M"), u = host.Find(Of WADctlTSDDComboBox)("U"), k = host.Find(Of WADctlTSDDComboBox)("K")
            ' A mandatory dropdown without a value shows "<mandatory>" on the mandatory
            ' background, and its model value is %NM%.
            Assert.Equal("<mandatory>", DirectCast(m, ComboBox).Text) : Assert.Equal(C.cBGColorMandatory, m.BackColor)
            Assert.Equal("%NM%", host.Param("M").Value)
            ' U has no value but default key A, so it shows A's text "Ay" in the not-set colour.
            Assert.Equal("Ay", DirectCast(u, ComboBox).Text) : Assert.Equal(C.cBGColorNotSet, u.BackColor)
            ' K holds key Q, which has no entry in its list. After mouse enter it shows the raw
            ' key in the warning colour.
            Raise(k, "OnMouseEnter", EventArgs.Empty)
            Assert.Equal("Q", DirectCast(k, ComboBox).Text) : Assert.Equal(C.cFGColorWarning, k.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub ColourFieldParsesWhatItsCodeKnows()
        Using host = Sample()
            Dim field = TestHost.All(Of CtlColorField)(host.Table).Single(), seen As New List(Of String)
            For Each typed In {"#1a2b3c", "blue", "automatic", "transparent", "zz"}
                field.ctlText.Text = typed
                ' Each typed text is recorded as "stored value|displayed text".
                seen.Add(host.Param("COLOR").Value & "|" & field.ctlText.Text)
            Next
            ' Hex is upper-cased and names are capitalised. "automatic" and "transparent" store -2
            ' and -1. The unknown "zz" also stores -1 but keeps its text, and the red fore colour
            ' left on the field comes from that last entry.
            Assert.Equal({"#1A2B3C|#1A2B3C", "Blue|Blue", "-2|automatic", "-1|transparent", "-1|zz"}, seen.ToArray())
            Assert.Equal(Color.Red, field.ctlText.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub ColourButtonWritesTheDialogsColour()
        Using host = Sample()
            Dim field = TestHost.All(Of CtlColorField)(host.Table).Single()
            ' The first form that is not the main window is taken as the colour dialog. The shared
            ' cColorDialog1 colour is set before OK is clicked.
            TestHost.WhenShown(Function(f) f IsNot host.Window, Sub(f)
                               PSParameterSet.cColorDialog1.Color = Color.FromArgb(0, 128, 64)
                               TestHost.All(Of Button)(f).First(Function(b) b.Text = "OK").PerformClick()
                           End Sub)
            field.btnMore.PerformClick()
            ' RGB 0, 128, 64 is written as "#008040": two upper-case hex digits per channel.
            Assert.Equal("#008040", host.Param("COLOR").Value)
        End Using
    End Sub

    <Fact>
    Public Sub ValueHelpButtonWritesTheChosenValue()
        Using host = Sample()
            ' Answers the value-help dialog with the entry iPick chooses.
            Dim answer = Sub(iPick As Func(Of ListBox, Integer)) TestHost.WhenShown(Function(f) f IsNot host.Window, Sub(f)
                                 Dim list = TestHost.All(Of ListBox)(f).Single()
                                 list.SelectedIndex = iPick(list)
                                 f.AcceptButton.PerformClick()
                             End Sub)
            Dim box = host.Find(Of WADctlQSTextBox)("TARGET_DATA_PROVIDER_REF")
            ' FindString picks the first entry that starts with "DP_2".
            answer(Function(l) l.FindString("DP_2"))
            LineOf(box).btnMoreFH.PerformClick()
            Assert.Equal("DP_2", host.Param("TARGET_DATA_PROVIDER_REF").Value)
            Assert.Equal("DP_2", DirectCast(box, TextBox).Text)
            Dim dd = host.Find(Of WADctlTSDDComboBox)("CHART_TYPE")
            ' Picks the last entry of the list.
            answer(Function(l) l.Items.Count - 1)
            LineOf(dd).btnMoreFH.PerformClick()
            ' The line keeps the same combo box instance after the value help. The model value
            ' equals the box's KeyText.
            Assert.Same(dd, TestHost.All(Of WADctlTSDDComboBox)(LineOf(dd)).Single())
            Assert.Equal(host.Param("CHART_TYPE").Value, dd.KeyText)
        End Using
    End Sub

    <Fact>
    Public Sub FocusShowsTheExplanation()
        Using host = Sample()
            ' DoEvents lets the focus events run before the explanation text is read.
            host.Find(Of WADctlQSTextBox)("CAPTION").Focus() : Application.DoEvents()
            Assert.Equal("Title shown above the chart", host.Table.txtParamExplanation.Text)
            TestHost.All(Of CtlColorField)(host.Table).Single().ctlText.Focus() : Application.DoEvents()
            Assert.Equal("Background colour", host.Table.txtParamExplanation.Text)
        End Using
    End Sub

    <Fact>
    Public Sub HelpKeysAskForParameterAndComponentHelp()
        ' Help requests are written to Console.Error, so it is redirected into lLog. The Finally
        ' restores it even if Raise throws.
        Dim lLog As New IO.StringWriter(), lOld = Console.Error
        Using host = Sample()
            Console.SetError(lLog)
            Try
                Dim box = host.Find(Of WADctlQSTextBox)("CAPTION")
                ' F1 asks for the parameter's help and Shift+F1 for the component's help, as the
                ' two Contains checks show.
                Raise(box, "OnKeyDown", New KeyEventArgs(Keys.F1))
                Raise(box, "OnKeyDown", New KeyEventArgs(Keys.F1 Or Keys.Shift))
            Finally
                Console.SetError(lOld)
            End Try
            Assert.Contains("docuParameter CAPTION", lLog.ToString())
            Assert.Contains("docuComponent CHART_ITEM", lLog.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub ModeTogglesShowAfterRebuild()
        Using host = Sample()
            Dim box = host.Find(Of WADctlQSTextBox)("CAPTION")
            Try
                ' Ctrl+Shift+T and Ctrl+Shift+E change the display modes. The result only shows
                ' after Fill rebuilds the grid: the label shows the technical name and the
                ' dropdown becomes editable.
                Raise(box, "OnKeyDown", New KeyEventArgs(Keys.T Or Keys.Control Or Keys.Shift))
                Raise(box, "OnKeyDown", New KeyEventArgs(Keys.E Or Keys.Control Or Keys.Shift))
                host.Fill()
                Assert.Equal("CAPTION", LineOf(host.Find(Of WADctlQSTextBox)("CAPTION")).ctlLabel.Text)
                Assert.Equal(ComboBoxStyle.DropDown, host.Find(Of WADctlTSDDComboBox)("ALIGNMENT").DropDownStyle)
            Finally
                ' These settings are global and would leak into other tests. They are turned back
                ' even when an assertion fails: the tech-name toggle is flipped again and expert
                ' mode is switched off.
                PubSettings.AppSettings.ToggleTechNameMode()
                PubSettings.AppSettings.ExpertMode = False
            End Try
        End Using
    End Sub
End Class
