' Builds a list of WindowSet objects, one per entry in the given configuration collection, and
' keeps the collection's extra info text. Sets can be looked up by name, ignoring case. Destroy
' tears each set down, then empties the list.
Imports UICustomizer.Configuration

Public Class WindowSetCollection
    Inherits System.Collections.Generic.List(Of WindowSet)

    Private _configCol As cfgWindowSetCollection
    Private _extraInfo As String

    ''' <summary>
    ''' Holds the name for the current lookup: Item sets it just before Find so MatchByName can read
    ''' it.
    ''' </summary>
    Private matchName As String

    ' Constructors
    Public Sub New(ByVal configCol As cfgWindowSetCollection)
        Me._configCol = configCol
        ' Read once here; the ExtraInfo setter changes only this field, not configCol.
        Me._extraInfo = configCol.ExtraInfo

        ' Create an internal WindowSet for each one in the config collection
        Dim configWindowSet As cfgWindowSet
        For Each configWindowSet In configCol
            MyBase.Add(New WindowSet(configWindowSet))
        Next
    End Sub

    Friend Sub Destroy()
        Dim windowSet As WindowSet
        For Each windowSet In Me
            windowSet.Destroy()
        Next
        ' Emptied after each set is destroyed, so the list keeps no destroyed sets.
        Me.Clear()
        Me._configCol = Nothing
    End Sub

    '------------------- Public interface -------------------
    Default Public ReadOnly Property Item(ByVal windowSetName As String) As WindowSet
        Get
            Me.matchName = windowSetName
            ' Returns the first set whose name matches, so "Main" finds "MAIN"; gives Nothing when
            ' none matches.
            Return MyBase.Find(AddressOf MatchByName)
        End Get
    End Property

    Public Property ExtraInfo() As String
        Get
            Return Me._extraInfo
        End Get
        Set(ByVal Value As String)
            Me._extraInfo = Value
        End Set
    End Property

    '------------------- Private utility methods -------------------
    Private Function MatchByName(ByVal windowSet As WindowSet) As Boolean
        Return windowSet.Name.ToLower = Me.matchName.ToLower
    End Function

End Class
