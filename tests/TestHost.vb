Imports com.sap.bi.et.wad.prop3
Imports com.sap.bi.et.wad.WADServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Does the host's part for the tests: a parameter set shown in a table in a window.</summary>
Friend Class TestHost
    Implements IDisposable

    Friend Const Bisp As String = "http://xml.sap.com/2005/01/bi/wad/bisp"
    Friend ReadOnly Window As New Form() With {.Width = 520, .Height = 760, .ShowInTaskbar = False}
    Friend ReadOnly Table As New WADctlPropertiesTable() With {.Dock = DockStyle.Fill}
    Friend ReadOnly ParameterSet As New WADcParameterSet()
    ''' <summary>The sample the example ships, copied beside the tests.</summary>
    Friend Shared ReadOnly SamplePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xml")

    ''' <summary>Wraps bi:param elements in a parameter set with one item.</summary>
    Friend Shared Function Wrap(ByVal iParams As String) As String
        Return "<bi:parameterset xmlns:bi=""" & Bisp & """><bi:item type=""TEST_ITEM"" name=""ITEM_1"">" & iParams & "</bi:item></bi:parameterset>"
    End Function

    Friend Sub New(ByVal iXml As String, Optional ByVal iFill As Boolean = True)
        If iXml.StartsWith("<bi:parameterset") Then ParameterSet.LoadXml(iXml) Else ParameterSet.Load(iXml)
        Window.Controls.Add(Table)
        Window.Show()
        If iFill Then Fill()
    End Sub

    Friend Sub Fill()
        Table.SetParameterset(ParameterSet, Table.Width, 0)
        Application.DoEvents()
    End Sub

    Friend Function Param(ByVal iName As String) As WADcParameterInstance
        Dim lNsmgr As New System.Xml.XmlNamespaceManager(ParameterSet.NameTable)
        lNsmgr.AddNamespace("bi", Bisp)
        Return DirectCast(ParameterSet.SelectSingleNode("//bi:param[@name='" & iName & "']", lNsmgr), WADcParameterInstance)
    End Function

    ''' <summary>All controls of type T below iRoot, in tree order.</summary>
    Friend Shared Function All(Of T As Control)(ByVal iRoot As Control) As List(Of T)
        Dim lResult As New List(Of T)
        For Each lChild As Control In iRoot.Controls
            If TypeOf lChild Is T Then lResult.Add(DirectCast(lChild, T))
            lResult.AddRange(All(Of T)(lChild))
        Next
        Return lResult
    End Function

    ''' <summary>The first control of type T whose Tag is the named parameter.</summary>
    Friend Function Find(Of T As Control)(ByVal iName As String) As T
        Dim lParam As WADcParameterInstance = Param(iName)
        Return All(Of T)(Window).First(Function(c) c.Tag Is lParam)
    End Function

    ''' <summary>Runs iAction on the first shown form iWhich picks (modal dialogs block).</summary>
    Friend Shared Sub WhenShown(ByVal iWhich As Func(Of Form, Boolean), ByVal iAction As Action(Of Form))
        Dim lTimer As New Timer() With {.Interval = 50}
        AddHandler lTimer.Tick, Sub()
                                    Dim lForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso iWhich(f))
                                    If lForm Is Nothing Then Return
                                    lTimer.Dispose()
                                    iAction(lForm)
                                End Sub
        lTimer.Start()
    End Sub

    ''' <summary>Closes and counts message boxes, so a stray one fails a test, not blocks it.</summary>
    Friend Class MessageCloser
        Implements IDisposable
        Friend Count As Integer
        Private ReadOnly mTimer As New Timer() With {.Interval = 50}
        Friend Sub New()
            AddHandler mTimer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToList()
                                            Count += 1 : f.Close()
                                        Next
                                    End Sub
            mTimer.Start()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mTimer.Dispose()
        End Sub
    End Class

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Dispose()
    End Sub
End Class
