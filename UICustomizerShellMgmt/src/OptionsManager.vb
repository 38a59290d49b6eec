' Loads a shell configuration into option categories, groups and options, then writes the user's
' choices back to the shell's XML files through one ShellManager. LoadConfig builds the
' collections and selects the options whose load conditions hold against the current files. It
' then binds editable records and fields to their XML nodes and only after that hooks up
' dependencies between options. Save walks the same categories in a fixed order: window
' definitions, animation definitions, editable values, per-option save actions, and finally
' ShellManager.SaveAll. Window and animation changes are first gathered into add and remove lists,
' deduplicated through predicates that read class-level match fields, and then applied with adds
' before removes.
Imports DexterLib

Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Reflection

Public Class OptionsManager
#Region " Class Members and Initialization "
    Private Class WindowDefRecord
        Public Sub New(ByVal indexFileName As String, ByVal windowSectionName As String, ByVal windowSectionDirectory As String, ByVal windowFileName As String)
            _indexFileName = indexFileName
            _windowSectionName = windowSectionName
            _windowSectionDirectory = windowSectionDirectory
            _windowFileName = windowFileName
        End Sub

        Private _indexFileName As String
        Public Property IndexFileName() As String
            Get
                Return _indexFileName
            End Get
            Set(ByVal value As String)
                _indexFileName = value
            End Set
        End Property

        Private _windowSectionName As String
        Public Property WindowSectionName() As String
            Get
                Return _windowSectionName
            End Get
            Set(ByVal value As String)
                _windowSectionName = value
            End Set
        End Property

        Private _windowSectionDirectory As String
        Public Property WindowSectionDirectory() As String
            Get
                Return _windowSectionDirectory
            End Get
            Set(ByVal value As String)
                _windowSectionDirectory = value
            End Set
        End Property

        Private _windowFileName As String
        Public Property WindowFileName() As String
            Get
                Return _windowFileName
            End Get
            Set(ByVal value As String)
                _windowFileName = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Rebuilt on every LoadConfig, and the previous instance is Destroy()ed first; it is Nothing
    ''' until the first load reaches that point.
    ''' </summary>
    Private _categories As OptionCategoryCollection
    Private _includes As FileCollection
    Private _instructions As InstructionsElement
    ''' <summary>
    ''' Stays False from the start of LoadConfig until every load step has finished; Title and the
    ''' SavedSettings setter check it before touching configFile.
    ''' </summary>
    Private _isLoaded As Boolean = False
    Private _title As String
    Private _savedSettings As String
    ''' <summary>
    ''' Created with an empty string and given its ShellFolder by each loaded config; every node
    ''' lookup, append, removal and the final SaveAll in this class go through this one instance.
    ''' </summary>
    Private _shellManager As New ShellManager(String.Empty)

    ''' <summary>
    ''' Holds the config returned by ConfigManager.LoadConfig, and is set back to Nothing when a
    ''' load throws.
    ''' </summary>
    Private configFile As ShellConfigFile
