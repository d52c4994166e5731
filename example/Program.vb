Imports com.sap.bi.et.wad.prop3
Imports com.sap.bi.et.wad.WADServices

''' <summary>
''' Does the host's part: loads a parameter set (the sample beside the program, or the path given
''' on the command line), shows it in a WADctlPropertiesTable filling a window, and when the window
''' closes writes the edited parameter set's XML to standard output.
''' </summary>
Module Program
    <STAThread()>
    Sub Main(ByVal args As String())
        Dim path As String = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xml"))
        Dim parameterSet As New WADcParameterSet()
        parameterSet.Load(path)
        Dim table As New WADctlPropertiesTable() With {.Dock = DockStyle.Fill}
        Dim window As New Form() With {.Text = IO.Path.GetFileName(path), .Width = 520, .Height = 760}
        window.Controls.Add(table)
        AddHandler window.Load, Sub() table.SetParameterset(parameterSet, table.Width, 0)
        Application.Run(window)
        parameterSet.Save(Console.Out)
        Console.WriteLine()
    End Sub
End Module
