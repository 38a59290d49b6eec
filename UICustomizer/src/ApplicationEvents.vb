Imports UICustomizer.Diagnostics

Namespace My

    ''' <summary>
    ''' The trace sources live from the start of the application to its end.
    ''' </summary>
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            TraceService.Startup()
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            TraceService.Shutdown()
        End Sub

    End Class

End Namespace
