' Wraps one edit-record field in an input control and tracks whether the user has changed it.
' Setting Field builds a NumericUpDown for a bounded field and a TextBox otherwise, then seeds it
' so the field's Value equals the shown text. Each text change re-evaluates IsDirty and raises
' IsDirtyChanged. PushChanges copies the text back into the field and reports clean.
#Region "Imports"
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports UICustomizer.ShellMgmt
Imports UICustomizer.UI.Interfaces
Imports UICustomizer.UI.Serialization
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics
#End Region


Public Class UICEditFieldWrapper
    Implements UICustomizer.UI.Interfaces.IUICElement


#Region "Private Member Variables"

    Public Event IsDirtyChanged As Interfaces.IUICElement.IsDirtyChangedEventHandler Implements Interfaces.IUICElement.IsDirtyChanged
    Private _control As Control
    Private _field As EditRecordField
    Private _searchKey As String

#End Region


#Region " Constructors / Destructor "

    Sub New()
        Me.New(Nothing)
    End Sub

    Sub New(ByVal field As EditField)
        Me.Field = field
    End Sub

#End Region


#Region "Public Members"

    ''' <summary>
    ''' The old control is unhooked first so it cannot keep raising events. The value must be
    ''' Nothing or an EditRecordField, because the CType cast throws for any other EditField type.
    ''' </summary>
    Public Property Field() As EditField
        Get
            Return Me._field
        End Get
        Set(ByVal value As EditField)
            Me.RemoveHandlers(Me.Control)
            Me._field = CType(value, EditRecordField)
            Me.BuildControl(value)
            Me.AddHandlers(Me.Control)
        End Set
    End Property

    Public ReadOnly Property Control() As Control
        Get
            Return Me._control
        End Get
    End Property

    ''' <summary>
    ''' Compares the control's current text or number with the committed field Value. Nothing
    ''' converts to False, so any other control type reads as clean.
    ''' </summary>
    Public ReadOnly Property IsDirty() As Boolean Implements Interfaces.IUICElement.IsDirty

        Get
            If Me.Control Is Nothing Then Return False

            If TypeOf Me.Control Is Windows.Forms.TextBox Then
                Return Me.Control.Text <> Me.Field.Value
            ElseIf TypeOf Me.Control Is Windows.Forms.NumericUpDown Then
                Return CType(Me.Control, Windows.Forms.NumericUpDown).Value.ToString <> Me.Field.Value
            End If

            Return Nothing
        End Get

    End Property

    Private Sub AddHandlers(ByVal control As Control)
        If control IsNot Nothing Then
            AddHandler control.TextChanged, AddressOf Control_TextChanged
        End If
    End Sub

    Private Sub RemoveHandlers(ByVal control As Control)
        If control IsNot Nothing Then
            RemoveHandler control.TextChanged, AddressOf Control_TextChanged
        End If
    End Sub

    ''' <summary>
    ''' Fires on every text change, not only when dirtiness flips, so listeners can receive the same
    ''' value repeatedly.
    ''' </summary>
    Private Sub Control_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
    End Sub

    Private Sub BuildControl(ByVal field As EditField)
        Try
            If field Is Nothing Then
                Me._control = Nothing
                Exit Sub
            End If

            ' A field counts as numeric when either bound is narrower than the full Integer range.
            ' Example: MinValue 0 with MaxValue Integer.MaxValue still gives a NumericUpDown.
            If field.MaxValue < Integer.MaxValue OrElse field.MinValue > Integer.MinValue Then
                Me.BuildNumericControl(field)
            Else
                Me.BuildTextControl(field)
            End If
        Catch ex As Exception
            TraceService.HandleException(ex, CType(Reflection.MethodBase.GetCurrentMethod(), Reflection.MethodInfo), True)
        End Try
    End Sub

    Private Sub BuildTextControl(ByVal field As EditField)
        Me._control = New Windows.Forms.TextBox

        ' Writing the parsed value back before showing it keeps Control.Text equal to Field.Value,
        ' so IsDirty starts False.
        field.Value = field.ParseLoadValue()
        Me._control.Text = field.Value
    End Sub

    Private Sub BuildNumericControl(ByVal field As EditField)
        Dim num As New Windows.Forms.NumericUpDown

        num.Maximum = field.MaxValue
        num.Minimum = field.MinValue

        Dim value As Integer
        ' Text that is not an integer leaves value at 0, which is then clamped. Example: bounds 5
        ' to 10 with loaded text "abc" give 0, which is shown and stored as 5.
        Integer.TryParse(field.ParseLoadValue(), value)
        num.Value = Math.Min(Math.Max(value, num.Minimum), num.Maximum)
        field.Value = num.Value.ToString()

        Me._control = num
    End Sub

    Public Sub PushChanges() Implements Interfaces.IUICElement.PushChanges
        If Me.Field IsNot Nothing Then
            If Me.Control Is Nothing Then
                Me.Field.Value = String.Empty
            Else
                Me.Field.Value = Me.Control.Text
            End If

            ' Reporting False lets the owning record drop this field from its dirty set.
            RaiseEvent IsDirtyChanged(Me, False)
        End If
    End Sub

    Public ReadOnly Property SearchKey() As String Implements Interfaces.IUICElement.SearchKey
        Get
            If Me.Field Is Nothing Then Return String.Empty

            Return Me.Field.Name
        End Get
    End Property

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements Interfaces.IUICElement.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub ReadXml(ByVal reader As XmlReader) Implements Interfaces.IUICElement.ReadXml
        ' Runs only when positioned on an element; a wrapper with no control ignores its element.
        If Me.Control Is Nothing OrElse reader.MoveToContent <> XmlNodeType.Element Then Exit Sub
        SettingsSerializer.DeserializeAttributes(Me.Control, reader)
    End Sub

    Public Sub WriteXml(ByVal writer As XmlWriter) Implements Interfaces.IUICElement.WriteXml
        If Me.Control Is Nothing Then Exit Sub

        writer.WriteStartElement("Element")

        writer.WriteAttributeString("key", Me.SearchKey)
        writer.WriteAttributeString("enabled", CStr(Me.Control.Enabled))
        writer.WriteAttributeString("visible", CStr(Me.Control.Visible))
        ' A control exposing a Value property has it written as "value"; others have their text
        ' written as "text".
        Dim prop As Object = Utilities.GetProperty(Me.Control, "Value")
        If prop Is Nothing Then
            writer.WriteAttributeString("text", Me.Control.Text)
        Else
            writer.WriteAttributeString("value", CStr(prop))
        End If

        writer.WriteEndElement()
    End Sub

#End Region

End Class
