' A flow-layout option panel that hands its group, options manager, dirty state and hide settings
' to an OptionPanelHelper, and itself handles frame drawing, visibility and XML round-tripping.
' When a frame is drawn, the padding the caller set gets an extra font height on top so children
' start below the frame caption. Visibility is recomputed when the handle is created, after
' AddOptions, whenever a child's Enabled changes, and when HideWhenNoEnabledControls is set on a
' created handle. WriteXml emits an "Element" holding key, enabled and visible attributes plus
' nested child elements; ReadXml reads the attributes back and then routes each nested "Element"
' to the child found by its key.
Option Strict On
Option Explicit On
Option Infer Off

Imports UICustomizer.ShellMgmt
Imports UICustomizer.UI.Interfaces
Imports System.ComponentModel
Imports System.ComponentModel.Design


<DesignerCategory("UserControl")> _
<Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(IRootDesigner))> _
Partial Public Class BaseFlowLayoutPanel
    Inherits FlowLayoutPanel
    Implements IUICOptionPanel, IInternalUICOptionPanel

    ''' <summary>
    ''' Raised only through RaiseDirtyChanged, the IInternalUICOptionPanel entry point, so dirty
    ''' notifications surface as this panel's event.
    ''' </summary>
    Event IsDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean) Implements IUICElement.IsDirtyChanged

    ''' <summary>
    ''' Holds the state behind Group, OptionsManager, both hide flags and IsDirty; the constructor
    ''' creates it before using those property setters, which would otherwise dereference Nothing.
    ''' </summary>
    Friend helper As OptionPanelHelper

#Region " Constructors "
    Public Sub New()
        ' Parameterless form for the designer; the panel starts with no group and no manager.
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal group As OptionGroup, ByVal optionsManager As OptionsManager)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.helper = New OptionPanelHelper(Me, optionsManager)

        Me.Group = group
        Me.OptionsManager = optionsManager
    End Sub
#End Region

    ''' <summary>
    ''' Padding as the caller set it, before frame adjustment; DrawFrame recomputes from this value
    ''' so toggling the frame never stacks FontHeight twice.
    ''' </summary>
    Private _basePadding As Padding
    ''' <summary>
    ''' The getter returns the adjusted base padding, so reading and writing it back adds FontHeight
    ''' again: with the frame on and FontHeight 13, setting Top 3 reads back 16 and rewriting that
    ''' gives 29. Shadows only applies when the panel is accessed through this type.
    ''' </summary>
    Public Shadows Property Padding() As Padding
        Get
            Return MyBase.Padding
        End Get
        Set(ByVal value As Padding)
            _basePadding = value
            Me.SetAdjustedPadding(value)
        End Set
    End Property
    ''' <summary>
    ''' With the frame on, only Top grows by FontHeight to leave room for the caption; the other
    ''' sides pass through unchanged.
    ''' </summary>
    Private Sub SetAdjustedPadding(ByVal newPadding As Padding)
        If Me.DrawFrame Then
            MyBase.Padding = New Padding(newPadding.Left, newPadding.Top + Me.FontHeight, newPadding.Right, newPadding.Bottom)
        Else
            MyBase.Padding = newPadding
        End If
    End Sub

    Private _drawFrame As Boolean = False
    Public Property DrawFrame() As Boolean
        Get
            Return Me._drawFrame
        End Get
        Set(ByVal value As Boolean)
            Me._drawFrame = value
            ' Recomputing from the stored base value restores the exact original padding when the
            ' frame is turned off; Invalidate repaints so the frame appears or disappears.
            Me.SetAdjustedPadding(Me._basePadding)
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)

        ' The frame is drawn after the base background, so it sits over the background and under
        ' the child controls.
        If Me.DrawFrame Then FrameRenderer.RenderControlFrame(e.Graphics, Me, Not Me.ShowFocusCues)
    End Sub

#Region " IUICOptionPanel Members "

    Public Property Group() As OptionGroup Implements IUICOptionPanel.Group
        Get
            Return Me.helper.Group
        End Get
        Set(ByVal value As OptionGroup)
            Me.helper.Group = value
        End Set
    End Property

    Public Property OptionsManager() As OptionsManager Implements IUICOptionPanel.OptionsManager
        Get
            Return Me.helper.OptionsManager
        End Get
        Set(ByVal value As OptionsManager)
            Me.helper.OptionsManager = value
        End Set
    End Property

    Public Overridable Property HideDisabledOptions() As Boolean Implements IUICOptionPanel.HideDisabledOptions
        Get
            Return Me.helper.HideDisabledOptions
        End Get
        Set(ByVal value As Boolean)
            Me.helper.HideDisabledOptions = value
        End Set
    End Property

    Public Overridable Property HideWhenNoEnabledControls() As Boolean Implements IUICOptionPanel.HideWhenNoEnabledControls
        Get
            Return Me.helper.HideWhenNoEnabledControls
        End Get
        Set(ByVal value As Boolean)
            Me.helper.HideWhenNoEnabledControls = value
            ' Before the handle exists there is nothing to recompute; OnHandleCreated applies the
            ' flag once it does.
            If Me.IsHandleCreated Then Me.SetVisibility()
        End Set
    End Property

#End Region

#Region " IUICElement Members "

    Public Overridable ReadOnly Property IsDirty() As Boolean Implements IUICElement.IsDirty
        Get
            Return Me.helper.IsDirty
        End Get
    End Property

    ''' <summary>
    ''' Only direct children that are IUICElement are pushed, and they are pushed before the
    ''' helper's dirty tracking is reset.
    ''' </summary>
    Public Overridable Sub PushChanges() Implements IUICElement.PushChanges
        For Each c As Control In Me.Controls
            If TypeOf c Is IUICElement Then
                CType(c, IUICElement).PushChanges()
            End If
        Next

        Me.helper.ResetDirtyElements()
    End Sub

#End Region

#Region " IInternalUICOptionPanel Members "

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        Me.SetVisibility()
    End Sub

    Friend Overridable Overloads Sub AddOptions(ByVal group As OptionGroup) Implements IInternalUICOptionPanel.AddOptions

        ' This panel adds no option controls itself; it only sets the frame, which stays off
        ' unless the group explicitly asks for one.
        If group Is Nothing Then
            Me.DrawFrame = False
        Else
            If group.ShowFrameSpecified Then
                Me.DrawFrame = group.ShowFrame
            Else
                Me.DrawFrame = False
            End If
        End If

        Me.SetVisibility()
    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        ' Every added child gets an EnabledChanged subscription so the panel's own visibility
        ' follows its children.
        AddHandler e.Control.EnabledChanged, New EventHandler(AddressOf OnControlEnabledChanged)

        MyBase.OnControlAdded(e)
    End Sub
    Protected Sub OnControlEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.SetVisibility()
    End Sub

    Friend Overridable Overloads Sub RaiseDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean) Implements IInternalUICOptionPanel.RaiseDirtyChanged
        RaiseEvent IsDirtyChanged(sender, dirty)
    End Sub

    Protected Overridable Sub SetVisibility()
        ' The panel shows when at least one direct child is enabled, so an empty panel is hidden;
        ' in design mode it always shows so it can be edited.
        If Me.HideWhenNoEnabledControls AndAlso Not Me.DesignMode Then
            Dim anyEnabled As Boolean = False
            For Each c As Control In Me.Controls
                anyEnabled = anyEnabled Or c.Enabled
            Next
            Me.Visible = anyEnabled
        Else
            Me.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Enabled always mirrors the option; Visible follows it only when HideDisabledOptions is set.
    ''' </summary>
    Friend Overridable Overloads Sub OnOptionEnabledChanged(ByVal relatedControl As Control, ByVal enabled As Boolean) Implements IInternalUICOptionPanel.OnOptionEnabledChanged
        relatedControl.Enabled = enabled

        If Me.HideDisabledOptions Then
            relatedControl.Visible = enabled
        End If
    End Sub

