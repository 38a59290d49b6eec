Option Strict On
Namespace Interfaces
    ''' <summary>
    ''' An element whose expressions are evaluated against it; its owner is its Parent.
    ''' </summary>
    Public Interface IDataElement
        Inherits ICollectionElement
    End Interface
End Namespace
