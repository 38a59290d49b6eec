' Hosts option controls in a Windows Forms panel and hands group, options-manager, hide settings
' and dirty tracking to an OptionPanelHelper built in the constructor. AddOptions takes the frame
' setting from the group and then recomputes visibility. Visibility is also recomputed when the
' handle is created and whenever a child's Enabled changes, so with HideWhenNoEnabledControls on,
' the panel hides itself once no child is enabled. PushChanges forwards to IUICElement children
' and then clears the helper's dirty set. Painting can draw a four-stop vertical gradient and a
' frame, and the XML members write nested "Element" nodes and read them back by key.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports UICustomizer.ShellMgmt
Imports UICustomizer.UI.Interfaces

''' <summary>
''' A panel that's used as a base for UIC panels.
''' </summary>
<System.ComponentModel.Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(System.ComponentModel.Design.IRootDesigner))> _
<System.ComponentModel.DesignerCategory("UserControl")> _
Partial Public Class BasePanel
    Inherits System.Windows.Forms.Panel
    Implements UICustomizer.UI.Interfaces.IInternalUICOptionPanel

    ''' <summary>
    ''' Raised only from RaiseDirtyChanged, which is exposed to the helper side through
    ''' IInternalUICOptionPanel.
    ''' </summary>
    Public Event IsDirtyChanged As Interfaces.IUICElement.IsDirtyChangedEventHandler Implements Interfaces.IUICElement.IsDirtyChanged

    ''' <summary>
    ''' Holds the state behind Group, OptionsManager, HideDisabledOptions, HideWhenNoEnabledControls
    ''' and IsDirty, so it must exist before any of those properties is touched.
    ''' </summary>
    Friend helper As OptionPanelHelper

    ''' <summary>
    ''' Colours for the background gradient in OnPaintBackground; each has a property whose setter
    ''' repaints the panel.
    ''' </summary>
    Protected _gradientStart As Color = ProfessionalColors.ToolStripGradientBegin, _
              _gradientEnd As Color = ProfessionalColors.ToolStripGradientEnd, _
              _middleColor1 As Color = Color.GhostWhite, _
              _middleColor2 As Color = Color.Linen, _
              _userGradientBackground As Object

    ''' <summary>
    ''' _basePadding keeps the padding the caller asked for, so that turning DrawFrame on and off
    ''' rebuilds the applied padding from it and does not keep adding to the top.
    ''' </summary>
    Private _optionsManager As OptionsManager, _
            _drawFrame As Boolean = False, _
            _basePadding As Padding

    ''' <summary>
    ''' Designer constructor; the panel starts with no group and no options manager.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' InitializeComponent runs first, then the helper is created, and only then are Group and
    ''' OptionsManager set; both setters forward to the helper and would fail on a null helper if
    ''' the order changed.
    ''' </summary>
    Public Sub New(ByVal group As OptionGroup, ByVal optionsManager As OptionsManager)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        helper = New OptionPanelHelper(Me, optionsManager)

        Me.Group = group
        Me.OptionsManager = optionsManager
    End Sub

    ''' <summary>
    ''' Sets the padding of the panel.
    ''' </summary>
    ''' <value>The padding of the panel.</value>
    ''' <returns>The padding of the panel.</returns>
    ''' <remarks>See Also: <see cref="Control.Padding"/></remarks>
    Public Overloads Property Padding() As Padding
        Get
            ' Returns the padding actually applied, not the value last set, so with DrawFrame on
            ' the top value read back includes the extra half font height.
            Return MyBase.Padding
        End Get
        Set(ByVal value As Padding)
            _basePadding = value
            SetAdjustedPadding(value)
        End Set
    End Property

    ''' <summary>
    ''' Leaves room at the top for the frame. For example, with a FontHeight of 14 and a requested
    ''' top of 5, DrawFrame on gives a top of 5 + 7 = 12, and DrawFrame off applies the requested
    ''' padding unchanged.
    ''' </summary>
    Private Sub SetAdjustedPadding(ByVal padding As Padding)
        If DrawFrame Then
            MyBase.Padding = New Padding(padding.Left, _
                                         padding.Top + (Me.FontHeight / 2), _
                                         padding.Right, _
                                         padding.Bottom)
        Else
            MyBase.Padding = padding
        End If
    End Sub

    Public Property DrawFrame() As Boolean
        Get
            Return _drawFrame
        End Get
        Set(ByVal value As Boolean)
            ' The padding is recomputed from the stored request, and the panel is repainted so the
            ' frame is drawn or removed.
            _drawFrame = value
            SetAdjustedPadding(_basePadding)
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Group and OptionsManager are plain pass-throughs to the helper.
    ''' </summary>
    Public Property Group() As OptionGroup Implements IUICOptionPanel.Group
        Get
            Return helper.Group
        End Get
        Set(ByVal value As OptionGroup)
            helper.Group = value
        End Set
    End Property

    Public Property OptionsManager() As OptionsManager Implements IUICOptionPanel.OptionsManager
        Get
            Return helper.OptionsManager
        End Get
        Set(ByVal value As OptionsManager)
            helper.OptionsManager = value
        End Set
    End Property

    Public Overridable Property HideDisabledOptions() As Boolean Implements IUICOptionPanel.HideDisabledOptions
        Get
            Return helper.HideDisabledOptions
        End Get
        Set(ByVal value As Boolean)
            helper.HideDisabledOptions = value
        End Set
    End Property

    Public Overridable Property HideWhenNoEnabledControls() As Boolean Implements IUICOptionPanel.HideWhenNoEnabledControls
        Get
            Return helper.HideWhenNoEnabledControls
        End Get
        Set(ByVal value As Boolean)
            helper.HideWhenNoEnabledControls = value
            ' Before the handle exists, OnHandleCreated applies the visibility instead, so it is
            ' not recomputed here.
            If Me.IsHandleCreated Then SetVisibility()
        End Set
    End Property

    Public Overridable ReadOnly Property IsDirty() As Boolean Implements IUICElement.IsDirty
        Get
            Return helper.IsDirty
        End Get
    End Property

    ''' <summary>
    ''' Only direct children are visited; a nested control is reached only if its parent child
    ''' forwards the call. The helper's dirty set is cleared after the children have taken their new
    ''' baselines.
    ''' </summary>
    Public Overridable Sub PushChanges() Implements IUICElement.PushChanges
        For Each c As Control In MyBase.Controls
            If TypeOf c Is UICustomizer.UI.Interfaces.IUICElement Then
                DirectCast(c, Interfaces.IUICElement).PushChanges()
            End If
        Next
        helper.ResetDirtyElements()
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)

        SetVisibility()
    End Sub

    ''' <summary>
    ''' The frame is shown only when a group is given, its ShowFrameSpecified is true and ShowFrame
    ''' is true; every other case turns it off.
    ''' </summary>
    Friend Overridable Sub AddOptions(ByVal group As OptionGroup) Implements Interfaces.IInternalUICOptionPanel.AddOptions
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

    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        ' Each added child's enable changes re-run SetVisibility, which keeps the hide-when-empty
        ' rule current.
        AddHandler e.Control.EnabledChanged, AddressOf OnControlEnabledChanged
        MyBase.OnControlAdded(e)

    End Sub

    Protected Sub OnControlEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetVisibility()
    End Sub

    Protected Overridable Sub RaiseDirtyChanged(ByVal sender As Interfaces.IUICElement, ByVal dirty As Boolean) Implements Interfaces.IInternalUICOptionPanel.RaiseDirtyChanged

        RaiseEvent IsDirtyChanged(sender, dirty)

    End Sub

    Protected Overridable Sub SetVisibility()
        ' In the designer the panel always stays visible. Otherwise it is visible when at least
        ' one direct child is enabled. For example, with three children all disabled it hides, and
        ' with no children at all it also hides.
        If HideWhenNoEnabledControls AndAlso Not DesignMode Then
            Dim visible As Boolean = False
            For Each c As Control In MyBase.Controls
                visible = visible Or c.Enabled
            Next
            Me.Visible = visible
        Else
            Me.Visible = True
        End If
    End Sub

    Friend Overridable Sub OnOptionEnabledChanged(ByVal relatedControl As Control, ByVal enabled As Boolean) Implements IInternalUICOptionPanel.OnOptionEnabledChanged
        ' With HideDisabledOptions off, a disabled option stays on screen greyed out; with it on,
        ' it disappears and reappears with its enabled state.
        relatedControl.Enabled = enabled
        If HideDisabledOptions Then relatedControl.Visible = enabled
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The gradient is skipped for a zero-width or zero-height client area, because a gradient
        ' brush cannot be built over an empty rectangle; the default background is drawn instead.
        If UseGradientBackground AndAlso Not (Me.ClientRectangle.Width = 0 OrElse Me.ClientRectangle.Height = 0) Then
            Dim blendPoints() As Point = { _
                   New Point(0, 0), _
                   New Point(Me.ClientRectangle.Width, 0), _
                   New Point(Me.ClientRectangle.Width, Me.ClientRectangle.Height), _
                   New Point(0, Me.ClientRectangle.Height)}
            Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, GradientStart, GradientEnd, Drawing2D.LinearGradientMode.Vertical)
            Try
                ' The start colour sits at the top edge and blends into MiddleColor1 over the
                ' first 3% of the height, with the mirror image at the bottom. For a
                ' 200-pixel-tall panel, the top and bottom 6 pixels are the edge transitions.
                Dim blendPositions() As Single = {0.0F, 0.03F, 0.97F, 1.0F}
                Dim gradientColors() As Color = {GradientStart, MiddleColor1, MiddleColor2, GradientEnd}
                Dim colorBlend As New System.Drawing.Drawing2D.ColorBlend()
                colorBlend.Colors = gradientColors
                colorBlend.Positions = blendPositions
                gradientBrush.InterpolationColors = colorBlend
                e.Graphics.FillRectangle(gradientBrush, Me.ClientRectangle)
            Finally
                If Not gradientBrush Is Nothing Then gradientBrush.Dispose()
            End Try
        Else
            MyBase.OnPaintBackground(e)
        End If

        ' The frame is painted after either background so that it sits on top of it.
        If DrawFrame Then
            FrameRenderer.RenderControlFrame(e.Graphics, Me, Not Me.ShowFocusCues)
        End If
    End Sub

    <DefaultValue(False)> _
    Public Property UseGradientBackground() As Boolean
        Get
            Return _userGradientBackground
        End Get
        Set(ByVal value As Boolean)
            _userGradientBackground = value
            ' ResizeRedraw is turned on with the gradient so that the whole background is
            ' repainted at every size instead of only the newly exposed strip.
            Me.ResizeRedraw = value
            Invalidate()
        End Set
    End Property

    Public Property GradientStart() As Color
        Get
            Return _gradientStart
        End Get
        Set(ByVal value As Color)
            _gradientStart = value
            Invalidate()
        End Set
    End Property
    Public Property GradientEnd() As Color
        Get
            Return _gradientEnd
        End Get
        Set(ByVal value As Color)
            _gradientEnd = value
            Invalidate()
        End Set
    End Property
    Public Property MiddleColor1() As Color
        Get
            Return _middleColor1
        End Get
        Set(ByVal value As Color)
            _middleColor1 = value
            Invalidate()
        End Set
    End Property
    Public Property MiddleColor2() As Color
        Get
            Return _middleColor2
        End Get
        Set(ByVal value As Color)
            _middleColor2 = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Serves as the "key" attribute in WriteXml and is what DeserializeControl looks controls up
    ''' by: the group's name when there is a group, otherwise the control's Name.
    ''' </summary>
    Public Overridable ReadOnly Property SearchKey() As String Implements IUICElement.SearchKey
        Get
            If Group Is Nothing Then
                Return Me.Name
            Else
                Return Group.Name
            End If
        End Get
    End Property

#Region "IXmlSerializable"

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

        ' Copies the current element's attributes onto this panel. It then finds the first
        ' descendant "Element" and walks that element's siblings, handing each one to
        ' DeserializeControl as its own subtree so that one child cannot read past its element.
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
        ' Elements with no "key" are ignored, and so are elements whose key finds no control under
        ' the parent or finds one that is not IXmlSerializable.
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
        ' The Boolean values are written with their string forms, and each direct IXmlSerializable
        ' child writes its own nested "Element" before this element is closed.
        writer.WriteStartElement("Element")
        writer.WriteAttributeString("key", SearchKey)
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
