' Holds a group's value-edit records, built from configuration into an EditRecordCollection that
' receives both this object and the owning group.
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class ValueEdits
    Private _parent As OptionGroup
    Private _records As EditRecordCollection
    Private _extraInfo As String


    Public Sub New(ByVal parent As OptionGroup, ByVal configElement As cfgValueEdits)
        _parent = parent
        _extraInfo = configElement.ExtraInfo
        _records = New EditRecordCollection(Me, parent, configElement.Records)
    End Sub
    Friend Sub Destroy()
        ' The records are destroyed, but the Records property still returns the same collection
        ' afterwards.
        _records.Destroy()
        _parent = Nothing
    End Sub
    Public Property Parent() As OptionGroup
        Get
            Return _parent
        End Get
        Set(ByVal value As OptionGroup)
            ' Settable, so the owning group can be replaced after construction without rebuilding
            ' the records.
            _parent = value
        End Set
    End Property
    Public Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property
    Public ReadOnly Property Records() As EditRecordCollection
        Get
            Return _records
        End Get
    End Property

End Class
