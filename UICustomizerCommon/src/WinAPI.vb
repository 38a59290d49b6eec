' Declares user32 and shlwapi entry points for reading a thread's focus and caret state, attaching
' input queues, activating windows, and shortening or relativizing paths. GUITHREADINFO is a
' class, so it is passed to GetGUIThreadInfo as a pointer for the native side to fill.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class WinAPI

    ''' <summary>
    ''' Returns the owning thread id; the process id comes back through lpdwProcessId.
    ''' </summary>
    Public Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Int32) As Int32
    Public Declare Function AttachThreadInput Lib "user32.dll" (ByVal idAttach As Int32, ByVal idAttachTo As Int32, ByVal fAttach As Boolean) As Boolean
    <StructLayout(LayoutKind.Sequential)> _
    Public Class GUITHREADINFO
        ''' <summary>
        ''' GetGUIThreadInfo fails unless cbSize holds the structure's marshaled size before the
        ''' call.
        ''' </summary>
        Public cbSize As Int32 = System.Runtime.InteropServices.Marshal.SizeOf(GetType(GUITHREADINFO))
        Public flags As Int32
        Public hwndActive As IntPtr
        Public hwndFocus As IntPtr
        Public hwndCapture As IntPtr
        Public hwndMenuOwner As IntPtr
        Public hwndMoveSize As IntPtr
        Public hwndCaret As IntPtr
        Public rcCaret As Win32Rect
    End Class
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure Win32Rect
        Public left As Int32
        Public top As Int32
        Public right As Int32
        Public bottom As Int32
    End Structure
    Public Declare Function GetGUIThreadInfo Lib "user32.dll" (ByVal idThread As Int32, ByVal lpgui As GUITHREADINFO) As Boolean
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' cchMax counts characters including the terminator, so pszOut needs at least that capacity.
    ''' </summary>
    Public Declare Function PathCompactPathEx Lib "shlwapi.dll" Alias "PathCompactPathEx" (ByVal pszOut As System.Text.StringBuilder, ByVal szPath As String, ByVal cchMax As Integer, ByVal dwFlags As Integer) As Boolean
    ''' <summary>
    ''' Attributes mark whether each path is a directory; returnPath needs room for a full path.
    ''' </summary>
    Public Declare Function PathRelativePathTo Lib "shlwapi.dll" Alias "PathRelativePathTo" (ByVal returnPath As StringBuilder, ByVal pathFrom As String, ByVal attributeFrom As Integer, ByVal [to] As String, ByVal attributeTo As Integer) As Integer

End Class
