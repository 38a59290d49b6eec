Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Public Class PathUtils

    ''' <summary>
    ''' Returns the full path for the given partialPath, using the given
    ''' rootPath as the parent; the rootPath defaults to the current application 
    ''' path if not supplied or rootPath is empty
    ''' </summary>
    ''' <param name="partialPath">The relative or full path</param>
    ''' <param name="rootPath">The parent path. Optional; assumes application path</param>
    ''' <returns>The full path</returns>
    ''' <remarks></remarks>
    Public Shared Function FullPath(ByVal partialPath As String, Optional ByVal rootPath As String = "") As String
        If String.IsNullOrEmpty(rootPath) Then
            rootPath = AppDomain.CurrentDomain.SetupInformation.ApplicationBase
        End If
        If String.IsNullOrEmpty(partialPath) Then
            Return String.Empty
        Else
            If Path.IsPathRooted(partialPath) Then
                Return partialPath
            Else
                Return Path.GetFullPath(Path.Combine(rootPath, partialPath))
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the relative path from the pathFrom folder to the pathTo folder/file
    ''' using the optional attributes. 
    ''' </summary>
    ''' <param name="pathFrom"></param>
    ''' <param name="pathTo"></param>
    ''' <param name="maxParentDepth">Do not allow to get relative to parents further than 3 levels away in the folder hierarchy</param>
    ''' <param name="attributeFrom">From is a folder, unless otherwise specified</param>
    ''' <param name="attributeTo">To is a folder, unless otherwise specified </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example>pathFrom="C:\MyFolder\MyWindow" pathTo="C:\MyFolder\MyImages" returns "..\MyImages"</example>
    Public Shared Function RelativePath(ByVal pathFrom As String, ByVal pathTo As String, _
        Optional ByVal maxParentDepth As Integer = 3, _
        Optional ByVal attributeFrom As RelativePathAttributes = RelativePathAttributes.Folder, _
        Optional ByVal attributeTo As RelativePathAttributes = RelativePathAttributes.Folder) As String

        Dim relativePathTo As StringBuilder = New StringBuilder(pathTo, 1024)
        Dim mustCreateRelative As Boolean = False

        If Not String.IsNullOrEmpty(pathFrom) AndAlso Not String.IsNullOrEmpty(pathTo) Then
            If maxParentDepth <= 0 Then
                mustCreateRelative = True
            Else
                Dim counter As Integer = 1
                Dim parent As DirectoryInfo = Directory.GetParent(pathFrom)
                Dim previousParent As String = String.Empty

                While counter <= maxParentDepth AndAlso Not parent Is Nothing
                    previousParent = parent.ToString
                    parent = Directory.GetParent(previousParent)
                    counter = counter + 1
                End While

                If Not String.IsNullOrEmpty(previousParent) AndAlso _
                    pathTo.ToLower.StartsWith(previousParent.ToLower) Then
                    mustCreateRelative = True
                End If
            End If
        End If

        If mustCreateRelative Then
            'Build the path leading from pathFrom to pathTo.
            'See http://msdn.microsoft.com/en-us/library/bb773748(VS.85).aspx#shlwapi_43
            If WinAPI.PathRelativePathTo(relativePathTo, pathFrom, attributeFrom, pathTo, attributeTo) = 0 Then Return pathTo
        End If
        Return relativePathTo.ToString
    End Function

    ''' <summary>
    ''' Compacts the given path to fit in the given length
    ''' </summary>
    ''' <param name="path">The path to compact</param>
    ''' <param name="maxLength">The maximum length</param>
    ''' <returns>A compacted path of given length</returns>
    ''' <remarks></remarks>
    Public Shared Function CompactPath(ByVal path As String, ByVal maxLength As Integer) As String
        Dim compacted As StringBuilder = New StringBuilder(maxLength)
        WinAPI.PathCompactPathEx(compacted, path, maxLength, 0)
        Return compacted.ToString
    End Function

    ''' <summary>
    ''' Displays a folder browser dialog and returns the user selection
    ''' </summary>
    ''' <param name="startPath">The starting folder</param>
    ''' <param name="title">The folder browser dialog title</param>
    ''' <param name="allowNew">Whether creation of folders is allowed</param>
    ''' <returns>The selected path</returns>
    ''' <remarks></remarks>
    Public Shared Function BrowseForFolder(ByVal startPath As String, ByVal title As String, ByVal allowNew As Boolean) As String
        Dim browser As New FolderBrowserDialog
        With browser
            .Description = title
            .SelectedPath = startPath
            .ShowNewFolderButton = allowNew
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Return .SelectedPath
            End If
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' Displays an open file dialog and returns the user selection
    ''' </summary>
    ''' <param name="startPath">The starting path</param>
    ''' <param name="filter">The filter to apply</param>
    ''' <param name="title">The dialog title</param>
    ''' <returns>The selected file path or nothing if dialog is cancelled</returns>
    ''' <remarks></remarks>
    Public Shared Function BrowseOpenFile(ByVal startPath As String, ByVal filter As String, ByVal title As String, ByVal checkExist As Boolean) As String
        Dim browser As New OpenFileDialog
        Dim selectedFile As String = Nothing

        With browser
            .CheckFileExists = checkExist
            .CheckPathExists = True
            If Not String.IsNullOrEmpty(startPath) Then .InitialDirectory = Path.GetDirectoryName(startPath)
            .FileName = Path.GetFileName(startPath)
            .Filter = filter
            .Title = title
            .SupportMultiDottedExtensions = True
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                selectedFile = .FileName
            End If
        End With
        Return selectedFile
    End Function

    ''' <summary>
    ''' Displays a save file dialog and returns the user selection
    ''' </summary>
    ''' <param name="startPath">The starting path</param>
    ''' <param name="filter">The filter to apply</param>
    ''' <param name="title">The dialog title</param>
    ''' <returns>The selected file path or nothing if dialog is cancelled</returns>
    ''' <remarks></remarks>
    Public Shared Function BrowseSaveFile(ByVal startPath As String, ByVal filter As String, ByVal title As String, ByVal checkExist As Boolean) As String
        Dim browser As New SaveFileDialog
        Dim selectedFile As String = Nothing

        With browser
            .AddExtension = True
            .ValidateNames = True
            .CheckFileExists = checkExist
            .CheckPathExists = True
            If Not String.IsNullOrEmpty(startPath) Then .InitialDirectory = Path.GetDirectoryName(startPath)
            .FileName = Path.GetFileName(startPath)
            .Filter = filter
            .Title = title
            .SupportMultiDottedExtensions = True
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                selectedFile = .FileName
            End If
        End With
        Return selectedFile
    End Function

#Region " Public Types "

    ''' <summary>
    ''' Path relative attributes for file system objects
    ''' </summary>
    ''' <remarks>Mirrors the Windows API FILE_ATTRIBUTE_xx path modifiers</remarks>
    Public Enum RelativePathAttributes As Integer
        File = &H0
        Folder = &H10
        None = File
        Relative = File
        Directory = Folder
        Prefix = Folder
        Windows = Folder
        ToFolder = Folder
    End Enum

#End Region

End Class
