Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.UI
Imports Xunit

''' <summary>
''' The main window as the program starts and ends it, on the workspace of the tests' settings.
''' Other.config edits Shell/Other.xml as Test.config edits Shell/SkinInfo.xml.
''' </summary>
Public Class ProgramTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test calls
    ''' Harness.CopyOfData once and builds all of its paths under the folder that call returns.
    ''' </summary>
    Private ReadOnly data As String = Harness.CopyOfData()
    Private ReadOnly testConfig As String = IO.Path.Combine(data, "Test.config")
    Private ReadOnly otherConfig As String = IO.Path.Combine(data, "Other.config")

    ''' <summary>
    ''' The order matters. Other.config and Shell/Other.xml must exist, and the shared ConfigManager
    ''' lists must be set, before any frmMain is created, because a shown frmMain reopens
    ''' LoadedDocuments and builds its recent-files menu from MRU.
    ''' </summary>
    Public Sub New()
        Harness.Start()
        ' Other.config is Test.config with every "SkinInfo.xml" in its text replaced, so the
        ' second document edits its own copy of the shell file.
        IO.File.WriteAllText(otherConfig, IO.File.ReadAllText(testConfig).Replace("SkinInfo.xml", "Other.xml"))
        ' Other.xml starts with the same content as SkinInfo.xml, including bold="false".
        ' File.Copy without overwrite throws if Other.xml already exists.
        IO.File.Copy(ShellFile("SkinInfo.xml"), ShellFile("Other.xml"))
        ConfigManager.LoadedDocuments = New List(Of String) From {testConfig}
        ConfigManager.MRU = New List(Of String) From {otherConfig, testConfig}
    End Sub

    Private Function ShellFile(ByVal name As String) As String
        Return IO.Path.Combine(data, "Shell", name)
    End Function

    ''' <summary>
    ''' Reads the bold attribute from the file on disk rather than from the UI, so a result of
    ''' "true" shows that a save really wrote the file. If the attribute is absent, SelectSingleNode
    ''' returns Nothing and .Value throws.
    ''' </summary>
    Private Function Bold(ByVal name As String) As String
        Return Harness.LoadXml(ShellFile(name)).SelectSingleNode("//Settings/Font/@bold").Value
    End Function

    ''' <summary>
    ''' Single throws unless exactly one check box on the page reads "Bold". Ticking it is the edit
    ''' that makes a page dirty in the tests below.
    ''' </summary>
    Private Shared Sub CheckBold(ByVal page As DocumentTabPage)
        Harness.All(Of BaseCheckBox)(page).Single(Function(c) c.Text = "Bold").Checked = True
    End Sub

    ''' <summary>
    ''' Each recent-file entry carries its full path in ToolTipText, so the result compares directly
    ''' with the config paths. OfType drops separators, and the Where drops the clear-list item.
    ''' </summary>
    Private Shared Function RecentFiles(ByVal main As frmMain) As List(Of String)
        Return main.MRUToolstripItem.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(i) i.Name <> "ClearListToolStripMenuItem").Select(Function(i) i.ToolTipText).ToList
    End Function

    <Fact>
    Public Sub TheStartReopensTheWorkspaceDocumentsAndTheRecentFiles()
        Using main As New frmMain
            main.Show()

            Assert.Equal({testConfig}, main.Documents.OpenFiles)
            Assert.Equal("Test Shell", main.Documents.TabPages(0).Text)
            ' The stored list, with the document just reopened moved to the front.
            Assert.Equal({testConfig, otherConfig}, RecentFiles(main))
            ' Only the prefix is checked, because the version that follows comes from the
            ' assembly.
            Assert.StartsWith("UI Customizer (v", main.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExitKeepsTheOpenDocumentsAndTheRecentFilesInTheWorkspaceFile()
        ' There is no Using block here, because Close on a form shown with Show disposes it, and
        ' closing is what writes the workspace.
        Dim main As New frmMain
        main.Show()
        Assert.True(main.Documents.LoadConfig(otherConfig))
        main.Close()

        ' Opens the test host's app config to find where the workspace file was written.
        Dim settings As Global.System.Configuration.Configuration = Global.System.Configuration.ConfigurationManager.OpenExeConfiguration(Global.System.Configuration.ConfigurationUserLevel.None)
        Dim workspaceFile As String = PathUtils.FullPath(settings.AppSettings.Settings("WorkspaceFile").Value, "")
        Using saved As New UICWorkspaceDocument(workspaceFile)
            ' LoadedDocuments keeps opening order. MRU puts the file loaded last first, so
            ' Other.config leads it.
            Assert.Equal({testConfig, otherConfig}, saved.Workspace.LoadedDocuments.ToList)
            Assert.Equal({otherConfig, testConfig}, saved.Workspace.MRU.ToList)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAllSavesEveryOpenDocument()
        Using main As New frmMain
            main.Show()
            Assert.True(main.Documents.LoadConfig(otherConfig))
            For Each page As DocumentTabPage In main.Documents.TabPages
                CheckBold(page)
            Next

            ' The menu item saves both pages in one click, and the files on disk are then read
            ' back.
            main.SaveAllToolStripMenuItem.PerformClick()

            Assert.Equal("true", Bold("SkinInfo.xml"))
            Assert.Equal("true", Bold("Other.xml"))
            Assert.All(main.Documents.TabPages, Sub(page) Assert.False(CBool(page.IsDirty)))
        End Using
    End Sub

    <Fact>
    Public Sub CloseAsksAboutAModifiedDocument()
        Using main As New frmMain
            main.Show()
            Dim page As DocumentTabPage = main.Documents.TabPages(0)
            CheckBold(page)

            ' With Cancel, closing is abandoned and the page stays open and dirty. With Yes, the
            ' page is saved and then closed, which the bold value on disk confirms.
            Harness.Answer = DialogResult.Cancel
            main.CloseToolStripMenuItem.PerformClick()
            Assert.Equal({page}, main.Documents.TabPages)
            Assert.True(CBool(page.IsDirty))

            Harness.Answer = DialogResult.Yes
            main.CloseToolStripMenuItem.PerformClick()
            Assert.Equal(0, main.Documents.TabCount)
            Assert.Equal("true", Bold("SkinInfo.xml"))
        End Using
    End Sub

    <Fact>
    Public Sub CloseAllSavesOnlyTheDocumentsTickedInTheSaveDialog()
        ' The callback runs when the save dialog opens. It records the listed paths, unticks the
        ' second one (Other.config), and presses OK. Other.xml therefore keeps its original
        ' "false" while SkinInfo.xml is saved as "true".
        Dim listed As String() = Nothing
        Harness.Answer = DialogResult.OK
        Harness.OnDialog = Sub(dialog)
                               Dim files As CheckedListBox = Harness.All(Of CheckedListBox)(dialog).Single
                               listed = files.Items.Cast(Of String).ToArray
                               files.SetItemChecked(1, False)
                               Harness.All(Of Button)(dialog).Single(Function(b) b.Name = "cmdOK").PerformClick()
                           End Sub
        Using main As New frmMain
            main.Show()
            Assert.True(main.Documents.LoadConfig(otherConfig))
            For Each page As DocumentTabPage In main.Documents.TabPages
                CheckBold(page)
            Next

            main.CloseAllToolStripMenuItem.PerformClick()

            Assert.Equal({testConfig, otherConfig}, listed)
            Assert.Equal(0, main.Documents.TabCount)
            Assert.Equal("true", Bold("SkinInfo.xml"))
            Assert.Equal("false", Bold("Other.xml"))
        End Using
    End Sub

    <Fact>
    Public Sub ARecentFileOpensAndClearListEmptiesTheList()
        Using main As New frmMain
            main.Show()

            ' Opening a recent file appends its page after the one already open. Clearing the list
            ' then leaves no entries and disables the menu.
            main.MRUToolstripItem.DropDownItems.Cast(Of ToolStripItem).Single(Function(i) i.ToolTipText = otherConfig).PerformClick()
            Assert.Equal({testConfig, otherConfig}, main.Documents.OpenFiles)

            main.ClearListToolStripMenuItem.PerformClick()
            Assert.Empty(RecentFiles(main))
            Assert.False(main.MRUToolstripItem.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductsNameAndVersion()
        Dim shown As String() = Nothing
        ' The About dialog's label texts are captured while it is open, for checking after the
        ' click returns.
        Harness.OnDialog = Sub(dialog) shown = Harness.All(Of Label)(dialog).Select(Function(l) l.Text).ToArray
        Using main As New frmMain
            main.Show()

            main.AboutToolStripMenuItem.PerformClick()

            Assert.Contains("UI Customizer", shown)
            Assert.Contains("Version " & GetType(frmMain).Assembly.GetName.Version.ToString, shown)
        End Using
    End Sub

    <Fact>
    Public Sub CopyPathPutsTheDocumentsFullPathOnTheClipboard()
        Using main As New frmMain
            main.Show()

            main.Documents.TabPages(0).CopyPathToClipboardToolStripMenuItem.PerformClick()

            Assert.Equal(testConfig, Clipboard.GetText)
        End Using
    End Sub
End Class
