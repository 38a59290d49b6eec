''' <summary>
''' A panel whose background is the gradient BasePanel paints from GradientStart, MiddleColor1,
''' MiddleColor2 and GradientEnd.
''' </summary>
Public Class GradientBackgroundPanel
    Inherits BasePanel

    Public Sub New()
        MyBase.New()
        Me.UseGradientBackground = True
    End Sub

End Class
