Imports com.sap.bi.et.wad.prop3

Public Class GridTests

    <Fact>
    Public Sub ParameterSetBuildsOneRowPerParameter()
        Using host As New TestHost(TestHost.Wrap(
            "<bi:param name='G' label='Group' category='sscCtlCompositeVerticalBox'>" &
            "<bi:param name='A' type='String' label='First' value='one'/><bi:param name='B' type='Int2' label='Second'/></bi:param>"))
            Dim lines = TestHost.All(Of WADctlParameterLine)(host.Table)
            Assert.Single(TestHost.All(Of WADctlParameterCompositeVerticalBox)(host.Table))
            Assert.Equal({"First", "Second"}, lines.OrderBy(Function(l) l.Top).Select(Function(l) l.ctlLabel.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ShippedSampleBuildsEveryRowCategory()
        Using host As New TestHost(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xml"))
            Dim t = host.Table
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
End Class
