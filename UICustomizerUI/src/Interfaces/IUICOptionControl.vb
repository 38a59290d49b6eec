Imports UICustomizer.ShellMgmt


Namespace Interfaces

    ''' <summary>
    ''' Defines members for an UICustomizer option control element.
    ''' UIC element should implement this interface.
    ''' </summary>
    Public Interface IUICOptionControl
        Inherits IUICElement

        ''' <summary>
        ''' The option that this control is bound to.
        ''' </summary>
        Property UICOptionElement() As [Option]

    End Interface

End Namespace
