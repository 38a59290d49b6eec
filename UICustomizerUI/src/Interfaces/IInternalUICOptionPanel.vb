' Assembly-only option-panel contract that adds a group's options, passes an option control's
' enabled change on, and raises the dirty-state event.
Imports UICustomizer.ShellMgmt

Namespace Interfaces

    Friend Interface IInternalUICOptionPanel
        Inherits IUICOptionPanel

        Sub OnOptionEnabledChanged(ByVal relatedControl As System.Windows.Forms.Control, ByVal enabled As Boolean)

        Sub AddOptions(ByVal group As OptionGroup)

        Overloads Sub RaiseDirtyChanged(ByVal sender As IUICElement, ByVal dirty As Boolean)

    End Interface

End Namespace
