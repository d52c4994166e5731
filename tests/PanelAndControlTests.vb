Imports com.sap.bi.et.wad.prop3

''' <summary>
''' Each test builds its own TestHost with iFill set to False, so the host's table stays empty and
''' only the control under test shows parameters from the wrapped XML.
''' </summary>
Public Class PanelAndControlTests

    <Fact>
    Public Sub PanelShowsVisibleChildrenOrTheNodeAndReraisesTheirEvents()
        ' Group G holds A (with an explanation), H (marked hidden), Boolean C, and a composite S
        ' whose two children start with SW at "1"; group='PANEL_TEST_GROUP' is the key the
        ' registry flag below uses.
        Using host As New TestHost(TestHost.Wrap("<bi:param name='G' label='Group' group='PANEL_TEST_GROUP'>" &
            "<bi:param name='A' type='String' label='A' explanation='About A'/><bi:param name='H' type='String' label='H' hidden='X'/>" &
            "<bi:param name='C' type='Boolean' label='C'/><bi:param name='S' label='S' category='sscCtlCompositeLabelLine'>" &
            "<bi:param name='SW' type='String' label='SW' value='1'/><bi:param name='SU' type='String' label='SU'/></bi:param></bi:param>"), False)
            Dim panel As New WADctlPropertiesPanel() With {.Width = 400}
            host.Window.Controls.Add(panel)
            Dim raised As New List(Of String)
            ' Each handler records whether the sender is the panel itself, so the assertion can
            ' check that events raised by child controls are re-raised with the panel as sender.
            AddHandler panel.PriorUpdate, Sub(s, a) raised.Add("prior " & (s Is panel).ToString())
            AddHandler panel.PostUpdate, Sub(s, a) raised.Add("post " & (s Is panel).ToString())
            AddHandler panel.DisplayParameterExplanation, Sub(s, a) raised.Add(a.mDescription)
            AddHandler panel.UCSizeChanged, Sub() raised.Add("size")

            panel.SetParameterset(Nothing, 1, False)  ' clears, and leaves the layout working
            panel.SetParameterset(host.Param("G"), 1, False)
            panel.Width = 300
            Assert.Equal(300, panel.pnlChildren.Width)
            ' Only A and C produce parameter lines here: H is left out because it is marked
            ' hidden, and S adds no parameter line at this point.
            Assert.Equal({"A", "C"}, TestHost.All(Of WADctlParameterLine)(panel).OrderBy(Function(l) l.Top).Select(Function(l) l.ctlLabel.Text).ToArray())
            Dim check = host.Find(Of WADctlQSCheckBox)("C")
            ' OnClick is not public, so reflection invokes it to simulate a click without real
            ' mouse input; this is what should produce the prior and post update events.
            GetType(WADctlQSCheckBox).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(check, {EventArgs.Empty})
            host.Find(Of WADctlQSTextBox)("A").Focus()
            ' Pumping messages lets the focus change be handled, which raises the explanation
            ' event carrying "About A".
            Application.DoEvents()
            ' Distinct keeps the first occurrence of each entry, so the check still holds if an
            ' event fires more than once, while still checking prior before post before the
            ' explanation.
            Assert.Equal({"prior True", "post True", "About A"}, raised.Distinct().ToArray())

            ' The flag is written before the parameter set is set again, so the group is built
            ' expanded on that call.
            com.sap.bi.et.common.BExRegistryServices.RegistrySetBool("WAD\Expansion", "PANEL_TEST_GROUP", True)
            panel.SetParameterset(host.Param("G"), 0, True)
            Dim box = Assert.Single(TestHost.All(Of WADctlParameterCompositeVerticalBox)(panel))
            Assert.Equal(2, TestHost.All(Of WADctlParameterLine)(box).Count)
            host.Param("SW").setValue("2", False)
            panel.RefreshControl()  ' reaches the field through the group and its panel
            ' SW was changed to "2" outside the control, so this text only matches if the refresh
            ' reached the nested field.
            Assert.Equal("2", DirectCast(host.Find(Of WADctlQSTextBox)("SW"), TextBox).Text)
            raised.Clear()
            ' Clicking the box's expand button must raise UCSizeChanged through the panel, and the
            ' panel ends 17 pixels tall.
            box.btnExpand.PerformClick()
            Assert.Contains("size", raised)
            Assert.Equal(17, panel.Height)
        End Using
    End Sub

    <Fact>
    Public Sub ListBoxShowsTheValueListsTheHelpAndWritesTheChosenKey()
        ' AL has LEFT as its default and CENTER as its current value, with three keyed entries.
        Using host As New TestHost(TestHost.Wrap("<bi:param name='AL' type='Text' default='LEFT' value='CENTER'>" &
            "<bi:value key='LEFT' text='Left'/><bi:value key='CENTER' text='Center'/><bi:value key='RIGHT' text='Right'/></bi:param>"), False)
            Dim box As New WADctlTSDDListBox(host.Param("AL"), host.Window)
            Application.DoEvents()
            Assert.Equal("Center", box.Text)
            ' Before the list drops down, it holds only the current item.
            Assert.Equal(1, box.Items.Count)
            GetType(WADctlTSDDListBox).GetMethod("OnDropDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, {EventArgs.Empty})
            ' The default is listed first with "(Default)" added, then every value, so index 3 is
            ' "Right".
            Assert.Equal({"Left (Default)", "Left", "Center", "Right"}, box.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
            Assert.Equal("Center", box.Text)
            box.SelectedIndex = 3
            ' Choosing an entry writes its key, not its display text, into the parameter.
            Assert.Equal("RIGHT", host.Param("AL").Value)
        End Using
    End Sub

    <Fact>
    Public Sub DrawnControlsPaint()
        Dim controls As New List(Of Control)
        ' One control for every drawing type, so a newly added type is tested without changing the
        ' test.
        For Each t As WADODKlammer.EnumDrawingType In [Enum].GetValues(GetType(WADODKlammer.EnumDrawingType))
            controls.Add(New WADODKlammer() With {.DrawingType = t, .Color1 = Color.Blue, .Color2 = Color.Red})
        Next
        For Each t As WADODKlammer2.EnumDrawingType In [Enum].GetValues(GetType(WADODKlammer2.EnumDrawingType))
            controls.Add(New WADODKlammer2() With {.DrawingType = t, .ColorLine = Color.Blue, .ColorFill = Color.Red})
        Next
        controls.AddRange({New WADODQuadButton() With {.Text = "q", .HasFocus = True}, New WADODQuadButton2() With {.Text = "q"},
                           New WADODQuadButtonBorderless() With {.Text = "q"}, New WADODQuadButtonBorderlessImage() With {.Text = "q", .Image = New Bitmap(4, 4)},
                           New WADODQuadIconButton() With {.Text = "q", .Image = New Bitmap(4, 4)}, New WADODQuadButtonIcon2() With {.Text = "q"}})
        For Each c In controls
            c.Size = New Size(30, 90)
            Using bmp As New Bitmap(30, 90)
                c.DrawToBitmap(bmp, New Rectangle(0, 0, 30, 90))
                ' Everything but the placeholder art draws more than its background.
                Dim colours As New HashSet(Of Integer)
                ' Collects the distinct colours of all 30 × 90 = 2700 pixels; a single colour
                ' means only the background was drawn.
                For x = 0 To 29 : For y = 0 To 89 : colours.Add(bmp.GetPixel(x, y).ToArgb()) : Next : Next
                ' The Image type is given no image, so it alone may draw only its background.
                Dim placeholder = TypeOf c Is WADODKlammer AndAlso DirectCast(c, WADODKlammer).DrawingType = WADODKlammer.EnumDrawingType.Image
                ' The type name is the failure message, naming the control that drew nothing.
                Assert.True(placeholder OrElse colours.Count > 1, c.GetType().Name)
            End Using
            ' These controls are never added to a form, so each is disposed here.
            c.Dispose()
        Next
    End Sub
End Class
