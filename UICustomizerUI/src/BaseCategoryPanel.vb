' Hosts the option controls for one OptionCategory and tracks, saves and restores their state.
' Child controls that implement IUICElement report changes through IsDirtyChanged. The panel keeps
' the set of dirty children and re-raises its own IsDirtyChanged. PushChanges walks the control
' tree to commit every element and then clears that set. WriteXml and ReadXml turn the control
' tree into nested Element nodes under a Category node and back, matching nodes to controls by key
' and handing off to any control that serializes itself. The background can optionally be painted
' as a four-stop vertical gradient.
Imports UICustomizer.ShellMgmt
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Reflection
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports UICustomizer.Diagnostics
Imports UICustomizer.UI.Interfaces
Imports UICustomizer.UI.Serialization


''' <summary>
''' This is a basic panel that can be used by the The Options Manager window. Panel expose one Category 
''' and should contain UI to set options for this category.
''' </summary>
''' <remarks></remarks>
<Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(IRootDesigner))> _
<DesignerCategory("UserControl")> _
Public Class BaseCategoryPanel
    Inherits Panel
    Implements ICategoryPanel, IXmlSerializable


    Public Sub New()
        InitializeComponent()
        ' ResizeRedraw repaints the whole panel on resize, so the gradient stretches to the new
        ' size instead of only filling newly exposed strips. Double buffering avoids flicker while
        ' it is refilled.
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)

    End Sub

    ''' <summary>
    ''' Category and manager are set while loading is raised, so neither property setter rebuilds
    ''' the groups. AddGroups then runs once, with both values in place.
    ''' </summary>
    Public Overridable Sub Load(ByVal category As OptionCategory, ByVal optionsManager As OptionsManager)
        loading = True
        Me.Category = category
        Me.OptionsManager = optionsManager
        AddGroups(category)
        loading = False
    End Sub

    Public Event IsDirtyChanged As IUICElement.IsDirtyChangedEventHandler Implements IUICElement.IsDirtyChanged


    Protected _gradientStart As Color = ProfessionalColors.ToolStripGradientBegin
    Protected _gradientEnd As Color = ProfessionalColors.ToolStripGradientEnd
    Protected _middleColor1 As Color = Color.GhostWhite
    Protected _middleColor2 As Color = Color.Linen
    ''' <summary>
    ''' Held as Object, so it is Nothing until UseGradientBackground is first set, and CBool turns
    ''' Nothing into False.
    ''' </summary>
    Protected _userGradientBackground As Object
    Protected _category As OptionCategory

    Protected serialParent As Control
    Protected serialParents As New Stack(Of Control) 'list of parents for current control
    ''' <summary>
    ''' Elements whose state differs from their last pushed value. Each appears at most once, and
    ''' IsDirty is true while any remain.
    ''' </summary>
    Protected dirtyElements As New List(Of IUICElement)
    Protected _optionsManager As OptionsManager
    ''' <summary>
    ''' True only inside Load, where it stops the Category and OptionsManager setters from each
    ''' calling AddGroups.
    ''' </summary>
    Protected loading As Boolean

    Public Property Category() As OptionCategory Implements ICategoryPanel.Category
        Get
            Return _category
        End Get
        Set(ByVal value As OptionCategory)
            ' Assigning the same instance does nothing, so groups are rebuilt only when the
            ' category actually changes.
            If Not value Is _category Then
                _category = value
                If Not loading Then
                    AddGroups(value)
                End If
            End If
        End Set
    End Property

    Public Property OptionsManager() As OptionsManager
        Get
            Return _optionsManager
        End Get
        Set(ByVal value As OptionsManager)
            If Not value Is _optionsManager Then
                _optionsManager = value
                If Not loading Then
                    AddGroups(Me.Category)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property SearchKey() As String Implements IUICElement.SearchKey
        Get
            If Category Is Nothing Then
                Return String.Empty
            End If

            Return Category.Name
        End Get
    End Property

    ''' <summary>
    ''' The base version only resets dirty tracking and reports the panel clean. Outside Load it is
    ''' also reached from both property setters.
    ''' </summary>
    Protected Overridable Sub AddGroups(ByVal category As OptionCategory)
        dirtyElements.Clear()
        RaiseEvent IsDirtyChanged(Me, False)
    End Sub

    Public Overridable ReadOnly Property IsDirty() As Boolean Implements IUICElement.IsDirty
        Get
            Return dirtyElements.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Example: two check boxes turn dirty, so the list holds two. When one is reverted it is
    ''' removed, one remains, and the panel still reports dirty.
    ''' </summary>
    Protected Overridable Sub Child_IsDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean)
        If dirty Then
            AddDirtyElement(sender)
        Else
            RemoveDirtyElement(sender)
        End If
        RaiseEvent IsDirtyChanged(Me, Me.IsDirty)
    End Sub
    Private Sub AddDirtyElement(ByVal element As IUICElement)
        ' A duplicate dirty report is ignored, so one element is never counted twice.
        If Not element Is Nothing AndAlso Not dirtyElements.Contains(element) Then
            dirtyElements.Add(element)
        End If
    End Sub
    Private Sub RemoveDirtyElement(ByVal element As IUICElement)
        If dirtyElements.Contains(element) Then
            dirtyElements.Remove(element)
        End If
    End Sub
    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        ' Only controls added directly to this panel are subscribed, so an element nested inside a
        ' plain container does not feed the dirty list.
        If TypeOf e.Control Is IUICElement Then
            With DirectCast(e.Control, IUICElement)
                AddHandler .IsDirtyChanged, AddressOf Child_IsDirtyChanged
            End With
        End If
        MyBase.OnControlAdded(e)
    End Sub
    Public Overridable Sub PushChanges() Implements IUICElement.PushChanges
        For Each c As Control In Me.Controls
            InternalPushChanges(c)
        Next
        ' Every element has now taken its current state as its baseline, so the list is emptied
        ' and a single clean notification is raised for the panel.
        dirtyElements.Clear()
        RaiseEvent IsDirtyChanged(Me, False)
    End Sub
    Private Sub InternalPushChanges(ByVal c As Control)
        ' Recurses through plain containers but stops at each IUICElement, which is left to push
        ' its own children.
        If TypeOf c Is IUICElement Then
            With DirectCast(c, IUICElement)
                .PushChanges()
            End With
        Else
            For Each child As Control In c.Controls
                InternalPushChanges(child)
            Next
        End If
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' A zero width or height is skipped because a LinearGradientBrush cannot be built on an
        ' empty rectangle.
        If Me.UseGradientBackground AndAlso Me.ClientRectangle.Width <> 0 AndAlso Me.ClientRectangle.Height <> 0 Then
            Dim p() As Point = New Point() {New Point(0, 0), _
            New Point(Me.ClientRectangle.Width, 0), _
            New Point(Me.ClientRectangle.Width, Me.ClientRectangle.Height), _
            New Point(0, Me.ClientRectangle.Height)}


            Using gp As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
                                    GradientStart, _
                                    GradientEnd, Drawing2D.LinearGradientMode.Vertical)
                ' The stops put MiddleColor1 at 3% and MiddleColor2 at 97% of the height. For a
                ' 200-pixel panel, the start color fades into MiddleColor1 over the top 6 pixels,
                ' the middle blend spans pixels 6 to 194, and the last 6 pixels fade into the end
                ' color.
                Dim pos() As Single = New [Single]() {0F, 0.03F, 0.97F, 1.0F}
                Dim colors() As Color = {GradientStart, MiddleColor1, MiddleColor2, GradientEnd}

                Dim cb As New Drawing2D.ColorBlend
                cb.Colors = colors
                cb.Positions = pos
                gp.InterpolationColors = cb

                e.Graphics.FillRectangle(gp, Me.ClientRectangle)
            End Using


        Else
            MyBase.OnPaintBackground(e)
        End If
    End Sub

    <DefaultValue(False)> _
    Public Property UseGradientBackground() As Boolean
        Set(ByVal Value As Boolean)
            _userGradientBackground = Value
            ' Invalidate forces a repaint so the change shows at once; each color setter below
            ' does the same.
            Me.Invalidate()
        End Set
        Get
            Return CBool(_userGradientBackground)
        End Get
    End Property

    Public Property GradientStart() As Color
        Get
            Return _gradientStart
        End Get
        Set(ByVal Value As Color)
            _gradientStart = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property GradientEnd() As Color
        Get
            Return _gradientEnd
        End Get
        Set(ByVal Value As Color)
            _gradientEnd = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property MiddleColor1() As Color
        Get
            Return _middleColor1
        End Get
        Set(ByVal Value As Color)
            _middleColor1 = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property MiddleColor2() As Color
        Get
            Return _middleColor2
        End Get
        Set(ByVal Value As Color)
            _middleColor2 = Value
            Me.Invalidate()
        End Set
    End Property

#Region "I XmlSerializable Members"

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        Dim wasVisible As Boolean = Me.Visible
        ' A WinForms child reports Visible as False while its parent is hidden. The panel is
        ' therefore shown during writing, so each child's visible attribute reflects its own
        ' setting. The earlier state is restored at the end.
        Me.Visible = True
        writer.WriteStartElement("Category")
        ' Category must be set before writing, since its name is read here without a check.
        writer.WriteAttributeString("name", Me.Category.Name)
        For Each c As Control In Me.Controls
            SerializeControl(c, writer)
        Next
        writer.WriteEndElement()
        Me.Visible = wasVisible
    End Sub
    Protected Overridable Sub SerializeControl(ByVal c As Control, _
                    ByVal writer As XmlWriter)
        Dim elementOpen As Boolean = False
        Try
            ' Elements serialize themselves. Another control is written only when it has a name
            ' and Utilities.HasUICDescendant is true for it; otherwise nothing is written for it
            ' or its children.
            If TypeOf c Is IUICElement Then
                DirectCast(c, IUICElement).WriteXml(writer)
            ElseIf Utilities.HasUICDescendant(c) AndAlso Not String.IsNullOrEmpty(c.Name) Then
                'create a new element
                writer.WriteStartElement("Element")
                elementOpen = True
                'add key attr
                writer.WriteAttributeString("key", c.Name)
                'add visible and enabled attributes
                writer.WriteAttributeString("visible", CType(c.Visible, String))
                ' Booleans convert to the strings True or False.
                writer.WriteAttributeString("enabled", CType(c.Enabled, String))
                'check for 'value' or 'text' property
                Dim prop As Object = Utilities.GetProperty(c, "value")
                ' The control gets a value attribute when Utilities.GetProperty returns something
                ' for value; otherwise its Text is stored.
                If prop Is Nothing Then
                    writer.WriteAttributeString("text", c.Text)
                Else
                    writer.WriteAttributeString("value", prop.ToString)
                End If
                'check for 'checked' property
                prop = Utilities.GetProperty(c, "checked")
                If Not prop Is Nothing Then
                    writer.WriteAttributeString("checked", prop.ToString)
                End If
                'serialize children
                If c.HasChildren Then
                    For Each child As Control In c.Controls
                        SerializeControl(child, writer)
                    Next
                End If

                writer.WriteEndElement() 'element 
            End If

        Catch e As Exception
            ' Errors are reported and swallowed so one failing control does not stop the other
            ' siblings from being written; its element is closed so they are not nested in it.
            If elementOpen Then writer.WriteEndElement()
            ' The control and category names are wrapped around the original exception before it
            ' is reported.
            TraceService.HandleException(New Exception("Error serializing control " & _
                            c.Name & " for category " & Me.Category.Name, e), DirectCast(MethodBase.GetCurrentMethod, MethodInfo), True)
        End Try
    End Sub

    Public Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        'this is a violation of a good architecture
        'only the derived classes should make their controls visible when reading the values from file
        'because when the panel loads it loads that panel as hidden
        'our best option is to assume that all children in a panel are in a group
        'and handle the group stuff in LoadElements
        'so if loading settings that include groups, this method should be overriden
        Dim wasVisible As Boolean = Me.Visible
        Me.Visible = True
        If reader.MoveToContent() = XmlNodeType.Element Then
            ' Attributes of the Category node are applied to the panel itself before its child
            ' Element nodes are read.
            SettingsSerializer.DeserializeAttributes(Me, reader)
            ' Each child is read through ReadSubtree, so DeserializeControl cannot run past its
            ' element. Closing the subtree leaves the outer reader on that element's end tag, from
            ' which ReadToNextSibling moves on to the next one.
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
        End If
        Me.Visible = wasVisible
    End Sub

    Protected Overridable Sub DeserializeControl(ByVal parent As Control, ByVal reader As XmlReader)
        'checks to see if we are on Element node and the element has a key attr    
        If Not reader.MoveToContent() = XmlNodeType.Element OrElse _
            String.IsNullOrEmpty(reader("key")) Then
            ' An element lacking a key cannot be matched to a control and is skipped along with
            ' all its children.
            Exit Sub
        End If
        'search in tree for control
        'check for ICustomizable interface

        Dim c As Control = Utilities.FindControl(reader("key"), parent)
        ' A key not found under parent drops the element and its whole subtree.
        If c Is Nothing Then
            Exit Sub
        ElseIf TypeOf c Is IXmlSerializable Then
            Using subtree As XmlReader = reader.ReadSubtree
                DirectCast(c, IXmlSerializable).ReadXml(subtree)
            End Using
        Else
            'everything else should get serialized
            'handle attributes
            SettingsSerializer.DeserializeAttributes(c, reader)
            'handle children recursive
            If reader.ReadToDescendant("Element") Then
                Using subtree As XmlReader = reader.ReadSubtree
                    DeserializeControl(c, subtree)
                End Using
                While reader.ReadToNextSibling("Element")
                    Using subtree As XmlReader = reader.ReadSubtree
                        DeserializeControl(c, subtree)
                    End Using
                End While
            End If
        End If
    End Sub
#End Region


End Class
