Public Class CustomSplitContainer
  Inherits SplitContainer

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New()
    MyBase.New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Only defers to the base painting, so drawing matches SplitContainer.
  ''' </summary>
  Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
    MyBase.OnPaint(e)
  End Sub

End Class
