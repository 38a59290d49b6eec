' Declares a read-only Parent property that implementing elements expose.
Option Strict On
Namespace Interfaces
    Public Interface ICollectionElement
        ReadOnly Property Parent As Object
    End Interface
End Namespace
