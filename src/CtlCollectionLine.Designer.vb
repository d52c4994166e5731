Partial Class CtlCollectionLine


    'Diese Klasse überschreibt den Löschvorgang der Form, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Private WithEvents pnlSelectionBtn As WADODQuadButtonBorderlessImage
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()

        '--------------------
        'pnlSelectionBtn
        '--------------------
        pnlSelectionBtn = New WADODQuadButtonBorderlessImage
        With Me.pnlSelectionBtn
            Me.pnlSelectionBtn.Font = New System.Drawing.Font(WADconst.GlobalConst.Fonts.EnhancedFontFamily, 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
            .Size = New System.Drawing.Size(16, 14)
            .TabStop = False
            .Color1 = System.Drawing.SystemColors.Highlight
            .Color2 = System.Drawing.SystemColors.Highlight
            .Color3 = System.Drawing.SystemColors.ActiveBorder
            .Dock = System.Windows.Forms.DockStyle.Left
            .TextKickX = 2
            .Name = "pnlSelectionBtn"
        End With
        '-------------------
        'CtlCollectionLine
        '-------------------
        With Me
            .Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                       Or System.Windows.Forms.AnchorStyles.Right


            '------------
            'components
            '------------
            .Controls.Add(pnlSelectionBtn)
            .BackColor = WADServices.WADPropertyGridColors.cBGCompositeLineUnSelected
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .Name = "CtlCollLine"
            .Left = 0
            .Top = 0
            .Size = New System.Drawing.Size(200, 15)
            Me.TabStop = True
        End With
        Me.ResumeLayout(False)

    End Sub

End Class
