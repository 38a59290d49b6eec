Imports UICustomizer.ShellMgmt

Namespace Interfaces

    ''' <summary>
    ''' An UICustomizer element bound to one edit record of the options manager.
    ''' </summary>
    Public Interface IEditRecord
        Inherits IUICElement

        ''' <summary>
        ''' The edit record that this element is bound to.
        ''' </summary>
        Property Record() As EditRecord

    End Interface

End Namespace
