Imports System.Threading
Imports UICustomizer.Diagnostics
Imports Xunit

' Windows Forms wants one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What every test starts with: the trace sources started once, as the program does, the
''' exceptions the code reports recorded, and the modal dialogs it shows (message boxes, the
''' save dialog) answered with Answer instead of waiting for a user, after OnDialog, when a test
''' sets it, has done its part in the dialog.
''' </summary>
Public Module Harness
    Public ReadOnly Logged As New List(Of Exception)
    Public Answer As DialogResult = DialogResult.No
    Public OnDialog As Action(Of Form)
    Public ReadOnly Asked As New List(Of String)
    Private _watcher As Threading.Timer

    Public Sub Start()
        Answer = DialogResult.No
        OnDialog = Nothing
        SyncLock Logged
            If _watcher IsNot Nothing Then Return
            TraceService.Startup()
            AddHandler TraceService.ExceptionLogged, Sub(ex, caller) Logged.Add(ex)
            _watcher = New Threading.Timer(AddressOf AnswerDialogs, Nothing, 100, 100)
        End SyncLock
    End Sub

    Private Sub AnswerDialogs(ByVal state As Object)
        Try
            For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                If dialog.Modal AndAlso dialog.Visible Then
                    dialog.BeginInvoke(New MethodInvoker(Sub()
                                                             If dialog.DialogResult <> DialogResult.None Then Return
                                                             Asked.Add(dialog.Text)
                                                             If OnDialog IsNot Nothing Then OnDialog(dialog)
                                                             dialog.DialogResult = Answer
                                                         End Sub))
                End If
            Next
        Catch ex As InvalidOperationException
            ' The list of open forms changed while it was read: the next tick looks again.
        End Try
    End Sub

    Public Function All(Of T As Control)(ByVal root As Control) As List(Of T)
        Dim result As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then result.Add(DirectCast(child, T))
            result.AddRange(All(Of T)(child))
        Next
        Return result
    End Function

    Public Function LoadXml(ByVal path As String) As Xml.XmlDocument
        Dim doc As New Xml.XmlDocument
        doc.Load(path)
        Return doc
    End Function

    ''' <summary>A fresh copy of the tests' data folder, for a test that changes files.</summary>
    Public Function CopyOfData() As String
        Dim target As String = IO.Path.Combine(IO.Path.GetTempPath, "uic-" & Guid.NewGuid.ToString("N"))
        Dim source As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        For Each file As String In IO.Directory.GetFiles(source, "*", IO.SearchOption.AllDirectories)
            Dim copy As String = IO.Path.Combine(target, file.Substring(source.Length + 1))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(copy))
            IO.File.Copy(file, copy)
        Next
        Return target
    End Function
End Module
