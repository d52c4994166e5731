Imports com.sap.bi.et.wad.prop3

Public Class GridTests

    <Fact>
    Public Sub ParameterSetBuildsOneRowPerParameter()
        Using host As New TestHost(TestHost.Wrap(
            "<bi:param name='G' label='Group' category='sscCtlCompositeVerticalBox'>" &
            "<bi:param name='A' type='String' label='First' value='one'/><bi:param name='B' type='Int2' label='Second'/></bi:param>"))
            Dim lines = TestHost.All(Of WADctlParameterLine)(host.Table)
            ' The G group becomes one vertical box, and its two children become parameter lines
            ' labelled in document order.
            Assert.Single(TestHost.All(Of WADctlParameterCompositeVerticalBox)(host.Table))
            Assert.Equal({"First", "Second"}, lines.OrderBy(Function(l) l.Top).Select(Function(l) l.ctlLabel.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ShippedSampleBuildsEveryRowCategory()
        Using host As New TestHost(TestHost.SamplePath)
            Dim t = host.Table
            ' The sample must produce every row type. Exact counts are fixed for group boxes,
            ' sub-dialog lines, ordered collections and vertical choices.
            Assert.Equal(4, TestHost.All(Of WADctlParameterCompositeVerticalBox)(t).Count)
            Assert.NotEmpty(TestHost.All(Of WADctlParameterLine)(t))
            Assert.NotEmpty(TestHost.All(Of WADctlParameterCompositeLine)(t))
            Assert.NotEmpty(TestHost.All(Of ctlParameterCompositeLabelLine)(t))
            Assert.Single(TestHost.All(Of CtlCompCollSubDialogLine)(t))
            Assert.Equal(2, TestHost.All(Of ctlOrderedCollectionBox)(t).Count)
            Assert.Equal(2, TestHost.All(Of ctlChoiceVertical)(t).Count)
            Assert.NotEmpty(TestHost.All(Of CtlColorField)(t))
        End Using
    End Sub

    Private Shared Function RowLabels(ByVal iTable As Control) As String()
        ' Sorts by screen Y instead of Top because lines sit in different parents, such as group
        ' boxes and the grid panel, where Top is relative to each parent.
        Return TestHost.All(Of WADctlParameterLine)(iTable).OrderBy(Function(l) l.PointToScreen(Point.Empty).Y).Select(Function(l) l.ctlLabel.Text).ToArray()
    End Function

    <Fact>
    Public Sub XmlNodeFillShowsTheNoticeAndLeavesOutHiddenAndUnresolvedUnlessUnhidden()
        Using host As New TestHost(TestHost.Wrap("<bi:param name='A' label='A'/><bi:param name='H' label='H' hidden='X'/>" &
            "<bi:param name='T' label='T' category='sscCompTemplate, sscCompTemplateUnresolved'/>"), False)
            Dim t = host.Table, notice As New List(Of Boolean)
            ' Records every visibility change of the info panel; the expected True then False
            ' means the notice is shown during the fill and hidden afterwards.
            AddHandler t.pnlInfo.VisibleChanged, Sub() notice.Add(t.pnlInfo.Visible)
            ' A template let through would show a message box: close it so the test fails instead of waiting.
            Using closer As New TestHost.MessageCloser()
                ' Fills from the raw XML node at the table's current width with offset 0.
                t.SetParameterset(DirectCast(host.ParameterSet, Xml.XmlNode), t.Width, 0)
                Application.DoEvents()
                Assert.Equal(0, closer.Count)
            End Using
            Assert.Equal({True, False}, notice)
            ' Hidden H and the unresolved template T are left out, so only A remains and the panel
            ' holds one control.
            Assert.Equal({"A"}, RowLabels(t))
            Assert.Equal(1, t.pnlChildren.Controls.Count)
            ' Unhidden, an unresolved template reaches the "Unknown category" message box: leave it out.
            host.Param("T").ParentNode.RemoveChild(host.Param("T"))
            com.sap.bi.et.wad.wadconst.PubSettings.AppSettings.UnhideHidden = True
            Try
                t.SetParameterset(DirectCast(host.ParameterSet, Xml.XmlNode), t.Width, 0)
                Assert.Equal({"A", "H"}, RowLabels(t))
                ' Two rows of 16 plus 2 give 34, the same as a fresh fill, so the second fill does
                ' not stack below the first.
                Assert.Equal(2 * 16 + 2, t.pnlChildren.Height)  ' a second fill starts at the top again
            Finally
                com.sap.bi.et.wad.wadconst.PubSettings.AppSettings.UnhideHidden = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FillsThatFindNothingLeaveTheLayoutWorking()
        Using host As New TestHost(TestHost.Wrap("<bi:param name='A' label='A'/>"), False)
            Dim t = host.Table
            ' A Nothing root and an element without parameters find no rows. A later Fill must
            ' still size its line to the panel's client width.
            t.SetRootParameter(Nothing, t.Width, 0)
            t.SetParameterset(New Xml.XmlDocument().CreateElement("x"), t.Width, 0)
            host.Fill()
            Assert.Equal(t.pnlChildren.ClientSize.Width, TestHost.All(Of WADctlParameterLine)(t).Single().Width)
        End Using
    End Sub

    <Fact>
    Public Sub GroupFilterShowsOnlyTheGroupsItLetsThrough()
        Using host As New TestHost(TestHost.SamplePath, False)
            Dim groups = Function() TestHost.All(Of WADctlParameterCompositeVerticalBox)(host.Table).OrderBy(Function(b) b.Top).Select(Function(b) b.txtLabel.Text).ToArray()
            ' With these lists only Layout is let through. With Nothing as the first argument and
            ' GENERAL in the second, Layout, Data and Behaviour are shown, ordered by Top.
            host.Table.SetGroupFilter({"LAYOUT", "DATA"}, {"DATA"})
            host.Fill()
            Assert.Equal({"Layout"}, groups())
            host.Table.SetGroupFilter(Nothing, {"GENERAL"})
            host.Fill()
            Assert.Equal({"Layout", "Data", "Behaviour"}, groups())
        End Using
    End Sub

    <Fact>
    Public Sub RowsTabInOrderAndSetTheDefaultHeight()
        com.sap.bi.et.common.BExRegistryServices.RegistrySetBool("WAD\Expansion", "GRID_TEST_GROUP", True)
        Using host As New TestHost(TestHost.Wrap("<bi:param name='G' label='G' group='GRID_TEST_GROUP'><bi:param name='A' label='A'/>" &
            "<bi:param name='B' label='B'/></bi:param><bi:param name='C' label='C'/>"))
            ' extra is the height of the explanation box and the splitter, added below the rows.
            Dim t = host.Table, extra = t.txtParamExplanation.Height + t.splSplitter.Height
            Dim lines = TestHost.All(Of WADctlParameterLine)(t).OrderBy(Function(l) l.PointToScreen(Point.Empty).Y).ToList()
            Assert.Equal({"A", "B", "C"}, lines.Select(Function(l) l.ctlLabel.Text).ToArray())
            Assert.True(lines(0).TabIndex < lines(1).TabIndex AndAlso lines(1).TabIndex < lines(2).TabIndex)
            ' Worked sum: 16 + 33 + 2 + 16 + 2 = 69 plus extra, where the final 16 + 2 is the row
            ' for C.
            Assert.Equal(16 + 33 + 2 + 16 + 2 + extra, t.DefaultHeightForAllChildren)  ' box: heading, panel (2 rows + 1), gap
            TestHost.All(Of WADctlParameterCompositeVerticalBox)(t).Single().btnExpand.PerformClick()
            ' Collapsed, the box keeps only its 16-pixel heading: 16 + 16 + 2 = 34 plus extra.
            Assert.Equal(16 + 16 + 2 + extra, t.DefaultHeightForAllChildren)
        End Using
    End Sub

    <Fact>
    Public Sub ClearScreenDetachesAndEmpties()
        Using host As New TestHost(TestHost.Wrap("<bi:param name='A' label='A'/>"))
            Dim line = TestHost.All(Of WADctlParameterLine)(host.Table).Single()
            host.Table.txtParamExplanation.Text = "About A"
            ' ClearScreen must remove and dispose the lines, drop each line's parameter reference
            ' and empty the explanation text.
            host.Table.ClearScreen()
            Assert.Empty(host.Table.pnlChildren.Controls)
            Assert.True(line.IsDisposed)
            ' Reflection reads the private m_mPSParameter field, which must be Nothing after
            ' clearing.
            Assert.Null(GetType(WADctlParameterLine).GetField("m_mPSParameter", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(line))
            Assert.Equal("", host.Table.txtParamExplanation.Text)
        End Using
    End Sub
End Class
