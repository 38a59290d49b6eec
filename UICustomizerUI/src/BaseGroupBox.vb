' A Panel-based option panel that builds its own option controls from an OptionGroup, one
' BaseCheckBox or BaseRadioButton per option depending on ControlType, and stacks them vertically
' in OnLayout. Like the flow-layout panel, it hands its group, options manager, dirty state and
' hide settings to an OptionPanelHelper, adjusts its padding for a frame caption and serializes to
' nested "Element" XML. The difference is that the frame defaults to on. Setting ControlType
' rebuilds the option controls from the current Group at once, so a Group set afterwards is not
' reflected until AddOptions runs again. Visibility is recomputed when the handle is created,
' after each rebuild and whenever a child's Enabled changes.
Option Strict On
Option Explicit On
Option Infer Off

Imports UICustomizer.ShellMgmt
Imports UICustomizer.UI.Interfaces
Imports System.ComponentModel
Imports System.ComponentModel.Design


<DesignerCategory("UserControl")> _
<Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(IRootDesigner))> _
Partial Public Class BaseGroupBox
    Inherits Panel
    Implements IUICOptionPanel, IInternalUICOptionPanel

    ''' <summary>
    ''' Raised only through RaiseDirtyChanged, which surfaces dirty notifications as this panel's
    ''' event.
    ''' </summary>
    Event IsDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean) Implements IUICElement.IsDirtyChanged

    ''' <summary>
    ''' Created in the constructor before the Group and OptionsManager setters run, because those
    ''' setters dereference it.
    ''' </summary>
    Friend helper As OptionPanelHelper

#Region " Constructors "
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal group As OptionGroup, ByVal optionsManager As OptionsManager)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.helper = New OptionPanelHelper(Me, optionsManager)

        ' Painting goes through an off-screen buffer, so the frame drawn in OnPaintBackground and
        ' the children are shown in one step.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.Group = group
        Me.OptionsManager = optionsManager
    End Sub
