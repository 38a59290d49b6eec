<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseTabControl
    Inherits System.Windows.Forms.UserControl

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
        Me.TabStrip = New UICustomizer.UI.TabStrip
        Me.SuspendLayout()
        '
        'TabStrip
        '
        Me.TabStrip.CanOverflow = False
        Me.TabStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TabStrip.ImageScalingSize = New System.Drawing.Size(12, 12)
        Me.TabStrip.Location = New System.Drawing.Point(0, 0)
        Me.TabStrip.Name = "TabStrip"
        Me.TabStrip.Size = New System.Drawing.Size(506, 27)
        Me.TabStrip.TabIndex = 0
        Me.TabStrip.Text = "TabStrip"
        '
        'BaseTabControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Controls.Add(Me.TabStrip)
        Me.Name = "BaseTabControl"
        Me.Size = New System.Drawing.Size(506, 294)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabStrip As UICustomizer.UI.TabStrip

End Class
