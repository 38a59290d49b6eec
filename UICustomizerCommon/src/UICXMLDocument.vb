Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports UICustomizer.Diagnostics
Imports System.Text.RegularExpressions

''' <summary>
''' Class providing low level XML services to UIC objects modelized
''' as XML files
''' </summary>
''' <remarks></remarks>
Public Class UICXMLDocument
    Implements IDisposable

#Region " Private Fields "

    Private Const DefaultNameSpace As String = "core"
    Private Const TEMP_FILE_EXT As String = ".TMP"
    Private Const BACKUP_FILE_EXT As String = ".BKP"
    Private alreadyDisposed As Boolean = False
    Private _document As XmlDocument
    Private _docPath As String
    Private _namespaceMgr As XmlNamespaceManager

#End Region

#Region " Nested Types "

    Private Class RegexStrings
        Public Const PrefixNodeExpressPartOne As String = "(?<startToken>[/[:]|^|//)((?<attribute>@.+?\s*=\s*'.+?')|(?!\w+[(:])(?<node>\w+))"
        Public Const PrefixNodeReplacePartOne As String = "${startToken}${attribute}~core:${node}`"
        Public Const PrefixNodeExpressPartTwo As String = "~core:`"
        Public Const PrefixNodeReplacePartTwo As String = ""
        Public Const PrefixNodeExpressPartThree As String = "~(?<node>.+?)`"
        Public Const PrefixNodeReplacePartThree As String = "${node}"
    End Class

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Creates a new UICXMLDocument object
    ''' </summary>
    ''' <remarks>For maintainability, do not add code here as it must be
    ''' language independent. See overload constructor</remarks>
    Public Sub New()
        Me.New(String.Empty, False)
    End Sub

    ''' <summary>
    ''' Creates a new UICXMLDocument object according to
    ''' documentPath parameter
    ''' </summary>
    ''' <remarks>Put any language specific code in this constructor</remarks>
    Public Sub New(ByVal documentPath As String, Optional ByVal createIfRequired As Boolean = False)
        _docPath = documentPath
        Document = OpenDocument(documentPath, createIfRequired)
    End Sub

#End Region

#Region " Document Handling Functions "

    ''' <summary>
    ''' OpenDocument creates a new XmlDocument object according to XML content of file 
    ''' given by path.
    ''' </summary>
    ''' <param name="path">The path to the XML file</param>
    ''' <param name="createIfRequired">Create the file if it does not already exist</param>
    ''' <returns>An XML DOM (XmlDocument object) initialized with the XML data in the file specified</returns>
    ''' <remarks></remarks>
    Public Function OpenDocument(ByVal path As String, ByVal createIfRequired As Boolean) As XmlDocument
        Dim doc As XmlDocument = Nothing

        Unload()
        If Not String.IsNullOrEmpty(path) Then
            'Get new doc
            doc = New XmlDocument
            doc.PreserveWhitespace = True
            doc.XmlResolver = Nothing
            'Open and load
            If File.Exists(path) Then
                doc.Load(path)
            ElseIf createIfRequired Then
                doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", "yes"))
                doc.AppendChild(doc.CreateWhitespace(vbCrLf))
                'Handle root element creation 
                CreateRootElement(doc)
                'Save file if doc has wellformed root element
                If Not doc.DocumentElement Is Nothing Then doc.Save(path)
            End If
        End If
        Return doc
    End Function

    ''' <summary>
    ''' Each UIC XML file has its own structure. Derived classes can hook on this event
    ''' to access the XML document root element capability to create and initialize properly
    ''' the first level of the UIC XML file when it has not be created yet
    ''' </summary>
    ''' <param name="document">The document currently being created</param>
    ''' <remarks></remarks>
    Protected Overridable Sub CreateRootElement(ByVal document As XmlDocument)

    End Sub

    ''' <summary>
    ''' Unload current Document and derived Classes data
    ''' </summary>
    ''' <remarks>To be implemented by derived classes</remarks>
    Protected Overridable Sub Unload()
        _document = Nothing
        _namespaceMgr = Nothing
    End Sub

    Protected Overridable Sub Load(ByVal document As XmlDocument)
        _namespaceMgr = Nothing
        If (Not document Is Nothing AndAlso
            Not document.DocumentElement Is Nothing) Then
            BuildNSManager(_document)
        End If
    End Sub

