''' <summary>
''' String constants naming XML elements for window and animation definitions.
''' </summary>
Public Class XMLTags
    Public Const WindowDefTag As String = "Window"
    Public Const AnimationSectionTag As String = "AnimationDefinitions"
    Public Const AnimationDefTag As String = "AnimationDefinition"
End Class
