Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.prop3

''' <summary>
''' xUnit tests of the ctlChoiceVertical groups that TestHost builds from parameter XML. They cover
''' three things: rebuilding the child lines when another option is chosen, enabling the expand
''' button from a Boolean value, and keeping the expanded state under the registry path
''' "WAD\Expansion".
''' </summary>
Public Class ChoiceTests

    ''' <summary>The choice group whose heading line edits the named parameter.</summary>
    Private Shared Function ChoiceOf(ByVal iHost As TestHost, ByVal iName As String) As ctlChoiceVertical
        Dim lParam = iHost.Param(iName)
        ' Matches on the Tag of any control in the heading line being this parameter instance;
        ' First throws when no group edits the parameter.
        Return TestHost.All(Of ctlChoiceVertical)(iHost.Table).First(Function(c) TestHost.All(Of Control)(c.mChoiceLine).Any(Function(x) x.Tag Is lParam))
    End Function

    Private Shared Function ChildLabels(ByVal iChoice As ctlChoiceVertical) As String()
        ' Sorted by Top, so the result follows the on-screen order rather than the order of the
        ' controls collection.
        Return TestHost.All(Of WADctlParameterLine)(iChoice.pnlPropPanel).OrderBy(Function(l) l.Top).Select(Function(l) l.ctlLabel.Text).ToArray()
    End Function

    <Fact>
    Public Sub ChosenOptionRebuildsChildrenAndGridResizes()
        ' Stores "expanded" for ACTION, so the group starts open and its height includes the child
        ' lines.
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "ACTION", True)
        Using host As New TestHost(TestHost.SamplePath)
            Dim choice = ChoiceOf(host, "ACTION")
            Assert.Equal({"URL", "New window"}, ChildLabels(choice))
            ' Both sizes are captured before the switch; the asserts further down expect each to
            ' shrink by 16 when two child lines become one.
            Dim lHeight = choice.Height, lGrid = host.Table.DefaultHeightForAllChildren, priors = 0
            AddHandler choice.PriorUpdate, Sub(s, a) priors += 1
            DirectCast(host.Find(Of WADctlQSTextBox)("URL"), TextBox).Text = "http://example.org/"
            ' Editing a child line raises PriorUpdate on the group exactly once.
            Assert.Equal(1, priors)
            Dim dd = host.Find(Of WADctlTSDDComboBox)("ACTION")
            dd.Focus()
            Application.DoEvents()
            ' Reset after focusing, so only the events of the selection below are counted.
            priors = 0
            ' The option is chosen by its display text; the parameter then holds its key, COMMAND.
            dd.SelectedIndex = dd.FindStringExact("Run a command")
            Application.DoEvents()
            Assert.Equal("COMMAND", host.Param("ACTION").Value)
            Assert.Equal(1, priors)
            Assert.Equal({"Command"}, ChildLabels(choice))
            Assert.Equal(lHeight - 16, choice.Height)
            Assert.Equal(lGrid - 16, host.Table.DefaultHeightForAllChildren)
        End Using
    End Sub

    <Fact>
    Public Sub BooleanChoiceEnablesExpansionOnlyWhenOn()
        Using host As New TestHost(TestHost.SamplePath)
            Dim choice = ChoiceOf(host, "TOOLTIP")
            Dim check = host.Find(Of WADctlQSCheckBox)("TOOLTIP")
            ' CheckBox has no public PerformClick, so the protected OnClick that toggles the value
            ' is invoked through reflection.
            Dim click = Sub() GetType(WADctlQSCheckBox).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(check, {EventArgs.Empty})
            Assert.False(choice.btnExpand.Enabled)  ' not set, default off
            Assert.Empty(ChildLabels(choice))
            click()
            Assert.Equal("X", host.Param("TOOLTIP").Value)
            Assert.True(choice.btnExpand.Enabled)
            Assert.Equal({"Tooltip text"}, ChildLabels(choice))
            ' Turning it off stores the empty string, not "not set", and removes the child line
            ' again.
            click()
            Assert.Equal("", host.Param("TOOLTIP").Value)
            Assert.False(choice.btnExpand.Enabled)
            Assert.Empty(ChildLabels(choice))
        End Using
        ' Not set with the default on: the default decides.
        Using host As New TestHost(TestHost.Wrap("<bi:param name='B' type='Boolean' label='B' category='sscCtlRadioVertical' default='X'>" &
                                                 "<bi:param name='T' type='String' label='T' option='X'/></bi:param>"))
            Assert.True(ChoiceOf(host, "B").btnExpand.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ExpansionStateIsKeptUnderTheExpansionKey()
        ' The group attribute, not the parameter name, is the registry key here.
        Const Key As String = "CHOICE_TEST_GROUP"
        BExRegistryServices.RegistrySetBool("WAD\Expansion", Key, True)
        Using host As New TestHost(TestHost.Wrap("<bi:param name='MODE' type='Text' label='Mode' category='sscCtlRadioVertical' group='" & Key & "' default='A'>" &
                                                 "<bi:value key='A' text='a'/><bi:param name='M1' type='String' label='M1' option='A'/></bi:param>"))
            Dim choice = ChoiceOf(host, "MODE")
            ' 16 is the collapsed height, the heading line alone.
            Assert.True(choice.Height > 16)
            choice.btnExpand.PerformClick()
            Assert.Equal(16, choice.Height)
            ' The fallback is True, so this passes only if False was really stored.
            Assert.False(BExRegistryServices.RegistryGetBool("WAD\Expansion", Key, True))
            ' Fill rebuilds the grid, so the group has to be looked up again.
            host.Fill()
            choice = ChoiceOf(host, "MODE")
            Assert.Equal(16, choice.Height)  ' restored collapsed after the rebuild
            choice.btnExpand.PerformClick()
            Assert.True(choice.Height > 16)
            ' The fallback is False, so this passes only if True was stored.
            Assert.True(BExRegistryServices.RegistryGetBool("WAD\Expansion", Key, False))
        End Using
    End Sub
End Class
