' Builds a record's list of fields: first the fields of a named FieldSet taken from the parent
' OptionGroup, then the fields configured directly on the record. Items added through the Add
' overloads get a name not already in the list, while the field-set fields enter through AddRange
' and keep their names. Lookup by name is case-insensitive through the string indexer.
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

Public Class EditRecordFieldCollection
    Inherits List(Of EditRecordField)

    Private _configCol As cfgValueRecordFieldCollection
    Private _parent As EditRecord
    Private _parentGroup As OptionGroup
    Private _extraInfo As String

    Public Sub New(ByVal parent As EditRecord, ByVal parentGroup As OptionGroup, ByVal configCol As cfgValueRecordFieldCollection)
        _configCol = configCol
        _parent = parent
        _parentGroup = parentGroup
        _extraInfo = configCol.ExtraInfo

        ' Field-set fields go in before the record's own fields, so when a record field's name
        ' clashes with one of them, the record field is the one renamed.
        LoadFieldSet(configCol.FieldSet)

        For Each configField As cfgBaseField In configCol
            Add(New EditRecordField(parent, parentGroup, configField))
        Next


    End Sub

    Friend Sub Destroy()
        For Each item As EditRecordField In Me
            item.Destroy()
        Next
        Clear()
        _configCol = Nothing
        _parentGroup = Nothing
        _parent = Nothing
    End Sub

    ''' <summary>
    ''' Shadows List.Add so each single add gets a unique name first; calls made through a List(Of
    ''' EditRecordField) reference reach the base Add and skip the renaming.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As EditRecordField)
        AssignUniqueName(item)

        MyBase.Add(item)
    End Sub

    Public Overloads Sub Add(ByVal collection As System.Collections.Generic.IEnumerable(Of EditRecordField))
        For Each item As EditRecordField In collection
            Add(item)
        Next
    End Sub

    Private matchName As String

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As EditRecordField
        Get
            matchName = name
            Return Find(AddressOf MatchByName)
        End Get
    End Property

    Public ReadOnly Property FieldSetName() As String
        Get
            Return _configCol.FieldSet
        End Get
    End Property

    Public ReadOnly Property Parent() As EditRecord
        Get
            Return _parent
        End Get
    End Property

    Protected ReadOnly Property ParentGroup() As OptionGroup
        Get
            Return _parentGroup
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
    ''' Each FieldSetField is converted with the record as parent, and the whole batch is added at
    ''' once through AddRange, which bypasses AssignUniqueName. A failure is logged and leaves the
    ''' list without the field-set fields.
    ''' </summary>
    Private Sub LoadFieldSet(ByVal name As String)
        Try
            If Not String.IsNullOrEmpty(name) AndAlso Not IsNothing(ParentGroup) Then
                Dim fs As FieldSet = ParentGroup.FieldSets.Item(name)
                If fs IsNot Nothing Then
                    Dim fields As New List(Of EditRecordField)
                    For Each field As FieldSetField In fs.Fields
                        fields.Add(field.ToEditRecordField(Parent, ParentGroup))
                    Next
                    AddRange(fields)
                End If
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    ''' <summary>
    ''' Tries the base name, then base &amp; 2, base &amp; 3 and so on, until no existing name
    ''' matches case-insensitively; an empty name starts from "field". Example: with "Port" and
    ''' "Port2" in the list, pass one matches "Port" and tries "Port2", pass two matches that and
    ''' tries "Port3", and pass three finds no match, so the new field becomes "Port3".
    ''' </summary>
    Private Sub AssignUniqueName(ByVal newField As EditRecordField)
        Try
            Dim baseName As String = newField.Name
            Dim nameExists As Boolean
            Dim i As Integer

            Dim idx As Int32

            Dim nameIsFree As Boolean
            Dim testName As String

            If String.IsNullOrEmpty(baseName) Then baseName = "field"

            testName = baseName

            i = 1

            Do Until nameIsFree
                i += 1
                nameExists = False
                For idx = 0 To Me.Count - 1
                    If testName.ToLower = Me.Item(idx).Name.ToLower Then
                        nameExists = True
                        testName = baseName & i.ToString
                        ' Setting idx to Count ends the For early, so the scan restarts with the
                        ' new candidate.
                        idx = Count
                    End If
                Next
                nameIsFree = Not nameExists
            Loop
            newField.Name = testName
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
    End Sub

    Private Function MatchByName(ByVal field As EditRecordField) As Boolean
        Return (field.Name.ToLower = matchName.ToLower)
    End Function

End Class
