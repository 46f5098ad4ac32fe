' Stand-in for the TIB and motor: the program. It opens the device end of a pseudo-terminal
' pair (the host program has the other end as COM<n>) and plays the programming interface and
' one X13 test-mode motor at a time behind it. with-device.sh starts it; by hand:
'
'   mono DeviceStandIn.exe --device PTY --lines FIFO [--host PTY] [--product NAME] [--mpt CODE]
'                          [--mot FILE]... [--tib-version N] [--cable-open] [--trace]
'
'   --device       the stand-in's end of the pair
'   --lines        FIFO to create, on which the preloaded library reports the host's RTS/DTR;
'                  an "M" written to it takes the motor off the interface, the next "M" plugs
'                  the next motor on (after the last, the first again)
'   --host         the host's end; held open so that the pair lives on while the host closes it
'   --product      motor product type (Products.vb), default X13
'   --mpt          product type code the motor reports, instead of the product's own
'   --mot          Motorola S-record file with the motor's data flash image (addresses as in flash);
'                  given several times, one motor for each, plugged on in turn
'   --tib-version  interface firmware version, default 25
'   --cable-open   the motor cable is not connected: the cable test fails
'   --trace        log every exchange on stderr

Imports System.Runtime.InteropServices

Public Module Program

    Private Const FRAME_TIMEOUT_MS As Integer = 500

    Private m_trace As Boolean

    Public Function Main(ByVal args() As String) As Integer
        Dim devicePath As String = Nothing
        Dim linesPath As String = Nothing
        Dim hostPath As String = Nothing
        Dim productName As String = "X13"
        Dim mptCode As Integer = -1
        Dim motFiles As New List(Of String)
        Dim tibVersion As Integer = 25
        Dim cableConnected As Boolean = True

        Try
            Dim i As Integer = 0
            Do While i < args.Length
                Dim name As String = args(i)
                Select Case name
                    Case "--cable-open" : cableConnected = False
                    Case "--trace" : m_trace = True
                    Case Else
                        If i + 1 >= args.Length Then Throw New ArgumentException("missing value for " & name)
                        Dim value As String = args(i + 1)
                        i += 1
                        Select Case name
                            Case "--device" : devicePath = value
                            Case "--lines" : linesPath = value
                            Case "--host" : hostPath = value
                            Case "--product" : productName = value
                            Case "--mpt" : mptCode = Integer.Parse(value)
                            Case "--mot" : motFiles.Add(value)
                            Case "--tib-version" : tibVersion = Integer.Parse(value)
                            Case Else : Throw New ArgumentException("unknown option " & name)
                        End Select
                End Select
                i += 1
            Loop
            If devicePath Is Nothing OrElse linesPath Is Nothing Then Throw New ArgumentException("--device and --lines are required")
            If tibVersion < 0 OrElse tibVersion > 99 Then Throw New ArgumentException("--tib-version must be 0 to 99")
        Catch ex As Exception
            Console.Error.WriteLine("DeviceStandIn: " & ex.Message)
            Return 2
        End Try

        Dim product As Product = Product.Find(productName)
        If product Is Nothing Then
            Console.Error.WriteLine("DeviceStandIn: unknown product type " & productName & "; known: " &
                                    String.Join(", ", Array.ConvertAll(Product.All, Function(p) p.Name)))
            Return 2
        End If
        If mptCode >= 0 Then product.Code = mptCode

        If motFiles.Count = 0 Then motFiles.Add(Nothing)
        Dim tib As New Tib(motFiles.ConvertAll(Function(f) New Motor(product, f)), CByte(tibVersion), cableConnected)

        Dim deviceFd As Integer = SysOpen(devicePath, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
        If deviceFd < 0 Then Return Fatal("cannot open " & devicePath)
        Dim hostFd As Integer = -1
        If hostPath IsNot Nothing Then
            hostFd = SysOpen(hostPath, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
            If hostFd < 0 Then Return Fatal("cannot open " & hostPath)
        End If
        SysUnlink(linesPath)
        If SysMkfifo(linesPath, &H180UI) <> 0 Then Return Fatal("cannot create " & linesPath)
        Dim linesFd As Integer = SysOpen(linesPath, O_RDWR Or O_NONBLOCK)
        If linesFd < 0 Then Return Fatal("cannot open " & linesPath)
        Trace("ready: " & product.Name & " (code " & product.Code & ") on " & devicePath)

        Try
            Serve(tib, deviceFd, linesFd)
        Finally
            SysUnlink(linesPath)
            SysClose(linesFd)
            If hostFd >= 0 Then SysClose(hostFd)
            SysClose(deviceFd)
        End Try
        Return 0
    End Function

    Private Sub Serve(ByVal tib As Tib, ByVal deviceFd As Integer, ByVal linesFd As Integer)
        Dim received As New List(Of Byte)
        Dim lastByte As DateTime = DateTime.UtcNow
        Dim rts As Boolean = False
        Dim chunk(4095) As Byte
        Dim fds(1) As PollFd
        fds(0).Fd = deviceFd
        fds(1).Fd = linesFd

        Do
            fds(0).Events = POLLIN : fds(0).REvents = 0
            fds(1).Events = POLLIN : fds(1).REvents = 0
            SysPoll(fds, 2UI, 100)

            If (fds(1).REvents And POLLIN) <> 0 Then
                Dim n As Integer = SysRead(linesFd, chunk, New IntPtr(chunk.Length)).ToInt32()
                For k As Integer = 0 To n - 1
                    Select Case chunk(k)
                        Case Asc("R")
                            rts = True
                        Case Asc("r")
                            If rts Then
                                received.Clear()
                                Send(deviceFd, New Reply(0, tib.Reset()), "reset")
                            End If
                            rts = False
                        Case Asc("M")
                            Trace(If(tib.SwapMotor(), "motor plugged on", "motor taken off"))
                    End Select
                Next
            End If

            If (fds(0).REvents And POLLIN) <> 0 Then
                Dim n As Integer = SysRead(deviceFd, chunk, New IntPtr(chunk.Length)).ToInt32()
                If n > 0 Then
                    For k As Integer = 0 To n - 1
                        received.Add(chunk(k))
                    Next
                    lastByte = DateTime.UtcNow
                ElseIf n = 0 OrElse Marshal.GetLastWin32Error() <> EAGAIN Then
                    Exit Do
                End If
            ElseIf (fds(0).REvents And (POLLHUP Or POLLERR)) <> 0 Then
                ' The pair is gone (socat ended).
                Exit Do
            End If

            Do
                Dim before() As Byte = received.ToArray()
                Dim replies As New List(Of Reply)
                Dim wasPassthrough As Boolean = tib.Passthrough
                If Not tib.Take(received, replies) Then Exit Do
                If m_trace Then
                    Dim taken As Integer = before.Length - received.Count
                    Trace(If(wasPassthrough, "motor <- ", "TIB <- ") & Hex(before, taken))
                End If
                For Each r As Reply In replies
                    Send(deviceFd, r, If(wasPassthrough, "motor -> ", "TIB -> "))
                Next
            Loop

            ' A frame left incomplete for long is dropped, so the next one starts clean.
            If received.Count > 0 AndAlso (DateTime.UtcNow - lastByte).TotalMilliseconds > FRAME_TIMEOUT_MS Then
                Trace("dropped " & Hex(received.ToArray(), received.Count))
                received.Clear()
            End If
        Loop
    End Sub

    Private Sub Send(ByVal fd As Integer, ByVal r As Reply, ByVal label As String)
        If r.Delay > 0 Then Threading.Thread.Sleep(r.Delay)
        WriteAll(fd, r.Bytes)
        Trace(label & " " & Hex(r.Bytes, r.Bytes.Length))
    End Sub

    Private Function Hex(ByVal bytes() As Byte, ByVal count As Integer) As String
        Dim shown As Integer = Math.Min(count, 24)
        Dim s As String = BitConverter.ToString(bytes, 0, shown).Replace("-", " ")
        If count > shown Then s &= " ... (" & count & " bytes)"
        Return s
    End Function

    Private Sub Trace(ByVal text As String)
        If m_trace Then Console.Error.WriteLine("DeviceStandIn: " & text)
    End Sub

    Private Function Fatal(ByVal text As String) As Integer
        Console.Error.WriteLine("DeviceStandIn: " & text & " (errno " & Marshal.GetLastWin32Error() & ")")
        Return 1
    End Function

End Module
