' Builds one OptionGroup per configured group of a category and finds groups by name without
' regard to case. The lookup shares the matchName field with MatchByName, and Destroy tears down
' every group before emptying the list.
Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

Public Class OptionGroupCollection
    Inherits System.Collections.Generic.List(Of OptionGroup)

    Private _parentCategory As OptionCategory
    Private _configCol As cfgGroupCollection
    Private _extraInfo As String

    Public Sub New(ByVal parentCategory As OptionCategory, ByVal configCol As cfgGroupCollection)
        Me._configCol = configCol
        Me._extraInfo = configCol.ExtraInfo
        Me._parentCategory = parentCategory

        For Each configDef As cfgGroup In configCol
            ' Each group is given the category, not this collection, as its parent.
            Add(New OptionGroup(_parentCategory, configDef))
        Next

    End Sub
    Friend Sub Destroy()
        For Each group As OptionGroup In Me
            group.Destroy()
        Next group
        Clear()


        Me._configCol = Nothing
        Me._parentCategory = Nothing
    End Sub
    Public Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property

    Public ReadOnly Property Parent() As OptionCategory
        Get
            Return _parentCategory
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As OptionGroup
        Get
            matchName = name
            ' Returns Nothing when no group's name matches. For example, "Colors" finds a group
            ' named "COLORS".
            Return Find(AddressOf MatchByName)
        End Get
    End Property


    Private matchName As String

    Private Function MatchByName(ByVal group As OptionGroup) As Boolean
        Return group.Name.ToLower = Me.matchName.ToLower
    End Function

End Class
