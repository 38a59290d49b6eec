' Caches XML documents found under a shell folder and forwards node lookups, edits and saves to
' the cached copy. GetDocument is the common entry point: it resolves a path against the folder,
' searches loadedDocs by case-insensitive full path, and loads the file on first use. Paths that
' failed to load go into badDocs so they are not retried. Both lists stay Nothing until Reset
' runs, directly or through the ShellFolder setter with a new value; before that, GetDocument
' reports an error and returns Nothing. Utilities reads and writes object properties by name
' through TypeDescriptor.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Xml.Xsl

Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

#Region "UICCollection"
Public Class ShellManager

#Region "Private Variables"

    Private _shellFolder As String
    Friend loadedDocs As List(Of UICXMLDocument)
    ''' <summary>
    ''' Holds the path for MatchByDocPath, because List.Find passes the predicate only the element;
    ''' GetDocument sets it just before each search.
    ''' </summary>
    Dim matchPath As String
    ''' <summary>
    ''' Stores lowercased full paths, matching the lowercase check in LoadDocument.
    ''' </summary>
    Private badDocs As List(Of String)
    Private _configManager As ConfigManager
    Friend Function URIToLocalPath(URIString As String) As String
        Return New XmlUrlResolver().ResolveUri(New Uri(URIString), "").LocalPath
    End Function
#End Region

    ''' <summary>
    ''' Only stores the folder; the document lists are created by Reset.
    ''' </summary>
    Public Sub New(shellFolder As String)
        _shellFolder = shellFolder
    End Sub

#Region "Properties"
    Public Property ShellFolder As String
        Get
            Return _shellFolder
        End Get
        Set(ByVal value As String)
            ' Assigning the same folder keeps the cache; a different one disposes and forgets
            ' every loaded document.
            If value <> _shellFolder Then
                _shellFolder = value
                Reset()
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Disposes each cached document before clearing, and on the first call creates both lists.
    ''' </summary>
    Public Sub Reset()
        If loadedDocs Is Nothing Then
            loadedDocs = New List(Of UICXMLDocument)
        Else
            For Each doc As UICXMLDocument In loadedDocs
                doc.Dispose()
            Next
            loadedDocs.Clear()
        End If
        If badDocs Is Nothing Then
            badDocs = New List(Of String)
        Else
            badDocs.Clear()
        End If
    End Sub

#Region "Document reference functions"
    Public Function GetDocument(relativePath As String, Optional loadIfNecessary As Boolean = True) As UICXMLDocument
        ' Path.Combine returns relativePath unchanged when it is rooted, so the absolute paths
        ' from the XmlNode overload pass through; GetFullPath folds "..", e.g. C:\Shell with
        ' "..\cfg\a.xml" gives C:\cfg\a.xml.
        Dim docPath As String = Path.GetFullPath(Path.Combine(_shellFolder, relativePath))
        Dim doc As UICXMLDocument = Nothing
        Try
            matchPath = docPath
            doc = loadedDocs.Find(AddressOf MatchByDocPath)
            ' Save calls pass False so that a document not yet in the cache is not loaded just to
            ' be saved.
            If doc Is Nothing AndAlso loadIfNecessary Then doc = LoadDocument(docPath)
        Catch ex As Exception
            ' Failures are reported through TraceService and the caller receives Nothing.
            TraceService.HandleException(New Exception("Error finding document " & relativePath, ex), MethodBase.GetCurrentMethod, True)
        End Try
        Return doc
    End Function

    Public Function GetDocument(node As XmlNode, Optional loadIfNecessary As Boolean = True) As UICXMLDocument
        Return GetDocument(URIToLocalPath(node.BaseURI), loadIfNecessary)
    End Function

    Private Function LoadDocument(fullPath As String) As UICXMLDocument
        Dim doc As UICXMLDocument = Nothing
        ' A missing file, or one that failed earlier, yields Nothing without any trace entry.
        If File.Exists(fullPath) AndAlso Not badDocs.Contains(fullPath.ToLower) Then
            Try
                doc = New UICXMLDocument(fullPath, False)
                loadedDocs.Add(doc)
            Catch ex As Exception
                TraceService.HandleException(New Exception("Error loading document " & fullPath, ex), MethodInfo.GetCurrentMethod, True)
                ' Recording the failure makes later requests for this path return Nothing without
                ' reading the file again.
                badDocs.Add(fullPath.ToLower)
                doc = Nothing
            End Try
        End If
        Return doc
    End Function
#End Region

#Region "Find node functions"
    ''' <summary>
    ''' Loads the file if needed, so the check can cost a full document load.
    ''' </summary>
    Public Function NodeExists(fileName As String, xpression As String) As Boolean
        Return GetSingleNode(fileName, xpression) IsNot Nothing
    End Function

    Public Function GetSingleNode(fileName As String, xpression As String) As XmlNode
        Dim doc As UICXMLDocument = GetDocument(fileName, True)
        If doc IsNot Nothing Then
            Return doc.FindSingleNode(xpression)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The document is found from the node's BaseURI, so the node must come from a document loaded
    ''' from a file.
    ''' </summary>
    Public Function GetSingleNode(rootNode As XmlNode, xpression As String) As XmlNode
        Dim doc As UICXMLDocument = GetDocument(rootNode)
        If doc IsNot Nothing Then
            Return doc.FindSingleNode(rootNode, xpression)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetNodes(fileName As String, xpression As String) As XmlNodeList
        Dim doc As UICXMLDocument = GetDocument(fileName, True)
        If doc IsNot Nothing Then
            Return doc.FindNodes(xpression)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetNodes(rootNode As XmlNode, xpression As String) As XmlNodeList
        Dim doc As UICXMLDocument = GetDocument(rootNode, True)
        If doc IsNot Nothing Then
            Return doc.FindNodes(rootNode, xpression)
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "Add/change node functions"
    Public Sub RemoveNodes(fileName As String, xpression As String)
        Dim doc As UICXMLDocument = GetDocument(fileName, True)
        If doc IsNot Nothing Then
            doc.RemoveNodes(xpression)
        End If
    End Sub

    Public Function AppendNode(fileName As String, parentNodeXPression As String, nodeName As String, attributes As Dictionary(Of String, String), innerXML As String) As XmlNode
        Dim doc As UICXMLDocument = GetDocument(fileName, True)
        If doc Is Nothing Then Return Nothing
        Return doc.AppendNode(parentNodeXPression, nodeName, attributes, innerXML)
    End Function

    Public Sub CommentNode(fileName As String, nodeXpression As String)
        Dim doc As UICXMLDocument = GetDocument(fileName, True)
        If doc Is Nothing Then
            Return
        Else
            doc.CommentNode(nodeXpression)
            Return
        End If

    End Sub

    Public Sub UnCommentNode(fileName As String, parentNodeXPression As String, containsText As String)
        Dim doc As UICXMLDocument = GetDocument(fileName, True)
        If doc Is Nothing Then
            Return
        Else
            doc.UnCommentNode(parentNodeXPression, containsText)
            Return
        End If
    End Sub
