' Groups the fields that edit one record of an XML source, under an EditRecordCollection. The
' constructor copies the record settings from a cfgValueRecord and builds its SaveActions and its
' field collection, and Save asks each field to write itself back. DataNode holds the record's XML
' node, but unlike a field's DataNode, setting it pushes nothing to the fields.
Imports System.Xml
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

Public Class EditRecord
    Inherits DexDataElement(Of EditRecord)

    Private _fields As EditRecordFieldCollection

    Private _dataNode As XmlNode

    Private _srcFile As String
    Private _srcXPath As String
    Private _extraInfo As String
    Dim _name As String
    Private _saveActions As SaveActions
    Private _labelText As String

    Public Sub New(ByVal parent As EditRecordCollection, ByVal parentGroup As OptionGroup, ByVal configRec As cfgValueRecord)
        MyBase.New(parent)

        _srcFile = configRec.SrcFile
        _srcXPath = configRec.SrcXPath
        _name = configRec.Name
        _extraInfo = configRec.ExtraInfo
        _saveActions = New SaveActions(Me, configRec.SaveActions)
        _labelText = OptionsManager.ParseAcceleratorKey(configRec.LabelText)

        ' A record without its own source file takes the collection's, which is read through to
        ' the collection's configuration object at this moment.
        If String.IsNullOrEmpty(_srcFile) Then
            _srcFile = parent.SrcFile
        End If

        _fields = New EditRecordFieldCollection(Me, parentGroup, configRec.Fields)

        _dataNode = Nothing
    End Sub

    ''' <summary>
    ''' Base cleanup runs first, then every field is destroyed.
    ''' </summary>
    Friend Overrides Sub Destroy()
        MyBase.Destroy()
        _fields.Destroy()
        _dataNode = Nothing
    End Sub

    Protected Overrides ReadOnly Property HostObject() As EditRecord
        Get
            Return Me
        End Get
    End Property

    Public Shadows ReadOnly Property Parent() As EditRecordCollection
        Get
            Return CType(MyBase.Parent, EditRecordCollection)
        End Get
    End Property

    Public ReadOnly Property SrcFile() As String
        Get
            Return _srcFile
        End Get
    End Property

    Public ReadOnly Property SrcXPath() As String
        Get
            Return _srcXPath
        End Get
    End Property

    Public ReadOnly Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property LabelText() As String
        Get
            Return _labelText
        End Get
    End Property

    Public ReadOnly Property SaveActions() As SaveActions
        Get
            Return _saveActions
        End Get
    End Property

    Friend Property DataNode() As XmlNode
        Get
            Return _dataNode
        End Get
        Set(ByVal Value As XmlNode)
            _dataNode = Value
        End Set
    End Property


    ''' <summary>
    ''' Saves fields in collection order: field-set fields first, then those configured on the
    ''' record. Nothing here writes a file or runs SaveActions.
    ''' </summary>
    Public Sub Save()
        For Each field As EditRecordField In Fields
            field.Save()
        Next
    End Sub

    Public ReadOnly Property Fields() As EditRecordFieldCollection
        Get
            Return _fields
        End Get
    End Property

End Class
