' Reads and upgrades the application's own .exe configuration, and holds the shared workspace
' document with the most-recently-used and loaded-document lists. The shared constructor opens the
' configuration, requires the root-section name, migrates legacy v1 settings and then loads the
' workspace, so every public member sees an upgraded, loaded state. The upgrade writes a workspace
' file, records its path under the WorkspaceFile app setting, and refreshes the cached appSettings
' section so later reads see the change. Token helpers expand %Name% placeholders in paths from
' app settings or built-in values, and turn My Documents paths back into a token.
Imports UICustomizer.Common
Imports System.Reflection
Imports System.Configuration
Imports UICustomizer.Diagnostics
Imports System.IO
Imports System.Text.RegularExpressions

Public Class ConfigManager
    Public Const MRU_LENGTH As Integer = 9
#Region " Members "
    ''' <summary>
    ''' Name of the root configuration section, read from the
    ''' ConfigRootSection key of the application settings.
    ''' </summary>
    Private Shared _rootName As String
    Public Const DEFAULT_CORE_CONFIG_FILE_NAME As String = "Core.config"

    ''' <summary>
    ''' These names match the shellFolder and savedSettings attributes declared on
    ''' ConfigRootSection; the upgrade writes shellFolder onto the root element of a configuration
    ''' document.
    ''' </summary>
    Public Const CONFIG_SHELL_FOLDER_SETTING As String = "shellFolder"
    Public Const CONFIG_SAVED_SETTINGS_SETTING As String = "savedSettings"
    Public Const UIC_ROOTNAME_SETTING As String = "ConfigRootSection"
    ''' <summary>
    ''' Legacy v1 app-setting keys; UpgradeTo20 reads them, and removes the options key once the
    ''' migration succeeds.
    ''' </summary>
    Private Const CORE_SHELL_FOLDER_SETTING As String = "CoreShellFolder"
    Private Const v1_OPTIONS_CONFIG_SETTING As String = "CoreOptionsConfig"
    ''' <summary>
    ''' Writable handle to the .exe configuration. Edits saved through it do not reach
    ''' ConfigurationManager.AppSettings until the appSettings section is refreshed, which is why
    ''' each Save here is followed by RefreshSection.
    ''' </summary>
    Private Shared _appConfig As System.Configuration.Configuration
    ''' <summary>
    ''' Names the document that serves as the application's workspace configuration.
    ''' </summary>
    Private Shared _wsConfig As UICWorkspaceDocument
    ''' <summary>
    ''' Workspace file name, used both beside a migrated v1 options config and in SettingsFolder
    ''' when no workspace is configured.
    ''' </summary>
    Private Const DEFAULT_WS_FILENAME As String = "CustomizerWorkspace.xml"
#End Region

#Region " Custom Settings Embedded "
#Region " Workspace and basic settings configured here "
    ''' <summary>
    ''' This setting serves to store the application's
    ''' workspace file.
    ''' </summary>
    Private Const WS_FILE_SETTING As String = "WorkspaceFile"
#End Region
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Runs once, before the first use of any shared member. An exception thrown here surfaces as
    ''' TypeInitializationException, and the type stays unusable for the rest of the application
    ''' domain.
    ''' </summary>
    Shared Sub New()
        _appConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
#If DEBUG Then
        TraceService.WriteLine("Loading " & _appConfig.FilePath)
#End If
        _rootName = ConfigurationManager.AppSettings(UIC_ROOTNAME_SETTING)

        If String.IsNullOrEmpty(_rootName) Then
            Throw New ConfigurationErrorsException(UIC_ROOTNAME_SETTING & " application setting not found.")
        End If
        ' The upgrade must run before LoadWorkspace, because it creates the workspace file and the
        ' WorkspaceFile setting that LoadWorkspace reads.
        UpgradeToCurrent()
        LoadWorkspace()
    End Sub
#End Region

#Region " Public methods "
#Region " Application upgrade "
    Public Shared Sub UpgradeToCurrent()
        UpgradeTo20()
    End Sub
