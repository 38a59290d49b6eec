Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Collections.ObjectModel
Imports UICustomizer.Diagnostics

''' <summary>
''' Provides base functionality for a control that has two parts - a tabstrip for
''' selecting tabs/pages, and a "content" control.
''' </summary>
<Designer(GetType(TabControlDesigner))> _
Public Class BaseTabControl

  Public Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()


    ' Add any initialization after the InitializeComponent() call.
    TabStrip.ShowItemToolTips = (Not DesignMode)

    ' DesignMode is always False here because Site is not assigned yet; the Site setter sets the
    ' tooltip flag again.
    AddTabStripHandlers(TabStrip)

  End Sub

  Public Overrides Property Site() As ISite
    Get
      Return MyBase.Site

    End Get
    Set(ByVal value As ISite)
      MyBase.Site = value
      Me.TabStrip.ShowItemToolTips = IsNothing(value)

    End Set

  End Property

  ''' <summary>
  ''' Closing from the strip always asks the page first, so QueryClosePage can veto it.
  ''' </summary>
  Protected Overridable Sub OnTabCloseRequested(ByVal sender As Object, ByVal tab As Tab)
    Dim page As TabStripPage = Me.FindPageForTab(tab)
    If page IsNot Nothing Then
      Me.ClosePage(page, True)
    End If
  End Sub

  ''' <summary>
  ''' _pages holds pages in the order they were added. _selectedIndex is -1 when nothing is
  ''' selected, otherwise the position of _selectedPage in _pages.
  ''' </summary>
  Private _pages As New List(Of TabStripPage)
  Private _selectedIndex As Integer = -1
  Private _selectedPage As TabStripPage = Nothing


  ''' <summary>
  ''' Pages added before the handle exists leave the selection alone, so the first one is selected
  ''' here.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As EventArgs)

    If _pages.Count > 0 Then
      Me.SelectedIndex = 0

    Else
      Me.SelectedIndex = -1

    End If

    MyBase.OnLoad(e)

  End Sub


  Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)

    If TypeOf e.Control Is TabStripPage Then
      Dim page As TabStripPage = CType(e.Control, TabStripPage)

      page.Dock = DockStyle.Fill

      If Not _pages.Contains(page) Then
        _pages.Add(page)
      End If

      If page.Tab Is Nothing Then
        page.Tab = New Tab(page.Text)
      End If

      If Me.TabStrip IsNot Nothing Then
        Me.TabStrip.AddTab(page.Tab)

      End If

      ' Keeping the strip at the back of the z-order makes it dock first, so the filled page takes
      ' the remaining area instead of covering the strip.
      Me.TabStrip.SendToBack()


      If Me.IsHandleCreated Then
        Me.SelectedIndex = Me.TabCount - 1

      End If

    End If


    MyBase.OnControlAdded(e)

  End Sub

  Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)

    If TypeOf e.Control Is TabStripPage Then
      Dim page As TabStripPage = CType(e.Control, TabStripPage)


      If page.Tab IsNot Nothing AndAlso Me.TabStrip.Items.Contains(page.Tab) Then
        Me.TabStrip.RemoveTab(page.Tab)
      End If

      If _pages.Contains(page) Then
        _pages.Remove(page)

        ' Selection is kept by position, not by page. Example: three pages with index 2 selected;
        ' removing page 2 leaves two, so index 1 is selected. With index 0 selected and page 0
        ' removed, the page that moved into slot 0 is shown.
        If Me.SelectedIndex >= Me.TabCount Then
          Me.SelectedIndex = Me.TabCount - 1
        ElseIf Me.SelectedIndex >= 0 Then
          Me.SelectPage(_pages(Me.SelectedIndex))

        End If

      End If

    End If

    MyBase.OnControlRemoved(e)

  End Sub

  Protected Overridable Sub AddTabStripHandlers(ByVal tabStrip As TabStrip)
    If tabStrip IsNot Nothing Then
      AddHandler tabStrip.SelectedTabChanged, AddressOf TabStrip_SelectedTabChanged
      AddHandler tabStrip.TabCloseRequested, AddressOf Me.OnTabCloseRequested
    End If

  End Sub

  Protected Overridable Sub RemoveTabStripHandlers(ByVal tabStrip As TabStrip)
    If tabStrip IsNot Nothing Then
      RemoveHandler tabStrip.SelectedTabChanged, AddressOf TabStrip_SelectedTabChanged
      RemoveHandler tabStrip.TabCloseRequested, AddressOf Me.OnTabCloseRequested
    End If
  End Sub

  Private Sub TabStrip_SelectedTabChanged(ByVal sender As Object, ByVal tab As Tab)
    If tab Is Nothing Then
      Me.SelectedTab = Nothing

    Else
      Me.SelectedTab = Me.FindPageForTab(tab)

    End If

  End Sub

  Friend Function FindPageForTab(ByVal tab As Tab) As TabStripPage

    For Each page As TabStripPage In _pages
      If page.Tab Is tab Then Return page

    Next

    Return Nothing


  End Function

  Public Overridable ReadOnly Property TabPages() As ReadOnlyCollection(Of TabStripPage)
    Get
      ' A read-only wrapper over the live list; it reflects later adds and removes.
      Return _pages.AsReadOnly()

    End Get

  End Property

  Public ReadOnly Property TabCount() As Integer
    Get
      Return _pages.Count

    End Get


  End Property


  ''' <summary>
  ''' Values below -1 throw, but the exception is caught and only logged, so callers see no error.
  ''' An index past the end clears the selection and leaves the stored index at -1, not the given
  ''' value.
  ''' </summary>
  <Browsable(False)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property SelectedIndex() As Integer
    Get
      Return _selectedIndex

    End Get
    Set(ByVal value As Integer)

      Try
        If value <> _selectedIndex Then
          If value < -1 Then
            Throw New ArgumentOutOfRangeException("Index", value, "Index cannot be less than -1")

          End If

          ' SelectPage stores the index and raises SelectedIndexChanged, also when the page at
          ' value is the one already selected.
          If value < 0 OrElse value >= _pages.Count Then
            Me.SelectPage(Nothing)

          Else
            Me.SelectPage(_pages(value))

          End If


        End If

      Catch exc As Exception
        TraceService.HandleException(exc)

      End Try


    End Set


  End Property
  ''' <summary>
  ''' A page not in this control throws inside the Try and is only logged.
  ''' </summary>
  <Browsable(False)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property SelectedTab() As TabStripPage
    Get
      Return _selectedPage

    End Get
    Set(ByVal value As TabStripPage)

      Try
        If _selectedPage IsNot value Then
          If IsNothing(value) OrElse _pages.Contains(value) Then
            Me.SelectPage(value)

          Else
            Throw New ArgumentOutOfRangeException("page", "Specified page is not part of the collection.")

          End If

        End If

      Catch exc As Exception
        TraceService.HandleException(exc)

      End Try


    End Set

  End Property

  Public Sub NotifyOnClosing()
    For Each page As TabStripPage In Me.TabPages
      page.OnClosing()

    Next

  End Sub

  ''' <summary>
  ''' Closes each page that was open when it was called, in order; a page that vetoes its close
  ''' stays open and the rest are still closed.
  ''' </summary>
  Public Sub CloseAll(Optional ByVal queryCanClosePage As Boolean = True)

    For Each page As TabStripPage In Me.TabPages.ToArray
      Me.ClosePage(page, queryCanClosePage)
    Next


  End Sub

  ''' <summary>
  ''' With no page given, the selected page is closed; with none selected, the error is only logged.
  ''' CanClose starts True, so a page must set it False to veto; queryCanClosePage False skips the
  ''' veto.
  ''' </summary>
  Public Sub ClosePage(Optional ByVal page As TabStripPage = Nothing, _
                       Optional ByVal queryCanClosePage As Boolean = True)
    Dim args As New QueryClosePageArgs(True)

    Try
      If page Is Nothing Then page = Me.SelectedTab
      If page Is Nothing Then
        Throw New ArgumentNullException("page", "Invalid page specified.")

      End If

      If queryCanClosePage Then
        page.QueryClosePage(args)

      End If

      If args.CanClose Then
        Me.RemovePage(page)

      End If

    Catch ex As Exception
      TraceService.HandleException(ex)

    End Try

  End Sub

  Public Overridable Function RemovePage(ByVal text As String) As Boolean

    For Each page As TabStripPage In Me.TabPages
      If page.Text = text Then
        Return Me.RemovePage(page)

      End If

    Next

    Return False

  End Function


  ''' <summary>
  ''' OnClosing runs before the page leaves Controls and OnClosed after; any exception is logged and
  ''' reported as False, possibly after the page was already removed.
  ''' </summary>
  Public Overridable Function RemovePage(ByVal page As TabStripPage) As Boolean
    Dim success As Boolean = True

    Try
      If page Is Nothing Then
        Throw New ArgumentNullException("page", "Invalid page specified.")

      End If
      page.OnClosing()
      Me.Controls.Remove(page)
      page.OnClosed()


    Catch ex As Exception
      TraceService.HandleException(ex)
      success = False

    End Try

    Return success

  End Function

  ''' <summary>
  ''' Only a Nothing text falls back to the page Name; an empty string is kept as is.
  ''' </summary>
  Public Overridable Function AddPage(ByVal text As String) As TabStripPage
    Dim page As TabStripPage = CreatePage()
    If Me.Site IsNot Nothing AndAlso Me.Site.Container IsNot Nothing Then
      '' add the page to the site to ensure Ambient props flow down
      Me.Site.Container.Add(page)

    End If


    page.Text = If(IsNothing(text), If(String.IsNullOrEmpty(page.Name), String.Empty, page.Name), text)

    Me.AddPage(page)

    Return page


  End Function

  Public Overridable Sub AddPage(ByVal page As TabStripPage)

    '//Add new page to form.
    '//If we do not do the following, then the new page will not have the same Ambient Properties [such as Font] as other pages.
    '//This ambientalize the new page.
    If Me.Site IsNot Nothing AndAlso _
       Me.Site.Container IsNot Nothing AndAlso _
       (page.Site Is Nothing OrElse page.Site.Container IsNot Me.Site.Container) Then

      Me.Site.Container.Add(page)

    End If

    Me.Controls.Add(page)

  End Sub

  Protected Overridable Function CreatePage() As TabStripPage
    Return New TabStripPage

  End Function

  Protected Overridable Sub SelectPage(ByVal newPage As TabStripPage)

    '//Set the visible state of the pages
    If _selectedPage IsNot Nothing Then _selectedPage.Visible = False
    If newPage IsNot Nothing Then newPage.Visible = True

    '//The the old page is gone, set the new page
    _selectedPage = newPage

    '//Update tab strip to new tab if anyone else changes the SelectedIndex
    '// except this procedure.  This is necessary in case the SelectedIndex
    '// changes due to changes in the tabstrip (double clicking to close
    '// an open page, for instance).
    If _selectedPage Is Nothing Then
      _selectedIndex = -1
      Me.TabStrip.SelectedTab = Nothing

      '//Tell the client that the selected index changed
      Me.OnSelectedIndexChanged(EventArgs.Empty)

    Else
      _selectedIndex = _pages.IndexOf(_selectedPage)
      Me.TabStrip.SelectedTab = _selectedPage.Tab

      '//Tell the client that the selected index changed
      Me.OnSelectedIndexChanged(EventArgs.Empty)

    End If

  End Sub

  ''' <summary>
  ''' Selects a tab by specifying its index
  ''' </summary>
  ''' <param name="index">Index of tab to select</param>
  ''' <remarks>If index is out of range, the selection will be nothing</remarks>
  Public Sub SelectTab(ByVal index As Integer)
    Me.SelectedIndex = index

  End Sub

  Public Sub SelectTab(ByVal name As String)
    ' Looks the page up by its control Name, not by its tab text.
    Dim page As TabStripPage = TryCast(Me.Controls(name), TabStripPage)
    Try
      If page Is Nothing Then
        Throw New ArgumentNullException("name", "No page by that name was found.")

      Else
        Me.SelectedTab = page

      End If


    Catch ex As Exception
      TraceService.HandleException(ex)

    End Try

  End Sub

  Public Sub SelectTab(ByVal page As TabStripPage)
    Me.SelectedTab = page

  End Sub

  Public Class QueryClosePageArgs
    Public Sub New()
      Me.New(False)
    End Sub
    Public Sub New(ByVal canClose As Boolean)
      Me.CanClose = canClose
    End Sub
    Public CanClose As Boolean
  End Class

#Region "Events"

  ''' <summary>Fires when a new page is selected</summary>
  Public Event SelectedIndexChanged As EventHandler

  Protected Overridable Sub OnSelectedIndexChanged(ByVal e As EventArgs)
    RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
  End Sub


#End Region 'Events


End Class
