' Holds the options of one group, built from configuration, and keeps a list of the currently
' selected ones in step with each option's Selected flag. Options added through this class get
' their EnabledChanged and SelectedChanged handlers hooked. The removal methods unhook those
' handlers before the base list drops the item. Selection runs two ways: callers use Select and
' UnSelect, which set Selected themselves while programmaticSelectionChg is True, and changes an
' option makes on its own come back through Option_SelectedChanged and are routed into the same
' methods. Lookups by unique ID share the matchName and matchOnlyIfEnabled fields with
' MatchByName, so each caller sets both fields before searching.
Imports System.Reflection
Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

Public Class OptionCollection
    Inherits System.Collections.Generic.List(Of [Option])


    ''' <summary>
    ''' Raised after each successful Select. The list argument holds the options that call
    ''' deselected, and it is empty unless the collection enforces a unique selection.
    ''' </summary>
    Public Event SelectionChanged(ByVal sender As OptionCollection, ByVal selectedOptions As System.Collections.Generic.List(Of [Option]))
    Private _parentGroup As OptionGroup
    Private _configCol As cfgOptionCollection
    Private _extraInfo As String
    ''' <summary>
    ''' Copied from the configuration once at construction, so later changes to the config's Unique
    ''' flag don't reach this collection.
    ''' </summary>
    Private _unique As Boolean
    Private _whenNoneSelected As [Option]
    Private _loadSelectionChoices As LoadSelectionChoices
    ''' <summary>
    ''' Selected options in the order they were selected; Select never adds the same option twice.
    ''' </summary>
    Private _selectedOptions As List(Of [Option])

    ''' <summary>
    ''' True while Select or UnSelect change an option's Selected flag, so the SelectedChanged
    ''' events those changes cause are ignored instead of re-entering selection.
    ''' </summary>
    Private programmaticSelectionChg As Boolean
    Private matchOnlyIfEnabled As Boolean
    Private matchName As String


    Public Sub New(ByVal parentGroup As OptionGroup, ByVal configCol As cfgOptionCollection)
        Me._configCol = configCol
        Me._extraInfo = configCol.ExtraInfo
        Me._unique = configCol.Unique
        Me._parentGroup = parentGroup

        Me._selectedOptions = New List(Of [Option])

        _loadSelectionChoices = New LoadSelectionChoices(parentGroup, configCol.LoadSelections)
        For Each configOption As cfgOption In configCol
            ' Add resolves to the shadowing Add below, so each option's handlers are hooked as it
            ' is loaded.
            Add(New [Option](Me, configOption))
        Next
        ' Without a configured fallback, an option built from an empty cfgOption is used, so
        ' NoneSelected is never Nothing after construction. It is not added to the list, so name
        ' lookups never find it.
        If configCol.WhenNoneSelected Is Nothing Then
            Me._whenNoneSelected = New [Option](Me, New cfgOption)
        Else
            Me._whenNoneSelected = New [Option](Me, configCol.WhenNoneSelected)
        End If
    End Sub
    Friend Sub Destroy()
        For Each opt As [Option] In Me
            opt.Destroy()
        Next opt
        Clear()

        ' The NoneSelected option was never added to the list, so it needs its own Destroy call.
        Me._whenNoneSelected.Destroy()

        _loadSelectionChoices.Destroy()

        Me._configCol = Nothing
        Me._parentGroup = Nothing
    End Sub

    Private Sub AddOptionHandlers(ByVal opt As [Option])

        If opt IsNot Nothing Then
            AddHandler opt.EnabledChanged, AddressOf Option_EnabledChanged
            AddHandler opt.SelectedChanged, AddressOf Option_SelectedChanged
        End If

    End Sub
    Private Sub RemoveOptionHandlers(ByVal opt As [Option])

        If opt IsNot Nothing Then
            ' Any exception from unhooking is swallowed so the list removal that follows still
            ' happens.
            Try
                RemoveHandler opt.EnabledChanged, AddressOf Option_EnabledChanged
                RemoveHandler opt.SelectedChanged, AddressOf Option_SelectedChanged
            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub Option_EnabledChanged(ByVal sender As [Option], ByVal enabled As Boolean)

    End Sub

    Private Sub Option_SelectedChanged(ByVal sender As [Option], ByVal selected As Boolean)

        ' Changes made by Select and UnSelect themselves are dropped here. Only changes made
        ' directly on an option are mirrored into SelectedOptions.
        If programmaticSelectionChg Then Exit Sub

        If selected Then
            ' Passing True means a disabled option that reports itself selected is not added to
            ' SelectedOptions.
            [Select](sender, True)
        Else
            UnSelect(sender)
        End If

    End Sub

    ''' <summary>
    ''' Lookup ignores case and finds disabled options too.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal uniqueID As String) As [Option]
        Get
            matchOnlyIfEnabled = False
            matchName = uniqueID
            ' List.Find returns Nothing when no option matches.
            Return Find(AddressOf MatchByName)
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides the base method rather than overriding it. Only callers holding an
    ''' OptionCollection reference get handler wiring; a call through a List(Of [Option]) reference
    ''' reaches the base Add directly.
    ''' </summary>
    Public Shadows Sub Add(ByVal opt As [Option])
        If opt IsNot Nothing Then
            AddOptionHandlers(opt)
        End If
        MyBase.Add(opt)
    End Sub
    Public Shadows Sub AddRange(ByVal collection As System.Collections.Generic.IEnumerable(Of [Option]))

        For Each opt As [Option] In collection
            If opt IsNot Nothing Then
                AddOptionHandlers(opt)
            End If
        Next
        ' Nulls are skipped for hooking but are still passed to the base AddRange along with the
        ' rest.
        MyBase.AddRange(collection)
    End Sub
    Public Shadows Function Remove(ByVal item As [Option]) As Boolean
        If item IsNot Nothing Then
            ' Only an option that is actually in the list is unhooked; the base Remove returns
            ' False for one that isn't.
            If Me.Contains(item) Then
                Me.RemoveOptionHandlers(item)
            End If
        End If
        Return MyBase.Remove(item)
    End Function
    Public Shadows Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        ' The upper bound is clamped to the last index. For example, index 2 and count 10 with 5
        ' items loops over 2 to 4 only, and the base RemoveRange then checks the range itself.
        For i As Integer = index To Math.Min(index + count - 1, Me.Count - 1)
            RemoveOptionHandlers(Me.Item(i))
        Next i

        MyBase.RemoveRange(index, count)
    End Sub
    Public Shadows Sub RemoveAt(ByVal index As Integer)
        ' An out-of-range index skips unhooking and lets the base RemoveAt throw
        ' ArgumentOutOfRangeException.
        If index >= 0 Then
            If index < Count Then

                Me.RemoveOptionHandlers(Me.Item(index))
            End If
        End If
        MyBase.RemoveAt(index)
    End Sub
    Public Shadows Sub RemoveAll(ByVal match As Predicate(Of [Option]))
        ' The matches are collected first so their handlers can be removed before the base
        ' RemoveAll applies the same predicate.
        Dim matches As System.Collections.Generic.List(Of [Option]) = FindAll(match)
        For Each piece As [Option] In matches
            Me.RemoveOptionHandlers(piece)
        Next
        MyBase.RemoveAll(match)
    End Sub

    Public ReadOnly Property Parent() As OptionGroup
        Get
            Return _parentGroup
        End Get
    End Property
    Public ReadOnly Property UniqueSelection() As Boolean
        Get
            Return _unique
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
    ''' Returns the same field as Parent.
    ''' </summary>
    Public ReadOnly Property ParentGroup() As OptionGroup
        Get
            Return _parentGroup
        End Get
    End Property
    Public ReadOnly Property LoadSelectChoices() As LoadSelectionChoices
        Get
            Return _loadSelectionChoices
        End Get
    End Property
    Public ReadOnly Property NoneSelected() As [Option]
        Get
            Return _whenNoneSelected
        End Get
    End Property

    Public ReadOnly Property SelectedOptions() As List(Of [Option])
        Get
            ' The live list, not a copy; changes made to it bypass the options' Selected flags.
            Return _selectedOptions
        End Get
    End Property


    Public Sub [Select](ByVal uniqueID As String, Optional ByVal onlyIfEnabled As Boolean = True)
        Try
            Me.matchOnlyIfEnabled = onlyIfEnabled
            Me.matchName = uniqueID
            ' With onlyIfEnabled True, a disabled option with this ID is not found, so nothing is
            ' selected.
            Dim opt As [Option] = Find(AddressOf MatchByName)
            If opt IsNot Nothing Then
                [Select](opt, onlyIfEnabled)
            End If

        Catch ex As System.Exception
            ' A null ID makes MatchByName throw, and that exception lands here and is logged.
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Public Sub [Select](ByVal opt As [Option], Optional ByVal onlyIfEnabled As Boolean = True)

        Try

            ' Exits only when the option is disabled and onlyIfEnabled is True; passing False lets
            ' a disabled option be selected.
            If Not (opt.Enabled OrElse Not onlyIfEnabled) Then  'We should never try to select an option that is disabled
                Exit Sub
            End If

            Dim unSelectList As New List(Of [Option])

            programmaticSelectionChg = True

            If UniqueSelection Then


                ' Other selected options are first gathered into a separate list. UnSelectInternal
                ' removes from SelectedOptions, and changing a List while For Each walks it throws
                ' InvalidOperationException.
                For Each selectedOpt As [Option] In SelectedOptions
                    If selectedOpt IsNot opt Then
                        unSelectList.Add(selectedOpt)
                    End If
                Next

                For Each selectedOpt As [Option] In unSelectList
                    UnSelectInternal(selectedOpt)
                Next

            End If

            opt.Selected = True
            ' The Contains check keeps a reselected option from appearing twice.
            If Not SelectedOptions.Contains(opt) Then SelectedOptions.Add(opt)


            programmaticSelectionChg = False

            ' The flag is cleared before the event, so handlers that change options have those
            ' changes mirrored normally.
            RaiseEvent SelectionChanged(Me, unSelectList)


        Catch ex As System.Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try

    End Sub
    ''' <summary>
    ''' Unlike Select, this raises no SelectionChanged event.
    ''' </summary>
    Public Sub UnSelect(ByVal opt As [Option])
        programmaticSelectionChg = True
        UnSelectInternal(opt)
        programmaticSelectionChg = False
    End Sub

    Private Sub UnSelectInternal(ByVal opt As [Option])
        Try
            opt.Selected = False
            If SelectedOptions.Contains(opt) Then
                SelectedOptions.Remove(opt)
            End If


        Catch ex As System.Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Public ReadOnly Property IsSelected(ByVal uniqueID As String) As Boolean
        Get
            matchOnlyIfEnabled = False
            matchName = uniqueID
            ' Checks only the selected list and ignores Enabled, so a selected option that was
            ' later disabled still counts.
            Return SelectedOptions.Exists(AddressOf MatchByName)
        End Get
    End Property


    Private Function MatchByName(ByVal opt As [Option]) As Boolean
        ' Case is ignored by lowering both sides, so "Blue" matches "blue". And and Or evaluate
        ' both operands, and a null UniqueID or matchName throws NullReferenceException.
        Return opt.UniqueID.ToLower = Me.matchName.ToLower And (opt.Enabled Or Not Me.matchOnlyIfEnabled)
    End Function

End Class
