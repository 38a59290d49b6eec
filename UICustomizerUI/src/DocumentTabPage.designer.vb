<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocumentTabPage
    Inherits UICustomizer.UI.TabStripPage

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentTabPage))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GradientBackgroundPanel1 = New UICustomizer.UI.GradientBackgroundPanel()
        Me.CenteredFlowLayoutPanel1 = New UICustomizer.UI.CenteredFlowLayoutPanel()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.tvCategories = New System.Windows.Forms.TreeView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CategoryController = New UICustomizer.UI.CategoryPanelController()
        Me.TabContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BackupSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyPathToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.instructionPanel = New System.Windows.Forms.Panel()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.lblIndicator = New System.Windows.Forms.Label()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GradientBackgroundPanel1.SuspendLayout()
        Me.CenteredFlowLayoutPanel1.SuspendLayout()
        Me.TabContextMenu.SuspendLayout()
        Me.instructionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.Panel1.Controls.Add(Me.GradientBackgroundPanel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.AutoScroll = True
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.SplitContainer1.Panel2.Controls.Add(Me.CategoryController)
        Me.SplitContainer1.Size = New System.Drawing.Size(746, 414)
        Me.SplitContainer1.SplitterDistance = 146
        Me.SplitContainer1.SplitterWidth = 3
        Me.SplitContainer1.TabIndex = 4
        '
        'GradientBackgroundPanel1
        '
        Me.GradientBackgroundPanel1.AutoScroll = True
        Me.GradientBackgroundPanel1.BackColor = System.Drawing.Color.Linen
        Me.GradientBackgroundPanel1.Controls.Add(Me.CenteredFlowLayoutPanel1)
        Me.GradientBackgroundPanel1.Controls.Add(Me.tvCategories)
        Me.GradientBackgroundPanel1.Controls.Add(Me.Label2)
        Me.GradientBackgroundPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GradientBackgroundPanel1.GradientEnd = System.Drawing.SystemColors.ButtonFace
        Me.GradientBackgroundPanel1.GradientStart = System.Drawing.Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(252, Byte))
        Me.GradientBackgroundPanel1.Location = New System.Drawing.Point(0, 0)
        Me.GradientBackgroundPanel1.MiddleColor1 = System.Drawing.Color.GhostWhite
        Me.GradientBackgroundPanel1.MiddleColor2 = System.Drawing.Color.Linen
        Me.GradientBackgroundPanel1.Name = "GradientBackgroundPanel1"
        Me.GradientBackgroundPanel1.Size = New System.Drawing.Size(146, 414)
        Me.GradientBackgroundPanel1.TabIndex = 13
        '
        'CenteredFlowLayoutPanel1
        '
        Me.CenteredFlowLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.CenteredFlowLayoutPanel1.Controls.Add(Me.cmdSave)
        Me.CenteredFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CenteredFlowLayoutPanel1.DrawFrame = False
        Me.CenteredFlowLayoutPanel1.GradientEnd = System.Drawing.SystemColors.ButtonFace
        Me.CenteredFlowLayoutPanel1.GradientStart = System.Drawing.Color.FromArgb(CType(252, Byte), CType(252, Byte), CType(252, Byte))
        Me.CenteredFlowLayoutPanel1.Group = Nothing
        Me.CenteredFlowLayoutPanel1.HideDisabledOptions = False
        Me.CenteredFlowLayoutPanel1.HideWhenNoEnabledControls = False
        Me.CenteredFlowLayoutPanel1.Location = New System.Drawing.Point(0, 379)
        Me.CenteredFlowLayoutPanel1.MiddleColor1 = System.Drawing.Color.GhostWhite
        Me.CenteredFlowLayoutPanel1.MiddleColor2 = System.Drawing.Color.Linen
        Me.CenteredFlowLayoutPanel1.Name = "CenteredFlowLayoutPanel1"
        Me.CenteredFlowLayoutPanel1.OptionsManager = Nothing
        Me.CenteredFlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.CenteredFlowLayoutPanel1.Size = New System.Drawing.Size(146, 35)
        Me.CenteredFlowLayoutPanel1.TabIndex = 12
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(22, 6)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(95, 23)
        Me.cmdSave.TabIndex = 13
        Me.cmdSave.Text = "&Save Changes"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'tvCategories
        '
        Me.tvCategories.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvCategories.FullRowSelect = True
        Me.tvCategories.HideSelection = False
        Me.tvCategories.Location = New System.Drawing.Point(3, 19)
        Me.tvCategories.Name = "tvCategories"
        Me.tvCategories.Size = New System.Drawing.Size(140, 360)
        Me.tvCategories.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(3, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Categories"
        '
        'CategoryController
        '
        Me.CategoryController.BackColor = System.Drawing.SystemColors.Control
        Me.CategoryController.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CategoryController.Location = New System.Drawing.Point(0, 0)
        Me.CategoryController.Margin = New System.Windows.Forms.Padding(0)
        Me.CategoryController.Name = "CategoryController"
        Me.CategoryController.Size = New System.Drawing.Size(597, 414)
        Me.CategoryController.TabIndex = 1
        '
        'TabContextMenu
        '
        Me.TabContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripMenuItem, Me.CloseToolStripMenuItem, Me.ToolStripSeparator2, Me.BackupSettingsToolStripMenuItem, Me.RestoreSettingsToolStripMenuItem, Me.ToolStripSeparator3, Me.CopyPathToClipboardToolStripMenuItem})
        Me.TabContextMenu.Name = "TabContextMenu"
        Me.TabContextMenu.Size = New System.Drawing.Size(197, 126)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Image = CType(resources.GetObject("CloseToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CloseToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.CloseToolStripMenuItem.Text = "&Close"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(193, 6)
        '
        'BackupSettingsToolStripMenuItem
        '
        Me.BackupSettingsToolStripMenuItem.Name = "BackupSettingsToolStripMenuItem"
        Me.BackupSettingsToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.BackupSettingsToolStripMenuItem.Text = "&Backup Settings..."
        '
        'RestoreSettingsToolStripMenuItem
        '
        Me.RestoreSettingsToolStripMenuItem.Name = "RestoreSettingsToolStripMenuItem"
        Me.RestoreSettingsToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.RestoreSettingsToolStripMenuItem.Text = "&Restore Settings..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(193, 6)
        '
        'CopyPathToClipboardToolStripMenuItem
        '
        Me.CopyPathToClipboardToolStripMenuItem.Image = CType(resources.GetObject("CopyPathToClipboardToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyPathToClipboardToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyPathToClipboardToolStripMenuItem.Name = "CopyPathToClipboardToolStripMenuItem"
        Me.CopyPathToClipboardToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.CopyPathToClipboardToolStripMenuItem.Text = "Copy &path to clipboard"
        '
        'instructionPanel
        '
        Me.instructionPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.instructionPanel.BackColor = System.Drawing.SystemColors.Control
        Me.instructionPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.instructionPanel.Controls.Add(Me.lblInstructions)
        Me.instructionPanel.Controls.Add(Me.lblIndicator)
        Me.instructionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.instructionPanel.Location = New System.Drawing.Point(0, 414)
        Me.instructionPanel.Name = "instructionPanel"
        Me.instructionPanel.Padding = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.instructionPanel.Size = New System.Drawing.Size(746, 24)
        Me.instructionPanel.TabIndex = 5
        Me.instructionPanel.Visible = False
        '
        'lblInstructions
        '
        Me.lblInstructions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInstructions.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblInstructions.Location = New System.Drawing.Point(11, 3)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(731, 14)
        Me.lblInstructions.TabIndex = 4
        '
        'lblIndicator
        '
        Me.lblIndicator.AutoSize = True
        Me.lblIndicator.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblIndicator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndicator.ForeColor = System.Drawing.Color.Red
        Me.lblIndicator.Location = New System.Drawing.Point(0, 3)
        Me.lblIndicator.Name = "lblIndicator"
        Me.lblIndicator.Size = New System.Drawing.Size(11, 13)
        Me.lblIndicator.TabIndex = 2
        Me.lblIndicator.Text = "*"
        Me.lblIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DocumentTabPage
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.instructionPanel)
        Me.Name = "DocumentTabPage"
        Me.Size = New System.Drawing.Size(746, 438)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.GradientBackgroundPanel1.ResumeLayout(False)
        Me.GradientBackgroundPanel1.PerformLayout()
        Me.CenteredFlowLayoutPanel1.ResumeLayout(False)
        Me.TabContextMenu.ResumeLayout(False)
        Me.instructionPanel.ResumeLayout(False)
        Me.instructionPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tvCategories As System.Windows.Forms.TreeView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CategoryController As UICustomizer.UI.CategoryPanelController
    Friend WithEvents CenteredFlowLayoutPanel1 As UICustomizer.UI.CenteredFlowLayoutPanel
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents GradientBackgroundPanel1 As UICustomizer.UI.GradientBackgroundPanel
    Friend WithEvents TabContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyPathToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackupSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RestoreSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents instructionPanel As System.Windows.Forms.Panel
    Friend WithEvents lblIndicator As System.Windows.Forms.Label
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
End Class