#Region " From Version 1 "

    ''' <summary>
    ''' Migrates v1 settings: when the legacy CoreOptionsConfig key is present, it builds a
    ''' workspace file next to that config, writes the legacy shell folder into the config as a
    ''' relative shellFolder attribute, and drops the legacy key. Without the key it only makes sure
    ''' a default workspace exists. Returns False on failure, after reporting it through
    ''' TraceService.
    ''' </summary>
    Private Shared Function UpgradeTo20() As Boolean
        Dim result As Boolean = True
        Try
            Dim coreShellFolder As String,
                coreOptionsConfig As String

            coreShellFolder = ConfigurationManager.AppSettings(CORE_SHELL_FOLDER_SETTING)
            coreOptionsConfig = ConfigurationManager.AppSettings(v1_OPTIONS_CONFIG_SETTING)
            Dim coreShellPath As String = ""
            Dim optionsConfigPath As String = ""
            Dim optionsWorkspace As Boolean = True

            If Not String.IsNullOrEmpty(coreShellFolder) Then
                coreShellPath = PathUtils.FullPath(ReplaceTokens(coreShellFolder), "")
            End If

            If String.IsNullOrEmpty(coreOptionsConfig) Then
                'Usamos el valor por defecto, lo que significa una workspace vacía, con el archivo por defecto
                optionsWorkspace = False
            Else
                optionsConfigPath = PathUtils.FullPath(ReplaceTokens(coreOptionsConfig), "")
            End If
            If optionsWorkspace Then
                Dim cfgList As New List(Of String)
                Dim docList As New List(Of String)
                ' The new workspace lives in the same folder as the legacy options config, e.g.
                ' C:\Cfg\Options.config gives C:\Cfg\CustomizerWorkspace.xml.
                Dim optionsWorkspacePath As String = IO.Path.Combine(IO.Path.GetDirectoryName(optionsConfigPath), DEFAULT_WS_FILENAME)
                ' The same path, relative to SettingsFolder, seeds both the MRU list and the
                ' loaded-documents list, so the migrated config appears as recent and is reopened.
                cfgList.Add(PathUtils.RelativePath(SettingsFolder, optionsConfigPath, 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.None))
                docList.Add(PathUtils.RelativePath(SettingsFolder, optionsConfigPath, 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.None))
                result = EnsureWorkspaceSetting(optionsWorkspacePath, cfgList, docList)
                If result Then
                    If v20_CreateShellFolderSetting(optionsConfigPath, coreShellPath) Then
                        ' The legacy key is removed only after both the workspace and the
                        ' shellFolder attribute were written, so a failed migration is tried again
                        ' on the next start; once removed, later starts take the default branch.
                        _appConfig.AppSettings.Settings.Remove(v1_OPTIONS_CONFIG_SETTING)
                        _appConfig.Save(ConfigurationSaveMode.Modified)
                        ConfigurationManager.RefreshSection("appSettings")
                    Else
                        result = False
                    End If
                End If
            Else
                ' Its result is not checked, so this branch leaves result True unless an exception
                ' occurs.
                EnsureWorkspaceSetting()
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
            result = False
        End Try

        Return result

    End Function
    ''' <summary>
    ''' Returns False without changes when the config file does not exist. Otherwise it sets the
    ''' shellFolder attribute on the element found by the XPath //&lt;root name&gt;, storing the
    ''' shell path relative to the document's own folder, and saves the document.
    ''' </summary>
    Private Shared Function v20_CreateShellFolderSetting(ByVal configPath As String, ByVal shellPath As String) As Boolean
        Dim result As Boolean = False
        Try
            If IO.File.Exists(configPath) Then
                Using uicDoc As New UICXMLDocument(configPath, False)
                    uicDoc.UpdateAttribute("//" & _rootName, CONFIG_SHELL_FOLDER_SETTING, PathUtils.RelativePath(uicDoc.DocFolder, shellPath, 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.Directory), True)
                    uicDoc.Save()
                    result = True
                End Using
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Writes a new workspace document at filePath, creating its folder first, and fills the MRU
    ''' and loaded-document lists; a Nothing list is skipped. Returns the Save result, or False
    ''' after reporting an exception.
    ''' </summary>
    Private Shared Function CreateWorkspaceFile(ByVal filePath As String, ByVal MRUList As List(Of String), ByVal loadedDocs As List(Of String)) As Boolean
        Dim docFolder As String = IO.Path.GetDirectoryName(filePath)
        Dim currMRU As String
        Dim currDoc As String
        Try

            If Not IO.Directory.Exists(docFolder) Then
                IO.Directory.CreateDirectory(docFolder)
            End If
            Using wsDoc As New UICWorkspaceDocument(filePath, True)
                If Not MRUList Is Nothing Then
                    With wsDoc.Workspace.MRU
                        For Each currMRU In MRUList
                            .Add(currMRU)
                        Next
                    End With
                End If
                If Not loadedDocs Is Nothing Then
                    With wsDoc.Workspace.LoadedDocuments
                        For Each currDoc In loadedDocs
                            .Add(currDoc)
                        Next
                    End With
                End If
                ' Returning inside Using still disposes the document after Save has run.
                Return wsDoc.Save
            End Using
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates the workspace file and records it under WorkspaceFile when the setting is missing or
    ''' no file exists at wsFilePath. If both exist, nothing is written and True is returned, so an
    ''' existing workspace is not overwritten by the seed lists. The stored value is not compared
    ''' with wsFilePath.
    ''' </summary>
    Private Shared Function EnsureWorkspaceSetting(ByVal wsFilePath As String, ByVal MRUList As List(Of String), ByVal loadedDocs As List(Of String)) As Boolean
        Try
            Dim wsSetting = _appConfig.AppSettings.Settings(WS_FILE_SETTING)
            If wsSetting Is Nothing OrElse Not IO.File.Exists(wsFilePath) Then
                ' The setting stores the path relative to the application folder rather than as an
                ' absolute path.
                Dim wsRelPath As String = PathUtils.RelativePath(My.Application.Info.DirectoryPath, wsFilePath, 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.None)
                If CreateWorkspaceFile(wsFilePath, MRUList, loadedDocs) Then
                    ' Removing first makes the key end up holding only the new path, whether or
                    ' not it existed before.
                    _appConfig.AppSettings.Settings.Remove(WS_FILE_SETTING)
                    _appConfig.AppSettings.Settings.Add(WS_FILE_SETTING, wsRelPath)
                    _appConfig.Save(ConfigurationSaveMode.Modified)
                    ConfigurationManager.RefreshSection("appSettings")
                    Return True
                Else : Return False
                End If
            End If
            Return True
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Default-path variant. Does nothing when the setting exists and points at an existing file.
    ''' Otherwise it recreates the workspace at the configured path, or at
    ''' SettingsFolder\CustomizerWorkspace.xml when no setting exists, seeded with Core.config from
    ''' SettingsFolder if that file is present and with empty lists if not.
    ''' </summary>
    Private Shared Function EnsureWorkspaceSetting() As Boolean
        Dim wsSetting = _appConfig.AppSettings.Settings(WS_FILE_SETTING)
        If wsSetting Is Nothing OrElse Not IO.File.Exists(PathUtils.FullPath(wsSetting.Value, "")) Then
            Dim defaultCfg As String = IO.Path.Combine(SettingsFolder, DEFAULT_CORE_CONFIG_FILE_NAME)
            Dim cfgList As New List(Of String)
            Dim docList As New List(Of String)

            Dim wsPath As String
            If wsSetting Is Nothing Then
                wsPath = IO.Path.Combine(SettingsFolder, DEFAULT_WS_FILENAME)
            Else : wsPath = PathUtils.FullPath(wsSetting.Value, "")
            End If

            If File.Exists(defaultCfg) Then
                cfgList.Add(PathUtils.RelativePath(SettingsFolder, defaultCfg, 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.None))
                docList.Add(PathUtils.RelativePath(SettingsFolder, defaultCfg, 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.None))
            End If
            ' Both lists hold the same entry, so their order in this call has no effect.
            Return EnsureWorkspaceSetting(wsPath, docList, cfgList)
        Else : Return True
        End If
    End Function
#Region " GUI Persistence "
    ''' <summary>
    ''' Opens the workspace named by WorkspaceFile, or constructs a document without a path when the
    ''' setting is absent. Any exception leaves _wsConfig as Nothing.
    ''' </summary>
    Private Shared Sub LoadWorkspace()
        Dim wsSetting = _appConfig.AppSettings.Settings(WS_FILE_SETTING)
        Try
            Dim wsDoc As UICWorkspaceDocument
            If wsSetting Is Nothing Then
                wsDoc = New UICWorkspaceDocument()
            Else : wsDoc = New UICWorkspaceDocument(PathUtils.FullPath(wsSetting.Value, ""), True)
            End If
            _wsConfig = wsDoc
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
            ' With _wsConfig Nothing, Workspace returns Nothing, the MRU and LoadedDocuments
            ' getters return empty lists, their setters do nothing, and SaveWorkspace does
            ' nothing.
            _wsConfig = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Changes made through the MRU and LoadedDocuments setters stay in memory until this is
    ''' called.
    ''' </summary>
    Public Shared Sub SaveWorkspace()
        If Not _wsConfig Is Nothing Then _wsConfig.Save()
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Folder of the running application domain's configuration file; the base for relative paths
    ''' in the upgrade and the value of the %SettingsFolder% token.
    ''' </summary>
    Public Shared ReadOnly Property SettingsFolder() As String
        Get
            Return Path.GetDirectoryName(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        End Get
    End Property

#Region " Versión 2 - configuracion WorkSpace "
    Public Shared ReadOnly Property Workspace() As UICWorkspaceElement
        Get
            If _wsConfig Is Nothing Then Return Nothing
            Return _wsConfig.Workspace
        End Get
    End Property
    ''' <summary>
    ''' The getter returns a new list built with ToList, so editing it does not change the
    ''' workspace; assign the list back through the setter, then call SaveWorkspace.
    ''' </summary>
    Public Shared Property MRU() As List(Of String)
        Get
            If Workspace Is Nothing Then
                Return New List(Of String)
            Else : Return Workspace.MRU.ToList
            End If
        End Get
        Set(ByVal value As List(Of String))
            If Not Workspace Is Nothing Then
                Workspace.MRU.ReplaceAllWith(value)
            End If
        End Set
    End Property
    Public Shared Property LoadedDocuments() As List(Of String)
        Get
            If Workspace Is Nothing Then
                Return New List(Of String)
            Else : Return Workspace.LoadedDocuments.ToList
            End If
        End Get
        Set(ByVal value As List(Of String))
            If Not Workspace Is Nothing Then
                Workspace.LoadedDocuments.ReplaceAllWith(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Opens an arbitrary file as a mapped exe configuration. A missing file is raised inside the
    ''' Try so it follows the same path as other failures: it is reported only when showExceptions
    ''' is True, and every failure returns Nothing.
    ''' </summary>
    Private Shared Function OpenConfigFile(ByVal configFile As String, ByVal showExceptions As Boolean) As System.Configuration.Configuration
        Dim result As System.Configuration.Configuration = Nothing
        Try
            Dim cfgFileMap As New ExeConfigurationFileMap
            If Not System.IO.File.Exists(configFile) Then Throw New FileNotFoundException("Specified config file not found", configFile)
            cfgFileMap.ExeConfigFilename = configFile
            result = ConfigurationManager.OpenMappedExeConfiguration(cfgFileMap, ConfigurationUserLevel.None)

        Catch ex As Exception
            If showExceptions Then TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
        End Try
        Return result
    End Function
