' Models the load-selection choices of an OptionGroup. LoadSelectionChoices holds one
' LoadSelectChoice per configured choice, plus one LoadSelectDefault. Each LoadSelectChoice is a
' list of its own ConditionElements and may also name a condition set. IncludingConditionSet
' merges that set's conditions into a fresh list, resolving the name through the owning group's
' ConditionSets. Destroy cascades from the collection to the default and the choices, and then to
' each condition, before the references are dropped.
Imports System.Collections.Generic
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics
Imports Dexter

''' <summary>
''' A choice pairs an option name with the conditions under which that option is selected on load.
''' </summary>
Public Class LoadSelectChoice
	Inherits List(Of ConditionElement)
	Private _configChoice As cfgLoadSelectionChoice
	Private _parent As LoadSelectionChoices
	Private _option As String
	Private _includeConditionSet As String

	Public Sub New( _
	 ByVal parent As LoadSelectionChoices, _
	 ByVal configChoice As cfgLoadSelectionChoice)
		_parent = parent
		_configChoice = configChoice
		_option = configChoice.Option
		_includeConditionSet = configChoice.IncludeConditionSet
		For Each configCondition As cfgCondition In configChoice.SelectConditions
			' Passing Me makes the choice the parent of each of its own conditions.
			Me.Add(New ConditionElement(Me, configCondition))
		Next
	End Sub

	Friend Sub Destroy()
		For Each condition As ConditionElement In Me
			condition.Destroy()
		Next
		Me.Clear()
		_configChoice = Nothing
		_parent = Nothing
	End Sub

	Public ReadOnly Property Parent() As LoadSelectionChoices
		Get
			Return _parent
		End Get
	End Property
	Public Property [Option]() As String
		Get
			Return _option
		End Get
		Set(ByVal Value As String)
			_option = Value
		End Set
	End Property
	Public Property IncludeConditionSet() As String
		Get
			Return _includeConditionSet
		End Get
		Set(ByVal value As String)
			_includeConditionSet = value
		End Set
	End Property
	''' <summary>
	''' A new list is built on every read, so changes to the returned list never touch the choice
	''' itself.
	''' </summary>
	Public ReadOnly Property IncludingConditionSet() As List(Of ConditionElement)
		Get
			Return GetMergedConditionList()
		End Get
	End Property

	Private Function GetMergedConditionList() As List(Of ConditionElement)
		' The list starts as a copy of the choice's own conditions, so those come first and win
		' over set entries that are equal to them.
		Dim result As New List(Of ConditionElement)(Me)
		Try
			' Merge in the conditions contained in the specified ConditionSet
			If Not String.IsNullOrEmpty(IncludeConditionSet) Then
				' Parent.Parent is the OptionGroup; a missing set name yields Nothing and merges
				' nothing.
				Dim triggerSet As ConditionSet = Parent.Parent.ConditionSets(IncludeConditionSet)
				If triggerSet IsNot Nothing Then
					For Each triggerDef As ConditionSetCondition In triggerSet
						matchDef = triggerDef
						' Only conditions not already present, as judged by
						' ConditionElement.Equals, are appended. For example, own conditions A and
						' set A, B give A, B.
						If Not result.Exists(AddressOf MatchConditionDef) Then
							result.Add( _
							 triggerDef.ToConditionElement(Me))
						End If
					Next
				End If
			End If
		Catch ex As Exception
			' On failure the exception is logged, and whatever was merged so far is still
			' returned.
			TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
		End Try

		Return result
	End Function

	''' <summary>
	''' Holds the set condition being tested; the loop sets it just before each Exists call.
	''' </summary>
	Dim matchDef As ConditionSetCondition
	Private Function MatchConditionDef( _
	 ByVal element As ConditionElement) As Boolean
		Return element.Equals(matchDef)
	End Function

End Class

Public Class LoadSelectDefault
	Inherits DexDataElement(Of LoadSelectDefault)

	Private _option As String
	Private _configDefault As cfgDefaultSelect

	Public Sub New( _
	 ByVal parent As LoadSelectionChoices, _
	 ByVal configDefault As cfgDefaultSelect)
		MyBase.New(parent)
		_configDefault = configDefault
		_option = configDefault.Option
	End Sub

	Friend Overrides Sub Destroy()
		MyBase.Destroy()
		_configDefault = Nothing
	End Sub

	Protected Overrides ReadOnly Property HostObject() As LoadSelectDefault
		Get
			Return Me
		End Get
	End Property
	Public Shadows ReadOnly Property Parent() As LoadSelectionChoices
		Get
			Return CType(MyBase.Parent, LoadSelectionChoices)
		End Get
	End Property

	Public Property [Option]() As String
		Get
			Return _option
		End Get
		Set(ByVal Value As String)
			_option = Value
		End Set
	End Property

End Class

Public Class LoadSelectionChoices
	Inherits List(Of LoadSelectChoice)

	Private _configCol As cfgLoadSelectionChoices
	Private _default As LoadSelectDefault
	Private _parent As OptionGroup

	Public Sub New( _
	 ByVal parent As OptionGroup, _
	 ByVal configCol As cfgLoadSelectionChoices)
		_configCol = configCol
		_parent = parent
		For Each configChoice As cfgLoadSelectionChoice In configCol
			Me.Add(New LoadSelectChoice(Me, configChoice))
		Next
		' The default is created after the choices and stays non-Nothing until Destroy.
		_default = New LoadSelectDefault(Me, configCol.Default)
	End Sub

	Friend Sub Destroy()
		' The default is torn down first, then every choice, and only after that are the list and
		' references cleared.
		_default.Destroy()
		For Each choice As LoadSelectChoice In Me
			choice.Destroy()
		Next
		Clear()
		_default = Nothing
		_configCol = Nothing
		_parent = Nothing
	End Sub

	Public ReadOnly Property Parent() As OptionGroup
		Get
			Return _parent
		End Get
	End Property
	Public ReadOnly Property [Default]() As LoadSelectDefault
		Get
			Return _default
		End Get
	End Property
	''' <summary>
	''' True when the default names a non-empty option.
	''' </summary>
	Public ReadOnly Property DefaultSpecified() As Boolean
		Get
			Return Not String.IsNullOrEmpty(_default.Option)
		End Get
	End Property
End Class
