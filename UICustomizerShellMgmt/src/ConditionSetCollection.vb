''' <summary>
''' Holds every ConditionSet built from a cfgConditionSetCollection and lets callers fetch one by
''' name. The string indexer stores the requested name in matchName and then runs List.Find with
''' MatchByName, so the comparison is case-insensitive, the first match wins and Nothing comes back
''' when no set matches.
''' </summary>
Public Class ConditionSetCollection
    Inherits System.Collections.Generic.List(Of ConditionSet)

    Private _configCol As Configuration.cfgConditionSetCollection
    Private _extraInfo As String

    Public Sub New(ByVal configCol As Configuration.cfgConditionSetCollection)
        _configCol = configCol
        _extraInfo = configCol.ExtraInfo
        For Each configSet As Configuration.cfgConditionSet In configCol
            Add(New ConditionSet(configSet))
        Next
    End Sub

    Friend Sub Destroy()
        For Each item As ConditionSet In Me
            item.Destroy()
        Next
        Clear()
        _configCol = Nothing
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal conditionSetName As String) As ConditionSet
        Get
            matchName = conditionSetName
            Return Find(AddressOf MatchByName)
        End Get
    End Property

    Public Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Shared between the indexer and MatchByName; it must be set before Find runs.
    ''' </summary>
    Private matchName As String

    Private Function MatchByName(ByVal conditionSet As ConditionSet) As Boolean
        Return (conditionSet.Name.ToLower = matchName.ToLower)
    End Function

End Class
