' Ties a radio button to a single Option, so that Checked and the option's Selected follow each
' other in both directions. originalChecked holds the baseline that IsDirty compares against.
' Assigning UICOptionElement swaps the event subscriptions, loads Checked from the option and
' resets the baseline through PushChanges, while suspendEvents keeps that load from being reported
' as a user change. The XML members mirror BasePanel's and add a "checked" attribute.
Imports System.Xml.Serialization
Imports UICustomizer.UI.Interfaces
Imports UICustomizer.ShellMgmt

''' <summary>
''' A radio button that's usable in UIC panels.
''' </summary>
<System.ComponentModel.Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(System.ComponentModel.Design.IRootDesigner))> _
<System.ComponentModel.DesignerCategory("UserControl")> _
Partial Public Class BaseRadioButton
    Inherits System.Windows.Forms.RadioButton
    Implements IUICOptionControl

    ''' <summary>
    ''' Raised as not dirty by PushChanges, and with the current IsDirty value by OnCheckedChanged
    ''' when events are not suspended.
    ''' </summary>
    Public Event IsDirtyChanged As Interfaces.IUICElement.IsDirtyChangedEventHandler Implements Interfaces.IUICElement.IsDirtyChanged

    Protected _option As [Option]
    ''' <summary>
    ''' The Checked value at the last PushChanges; a differing current value makes the control
    ''' dirty.
    ''' </summary>
    Protected originalChecked As Boolean
    ''' <summary>
    ''' True only while UICOptionElement is being assigned.
    ''' </summary>
    Protected suspendEvents As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub New(ByVal [option] As [Option])
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        UICOptionElement = [option]
    End Sub

    Public Overridable Sub PushChanges() Implements Interfaces.IUICElement.PushChanges
        ' The current state becomes the new baseline. Not dirty is reported even while
        ' suspendEvents is set, so a newly bound option always starts clean for listeners.
        originalChecked = Me.Checked
        RaiseEvent IsDirtyChanged(Me, False)

    End Sub

    Public ReadOnly Property IsDirty() As Boolean Implements Interfaces.IUICElement.IsDirty
        Get
            If UICOptionElement Is Nothing Then
                'it's "impossible" to have a dirty control if there's no option associated with it.
                Return False
            Else
                ' A disabled option never counts as dirty, whatever the checked state.
                Return UICOptionElement.Enabled AndAlso originalChecked <> Checked
            End If
        End Get
    End Property

    Public Overridable Property UICOptionElement() As ShellMgmt.Option Implements Interfaces.IUICOptionControl.UICOptionElement
        Get
            Return _option
        End Get
        Set(ByVal value As ShellMgmt.Option)
            ' The old option is unsubscribed before being replaced so it stops driving this
            ' button. Checked is loaded before PushChanges so the baseline equals the loaded
            ' value, and the new handlers are added last so loading does not trigger them.
            suspendEvents = True
            RemoveHandlers(_option)

            _option = value
            If value Is Nothing Then
                Checked = False
            Else
                Checked = value.Selected
            End If
            PushChanges()
            AddHandlers(value)
            suspendEvents = False
        End Set
    End Property

    Private Sub AddHandlers(ByVal [option] As [Option])
        If [option] Is Nothing Then Return
        AddHandler [option].SelectedChanged, AddressOf OnOptionSelectedChanged
    End Sub

    Private Sub RemoveHandlers(ByVal [option] As [Option])
        If [option] Is Nothing Then Return
        RemoveHandler [option].SelectedChanged, AddressOf OnOptionSelectedChanged
    End Sub

    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        ' The option is updated before dirtiness is reported. If the option answers with
        ' SelectedChanged, OnOptionSelectedChanged sets the value Checked already holds, which
        ' raises no further CheckedChanged.
        If _option IsNot Nothing Then _option.Selected = Me.Checked
        If Not suspendEvents Then
            RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
        End If
        MyBase.OnCheckedChanged(e)
    End Sub

    Private Sub OnOptionSelectedChanged(ByVal sender As ShellMgmt.Option, ByVal selected As Boolean)
        Checked = selected
    End Sub

    Public ReadOnly Property SearchKey() As String Implements IUICElement.SearchKey
        Get
            ' With no option the key is empty, and DeserializeControl skips elements whose key is
            ' empty.
            If _option Is Nothing Then
                Return String.Empty
            Else
                Return _option.UniqueID
            End If
        End Get
    End Property

#Region "IXmlSerializable"

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

        ' Works the same way as BasePanel.ReadXml: the attributes go onto this control and each
        ' child "Element" is dispatched by key.
        If reader.MoveToContent = System.Xml.XmlNodeType.Element Then
            Serialization.SettingsSerializer.DeserializeAttributes(Me, reader)

            If reader.ReadToDescendant("Element") Then
                Using subtree As System.Xml.XmlReader = reader.ReadSubtree
                    DeserializeControl(Me, subtree)
                End Using

                While reader.ReadToNextSibling("Element")
                    Using subtree As System.Xml.XmlReader = reader.ReadSubtree
                        DeserializeControl(Me, subtree)
                    End Using
                End While

            End If
        End If

    End Sub

    Protected Overridable Sub DeserializeControl(ByVal parent As Control, ByVal reader As System.Xml.XmlReader)
        If reader.MoveToContent = System.Xml.XmlNodeType.Element AndAlso Not String.IsNullOrEmpty(reader("key")) Then
            Dim c As Control = Utilities.FindControl(reader("key"), parent)
            If c IsNot Nothing AndAlso TypeOf c Is IXmlSerializable Then
                Using subtree As System.Xml.XmlReader = reader.ReadSubtree
                    DirectCast(c, IXmlSerializable).ReadXml(subtree)
                End Using
            End If
        End If
    End Sub

    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        ' Has the same layout as BasePanel.WriteXml, plus the "checked" state.
        writer.WriteStartElement("Element")
        writer.WriteAttributeString("key", SearchKey)
        writer.WriteAttributeString("checked", Me.Checked)
        writer.WriteAttributeString("enabled", Me.Enabled)
        writer.WriteAttributeString("visible", Me.Visible)

        If Me.Controls.Count > 0 Then
            For Each c As Control In Me.Controls
                If TypeOf c Is IXmlSerializable Then
                    DirectCast(c, IXmlSerializable).WriteXml(writer)
                End If
            Next
        End If

        writer.WriteEndElement()
    End Sub

#End Region

End Class
