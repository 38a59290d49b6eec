' Turns a configuration field-definition collection into a list of FieldDefinition objects, built
' once in the constructor. Item looks up a definition by name, ignoring case. It stores the
' requested name in a field and then calls Find, which invokes MatchByName for each element.
' Destroy tears down each definition before emptying the list.
Imports System
Imports System.Collections.Generic

Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports Dexter

Public Class FieldDefinitionCollection
	Inherits List(Of FieldDefinition)

	Private _configCol As cfgFieldDefCollection
	Private _extraInfo As String
	Public Sub New( _
	 ByVal configCol As cfgFieldDefCollection)
		_configCol = configCol
		_extraInfo = configCol.ExtraInfo
		For Each configDef As cfgFieldDefinition In configCol
			Me.Add(New FieldDefinition(configDef))
		Next
	End Sub

	Friend Sub Destroy()
		For Each fieldDef As FieldDefinition In Me
			fieldDef.Destroy()
		Next
		Clear()
		_configCol = Nothing
	End Sub

	Public Property ExtraInfo() As String
		Get
			Return _extraInfo
		End Get
		Set(ByVal value As String)
			_extraInfo = value
		End Set
	End Property

	Public ReadOnly Property Item(ByVal fieldDefName As String) As FieldDefinition
		Get
			matchName = fieldDefName
			' Find returns the first match, so a duplicate name resolves to the earlier entry. It
			' returns Nothing when no name matches.
			Return Me.Find(AddressOf MatchByName)
		End Get
	End Property


	Dim matchName As String
	Private Function MatchByName( _
	 ByVal fieldDef As FieldDefinition) As Boolean
		' Both sides are lowercased, so "Title" and "TITLE" match; a Nothing name on either side
		' would throw when ToLower is called.
		Return fieldDef.Name.ToLower = matchName.ToLower
	End Function


End Class
