Imports UICustomizer.ShellMgmt

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DynamicRecordPanel
    Inherits BasePanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.headerPanel = New System.Windows.Forms.Panel()
        Me.RecordList = New System.Windows.Forms.TableLayoutPanel()
        Me.SuspendLayout()
        '
        'headerPanel
        '
        Me.headerPanel.AutoSize = True
        Me.headerPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.headerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.headerPanel.Location = New System.Drawing.Point(8, 8)
        Me.headerPanel.Margin = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.headerPanel.Name = "headerPanel"
        Me.headerPanel.Padding = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.headerPanel.Size = New System.Drawing.Size(366, 6)
        Me.headerPanel.TabIndex = 0
        '
        'RecordList
        '
        Me.RecordList.AutoSize = True
        Me.RecordList.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.RecordList.ColumnCount = 2
        Me.RecordList.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RecordList.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RecordList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecordList.Location = New System.Drawing.Point(8, 14)
        Me.RecordList.Name = "RecordList"
        Me.RecordList.RowCount = 2
        Me.RecordList.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RecordList.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RecordList.Size = New System.Drawing.Size(366, 162)
        Me.RecordList.TabIndex = 1
        '
        'DynamicRecordPanel
        '
        Me.AutoSize = True
        Me.Controls.Add(Me.RecordList)
        Me.Controls.Add(Me.headerPanel)
        Me.Name = "DynamicRecordPanel"
        Me.Size = New System.Drawing.Size(382, 184)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents headerPanel As System.Windows.Forms.Panel
    Friend WithEvents RecordList As System.Windows.Forms.TableLayoutPanel

End Class
