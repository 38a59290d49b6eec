' Builds an ordered list of ConditionSetCondition objects, one per condition in a cfgConditionSet
' and in configuration order, and copies the set's name and extra info. Name is fixed at
' construction, and Destroy releases each condition before clearing the list.
Imports UICustomizer.Configuration

Public Class ConditionSet
    Inherits System.Collections.Generic.List(Of ConditionSetCondition)

    Private _configSet As cfgConditionSet
    Private _extraInfo As String
    Private _name As String

    Public Sub New(ByVal configSet As cfgConditionSet)
        _configSet = configSet
        _extraInfo = configSet.ExtraInfo
        _name = _configSet.Name
        For Each configCondition As cfgCondition In configSet
            Add(New ConditionSetCondition(configCondition))
        Next
    End Sub

    Friend Sub Destroy()
        For Each item As ConditionSetCondition In Me
            item.Destroy()
        Next
        Clear()
        _configSet = Nothing
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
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

End Class
