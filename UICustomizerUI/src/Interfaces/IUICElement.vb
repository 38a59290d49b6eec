Imports System.Xml.Serialization

Namespace Interfaces

    ''' <summary>
    ''' Defines members for an UICustomizer element capable of exposing a dirty state.
    ''' Also defines a PushChanges method to notify an element that it should persist
    ''' its changes.
    ''' All UIC elements should implement this interface.
    ''' </summary>
    Public Interface IUICElement
        Inherits IXmlSerializable

        ''' <summary>
        ''' Notifies the element that it should send changes a manager.
        ''' </summary>
        Sub PushChanges()

        ''' <summary>
        ''' Indicates whether the element is in dirty state.
        ''' </summary>
        ReadOnly Property IsDirty() As Boolean

        ''' <summary>
        ''' Occurs when a change triggers a dirty state transition (True or False).
        ''' </summary>
        Event IsDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean)

        ''' <summary>
        ''' Should not be Nothing: FindControl lowercases it and compares it with the key, so a
        ''' match ignores case.
        ''' </summary>
        ReadOnly Property SearchKey() As String

    End Interface
End Namespace