#End Region

    ''' <summary>
    ''' Turns any run of ampersands that is followed by whitespace or the end of a line into exactly
    ''' two ampersands, which WinForms shows as one literal '&amp;'. For example "Save &amp; Exit"
    ''' becomes "Save &amp;&amp; Exit" and "A&amp;&amp;&amp; B" becomes "A&amp;&amp; B", while
    ''' "&amp;Open" is left alone because its ampersand is followed by a letter. Multiline makes '$'
    ''' match at each line end, so every line of a multi-line text is handled.
    ''' </summary>
    Public Shared Function ParseAcceleratorKey(ByVal text As String) As String
        Return Regex.Replace(text, _
            "(?<stuff>.*?)(?<amp>&+)(?<morestuff>(\s+|$))", _
            "${stuff}&&${morestuff}", _
            RegexOptions.Multiline)
    End Function

    Public ReadOnly Property Categories() As OptionCategoryCollection
        Get
            Return _categories
        End Get
    End Property

    Public ReadOnly Property Includes() As FileCollection
        Get
            Return _includes
        End Get
    End Property

    ''' <summary>
    ''' Reads the title from configFile rather than from _title, so it returns an empty string
    ''' before a load, during a load and after a failed one.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            If Not IsLoaded Then Return String.Empty
            Return configFile.Title
        End Get
    End Property

    Public ReadOnly Property Instructions() As InstructionsElement
        Get
            Return _instructions
        End Get
    End Property

    Public ReadOnly Property IsLoaded() As Boolean
        Get
            Return _isLoaded
        End Get
    End Property

    Public ReadOnly Property ShellManager() As ShellManager
        Get
            Return _shellManager
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the local copy, which LoadConfig resets to empty and then fills from the
    ''' loaded config.
    ''' </summary>
    Public Property SavedSettings() As String
        Get
            Return _savedSettings
        End Get
        Set(ByVal value As String)
            _savedSettings = value
            ' A value set while nothing is loaded is kept only in _savedSettings, and the next
            ' LoadConfig overwrites it with the config's value.
            If Not IsLoaded Then Exit Property
            configFile.SavedSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when every step in the Try finishes. Options are selected before editable
    ''' values are bound, and dependencies are hooked up last, after every option in every group has
    ''' its initial selection. Any exception ends the load with IsLoaded False.
    ''' </summary>
    Public Function LoadConfig(ByVal configPath As String) As Boolean
        Dim retval As Boolean = False
        Try
            ' Clearing these first means a failed load never leaves the previous config's title,
            ' saved settings or loaded flag in place.
            _isLoaded = False
            _title = String.Empty
            _savedSettings = String.Empty

            'Load a ShellConfig from the specified path.
            configFile = ConfigManager.LoadConfig(configPath)

            'Set the ShellFolder of the ShellManager.
            _shellManager.ShellFolder = configFile.ShellFolder

            ' The collections from an earlier load are destroyed before being replaced, so their
            ' options don't outlive the config they came from.
            If Not _categories Is Nothing Then
                _categories.Destroy()
            End If
            If Not _includes Is Nothing Then
                _includes.Destroy()
            End If

            'Create an OptionCategoryCollection and a FileCollection.
            _categories = New OptionCategoryCollection(Me, configFile.Categories)
            ' Both collections receive this manager, which gives their options a route back to the
            ' shared ShellManager and the other loaded state.
            _includes = New FileCollection(Me, configFile.IncludeConfigs)

            'Create an InstructionsElement.
            _instructions = New InstructionsElement(configFile.Instructions)

            'Set the OptionsManager properties to those of the ShellConfig.
            _title = configFile.Title
            ' Copied after the collections are built, while _isLoaded is still False, so the
            ' SavedSettings property setter does not write this value back into configFile.
            _savedSettings = configFile.SavedSettings

            'Select the options that are listed in the ShellConfig.
            SetAllSelectedOptions()

            'Load all the Editable values from the Customize files.
            LoadAllValues()

            'Set the dependencies for the options.
            SetDependencies()

            'The config was successfuly loaded!
            retval = True
        Catch ex As Exception
            ' The exception is logged and configFile is cleared. Title then returns empty, and
            ' setting SavedSettings no longer reaches a config object.
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            configFile = Nothing
            retval = False
        End Try
        ' Set only here, after the whole load has succeeded or failed, so IsLoaded never reports
        ' True partway through a load.
        _isLoaded = retval
        Return retval
    End Function

    ''' <summary>
    ''' Calls HookupUseWhenDependency on every option in every group of every category, and runs
    ''' only as the last step of LoadConfig.
    ''' </summary>
    Private Sub SetDependencies()
        For Each category As OptionCategory In Categories
            For Each group As OptionGroup In category.OptionGroups
                For Each opt As [Option] In group.Options
                    opt.HookupUseWhenDependency()
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies the load-time selection rules group by group. Each group's errors are caught inside
    ''' SetSelectedOptions, so one bad group doesn't stop the rest.
    ''' </summary>
    Private Sub SetAllSelectedOptions()
        For Each category As OptionCategory In Categories
            For Each group As OptionGroup In category.OptionGroups
                SetSelectedOptions(group)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each LoadSelect choice starts out included, and every condition in its set must hold for the
    ''' choice's option to be selected. If no choice selected anything and the group defines a
    ''' default, the default option is selected. A choice with no conditions is always selected.
    ''' </summary>
    Private Sub SetSelectedOptions(ByVal group As OptionGroup)
        Dim include As Boolean
        Try
            With group.Options
                'Select the options as listed in the LoadSelect element.
                For Each choice As LoadSelectChoice In .LoadSelectChoices

                    'Always evaluate with a default of true.
                    include = True

                    'Evaluate each condition in the ConditionElementCollection.
                    For Each condition As ConditionElement In choice.IncludingConditionSet

                        'The test fails if neither of the expression-based attributes
                        '  is set or if the FileName is not set.
                        With condition
                            ' A condition with neither expression set, or with no FileName, fails
                            ' the choice outright. Once include is False the later conditions are
                            ' not queried. When both expressions are set, only ExistsExpression is
                            ' tested. For example, a condition with only NotExistsExpression
                            ' passes when ShellManager finds no node for that XPath in FileName.
                            If (String.IsNullOrEmpty(.ExistsExpression) _
                                AndAlso String.IsNullOrEmpty(.NotExistsExpression)) _
                                OrElse String.IsNullOrEmpty(.FileName) Then
                                include = False
                            ElseIf include Then
                                'Evaluate for Exists or NotExists expressions.
                                include = include And If( _
                                    String.IsNullOrEmpty(.ExistsExpression), _
                                    Not _shellManager.NodeExists(.FileName, .NotExistsExpression), _
                                    _shellManager.NodeExists(.FileName, .ExistsExpression))
                            End If
                        End With
                    Next

                    ' Several choices in the same group can pass; each passing one calls Select in
                    ' LoadSelect order.
                    If include Then
                        group.Options.Select(choice.Option, False)
                    End If
                Next

                'Select the default option if the group has not yet succeeded an select.
                If group.Options.SelectedOptions.Count = 0 AndAlso .LoadSelectChoices.DefaultSpecified Then
                    ' Checked after all choices, so the default applies only when the group still
                    ' has no selected option.
                    group.Options.Select(.LoadSelectChoices.Default.Option, True)
                End If
            End With
        Catch ex As Exception
            ' An exception is logged and ends only this group's selection; options already
            ' selected stay selected.
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    ''' <summary>
    ''' Binds every editable record and field of every group to its XML node. Each level catches its
    ''' own exceptions, so a failure on one record is logged and the walk goes on with the next.
    ''' </summary>
    Private Sub LoadAllValues()
        Try
            For Each category As OptionCategory In Categories
                LoadCategoryValues(category)
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Private Sub LoadCategoryValues(ByVal category As OptionCategory)
        Try
            For Each group As OptionGroup In category.OptionGroups
                LoadGroupValues(group)
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Private Sub LoadGroupValues(ByVal group As OptionGroup)
        Try
            For Each record As EditRecord In group.ValueEdits.Records
                LoadRecordValues(record)
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the record's node with SrcXPath in SrcFile and then resolves each field against that
    ''' node, so the record's DataNode has to be set before its fields are loaded.
    ''' </summary>
    Private Sub LoadRecordValues(ByVal record As EditRecord)
        Try
            record.DataNode = _shellManager.GetSingleNode(record.SrcFile, record.SrcXPath)
            For Each field As EditRecordField In record.Fields
                LoadFieldValue(field)
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Private Sub LoadFieldValue(ByVal recordField As EditRecordField)
        Try
            ' When the record's XPath found no node, the field's DataNode is not assigned at all
            ' and keeps whatever value it already had.
            If Not IsNothing(recordField.Parent.DataNode) Then
                recordField.DataNode = _shellManager.GetSingleNode(recordField.Parent.DataNode, recordField.SrcXPath)
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Private Sub LoadFieldValue(ByVal editField As EditField)
        Try
            editField.DataNode = _shellManager.GetSingleNode(editField.SrcFile, editField.SrcXPath)
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    ''' <summary>
    ''' The steps are joined with AndAlso, so the first one that returns False stops the chain and
    ''' ShellManager.SaveAll is never reached. An exception from any step is logged and also returns
    ''' False.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            Return SaveWindowDefs() AndAlso _
                SaveAnimations() AndAlso _
                SaveEditables() AndAlso _
                PerformActions() AndAlso _
                _shellManager.SaveAll()
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gathers window definitions to add and to remove from every option's save actions, with
    ''' duplicates skipped by MatchWindowDef. It drops any removal that is also being added, then
    ''' applies the adds and runs the removals only if the adds succeeded. The two lists are not
    ''' cleared between groups, so they build up across the whole configuration.
    ''' </summary>
    Private Function SaveWindowDefs() As Boolean
        Dim retval As Boolean = True
        Dim toAdd As New List(Of WindowElement)
        Dim toRemove As New List(Of WindowElement)

        Try
            For Each category As OptionCategory In Categories
                For Each group As OptionGroup In category.OptionGroups

                    For Each opt As [Option] In group.Options
                        Dim saveListSelected As List(Of SaveActions) = opt.GetSaveActionsWhenSelected()
                        Dim saveListNotSelected As List(Of SaveActions) = opt.GetSaveActionsWhenNotSelected()

                        ' An option counts as active only when it is both enabled and selected; a
                        ' selected but disabled option takes the not-selected path.
                        If opt.Enabled AndAlso opt.Selected Then
                            'Collect all the window definitions that
                            '  have to be added or removed.
                            For Each actions As SaveActions In saveListSelected
                                For Each win As WindowElement In actions.AddWindows.IncludingWindowSet
                                    matchWinDefinition = win
                                    If Not toAdd.Exists(AddressOf MatchWindowDef) Then
                                        toAdd.Add(win)
                                    End If
                                Next
                                For Each win As WindowElement In actions.RemoveWindows.IncludingWindowSet
                                    matchWinDefinition = win
                                    If Not toRemove.Exists(AddressOf MatchWindowDef) Then
                                        toRemove.Add(win)
                                    End If
                                Next
                            Next
                        Else
                            ' An inactive option that has its own not-selected actions uses them
                            ' with the same add and remove meaning as the selected ones.
                            If saveListNotSelected.Count > 0 Then
                                'Collect all the window definitions that
                                '  have to be added or removed.
                                For Each actions As SaveActions In saveListNotSelected
                                    For Each win As WindowElement In actions.AddWindows.IncludingWindowSet
                                        matchWinDefinition = win
                                        If Not toAdd.Exists(AddressOf MatchWindowDef) Then
                                            toAdd.Add(win)
                                        End If
                                    Next
                                    For Each win As WindowElement In actions.RemoveWindows.IncludingWindowSet
                                        matchWinDefinition = win
                                        If Not toRemove.Exists(AddressOf MatchWindowDef) Then
                                            toRemove.Add(win)
                                        End If
                                    Next
                                Next
                            ElseIf group.UniqueSelection Then
                                ' In a unique-selection group, an inactive option without
                                ' not-selected actions has the windows its selected actions would
                                ' add queued for removal. This clears out what a previously chosen
                                ' option may have added.
                                For Each actions As SaveActions In saveListSelected
                                    For Each win As WindowElement In actions.AddWindows.IncludingWindowSet
                                        matchWinDefinition = win
                                        If Not toRemove.Exists(AddressOf MatchWindowDef) Then
                                            toRemove.Add(win)
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    Next

                    'Don't remove a window if it will be added.
                    'Go through the collection in reverse because a list item may be removed.
                    For i As Integer = toRemove.Count - 1 To 0 Step -1
                        ' An add always wins over a removal of the same definition. The loop runs
                        ' backwards so that RemoveAt doesn't shift items that are still to be
                        ' checked. Because the lists span groups, a later group's pass also
                        ' rechecks removals queued by earlier groups.
                        matchWinDefinition = toRemove.Item(i)
                        If toAdd.Exists(AddressOf MatchWindowDef) Then
                            toRemove.RemoveAt(i)
                        End If
                    Next

                Next
            Next

            'Add any window definitions that don't already exist.
            If retval AndAlso AddWindowDefs(toAdd) Then
                'Remove any undesired window definitions.
                retval = RemoveWindowDefs(toRemove)
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try

        Return retval
    End Function

    Private Function AddWindowDefs(ByVal definitions As List(Of WindowElement)) As Boolean
        Dim atts As New Dictionary(Of String, String)
        Dim windowSelector As String
        Dim selector As String
        Dim retval As Boolean = True

        Try
            For Each definition As WindowElement In definitions
                ' The same dictionary is reused for each definition, so it is cleared to keep only
                ' the filename attribute for the current element.
                atts.Clear()

                selector = "//" & definition.WindowSectionName _
                    & "[@directory='" & definition.WindowSectionDirectory & "']"

                windowSelector = selector & "/Window[@filename='" & definition.WindowFileName & "']"

                ' This existence check means saving again with the same selections doesn't
                ' duplicate Window elements.
                If Not _shellManager.NodeExists(definition.IndexFileName, windowSelector) Then
                    atts("filename") = definition.WindowFileName
                    _shellManager.AppendNode(definition.IndexFileName, selector, "Window", atts, String.Empty)
                End If
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' Removes every Window node matching the same section, directory and filename selector that
    ''' AddWindowDefs uses; a definition with no matching node removes nothing.
    ''' </summary>
    Private Function RemoveWindowDefs(ByVal definitions As List(Of WindowElement)) As Boolean
        Dim retval As Boolean = True
        Try
            For Each definition As WindowElement In definitions

                _shellManager.RemoveNodes(definition.IndexFileName, _
                    "//" & definition.WindowSectionName _
                    & "[@directory='" & definition.WindowSectionDirectory _
                    & "']/Window[@filename='" & definition.WindowFileName & "']")

            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Mirrors SaveWindowDefs for animation definitions. It collects adds and removals from active
    ''' and inactive options, queues a unique-selection group's unused additions for removal, and
    ''' lets adds override removals. It then appends before it removes.
    ''' </summary>
    Private Function SaveAnimations() As Boolean
        Dim toAdd As New List(Of AnimationElement)
        Dim toRemove As New List(Of AnimationElement)
        Dim retval As Boolean = True

        Try
            For Each category As OptionCategory In Categories
                For Each group As OptionGroup In category.OptionGroups

                    For Each opt As [Option] In group.Options
                        Dim saveListSelected As List(Of SaveActions) = opt.GetSaveActionsWhenSelected()
                        Dim saveListNotSelected As List(Of SaveActions) = opt.GetSaveActionsWhenNotSelected()

                        ' As with windows, only an enabled and selected option uses its selected
                        ' actions.
                        If opt.Enabled AndAlso opt.Selected Then
                            'Collect all the animation definitions that
                            '  have to be added or removed.
                            For Each actions As SaveActions In saveListSelected
                                For Each anim As AnimationElement In actions.AddAnimations.IncludingAnimationSet
                                    matchAnimDef = anim
                                    If Not toAdd.Exists(AddressOf MatchAnimation) Then
                                        toAdd.Add(anim)
                                    End If
                                Next
                                For Each anim As AnimationElement In actions.RemoveAnimations.IncludingAnimationSet
                                    matchAnimDef = anim
                                    If Not toRemove.Exists(AddressOf MatchAnimation) Then
                                        toRemove.Add(anim)
                                    End If
                                Next
                            Next
                        Else
                            If saveListNotSelected.Count > 0 Then
                                'Collect all the animation definitions that
                                '  have to be added or removed.
                                For Each actions As SaveActions In saveListNotSelected
                                    For Each anim As AnimationElement In actions.AddAnimations.IncludingAnimationSet
                                        matchAnimDef = anim
                                        If Not toAdd.Exists(AddressOf MatchAnimation) Then
                                            toAdd.Add(anim)
                                        End If
                                    Next
                                    For Each anim As AnimationElement In actions.RemoveAnimations.IncludingAnimationSet
                                        matchAnimDef = anim
                                        If Not toRemove.Exists(AddressOf MatchAnimation) Then
                                            toRemove.Add(anim)
                                        End If
                                    Next
                                Next
                            ElseIf group.UniqueSelection Then
                                ' For an inactive option in a unique-selection group with no
                                ' not-selected actions, the animations its selected actions would
                                ' add are queued for removal.
                                For Each actions As SaveActions In saveListSelected
                                    For Each anim As AnimationElement In actions.AddAnimations.IncludingAnimationSet
                                        matchAnimDef = anim
                                        If Not toRemove.Exists(AddressOf MatchAnimation) Then
                                            toRemove.Add(anim)
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    Next

                    'Don't remove an animation if it will be added.
                    'Go through the collection in reverse because a list item may be removed.
                    For i As Integer = toRemove.Count - 1 To 0 Step -1
                        ' Compares each pending removal against the accumulated add list and drops
                        ' it if the same definition is being added.
                        matchAnimDef = toRemove.Item(i)
                        If toAdd.Exists(AddressOf MatchAnimation) Then
                            toRemove.RemoveAt(i)
                        End If
                    Next

                Next
            Next

            'Add any animation definitions that don't already exist.
            If retval AndAlso AddAnimations(toAdd) Then
                'Remove any undesired animation definitions.
                retval = RemoveAnimations(toRemove)
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try

        Return retval
    End Function
#Region "Class-Level Animation Matching Variables, Functions, and Methods"
    ''' <summary>
    ''' List.Exists accepts a one-argument predicate, so the item to compare against is handed over
    ''' through these fields. Each field has to be assigned right before every Exists call that uses
    ''' MatchWindowDef or MatchAnimation.
    ''' </summary>
    Private matchWinDefinition As WindowElement
    Private matchAnimDef As AnimationElement

    ''' <summary>
    ''' Two window definitions match when the index file, window file, section directory and section
    ''' name are equal ignoring case. A Nothing value in any of them throws on ToLower, which is
    ''' logged and treated as no match.
    ''' </summary>
    Private Function MatchWindowDef(ByVal record As WindowElement) As Boolean
        Try
            Return _
                matchWinDefinition.IndexFileName.ToLower() = record.IndexFileName.ToLower() _
                AndAlso matchWinDefinition.WindowFileName.ToLower() = record.WindowFileName.ToLower() _
                AndAlso matchWinDefinition.WindowSectionDirectory.ToLower() = record.WindowSectionDirectory.ToLower() _
                AndAlso matchWinDefinition.WindowSectionName.ToLower() = record.WindowSectionName.ToLower()
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two animation definitions match when the skin file, file name and directory are equal
    ''' ignoring case. The directory is compared only when the first two already match, and a
    ''' Nothing value is logged and counts as no match.
    ''' </summary>
    Private Function MatchAnimation(ByVal record As AnimationElement) As Boolean
        Try
            Dim retval As Boolean = _
                matchAnimDef.SkinFileName.ToLower() = record.SkinFileName.ToLower() _
                AndAlso matchAnimDef.FileName.ToLower() = record.FileName.ToLower()


            Return retval AndAlso matchAnimDef.Directory.ToLower() = record.Directory.ToLower
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            Return False
        End Try
    End Function
