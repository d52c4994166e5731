Imports System.ComponentModel
Partial Class ctlChoiceVertical
#Region " Vom Komponenten-Designer generierter Code "

    'Überschreibt Dispose, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnExpand As WADODQuadIconButton
    Friend WithEvents pnlPanelContent As System.Windows.Forms.Panel
    Friend WithEvents pnlPropPanel As com.sap.bi.et.wad.prop3.WADctlPropertiesPanel
    Friend WithEvents mChoiceLine As com.sap.bi.et.wad.prop3.WADctlParameterLine
    Friend WithEvents pnlLeftGraphics As WADODKlammer
    Friend pnlTopLine As System.Windows.Forms.Panel

    'Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten funktioniert mit dem Windows Form-Designer.  
    'Das Bearbeiten des Codes mit dem Code-Editor ist nicht möglich.
    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnExpand = New WADODQuadIconButton
        Me.pnlPanelContent = New System.Windows.Forms.Panel
        Me.pnlPropPanel = New com.sap.bi.et.wad.prop3.WADctlPropertiesPanel
        Me.pnlLeftGraphics = New WADODKlammer
        Me.pnlTopLine = New System.Windows.Forms.Panel
        Me.pnlPanelContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExpand
        '
        Me.btnExpand.Color1 = System.Drawing.SystemColors.Highlight
        Me.btnExpand.Color2 = System.Drawing.SystemColors.Highlight
        Me.btnExpand.Color3 = System.Drawing.SystemColors.ActiveBorder
        Me.btnExpand.HasFocus = False
        Me.btnExpand.Location = New System.Drawing.Point(0, 0)
        Me.btnExpand.Name = "btnExpand"
        Me.btnExpand.Size = New System.Drawing.Size(16, 16)
        Me.btnExpand.TabIndex = 1
        Me.btnExpand.Tag = "-"
        '
        'pnlPanelContent
        '
        Me.pnlPanelContent.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPanelContent.Controls.Add(Me.pnlPropPanel)
        Me.pnlPanelContent.Location = New System.Drawing.Point(15, 16)
        Me.pnlPanelContent.Name = "pnlPanelContent"
        Me.pnlPanelContent.Size = New System.Drawing.Size(433, 113)
        Me.pnlPanelContent.TabIndex = 10
        Me.pnlPanelContent.BackColor = Color.White
        '
        'pnlPropPanel
        '
        Me.pnlPropPanel.AutoScroll = True
        Me.pnlPropPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPropPanel.Height = 0
        Me.pnlPropPanel.Width = 433
        Me.pnlPropPanel.Location = New System.Drawing.Point(0, 0)
        Me.pnlPropPanel.Name = "pnlPropPanel"
        Me.pnlPropPanel.Size = New System.Drawing.Size(433, 112)
        Me.pnlPropPanel.TabIndex = 12
        Me.pnlPropPanel.BackColor = System.Drawing.SystemColors.Highlight
        '
        'pnlLeftGraphics
        '
        Me.pnlLeftGraphics.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlLeftGraphics.Color1 = System.Drawing.SystemColors.Highlight
        Me.pnlLeftGraphics.Color2 = System.Drawing.SystemColors.Highlight
        Me.pnlLeftGraphics.DrawingType = WADODKlammer.EnumDrawingType.Image
        Me.pnlLeftGraphics.HasFocus = False
        Me.pnlLeftGraphics.Location = New System.Drawing.Point(0, 16)
        Me.pnlLeftGraphics.Name = "pnlLeftGraphics"
        Me.pnlLeftGraphics.Size = New System.Drawing.Size(16, 112)
        Me.pnlLeftGraphics.TabIndex = 11
        '
        'pnlTopLine
        '
        Me.pnlTopLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTopLine.Location = New System.Drawing.Point(2, 0)
        Me.pnlTopLine.Name = "pnlTopLine"
        Me.pnlTopLine.Size = New System.Drawing.Size(446, 1)
        Me.pnlTopLine.BackColor = SystemColors.Highlight
        Me.pnlTopLine.TabIndex = 2
        '
        'ctlChoiceVertical
        '
        Me.Controls.Add(Me.pnlPanelContent)
        Me.Controls.Add(Me.pnlTopLine)
        Me.Controls.Add(Me.pnlLeftGraphics)
        Me.Controls.Add(Me.btnExpand)
        Me.Font = New System.Drawing.Font(com.sap.bi.et.wad.wadconst.GlobalConst.Fonts.EnhancedFontFamily, 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Name = "ctlChoiceVertical"
        Me.Size = New System.Drawing.Size(448, 128)
        Me.BackColor = Color.White
        Me.pnlPanelContent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