#End Region

#Region " Document Data Handlers "

    ''' <summary>
    ''' The XMLDocument containing window data
    ''' </summary>
    ''' <value>An XMLDocument</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Document() As XmlDocument
        Get
            Return _document
        End Get
        Set(ByVal value As XmlDocument)
            _document = value
            Load(value)
        End Set
    End Property

    ''' <summary>
    ''' The path of file contnaining  the document
    ''' </summary>
    ''' <value>A string containing a file path</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property DocPath() As String
        Get
            Return _docPath
        End Get
        Set(ByVal value As String)
            _docPath = value
        End Set
    End Property

    ''' <summary>
    ''' The folder containing the file containing the document
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DocFolder() As String
        Get
            If String.IsNullOrEmpty(_docPath) Then Return String.Empty
            Return Path.GetDirectoryName(_docPath)
        End Get
    End Property

    ''' <summary>
    ''' Build NS Manager: we want to give a name to core namespace, as we have no 
    ''' control in the XML files
    ''' </summary>
    ''' <param name="document"></param>
    ''' <remarks>see NamespaceManager property</remarks>
    Private Sub BuildNSManager(ByVal document As XmlDocument)

        Try

            _namespaceMgr = New XmlNamespaceManager(document.NameTable)
            _namespaceMgr.AddNamespace(DefaultNameSpace, document.DocumentElement.NamespaceURI)

        Catch ex As Exception

            ' No worries
            ' HTML page are not using namespaces
            TraceService.HandleException(ex, CType(MethodBase.GetCurrentMethod(), MethodInfo), True)

        End Try

    End Sub

#End Region