#End Region

    Private Function AddAnimations(ByVal definitions As List(Of AnimationElement)) As Boolean
        Dim atts As New Dictionary(Of String, String)
        Dim animationSelector As String
        Dim selector As String
        Dim retval As Boolean = True

        Try
            For Each definition As AnimationElement In definitions
                atts.Clear()

                selector = "//AnimationDefinitions[@directory='" & definition.Directory & "']"

                animationSelector = selector & "/AnimationDefinition[@filename='" & definition.FileName & "']"

                ' A definition that already exists is left as it is, which keeps repeated saves
                ' from adding duplicates.
                If Not _shellManager.NodeExists(definition.SkinFileName, animationSelector) Then
                    atts("filename") = definition.FileName
                    _shellManager.AppendNode(definition.SkinFileName, selector, "AnimationDefinition", atts, String.Empty)
                End If
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' Removes all nodes matching the same selector that AddAnimations checks; it does nothing when
    ''' none are present.
    ''' </summary>
    Private Function RemoveAnimations(ByVal definitions As List(Of AnimationElement)) As Boolean
        Dim retval As Boolean = True
        Try
            For Each definition As AnimationElement In definitions
                _shellManager.RemoveNodes(definition.SkinFileName, _
                    "//AnimationDefinitions[@directory='" & definition.Directory _
                    & "']" & "/" & "AnimationDefinition" & "[@filename='" & definition.FileName & "']")
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Calls Save on every editable record of every group. The first exception stops the remaining
    ''' records and makes Save skip the later steps.
    ''' </summary>
    Private Function SaveEditables() As Boolean
        Dim retval As Boolean = True

        Try
            For Each category As OptionCategory In Categories
                For Each group As OptionGroup In category.OptionGroups
                    For Each record As EditRecord In group.ValueEdits.Records
                        record.Save()
                    Next
                Next
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Runs each save action of every active option, or the not-selected actions of an inactive
    ''' one. A group's NoneSelected actions run when none of its options is active. Each edit
    ''' record's actions then run whether or not anything is selected.
    ''' </summary>
    Private Function PerformActions() As Boolean
        Dim optionCount As Integer
        Dim retval As Boolean = True

        Try
            For Each category As OptionCategory In Categories
                For Each group As OptionGroup In category.OptionGroups
                    ' The count is per group, so NoneSelected is decided separately for each
                    ' group.
                    optionCount = 0

                    For Each opt As [Option] In group.Options
                        Dim saveListSelected As List(Of SaveActions) = opt.GetSaveActionsWhenSelected()
                        Dim saveListNotSelected As List(Of SaveActions) = opt.GetSaveActionsWhenNotSelected()

                        If opt.Selected AndAlso opt.Enabled Then
                            optionCount += 1
                            For Each action As SaveActions In saveListSelected
                                For Each act As SaveAction In action
                                    ' Perform runs first and its result is passed to Evaluate,
                                    ' once for each action.
                                    act.Evaluate(act.Perform)
                                Next
                            Next
                        Else
                            ' Unlike the window and animation passes, an inactive option without
                            ' not-selected actions gets no unique-selection handling here; nothing
                            ' runs for it.
                            If saveListNotSelected.Count > 0 Then
                                For Each action As SaveActions In saveListNotSelected
                                    For Each act As SaveAction In action
                                        act.Evaluate(act.Perform)
                                    Next
                                Next
                            End If
                        End If
                    Next

                    ' Only enabled and selected options were counted, so a group whose selected
                    ' options are all disabled also runs its NoneSelected actions.
                    If optionCount = 0 Then
                        For Each action As SaveActions In group.Options.NoneSelected.SaveActionSets
                            For Each act As SaveAction In action
                                act.Evaluate(act.Perform)
                            Next
                        Next
                    End If

                    ' These actions run after the group's option actions, in record order, on
                    ' every save.
                    For Each record As EditRecord In group.ValueEdits.Records
                        For Each act As SaveAction In record.SaveActions
                            act.Evaluate(act.Perform)
                        Next
                    Next

                Next
            Next
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            retval = False
        End Try
        Return retval
    End Function

    Private Function BuildWindowDefInnerXML(ByVal windowDef As WindowElement) As String
        Try
            Return String.Format("filename=""{0}""", windowDef.WindowFileName)
        Catch ex As Exception
            TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
            Return String.Empty
        End Try
    End Function

End Class