#End Region

#Region " IXmlSerializable Members "

    Public ReadOnly Property SearchKey() As String Implements IUICElement.SearchKey
        Get
            ' Uses the group name when a group is set, otherwise the control's Name; WriteXml
            ' writes this as the "key" attribute that DeserializeControl matches on.
            If Me.Group Is Nothing Then
                Return Name
            Else
                Return Me.Group.Name
            End If
        End Get
    End Property

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        ' Attributes are read before descending into children. Each child element goes through
        ' ReadSubtree, so a child cannot read past its own element, and disposing the subtree
        ' reader leaves this reader on that element's end tag, where ReadToNextSibling can
        ' continue.
        If reader.MoveToContent = System.Xml.XmlNodeType.Element Then
            Serialization.SettingsSerializer.DeserializeAttributes(Me, reader)

            If reader.ReadToDescendant("Element") Then
                Using subtree As System.Xml.XmlReader = reader.ReadSubtree()
                    Me.DeserializeControl(Me, subtree)
                End Using
                While reader.ReadToNextSibling("Element")
                    Using subtree As System.Xml.XmlReader = reader.ReadSubtree()
                        Me.DeserializeControl(Me, subtree)
                    End Using
                End While
            End If
        End If
    End Sub

    Protected Overridable Sub DeserializeControl(ByVal parent As Control, ByVal reader As System.Xml.XmlReader)
        ' Elements without a key are skipped, as are keys that match no control or a control that
        ' is not IXmlSerializable, so stale entries in the XML are ignored silently.
        If reader.MoveToContent = System.Xml.XmlNodeType.Element AndAlso Not String.IsNullOrEmpty(reader.Item("key")) Then
            Dim c As Control = Utilities.FindControl(reader.Item("key"), parent)
            If Not c Is Nothing AndAlso TypeOf c Is System.Xml.Serialization.IXmlSerializable Then
                Using subtree As System.Xml.XmlReader = reader.ReadSubtree()
                    DirectCast(c, System.Xml.Serialization.IXmlSerializable).ReadXml(subtree)
                End Using
            End If
        End If
    End Sub

    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        writer.WriteStartElement("Element")
        writer.WriteAttributeString("key", Me.SearchKey)
        writer.WriteAttributeString("enabled", Me.Enabled.ToString)
        writer.WriteAttributeString("visible", Me.Visible.ToString)

        ' Children are written nested inside this panel's element, in Controls order, which is the
        ' order ReadXml walks them back.
        If Me.Controls.Count > 0 Then
            For Each c As Control In Me.Controls
                If TypeOf c Is System.Xml.Serialization.IXmlSerializable Then
                    CType(c, System.Xml.Serialization.IXmlSerializable).WriteXml(writer)
                End If
            Next
        End If

        writer.WriteEndElement()
    End Sub

#End Region

End Class
