' Builds one OptionCategory per value in a configuration dictionary and finds categories by
' position or by case-insensitive name. Name lookups go through a shared match field that Item
' sets just before calling Find.
Imports System.Collections.Generic
Imports UICustomizer.Configuration
Imports UICustomizer.Common

Public Class OptionCategoryCollection
	Inherits List(Of OptionCategory)

	Private _parent As OptionsManager
	Public Sub New( _
	 ByVal parent As OptionsManager, _
	 ByVal configCol As Dictionary(Of String, cfgCategory))
		_parent = parent
		' Categories are added in the dictionary's enumeration order; the keys themselves are not
		' used.
		For Each configCategory As cfgCategory In configCol.Values
			Me.Add(New OptionCategory(Me, configCategory))
		Next
	End Sub

	Friend Sub Destroy()
		For Each category As OptionCategory In Me
			category.Destroy()
		Next
		Clear()
		_parent = Nothing
	End Sub

	Public ReadOnly Property Parent() As OptionsManager
		Get
			Return _parent
		End Get
	End Property
	Public Shadows ReadOnly Property Item(ByVal index As Integer) As OptionCategory
		Get
			Return MyBase.Item(index)
		End Get
	End Property
	Public Shadows ReadOnly Property Item(ByVal name As String) As OptionCategory
		Get
			matchName = name
			' Returns the first category whose name matches ignoring case, or Nothing.
			Return Find(AddressOf MatchByName)
		End Get
	End Property

	Dim matchName As String
	Private Function MatchByName( _
	 ByVal cat As OptionCategory) As Boolean
		Return cat.Name.ToLower = matchName.ToLower
	End Function

End Class
