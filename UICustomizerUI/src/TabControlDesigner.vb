''' <summary>
''' Design-time support of the tab controls: they are containers that take child pages.
''' </summary>
Public Class TabControlDesigner
    Inherits System.Windows.Forms.Design.ParentControlDesigner
End Class
