Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics
Imports UICustomizer.Common

''' <summary>
''' Save steps for one parent, plus the windows and animations to add or remove on save.
''' </summary>
Public Class SaveActions
    Inherits List(Of SaveAction)

    ''' <summary>
    ''' Each window list gets this object as its parent, so a merged window list can reach the
    ''' group's window sets through Parent.Parent.MyGroup.
    ''' </summary>
    Private _addWindows As WindowElementCollection
    Private _removeWindows As WindowElementCollection
    Private _addAnimations As AnimationElementCollection
    Private _removeAnimations As AnimationElementCollection

    Private _parent As Object
    Private _extraInfo As String
    Private _configActions As cfgSaveActions
    Private _whenSelected As Boolean
    Private _parentType As System.Type


    ''' <summary>
    ''' Parent must expose MyGroup. WindowElementCollection reaches it through late binding on
    ''' this Object-typed property to find the group's window sets.
    ''' </summary>
    Public Sub New(ByVal parent As Object, ByVal configActions As cfgSaveActions)
        Me._parent = parent
        Me._configActions = configActions
        ' The WindowElementCollection constructor does not read Parent. The group is looked up
        ' only when IncludingWindowSet is read, so assigning _parent before this line is enough.
        Me._addWindows = New WindowElementCollection(Me, configActions.AddWindows)
        Me._removeWindows = New WindowElementCollection(Me, configActions.RemoveWindows)
        Me._addAnimations = New AnimationElementCollection(Me, configActions.AddAnimations)
        Me._removeAnimations = New AnimationElementCollection(Me, configActions.RemoveAnimations)
        _extraInfo = configActions.ExtraInfo
        _whenSelected = configActions.WhenSelected

        ' Each configured save action becomes one SaveAction, in configuration order, with this
        ' list as its owner.
        For Each configAction As cfgSaveAction In configActions
            Add(New SaveAction(Me, configAction))
        Next

    End Sub
    ''' <summary>
    ''' Drops the configuration and the parent, and destroys both window collections.
    ''' </summary>
    Friend Sub Destroy()

        Me._configActions = Nothing
        ' Each window collection destroys its items and clears itself. AddWindows and
        ' RemoveWindows still return those emptied collections afterwards, and their Parent is
        ' Nothing.
        Me._addWindows.Destroy()
        Me._removeWindows.Destroy()
        Me._parent = Nothing

    End Sub
    ''' <summary>
    ''' Window lists resolve the parent again on every IncludingWindowSet read, so setting a new
    ''' parent changes which group's window sets later merges use.
    ''' </summary>
    Public Property Parent() As Object
        Get
            Return Me._parent
        End Get
        Set(ByVal value As Object)
            Me._parent = value
        End Set
    End Property
    ''' <summary>
    ''' Copied from the configuration at construction. Setting it changes only this field, not
    ''' cfgSaveActions.
    ''' </summary>
    Public Property WhenSelected() As Boolean
        Get
            Return _whenSelected
        End Get
        Set(ByVal value As Boolean)
            _whenSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as the configuration's ExtraInfo. Setting it changes only this copy.
    ''' </summary>
    Public Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property
    Public ReadOnly Property AddWindows() As WindowElementCollection
        Get
            Return _addWindows
        End Get
    End Property
    Public ReadOnly Property RemoveWindows() As WindowElementCollection
        Get
            Return _removeWindows
        End Get
    End Property

    Public ReadOnly Property AddAnimations() As AnimationElementCollection
        Get
            Return _addAnimations
        End Get
    End Property
    Public ReadOnly Property RemoveAnimations() As AnimationElementCollection
        Get
            Return _removeAnimations
        End Get
    End Property


End Class
