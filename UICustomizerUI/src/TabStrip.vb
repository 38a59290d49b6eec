Imports System.ComponentModel

''' <summary>
''' The strip of tabs of a BaseTabControl, drawn by TabStripProfessionalRenderer. A click on a
''' tab selects it (the selected tab is Checked) and a double click asks to close it.
''' </summary>
<DesignerCategory("code")> _
Public Class TabStrip
  Inherits ToolStrip

  Public Event SelectedTabChanged(ByVal sender As Object, ByVal tab As Tab)
  Public Event TabCloseRequested(ByVal sender As Object, ByVal tab As Tab)

  Private _selectedTab As Tab
  Private _tabOverlap As Integer = 8

  Public Sub New()
    MyBase.New()
    Me.Renderer = New TabStripProfessionalRenderer
  End Sub

  ''' <summary>Width of the slanted start of each tab, before its text.</summary>
  <DefaultValue(8)> _
  Public Property TabOverlap() As Integer
    Get
      Return _tabOverlap
    End Get
    Set(ByVal value As Integer)
      _tabOverlap = value
      Me.PerformLayout()
    End Set
  End Property

  ''' <summary>The bounds of the items that are not tabs; empty when there are none.</summary>
  <Browsable(False)> _
  Public ReadOnly Property StaticItemBounds() As Rectangle
    Get
      Dim result As Rectangle = Rectangle.Empty
      For Each item As ToolStripItem In Me.Items
        If Not TypeOf item Is Tab AndAlso item.Available Then
          result = If(result.IsEmpty, item.Bounds, Rectangle.Union(result, item.Bounds))
        End If
      Next
      Return result
    End Get
  End Property

  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property SelectedTab() As Tab
    Get
      Return _selectedTab
    End Get
    Set(ByVal value As Tab)
      If value IsNot _selectedTab Then
        If _selectedTab IsNot Nothing Then _selectedTab.Checked = False
        _selectedTab = value
        If value IsNot Nothing Then value.Checked = True
        Me.Invalidate()
      End If
    End Set
  End Property

  Public Sub AddTab(ByVal tab As Tab)
    AddHandler tab.Click, AddressOf Tab_Click
    AddHandler tab.DoubleClick, AddressOf Tab_DoubleClick
    Me.Items.Add(tab)
  End Sub

  Public Sub RemoveTab(ByVal tab As Tab)
    RemoveHandler tab.Click, AddressOf Tab_Click
    RemoveHandler tab.DoubleClick, AddressOf Tab_DoubleClick
    If tab Is _selectedTab Then Me.SelectedTab = Nothing
    Me.Items.Remove(tab)
  End Sub

  Private Sub Tab_Click(ByVal sender As Object, ByVal e As EventArgs)
    Me.SelectedTab = DirectCast(sender, Tab)
    RaiseEvent SelectedTabChanged(Me, Me.SelectedTab)
  End Sub

  Private Sub Tab_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    RaiseEvent TabCloseRequested(Me, DirectCast(sender, Tab))
  End Sub

End Class
