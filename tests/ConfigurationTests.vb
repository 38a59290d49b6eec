Imports System.Collections.Specialized
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics
Imports Xunit

Public Class ConfigurationTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own copy of the data. The
    ''' copy is made before the constructor body runs.
    ''' </summary>
    Private ReadOnly data As String = Harness.CopyOfData()

    Public Sub New()
        ' Resets Answer and OnDialog for this test. Tracing is started only by the first call.
        Harness.Start()
    End Sub

    <Fact>
    Public Sub LoadConfigReadsTitleShellFolderCategoriesGroupsAndOptions()
        Dim config As ShellConfigFile = ConfigManager.LoadConfig(IO.Path.Combine(data, "Test.config"))

        Assert.Equal("Test Shell", config.Title)
        Assert.Equal(IO.Path.Combine(data, "Shell"), config.ShellFolder)
        Assert.Equal("Pick the options, then save.", config.Instructions.Text)
        ' The categories keep the order of the file. Extras is nested under Look and starts
        ' collapsed.
        Assert.Equal({"Look", "Extras"}, config.Categories.Keys.ToArray)
        Assert.Equal("Look", config.Categories("Extras").ParentCategory)
        Assert.False(config.Categories("Extras").StartExpanded)
        Dim style As cfgGroup = config.Categories("Look").Groups(0)
        Assert.Equal("Style", style.Name)
        Assert.True(style.Options.Unique)
        Assert.Equal({"Plain", "Fancy"}, style.Options.Cast(Of cfgOption).Select(Function(o) o.UniqueID).ToArray)
    End Sub

    <Fact>
    Public Sub AConfigWithoutTheRootSectionIsReportedNotThrown()
        Dim path As String = IO.Path.Combine(data, "NoRoot.config")
        ' A file that lacks the root section still gives a config object, with no Root and no
        ' categories. The error reaches Harness.Logged through TraceService.ExceptionLogged.
        Dim config As ShellConfigFile = ConfigManager.LoadConfig(path)

        Assert.NotNull(config)
        Assert.Null(config.Root)
        Assert.Empty(config.Categories)
        Assert.Contains(Harness.Logged, Function(ex) ex.Message.Contains("UICustomizer section not found in " & path))
    End Sub

    <Fact>
    Public Sub TheSavedSettingsPathIsKeptInTheConfigFile()
        Dim backup As String = IO.Path.Combine(IO.Path.GetTempPath, "Backups", "TestSaved.xml")
        Using config As ShellConfigFile = ConfigManager.LoadConfig(IO.Path.Combine(data, "Test.config"))
            config.SavedSettings = backup
        End Using

        ' A fresh load reads the value back, so it was in the file by the time the first config
        ' was disposed. No InvalidCastException may be logged during the round trip.
        Using reloaded As ShellConfigFile = ConfigManager.LoadConfig(IO.Path.Combine(data, "Test.config"))
            Assert.Equal(backup, reloaded.SavedSettings)
        End Using
        Assert.Empty(Harness.Logged.OfType(Of InvalidCastException))
    End Sub

    <Fact>
    Public Sub TokensAreReplacedAndUnknownOnesKept()
        Dim tokens As New StringDictionary
        tokens("Skin") = "Blue"

        ' %SettingsFolder% becomes ConfigManager.SettingsFolder and %Skin% comes from the
        ' dictionary; both are joined by Path.Combine here. %Nope% has no entry, so it stays as
        ' written, after the literal "/".
        Assert.Equal(IO.Path.Combine(ConfigManager.SettingsFolder, "Blue") & "/%Nope%",
                     ConfigManager.ReplaceTokens("%SettingsFolder%/%Skin%/%Nope%", tokens))
    End Sub

    ''' <summary>Runs in a domain of its own, whose config file holds the version-1 setting.</summary>
    Private Shared Sub StartConfigManager()
        ' Runs inside the new domain. Being Shared, the callback carries no instance of the test
        ' class across the domain boundary.
        TraceService.Startup()
        Assert.NotNull(ConfigManager.SettingsFolder)
    End Sub

    <Fact>
    Public Sub AVersion1SettingIsUpgradedWhenTheWorkspaceSettingAndFileExist()
        Dim settings As String = IO.Path.Combine(data, "Upgrade.config")
        Dim workspace As String = IO.Path.Combine(data, "CustomizerWorkspace.xml")
        IO.File.WriteAllText(workspace, "<Workspace />")
        ' An application config holding the version-1 keys CoreOptionsConfig and CoreShellFolder.
        ' It points into this test's data copy and at a workspace file that exists.
        IO.File.WriteAllText(settings, String.Format("<configuration><appSettings><add key=""ConfigRootSection"" value=""UICustomizer"" />" &
            "<add key=""WorkspaceFile"" value=""{0}"" /><add key=""CoreOptionsConfig"" value=""{1}"" /><add key=""CoreShellFolder"" value=""{2}"" />" &
            "</appSettings></configuration>", workspace, IO.Path.Combine(data, "Test.config"), IO.Path.Combine(data, "Shell")))
        ' The domain reads this file as its configuration, so ConfigManager starts with fresh
        ' static state. Unload runs even if the callback throws.
        Dim domain As AppDomain = AppDomain.CreateDomain("Upgrade", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = settings})
        Try
            domain.DoCallBack(AddressOf StartConfigManager)
        Finally
            AppDomain.Unload(domain)
        End Try

        ' After the upgrade the old key is gone from the settings file. Test.config holds the
        ' shell folder as the relative "./Shell".
        Assert.Null(Harness.LoadXml(settings).SelectSingleNode("//add[@key='CoreOptionsConfig']"))
        Assert.Equal("./Shell", Harness.LoadXml(IO.Path.Combine(data, "Test.config")).SelectSingleNode("//UICustomizer/@shellFolder").Value)
    End Sub

    <Fact>
    Public Sub TheWorkspaceKeepsItsListsThroughASaveAndAReload()
        Dim path As String = IO.Path.Combine(data, "Workspace.xml")
        Using created As New UICWorkspaceDocument(path, True)
            ' The order given is kept: b comes before a, not sorted.
            created.Workspace.MRU.ReplaceAllWith(New List(Of String) From {"./b.config", "./a.config"})
            created.Workspace.LoadedDocuments.Add("./a.config")
            Assert.True(created.Save)
        End Using

        Using reloaded As New UICWorkspaceDocument(path)
            Assert.Equal({"./b.config", "./a.config"}, reloaded.Workspace.MRU.ToList)
            Assert.Equal({"./a.config"}, reloaded.Workspace.LoadedDocuments.ToList)
        End Using
    End Sub

    <Fact>
    Public Sub AWorkspaceWithoutItsRecentFilesElementKeepsThePathsItIsGiven()
        Dim path As String = IO.Path.Combine(data, "Workspace.xml")
        ' The file has only the LoadedDocs element. The MRU list must still hold the paths it is
        ' given, in order.
        IO.File.WriteAllText(path, "<Workspace><LoadedDocs /></Workspace>")

        Using workspace As New UICWorkspaceDocument(path)
            workspace.Workspace.MRU.ReplaceAllWith(New List(Of String) From {"./b.config"})
            workspace.Workspace.MRU.Add("./a.config")
            Assert.Equal({"./b.config", "./a.config"}, workspace.Workspace.MRU.ToList)
        End Using
    End Sub
End Class
