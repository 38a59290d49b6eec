' Binds a CheckBox to an Option in both directions: checking the box writes Option.Selected, and
' the option's SelectedChanged event sets Checked. The state seen when the option is assigned, or
' at the last PushChanges, is kept as a baseline. IsDirty compares Checked against that baseline,
' and IsDirtyChanged is raised as the box changes. WriteXml stores the box as an Element node
' keyed by SearchKey, and ReadXml applies that node's attributes back to the box.
Imports UICustomizer.ShellMgmt
Imports System.Windows.Forms
Imports System.Xml
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Xml.Serialization
Imports UICustomizer.UI.Serialization
Imports UICustomizer.UI.Interfaces


''' <summary>
''' Base class for checking that can keep in sync its state with the Option.Seleted property
''' </summary>
<Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(IRootDesigner))> _
<DesignerCategory("UserControl")> _
Public Class BaseCheckBox
    Inherits CheckBox
    Implements IUICOptionControl

    Public Sub New(ByVal [option] As [Option])
        InitializeComponent()
        Me.UICOptionElement = [option]
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub


    Public Event IsDirtyChanged As IUICElement.IsDirtyChangedEventHandler Implements IUICElement.IsDirtyChanged

    Protected _option As [Option]
    ''' <summary>
    ''' Checked as of the last option assignment or PushChanges; IsDirty compares against this
    ''' value.
    ''' </summary>
    Protected originalChecked As Boolean
    ''' <summary>
    ''' Set while a new option is being assigned, so the resulting check change raises no
    ''' IsDirtyChanged.
    ''' </summary>
    Protected suspendEvents As Boolean

    Public Overridable Sub PushChanges() Implements IUICElement.PushChanges
        ' Option.Selected was already written on each check change, so pushing only moves the
        ' baseline to the current state and reports clean.
        originalChecked = Me.Checked
        RaiseEvent IsDirtyChanged(Me, False)
    End Sub

    Public ReadOnly Property IsDirty() As Boolean Implements IUICElement.IsDirty
        Get
            If UICOptionElement Is Nothing Then
                Return False
            End If
            ' A disabled option never counts as dirty. Example: the baseline is False and the user
            ' checks the box, so IsDirty is True; unchecking it returns IsDirty to False.
            Return UICOptionElement.Enabled AndAlso Not originalChecked = Me.Checked
        End Get
    End Property

    Public Overridable Property UICOptionElement() As [Option] Implements IUICOptionControl.UICOptionElement
        Get
            Return _option
        End Get
        Set(ByVal value As [Option])
            suspendEvents = True
            ' The previous option is unhooked first, so its later changes no longer drive this
            ' box.
            RemoveHandlers(_option)
            _option = value
            If value Is Nothing Then
                Me.Checked = False
            Else
                Me.Checked = value.Selected
            End If
            AddHandlers(value)
            ' The baseline is taken after Checked is synced, so a freshly bound box starts clean.
            originalChecked = Me.Checked
            suspendEvents = False
        End Set
    End Property

    Private Sub AddHandlers(ByVal [option] As [Option])
        If Not [option] Is Nothing Then
            AddHandler [option].SelectedChanged, AddressOf OnOptionSelectedChanged
        End If
    End Sub
    Private Sub RemoveHandlers(ByVal [option] As [Option])
        If Not [option] Is Nothing Then
            RemoveHandler [option].SelectedChanged, AddressOf OnOptionSelectedChanged
        End If
    End Sub

    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        If Not _option Is Nothing Then
            ' This runs even while events are suspended, so the option always holds the box's
            ' current state.
            _option.Selected = Me.Checked
        End If
        If Not suspendEvents Then
            RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
        End If
        MyBase.OnCheckedChanged(e)
    End Sub

    Private Sub OnOptionSelectedChanged(ByVal sender As [Option], ByVal selected As Boolean)
        ' When this changes the box's state, it passes through OnCheckedChanged, so an outside
        ' change to the option also raises IsDirtyChanged.
        Me.Checked = selected
    End Sub

    Public ReadOnly Property SearchKey() As String Implements IUICElement.SearchKey
        Get
            ' Without an option, the control's Name is used, and that is also the key WriteXml
            ' writes.
            If _option Is Nothing Then
                Return Me.Name
            End If
            Return _option.UniqueID
        End Get
    End Property

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        If Not reader.MoveToContent() = XmlNodeType.Element Then
            Exit Sub
        End If
        SettingsSerializer.DeserializeAttributes(Me, reader)
        ' Each nested Element is read through its own subtree reader, as in the panel's ReadXml.
        If reader.ReadToDescendant("Element") Then
            Using subtree As XmlReader = reader.ReadSubtree
                DeserializeControl(Me, subtree)
            End Using
            While reader.ReadToNextSibling("Element")
                Using subtree As XmlReader = reader.ReadSubtree
                    DeserializeControl(Me, subtree)
                End Using
            End While
        End If
    End Sub
    Protected Overridable Sub DeserializeControl(ByVal parent As Control, ByVal reader As XmlReader)
        'checks to see if we are on Element node and the element has a key attr    
        If Not reader.MoveToContent() = XmlNodeType.Element OrElse _
            String.IsNullOrEmpty(reader("key")) Then
            Exit Sub
        End If
        'search in tree for control
        Dim c As Control = Utilities.FindControl(reader("key"), parent)
        If c Is Nothing Then
            Exit Sub
        ElseIf TypeOf c Is IXmlSerializable Then
            Using subtree As XmlReader = reader.ReadSubtree
                DirectCast(c, IXmlSerializable).ReadXml(subtree)
            End Using
        End If
    End Sub

    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        writer.WriteStartElement("Element")
        'add key
        writer.WriteAttributeString("key", Me.SearchKey)
        'add checked, enabled and visible attributes
        writer.WriteAttributeString("checked", CType(Me.Checked, String))
        writer.WriteAttributeString("enabled", CType(Me.Enabled, String))
        writer.WriteAttributeString("visible", CType(Me.Visible, String))
        'serialize children
        If Controls.Count > 0 Then
            For Each c As Control In Controls
                ' Only children that serialize themselves are written, which keeps output in step
                ' with what ReadXml can restore.
                If TypeOf c Is IXmlSerializable Then
                    DirectCast(c, IXmlSerializable).WriteXml(writer)
                End If
            Next
        End If
        'close element
        writer.WriteEndElement()
    End Sub
End Class
