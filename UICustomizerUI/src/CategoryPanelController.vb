' Holds category panels, shows one at a time and combines their dirty state. Callers fill Panels.
' SelectCategory picks a panel by case-insensitive name or by index and falls back to a "Category
' Not Found" panel. A panel becomes a child on its first selection, and at that point
' OnControlAdded subscribes to its IsDirtyChanged. Every element that reports dirty is kept in
' dirtyElements, and IsDirty stays true while the list is not empty.
Partial Public Class CategoryPanelController
    Inherits System.Windows.Forms.Panel

    Public Delegate Sub IsDirtyChangedEventHandler(ByVal sender As CategoryPanelController, ByVal dirty As Boolean)
    Public Event IsDirtyChanged As IsDirtyChangedEventHandler

    Private _panels As List(Of BaseCategoryPanel)
    Private _selectedPanel As BaseCategoryPanel
    ''' <summary>
    ''' Handed to MatchPanelByName through a field because List.Find takes a one-argument predicate;
    ''' every caller sets it just before calling Find.
    ''' </summary>
    Private matchName As String
    ''' <summary>
    ''' Not part of Panels, so SetSelectedPanel never hides it; a later selection covers it through
    ''' BringToFront instead.
    ''' </summary>
    Private noPanel As BaseCategoryPanel
    Private dirtyElements As New List(Of UI.Interfaces.IUICElement)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _panels = New List(Of BaseCategoryPanel)
        noPanel = New BaseCategoryPanel()
        Dim notFoundLabel As New Label
        With notFoundLabel
            .Text = "Category Not Found"
            .TextAlign = ContentAlignment.TopCenter
            .AutoSize = False
            .Dock = DockStyle.Fill
            noPanel.Controls.Add(notFoundLabel)
        End With
        noPanel.Dock = DockStyle.Fill

    End Sub

    Public Sub ClearAll()
        For Each p As BaseCategoryPanel In Panels
            p.Dispose()
        Next
        Panels.Clear()
        ' Also reports not dirty, because the elements tracked so far belonged to the removed
        ' panels.
        ResetDirtyElements()
    End Sub

    Public ReadOnly Property Panels() As List(Of BaseCategoryPanel)
        Get
            Return _panels
        End Get
    End Property
    Default Public ReadOnly Property Panel(ByVal name As String) As BaseCategoryPanel
        Get
            ' An empty or null name gives Nothing, and so does a name that matches no panel.
            If String.IsNullOrEmpty(name) Then Return Nothing
            matchName = name
            Return _panels.Find(AddressOf MatchPanelByName)
        End Get

    End Property

    Friend ReadOnly Property IsDirty() As Boolean
        Get
            Return dirtyElements.Count > 0
        End Get
    End Property

    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        ' Only ICategoryPanel children are subscribed, and they are unsubscribed when removed.
        If TypeOf e.Control Is UICustomizer.UI.Interfaces.ICategoryPanel Then
            AddPanelHandlers(e.Control)
        End If

        MyBase.OnControlAdded(e)
    End Sub
    Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)
        If TypeOf e.Control Is UICustomizer.UI.Interfaces.ICategoryPanel Then
            RemovePanelHandlers(e.Control)
        End If

        MyBase.OnControlRemoved(e)
    End Sub

    Private Sub AddPanelHandlers(ByVal panel As UICustomizer.UI.Interfaces.ICategoryPanel)
        If panel Is Nothing Then Return

        AddHandler panel.IsDirtyChanged, AddressOf Panel_DirtyChanged
    End Sub
    Private Sub RemovePanelHandlers(ByVal panel As UICustomizer.UI.Interfaces.IUICElement)
        If panel Is Nothing Then Return

        RemoveHandler panel.IsDirtyChanged, AddressOf Panel_DirtyChanged
    End Sub

    Private Sub Panel_DirtyChanged(ByVal sender As UI.Interfaces.IUICElement, ByVal dirty As Boolean)
        ' Dirtiness is counted per element. For example, when two panels report dirty and one then
        ' reports clean, the count goes 2 then 1, and IsDirty stays true. The event fires on every
        ' report, even when the total does not change.
        If dirty Then
            AddDirtyElement(sender)
        Else
            RemoveDirtyElement(sender)
        End If
        RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
    End Sub

    Private Sub AddDirtyElement(ByVal element As UI.Interfaces.IUICElement)
        ' Repeated dirty reports from the same element are counted once.
        If element Is Nothing OrElse dirtyElements.Contains(element) Then Return
        dirtyElements.Add(element)
    End Sub
    Private Sub RemoveDirtyElement(ByVal element As UI.Interfaces.IUICElement)
        If dirtyElements.Contains(element) Then
            dirtyElements.Remove(element)
        End If
    End Sub

    Friend Sub ResetDirtyElements()
        dirtyElements.Clear()
        ' Not dirty is always reported, even when the list was already empty.
        RaiseEvent IsDirtyChanged(Me, False)
    End Sub

    Public Sub SelectCategory(ByVal categoryName As String)
        matchName = categoryName
        Dim found As BaseCategoryPanel = _panels.Find(AddressOf MatchPanelByName)
        ' An unknown name shows the not-found panel rather than leaving the previous one on
        ' screen.
        If found Is Nothing Then found = noPanel
        SetSelectedPanel(found)
    End Sub

    Public Sub SelectCategory(ByVal index As Integer)
        If index >= 0 AndAlso index < _panels.Count Then
            SetSelectedPanel(_panels.Item(index))
        Else
            SetSelectedPanel(noPanel)
        End If
    End Sub

    Private Sub SetSelectedPanel(ByVal panel As BaseCategoryPanel)
        ' Selecting the current panel again does nothing. Otherwise the panel is docked and added
        ' on first use, shown and brought to the front, and every other panel in Panels is hidden.
        If Not _selectedPanel Is panel Then
            If Not Me.Controls.Contains(panel) Then
                panel.Dock = DockStyle.Fill
                Me.Controls.Add(panel)
            End If

            _selectedPanel = panel
            _selectedPanel.Visible = True
            panel.PerformLayout()

            _selectedPanel.BringToFront()

            For Each p As Windows.Forms.Panel In Panels
                If Not p Is panel Then p.Visible = False
            Next
        End If
    End Sub

    Private Function MatchPanelByName(ByVal panel As BaseCategoryPanel) As Boolean
        ' Compares in lower case, so "Display" matches a category named "display".
        Return matchName.ToLower() = panel.Category.Name.ToLower()
    End Function
End Class
