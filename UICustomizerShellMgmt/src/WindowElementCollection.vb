' Lists the windows a save action works on and can merge in the windows of a named window set from
' the owning group. IncludingWindowSet builds a fresh list on each read. It starts with a copy of
' this collection's own elements, then adds one new element for each set definition not already
' equal to an entry in that list. The match predicate reads the definition being tested from the
' matchDef field.
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class WindowElementCollection
    Inherits List(Of WindowElement)


    Private _configCol As cfgWindowDefCollection

    Private _includeWindowSet As String
    Private _parent As SaveActions
    Private _extraInfo As String
    Private _name As String

    Public Sub New(ByVal parent As SaveActions, ByVal configCol As cfgWindowDefCollection)
        Me._parent = parent
        Me._configCol = configCol
        Me._extraInfo = configCol.ExtraInfo
        ' Names the window set to merge; null or empty means IncludingWindowSet returns only the
        ' collection's own elements.
        Me._includeWindowSet = configCol.IncludeWindowSet

        Me._name = _configCol.Name

        For Each configDef As cfgWindowDefinition In configCol
            Add(New WindowElement(Me, configDef))
        Next

    End Sub
    Friend Sub Destroy()
        For Each window As WindowElement In Me
            window.Destroy()
        Next
        Clear()
        Me._configCol = Nothing

        Me._parent = Nothing
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return Me._name
        End Get
    End Property

    Public ReadOnly Property Parent() As SaveActions
        Get
            Return Me._parent
        End Get
    End Property
    Public Property IncludeWindowSet() As String
        Get
            Return _includeWindowSet
        End Get
        Set(ByVal value As String)
            _includeWindowSet = value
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

    Public ReadOnly Property IncludingWindowSet() As System.Collections.Generic.List(Of WindowElement)
        Get
            Return GetMergedWindowList()
        End Get
    End Property


    Private Function GetMergedWindowList() As List(Of WindowElement)
        ' Copying first leaves this collection unchanged by the merge.
        Dim retCol As New System.Collections.Generic.List(Of WindowElement)(Me)

        Try
            If Not String.IsNullOrEmpty(IncludeWindowSet) Then
                ' The set is reached through the save actions' parent group; if the lookup gives
                ' Nothing, nothing is added.
                Dim includeSet As WindowSet = Parent.Parent.MyGroup.WindowSets(IncludeWindowSet)
                If includeSet IsNot Nothing Then
                    For Each def As WindowDefinition In includeSet
                        'Check for equality
                        matchDef = def
                        ' retCol grows as definitions are added, so duplicates inside the set are
                        ' skipped too. For example, own A and B with set B' and C, where B' equals
                        ' B, gives A, B, C.
                        If Not retCol.Exists(AddressOf MatchWindowDef) Then
                            ' The new element gets this collection as its parent but is placed
                            ' only in the returned list.
                            retCol.Add(def.ToWindowElement(Me))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' On an exception, the elements gathered so far are still returned.
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
        Return retCol
    End Function

    Private matchDef As WindowDefinition

    Private Function MatchWindowDef(ByVal window As WindowElement) As Boolean
        Return window.Equals(matchDef)
    End Function
End Class
