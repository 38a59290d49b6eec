' Holds the EditRecords built from a cfgValueRecordCollection, each created with this collection
' as parent so records can fall back to its SrcFile. Records are looked up case-insensitively by
' name through the string indexer, which returns the first match or Nothing.
Imports UICustomizer.Configuration

Public Class EditRecordCollection
    Inherits List(Of EditRecord)

    Private _configCol As cfgValueRecordCollection
    Private _parent As ValueEdits
    Private _extraInfo As String

    Public Sub New(ByVal parent As ValueEdits, ByVal parentGroup As OptionGroup, ByVal configCol As cfgValueRecordCollection)
        _configCol = configCol
        _parent = parent
        _extraInfo = configCol.ExtraInfo

        For Each configRec As cfgValueRecord In configCol
            Add(New EditRecord(Me, parentGroup, configRec))
        Next
    End Sub

    Friend Sub Destroy()
        For Each item As EditRecord In Me
            item.Destroy()
        Next
        Clear()
        _configCol = Nothing
        _parent = Nothing
    End Sub

    Public ReadOnly Property Parent() As ValueEdits
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Unlike ExtraInfo, which is copied at construction, SrcFile reads and writes straight through
    ''' to the configuration object. Records copy it only when they are built, so a later change
    ''' does not reach existing records.
    ''' </summary>
    Public Property SrcFile() As String
        Get
            Return _configCol.SrcFile
        End Get
        Set(ByVal value As String)
            _configCol.SrcFile = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the indexer just before Find calls MatchByName.
    ''' </summary>
    Private matchName As String

    Default Public Overloads ReadOnly Property Item(ByVal recordName As String) As EditRecord
        Get
            matchName = recordName
            Return Find(AddressOf MatchByName)
        End Get
    End Property

    Public ReadOnly Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
    End Property

    Private Function MatchByName(ByVal record As EditRecord) As Boolean
        Return (record.Name.ToLower = matchName.ToLower)
    End Function

End Class
