' A UIC element exposing a readable and settable OptionCategory.
Imports UICustomizer.ShellMgmt

Namespace Interfaces

    Public Interface ICategoryPanel
        Inherits IUICElement

        Property Category() As OptionCategory

    End Interface

End Namespace
