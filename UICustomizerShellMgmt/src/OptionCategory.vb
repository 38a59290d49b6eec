' Wraps a configuration category and builds an OptionGroupCollection for its groups, passing
' itself as the owner. Name and LabelText are read from the configuration on each call, while
' ExtraInfo, ParentCategory and StartExpanded are copied at construction. The two default Group
' indexers forward to the group collection by position or by name. Destroy tears down the groups
' before releasing its references.
Imports UICustomizer.Common
Imports UICustomizer.Configuration

Public Class OptionCategory
	Private _groups As OptionGroupCollection
	Private _category As cfgCategory
	Private _extraInfo As String
	Private _parentCollection As OptionCategoryCollection
	Private _parentCategory As String
	Private _startExpanded As Boolean

	Public Sub New( _
	 ByVal parentCollection As OptionCategoryCollection, _
	 ByVal category As cfgCategory)
		_parentCollection = parentCollection
		_category = category
		_extraInfo = category.ExtraInfo
		_groups = New OptionGroupCollection( _
		 Me, category.Groups)
		' ParentCategory is kept as a name string only; nothing here resolves it to another
		' category.
		_parentCategory = category.ParentCategory
		_startExpanded = category.StartExpanded
	End Sub

	Friend Sub Destroy()
		' The groups are destroyed before the field is cleared, because afterwards nothing would
		' reach them.
		_groups.Destroy()
		_category = Nothing
		_groups = Nothing
		_parentCollection = Nothing
	End Sub

	Public ReadOnly Property Parent() As OptionCategoryCollection
		Get
			Return _parentCollection
		End Get
	End Property
	Public ReadOnly Property ParentCategory() As String
		Get
			Return _parentCategory
		End Get
	End Property
	Public Property StartExpanded() As Boolean
		Get
			Return _startExpanded
		End Get
		Set(ByVal value As Boolean)
			_startExpanded = value
		End Set
	End Property
	Public ReadOnly Property Name() As String
		Get
			Return _category.Name
		End Get
	End Property
	Public ReadOnly Property LabelText() As String
		Get
			' The label passes through ParseAcceleratorKey on every read.
			Return OptionsManager.ParseAcceleratorKey( _
			 _category.LabelText)
		End Get
	End Property

	Public ReadOnly Property OptionGroups() As OptionGroupCollection
		Get
			Return _groups
		End Get
	End Property
	Default Public ReadOnly Property Group( _
	 ByVal index As Integer) As OptionGroup
		Get
			Return OptionGroups(index)
		End Get
	End Property
	Default Public ReadOnly Property Group( _
	 ByVal name As String) As OptionGroup
		Get
			Return OptionGroups(name)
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
