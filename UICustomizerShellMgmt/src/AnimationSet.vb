' Holds named groups of animation definitions read from configuration. AnimationSet wraps one
' configured set, and AnimationSetCollection wraps all sets and lets callers fetch one by name;
' AnimationElementCollection uses that lookup to resolve its IncludeAnimationSet value. Destroy on
' the collection passes down to each set and to each definition in it.
Imports UICustomizer.Configuration
Imports System.Configuration

Public Class AnimationSet
    Inherits List(Of AnimationDefinition)
    Private _extraInfo As String
    Private _name As String

    Public Sub New(ByVal configSet As Configuration.cfgAnimationSet)
        MyBase.New()
        _extraInfo = configSet.ExtraInfo
        _name = configSet.Name
        Dim configDef As Configuration.cfgAnimationDefinition
        For Each configDef In configSet
            Me.Add(New AnimationDefinition(configDef))
        Next
    End Sub

    Friend Sub Destroy()
        Dim animation As AnimationDefinition
        For Each animation In Me
            animation.Destroy()
        Next
        Me.Clear()
    End Sub

    ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property
End Class

Public Class AnimationSetCollection
    Inherits List(Of AnimationSet)
    Private _extraInfo As String

    Public Sub New(ByVal configCol As Configuration.cfgAnimationSetCollection)
        MyBase.New()
        _extraInfo = configCol.ExtraInfo
        Dim configSet As Configuration.cfgAnimationSet
        For Each configSet In configCol
            Me.Add(New AnimationSet(configSet))
        Next
    End Sub

    Friend Sub Destroy()
        Dim animationSet As AnimationSet
        For Each animationSet In Me
            animationSet.Destroy()
        Next
        Me.Clear()
    End Sub

    ''' <summary>
    ''' The name lookup ignores case and returns the first set whose name matches. List.Find gives
    ''' Nothing when no set matches, and the merging code checks for that. The name reaches
    ''' MatchByName through matchName, so it is assigned first.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal animationSetName As String) As AnimationSet
        Get
            matchName = animationSetName
            Return Me.Find(AddressOf MatchByName)
        End Get
    End Property

    Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the name being searched for during a single Item call.
    ''' </summary>
    Private matchName As String

    Private Function MatchByName(ByVal animationSet As AnimationSet) As Boolean
        Return animationSet.Name.ToLower = matchName.ToLower
    End Function
End Class
