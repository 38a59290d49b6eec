' Reads a shell configuration file through System.Configuration to get its typed root section, and
' also keeps an XML copy of the same file so that path changes can be written back as attributes
' and saved straight away. It also models workspace documents: a Workspace root element with MRU
' and LoadedDocs children, each holding file elements that carry a path attribute. The list
' classes copy those children into memory on load, de-duplicate paths without regard to case, and
' rebuild the XML children from memory when saved. A workspace save flushes both lists into their
' nodes before the base document is written, so that order of calls must be kept.
Imports System.Configuration
Imports System.Collections.Specialized

Imports UICustomizer.Common
Imports UICustomizer.Common.PathUtils
Imports UICustomizer.Diagnostics
Imports System.IO
Imports System.Xml

''' <summary>
''' Keeps two views of one file: the root section returned by ConfigurationManager and the XML
''' document held by the base class. The ShellFolder and SavedSettings setters update both views and
''' then save.
''' </summary>
Public Class ShellConfigFile
    Inherits UICXMLDocument

    ''' <summary>
    ''' Keyed by category name and filled from the root section only after the shell folder check
    ''' passes; Dictionary.Add throws on a repeated name, and LoadConfig's catch reports that.
    ''' </summary>
    Private _categories As Dictionary(Of String, cfgCategory)
    Private _root As ConfigRootSection

#Region "Constructor"
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    ''' <summary>
    ''' An empty path skips loading, which leaves _root as Nothing so every root-backed property
    ''' returns an empty default.
    ''' </summary>
    Public Sub New(ByVal path As String)
        MyBase.New()

        Me.DocPath = path

        If Not String.IsNullOrEmpty(path) Then
            Me.LoadConfig(path)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        _root = Nothing

        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Public Properties"
    Public Shadows ReadOnly Property Document() As XmlDocument
        Get
            Return MyBase.Document
        End Get
    End Property

#End Region


#Region "Config File"
    ''' <summary>
    ''' Returns Nothing on any failure, including a missing file. Mapping ExeConfigFilename opens
    ''' the given path directly rather than the running application's own configuration;
    ''' showExceptions decides whether the failure is reported through TraceService.
    ''' </summary>
    Private Function OpenConfigFile(ByVal configFile As String, ByVal showExceptions As Boolean) As System.Configuration.Configuration
        Dim rtn As System.Configuration.Configuration = Nothing

        Try
            ' Open configuration by loading a specified configuration file (configFile) without assigning a machine/application
            ' Will open the file even if it's in the place of a running configuration file, or if it's renamed to the
            ' template file name
            Dim execonfile As New ExeConfigurationFileMap()

            ' Confirm the file exists
            If Not File.Exists(configFile) Then
                Throw New FileNotFoundException("Specified config file not found", configFile)
            End If

            execonfile.ExeConfigFilename = configFile

            rtn = ConfigurationManager.OpenMappedExeConfiguration(execonfile, ConfigurationUserLevel.None)
        Catch ex As Exception
            If showExceptions Then
                TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
            End If
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' Order matters here. The section is read first, and TryCast leaves _root as Nothing when the
    ''' section is missing or of another type. DocPath and Document are set before VerifyShellFolder
    ''' because that check resolves paths against DocFolder and may write to the XML. Categories are
    ''' reloaded only when the check succeeds; otherwise the previous entries stay.
    ''' </summary>
    Public Sub LoadConfig(ByVal configFile As String)
        Try
            Dim config As System.Configuration.Configuration = Me.OpenConfigFile(configFile, True)
            If config IsNot Nothing Then
                _root = TryCast(config.GetSection(ConfigManager.ConfigRootName), ConfigRootSection)

                If _root Is Nothing Then
                    Throw New ConfigurationErrorsException(ConfigManager.ConfigRootName & " section not found in " & configFile & ".")
                End If

                MyBase.DocPath = configFile
                ' This XML copy is what UpdateAttribute and Save work on, so it must be loaded
                ' before a new shell folder can be written.
                MyBase.Document = MyBase.OpenDocument(configFile, False)

                If Me.VerifyShellFolder(_root) Then
                    Me.Categories.Clear()
                    Me.AddCategories(_root.Categories)
                End If
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the configured shell folder against the config file's folder. It returns True when
    ''' the folder exists or when the user browses to one; a chosen folder is stored through the
    ''' ShellFolder setter, which saves the file. It returns False when the user declines or
    ''' cancels.
    ''' </summary>
    Private Function VerifyShellFolder(ByVal rootSection As ConfigRootSection) As Boolean
        Dim folder As String = PathUtils.FullPath(rootSection.ShellFolder, Me.DocFolder)
        Dim result As Boolean = False
        Try
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then
                Dim message As String
                If String.IsNullOrEmpty(folder) Then
                    message = "No shell folder specified in configuration file " & Me.DocPath
                Else
                    message = "Configuration file " & Me.DocPath & " specifies a shell folder that doesn't exist (" & folder & ")"
                End If
                message &= vbCrLf & "Would you like to browse for it?"

                ' The user is prompted with a modal message box, so this check needs an
                ' interactive session.
                If MsgBox(message, MsgBoxStyle.YesNo, "Locate Shell Folder") = MsgBoxResult.Yes Then
                    Dim newPath As String = BrowseForFolder(Me.DocFolder, "Locate Shell Folder", False)

                    If Not String.IsNullOrEmpty(newPath) Then
                        Me.ShellFolder = newPath
                        result = True
                    End If
                End If
            Else
                result = True
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The folder is stored relative to the config file's folder and exposed as a full path
    ''' resolved against DocFolder.
    ''' </summary>
    Public Property ShellFolder() As String
        Get
            If _root Is Nothing Then
                Return String.Empty
            End If

            Return PathUtils.FullPath(_root.ShellFolder, Me.DocFolder)
        End Get
        Set(ByVal value As String)
            If _root Is Nothing Then
                Exit Property
            End If

            ' Converts the chosen absolute folder into a Windows-style path relative to DocFolder.
            ' The case-insensitive comparison below means only a real change writes and saves the
            ' file.
            Dim newValue As String = PathUtils.RelativePath(Me.DocFolder, value, PathUtils.RelativePathAttributes.ToFolder, PathUtils.RelativePathAttributes.Windows, PathUtils.RelativePathAttributes.Windows)
            If _root.ShellFolder.ToLower = newValue.ToLower Then
                Exit Property
            End If

            _root.ShellFolder = newValue
            ' Keeps the XML attribute in step with the section object, because the save that
            ' follows writes the XML document.
            Me.UpdateAttribute("//" & ConfigManager.ConfigRootName, "shellFolder", newValue, True)
            Me.Save()
        End Set
    End Property

    ''' <summary>
    ''' The stored value may contain a ShellFolder token. The getter replaces it with the current
    ''' full shell folder and then resolves the result against DocFolder; the setter reverses this
    ''' by inserting tokens and then making the path relative.
    ''' </summary>
    Public Property SavedSettings() As String
        Get
            If _root Is Nothing Then
                Return String.Empty
            End If

            Dim tokens As New StringDictionary
            tokens("ShellFolder") = Me.ShellFolder
            Return FullPath(ConfigManager.ReplaceTokens(_root.SavedSettings, tokens), Me.DocFolder)
        End Get
        Set(ByVal value As String)
            If _root Is Nothing Then
                Exit Property
            End If

            Dim newValue As String = RelativePath(Me.DocFolder, ConfigManager.InsertSpecialPathTokens(value), PathUtils.RelativePathAttributes.ToFolder, PathUtils.RelativePathAttributes.Windows, PathUtils.RelativePathAttributes.Windows)
            If _root.SavedSettings.ToLower = newValue.ToLower Then
                Exit Property
            End If

            _root.SavedSettings = newValue
            Me.UpdateAttribute("//" & ConfigManager.ConfigRootName, "savedSettings", newValue, True)
            Me.Save()

        End Set
    End Property

    Private Sub AddCategories(ByVal cfgCategories As cfgCategoryCollection)
        For Each category As cfgCategory In cfgCategories
            Me.Categories.Add(category.Name, category)
        Next
    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property Root() As ConfigRootSection
        Get
            Return _root
        End Get
    End Property

    ''' <summary>
    ''' Created on first use, so callers always get a dictionary, even before any load.
    ''' </summary>
    Public ReadOnly Property Categories() As Dictionary(Of String, cfgCategory)
        Get
            If _categories Is Nothing Then
                _categories = New Dictionary(Of String, cfgCategory)
            End If

            Return _categories
        End Get
    End Property

    ''' <summary>
    ''' When nothing is loaded, this returns a new empty collection each time, so changes made to it
    ''' are not kept; Instructions below works the same way.
    ''' </summary>
    Public ReadOnly Property IncludeConfigs() As cfgFileCollection
        Get
            If _root Is Nothing Then
                Return New cfgFileCollection
            End If

            Return _root.IncludeConfigs
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            If _root Is Nothing Then
                Return String.Empty
            End If

            Return _root.Title
        End Get
    End Property

    Public ReadOnly Property Instructions() As cfgInstructions
        Get
            If _root Is Nothing Then
                Return New cfgInstructions
            End If

            Return _root.Instructions
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Wraps a file element whose path attribute holds the value. _path caches the attribute; without a
''' node, the path exists only in memory.
''' </summary>
Public Class FilePathElement
#Region "XML"
    Public Shared ReadOnly Property NodeTag() As String
        Get
            Return "file"
        End Get
    End Property
    Public Shared ReadOnly Property PathAttributeTag() As String
        Get
            Return "path"
        End Get
    End Property

    Private _path As String

    Private _node As XmlNode = Nothing

    Public Sub New()
        _node = Nothing
        _path = String.Empty
    End Sub

    Public Sub New(ByVal pathNode As XmlNode)
        _node = pathNode
        ' GetAttributeValue returns Nothing when the attribute is absent, so Path can be Nothing
        ' for a file node without a path attribute.
        _path = Me.GetAttributeValue(FilePathElement.PathAttributeTag)
    End Sub

    Public Function Create(ByVal ownerDoc As XmlDocument) As XmlNode
        Return Me.Create(ownerDoc, String.Empty)
    End Function

    ''' <summary>
    ''' Builds a detached file element in ownerDoc; the owning list's Save appends it to the tree.
    ''' Assigning Node re-reads _path from the new attribute, so Path equals filePath. With a null
    ''' ownerDoc, both Node and Path end up Nothing.
    ''' </summary>
    Public Function Create(ByVal ownerDoc As XmlDocument, ByVal filePath As String) As XmlNode
        Dim newNode As XmlNode = Nothing
        Dim attribute As XmlAttribute = Nothing

        If ownerDoc IsNot Nothing Then
            attribute = ownerDoc.CreateAttribute(FilePathElement.PathAttributeTag)
            newNode = ownerDoc.CreateElement(FilePathElement.NodeTag)
            attribute.Value = filePath

            newNode.Attributes.Append(attribute)
        End If

        Me.Node = newNode

        Return newNode
    End Function
#End Region

#Region "Properties"
    Public Property Path() As String
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
            ' Creates the attribute when it is missing. When there is no node, only the cached
            ' value changes.
            SetAttributeValue(FilePathElement.PathAttributeTag, value)
        End Set
    End Property

    Public Property Node() As XmlNode
        Get
            Return _node
        End Get
        Set(ByVal value As XmlNode)
            _node = value
            _path = Me.GetAttributeValue(FilePathElement.PathAttributeTag)
        End Set
    End Property
#End Region

    Protected Function GetAttribute(ByVal attrName As String) As XmlAttribute
        If _node Is Nothing Then Return Nothing

        Return _node.Attributes.ItemOf(attrName)
    End Function

    Protected Function GetAttributeValue(ByVal attrName As String) As String
        Dim attr As XmlAttribute = Me.GetAttribute(attrName)
        If attr Is Nothing Then Return Nothing

        Return attr.Value
    End Function

    ''' <summary>
    ''' When createIfNecessary is False and the attribute is missing, the call does nothing. A
    ''' missing node also leaves everything unchanged.
    ''' </summary>
    Protected Sub SetAttributeValue(ByVal attrName As String, ByVal value As String, Optional ByVal createIfNecessary As Boolean = True)
        Dim attr As XmlAttribute = Me.GetAttribute(attrName)
        If attr Is Nothing AndAlso Me.Node IsNot Nothing Then
            If createIfNecessary Then
                attr = Me.Node.OwnerDocument.CreateAttribute(attrName)
                If attr IsNot Nothing Then
                    _node.Attributes.Append(attr)
                End If
            Else
                Return
            End If
        End If

        If attr IsNot Nothing Then
            attr.Value = value
        End If
    End Sub

End Class

''' <summary>
''' An in-memory list of file paths bound to one XML list node, whose tag is supplied by the
''' subclass. Lookup and duplicate checks compare paths without regard to case.
''' </summary>
Public MustInherit Class FilePathElementList
    Inherits List(Of FilePathElement)

    Private _node As XmlNode = Nothing
    Public MustOverride ReadOnly Property NodeTag() As String

    Public Sub New()
        _node = Nothing
    End Sub

    Public Sub New(ByVal parentNode As XmlNode)
        _node = Me.GetListNode(parentNode)
        Me.Load(_node)
    End Sub

    ''' <summary>
    ''' Makes an empty list element holding only a line break, and binds to it without attaching it;
    ''' the caller appends it under its parent.
    ''' </summary>
    Public Function Create(ByVal ownerDoc As XmlDocument) As XmlNode
        Dim newNode As XmlNode = Nothing

        If ownerDoc IsNot Nothing Then
            newNode = ownerDoc.CreateElement(Me.NodeTag)
        End If
        If newNode IsNot Nothing Then
            newNode.AppendChild(ownerDoc.CreateWhitespace(vbCrLf))
        End If

        _node = newNode
        Return newNode
    End Function


    Protected Overridable Function GetListNode(ByVal parent As XmlNode) As XmlNode
        If parent Is Nothing Then Return Nothing

        Return parent.SelectSingleNode(Me.NodeTag)
    End Function


    Public Overridable Function Load() As Boolean
        Return Me.Load(Me.Node)
    End Function

    ''' <summary>
    ''' Clears first, so reloading replaces the contents instead of adding to them. Only direct
    ''' children named by FilePathElement.NodeTag are read. A Nothing node leaves the list empty and
    ''' returns False.
    ''' </summary>
    Public Overridable Function Load(ByVal listNode As XmlNode) As Boolean
        Dim result As Boolean = False

        Me.Clear()

        If listNode IsNot Nothing Then
            For Each pathNode As XmlNode In listNode.SelectNodes(FilePathElement.NodeTag)
                ' Here we skip parsing the file and just add the path
                Me.Add(Me.CreatePathElement(pathNode))
            Next
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the node's children in list order: the old content is wiped, then each element's
    ''' node is appended, each followed by a line break. Entries with no node, such as those added
    ''' while the list had no Parent, are skipped and so are not written.
    ''' </summary>
    Friend Overridable Sub Save()
        If Me.Node Is Nothing Then Exit Sub

        Me.Node.InnerXml = ""
        Me.Node.AppendChild(Me.Node.OwnerDocument.CreateWhitespace(vbCrLf))

        For Each pathElem As FilePathElement In Me
            If pathElem.Node IsNot Nothing Then
                Me.Node.AppendChild(pathElem.Node)
                Me.Node.AppendChild(Me.Node.OwnerDocument.CreateWhitespace(vbCrLf))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Nothing or an empty list just clears the contents. Repeats in the input are dropped by Add;
    ''' for example, "C:\a.xml" followed by "c:\A.XML" keeps only the first.
    ''' </summary>
    Public Sub ReplaceAllWith(ByVal files As Generic.List(Of String))
        Me.Clear()

        If files IsNot Nothing AndAlso files.Count > 0 Then
            For Each filePath As String In files
                Me.Add(filePath)
            Next
        End If
    End Sub

    Public Overloads Sub Add(ByVal element As FilePathElement)
        If Me(element.Path) IsNot Nothing Then
            ' Don't add duplicates
            Return
        End If

        MyBase.Add(element)
    End Sub

    Public Overloads Sub Add(ByVal text As String)
        If Me(text) IsNot Nothing Then
            ' Don't add duplicates
            Return
        End If

        Dim newFile As FilePathElement = Me.CreatePathElement(text)
        If newFile IsNot Nothing Then
            Me.Add(newFile)
        End If
    End Sub

    Public Overloads Sub Remove(ByVal text As String)
        Dim item As FilePathElement = Me(text)
        If item IsNot Nothing Then
            MyBase.Remove(item)
        End If
    End Sub

    ''' <summary>
    ''' List.Find passes its predicate only the element, so the path to match is kept in this field.
    ''' Item sets it just before calling Find.
    ''' </summary>
    Private matchPath As String

    ''' <summary>
    ''' Returns the first element whose path matches without regard to case, or Nothing when there
    ''' is none.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal path As String) As FilePathElement
        Get
            matchPath = path
            Return Me.Find(AddressOf MatchByPath)
        End Get
    End Property
    Protected Overridable Function CreatePathElement(ByVal pathNode As XmlNode) As FilePathElement
        Return New FilePathElement(pathNode)
    End Function

    ''' <summary>
    ''' When the list node sits under a parent, a real file node is created in that document so Save
    ''' can write it. Otherwise only the path is kept, and Save will skip the entry.
    ''' </summary>
    Protected Overridable Function CreatePathElement(ByVal text As String) As FilePathElement
        Dim element As New FilePathElement
        If Me.Parent IsNot Nothing Then
            element.Create(Me.Parent.OwnerDocument, text)
        Else
            element.Path = text
        End If

        Return element
    End Function

    Public ReadOnly Property Parent() As XmlNode
        Get
            If Me.Node Is Nothing Then
                Return Nothing
            End If

            Return Me.Node.ParentNode
        End Get
    End Property

    ''' <summary>
    ''' Assigning a node reloads the list from it, discarding the current entries.
    ''' </summary>
    Public Property Node() As XmlNode
        Get
            Return _node
        End Get
        Set(ByVal value As XmlNode)
            _node = value
            Me.Load()
        End Set
    End Property

    ''' <summary>
    ''' Paths come back in list order and may include Nothing for file nodes that lack a path
    ''' attribute.
    ''' </summary>
    Public Function ToList() As Generic.List(Of String)
        Dim paths As New Generic.List(Of String)
        For Each element As FilePathElement In Me
            paths.Add(element.Path)
        Next

        Return paths
    End Function

    Private Function MatchByPath(ByVal element As FilePathElement) As Boolean
        Return String.Compare(element.Path, Me.matchPath, True) = 0
    End Function
End Class

Public Class LoadedDocumentList
    Inherits FilePathElementList

#Region "XML"
    Public Overrides ReadOnly Property NodeTag() As String
        Get
            ' Tag of the Workspace child that lists loaded documents.
            Return "LoadedDocs"
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal parentNode As XmlNode)
        MyBase.New(parentNode)
    End Sub

End Class
Public Class MRUList
    Inherits FilePathElementList

#Region "XML"
    Public Overrides ReadOnly Property NodeTag() As String
        Get
            ' Tag of the Workspace child that lists recently used files.
            Return "MRU"
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal parentNode As XmlNode)
        MyBase.New(parentNode)
    End Sub
End Class

''' <summary>
''' A workspace XML document whose root element is bound to a UICWorkspaceElement held in _root.
''' </summary>
Public Class UICWorkspaceDocument
    Inherits UICXMLDocument

    Private _path As String

    Public Sub New()
        Me.New(String.Empty, False)
    End Sub

    Public Sub New(ByVal path As String, Optional ByVal createIfRequired As Boolean = False)
        MyBase.New(path, createIfRequired)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If _root IsNot Nothing Then
            _root.Dispose()
        End If
        _root = Nothing

        MyBase.Dispose(disposing)
    End Sub

    Private _root As UICWorkspaceElement

    ''' <summary>
    ''' The base load runs first, then the workspace binds to the new document element, which
    ''' reloads both lists from their child nodes.
    ''' </summary>
    Protected Overrides Sub Load(document As System.Xml.XmlDocument)
        MyBase.Load(document)

        If document IsNot Nothing Then
            Me.Workspace.Load(document.DocumentElement)
        End If
    End Sub

    ''' <summary>
    ''' Reset drops the lists and the node binding but keeps the same workspace object for a later
    ''' load.
    ''' </summary>
    Protected Overrides Sub Unload()
        MyBase.Unload()

        If _root IsNot Nothing Then
            _root.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Replaces _root with a fresh Workspace element, including empty MRU and LoadedDocs children,
    ''' and makes it the document's root.
    ''' </summary>
    Protected Overrides Sub CreateRootElement(ByVal document As System.Xml.XmlDocument)
        If document IsNot Nothing Then
            _root = New UICWorkspaceElement
            _root.Create(document)
            If _root.Node IsNot Nothing Then
                document.AppendChild(_root.Node)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On first use, binds to the current document's root element, which loads the lists from it.
    ''' </summary>
    Public ReadOnly Property Workspace() As UICWorkspaceElement
        Get
            If _root Is Nothing Then
                _root = New UICWorkspaceElement(Me.Document)
            End If

            Return _root
        End Get
    End Property

    ''' <summary>
    ''' The lists are written into their XML nodes first; otherwise the base save would write the
    ''' XML as it stood before the in-memory changes.
    ''' </summary>
    Public Overrides Function Save() As Boolean
        Me.Workspace.Save()

        Return MyBase.Save()
    End Function


End Class

''' <summary>
''' Holds the Workspace node together with its MRU and loaded-documents lists, each bound to its own
''' child node.
''' </summary>
Public Class UICWorkspaceElement
    Implements IDisposable

    Public Shared ReadOnly Property NodeTag() As String
        Get
            Return "Workspace"
        End Get
    End Property

    Public Sub New()
        Me.Reset()
    End Sub

    ''' <summary>
    ''' Setting Node runs Load, which resets the lists and binds them to the matching children of
    ''' the document element.
    ''' </summary>
    Public Sub New(ByVal ownerDoc As XmlDocument)
        If ownerDoc Is Nothing Then
            Me.Node = Nothing
        Else
            Me.Node = ownerDoc.DocumentElement
        End If

    End Sub

    Public Overridable Function Load() As Boolean
        Return Me.Load(_node)
    End Function

    ''' <summary>
    ''' Reset replaces both lists with new, unbound ones, so lists handed out earlier no longer
    ''' reflect this workspace. A missing MRU or LoadedDocs child leaves that list empty and without
    ''' a node, so its Save does nothing.
    ''' </summary>
    Public Overridable Function Load(ByVal node As XmlNode) As Boolean
        Dim result As Boolean = False

        Me.Reset()

        _node = node

        If node IsNot Nothing Then
            ' Assigning a list's Node makes that list load its file entries.
            _MRU.Node = node.SelectSingleNode(_MRU.NodeTag)
            _loadedDocs.Node = node.SelectSingleNode(_loadedDocs.NodeTag)

            result = True
        End If

        Return result
    End Function

    Private alreadyDisposed As Boolean = False

    ''' <summary>
    ''' alreadyDisposed makes repeat calls do nothing. Clearing the lists empties only the in-memory
    ''' entries and leaves the XML as it is.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not alreadyDisposed Then
            ' Only Managed resources can be disposed
            If disposing Then

                If _MRU IsNot Nothing Then
                    _MRU.Clear()
                End If

                If _loadedDocs IsNot Nothing Then
                    _loadedDocs.Clear()
                End If

                _MRU = Nothing
                _loadedDocs = Nothing

            End If

        End If
        alreadyDisposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Starts from two empty lists with no node.
    ''' </summary>
    Public Sub Reset()
        _MRU = New MRUList
        _loadedDocs = New LoadedDocumentList
        _node = Nothing
    End Sub

    Private _MRU As MRUList

    Private _loadedDocs As LoadedDocumentList

    Private _node As XmlNode

    ''' <summary>
    ''' Each list rewrites its own XML node; a list without a node is skipped.
    ''' </summary>
    Friend Sub Save()
        _MRU.Save()
        _loadedDocs.Save()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' The getter casts the stored node to XmlElement; the setter reloads the lists from the new
    ''' node.
    ''' </summary>
    Public Property Node() As XmlElement
        Get
            Return CType(_node, XmlElement)
        End Get
        Set(ByVal value As XmlElement)
            _node = value
            Me.Load()
        End Set
    End Property

    Public ReadOnly Property MRU() As MRUList
        Get
            Return _MRU
        End Get
    End Property

    Public ReadOnly Property LoadedDocuments() As LoadedDocumentList
        Get
            Return _loadedDocs
        End Get
    End Property

    ''' <summary>
    ''' Builds a detached Workspace element with fresh MRU and LoadedDocs children separated by line
    ''' breaks, and binds to it. Because the list nodes sit under the new element, their Parent is
    ''' set, so paths added later get real file nodes that Save can write.
    ''' </summary>
    Public Overridable Function Create(ByVal ownerDoc As XmlDocument) As XmlNode
        Dim newNode As XmlNode = Nothing

        If ownerDoc IsNot Nothing Then
            newNode = ownerDoc.CreateElement(UICWorkspaceElement.NodeTag)
        End If
        If newNode IsNot Nothing Then
            newNode.AppendChild(ownerDoc.CreateWhitespace(vbCrLf))

            _MRU = New MRUList
            _MRU.Create(ownerDoc)
            If _MRU.Node IsNot Nothing Then
                newNode.AppendChild(_MRU.Node)
                newNode.AppendChild(ownerDoc.CreateWhitespace(vbCrLf))
            End If

            _loadedDocs = New LoadedDocumentList
            _loadedDocs.Create(ownerDoc)
            If _loadedDocs.Node IsNot Nothing Then
                newNode.AppendChild(_loadedDocs.Node)
                newNode.AppendChild(ownerDoc.CreateWhitespace(vbCrLf))
            End If

        End If

        _node = newNode
        Return newNode
    End Function

#End Region
End Class
