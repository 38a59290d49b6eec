' This is the main window of a configuration editor. It hosts the Documents tab control, keeps a
' recent-files list in the File menu, restores the window size and the previously open documents
' at startup, and asks about unsaved documents before closing. Documents raises FileLoaded and
' FileClosed; their handlers update the recent-files list and the workspace's LoadedDocuments, and
' they refresh the menu states. Recent-file entries sit above MRUListSeparator in the menu, and
' every index calculation depends on that separator. During FormClosing, isClosing is set before
' tabs are cleaned up, so files closed from then on stay in the saved workspace.
Imports System.Reflection
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics
Imports UICustomizer.UI

Public Class frmMain
    Private exceptionCount As Integer
    ''' <summary>
    ''' Comes from ConfigManager at load. Its LoadedDocuments holds the open files as paths relative
    ''' to the settings folder, and those paths are reopened at the next start.
    ''' </summary>
    Private workSpace As UICWorkspaceElement
    ''' <summary>
    ''' Holds the last loaded path and is the start point of the Open dialog. While it is empty,
    ''' BrowseForConfigFile starts at Core.config in the settings folder.
    ''' </summary>
    Private lastOpenFile As String = String.Empty

    ''' <summary>
    ''' Outcome of the save prompt: the documents that were dirty, the ones the user picked, the
    ''' ones that actually saved, and the dialog result. The dialog result stays None when nothing
    ''' was dirty.
    ''' </summary>
    Private Class QuerySaveDocsResult
        Public Success As Boolean
        Public DirtyDocs As New List(Of DocumentTabPage)
        Public DocsSelectedToSave As New List(Of DocumentTabPage)
        Public SavedDocs As New List(Of DocumentTabPage)
        Public DialogResult As DialogResult
    End Class

    ''' <summary>
    ''' A menu item whose Text is a shortened path built with CompactPathLen, while FullPath keeps
    ''' the real path used for loading, matching and saving.
    ''' </summary>
    Private Class MRUItem : Inherits ToolStripMenuItem
        Public Const CompactPathLen As Integer = 45
        Private _fullPath As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub

        Public Sub New(ByVal image As Image)
            MyBase.New(image)
        End Sub

        Public Sub New(ByVal text As String, ByVal image As Image)
            MyBase.New(text, image)
        End Sub

        Public Sub New(ByVal text As String, ByVal image As Image, ByVal onClick As EventHandler)
            MyBase.New(text, image, onClick)
        End Sub

        Public Sub New(ByVal text As String, ByVal image As Image, ByVal onClick As EventHandler, ByVal name As String)
            MyBase.New(text, image, onClick, name)
        End Sub

        Public Sub New(ByVal text As String, ByVal image As Image, ByVal ParamArray dropDownItems() As ToolStripItem)
            MyBase.New(text, image, dropDownItems)
        End Sub

        Public Sub New(ByVal text As String, ByVal image As Image, ByVal onClick As EventHandler, ByVal shortcutKeys As Keys)
            MyBase.New(text, image, onClick, shortcutKeys)
        End Sub

        Public Sub New(ByVal text As String, ByVal fullPath As String)
            Me.New(text, fullPath, Nothing)
        End Sub

        ''' <summary>
        ''' These are the only constructors that store a path. The click handler is optional and is
        ''' attached only when one is given.
        ''' </summary>
        Public Sub New(ByVal text As String, ByVal fullPath As String, ByVal onClick As EventHandler)
            MyBase.New(text)
            _fullPath = fullPath
            If onClick IsNot Nothing Then
                AddHandler Click, onClick
            End If
        End Sub

        Public Property FullPath() As String
            Get
                Return _fullPath
            End Get
            Set(ByVal value As String)
                _fullPath = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Entries fill indices 0 up to just before the separator, so an empty list gives -1. For
    ''' example, a separator at index 3 means three entries at 0 to 2 and a result of 2.
    ''' </summary>
    Private ReadOnly Property LastMRUItemIndex() As Integer
        Get
            Return MRUToolstripItem.DropDownItems.IndexOf(MRUListSeparator) - 1
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the list from the stored paths, appending each one so the stored order is kept top
    ''' to bottom. Stored relative paths are resolved against the settings folder.
    ''' </summary>
    Private Sub LoadMRU()
        MRUToolstripItem.Enabled = False
        ClearMRU()
        Dim file As String
        For Each file In ConfigManager.MRU
            AddToMRU(PathUtils.FullPath(file, ConfigManager.SettingsFolder), False)
        Next
    End Sub

    Private Sub ClearMRU()
        ' Removes from the last entry back to index 0 so earlier indices stay valid. With an empty
        ' list the loop starts at -1 and does nothing.
        For index As Integer = LastMRUItemIndex To 0 Step -1
            MRUToolstripItem.DropDownItems.RemoveAt(index)
        Next
        MRUToolstripItem.Enabled = False
    End Sub

    Private Sub AddToMRU(ByVal fileName As String, Optional ByVal moveToFront As Boolean = False)
        Dim newMRU As New MRUItem(PathUtils.CompactPath(fileName, MRUItem.CompactPathLen), fileName, AddressOf MRUItem_Click)
        newMRU.ToolTipText = fileName
        ' Any entry for the same path, matched case-insensitively, goes first, so reopening a file
        ' moves it instead of duplicating it.
        RemoveFromMRU(fileName)
        If moveToFront Then
            MRUToolstripItem.DropDownItems.Insert(0, newMRU)
        Else
            ' Appends directly above the separator, below the existing entries.
            MRUToolstripItem.DropDownItems.Insert(LastMRUItemIndex + 1, newMRU)
        End If
        ' Holds the list to MRU_LENGTH entries. One more item is dropped at once. While loading,
        ' that is the item just appended, so only the first MRU_LENGTH stored paths survive.
        If LastMRUItemIndex >= ConfigManager.MRU_LENGTH Then
            MRUToolstripItem.DropDownItems.RemoveAt(LastMRUItemIndex)
        End If
        MRUToolstripItem.Enabled = True
    End Sub

    Private Sub RemoveFromMRU(ByVal file As String)
        Dim item As MRUItem = GetMRUEntry(file)
        If item IsNot Nothing Then
            MRUToolstripItem.DropDownItems.Remove(item)
            ' Disables the parent menu once the last entry is gone.
            MRUToolstripItem.Enabled = (LastMRUItemIndex >= 0)
        End If
    End Sub

    ''' <summary>
    ''' Stores entries top first as paths relative to the settings folder, so LoadMRU rebuilds the
    ''' same order.
    ''' </summary>
    Private Sub SaveMRU()
        Dim mru As New List(Of String)
        For Each item As ToolStripItem In MRUToolstripItem.DropDownItems
            If TypeOf item Is MRUItem Then
                mru.Add(PathUtils.RelativePath(ConfigManager.SettingsFolder, DirectCast(item, MRUItem).FullPath, 3, PathUtils.RelativePathAttributes.Prefix, PathUtils.RelativePathAttributes.Relative))
            End If
        Next
        ConfigManager.MRU = mru
    End Sub

    Private Function GetMRUEntry(ByVal fileName As String) As MRUItem
        For Each item As ToolStripItem In MRUToolstripItem.DropDownItems
            ' Both sides are lower-cased, so paths that differ only in case count as the same
            ' file.
            If TypeOf item Is MRUItem AndAlso DirectCast(item, MRUItem).FullPath.ToLower = fileName.ToLower Then
                Return DirectCast(item, MRUItem)
            End If
        Next
        Return Nothing
    End Function

    Private Sub MRUItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As MRUItem = TryCast(sender, MRUItem)
        If item IsNot Nothing Then
            ' Loading goes through Documents, whose FileLoaded event then moves this entry to the
            ' top.
            Documents.LoadConfig(item.FullPath)
        End If
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenToolStripMenuItem.Click
        Dim path As String
        path = BrowseForConfigFile(lastOpenFile)
        If Not String.IsNullOrEmpty(path) Then
            Documents.LoadConfig(path)
        End If
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolStripMenuItem.Click
        Documents.SaveFile(Nothing)
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutToolStripMenuItem.Click
        Dim aboutDlg As New frmHelpAbout()
        aboutDlg.ShowDialog(Me)
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Documents.SaveFile(Nothing)
    End Sub

    Private Sub BackupToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackupToolStripMenuItem.Click
        Me.Documents.BackupSettings(Nothing)
    End Sub

    Private Sub RestoreToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RestoreToolStripMenuItem.Click
        Me.Documents.RestoreSettings(Nothing)
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Documents.ClosePage(Nothing, True)
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseAllToolStripMenuItem.Click
        QueryCloseAll()
    End Sub

    Private Sub SaveAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAllToolStripMenuItem.Click
        ' Saves every open tab silently, not only the dirty ones. The success message needs every
        ' tab to report success, so a single failure shows the warning even if the rest saved.
        Dim savedDocs As List(Of DocumentTabPage) = SaveDocuments(Me.Documents.TabPages, True)
        If savedDocs.Count = Me.Documents.TabCount Then
            MsgBox("Changes saved", MsgBoxStyle.Information, "Core Customizer")
        Else
            MsgBox("Some changes have been saved, but errors were encountered. Please see the Exception Trace Log for details.", MsgBoxStyle.Exclamation, "Core Customizer")
        End If
    End Sub

    Private Sub ClearListToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearListToolStripMenuItem.Click
        ' Only the menu is cleared here. The stored list follows the emptied menu when
        ' SaveSettings runs on close.
        ClearMRU()
    End Sub

    ''' <summary>
    ''' Save All and Close All need at least one tab. Save, Close, Backup and Restore need a
    ''' selected tab, and the Save and Close captions show that tab's text.
    ''' </summary>
    Private Sub RefreshMenuItems()
        With Me
            .SaveAllToolStripMenuItem.Enabled = (Me.Documents.TabPages.Count > 0)
            .CloseAllToolStripMenuItem.Enabled = Me.SaveAllToolStripMenuItem.Enabled
            .SaveToolStripMenuItem.Enabled = (Me.Documents.SelectedIndex >= 0)
            .CloseToolStripMenuItem.Enabled = Me.SaveToolStripMenuItem.Enabled
            .BackupToolStripMenuItem.Enabled = Me.SaveToolStripMenuItem.Enabled
            .RestoreToolStripMenuItem.Enabled = Me.SaveToolStripMenuItem.Enabled

            Me.SaveToolStripMenuItem.Text = If(Not Me.Documents.SelectedTab Is Nothing, "&Save " & Me.Documents.SelectedTab.Text, "&Save")
            Me.CloseToolStripMenuItem.Text = If(Not Me.Documents.SelectedTab Is Nothing, "&Close " & Me.Documents.SelectedTab.Text, "&Close")

        End With
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The splash screen is found by form name and may be absent, in which case the Finally
        ' block skips it.
        Dim splashForm As SplashScreen = TryCast(System.Windows.Forms.Application.OpenForms("SplashScreen"), SplashScreen)
        Dim timeSplashOpened As Date = Now()

        Try
            ' Set Form Title
            MyBase.Text = String.Concat(Me.Text, " (", "v", My.Application.Info.Version.ToString, ")")

            ' Must run before LoadWorkspace, which reads the workspace's LoadedDocuments.
            Me.workSpace = ConfigManager.Workspace()

            ' The stored size is applied before CenterToScreen, so centering uses the restored
            ' size.
            LoadSettings()
            CenterToScreen()
            LoadWorkspace()
            ForceMeToForeground()

        Catch ex As Exception
            ForceMeToForeground()
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod(), True)
        Finally
            ' Close splash screen, giving it time to at least display for a second
            If splashForm IsNot Nothing Then
                ' Polls every 100 ms until DateDiff reports at least one second since loading
                ' began.
                While DateDiff(DateInterval.Second, timeSplashOpened, Now()) < 1
                    Threading.Thread.Sleep(100)
                End While
                ' Close is called through Invoke so that it runs on the splash form's own thread.
                splashForm.Invoke(New MethodInvoker(AddressOf splashForm.Close))
            End If
        End Try
    End Sub

    Private isClosing As Boolean

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only Cancel in the save prompt stops the close. A partial save failure still lets the
        ' window close.
        e.Cancel = (QuerySaveAll.DialogResult = Windows.Forms.DialogResult.Cancel)
        If Not e.Cancel Then
            ' Set before NotifyOnClosing so that FileClosed events from here on leave
            ' LoadedDocuments intact.
            isClosing = True
            ' Cleanup resources
            Documents.NotifyOnClosing()
            SaveSettings()
            ConfigManager.SaveWorkspace()
        End If
    End Sub

    ''' <summary>
    ''' Shows frmSaveDocs only when some document is dirty. Success is true when nothing was dirty
    ''' or when every selected document saved. Any dialog result other than OK counts as failure.
    ''' </summary>
    Private Function QuerySaveAll() As QuerySaveDocsResult
        Dim result As New QuerySaveDocsResult
        With result
            .DirtyDocs.AddRange(Me.Documents.DirtyDocs)
            If .DirtyDocs.Count > 0 Then
                Dim saveQuery As New frmSaveDocs()
                saveQuery.DirtyDocuments = result.DirtyDocs
                .DialogResult = saveQuery.ShowDialog(Me)
                If .DialogResult = Windows.Forms.DialogResult.OK Then
                    .DocsSelectedToSave.AddRange(saveQuery.DocsToSave)
                    .SavedDocs.AddRange(SaveDocuments(.DocsSelectedToSave, True))
                    .Success = (.SavedDocs.Count = .DocsSelectedToSave.Count)
                    If Not .Success Then
                        MsgBox("Some changes have been saved, but errors were encountered. Please see the Exception Trace Log for details.", MsgBoxStyle.Exclamation, "Core Customizer")
                    End If
                Else
                    .Success = False
                End If
            Else
                .Success = True
                .DialogResult = Nothing
            End If
        End With
        Return result
    End Function

    ''' <summary>
    ''' After the prompt, this closes every tab except those the user chose to save whose save
    ''' failed; unselected dirty tabs close without saving. For example, with tabs A, B and C, A and
    ''' B selected, and B failing to save, A and C close, B stays open, and the result is False.
    ''' </summary>
    Private Function QueryCloseAll() As Boolean
        Dim success As Boolean = True
        Dim notSaved As New List(Of DocumentTabPage)
        Dim doc As DocumentTabPage
        Dim result As QuerySaveDocsResult = QuerySaveAll()
        ' Cancel leaves all tabs open. When nothing was dirty, DialogResult is None and every tab
        ' closes.
        If result.DialogResult <> Windows.Forms.DialogResult.Cancel Then
            notSaved.AddRange(Me.Documents.TabPages)

            For Each doc In result.DocsSelectedToSave
                If Not result.SavedDocs.Contains(doc) Then
                    notSaved.Remove(doc)
                End If
            Next

            For Each doc In notSaved
                Me.Documents.ClosePage(doc, False)
            Next

        End If
        Return result.Success

    End Function

    ''' <summary>
    ''' Returns, in input order, only the documents whose SaveChanges reported success. Callers
    ''' compare its count with the input to detect failures.
    ''' </summary>
    Private Function SaveDocuments(ByVal docs As IEnumerable(Of DocumentTabPage), ByVal silent As Boolean) As List(Of DocumentTabPage)
        Dim savedDocs As New List(Of DocumentTabPage)
        For Each doc As DocumentTabPage In docs
            If doc.SaveChanges(silent) Then
                savedDocs.Add(doc)
            End If
        Next
        Return savedDocs
    End Function

    Private Sub SaveSettings()
        SaveSetting(Application.ProductName, "Application", "Version", My.Application.Info.Version.ToString())
        ' The size is stored only in Normal state, so a maximized or minimized size is never
        ' restored as the normal size.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            SaveSetting(Application.ProductName, "WindowSettings", "WindowHeight", Me.Height)
            SaveSetting(Application.ProductName, "WindowSettings", "WindowWidth", Me.Width)
        End If
        SaveMRU()
    End Sub

    Private Sub LoadSettings()
        Dim appVersion As String = GetSetting(Application.ProductName, "Application", "Version", "")
        ' The stored size is applied only when the same version wrote it; otherwise the form keeps
        ' its default size.
        If Not String.IsNullOrEmpty(appVersion) AndAlso appVersion = My.Application.Info.Version.ToString() Then
            Me.Height = GetSetting(Application.ProductName, "WindowSettings", "WindowHeight", Me.Height)
            Me.Width = GetSetting(Application.ProductName, "WindowSettings", "WindowWidth", Me.Width)
        End If
        LoadMRU()
    End Sub

    Private Function BrowseForConfigFile(ByVal startPath As String) As String
        Dim path As String
        Dim settingsFolder As String = PathUtils.FullPath(ConfigManager.SettingsFolder, "")
        ' An empty start path becomes Core.config in the settings folder. A bare file name is
        ' placed in that folder. Any path is then resolved to a full path.
        If String.IsNullOrEmpty(startPath) Then
            startPath = IO.Path.Combine(settingsFolder, "Core.config")
        ElseIf String.IsNullOrEmpty(IO.Path.GetDirectoryName(startPath)) Then
            startPath = IO.Path.Combine(settingsFolder, startPath)
        End If
        startPath = PathUtils.FullPath(startPath, "")

        path = PathUtils.BrowseOpenFile(startPath, "Config Files|*.config", "Find Core Configuration File", True)
        Return path
    End Function

    Private Sub LoadWorkspace()
        Dim file As String
        Try
            ' Loops over a copy because the loop changes the collection: missing files are
            ' removed, and LoadConfig leads to FileLoaded, which adds to it.
            For Each doc As FilePathElement In Me.workSpace.LoadedDocuments.ToArray
                file = PathUtils.FullPath(doc.Path, ConfigManager.SettingsFolder)
                If IO.File.Exists(file) Then
                    Me.Documents.LoadConfig(file)
                Else
                    ' Removed by its stored form, the same form FileLoaded adds.
                    Me.workSpace.LoadedDocuments.Remove(doc.Path)
                End If
            Next
            ' Select first doc, if any loaded
            If Me.Documents.TabCount > 0 Then
                Me.Documents.SelectedIndex = 0
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod(), True)
        End Try
    End Sub

    ''' <summary>
    ''' Brings this form to the front. If another window is active, this thread's input is attached
    ''' to that window's thread around SetForegroundWindow so the call can take effect, and it is
    ''' detached afterwards. Either way a minimized form is restored, and nothing happens if
    ''' GetGUIThreadInfo fails.
    ''' </summary>
    Private Sub ForceMeToForeground()
        Dim threadInfo As New WinAPI.GUITHREADINFO()
        Dim ret As Boolean = WinAPI.GetGUIThreadInfo(0, threadInfo)
        If ret Then
            Dim activeWin As IntPtr = threadInfo.hwndActive
            If activeWin = IntPtr.Zero OrElse activeWin = Me.Handle Then
                WinAPI.SetForegroundWindow(Me.Handle)
                If Me.WindowState = FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If
            Else
                Dim myThreadId, activeThreadId As Integer
                Dim myProcessId, activeProcessId As Integer
                myThreadId = WinAPI.GetWindowThreadProcessId(Me.Handle, myProcessId)
                activeThreadId = WinAPI.GetWindowThreadProcessId(activeWin, activeProcessId)
                WinAPI.AttachThreadInput(activeThreadId, myThreadId, True)
                WinAPI.SetForegroundWindow(Me.Handle)
                WinAPI.AttachThreadInput(activeThreadId, myThreadId, False)
                If Me.WindowState = FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Open dialog's start point, moves the file to the top of the recent-files list, and
    ''' records it in the workspace in the relative form that FileClosed removes by.
    ''' </summary>
    Private Sub DocumentTabControl_FileLoaded(ByVal sender As Object, ByVal filePath As String) Handles Documents.FileLoaded
        lastOpenFile = filePath
        AddToMRU(filePath, True)
        Me.workSpace.LoadedDocuments.Add(PathUtils.RelativePath(ConfigManager.SettingsFolder, filePath, 3, PathUtils.RelativePathAttributes.Prefix, PathUtils.RelativePathAttributes.Relative))
        RefreshMenuItems()
    End Sub

    Private Sub DocumentTabControl_FileClosed(ByVal sender As Object, ByVal filePath As String) Handles Documents.FileClosed
        ' While the form is closing, closed files stay in the workspace so they reopen at the next
        ' start.
        If Not Me.isClosing Then
            Me.workSpace.LoadedDocuments.Remove(PathUtils.RelativePath(ConfigManager.SettingsFolder, filePath, 3, PathUtils.RelativePathAttributes.Prefix, PathUtils.RelativePathAttributes.Relative))
            RefreshMenuItems()
        End If
    End Sub

    Private Sub Documents_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Documents.SelectedIndexChanged
        RefreshMenuItems()
    End Sub
End Class
