' Hosts document pages, each holding one loaded configuration file. LoadConfig either opens a file
' into a new page or reloads the page that already has it, then loads the file's includes through
' LoadConfig in turn. DirtyImage and CleanImage set on the control are copied to each document
' page, both when an image changes and when a page is added. Page FileLoaded and FileClosed events
' are raised again as this control's own events. Removing a page raises FileClosed with its path
' and detaches its handlers.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports UICustomizer.ShellMgmt
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports System.IO

Imports UICustomizer.Diagnostics

<Designer(GetType(TabControlDesigner))> _
Public Class DocumentTabControl
  Inherits BaseTabControl

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    CustomInit()

  End Sub

  Private Sub CustomInit()

    '//Set up the file marked as dirty image, where the Windows Forms assembly holds one
    If GetType(Control).Assembly.GetManifestResourceInfo(GetType(Control).Namespace & ".DataGridRow.pencil.bmp") Is Nothing Then Return
    Dim bm As New Bitmap(GetType(Control), "DataGridRow.pencil.bmp")
    bm.MakeTransparent()

    ' Going through the property copies the image to any existing pages; pages added later get it
    ' in OnControlAdded.
    Me.DirtyImage = bm

  End Sub

    ''' <summary>
    ''' LoadConfig attaches these before the page loads its file, so events raised during loading
    ''' are already relayed; it detaches them again if loading fails.
    ''' </summary>
    Private Sub AddPageHandlers(ByVal page As DocumentTabPage)
        If page IsNot Nothing Then
            AddHandler page.FileClosed, AddressOf Page_FileClosed
            AddHandler page.FileLoaded, AddressOf Page_FileLoaded

        End If


    End Sub

    Private Sub RemovePageHandlers(ByVal page As DocumentTabPage)
        If page IsNot Nothing Then
            RemoveHandler page.FileClosed, AddressOf Page_FileClosed
            RemoveHandler page.FileLoaded, AddressOf Page_FileLoaded

        End If

    End Sub

  Public Property DirtyImage() As Image
    Get
      Return _dirtyImage

    End Get
    Set(ByVal value As Image)
      If value IsNot _dirtyImage Then
        _dirtyImage = value

        ' Iterates the shadowed TabPages, which holds only DocumentTabPage instances, so other
        ' page types are not touched.
        For Each page As DocumentTabPage In Me.TabPages
          page.DirtyImage = Me.DirtyImage

        Next


      End If

    End Set

  End Property
  Private _dirtyImage As Image

  Public Property CleanImage() As Image
    Get
      Return _cleanImage

    End Get
    Set(ByVal value As Image)
      If value IsNot _cleanImage Then
        _cleanImage = value

        For Each page As DocumentTabPage In Me.TabPages
          page.CleanImage = Me.CleanImage

        Next


      End If

    End Set


  End Property
  Private _cleanImage As Image

  ''' <summary>
  ''' Builds a new list on each call, so changing it does not change the control.
  ''' </summary>
  Public ReadOnly Property DirtyDocs() As List(Of DocumentTabPage)
    Get
      Dim result As New List(Of DocumentTabPage)
      For Each page As DocumentTabPage In Me.TabPages
        If page.IsDirty Then result.Add(page)

      Next

      Return result


    End Get
  End Property

#Region "Events"

  Public Event FileLoaded(ByVal sender As Object, ByVal filePath As String)

  Public Event FileClosed(ByVal sender As Object, ByVal filePath As String)

#End Region 'Events

  Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)

    If TypeOf e.Control Is DocumentTabPage Then
      Dim page As DocumentTabPage = CType(e.Control, DocumentTabPage)

      ' Images are copied before the base call, which adds the tab and may select it.
      page.DirtyImage = Me.DirtyImage
      page.CleanImage = Me.CleanImage


    End If

    MyBase.OnControlAdded(e)

  End Sub

  Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)

    If TypeOf e.Control Is DocumentTabPage Then
      Dim page As DocumentTabPage = CType(e.Control, DocumentTabPage)

      ' FileClosed is raised only for pages that have a config path.
      If Not String.IsNullOrEmpty(page.ConfigFile) Then
        RaiseEvent FileClosed(Me, page.ConfigFile)

      End If

            RemovePageHandlers(page)


    End If

    MyBase.OnControlRemoved(e)

  End Sub

  Public ReadOnly Property OpenFiles() As List(Of String)
    Get
      Dim result As New List(Of String)

      For Each page As DocumentTabPage In Me.TabPages
        result.Add(page.ConfigFile)

      Next

      Return result


    End Get

  End Property

  Public Function GetPageForConfig(ByVal configFilePath As String) As DocumentTabPage
    Dim result As DocumentTabPage = Nothing

    For Each page As DocumentTabPage In Me.TabPages
      ' Matching ignores case but the paths are not normalized, so two spellings of the same file
      ' are treated as different. There is no early exit, so if several pages match, the last one
      ' is returned.
      If page.ConfigFile.ToUpper = configFilePath.ToUpper Then
        result = page

      End If

    Next

    Return result

  End Function


  ''' <summary>
  ''' Shadows does not override, so code holding a BaseTabControl reference still gets the
  ''' unfiltered base list.
  ''' </summary>
  Public Shadows ReadOnly Property TabPages() As ReadOnlyCollection(Of DocumentTabPage)
    Get
      Dim result As New List(Of DocumentTabPage)
      For Each page As TabStripPage In MyBase.TabPages
        If TypeOf page Is DocumentTabPage Then result.Add(CType(page, DocumentTabPage))

      Next

      Return result.AsReadOnly()

    End Get

  End Property

  Protected Overrides Function CreatePage() As TabStripPage
    Return New DocumentTabPage

  End Function

  Public Function LoadConfig(ByVal configFilePath As String) As Boolean
    Dim success As Boolean = False

    Try
      ' File.Exists is False for Nothing or empty paths as well, so these end in the message box.
      If File.Exists(configFilePath) Then
        Dim page As DocumentTabPage = Me.GetPageForConfig(configFilePath)
        If page Is Nothing Then
          ' The page joins Controls only after its file loads, so a failed load never shows a tab;
          ' the page is disposed instead.
          page = CType(Me.CreatePage(), DocumentTabPage)
          page.Text = Path.GetFileName(configFilePath)
                    page.TooltipText = Path.GetFullPath(configFilePath)

                    AddPageHandlers(page)
                    success = page.LoadConfig(configFilePath, True)
                    If success Then
                        ' The page is added before its includes are loaded, so GetPageForConfig
                        ' finds it. For example, if A includes B and B includes A, loading B skips
                        ' A, and the recursion stops.
                        Me.AddPage(page)
                        '//Load any included files that exist
                        Me.LoadIncludeFiles(page.OptionsManager.Includes.ToArray, page.OptionsManager.ShellManager.ShellFolder, configFilePath)

                    Else
                        RemovePageHandlers(page)
                        page.Dispose()
                    End If

                Else
                    '//We already have a page with this config loaded, so switch to 
                    '//that tab and attempt to "reload" it
                    success = page.Reload(True)
                    ' The return value comes from Reload, but the page is selected whatever Reload
                    ' returns.
                    Me.SelectedTab = page

        End If

      Else
        MsgBox("File " & configFilePath & " does not exist.", MsgBoxStyle.Exclamation, "Load Configuration File")
        success = False

      End If


    Catch ex As Exception
      ' success keeps the value it had when the exception occurred, so an exception raised while
      ' loading includes still returns True.
      TraceService.HandleException(ex, CType(MethodBase.GetCurrentMethod(), MethodInfo), True)

    End Try

    Return success

  End Function

  Private Sub LoadIncludeFiles(ByVal includes() As FileElement, ByVal shellFolder As String, ByVal configFilePath As String)
    Dim includePath As String
    Dim replacements As New System.Collections.Specialized.StringDictionary
    ' Token values for ConfigManager.ReplaceTokens: the shell folder from the page's options and
    ' the directory of the including file.
    replacements("ShellFolder") = shellFolder
    replacements("ThisFolder") = Path.GetDirectoryName(configFilePath)

    For Each fe As FileElement In includes
      '//expand macros and make path full/rooted
      includePath = PathUtils.FullPath(ConfigManager.ReplaceTokens(fe.Path, replacements), Path.GetDirectoryName(configFilePath))

      If Me.GetPageForConfig(includePath) Is Nothing Then
        If File.Exists(includePath) Then
          ' Recursive: includes of this include are loaded in turn.
          Me.LoadConfig(includePath)

        ElseIf fe.Required Then
          MsgBox("File " & Path.GetFileName(configFilePath) & " specifies include file " & includePath & "; this file was not found and will not be loaded.", _
            MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Load Included Configuration")

        End If

      End If

    Next

  End Sub

  ''' <summary>
  ''' With no page given, this acts on the selected tab and does nothing when no tab is selected.
  ''' CType throws if the selected page is not a DocumentTabPage; RestoreSettings and SaveFile
  ''' resolve the page the same way.
  ''' </summary>
  Public Sub BackupSettings(Optional ByVal page As DocumentTabPage = Nothing)
    Dim config As DocumentTabPage = Nothing
    If page Is Nothing Then
      config = CType(Me.SelectedTab, DocumentTabPage)

    Else
      config = page

    End If
    If config IsNot Nothing Then
      config.BackupSettings()

    End If

  End Sub

  Public Sub RestoreSettings(Optional ByVal page As DocumentTabPage = Nothing)
    Dim config As DocumentTabPage = Nothing
    If page Is Nothing Then
      config = CType(Me.SelectedTab, DocumentTabPage)

    Else
      config = page

    End If
    If config IsNot Nothing Then
      config.RestoreSettings()

    End If

  End Sub

  Public Sub SaveFile(Optional ByVal page As DocumentTabPage = Nothing)
    Dim config As DocumentTabPage = Nothing
    If page Is Nothing Then
      config = CType(Me.SelectedTab, DocumentTabPage)

    Else
      config = page

    End If
    If config IsNot Nothing Then config.SaveChanges(False)

  End Sub

    ''' <summary>
    ''' The control is passed as sender, so handlers see the control, not the page that raised the
    ''' event.
    ''' </summary>
    Private Sub Page_FileLoaded(ByVal sender As Object, ByVal filePath As String)
        RaiseEvent FileLoaded(Me, filePath)

    End Sub

    Private Sub Page_FileClosed(ByVal sender As Object, ByVal filePath As String)
        RaiseEvent FileClosed(Me, filePath)

    End Sub

End Class
