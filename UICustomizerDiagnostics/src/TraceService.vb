' Wraps two shared TraceSource objects, one for informational messages and one for exceptions,
' behind static methods. Startup must run before any tracing call, because the properties return
' the fields it sets, and Shutdown closes both sources. The detailed HandleException overload logs
' the exception with its calling method, raises ExceptionLogged, and can show a message box,
' hiding any visible splash form while the box is open.
Imports System.Diagnostics
Imports System.Windows.Forms

Public Class TraceService

    Public Delegate Sub ExceptionLoggedEventHandler(ByVal ex As Exception, ByVal caller As System.Reflection.MethodInfo)
    ''' <summary>
    ''' Raised only by the three-argument HandleException overload, after the trace entry is
    ''' written.
    ''' </summary>
    Public Shared Event ExceptionLogged As ExceptionLoggedEventHandler

    Private Shared _exceptionSource As TraceSource
    Private Shared _infoSource As TraceSource

    Public Shared Sub Startup()
        _infoSource = New TraceSource("InfoTrace")
        _exceptionSource = New TraceSource("ExceptionTrace")
    End Sub

    Public Shared ReadOnly Property InfoTrace() As TraceSource
        Get
            Return _infoSource
        End Get
    End Property

    Public Shared ReadOnly Property ExceptionTrace() As TraceSource
        Get
            Return _exceptionSource
        End Get
    End Property

    Public Shared Sub HandleException(ByVal ex As Exception)
        ' Logs the full exception text with event id 1, but does not raise ExceptionLogged or show
        ' a message.
        ExceptionTrace.TraceEvent(TraceEventType.Error, 1, ex.ToString)
    End Sub

    Public Shared Sub HandleException(ByVal ex As Exception, ByVal caller As System.Reflection.MethodInfo, Optional ByVal showMessage As Boolean = True)

        Dim innerEx As Exception = ex.InnerException

        ExceptionTrace.TraceEvent(TraceEventType.Error, 1, _
         String.Format("Exception logged by method {0}.{1} : {2}", caller.DeclaringType.Name, caller.Name, ex.ToString))

        RaiseEvent ExceptionLogged(ex, caller)

        If showMessage Then

            Dim splashForm As Form
            Dim form As Form
            ' A splash form is one whose name starts with "splash" in any case; if several are
            ' visible, all are hidden but only the last one found is shown again.
            For Each form In Application.OpenForms

                If form.Name.ToLower.StartsWith("splash") AndAlso form.Visible Then
                    splashForm = form
                    ' Invoke runs Hide on the form's own UI thread.
                    splashForm.Invoke(New MethodInvoker(AddressOf splashForm.Hide))
                End If

            Next

            If (innerEx Is Nothing) Then
                MsgBox(String.Format("Exception logged by method {0}.{1} : {2}", caller.DeclaringType.Name, caller.Name, ex.Message), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Exception in " & caller.DeclaringType.Name & "." & caller.Name)
            Else
                ' Only the first inner exception's message is appended, after "-->".
                MsgBox(String.Format("Exception logged by method {0}.{1} : {2}-->{3}", caller.DeclaringType.Name, caller.Name, ex.Message, innerEx.Message), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Exception in " & caller.DeclaringType.Name & "." & caller.Name)
            End If

            If Not splashForm Is Nothing Then
                splashForm.Invoke(New MethodInvoker(AddressOf splashForm.Show))
            End If

        End If

    End Sub
    Public Shared Sub WriteLine(ByVal message As String)
        InfoTrace.TraceEvent(TraceEventType.Information, 0, message)
    End Sub

    Public Shared Sub Shutdown()
        ' Both fields are Nothing until Startup has run, so Shutdown also depends on it.
        _infoSource.Close()
        _exceptionSource.Close()
    End Sub

End Class