#End Region

    ''' <summary>
    ''' Padding as set, kept so frame toggles recompute from the unadjusted value.
    ''' </summary>
    Private _basePadding As Padding
    Public Shadows Property Padding() As Padding
        Get
            Return MyBase.Padding
        End Get
        Set(ByVal value As Padding)
            ' The getter returns the adjusted base padding, so with the frame on and FontHeight
            ' 13, setting Top 3 reads back as 16.
            _basePadding = value
            Me.SetAdjustedPadding(value)
        End Set
    End Property
    Private Sub SetAdjustedPadding(ByVal newPadding As Padding)
        If Me.DrawFrame Then
            MyBase.Padding = New Padding(newPadding.Left, newPadding.Top + Me.FontHeight, newPadding.Right, newPadding.Bottom)
        Else
            MyBase.Padding = newPadding
        End If
    End Sub

    ''' <summary>
    ''' Defaults to a frame, unlike the flow-layout panel; AddOptions also falls back to True.
    ''' </summary>
    Private _drawFrame As Boolean = True
    Public Property DrawFrame() As Boolean
        Get
            Return Me._drawFrame
        End Get
        Set(value As Boolean)
            Me._drawFrame = value
            Me.SetAdjustedPadding(Me._basePadding)
            Me.Invalidate()
        End Set
    End Property

    Private _controlType As Type
    ''' <summary>
    ''' Only exactly GetType(CheckBox) yields checkboxes; any other value, including Nothing or a
    ''' CheckBox subclass, yields radio buttons. Each set triggers a full rebuild.
    ''' </summary>
    Public Property ControlType() As Type
        Get
            Return Me._controlType
        End Get
        Set(value As Type)
            Me._controlType = value
            Me.AddOptions(Me.Group)
        End Set
    End Property

    ''' <summary>
    ''' Widened to fit the caption when a framed panel has text: a caption measuring 87.3 wide ceils
    ''' to 88, plus 16 gives 104, and a base minimum width of 120 stays 120 because of Math.Max.
    ''' Height is never changed.
    ''' </summary>
    Public Overrides Property MinimumSize() As System.Drawing.Size
        Get
            Dim minSize As System.Drawing.Size = MyBase.MinimumSize
            If Me.DrawFrame AndAlso Not String.IsNullOrEmpty(Me.Text) Then
                Using g As System.Drawing.Graphics = Me.CreateGraphics()
                    minSize.Width = Math.Max(minSize.Width, System.Drawing.Size.Ceiling(g.MeasureString(Me.Text, Me.Font)).Width + 16)
                End Using
            End If
            Return minSize
        End Get
        Set(ByVal value As System.Drawing.Size)
            MyBase.MinimumSize = value
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)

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
            If Me.IsHandleCreated Then Me.SetVisibility()
        End Set
    End Property

#End Region

#Region " IUICElement Members "

    Public ReadOnly Property IsDirty() As Boolean Implements IUICElement.IsDirty
        Get
            Return Me.helper.IsDirty
        End Get
    End Property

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

        ' Clearing first makes a rebuild replace the old option controls instead of appending to
        ' them; the old ones are disposed.
        Dim oldControls As Control() = Me.Controls.Cast(Of Control).ToArray
        Me.Controls.Clear()
        ' Disposal happens after Clear, over the snapshot array, so the Controls collection is not
        ' modified while it is being enumerated.
        For Each c As Control In oldControls
            c.Dispose()
        Next

        If group Is Nothing Then
            ' With no group the panel is framed and empty, and the SetVisibility call below hides
            ' it when HideWhenNoEnabledControls is set.
            Me.DrawFrame = True
        Else
            If group.ShowFrameSpecified Then
                Me.DrawFrame = group.ShowFrame
            Else
                Me.DrawFrame = True
            End If
            ' Options become controls in the group's order, which is also the top-to-bottom order
            ' OnLayout uses.
            For Each o As [Option] In group.Options
                Dim c As Control
                If Me.ControlType Is GetType(CheckBox) Then
                    c = New BaseCheckBox(o)
                Else
                    c = New BaseRadioButton(o)
                End If
                c.AutoSize = True
                c.Text = o.LabelText
                c.Enabled = o.Enabled
                ' Applies the hide rule at creation; OnOptionEnabledChanged applies it to later
                ' Enabled changes.
                If Me.HideDisabledOptions Then c.Visible = c.Enabled
                ' c is typed as Control, so Checked is set by name through Utilities rather than
                ' through a typed call.
                Utilities.SetProperty(c, "Checked", o.Selected)
                ' Adding the control runs OnControlAdded, which subscribes to its EnabledChanged.
                Me.Controls.Add(c)
            Next
        End If

        Me.SetVisibility()
    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        ' Visible children are stacked from Padding.Top, which includes FontHeight when framed,
        ' and hidden ones take no space. For example, with Padding.Top 16, a child with preferred
        ' height 17 and bottom margin 3 puts the next child at 36. Margin.Top is not added.
        Dim pos As Integer = Me.Padding.Top

        For Each c As Control In Me.Controls
            If c.Visible Then
                c.Top = pos
                c.Left = Me.Padding.Left + c.Margin.Left
                pos += c.PreferredSize.Height + c.Margin.Bottom
            End If
        Next

        ' The base layout runs after the positions are set.
        MyBase.OnLayout(levent)
    End Sub
    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        AddHandler e.Control.EnabledChanged, New EventHandler(AddressOf OnControlEnabledChanged)

        MyBase.OnControlAdded(e)
    End Sub
    Protected Sub OnControlEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.SetVisibility()
    End Sub

    Protected Overridable Overloads Sub RaiseDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean) Implements IInternalUICOptionPanel.RaiseDirtyChanged
        RaiseEvent IsDirtyChanged(sender, dirty)
    End Sub

    Protected Overridable Sub SetVisibility()
        If Me.HideWhenNoEnabledControls AndAlso Not Me.DesignMode Then
            ' Layout is suspended while visibility changes and resumed without forcing an
            ' immediate layout pass.
            Me.SuspendLayout()
            Dim anyEnabled As Boolean = False
            For Each c As Control In Me.Controls
                anyEnabled = anyEnabled Or c.Enabled
            Next
            ' An empty panel, or one with only disabled options, is hidden.
            Me.Visible = anyEnabled
            Me.ResumeLayout(False)
        Else
            Me.Visible = True
        End If
    End Sub

    Friend Overridable Overloads Sub OnOptionEnabledChanged(ByVal relatedControl As Control, ByVal enabled As Boolean) Implements IInternalUICOptionPanel.OnOptionEnabledChanged
        ' Enabled always mirrors the option; Visible follows it only when HideDisabledOptions is
        ' set.
        relatedControl.Enabled = enabled

        If Me.HideDisabledOptions Then relatedControl.Visible = enabled
    End Sub

#End Region

#Region " IXmlSerializable Members "

    ''' <summary>
    ''' Falls back to the control's Name when there is no group; written as the "key" attribute and
    ''' matched during ReadXml.
    ''' </summary>
    Public ReadOnly Property SearchKey() As String Implements IUICElement.SearchKey
        Get
            If Group Is Nothing Then
                Return Me.Name
            Else
                Return Group.Name
            End If
        End Get
    End Property

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        ' Attributes first, then each child "Element" through its own subtree reader, whose
        ' disposal positions this reader for ReadToNextSibling.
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
        ' Keyless elements, unknown keys and controls that are not IXmlSerializable are skipped
        ' without error.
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

        ' The generated option controls are written nested in Controls order, but only if they
        ' implement IXmlSerializable.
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
