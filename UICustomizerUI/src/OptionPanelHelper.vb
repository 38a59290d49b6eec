Imports UICustomizer.ShellMgmt
Imports UICustomizer.UI.Interfaces

''' <summary>
''' Holds what the option panels leave to it: their group, options manager and hide flags, the
''' dirty state of their IUICElement children, which it reports through the panel's
''' RaiseDirtyChanged, and the EnabledChanged of their option controls' options, which it hands to
''' the panel's OnOptionEnabledChanged. Setting Group hands the group to the panel's AddOptions.
''' </summary>
Friend Class OptionPanelHelper

    ''' <summary>
    ''' The same object serves as the callback target and, once cast in the constructor, as the
    ''' Control whose children are watched.
    ''' </summary>
    Private ReadOnly _panel As IInternalUICOptionPanel
    Private _group As OptionGroup
    Private _optionsManager As OptionsManager
    Private _hideDisabledOptions As Boolean
    Private _hideWhenNoEnabledControls As Boolean
    ''' <summary>
    ''' Each dirty child appears at most once, and IsDirty is true exactly while this list is
    ''' non-empty.
    ''' </summary>
    Private ReadOnly dirtyElements As New List(Of IUICElement)
    ''' <summary>
    ''' For each hooked option control, this keeps the Option whose EnabledChanged was hooked and
    ''' the exact delegate added, so RemoveChildHandlers detaches that same delegate.
    ''' </summary>
    Private ReadOnly optionHandlers As New Dictionary(Of Control, KeyValuePair(Of [Option], [Option].EnabledChangedEventHandler))

    Public Sub New(ByVal panel As IInternalUICOptionPanel, ByVal optionsManager As OptionsManager)
        _panel = panel
        _optionsManager = optionsManager
        ' DirectCast throws InvalidCastException when the panel is not a Control.
        Dim container As Control = DirectCast(panel, Control)
        ' Children already present are hooked here, later ones through ControlAdded, and removed
        ' ones are unhooked through ControlRemoved; only direct children are watched.
        For Each child As Control In container.Controls
            AddChildHandlers(child)
        Next
        AddHandler container.ControlAdded, Sub(sender, e) AddChildHandlers(e.Control)
        AddHandler container.ControlRemoved, Sub(sender, e) RemoveChildHandlers(e.Control)
    End Sub

    Public Property Group() As OptionGroup
        Get
            Return _group
        End Get
        Set(ByVal value As OptionGroup)
            _group = value
            ' AddOptions runs on every set, including a repeat of the same group or Nothing.
            _panel.AddOptions(value)
        End Set
    End Property

    Public Property OptionsManager() As OptionsManager
        Get
            Return _optionsManager
        End Get
        Set(ByVal value As OptionsManager)
            _optionsManager = value
        End Set
    End Property

    Public Property HideDisabledOptions() As Boolean
        Get
            Return _hideDisabledOptions
        End Get
        Set(ByVal value As Boolean)
            _hideDisabledOptions = value
        End Set
    End Property

    Public Property HideWhenNoEnabledControls() As Boolean
        Get
            Return _hideWhenNoEnabledControls
        End Get
        Set(ByVal value As Boolean)
            _hideWhenNoEnabledControls = value
        End Set
    End Property

    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return dirtyElements.Count > 0
        End Get
    End Property

    ''' <summary>Forgets the dirty children, after the panel pushed their changes.</summary>
    Public Sub ResetDirtyElements()
        ' Only the list is cleared; no dirty event is raised here.
        dirtyElements.Clear()
    End Sub

    Private Sub AddChildHandlers(ByVal child As Control)
        If TypeOf child Is IUICElement Then
            AddHandler DirectCast(child, IUICElement).IsDirtyChanged, AddressOf Child_IsDirtyChanged
        End If
        Dim optionControl As IUICOptionControl = TryCast(child, IUICOptionControl)
        ' A control is hooked only if its UICOptionElement is not Nothing, and the ContainsKey
        ' check keeps a re-added control from getting a second EnabledChanged handler.
        If optionControl IsNot Nothing AndAlso optionControl.UICOptionElement IsNot Nothing AndAlso Not optionHandlers.ContainsKey(child) Then
            ' The lambda captures child, so the panel learns which control's option changed.
            Dim handler As [Option].EnabledChangedEventHandler = Sub(sender, enabled) _panel.OnOptionEnabledChanged(child, enabled)
            AddHandler optionControl.UICOptionElement.EnabledChanged, handler
            optionHandlers.Add(child, New KeyValuePair(Of [Option], [Option].EnabledChangedEventHandler)(optionControl.UICOptionElement, handler))
        End If
    End Sub

    Private Sub RemoveChildHandlers(ByVal child As Control)
        If TypeOf child Is IUICElement Then
            Dim element As IUICElement = DirectCast(child, IUICElement)
            RemoveHandler element.IsDirtyChanged, AddressOf Child_IsDirtyChanged
            ' A removed child that was dirty is reported clean, so it leaves the list and the
            ' panel's listeners are told.
            If dirtyElements.Contains(element) Then Child_IsDirtyChanged(element, False)
        End If
        If optionHandlers.ContainsKey(child) Then
            RemoveHandler optionHandlers(child).Key.EnabledChanged, optionHandlers(child).Value
            optionHandlers.Remove(child)
        End If
    End Sub

    ''' <summary>Every change of a child is reported with the panel's own dirty state.</summary>
    Private Sub Child_IsDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean)
        If dirty Then
            ' A repeated dirty report adds nothing, and a clean report from a child not in the
            ' list removes nothing, yet both still raise the panel's event below.
            If Not dirtyElements.Contains(sender) Then dirtyElements.Add(sender)
        Else
            dirtyElements.Remove(sender)
        End If
        _panel.RaiseDirtyChanged(_panel, _panel.IsDirty)
    End Sub

End Class
