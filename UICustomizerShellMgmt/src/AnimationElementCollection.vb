' Builds the animation elements of one save action from a configuration collection and can merge
' in the definitions of a named animation set. GetMergedAnimationList climbs from the owning
' SaveActions to its group's AnimationSets and adds each definition that has no counterpart yet as
' a new AnimationElement. The current definition reaches the Exists predicate through the matchDef
' field. Destroy releases every element and the parent link.
Imports UICustomizer.Configuration
Imports System.Configuration

Public Class AnimationElementCollection
    Inherits List(Of AnimationElement)
    Private _includeAnimationSet As String
    Private _extraInfo As String
    Private _name As String
    Private _parent As SaveActions

    Public Sub New(ByVal parent As SaveActions, ByVal configCol As Configuration.cfgAnimationDefCollection)
        MyBase.New()
        _parent = parent
        _extraInfo = configCol.ExtraInfo
        _includeAnimationSet = configCol.IncludeAnimationSet
        _name = configCol.Name
        Dim configDef As Configuration.cfgAnimationDefinition
        For Each configDef In configCol
            ' Each element gets this collection as its parent, and the base class starts its group
            ' search from that parent.
            Me.Add(New AnimationElement(Me, configDef))
        Next
    End Sub

    Friend Sub Destroy()
        Dim animation As AnimationElement
        For Each animation In Me
            animation.Destroy()
        Next
        Me.Clear()
        _parent = Nothing
    End Sub

    Overridable ReadOnly Property Parent() As SaveActions
        Get
            Return _parent
        End Get
    End Property

    ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Property IncludeAnimationSet() As String
        Get
            Return _includeAnimationSet
        End Get
        Set(ByVal value As String)
            _includeAnimationSet = value
        End Set
    End Property

    Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property

    ReadOnly Property IncludingAnimationSet() As List(Of AnimationElement)
        Get
            Return Me.GetMergedAnimationList
        End Get
    End Property

    Private Function GetMergedAnimationList() As List(Of AnimationElement)
        ' The copy is made before the Try, so if the lookup fails the caller still gets the
        ' collection's own elements plus whatever was merged before the failure.
        Dim listMerged As List(Of AnimationElement) = New List(Of AnimationElement)(Me)
        Try
            If String.IsNullOrEmpty(IncludeAnimationSet) = False Then
                ' Example: the own list is A, B and the set holds B2, C, D, where B2 matches B on
                ' all four fields; the result is A, B, C, D in that order.
                Dim animationSet As AnimationSet = Parent.Parent.MyGroup.AnimationSets(IncludeAnimationSet)
                If animationSet IsNot Nothing Then
                    Dim animationDef As AnimationDefinition
                    For Each animationDef In animationSet
                        ' MatchAnimationDef reads this field instead of taking the definition as
                        ' an argument, so it must be set before Exists runs.
                        matchDef = animationDef
                        If listMerged.Exists(AddressOf MatchAnimationDef) = False Then
                            listMerged.Add(animationDef.ToAnimationElement(Me))
                        End If
                    Next
                End If
            End If
        Catch ex As System.Exception
            Diagnostics.TraceService.HandleException(ex, System.Reflection.MethodInfo.GetCurrentMethod, True)
        End Try
        Return listMerged
    End Function

    Private matchDef As AnimationDefinition

    Private Function MatchAnimationDef(ByVal animation As AnimationElement) As Boolean
        Return animation.Equals(matchDef)
    End Function
End Class
