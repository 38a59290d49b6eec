' A named list of window definitions built from one configured window set, which
' WindowElementCollection reaches through the group's WindowSets.
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class WindowSet
    Inherits List(Of WindowDefinition)


    Private _extraInfo As String
    Private _name As String

    Public Sub New(ByVal configSet As cfgWindowSet)
        _extraInfo = configSet.ExtraInfo
        _name = configSet.Name

        For Each configWin As cfgWindowDefinition In configSet
            Add(New WindowDefinition(configWin))
        Next

    End Sub
    Friend Sub Destroy()
        ' Empties the list without calling Destroy on each definition, so their configuration
        ' references stay set.
        Clear()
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
