' Hosts one UI configuration file in a tab page. It loads the file through a lazily created
' OptionsManager, turns its categories into a tree of nodes, and creates one DynamicCategoryPanel
' per category in CategoryController. Panel edits raise IsDirtyChanged, which sets IsDirty and
' updates the DocumentTab's dirty image. SaveChanges pushes each panel's changes before
' OptionsManager.Save writes them. Each file's splitter position is stored with SaveSetting under
' its config path when the page closes, and GetSetting restores it after a successful load.
#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports UICustomizer.UI.Serialization.SettingsSerializer
Imports UICustomizer.ShellMgmt
Imports UICustomizer.Common.PathUtils
Imports UICustomizer.Diagnostics

#End Region

Public Class DocumentTabPage
    Inherits TabStripPage

    Public Event FileLoaded(sender As Object, filePath As String)
    Public Event FileClosed(sender As Object, filePath As String)

    ''' <summary>
    ''' Counts TraceService.ExceptionLogged events raised during one SaveChanges call. It is reset
    ''' at the start of each save.
    ''' </summary>
    Private exceptionCount As Integer
    ''' <summary>
    ''' Changes only after OptionsManager.LoadConfig succeeds, so a failed load keeps the previous
    ''' path.
    ''' </summary>
    Private _configFile As String

    Private _dirtyImage As Image
    Private _cleanImage As Image
    Private _dirty As Boolean
    Private _toolTipText As String
    Private _optionsManager As OptionsManager

    ''' <summary>
    ''' The fields are reset before MyBase.Initialize runs, so any Tab assignment made during base
    ''' initialization copies these defaults.
    ''' </summary>
    Protected Overrides Sub Initialize(text As String)
        _dirty = False
        _dirtyImage = Nothing
        _cleanImage = Nothing
        _configFile = String.Empty
        _toolTipText = String.Empty
        _optionsManager = Nothing

        MyBase.Initialize(text)
    End Sub

    Protected Overrides Sub InitTab()
        ' The assignment goes through the overloaded Tab setter, which copies this page's images,
        ' dirty flag and tooltip onto the new tab.
        Me.Tab = New DocumentTab
        AddHandler Me.Tab.OnContextMenu, AddressOf Tab_OnContextMenu
    End Sub

    Private Sub Tab_OnContextMenu(sender As Object, screenCursorLocation As Point)
        ' The event supplies screen coordinates, but Show(control, point) expects coordinates
        ' relative to the control, so they are converted first.
        TabContextMenu.Show(Me, PointToClient(screenCursorLocation))
    End Sub

    Friend ReadOnly Property OptionsManager As OptionsManager
        Get
            ' Created on first use, so ShellFolder, LoadConfig and every category panel share one
            ' instance per page.
            If _optionsManager Is Nothing Then _optionsManager = New OptionsManager
            Return _optionsManager
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overloads Property Tab As DocumentTab
        Get
            ' Returns Nothing when the base tab is not a DocumentTab.
            Return TryCast(MyBase.Tab, DocumentTab)
        End Get
        Set(value As DocumentTab)
            ' The cached state is pushed before the tab is attached, so a replacement tab shows
            ' the current dirty state, images and tooltip at once.
            If value IsNot Nothing Then
                value.DirtyImage = DirtyImage
                value.CleanImage = CleanImage
                value.Dirty = IsDirty
                value.ToolTipText = TooltipText
            End If

            MyBase.Tab = value
        End Set
    End Property

    Public Property IsDirty As Boolean
        Get
            Return _dirty
        End Get
        Set(value As Boolean)
            ' The field holds the state even while no tab exists. The value is forwarded on every
            ' set, even when it is unchanged.
            _dirty = value
            If Tab IsNot Nothing Then Tab.Dirty = value
        End Set
    End Property
    Public Property DirtyImage As Image
        Get
            Return _dirtyImage
        End Get
        Set(value As Image)
            ' Only a different image instance is stored and forwarded.
            If value IsNot _dirtyImage Then
                _dirtyImage = value
                If Tab IsNot Nothing Then Tab.DirtyImage = value
            End If
        End Set
    End Property
    Public Property CleanImage As Image
        Get
            Return _cleanImage
        End Get
        Set(value As Image)
            If value IsNot _cleanImage Then
                _cleanImage = value
                If Tab IsNot Nothing Then Tab.CleanImage = value
            End If
        End Set
    End Property
    Friend Property ConfigFile As String
        Get
            Return _configFile
        End Get
        Set(value As String)
            ' IsNot compares string references, not contents. When the reference differs,
            ' LoadConfig runs with prompting, and the backing field changes only if that load
            ' succeeds.
            If value IsNot _configFile Then LoadConfig(value)
        End Set
    End Property
    Public ReadOnly Property ShellFolder As String
        Get
            ' Stays empty until OptionsManager reports that a file is loaded.
            If OptionsManager.IsLoaded Then
                Return OptionsManager.ShellManager.ShellFolder
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public Property TooltipText As String
        Get
            Return _toolTipText
        End Get
        Set(value As String)
            _toolTipText = value
            If Tab IsNot Nothing Then Tab.ToolTipText = _toolTipText
        End Set
    End Property

    Friend Function Reload(Optional promptSaveChanges As Boolean = True) As Boolean
        Dim doReload As Boolean = True

        ' The user is asked only when there are unsaved edits. Declining returns False and leaves
        ' everything as it was.
        If IsDirty AndAlso promptSaveChanges Then
            doReload = MsgBox(System.IO.Path.GetFileName(ConfigFile) & " has been modified. You will LOSE YOUR CHANGES if you proceed. Are you sure you want to reload this file?", MsgBoxStyle.YesNo, "Reload File") = MsgBoxResult.Yes
        End If

        If doReload Then
            ' FileClosed is raised before the reload, so listeners see a close followed by a
            ' FileLoaded for the same path.
            If Not String.IsNullOrEmpty(ConfigFile) Then OnClosed()
            ' Prompting is turned off here because the user has already agreed to lose changes, so
            ' QueryClosePage does not ask again.
            Return LoadConfig(ConfigFile, promptSaveChanges:=False)
        Else
            Return False
        End If
    End Function

    Friend Function LoadConfig(filePath As String, Optional promptSaveChanges As Boolean = True) As Boolean
        Dim retVal As Boolean = True
        ' When promptSaveChanges is False, QueryClosePage is skipped and queryArgs keeps its
        ' constructed state, which decides whether the load goes ahead.
        Dim queryArgs As New BaseTabControl.QueryClosePageArgs(True)
        Try
            If promptSaveChanges Then QueryClosePage(queryArgs)
            If queryArgs.CanClose Then
                ' The tree and panels are cleared before the new file is parsed. A failed load
                ' therefore leaves the page empty, while the title and ConfigFile keep their old
                ' values.
                tvCategories.Nodes.Clear()
                CategoryController.ClearAll()

                If OptionsManager.LoadConfig(filePath) Then
                    LoadCategories(OptionsManager.Categories, True)
                    ' This must be set before OnLoaded, which reads ConfigFile as the registry key
                    ' for the splitter position.
                    _configFile = filePath
                    ' With an empty Title and a filePath of "dir\shell.xml", the tab text becomes
                    ' "shell.xml".
                    Me.Text = If(String.IsNullOrEmpty(OptionsManager.Title), System.IO.Path.GetFileName(filePath), OptionsManager.Title)
                    lblIndicator.Text = OptionsManager.Instructions.Indicator
                    lblInstructions.Text = OptionsManager.Instructions.Text
                    ' With no instruction text the panel is hidden, and OnLayout then skips its
                    ' resizing as well.
                    instructionPanel.Visible = Not String.IsNullOrEmpty(lblInstructions.Text)
                    TooltipText = System.IO.Path.GetFullPath(filePath)

                    OnLoaded()
                Else
                    retVal = False
                End If
            Else
                retVal = False
            End If
        Catch ex As Exception
            ' Any exception is handed to TraceService and the method returns False instead of
            ' throwing.
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
            retVal = False
        End Try

        Return retVal
    End Function

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)

        ' Forces a layout pass as soon as the tab becomes visible.
        If Me.Visible Then Me.PerformLayout() ' If this tab is going to show, then perform layout (otherwise it will not be updated right away)
    End Sub

    Protected Overrides Sub OnLayout(levent As System.Windows.Forms.LayoutEventArgs)
        MyBase.OnLayout(levent)
        ' A zero height skips the adjustment.
        If Not String.IsNullOrEmpty(lblInstructions.Text) AndAlso Me.Height <> 0 Then
            Dim padding, totalLabelHeight As Integer
            Dim flags As TextFormatFlags = TextFormatFlags.WordBreak

            totalLabelHeight = lblInstructions.Height
            ' The padding is the label height minus the height the wrapped text actually needs.
            ' For example, a 60-pixel label with text measuring 36 gives a padding of 24, and the
            ' panel shrinks by 24. Text taller than the label gives a negative padding, so the
            ' panel grows.
            padding = totalLabelHeight - TextRenderer.MeasureText(lblInstructions.Text, Me.Font, lblInstructions.ClientSize, flags).Height

            instructionPanel.Height -= padding
            instructionPanel.PerformLayout()
        End If
    End Sub

    Friend Overrides Sub OnClosing()
        If Not String.IsNullOrEmpty(ConfigFile) Then
            ' The splitter distance is stored under WindowSettings\Splitters with the config path
            ' as the key, so each file keeps its own layout.
            SaveSetting(Application.ProductName, "WindowSettings\Splitters", ConfigFile, SplitContainer1.SplitterDistance)
        End If

        MyBase.OnClosing()
    End Sub

    Friend Overrides Sub OnClosed()
        RaiseEvent FileClosed(Me, ConfigFile)
        MyBase.OnClosed()
    End Sub

    Private Sub OnLoaded()
        If Not String.IsNullOrEmpty(ConfigFile) Then
            ' Falls back to the current distance when nothing has been saved for this path.
            SplitContainer1.SplitterDistance = GetSetting(Application.ProductName, "WindowSettings\Splitters", ConfigFile, SplitContainer1.SplitterDistance)
        End If

        RaiseEvent FileLoaded(Me, _configFile)
    End Sub

    ''' <summary>
    ''' Builds the tree in passes. Each pass places the categories whose parent node already exists
    ''' and defers the rest to a recursive call. For example, with A (no parent), C (parent B) and B
    ''' (parent A): the first pass adds A; the second adds B under A but still defers C; the third
    ''' adds C under B.
    ''' </summary>
    Private Sub LoadCategories(categories As List(Of OptionCategory), rootCategories As Boolean)
        Dim unmatchedCategories As New List(Of OptionCategory)
        Dim parentNode() As TreeNode
        Dim categoryLoaded As Boolean

        ' Add all inherited categories (possibly from lower-level shells)
        For Each category In categories
            If rootCategories Then
                If String.IsNullOrEmpty(category.ParentCategory) Then
                    LoadCategory(category, tvCategories.Nodes)
                    categoryLoaded = True
                Else
                    unmatchedCategories.Add(category)
                End If
            Else
                ' Find searches the whole tree by node Name, which LoadCategory sets to
                ' category.Name. With duplicate names, the first match is used.
                parentNode = tvCategories.Nodes.Find(category.ParentCategory, True)
                If parentNode.Length = 0 Then
                    unmatchedCategories.Add(category)
                Else
                    LoadCategory(category, parentNode(0).Nodes)
                    categoryLoaded = True
                End If
            End If
        Next

        ' Add all remaining categories inside their parents
        If unmatchedCategories.Count > 0 Then
            ' If a pass placed nothing, the remaining parents can never appear. Recursing would
            ' repeat forever, so those categories become roots instead.
            If categoryLoaded Then
                LoadCategories(unmatchedCategories, rootCategories:=False)
            Else
                For Each category In unmatchedCategories
                    LoadCategory(category, tvCategories.Nodes)
                Next
            End If
        End If

        ' This also runs at the end of every recursive pass. Selecting the first root fires
        ' AfterSelect, which shows its panel.
        If tvCategories.Nodes.Count > 0 Then
            tvCategories.SelectedNode = tvCategories.Nodes(0)
            tvCategories.Nodes(0).Expand()
        End If
    End Sub
    Private Sub LoadCategory(category As OptionCategory, nodes As TreeNodeCollection)
        Dim node As TreeNode

        ' The key is category.Name, which both the parent lookup and AfterSelect rely on. The
        ' displayed text is LabelText.
        node = nodes.Add(category.Name, category.LabelText)
        If category.StartExpanded Then
            node.Expand()
        Else
            node.Collapse()
        End If

        Dim panel As BaseCategoryPanel
        ' Each tree node gets a panel that shares the page's OptionsManager. The panel is
        ' registered with the controller, which selects panels by category name.
        panel = New DynamicCategoryPanel
        panel.Load(category, OptionsManager)
        CategoryController.Panels.Add(panel)
    End Sub

    Private Sub tvCategories_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvCategories.AfterSelect
        CategoryController.SelectCategory(e.Node.Name)
    End Sub

    Public Function SaveChanges(Optional silent As Boolean = False) As Boolean
        Dim retVal As Boolean
        Try
            exceptionCount = 0
            ' The handler is attached only while saving and removed in Finally, so exceptions
            ' logged elsewhere are not counted.
            AddHandler TraceService.ExceptionLogged, AddressOf TraceService_ExceptionLogged
            Me.Cursor = Cursors.WaitCursor

            For Each panel In CategoryController.Panels
                ' Each panel pushes its edits before OptionsManager.Save runs, so those edits are
                ' included in what is written.
                panel.PushChanges()
            Next

            retVal = OptionsManager.Save()
            Me.Cursor = Cursors.Default

            If Not silent Then
                ' A successful Save with logged exceptions still produces the warning, because
                ' either condition counts as failure.
                If retVal AndAlso exceptionCount = 0 Then
                    MsgBox("Changes saved", MsgBoxStyle.Information, "UI Customizer")
                Else
                    MsgBox("Some changes have been saved, but errors were encountered. Please see the Exception Trace Log for details.", MsgBoxStyle.Exclamation, "UI Customizer")
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, Not silent)
        Finally
            RemoveHandler TraceService.ExceptionLogged, AddressOf TraceService_ExceptionLogged
        End Try

        ' True only when Save succeeded and no exception was logged. If an exception occurs before
        ' Save returns, retVal remains False.
        Return retVal And exceptionCount = 0
    End Function
    Private Sub TraceService_ExceptionLogged(ex As Exception, caller As Reflection.MethodInfo)
        exceptionCount += 1
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        SaveChanges()
    End Sub

    Private Sub CategoryController_IsDirtyChanged(sender As CategoryPanelController, dirty As Boolean) Handles CategoryController.IsDirtyChanged
        ' Keeps the tab's dirty indicator in step with the controller's state.
        IsDirty = dirty
    End Sub

    Friend Overrides Sub QueryClosePage(args As BaseTabControl.QueryClosePageArgs)
        If IsDirty Then
            Select Case MsgBox("File " & System.IO.Path.GetFileName(ConfigFile) & " has been modified. Save changes?", MsgBoxStyle.YesNoCancel, "Save File")
                Case MsgBoxResult.Yes
                    ' With Yes, the page may close only if the save fully succeeds, so a failed
                    ' save keeps the page open.
                    args.CanClose = SaveChanges()
                Case MsgBoxResult.No
                    args.CanClose = True
                Case MsgBoxResult.Cancel
                    args.CanClose = False
            End Select
        Else
            args.CanClose = True
        End If
    End Sub

    Public Sub BackupSettings()
        Dim backupPath As String

        backupPath = BrowseSaveFile(GetLastBackupPath, "XML Files|*.xml|All Files|*.*", "Choose Backup Location", False)
        If Not String.IsNullOrEmpty(backupPath) Then
            ' The chosen path is remembered before serializing, so it becomes the next default
            ' even if the backup fails.
            SaveBackupPath(backupPath)

            If Serialize(CategoryController, backupPath) Then
                MsgBox("Settings backed up.", MsgBoxStyle.Information, "Backup Settings")
            End If
        End If
    End Sub
    Public Sub RestoreSettings()
        Dim backupPath As String

        backupPath = BrowseOpenFile(GetLastBackupPath, "XML Files|*.xml|All Files|*.*", "Choose File To Restore", True)
        If Not String.IsNullOrEmpty(backupPath) Then
            SaveBackupPath(backupPath)

            ' Restoring changes only the panels' values. Nothing reaches the UI files until
            ' SaveChanges runs.
            If Deserialize(CategoryController, backupPath) Then
                MsgBox("Settings restored. Save Changes to write them to the UI files.", MsgBoxStyle.Information, "Restore Settings")
            End If
        End If
    End Sub

    Private Function GetLastBackupPath() As String
        ' For a config file "shell.xml", the default is MyDocuments\UICustomizer\shellSaved.xml.
        Dim defaultPath As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\UICustomizer", System.IO.Path.GetFileNameWithoutExtension(ConfigFile) & "Saved.xml")

        Dim path As String = OptionsManager.SavedSettings

        If String.IsNullOrEmpty(path) Then
            path = defaultPath
        Else
            ' A remembered path whose folder no longer exists falls back to the default. So does a
            ' bare file name, whose folder part is empty.
            If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(path)) Then
                path = defaultPath
            End If
        End If

        If path = defaultPath Then
            If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(path)) Then
                Try
                    ' Folder creation failures are ignored; the dialog still opens with this path.
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path))
                Catch ex As Exception

                End Try
            End If
        End If

        Return path
    End Function
    Private Sub SaveBackupPath(path As String)
        OptionsManager.SavedSettings = path
    End Sub

    Public Overrides Sub ResetBackColor()
        Me.BackColor = ProfessionalColors.ToolStripGradientBegin
    End Sub

    Private Sub BackupSettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BackupSettingsToolStripMenuItem.Click
        BackupSettings()
    End Sub
    Private Sub RestoreSettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RestoreSettingsToolStripMenuItem.Click
        RestoreSettings()
    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        ' The page must be hosted directly in a BaseTabControl, otherwise DirectCast throws.
        DirectCast(Me.Parent, BaseTabControl).ClosePage(Me, True)
    End Sub
    Private Sub SaveToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        SaveChanges()
    End Sub
    Private Sub CopyPathToClipboardToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyPathToClipboardToolStripMenuItem.Click
        ' Copies the path as passed to LoadConfig, which may differ from the full path shown in
        ' the tooltip.
        Clipboard.SetText(ConfigFile)
    End Sub
End Class
