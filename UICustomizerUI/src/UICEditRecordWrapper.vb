' Keeps the field wrappers of one edit record as a list and merges their dirty states into one for
' the record. The record is dirty while any field is dirty or the field count differs from the
' count at the last load or commit. The shadowed list methods hook or unhook each field's event
' and keep the dirty set in step. suspendEvents folds bulk changes into a single notification. The
' XML methods write and read an outer Element holding one Element per field, matched back by key.
#Region "Imports"
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Xml
Imports System.Xml.Schema
Imports UICustomizer.ShellMgmt
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics
#End Region

Public Class UICEditRecordWrapper
    Inherits Generic.List(Of UICEditFieldWrapper)
    Implements UICustomizer.UI.Interfaces.IEditRecord


#Region " Private Member Variables "

    Public Event IsDirtyChanged As Interfaces.IUICElement.IsDirtyChangedEventHandler Implements Interfaces.IUICElement.IsDirtyChanged
    Private _record As EditRecord
    ''' <summary>
    ''' While True, RaiseDirtyChanged does nothing, so a bulk operation can report once at its end.
    ''' </summary>
    Private suspendEvents As Boolean
    ''' <summary>
    ''' Field count at the last load or commit, used to detect added or removed fields.
    ''' </summary>
    Private originalCount As Integer
    ''' <summary>
    ''' Key that MatchWrapperByKey compares against; it is set just before each Find.
    ''' </summary>
    Private matchKey As String
    Private dirtyFields As New Generic.List(Of UICEditFieldWrapper)

#End Region


#Region " Constructors "

    Sub New()
        Me.New(Nothing)
    End Sub

    Sub New(ByVal record As EditRecord)
        Me.Record = record
    End Sub

#End Region


#Region " Public Methods "

    ''' <summary>
    ''' These members shadow List(Of T) through Overloads. Their bookkeeping runs only when called
    ''' through a UICEditRecordWrapper reference.
    ''' </summary>
    Overloads Sub Insert(ByVal index As Integer, ByVal item As UICEditFieldWrapper)
        Me.AddHandlers(item)
        MyBase.Insert(index, item)
        Me.RaiseDirtyChanged()
    End Sub

    Overloads Sub Add(ByVal item As UICEditFieldWrapper)
        Me.AddHandlers(item)
        MyBase.Add(item)
        Me.RaiseDirtyChanged()
    End Sub

    Overloads Sub AddRange(ByVal collection As Generic.IEnumerable(Of UICEditFieldWrapper))
        For Each item As UICEditFieldWrapper In collection
            Me.AddHandlers(item)
        Next
        ' Items are hooked before insertion, so collection is enumerated twice and must yield the
        ' same items both times.
        MyBase.AddRange(collection)
        Me.RaiseDirtyChanged()
    End Sub

    Overloads Function Remove(ByVal item As UICEditFieldWrapper) As Boolean
        Me.RemoveDirtyField(item)
        Me.RemoveHandlers(item)
        Remove = MyBase.Remove(item)
        Me.RaiseDirtyChanged()
    End Function

    Overloads Sub RemoveAt(ByVal index As Integer)
        ' An out-of-range index is ignored instead of throwing.
        If index < 0 OrElse index >= MyBase.Count Then Exit Sub
        Me.RemoveDirtyField(Me.Item(index))
        Me.RemoveHandlers(Me.Item(index))
        MyBase.RemoveAt(index)
        Me.RaiseDirtyChanged()
    End Sub

    Overloads Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        Dim removed As Boolean = False

        If index >= 0 AndAlso index < MyBase.Count Then
            ' Cleanup is clamped to the list end. Example: index 3 and count 10 on 5 items clean
            ' items 3 and 4, then MyBase.RemoveRange still rejects the oversized range.
            For i As Integer = index To Math.Min(index + count, MyBase.Count) - 1
                Me.RemoveDirtyField(Me.Item(i))
                Me.RemoveHandlers(Me.Item(i))
            Next

            removed = True
        End If

        MyBase.RemoveRange(index, count)

        If removed Then
            Me.RaiseDirtyChanged()
        End If
    End Sub

    Overloads Function RemoveAll(ByVal match As System.Predicate(Of UICEditFieldWrapper)) As Integer
        ' Matches are collected first so the list is not changed while it is searched. The
        ' previous suspend state is restored afterwards so a nested call does not re-enable events
        ' early.
        Dim toRemove As Generic.List(Of UICEditFieldWrapper) = MyBase.FindAll(match)
        Dim wasSuspended As Boolean = Me.suspendEvents
        Me.suspendEvents = True
        For Each item As UICEditFieldWrapper In toRemove
            Me.Remove(item)
        Next
        Me.suspendEvents = wasSuspended

        If toRemove.Count > 0 Then
            Me.RaiseDirtyChanged()
        End If

        Return toRemove.Count
    End Function

    Overloads Sub Clear()
        Dim oldCount As Integer = MyBase.Count

        For Each item As UICEditFieldWrapper In Me
            Me.RemoveDirtyField(item)
            Me.RemoveHandlers(item)
        Next

        MyBase.Clear()

        If oldCount > 0 Then
            Me.RaiseDirtyChanged()
        End If
    End Sub

#End Region


#Region " Public Base Class Interface implementations "

    Public Property Record() As EditRecord Implements Interfaces.IEditRecord.Record
        Get
            Return Me._record
        End Get
        Set(ByVal value As EditRecord)
            Me._record = value
            Me.LoadFields(value)
        End Set
    End Property

    Public ReadOnly Property IsDirty() As Boolean Implements Interfaces.IUICElement.IsDirty
        Get
            ' Example: a record loaded with 5 fields that loses one holds 4 items against an
            ' originalCount of 5, so it is dirty even with no dirty fields.
            If Me.dirtyFields.Count <= 0 AndAlso Me.originalCount = MyBase.Count Then Return False
            Return True
        End Get
    End Property

    Private Sub AddHandlers(ByVal field As UICEditFieldWrapper)
        If field IsNot Nothing Then
            AddHandler field.IsDirtyChanged, AddressOf Field_IsDirtyChanged
        End If
    End Sub

    Private Sub RemoveHandlers(ByVal field As UICEditFieldWrapper)
        If field IsNot Nothing Then
            RemoveHandler field.IsDirtyChanged, AddressOf Field_IsDirtyChanged
        End If
    End Sub

    ''' <summary>
    ''' Raises directly rather than through RaiseDirtyChanged, so field changes are reported even
    ''' while suspendEvents is set.
    ''' </summary>
    Private Sub Field_IsDirtyChanged(ByVal sender As UICustomizer.UI.Interfaces.IUICElement, ByVal dirty As Boolean)
        If dirty Then
            Me.AddDirtyField(CType(sender, UICEditFieldWrapper))
        Else
            Me.RemoveDirtyField(CType(sender, UICEditFieldWrapper))
        End If
        RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
    End Sub

    Private Sub AddDirtyField(ByVal field As UICEditFieldWrapper)
        If field Is Nothing OrElse Me.dirtyFields.Contains(field) Then Exit Sub
        Me.dirtyFields.Add(field)
    End Sub

    Private Sub RemoveDirtyField(ByVal field As UICEditFieldWrapper)
        If Not Me.dirtyFields.Contains(field) Then Exit Sub
        Me.dirtyFields.Remove(field)
    End Sub

    Private Sub LoadFields(ByVal editRec As EditRecord)
        ' Clearing and re-adding under suspension avoids one event per field. The single event
        ' after the new baseline reports the record as clean.
        Me.suspendEvents = True

        Me.Clear()

        If editRec IsNot Nothing Then
            For Each fieldRec As EditRecordField In editRec.Fields
                Me.Add(New UICEditFieldWrapper(fieldRec))
            Next
        End If

        Me.originalCount = MyBase.Count

        Me.suspendEvents = False

        Me.RaiseDirtyChanged()
    End Sub

    Public Sub PushChanges() Implements Interfaces.IUICElement.PushChanges
        Me.suspendEvents = True

        For Each field As UICEditFieldWrapper In Me
            field.PushChanges()
        Next

        ' The baseline and dirty set are reset only after every field has committed, so the final
        ' event reports clean.
        Me.originalCount = MyBase.Count

        Me.dirtyFields.Clear()

        Me.suspendEvents = False

        Me.RaiseDirtyChanged()
    End Sub

    Private Sub RaiseDirtyChanged()
        If Me.suspendEvents Then Exit Sub

        RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
    End Sub

    Public ReadOnly Property SearchKey() As String Implements Interfaces.IUICElement.SearchKey
        Get

            If Me.Record Is Nothing Then Return String.Empty

            Return Me.Record.Name
        End Get
    End Property


    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements Interfaces.IUICElement.GetSchema
        Return Nothing
    End Function


    Public Overridable Sub ReadXml(ByVal reader As XmlReader) Implements Interfaces.IUICElement.ReadXml
        ' The reader must be on the record's outer element; the method then moves to its first
        ' child Element.
        If Me.Record Is Nothing _
           OrElse reader.MoveToContent <> XmlNodeType.Element _
           OrElse Not reader.ReadToDescendant("Element") Then Exit Sub

        ' Each field reads its own element through a subtree reader, closed before
        ' ReadToNextSibling resumes after that element.
        Using subtree As XmlReader = reader.ReadSubtree()
            Me.DeserializeField(subtree)
        End Using

        Do While reader.ReadToNextSibling("Element")
            Using subtree As XmlReader = reader.ReadSubtree()
                Me.DeserializeField(subtree)
            End Using
        Loop
    End Sub

    Private Sub DeserializeField(ByVal reader As XmlReader)
        ' Elements with a missing or empty key are skipped, and keys that match no field are
        ' ignored.
        If reader.MoveToContent <> XmlNodeType.Element OrElse String.IsNullOrEmpty(reader.Item("key")) Then Exit Sub
        Me.matchKey = reader.Item("key")
        Dim wrapper As UICEditFieldWrapper = Me.Find(AddressOf Me.MatchWrapperByKey)
        If wrapper IsNot Nothing Then
            wrapper.ReadXml(reader)
        End If
    End Sub

    Public Sub WriteXml(ByVal writer As XmlWriter) Implements Interfaces.IUICElement.WriteXml
        If Me.Record Is Nothing Then Exit Sub

        ' The record key goes on the outer element, with one child element per wrapper that has a
        ' control.
        writer.WriteStartElement("Element")
        writer.WriteAttributeString("key", Me.SearchKey)

        For Each wrapper As UICEditFieldWrapper In Me
            wrapper.WriteXml(writer)
        Next

        writer.WriteEndElement()
    End Sub


    Private Function MatchWrapperByKey(ByVal wrapper As UICEditFieldWrapper) As Boolean
        ' The comparison ignores case: a stored key "Amount" matches a field named "AMOUNT".
        Return wrapper.SearchKey.ToLower = Me.matchKey.ToLower
    End Function

#End Region

End Class