#End Region

#Region "Document save functions"
    ''' <summary>
    ''' Saves only a document that is already cached; an unloaded path does nothing.
    ''' </summary>
    Public Sub SaveDocument(documentPath As String)
        Dim doc As UICXMLDocument = GetDocument(documentPath, False)
        If doc IsNot Nothing Then
            doc.Save()
        End If
    End Sub

    Public Sub SaveDocument(node As XmlNode)
        Dim doc As UICXMLDocument = GetDocument(node, False)
        If doc IsNot Nothing Then
            doc.Save()
        End If
    End Sub

    ''' <summary>
    ''' Once a Save returns False, the remaining documents are skipped; with three documents and the
    ''' second failing, the third is not saved and False is returned.
    ''' </summary>
    Public Function SaveAll() As Boolean
        Dim ok As Boolean = True
        For Each doc As UICXMLDocument In loadedDocs
            If ok Then ok = doc.Save
        Next
        Return ok
    End Function
#End Region

#Region "Match By Doc Path: Predicate for finding document"
    ''' <summary>
    ''' Compares case-insensitively, so C:\Shell\A.xml and c:\shell\a.xml count as the same
    ''' document.
    ''' </summary>
    Private Function MatchByDocPath(ByVal documentRec As UICXMLDocument) As Boolean
        Return documentRec.DocPath.ToLower = matchPath.ToLower
    End Function
#End Region
End Class
#End Region

#Region "Utilities"
Public Class Utilities
    ''' <summary>
    ''' Looks the property up by name, ignoring case, and returns Nothing when there is no such
    ''' property.
    ''' </summary>
    Public Shared Function GetProperty(obj As Object, name As String) As Object
        Dim target As PropertyDescriptor = TypeDescriptor.GetProperties(obj).Find(name, True)
        If target Is Nothing Then
            Return Nothing
        Else
            Return target.GetValue(obj)
        End If

    End Function

    ''' <summary>
    ''' Converts propValue with the target property's TypeConverter, e.g. the string "42" into an
    ''' Integer property. Returns False when the property is missing, the converter cannot convert
    ''' from propValue's type, or the conversion or assignment throws; a Nothing propValue throws at
    ''' GetType and also gives False.
    ''' </summary>
    Public Shared Function SetProperty(obj As Object, propertyName As String, propValue As Object) As Boolean
        Dim ok As Boolean = False
        Dim target As PropertyDescriptor = TypeDescriptor.GetProperties(obj).Find(propertyName, True)
        If target IsNot Nothing Then
            Dim converter As TypeConverter = TypeDescriptor.GetConverter(target.PropertyType)
            Try
                If converter.CanConvertFrom(propValue.GetType()) Then
                    target.SetValue(obj, converter.ConvertFrom(propValue))
                    ok = True
                End If
            Catch ex As Exception 'If we can't convert to the destination type, we failed
            End Try
        End If

        Return ok
    End Function
End Class
#End Region
