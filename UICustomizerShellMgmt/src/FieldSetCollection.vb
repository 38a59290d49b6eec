' Builds named field sets from configuration. FieldSetCollection creates one FieldSet per
' configured set, and each FieldSet creates one FieldSetField per configured field. FieldSetField
' extends FieldDefinition and keeps its configuration field so it can later produce an
' EditRecordField for a record and option group. Destroy cascades down from the collection to the
' sets to the fields. Name lookups ignore case and go through a shared match field that Item sets
' just before calling Find.
Imports System
Imports System.Collections.Generic

Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class FieldSet
	Private _configSet As cfgFieldSet
	Private _fields As New List(Of FieldSetField)
	Private _extraInfo As String
	Private _name As String
	Public Sub New( _
	 ByVal configSet As cfgFieldSet)
		' The fields are built from the configuration set before it is stored, so the Fields list
		' is complete as soon as the constructor returns.
		For Each cfgField As cfgBaseField In configSet.Fields
			_fields.Add(New FieldSetField(cfgField))
		Next
		_configSet = configSet
		_extraInfo = configSet.ExtraInfo
		' The name is copied once, so Item lookups use the name as it was at construction.
		_name = _configSet.Name
	End Sub

	Friend Sub Destroy()
		' Each field's own teardown runs before the list is emptied, because after Clear nothing
		' would reach those fields any more.
		For Each setField As FieldSetField In Fields
			setField.Destroy()
		Next
		Fields.Clear()
		_configSet = Nothing
	End Sub

	Public ReadOnly Property Name() As String
		Get
			Return _name
		End Get
	End Property
	Public ReadOnly Property Fields() As List(Of FieldSetField)
		Get
			Return _fields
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

Public Class FieldSetCollection
	Inherits List(Of FieldSet)

	Private _extraInfo As String
	Public Sub New( _
	 ByVal configCol As cfgFieldSetCollection)
		_extraInfo = configCol.ExtraInfo
		For Each configSet As cfgFieldSet In configCol
			Me.Add(New FieldSet(configSet))
		Next
	End Sub

	Friend Sub Destroy()
		For Each setItem As FieldSet In Me
			setItem.Destroy()
		Next
		Clear()
	End Sub

	''' <summary>
	''' Lookup ignores case and returns the first matching set, or Nothing when none matches.
	''' </summary>
	Public ReadOnly Property Item(ByVal fieldSetName As String) As FieldSet
		Get
			matchName = fieldSetName
			Return Me.Find(AddressOf MatchByName)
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
	''' Holds the name of the current lookup; Item writes it immediately before Find calls
	''' MatchByName for each set.
	''' </summary>
	Dim matchName As String
	Private Function MatchByName( _
	 ByVal candidate As FieldSet) As Boolean
		Return candidate.Name.ToLower = matchName.ToLower
	End Function

End Class

#Region " FieldSetFields "

''' <summary>
''' A field inside a field set. It keeps both its base definition data and the name of the field
''' definition it refers to.
''' </summary>
Public Class FieldSetField
	Inherits FieldDefinition

	Private _fieldDefName As String
	Private _configField As cfgBaseField
	Public Sub New( _
	 ByVal configField As cfgBaseField)
		MyBase.New(configField)
		_configField = configField
		' FieldDef from the configuration is kept as a name only; nothing here resolves it to a
		' FieldDefinition object.
		_fieldDefName = configField.FieldDef
	End Sub

	Friend Overrides Sub Destroy()
		' Base teardown runs first, then the configuration reference is released.
		MyBase.Destroy()
		_configField = Nothing
	End Sub

	Public ReadOnly Property FieldDefName() As String
		Get
			Return _fieldDefName
		End Get
	End Property

	Public Function ToEditRecordField( _
	 ByVal parentRecord As EditRecord, _
	 ByVal parentGroup As OptionGroup) _
	 As EditRecordField
		' The stored configuration field is handed to the new EditRecordField together with its
		' parent record and group.
		Try
			Return New EditRecordField( _
			 parentRecord, parentGroup, _configField)
		Catch ex As Exception
			TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
			' The exception has already been passed to TraceService, so callers receive Nothing
			' and must check for it.
			Return Nothing
		End Try
	End Function

End Class
#End Region