#End Region
#Region " Path and assembly tokenization "
    ''' <summary>
    ''' Replaces the application's internal tokens in the given path with their concrete value, and
    ''' also replaces other tokens specified by the user in the tokenList Dictionary
    ''' </summary>
    ''' <param name="tokenizedString">A string containing tokens as substrings enclosed in % characters. Ej: 
    ''' "%AppFolder%\Includes\MyDll.dll"</param>
    ''' <param name="additionalTokenList">A StringDictionary containing the token names as keys and its
    ''' respective values as items</param>
    ''' <returns>The tokenized string with its tokens replaced by their respective values.</returns>
    ''' <remarks>
    ''' The tokens for replacement will be searched first in the application's config file, then in the tokenList
    ''' if it was passed as an argument.
    ''' <para>Available tokens:</para>
    ''' <para>%AppFolder%: The application's private bin</para>
    ''' <para>%SettingsFolder%: The application's config file folder</para>
    ''' </remarks>
    Public Shared Function ReplaceTokens(ByVal tokenizedString As String, Optional ByVal additionalTokenList As Collections.Specialized.StringDictionary = Nothing) As String
        Dim result As String = tokenizedString
        Try
            ' Strings without a % are returned as given, without building the token table.
            If Not String.IsNullOrEmpty(tokenizedString) AndAlso tokenizedString.Contains("%") Then
                Dim tokenList As New Collections.Specialized.StringDictionary
                ' Built-in tokens are set first, so an entry in additionalTokenList with the same
                ' name replaces the built-in value. StringDictionary keys are case-insensitive, so
                ' %appfolder% and %AppFolder% resolve alike.
                tokenList("AppFolder") = Path.GetDirectoryName(AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
                tokenList("SettingsFolder") = SettingsFolder
                tokenList("MyDocuments") = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                If Not additionalTokenList Is Nothing Then
                    Dim currEntry As System.Collections.DictionaryEntry
                    For Each currEntry In additionalTokenList
                        tokenList(CStr(currEntry.Key)) = CStr(currEntry.Value)
                    Next
                End If
                result = ReplaceTokensInternal(tokenizedString, tokenList)
            End If
        Catch ex As Exception
            ' On failure the input string is returned unchanged.
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Replaces the tokens in the given string with their concrete assigned value.
    ''' </summary>
    ''' <param name="tokenizedString">A string containing tokens as substrings enclosed in % characters. Ej: 
    ''' "%AppFolder%\Includes\MyDll.dll"</param>
    ''' <param name="tokenList">A StringDictionary containing the token names as keys and its
    ''' respective values as items</param>
    ''' <returns>The tokenized string with its tokens replaced by their respective values.</returns>
    ''' <remarks>The App Settings are reviewed first; if they don't contain a matching token,
    ''' the tokenList is used.</remarks>
    Private Shared Function ReplaceTokensInternal(ByVal tokenizedString As String, ByVal tokenList As Collections.Specialized.StringDictionary) As String
        Dim result As String = tokenizedString
        Try
            If Not String.IsNullOrEmpty(tokenizedString) AndAlso tokenizedString.Contains("%") Then
                ' Only names made of word characters match, so a placeholder such as %My Folder%
                ' is left alone.
                Dim pattern As String = "%\w+%"
                Dim matches As MatchCollection = Regex.Matches(tokenizedString, pattern)
                If matches.Count > 0 Then
                    For Each currMatch As Match In matches
                        Dim currToken As String = currMatch.Value.Replace("%", "")
                        Dim currValue As String = ConfigurationManager.AppSettings(currToken)
                        If currValue Is Nothing AndAlso Not tokenList Is Nothing Then currValue = tokenList(currToken)
                        ' The found value is expanded recursively, so a setting may itself contain
                        ' tokens: with SettingsFolder = C:\App and a setting Cfg =
                        ' %SettingsFolder%\Cfg, %Cfg%\a.xml becomes C:\App\Cfg\a.xml.
                        currValue = ReplaceTokensInternal(currValue, tokenList)
                        ' A token with no value stays in the result verbatim. Replace substitutes
                        ' every occurrence of the token text, so a repeated token is fully handled
                        ' by its first match.
                        If Not currValue Is Nothing Then result = result.Replace(currMatch.Value, currValue)
                    Next
                End If
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Reverses the %MyDocuments% expansion: a path equal to or inside the My Documents folder is
    ''' rewritten with the token, compared case-insensitively. Any other path, and empty input, is
    ''' returned exactly as passed.
    ''' </summary>
    Public Shared Function InsertSpecialPathTokens(ByVal pathString As String) As String
        Dim result As String = pathString
        ' Computed outside the Try, so an exception from PathUtils.FullPath reaches the caller.
        Dim fullPath As String = PathUtils.FullPath(pathString, "")
        Dim myDocs As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        Try

            If Not String.IsNullOrEmpty(pathString) Then
                If fullPath.ToLower = myDocs.ToLower Then
                    result = "%MyDocuments%"
                ElseIf fullPath.ToLower.StartsWith(myDocs.ToLower & "\") Then
                    result = "%MyDocuments%" & fullPath.Substring(myDocs.Length)
                End If
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Resolves tokens with the same lookup order as ReplaceTokensInternal and hands nested values
    ''' to ReplaceTokensInternal for expansion.
    ''' </summary>
    Private Shared Function TokenizeInternal(ByVal tokenizedString As String, ByVal tokenList As Collections.Specialized.StringDictionary) As String
        Dim result As String = tokenizedString
        Try
            If Not String.IsNullOrEmpty(tokenizedString) AndAlso tokenizedString.Contains("%") Then
                Dim pattern As String = "%\w+%"
                Dim matches As MatchCollection = Regex.Matches(tokenizedString, pattern)
                If matches.Count > 0 Then
                    For Each currMatch As Match In matches
                        Dim currToken As String = currMatch.Value.Replace("%", "")
                        Dim currValue As String = ConfigurationManager.AppSettings(currToken)
                        If currValue Is Nothing AndAlso Not tokenList Is Nothing Then currValue = tokenList(currToken)
                        currValue = ReplaceTokensInternal(currValue, tokenList)
                        If Not currValue Is Nothing Then result = result.Replace(currMatch.Value, currValue)
                    Next
                End If
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
        End Try
        Return result
    End Function
#End Region
#Region " Loading of configurations "
    ''' <summary>
    ''' Wraps the ShellConfigFile constructor; a file that cannot be loaded yields Nothing after
    ''' being reported, so callers must test the result.
    ''' </summary>
    Public Shared Function LoadConfig(ByVal configFile As String) As ShellConfigFile
        Dim result As ShellConfigFile
        Try
            result = New ShellConfigFile(configFile)
        Catch ex As Exception
            TraceService.HandleException(ex, MethodInfo.GetCurrentMethod, True)
            result = Nothing
        End Try

        Return result
    End Function
#End Region
#End Region
#End Region

    ''' <summary>
    ''' Root section name from the ConfigRootSection app setting; the shared constructor guarantees
    ''' it is not empty.
    ''' </summary>
    Public Shared ReadOnly Property ConfigRootName() As String
        Get
            Return _rootName
        End Get
    End Property
End Class
