Imports UICustomizer.ShellMgmt

Namespace Interfaces

    ''' <summary>
    ''' Defines members for an UICustomizer option panel element.
    ''' UIC element should implement this interface.
    ''' </summary>
    Public Interface IUICOptionPanel
        Inherits IUICElement


        ''' <summary>
        ''' Gets or sets whether the panel should be invisible if all
        ''' its associated controls are invisible.
        ''' </summary>
        Property HideWhenNoEnabledControls() As Boolean

        ''' <summary>
        ''' Gets or sets whether the panel should hide controls that correspond
        ''' to disabled options.
        ''' </summary>
        Property HideDisabledOptions() As Boolean

        ''' <summary>
        ''' Gets or sets the related option group.
        ''' </summary>
        Property Group() As OptionGroup

        ''' <summary>
        ''' Gets or sets the related options manager.
        ''' </summary>
        Property OptionsManager() As OptionsManager

    End Interface
End Namespace
