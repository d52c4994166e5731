Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.prop3
Imports com.sap.bi.et.wad.WADServices

Public Class CollectionTests

    ''' <summary>
    ''' Matches on a prefix because the heading also carries a row count, as in "Columns (2)". First
    ''' throws when no box in the table matches.
    ''' </summary>
    Private Shared Function Box(ByVal iHost As TestHost, ByVal iLabel As String) As ctlOrderedCollectionBox
        Return TestHost.All(Of ctlOrderedCollectionBox)(iHost.Table).First(Function(b) b.txtLabel.Text.StartsWith(iLabel))
    End Function

    ''' <summary>The box's lines top to bottom (the highest child index is the top line).</summary>
    Private Shared Function Lines(ByVal iBox As ctlOrderedCollectionBox) As List(Of CtlCollectionLine)
        ' Only CtlCollectionLine children are taken, so other controls in the panel are skipped.
        ' The too-large notice label is one of them, and a box showing only that notice yields an
        ' empty list.
        Return iBox.pnlPanelContent.Controls.OfType(Of CtlCollectionLine)().Reverse().ToList()
    End Function

    Private Shared Function Head(ByVal iLine As CtlCollectionLine) As Button
        ' The head is the first borderless quad image button in the line. The tests read its Text
        ' as the row number ("*" for the sample row, "(1)" in the Filters box) and click it to
        ' select the line.
        Return iLine.Controls.OfType(Of WADODQuadButtonBorderlessImage)().First()
    End Function

    ''' <summary>Head texts of the rows and the sample row (the label line left out).</summary>
    Private Shared Function Heads(ByVal iBox As ctlOrderedCollectionBox) As String()
        Return Lines(iBox).Where(Function(l) l.fLineType <> CtlCollectionLine.EnumLineType.Label).Select(Function(l) Head(l).Text).ToArray()
    End Function

    ''' <summary>Grid rows and model rows agree in order, numbers run 1..n, the heading keeps
    ''' its label and the count; returns the rows' FIELD values in document order.</summary>
    Private Shared Function Aligned(ByVal iHost As TestHost, ByVal iBox As ctlOrderedCollectionBox) As String()
        ' Skip(1) drops ChildParams(0), which the tests treat as the sample template, so lModel
        ' holds only the real rows in document order.
        Dim lModel = iHost.Param("COLUMNS").ChildParams.Cast(Of WADcParameterInstance)().Skip(1).ToList()
        ' Only numbered lines count as rows here; the label line and the sample row are left out.
        Dim lRows = Lines(iBox).Where(Function(l) l.fLineType = CtlCollectionLine.EnumLineType.Numbered).ToList()
        ' A row line's Tag is a control whose own Tag is the row's parameter instance.
        ' SequenceEqual compares these by reference, so the grid must list exactly the model's row
        ' objects in the same order.
        Assert.True(lModel.SequenceEqual(lRows.Select(Function(l) DirectCast(DirectCast(l.Tag, Control).Tag, WADcParameterInstance))), "grid and model order differ")
        ' Example: with two rows the heads must be "1", "2", "*", and the sample row always closes
        ' the list.
        Assert.Equal(Enumerable.Range(1, lModel.Count).Select(Function(i) i.ToString()).Concat({"*"}), Heads(iBox))
        Assert.Equal("Columns (" & lModel.Count & ")", iBox.txtLabel.Text)
        ' Each row's first child is its FIELD parameter; its value is what the callers compare.
        Return lModel.Select(Function(r) DirectCast(r.FirstChild, WADcParameterInstance).Value).ToArray()
    End Function

    <Fact>
    Public Sub SampleCollectionsNumberRowsAndTurnTheSampleRowIntoARow()
        ' Expansion is stored per key before the host is built, so both boxes open and build their
        ' lines.
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "COLUMNS", True)
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "FILTERS", True)
        Using host As New TestHost(TestHost.SamplePath)
            Dim cols = Box(host, "Columns"), fil = Box(host, "Filters")
            Assert.Equal(CtlCollectionLine.EnumLineType.Label, Lines(cols)(0).fLineType)
            Assert.Equal({"REGION", "REVENUE"}, Aligned(host, cols))
            Dim lField = DirectCast(DirectCast(host.Param("COLUMNS").ChildParams(1), WADcParameterInstance).FirstChild, WADcParameterInstance)
            ' Changes the first row's FIELD in the model, not through the grid. The editor shows
            ' the old text until RefreshControl reads the model again.
            lField.setValue("AREA", False)
            cols.RefreshControl()  ' the rows' editors show the model again
            Assert.Equal("AREA", DirectCast(TestHost.All(Of WADctlQSTextBox)(cols).First(Function(t) t.Tag Is lField), TextBox).Text)
            Assert.Equal({"(1)", "*"}, Heads(fil))
            Assert.False(fil.btnMoveRowUp.Visible)

            ' The last line top to bottom is the sample row. Typing a FIELD value into it must
            ' turn it into a third numbered row.
            Dim lSample = Lines(cols).Last()
            DirectCast(TestHost.All(Of WADctlQSTextBox)(lSample).First(Function(t) t.Tag.ParamName = "FIELD"), TextBox).Text = "COST"
            Assert.Equal({"AREA", "REVENUE", "COST"}, Aligned(host, cols))
            Assert.Equal(CtlCollectionLine.EnumLineType.Numbered, lSample.fLineType)
            ' ChildParams(0) is the sample template; once its content became a real row, its first
            ' child must be unset again.
            Dim lTemplate = DirectCast(host.Param("COLUMNS").ChildParams(0), WADcParameterInstance)
            Assert.True(DirectCast(lTemplate.FirstChild, WADcParameterInstance).IsNotSet)
            ' The header's columns, left to right, are bound again to the new sample's children.
            Dim lNodeOf = GetType(WADctlParameterLabel).GetField("mPSParameter", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' Reflection is used because each label keeps its parameter in a private field.
            ' SequenceEqual over Object compares the template's children with the labels'
            ' parameters by reference.
            Assert.True(lTemplate.ChildParams.Cast(Of Object)().SequenceEqual(TestHost.All(Of WADctlParameterLabel)(TestHost.All(Of ctlParameterCompositeLabelLine)(cols).Single()).OrderBy(Function(c) c.Left).Select(Function(c) lNodeOf.GetValue(c))))
        End Using
    End Sub

    <Fact>
    Public Sub RowOperationsKeepGridAndModelInOneOrder()
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "COLUMNS", True)
        Using host As New TestHost(TestHost.SamplePath)
            Dim cols = Box(host, "Columns")
            Dim lRows = Lines(cols)
            ' Index 0 of Lines is the label line, so this clicks the second row's head and then
            ' the first row's. The assertion shows that only the last clicked line stays selected.
            Head(lRows(2)).PerformClick()
            Head(lRows(1)).PerformClick()
            Assert.Equal({False, True, False, False}, lRows.Select(Function(l) l.Selected))

            ' The new row, whose value the test expects as "%NV%", lands first in document order,
            ' ahead of the selected REGION row.
            cols.btnNewRow.PerformClick()
            Assert.Equal({"%NV%", "REGION", "REVENUE"}, Aligned(host, cols))
            ' Move up takes the new row from first to second place in document order, and move
            ' down then brings it back.
            cols.btnMoveRowUp.PerformClick()
            Assert.Equal({"REGION", "%NV%", "REVENUE"}, Aligned(host, cols))
            cols.btnMoveRowDown.PerformClick()
            Assert.Equal({"%NV%", "REGION", "REVENUE"}, Aligned(host, cols))
            ' Deleting removes the REGION row from the grid and also from the parameter set's XML.
            cols.btnDeleteRow.PerformClick()
            Assert.Equal({"%NV%", "REVENUE"}, Aligned(host, cols))
            Assert.DoesNotContain("REGION", host.ParameterSet.OuterXml)
        End Using
    End Sub

    <Fact>
    Public Sub ExpansionIsKeptPerExpansionKey()
        Dim lRow As String = "<bi:param name='R' type='String' label='Row'/>"
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "KEPT_GROUP_A", False)
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "KEPT_GROUP_B", True)
        Using host As New TestHost(TestHost.Wrap(
            "<bi:param name='A' label='Alpha' group='KEPT_GROUP_A' category='sscCtlCollectionBox'>" & lRow & lRow & "</bi:param>" &
            "<bi:param name='B' label='Beta' group='KEPT_GROUP_B' category='sscCtlCollectionBox'>" & lRow & lRow & "</bi:param>"))
            ' A collapsed box is 16 pixels high, the heading alone; Alpha starts collapsed because
            ' KEPT_GROUP_A was stored as False.
            Assert.Equal(16, Box(host, "Alpha").Height)
            Assert.True(Box(host, "Beta").Height > 16)
            Box(host, "Alpha").btnExpand.PerformClick()
            Assert.True(Box(host, "Alpha").Height > 16)
            ' Fill rebuilds the grid with new boxes, which must take their state from the stored
            ' key and not from the old controls.
            host.Fill()
            Assert.True(Box(host, "Alpha").Height > 16)
            Box(host, "Alpha").btnExpand.PerformClick()
            host.Fill()
            Assert.Equal(16, Box(host, "Alpha").Height)
            Assert.True(Box(host, "Beta").Height > 16)
        End Using
    End Sub

    <Fact>
    Public Sub HugeAndReadOnlyCollectionsDisableTheirButtons()
        Dim lRow As String = "<bi:param name='R' type='String' label='Row'/>"
        Using host As New TestHost(TestHost.Wrap(
            "<bi:param name='HUGE' label='Huge' category='sscCtlCollectionBox'>" & String.Concat(Enumerable.Repeat(lRow, 52)) & "</bi:param>" &
            "<bi:param name='FIXED' label='Fixed' category='sscCtlOrderedCollectionBox' readonly='X'>" & lRow & lRow & lRow & "</bi:param>"))
            Dim lHuge = Box(host, "Huge"), lFixed = Box(host, "Fixed")
            Assert.StartsWith("The collection is too large", lHuge.pnlPanelContent.Controls.OfType(Of Label)().Single().Text)
            Assert.Empty(Lines(lHuge))
            For Each lBox In {lHuge, lFixed}
                Assert.False(lBox.btnNewRow.Enabled OrElse lBox.btnDeleteRow.Enabled OrElse lBox.btnMoveRowUp.Enabled OrElse lBox.btnMoveRowDown.Enabled)
            Next
            Assert.Equal({"1", "2", "*"}, Heads(lFixed))
        End Using
    End Sub
End Class
