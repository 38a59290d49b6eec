' Represents one selectable option in an OptionCollection. It tracks enabled and selected state,
' raising an event only when a value actually changes. It also holds save action sets that are
' split by their WhenSelected flag. An optional UseWhen expression is parsed by
' HookupUseWhenDependency into an opCode whose ValueChanged event drives Enabled, so that call is
' needed before the expression has any effect. Selected is mirrored into an evaluator variable
' named IsSelected.
Imports UICustomizer.Common
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics
Imports System.Collections.Generic
Imports Dexter

Public Class [Option]
	Inherits DexDataElement(Of [Option])
#Region "Events"

	Public Event EnabledChanged(ByVal sender As [Option], ByVal enabled As Boolean)
	Public Event SelectedChanged(ByVal sender As [Option], ByVal selected As Boolean)

#End Region

	Private _configOption As cfgOption
	Private _enabled As Boolean
	Private _selected As Boolean
	Private _saveActionSets As List(Of SaveActions)
	Private _extraInfo As String
	''' <summary>
	''' WithEvents wires dependency_ValueChanged on assignment, and setting this to Nothing unhooks
	''' it.
	''' </summary>
	Private WithEvents dependency As opCode
	Public Sub New( _
	 ByVal parent As OptionCollection, _
	 ByVal configOption As cfgOption)
		MyBase.New(parent)
		_configOption = configOption
		_extraInfo = configOption.ExtraInfo
		_saveActionSets = New List(Of SaveActions)
		For Each optionActions As cfgSaveActions _
		 In configOption.SaveActionSets
			_saveActionSets.Add( _
			 New SaveActions(Me, optionActions))
		Next
		' New options start enabled and unselected until a UseWhen expression or a caller says
		' otherwise.
		_enabled = True
		_selected = False
	End Sub

	Friend Overrides Sub Destroy()
		MyBase.Destroy()
		_configOption = Nothing
		' Clearing the dependency detaches the ValueChanged handler, so later expression changes
		' cannot touch a destroyed option.
		dependency = Nothing
		For Each saveActionSet As SaveActions _
		 In _saveActionSets
			saveActionSet.Destroy()
		Next
		_saveActionSets.Clear()
	End Sub

	Protected Overrides ReadOnly Property HostObject() As [Option]
		Get
			Return Me
		End Get
	End Property
	Public Shadows ReadOnly Property Parent() As OptionCollection
		Get
			Return CType(MyBase.Parent, OptionCollection)
		End Get
	End Property

	Friend Sub HookupUseWhenDependency()
		' With no UseWhen expression, Enabled stays at whatever it already is, True by default.
		If Not String.IsNullOrEmpty(UseWhen) Then
			dependency = eval.Parse(UseWhen)
			' Applies the expression's current value at once, instead of waiting for its first
			' change.
			dependency_ValueChanged(Nothing, Nothing)
		End If
	End Sub

	Public ReadOnly Property UseWhen() As String
		Get
			' After Destroy the configuration is gone, so an empty string is returned in place of
			' the expression.
			If _configOption Is Nothing Then
				Return String.Empty
			Else
				Return _configOption.UseWhen
			End If
		End Get
	End Property
	Public Property Enabled() As Boolean
		Get
			Return _enabled
		End Get
		Set(ByVal Value As Boolean)
			' Returning early on an unchanged value keeps EnabledChanged from firing redundantly.
			If _enabled = Value Then Return
			_enabled = Value
			RaiseEvent EnabledChanged(Me, Value)
		End Set
	End Property
	''' <summary>
	''' An evaluator variable named IsSelected of type Boolean, starting False; the Selected setter
	''' keeps its value in step.
	''' </summary>
	Private IsSelected As New EvalVariable( _
	 "IsSelected", _
	 False, _
	 "Dex interface to Selected property", _
	 GetType(Boolean))
	Public Property Selected() As Boolean
		Get
			Return _selected
		End Get
		Set(ByVal Value As Boolean)
			If _selected = Value Then Return
			_selected = Value
			' The variable is updated before the event is raised, so handlers see a consistent
			' IsSelected.
			IsSelected.Value = Value
			RaiseEvent SelectedChanged(Me, Value)
		End Set
	End Property
	Public ReadOnly Property UniqueID() As String
		Get
			If _configOption Is Nothing Then
				Return ""
			Else
				Return _configOption.UniqueID
			End If
		End Get
	End Property
	Public ReadOnly Property LabelText() As String
		Get
			If _configOption Is Nothing Then
				Return ""
			Else
				' The configured label passes through ParseAcceleratorKey before being returned.
				Return OptionsManager.ParseAcceleratorKey(_configOption.LabelText)
			End If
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
	Public ReadOnly Property SaveActionSets() As List(Of SaveActions)
		Get
			Return _saveActionSets
		End Get
	End Property
	''' <summary>
	''' Together with GetSaveActionsWhenNotSelected, this splits SaveActionSets by WhenSelected, so
	''' each action set lands in exactly one of the two lists.
	''' </summary>
	Public Function GetSaveActionsWhenSelected() As List(Of SaveActions)
		Dim result As New List(Of SaveActions)
		For Each saveAction As SaveActions In SaveActionSets
			If saveAction.WhenSelected Then result.Add(saveAction)
		Next
		Return result
	End Function

	Public Function GetSaveActionsWhenNotSelected() As List(Of SaveActions)
		Dim result As New List(Of SaveActions)
		For Each saveAction As SaveActions In SaveActionSets
			If Not saveAction.WhenSelected Then result.Add(saveAction)
		Next
		Return result
	End Function

#Region " Event handlers "

	Private Sub dependency_ValueChanged( _
	 ByVal Sender As Object, ByVal e As EventArgs) _
	 Handles dependency.ValueChanged
		' The expression result is converted with CBool; a numeric 0 becomes False, and any other
		' number becomes True.
		Me.Enabled = CBool(dependency.value)
	End Sub

#End Region

End Class
