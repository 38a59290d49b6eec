Imports System.ComponentModel

''' <summary>
''' A page of a BaseTabControl; its Text shows on its Tab.
''' </summary>
<DesignerCategory("code"), ToolboxItem(False)> _
Public Class TabStripPage
  Inherits Panel

  Private _tab As Tab

  Public Sub New()
    Me.New(String.Empty)
  End Sub

  Public Sub New(ByVal text As String)
    MyBase.New()
    Initialize(text)
  End Sub

  ''' <summary>Runs from the constructor: creates the tab, then sets the text.</summary>
  Protected Overridable Sub Initialize(ByVal text As String)
    InitTab()
    Me.Text = text
  End Sub

  Protected Overridable Sub InitTab()
    Me.Tab = New Tab
  End Sub

  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property Tab() As Tab
    Get
      Return _tab
    End Get
    Set(ByVal value As Tab)
      _tab = value
      If value IsNot Nothing Then value.Text = Me.Text
    End Set
  End Property

  <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
  Public Overrides Property Text() As String
    Get
      Return MyBase.Text
    End Get
    Set(ByVal value As String)
      MyBase.Text = value
      If _tab IsNot Nothing Then _tab.Text = value
    End Set
  End Property

  ''' <summary>Runs before the page leaves its tab control.</summary>
  Friend Overridable Sub OnClosing()
  End Sub

  ''' <summary>Runs after the page has left its tab control.</summary>
  Friend Overridable Sub OnClosed()
  End Sub

  ''' <summary>A page may set CanClose False to stay open.</summary>
  Friend Overridable Sub QueryClosePage(ByVal args As BaseTabControl.QueryClosePageArgs)
  End Sub

End Class
