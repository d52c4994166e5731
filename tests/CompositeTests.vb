Imports com.sap.bi.et.wad.prop3
Imports com.sap.bi.et.common

''' <summary>Composite lines, collapsible groups, the sub-dialog line, the parameter popup and the
''' extended host (jobs 9 to 12 and 18).</summary>
Public Class CompositeTests

    ''' <summary>
    ''' Two children, few enough for the composite line to edit them side by side as columns.
    ''' </summary>
    Private Const Two As String = "<bi:param name='SIZE' label='Size' category='sscCtlCompositeLabelLine'>" &
        "<bi:param name='H' type='String' label='Height'/><bi:param name='U' type='String' label='Unit'/></bi:param>"

    ''' <summary>
    ''' Builds a composite with five children T, R, B, L and S, each labelled with an "x" suffix.
    ''' With all five visible the line shows a summary instead of columns. Passing a name as iHidden
    ''' marks that child hidden='X', which leaves four columns.
    ''' </summary>
    Private Shared Function Five(Optional ByVal iHidden As String = "") As String
        Return "<bi:param name='MARGINS' label='Margins' category='sscCtlCompositeLabelLine'>" & String.Concat(
            From n In {"T", "R", "B", "L", "S"} Select "<bi:param name='" & n & "' type='String' label='" & n & "x'" & If(n = iHidden, " hidden='X'", "") & "/>") & "</bi:param>"
    End Function

    Private Shared Function IsPopup(ByVal iForm As Form) As Boolean
        Return TypeOf iForm Is WADdlgParameterPopup
    End Function

    ''' <summary>Types into the text box of the parameter, as a user would.</summary>
    Private Shared Sub TypeInto(ByVal iRoot As Control, ByVal iParam As Object, ByVal iText As String)
        ' Matches the editor by reference on its Tag, so iParam must be the same node object that
        ' the grid bound, not just an equal one.
        DirectCast(TestHost.All(Of WADctlQSTextBox)(iRoot).First(Function(t) t.Tag Is iParam), TextBox).Text = iText
    End Sub

    Private Shared Function Columns(ByVal iLine As Control) As List(Of Control)
        ' Collects the UC of each child that implements IWADParameterUC and sorts them by Left, so
        ' index 0 is the leftmost column.
        Return iLine.Controls.OfType(Of IWADParameterUC)().Select(Function(c) c.UC).OrderBy(Function(c) c.Left).ToList()
    End Function

    <Fact>
    Public Sub FewChildrenAreEditedSideBySideAndFollowTheWidth()
        ' A top-level SIZE line plus a collection whose rows use the same two children; the
        ' collection supplies the one composite label header.
        Using host As New TestHost(TestHost.Wrap(Two & "<bi:param name='C' label='Rows' category='sscCtlCollectionBox'>" & Two & "</bi:param>"))
            ' Limiting the search to direct children of pnlChildren picks the top-level line and
            ' not the rows inside the collection box.
            Dim line = TestHost.All(Of WADctlParameterCompositeLine)(host.Table).First(Function(l) l.Parent Is host.Table.pnlChildren)
            Dim header = TestHost.All(Of ctlParameterCompositeLabelLine)(host.Table).Single()
            ' The first pass checks the initial layout. The second widens the window by 200 and
            ' runs DoEvents, so the resize layout happens before the checks.
            For Each lResize In {0, 200}
                host.Window.Width += lResize : Application.DoEvents()
                For Each l As Control In {line, header}
                    Dim cols = Columns(l)
                    Assert.Equal(2, cols.Count)
                    Assert.Equal(0, cols(0).Left)
                    ' Adjacent columns share one pixel: each next column starts at the previous
                    ' Right minus 1, and the last column ends exactly at the line's width.
                    Assert.Equal(cols(0).Right - 1, cols(1).Left)
                    Assert.Equal(l.Width, cols(1).Right)
                Next
            Next
            TypeInto(line, host.Param("H"), "250")
            Assert.Equal("250", host.Param("H").Value)
        End Using
    End Sub

    <Fact>
    Public Sub ManyChildrenShowOneSummaryLineWhoseButtonEditsTheCompositeInThePopup()
        Using host As New TestHost(TestHost.Wrap(Five())), closer As New TestHost.MessageCloser()
            Dim line = TestHost.All(Of WADctlParameterCompositeLine)(host.Table).Single()
            Assert.Empty(Columns(line))
            ' The summary gives the composite label, the child count, then each child as
            ' name=value with its label in parentheses.
            Assert.StartsWith("Margins (5) T=%NV% (Tx);R=%NV% (Rx);", line.ctlLabel.Text)
            Dim senders As New List(Of Object), labels As String() = Nothing
            AddHandler line.PriorUpdate, Sub(s, a) senders.Add(s)
            ' WhenShown sets a handler for the next popup form. The handler reads the popup's line
            ' labels top to bottom, edits R and presses OK, all before PerformClick on btnMore
            ' returns.
            TestHost.WhenShown(AddressOf IsPopup, Sub(f)
                                             Dim pop = DirectCast(f, WADdlgParameterPopup)
                                             labels = TestHost.All(Of WADctlParameterLine)(pop.ctlPropTable).OrderBy(Function(l) l.Top).Select(Function(l) l.ctlLabel.Text).ToArray()
                                             TypeInto(pop, host.Param("R"), "15")
                                             pop.btnOK.PerformClick()
                                         End Sub)
            line.btnMore.PerformClick()
            Assert.Equal({"Tx", "Rx", "Bx", "Lx", "Sx"}, labels)
            Assert.Equal("15", host.Param("R").Value)
            ' Distinct folds repeated events together: the summary line must be the only sender of
            ' PriorUpdate for edits made in the popup.
            Assert.Equal({line}, senders.Distinct())
            ' The closer counts message boxes it had to dismiss; zero shows that the OK path
            ' raised none.
            Assert.Equal(0, closer.Count)
        End Using
    End Sub

    <Fact>
    Public Sub HiddenChildrenNeitherTakeAColumnNorCountTowardTheCompactLimit()
        Using host As New TestHost(TestHost.Wrap(Five("B")))
            ' With B hidden, four visible children remain, few enough to get columns. The hidden
            ' child takes no column.
            Assert.Equal(4, Columns(TestHost.All(Of WADctlParameterCompositeLine)(host.Table).Single()).Count)
        End Using
    End Sub

    <Fact>
    Public Sub CollapsedGroupShrinksTheGridAndIsRestoredWhenRebuilt()
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "CT_GROUP", True)
        Using host As New TestHost(TestHost.Wrap("<bi:param name='G' group='CT_GROUP' label='G'><bi:param name='A' label='A'/><bi:param name='B' label='B'/></bi:param>"))
            Dim box = TestHost.All(Of WADctlParameterCompositeVerticalBox)(host.Table).Single()
            ' Both heights are kept to check that collapsing shrinks the grid panel by exactly the
            ' height the box loses.
            Dim expanded = box.Height, gridHeight = host.Table.pnlChildren.Height
            box.btnExpand.PerformClick()
            Assert.Equal(16, box.Height)
            ' Example: a 60-pixel box in a 200-pixel grid collapses to 16, and the grid becomes
            ' 200 - 60 + 16 = 156.
            Assert.Equal(gridHeight - expanded + 16, host.Table.pnlChildren.Height)
            host.Fill()
            ' Fill replaced the box, so it is looked up again; the new instance must come up
            ' collapsed from the stored key.
            box = TestHost.All(Of WADctlParameterCompositeVerticalBox)(host.Table).Single()
            Assert.Equal(16, box.Height)
            box.btnExpand.PerformClick()
            Assert.Equal(expanded, box.Height)
            Assert.Equal(gridHeight, host.Table.pnlChildren.Height)
            ' Expanding again must have written True back under CT_GROUP; the read uses False as
            ' its default.
            Assert.True(BExRegistryServices.RegistryGetBool("WAD\Expansion", "CT_GROUP", False))
        End Using
    End Sub

    <Fact>
    Public Sub SubDialogLineShowsTheValueReadOnlyAndItsPopupEditsTheChildren()
        BExRegistryServices.RegistrySetBool("WAD\Expansion", "CT_OUTER", True)
        Using host As New TestHost(TestHost.Wrap("<bi:param name='L' group='CT_OUTER' label='Layout'><bi:param name='BORDER' label='Border' value='1px solid' " &
                                                 "category='sscCtlDisplayCompositeSubDialogLine'><bi:param name='BW' type='String' label='Border width'/></bi:param></bi:param>")), closer As New TestHost.MessageCloser()
            Dim line = TestHost.All(Of CtlCompCollSubDialogLine)(host.Table).Single()
            ' The line shows the composite's own value, and its text box is disabled; edits go
            ' through the popup opened by btnMoreFH.
            Assert.Equal("1px solid", line.ctlText.Text)
            Assert.False(line.ctlText.Enabled)
            Dim senders As New List(Of Object), inView As Boolean
            AddHandler line.PriorUpdate, Sub(s, a) senders.Add(s)
            TestHost.WhenShown(AddressOf IsPopup, Sub(f)
                                             Dim box = TestHost.All(Of WADctlQSTextBox)(f).First(Function(t) t.Tag Is host.Param("BW"))
                                             ' Maps the editor's client rectangle to screen
                                             ' coordinates and then into the popup's client
                                             ' coordinates. This checks that the BW editor lies
                                             ' inside the visible area of the popup.
                                             inView = f.ClientRectangle.Contains(f.RectangleToClient(box.RectangleToScreen(box.ClientRectangle)))
                                             TypeInto(f, host.Param("BW"), "3")
                                             DirectCast(f, WADdlgParameterPopup).btnOK.PerformClick()
                                         End Sub)
            line.btnMoreFH.PerformClick()
            Assert.True(inView)
            Assert.Equal("3", host.Param("BW").Value)
            Assert.Equal({line}, senders.Distinct())
            Assert.Equal(0, closer.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PopupClosesOnOkWhileAnyOtherCloseWarnsAndKeepsItOpen()
        Using host As New TestHost(TestHost.Wrap(Five())), closer As New TestHost.MessageCloser()
            Dim keptOpen As Boolean, pop As WADdlgParameterPopup = Nothing
            TestHost.WhenShown(AddressOf IsPopup, Sub(f)
                                             pop = DirectCast(f, WADdlgParameterPopup)
                                             ' Closing any other way than OK must warn once and
                                             ' leave the popup open. keptOpen records both
                                             ' conditions while still inside the dialog.
                                             pop.Close()
                                             keptOpen = pop.Visible AndAlso closer.Count = 1
                                             ' OK then closes the popup, which ends the modal loop
                                             ' and leaves the form disposed.
                                             pop.btnOK.PerformClick()
                                         End Sub)
            TestHost.All(Of WADctlParameterCompositeLine)(host.Table).Single().btnMore.PerformClick()
            Assert.True(keptOpen)
            Assert.Equal(1, closer.Count)
            Assert.True(pop.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ExtendedHostLaysOutColumnsOrOneSummaryLine()
        Using host As New TestHost(TestHost.Wrap(Two & Five()), False),
              cols As New WADdlgExtendedHost(host.Param("SIZE"), 0, 0, 300, 16),
              summary As New WADdlgExtendedHost(host.Param("MARGINS"), 0, 0, 300, 16)
            ' Two columns start at 0 and 150 in 300 pixels, and at 0 and 200 after widening to
            ' 400, so the two split the width evenly.
            Assert.Equal({0, 150}, Columns(cols).Select(Function(c) c.Left))
            cols.Width = 400
            Assert.Equal({0, 200}, Columns(cols).Select(Function(c) c.Left))
            Assert.Same(host.Param("H"), TestHost.All(Of WADctlQSTextBox)(Columns(cols)(0)).Single().Tag)
            Assert.Empty(Columns(summary))
            Assert.StartsWith("Margins (5) T=%NV% (Tx);", summary.ctlLabel.Text)
            ' A standalone header on MARGINS must produce the same summary text as the extended
            ' host.
            Using header As New ctlParameterCompositeLabelLine(host.Param("MARGINS"), 0, 0, 300, 16)
                Assert.StartsWith("Margins (5) T=%NV% (Tx);", header.ctlLabel.Text)
            End Using
        End Using
    End Sub
End Class
