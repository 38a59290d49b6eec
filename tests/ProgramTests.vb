Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.UI
Imports Xunit

''' <summary>
''' The main window as the program starts and ends it, on the workspace of the tests' settings.
''' </summary>
Public Class ProgramTests
    Private ReadOnly data As String = Harness.CopyOfData()
    Private ReadOnly testConfig As String = IO.Path.Combine(data, "Test.config")
    Private ReadOnly otherConfig As String = IO.Path.Combine(data, "Other.config")

    Public Sub New()
        Harness.Start()
        IO.File.Copy(testConfig, otherConfig)
        ConfigManager.LoadedDocuments = New List(Of String) From {testConfig}
        ConfigManager.MRU = New List(Of String) From {otherConfig, testConfig}
    End Sub

    Private Shared Function Documents(ByVal main As Form) As DocumentTabControl
        Return main.Controls.OfType(Of DocumentTabControl).Single
    End Function

    Private Shared Function RecentFiles(ByVal main As Form) As List(Of String)
        Dim fileMenu As ToolStripMenuItem = DirectCast(main.MainMenuStrip.Items(0), ToolStripMenuItem)
        Dim recent As ToolStripMenuItem = fileMenu.DropDownItems.OfType(Of ToolStripMenuItem).Single(Function(i) i.Name = "MRUToolstripItem")
        Return recent.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(i) i.Name <> "ClearListToolStripMenuItem").Select(Function(i) i.ToolTipText).ToList
    End Function

    <Fact>
    Public Sub TheStartReopensTheWorkspaceDocumentsAndTheRecentFiles()
        Using main As New frmMain
            main.Show()

            Assert.Equal({testConfig}, Documents(main).OpenFiles)
            Assert.Equal("Test Shell", Documents(main).TabPages(0).Text)
            ' The stored list, with the document just reopened moved to the front.
            Assert.Equal({testConfig, otherConfig}, RecentFiles(main))
            Assert.StartsWith("UI Customizer (v", main.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExitKeepsTheOpenDocumentsAndTheRecentFilesInTheWorkspaceFile()
        Dim main As New frmMain
        main.Show()
        Assert.True(Documents(main).LoadConfig(otherConfig))
        main.Close()

        Dim settings As Global.System.Configuration.Configuration = Global.System.Configuration.ConfigurationManager.OpenExeConfiguration(Global.System.Configuration.ConfigurationUserLevel.None)
        Dim workspaceFile As String = PathUtils.FullPath(settings.AppSettings.Settings("WorkspaceFile").Value, "")
        Using saved As New UICWorkspaceDocument(workspaceFile)
            Assert.Equal({testConfig, otherConfig}, saved.Workspace.LoadedDocuments.ToList)
            Assert.Equal({otherConfig, testConfig}, saved.Workspace.MRU.ToList)
        End Using
    End Sub
End Class
