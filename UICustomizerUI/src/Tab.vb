Imports System.ComponentModel

''' <summary>
''' A tab of a TabStrip. A right click raises OnContextMenu with the cursor's screen position.
''' </summary>
<DesignerCategory("code")> _
Public Class Tab
  Inherits ToolStripButton

  Public Event OnContextMenu(ByVal sender As Object, ByVal screenCursorLocation As Point)

  Public Sub New()
    Me.New(String.Empty)
  End Sub

  Public Sub New(ByVal text As String)
    MyBase.New(text)
    Me.DoubleClickEnabled = True
  End Sub

  ''' <summary>
  ''' The strip's TabOverlap is added to the width, as the renderer starts the text after it.
  ''' </summary>
  Public Overrides Function GetPreferredSize(ByVal constrainingSize As Size) As Size
    Dim size As Size = MyBase.GetPreferredSize(constrainingSize)
    Dim strip As TabStrip = TryCast(Me.Owner, TabStrip)
    If strip IsNot Nothing Then size.Width += strip.TabOverlap
    Return size
  End Function

  Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
    MyBase.OnMouseUp(e)
    If e.Button = MouseButtons.Right Then RaiseEvent OnContextMenu(Me, Control.MousePosition)
  End Sub

End Class
