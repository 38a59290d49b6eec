<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DynamicCategoryPanel
	Inherits BaseCategoryPanel

	'UserControl overrides dispose to clean up the component list.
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
		Me.ContentPanel = New UICustomizer.UI.BasePanel
		Me.CheckboxLayoutPanel = New UICustomizer.UI.CenteredFlowLayoutPanel
		Me.CenterLayoutPanel = New UICustomizer.UI.BaseFlowLayoutPanel
		Me.OptionsLayoutPanel = New UICustomizer.UI.BaseFlowLayoutPanel
		Me.ContentPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'ContentPanel
		'
		Me.ContentPanel.AutoScroll = True
		Me.ContentPanel.Controls.Add(Me.CheckboxLayoutPanel)
		Me.ContentPanel.Controls.Add(Me.CenterLayoutPanel)
		Me.ContentPanel.Controls.Add(Me.OptionsLayoutPanel)
		Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ContentPanel.DrawFrame = False
		Me.ContentPanel.GradientEnd = Global.System.Drawing.SystemColors.ButtonFace
		Me.ContentPanel.GradientStart = Global.System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer))
		Me.ContentPanel.Group = Nothing
		Me.ContentPanel.HideDisabledOptions = False
		Me.ContentPanel.HideWhenNoEnabledControls = False
		Me.ContentPanel.Location = New Global.System.Drawing.Point(0, 0)
		Me.ContentPanel.MiddleColor1 = Global.System.Drawing.Color.GhostWhite
		Me.ContentPanel.MiddleColor2 = Global.System.Drawing.Color.Linen
		Me.ContentPanel.Name = "ContentPanel"
		Me.ContentPanel.OptionsManager = Nothing
		Me.ContentPanel.Padding = New Global.System.Windows.Forms.Padding(8)
		Me.ContentPanel.Size = New Global.System.Drawing.Size(330, 300)
		Me.ContentPanel.TabIndex = 0
		Me.ContentPanel.UseGradientBackground = True
		'
		'CheckboxLayoutPanel
		'
		Me.CheckboxLayoutPanel.AutoSize = True
		Me.CheckboxLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.CheckboxLayoutPanel.BackColor = Global.System.Drawing.Color.Transparent
		Me.CheckboxLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
		Me.CheckboxLayoutPanel.DrawFrame = False
		Me.CheckboxLayoutPanel.GradientEnd = Global.System.Drawing.SystemColors.ButtonFace
		Me.CheckboxLayoutPanel.GradientStart = Global.System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer))
		Me.CheckboxLayoutPanel.Group = Nothing
		Me.CheckboxLayoutPanel.HideDisabledOptions = False
		Me.CheckboxLayoutPanel.HideWhenNoEnabledControls = False
		Me.CheckboxLayoutPanel.Location = New Global.System.Drawing.Point(8, 28)
		Me.CheckboxLayoutPanel.MiddleColor1 = Global.System.Drawing.Color.GhostWhite
		Me.CheckboxLayoutPanel.MiddleColor2 = Global.System.Drawing.Color.Linen
		Me.CheckboxLayoutPanel.Name = "CheckboxLayoutPanel"
		Me.CheckboxLayoutPanel.OptionsManager = Nothing
		Me.CheckboxLayoutPanel.Padding = New Global.System.Windows.Forms.Padding(0, 8, 0, 0)
		Me.CheckboxLayoutPanel.Size = New Global.System.Drawing.Size(314, 8)
		Me.CheckboxLayoutPanel.TabIndex = 8
		'
		'CenterLayoutPanel
		'
		Me.CenterLayoutPanel.AutoSize = True
		Me.CenterLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.CenterLayoutPanel.BackColor = Global.System.Drawing.Color.Transparent
		Me.CenterLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
		Me.CenterLayoutPanel.DrawFrame = False
		Me.CenterLayoutPanel.Group = Nothing
		Me.CenterLayoutPanel.HideDisabledOptions = False
		Me.CenterLayoutPanel.HideWhenNoEnabledControls = False
		Me.CenterLayoutPanel.Location = New Global.System.Drawing.Point(8, 18)
		Me.CenterLayoutPanel.Name = "CenterLayoutPanel"
		Me.CenterLayoutPanel.OptionsManager = Nothing
		Me.CenterLayoutPanel.Padding = New Global.System.Windows.Forms.Padding(0, 5, 0, 5)
		Me.CenterLayoutPanel.Size = New Global.System.Drawing.Size(314, 10)
		Me.CenterLayoutPanel.TabIndex = 7
		'
		'OptionsLayoutPanel
		'
		Me.OptionsLayoutPanel.AutoSize = True
		Me.OptionsLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.OptionsLayoutPanel.BackColor = Global.System.Drawing.Color.Transparent
		Me.OptionsLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
		Me.OptionsLayoutPanel.DrawFrame = False
		Me.OptionsLayoutPanel.Group = Nothing
		Me.OptionsLayoutPanel.HideDisabledOptions = False
		Me.OptionsLayoutPanel.HideWhenNoEnabledControls = False
		Me.OptionsLayoutPanel.Location = New Global.System.Drawing.Point(8, 8)
		Me.OptionsLayoutPanel.Name = "OptionsLayoutPanel"
		Me.OptionsLayoutPanel.OptionsManager = Nothing
		Me.OptionsLayoutPanel.Padding = New Global.System.Windows.Forms.Padding(0, 5, 0, 5)
		Me.OptionsLayoutPanel.Size = New Global.System.Drawing.Size(314, 10)
		Me.OptionsLayoutPanel.TabIndex = 6
		'
		'DynamicCategoryPanel
		'
		Me.AutoScroll = True
		Me.Controls.Add(Me.ContentPanel)
		Me.Margin = New Global.System.Windows.Forms.Padding(5)
		Me.Name = "DynamicCategoryPanel"
		Me.ContentPanel.ResumeLayout(False)
		Me.ContentPanel.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents ContentPanel As BasePanel
    Friend WithEvents CheckboxLayoutPanel As CenteredFlowLayoutPanel
    Friend WithEvents CenterLayoutPanel As BaseFlowLayoutPanel
    Friend WithEvents OptionsLayoutPanel As BaseFlowLayoutPanel

End Class