#Region " Document Saving "

    ''' <summary>
    ''' Saves the Xml document to the original file. Save is backed by an intermediate
    ''' temp file.
    ''' </summary>
    ''' <remarks>Uses temp file for precaution</remarks>
    Public Overridable Function Save() As Boolean
        Dim saved As Boolean = False

        If SaveToTemp() Then
            saved = ReplaceDocWithTemp()
            'Delete any temp file that may remain
            If File.Exists(TempFilePath) Then
                Try
                    File.Delete(TempFilePath)
                Catch ex As Exception
                    'ignore
                End Try
            End If
        End If
        Return saved

    End Function

    ''' <summary>
    ''' Saves the Xml in temp file
    ''' </summary>
    ''' <remarks>Pretty prints the XML data</remarks>
    Private Function SaveToTemp() As Boolean

        Dim settings As XmlWriterSettings
        Dim writer As XmlWriter = Nothing

        Try
            settings = New XmlWriterSettings
            settings.Indent = True
            writer = XmlWriter.Create(TempFilePath, settings)
            Document.Save(writer)
            Return True
        Catch ex As Exception
            TraceService.HandleException(ex, CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
            Return False
        Finally
            If Not writer Is Nothing Then writer.Close()
        End Try

    End Function

    Private Function ReplaceDocWithTemp() As Boolean
        Dim saved As Boolean = True

        Try
            If File.Exists(DocPath) Then
                File.Replace(TempFilePath, DocPath, BackupFilePath)
            Else
                File.Copy(TempFilePath, DocPath, True)
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
            saved = False
        End Try
        If File.Exists(BackupFilePath) Then
            Try
                File.Delete(BackupFilePath)
            Catch ex As Exception
                'ignore
            End Try
        End If
        Return saved
    End Function

    Private ReadOnly Property TempFilePath() As String
        Get
            Dim filePath As String = Path.GetDirectoryName(DocPath)
            Dim fileName As String = Path.GetFileNameWithoutExtension(DocPath) + TEMP_FILE_EXT
            Return Path.Combine(filePath, fileName)
        End Get
    End Property

    Private ReadOnly Property BackupFilePath() As String
        Get
            Dim filePath As String = Path.GetDirectoryName(DocPath)
            Dim fileName As String = Path.GetFileNameWithoutExtension(DocPath) + BACKUP_FILE_EXT
            Return Path.Combine(filePath, fileName)
        End Get
    End Property

#End Region

#Region " Useful XML Services "

    ''' <summary>
    ''' Finds the single Top node corresponding to the XPath expression criteria in the document
    ''' </summary>
    ''' <param name="criteria">A XPath expression identifying the node</param>
    ''' <returns>The matching node, if any, Nothing otherwise</returns>
    ''' <remarks></remarks>
    Public Function FindSingleNode(ByVal criteria As String) As XmlNode
        If Document Is Nothing Then Return Nothing
        Return FindSingleNode(Document, criteria)
    End Function

    ''' <summary>
    ''' Finds all Top nodes corresponding to the XPath expression criteria in the document
    ''' </summary>
    ''' <param name="criteria">A XPath expression identifying the nodes</param>
    ''' <returns>The matching nodes, if any, Nothing otherwise</returns>
    ''' <remarks></remarks>
    Public Function FindNodes(ByVal criteria As String) As XmlNodeList
        If Document Is Nothing Then Return Nothing
        Return FindNodes(Document, criteria)
    End Function

    ''' <summary>
    ''' Finds the single node corresponding to the XPath expression criteria in rootNode 
    ''' </summary>
    ''' <param name="rootNode">The node where to find the node matching criteria</param>
    ''' <param name="criteria">The XPath expression identifying the node</param>
    ''' <returns>The matching node, if any, Nothing otherwise</returns>
    ''' <remarks></remarks>
    Public Function FindSingleNode(ByVal rootNode As XmlNode, ByVal criteria As String) As XmlNode
        If Document Is Nothing Then Return Nothing
        Return rootNode.SelectSingleNode(MassageCriteria(criteria), _namespaceMgr)
    End Function

    ''' <summary>
    ''' Finds all nodes corresponding to the XPath expression criteria in rootNode 
    ''' </summary>
    ''' <param name="rootNode">The node where to find the node matching criteria</param>
    ''' <param name="criteria">The XPath expression identifying the nodes</param>
    ''' <returns>The matching nodes, if any, Nothing otherwise</returns>
    ''' <remarks></remarks>
    Public Function FindNodes(ByVal rootNode As XmlNode, ByVal criteria As String) As XmlNodeList
        Return rootNode.SelectNodes(MassageCriteria(criteria), _namespaceMgr)
    End Function

    ''' <summary>
    ''' Removes the nodes found by the given XPath expression
    ''' </summary>
    ''' <param name="xpression">A node XPath expression</param>
    ''' <remarks></remarks>
    Public Sub RemoveNodes(ByVal xpression As String)
        Dim nextSiblingNode As XmlNode
        Dim foundNodes As XmlNodeList
        Dim parentNode As XmlNode
        Dim foundNode As XmlNode
        Try
            foundNodes = FindNodes(xpression)
            For Each foundNode In foundNodes
                parentNode = foundNode.ParentNode
                nextSiblingNode = foundNode.NextSibling
                parentNode.RemoveChild(foundNode)
                'Should remove the extra CrlF ...
                If Not nextSiblingNode Is Nothing Then
                    If TypeOf nextSiblingNode Is XmlWhitespace OrElse nextSiblingNode.Value = vbCrLf Then
                        parentNode.RemoveChild(nextSiblingNode)
                    End If
                End If
            Next foundNode
        Catch ex As Exception
            TraceService.HandleException(New Exception("Error processing XPath expression " & xpression, ex), CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the attribute value of the 1st node identified by the given expression
    ''' </summary>
    ''' <param name="parentNodeXPression"></param>
    ''' <param name="attribName"></param>
    ''' <param name="value"></param>
    ''' <param name="createIfRequired">Whether to create the attribute if it does not exist</param>
    ''' <returns>True if the insert succeeds, False otherwise</returns>
    ''' <remarks></remarks>
    Public Function UpdateAttribute(ByVal parentNodeXPression As String,
            ByVal attribName As String, ByVal value As String, Optional ByVal createIfRequired As Boolean = True) As Boolean
        Dim nodeToUpdate As XmlNode
        Dim foundAttribute As XmlAttribute
        nodeToUpdate = FindSingleNode(parentNodeXPression)
        foundAttribute = Nothing
        Try
            If Not nodeToUpdate Is Nothing Then
                foundAttribute = nodeToUpdate.Attributes.ItemOf(attribName)
                If foundAttribute Is Nothing AndAlso createIfRequired Then
                    foundAttribute = nodeToUpdate.OwnerDocument.CreateAttribute(attribName)
                    nodeToUpdate.Attributes.Append(foundAttribute)
                End If
                If Not foundAttribute Is Nothing Then foundAttribute.Value = value
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
            foundAttribute = Nothing
        End Try
        Return Not foundAttribute Is Nothing
    End Function

    ''' <summary>
    ''' Append a node of type nodeName with given inner XML given the parent node's XPath expression
    ''' </summary>
    ''' <param name="parentNodeXPression">An XPath expression identifying the parent node</param>
    ''' <param name="nodeName">The name of the node to append under parent node</param>
    ''' <param name="attributes">The dictionary containing the attribute's name and values; can be Nothing</param>
    ''' <param name="innerXML">The inner XML string</param>
    ''' <returns>The appended node</returns>
    ''' <remarks></remarks>
    Public Function AppendNode(ByVal parentNodeXPression As String, ByVal nodeName As String,
            ByVal attributes As Dictionary(Of String, String), ByVal innerXML As String) As XmlNode
        Dim newNode As XmlNode = Nothing
        Dim parentNode As XmlNode
        Dim newAttrib As XmlAttribute

        Try
            parentNode = FindSingleNode(parentNodeXPression)
            If Not parentNode Is Nothing Then
                newNode = Document.CreateNode(XmlNodeType.Element, nodeName, parentNode.NamespaceURI)
                If Not newNode Is Nothing Then
                    'Set Attributes if any
                    If Not attributes Is Nothing AndAlso attributes.Count > 0 Then
                        For Each m As KeyValuePair(Of String, String) In attributes
                            newAttrib = Document.CreateAttribute(m.Key)
                            newAttrib.Value = m.Value
                            newNode.Attributes.Append(newAttrib)
                        Next m
                    End If
                    'Set the inner XML
                    newNode.InnerXml = innerXML
                    'Append the node and a whitespace so that all nodes are neatly spaced
                    parentNode.AppendChild(newNode)
                    parentNode.AppendChild(Document.CreateWhitespace(vbCrLf))
                End If
            End If
        Catch ex As Exception
            TraceService.HandleException(New Exception("Error appending node '" & nodeName & "' under parent expression " & parentNodeXPression, ex), CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
            newNode = Nothing
        End Try
        Return newNode
    End Function

    ''' <summary>
    ''' Makes a comment from the node found as per xpath expression
    ''' </summary>
    ''' <param name="nodeXpression">A valid node XPath expression</param>
    ''' <remarks></remarks>
    Public Sub CommentNode(ByVal nodeXpression As String)
        Dim nodeToComment As XmlNode
        Dim newComment As XmlComment

        nodeToComment = FindSingleNode(nodeXpression)
        Try
            If Not nodeToComment Is Nothing Then
                Dim xmlns As XmlAttribute = Document.DocumentElement.Attributes.GetNamedItem("xmlns")
                Dim newCommentContent As String = If(IsNothing(xmlns), nodeToComment.OuterXml, nodeToComment.OuterXml.Replace(xmlns.OuterXml, ""))
                newComment = Document.CreateComment(newCommentContent)
                nodeToComment.ParentNode.ReplaceChild(newComment, nodeToComment)
            End If
        Catch ex As Exception
            TraceService.HandleException(New Exception("Error commenting node with XPath expression '" & nodeXpression & "'", ex), CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
        End Try
    End Sub

    ''' <summary>
    ''' Uncomments the comment node containing containsText text, replacing it with
    ''' the node made from the uncommented comment
    ''' </summary>
    ''' <param name="parentNodeXPression">A valid parent node XPath expression </param>
    ''' <param name="containsText">A text contained in the comment node to search for</param>
    ''' <remarks></remarks>
    Public Sub UnCommentNode(ByVal parentNodeXPression As String, ByVal containsText As String)
        Dim found As Boolean
        Dim newNode As XmlDocumentFragment

        Dim parentNode As XmlNode = FindSingleNode(parentNodeXPression)
        Dim newTagText As String
        Dim foundComment As XmlComment
        Dim commentString As String
        Dim xmlns As XmlAttribute
        Try
            If Not parentNode Is Nothing Then
                'Fetch all comments and do a contains search on the comment string
                For Each foundComment In parentNode.SelectNodes("comment()")
                    If Not found Then
                        With foundComment
                            If foundComment.Data.ToLower.Contains(containsText.ToLower) Then
                                'Get the full tag string
                                newTagText = ExtractNodeTagFromComment(.Data)
                                If Not String.IsNullOrEmpty(newTagText) Then
                                    xmlns = Document.DocumentElement.Attributes.GetNamedItem("xmlns")
                                    'Cut out everything before newTagText as it is other comments
                                    commentString = .Data.Substring(.Data.IndexOf(newTagText)).Trim
                                    'Remove the annoying " -"  (skill drop down comment issue)
                                    commentString = commentString.Replace("<!- -", "<!--")
                                    commentString = commentString.Replace("- ->", "-->")
                                    newNode = Document.CreateDocumentFragment()
                                    newNode.InnerXml = "<dummy " & If(xmlns Is Nothing, "", xmlns.OuterXml) & ">" & commentString & "</dummy>"
                                    parentNode.ReplaceChild(newNode.FirstChild.FirstChild, foundComment)
                                    found = True
                                End If
                            End If
                        End With
                    End If
                Next foundComment
            End If
        Catch ex As Exception
            TraceService.HandleException(New Exception("Error un-commenting node with Parent XPath expression '" & parentNodeXPression & "', search text '" & containsText & "'", ex), CType(MethodBase.GetCurrentMethod(), MethodInfo), True)
        End Try
    End Sub

    Private Function ExtractNodeTagFromComment(ByVal comment As String) As String
        Dim regExpr As String = "(?<tag><\w+.*?>)"
        Dim matchResults As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(comment, regExpr)

        If matchResults.Success Then
            Return matchResults.Groups.Item("tag").Value()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Massages the given node search criteria to add "core:" prefix to each not prefixed node
    ''' </summary>
    ''' <param name="criteria">A string expression identifying the nodes to search for</param>
    ''' <returns>The massaged XPath expression with added "core:" prefix to each not prefixed node</returns>
    ''' <remarks>adapted from http://forums.microsoft.com/MSDN/ShowPost.aspx?PostID=428405&SiteID=1</remarks>
    Private Function MassageCriteria(ByVal criteria As String) As String

        'Insert core prefix to nodenames when:
        '  criteria start or after /, [, and : tokens
        'Exceptions:
        '  do not insert core prefix before nodenames
        '  - with namespace prefix specifiers
        '  - with function calls

        Dim massaged As String = Regex.Replace(criteria, RegexStrings.PrefixNodeExpressPartOne, RegexStrings.PrefixNodeReplacePartOne)
        massaged = Regex.Replace(massaged, RegexStrings.PrefixNodeExpressPartTwo, RegexStrings.PrefixNodeReplacePartTwo)
        massaged = Regex.Replace(massaged, RegexStrings.PrefixNodeExpressPartThree, RegexStrings.PrefixNodeReplacePartThree)
        Return massaged
    End Function

#End Region

#Region " Dispose Pattern "

    ''' <summary>
    '''  Implements IDisposable
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.alreadyDisposed Then
            If disposing Then
                Me.Unload()
            End If
        End If
        Me.alreadyDisposed = True
    End Sub

#End Region

End Class
