' Stand-in for the TIB and motor: the few C library calls the stand-in makes on its
' pseudo-terminals and on the FIFO that carries the host's modem-line changes.

Imports System.Runtime.InteropServices

Friend Module Libc

    ''' <summary>
    ''' These flag values, and the errno values below, are the Linux numbers; other Unix systems
    ''' number O_NOCTTY, O_NONBLOCK and EAGAIN differently.
    ''' </summary>
    Public Const O_RDWR As Integer = &H2
    Public Const O_NOCTTY As Integer = &H100
    Public Const O_NONBLOCK As Integer = &H800

    Public Const POLLIN As Short = &H1
    Public Const POLLERR As Short = &H8
    Public Const POLLHUP As Short = &H10

    Public Const EAGAIN As Integer = 11
    Public Const EINTR As Integer = 4

    <StructLayout(LayoutKind.Sequential)>
    Public Structure PollFd
        Public Fd As Integer
        Public Events As Short
        Public REvents As Short
    End Structure

    <DllImport("libc", EntryPoint:="open", SetLastError:=True)>
    Public Function SysOpen(ByVal path As String, ByVal flags As Integer) As Integer
    End Function

    <DllImport("libc", EntryPoint:="close", SetLastError:=True)>
    Public Function SysClose(ByVal fd As Integer) As Integer
    End Function

    <DllImport("libc", EntryPoint:="read", SetLastError:=True)>
    Public Function SysRead(ByVal fd As Integer, <Out()> ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function

    <DllImport("libc", EntryPoint:="write", SetLastError:=True)>
    Public Function SysWrite(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function

    <DllImport("libc", EntryPoint:="poll", SetLastError:=True)>
    Public Function SysPoll(<[In](), Out()> ByVal fds As PollFd(), ByVal nfds As UInteger, ByVal timeout As Integer) As Integer
    End Function

    <DllImport("libc", EntryPoint:="mkfifo", SetLastError:=True)>
    Public Function SysMkfifo(ByVal path As String, ByVal mode As UInteger) As Integer
    End Function

    <DllImport("libc", EntryPoint:="unlink", SetLastError:=True)>
    Public Function SysUnlink(ByVal path As String) As Integer
    End Function

    ''' <summary>
    ''' Writes all of data to fd, waiting while a non-blocking descriptor is full.
    ''' </summary>
    Public Sub WriteAll(ByVal fd As Integer, ByVal data() As Byte)
        Dim done As Integer = 0
        Do While done < data.Length
            Dim part(data.Length - done - 1) As Byte
            Array.Copy(data, done, part, 0, part.Length)
            Dim n As Integer = SysWrite(fd, part, New IntPtr(part.Length)).ToInt32()
            If n > 0 Then
                done += n
            Else
                Dim err As Integer = Marshal.GetLastWin32Error()
                If n < 0 AndAlso err <> EAGAIN AndAlso err <> EINTR Then
                    Throw New IO.IOException("write failed, errno " & err)
                End If
                Threading.Thread.Sleep(2)
            End If
        Loop
    End Sub

End Module
