Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Window messages between copies of the program. On Windows PostMessage is user32's. Elsewhere
''' (Mono) a broadcast is written to SingleInstance's signal file, which the running copy watches,
''' and a message to one window of this process goes through the Windows Forms message queue.
''' </summary>
Friend NotInheritable Class NativeMethods

    Public Const HWND_BROADCAST As Integer = &HFFFF

    ''' <summary>
    ''' Asks the running copy to restore and show its main window (WM_APP + 1).
    ''' </summary>
    Public Const WM_SHOW_FP As Integer = &H8001

    <DllImport("user32.dll", EntryPoint:="PostMessage")>
    Private Shared Function Win32PostMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function

    Private Sub New()
    End Sub

    Public Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return Win32PostMessage(hWnd, msg, wParam, lParam)
        Try
            If hWnd = New IntPtr(HWND_BROADCAST) Then
                File.WriteAllText(SingleInstance.SignalFile, msg.ToString())
                Return True
            End If
            ' Mono's Windows Forms keeps its own message queue; its PostMessage is not public.
            Dim xplat As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")
            Dim msgType As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Msg")
            Dim post As MethodInfo = xplat.GetMethod("PostMessage", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public,
                                                     Nothing, New Type() {GetType(IntPtr), msgType, GetType(IntPtr), GetType(IntPtr)}, Nothing)
            Return CBool(post.Invoke(Nothing, New Object() {hWnd, [Enum].ToObject(msgType, msg), wParam, lParam}))
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
