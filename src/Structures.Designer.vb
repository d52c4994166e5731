Partial Class WADODKlammer
    Inherits System.Windows.Forms.Panel

    'Die Basisklasse überschreibt den Vorgang, die Komponentenliste Dispose aufzurufen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows-Komponenten-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows-Komponenten-Designer erforderlich
    'Sie kann mit dem Windows-Komponenten-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class


Partial Class WADODKlammer2
    Inherits System.Windows.Forms.Panel

    'Die Basisklasse überschreibt den Vorgang, die Komponentenliste Dispose aufzurufen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows-Komponenten-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows-Komponenten-Designer erforderlich
    'Sie kann mit dem Windows-Komponenten-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class


Partial Class WADODQuadButton
    Inherits System.Windows.Forms.Button

    'Die Basisklasse überschreibt den Vorgang, die Komponentenliste Dispose aufzurufen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows-Komponenten-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows-Komponenten-Designer erforderlich
    'Sie kann mit dem Windows-Komponenten-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class


Partial Class WADODQuadButton2
    Inherits System.Windows.Forms.Button

    'Die Basisklasse überschreibt den Vorgang, die Komponentenliste Dispose aufzurufen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows-Komponenten-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows-Komponenten-Designer erforderlich
    'Sie kann mit dem Windows-Komponenten-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class


Partial Class WADODQuadButtonBorderless
    Inherits System.Windows.Forms.Button

    'Die Basisklasse überschreibt den Vorgang, die Komponentenliste Dispose aufzurufen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows-Komponenten-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows-Komponenten-Designer erforderlich
    'Sie kann mit dem Windows-Komponenten-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class


Partial Class WADODQuadButtonBorderlessImage
    Inherits System.Windows.Forms.Button

    'Die Basisklasse überschreibt den Vorgang, die Komponentenliste Dispose aufzurufen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows-Komponenten-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows-Komponenten-Designer erforderlich
    'Sie kann mit dem Windows-Komponenten-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
