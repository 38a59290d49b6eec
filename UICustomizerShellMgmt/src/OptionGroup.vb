' Represents one group of options from configuration. It bundles the group's options with the
' field, value-edit, window, animation and condition collections built from the same cfgGroup. The
' constructor creates each collection from its part of the definition, and Destroy tears them all
' down together. Name and UniqueSelection read the definition live and fall back to "" and True
' once Destroy has cleared it. ExtraInfo and ShowFrame are copies that can be changed without
' touching the configuration.
Imports UICustomizer.Common
Imports UICustomizer.Configuration

Public Class OptionGroup

    Private _options As OptionCollection
    Private _fieldSets As FieldSetCollection
    Private _fieldDefinitions As FieldDefinitionCollection
    Private _valueEdits As ValueEdits
    Private _windowSets As WindowSetCollection
    Private _animationSets As AnimationSetCollection
    Private _conditionSets As ConditionSetCollection
    Private _configDefinition As cfgGroup
    Private _parentCategory As OptionCategory
    Private _extraInfo As String
    Private _showFrame As Boolean
    Private _showFrameSpecified As Boolean

    Public Sub New(ByVal parentCategory As OptionCategory, ByVal configDefinition As cfgGroup)
        Me._parentCategory = parentCategory
        Me._extraInfo = configDefinition.ExtraInfo
        Me._fieldDefinitions = New FieldDefinitionCollection(configDefinition.FieldDefinitions)
        Me._fieldSets = New FieldSetCollection(configDefinition.FieldSets)
        ' ValueEdits receives this group as its parent before the remaining collections are
        ' assigned.
        Me._valueEdits = New ValueEdits(Me, configDefinition.ValueEdits)
        Me._windowSets = New WindowSetCollection(configDefinition.WindowSets)
        Me._animationSets = New AnimationSetCollection(configDefinition.AnimationSets)
        Me._conditionSets = New ConditionSetCollection(configDefinition.ConditionSets)
        Me._showFrame = configDefinition.ShowFrame
        ' Read once from the definition and never changed afterwards, so setting ShowFrame does
        ' not mark it as specified.
        Me._showFrameSpecified = configDefinition.ShowFrameSpecified
        Me._configDefinition = configDefinition
        ' Options are built last, after every other member is set, because OptionCollection and
        ' its load choices are handed this group while it is still being constructed.
        Me._options = New OptionCollection(Me, configDefinition.Options)

    End Sub
    Friend Sub Destroy()
        ' Each child is destroyed before the back references are cleared.
        Me._options.Destroy()
        Me._valueEdits.Destroy()
        Me._conditionSets.Destroy()
        Me._windowSets.Destroy()
        Me._animationSets.Destroy()
        Me._fieldSets.Destroy()
        Me._fieldDefinitions.Destroy()

        ' After this, Name returns "" and UniqueSelection returns True. LabelText throws, because
        ' it reads the definition without a null check.
        Me._parentCategory = Nothing
        Me._configDefinition = Nothing

    End Sub
    Public ReadOnly Property Parent() As OptionCategory
        Get
            Return Me._parentCategory
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            If _configDefinition Is Nothing Then
                Return ""
            Else
                Return _configDefinition.Name
            End If
        End Get
    End Property

    Public Property ShowFrame() As Boolean
        Get
            Return _showFrame
        End Get
        Set(ByVal value As Boolean)
            _showFrame = value
        End Set
    End Property
    Public ReadOnly Property ShowFrameSpecified() As Boolean
        Get
            Return _showFrameSpecified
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
    Public ReadOnly Property UniqueSelection() As Boolean
        Get
            If _configDefinition Is Nothing Then
                Return True
            End If
            ' Reads the configuration on every call, unlike OptionCollection.UniqueSelection,
            ' which holds the value copied when the options were built.
            Return _configDefinition.Options.Unique
        End Get
    End Property
    Public ReadOnly Property Options() As OptionCollection
        Get
            Return _options
        End Get
    End Property
    Public ReadOnly Property FieldSets() As FieldSetCollection
        Get
            Return _fieldSets
        End Get
    End Property
    Public ReadOnly Property FieldDefinitions() As FieldDefinitionCollection
        Get
            Return _fieldDefinitions
        End Get
    End Property
    Public ReadOnly Property ValueEdits() As ValueEdits
        Get
            Return Me._valueEdits
        End Get
    End Property

    Public ReadOnly Property WindowSets() As WindowSetCollection
        Get
            Return _windowSets
        End Get
    End Property
    Public ReadOnly Property AnimationSets() As AnimationSetCollection
        Get
            Return _animationSets
        End Get
    End Property
    Public ReadOnly Property ConditionSets() As ConditionSetCollection
        Get
            Return _conditionSets
        End Get
    End Property
    Public ReadOnly Property LabelText() As String
        Get
            ' The raw label from configuration is passed through
            ' OptionsManager.ParseAcceleratorKey on every read.
            Return OptionsManager.ParseAcceleratorKey(_configDefinition.LabelText)
        End Get
    End Property

End Class
