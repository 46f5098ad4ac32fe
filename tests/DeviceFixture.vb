' Stand-in for the TIB and motor: the tests' handle on it. A fixture that starts the device
' stand-in (stubs/Device/with-device.sh --serve) for a motor product type on a COM number, linked
' as COM<n> in the test's working directory, swaps its motors and stops it again. The test process
' itself must run with the modem-line library preloaded (the README's test command runs it under
' with-device.sh --no-device), or Mono's SerialPort cannot open the pseudo-terminal.

Imports System.Diagnostics
Imports System.IO

Public Class DeviceFixture
    Implements IDisposable

    Private Const START_TIMEOUT_MS As Integer = 180000

    Private m_process As Process
    Private m_portNumber As Integer

    ''' <summary>COM number of the running stand-in (0 when none runs).</summary>
    Public ReadOnly Property PortNumber As Integer
        Get
            Return m_portNumber
        End Get
    End Property

    ''' <summary>
    ''' Starts a stand-in playing the interface and a motor of productType (X13, ECM_3_0, ECM_WD,
    ''' ECM_5_0 or SYMAX_I56) on COM&lt;portNumber&gt;; one that runs already is stopped first.
    ''' motFile is an S-record image of its data flash; cableConnected False fails the cable test.
    ''' </summary>
    Public Sub Start(ByVal productType As String, ByVal portNumber As Integer,
                     Optional ByVal motFile As String = Nothing, Optional ByVal cableConnected As Boolean = True)
        Start(productType, portNumber, If(motFile Is Nothing, New String() {}, {motFile}), cableConnected)
    End Sub

    ''' <summary>
    ''' Starts a stand-in with one motor for each image in motFiles, the first plugged onto the
    ''' interface; SwapMotor takes it off and plugs on the next.
    ''' </summary>
    Public Sub Start(ByVal productType As String, ByVal portNumber As Integer, ByVal motFiles() As String,
                     Optional ByVal cableConnected As Boolean = True)
        [Stop]()
        Dim preload As String = Environment.GetEnvironmentVariable("LD_PRELOAD")
        If preload Is Nothing OrElse Not preload.Contains("libptymodem.so") Then
            Throw New InvalidOperationException("The tests must run under stubs/Device/with-device.sh --no-device (LD_PRELOAD of libptymodem.so).")
        End If

        Dim args As String = String.Format("""{0}"" --serve --port {1} --product {2}", ScriptPath(), portNumber, productType)
        For Each motFile As String In motFiles
            args &= " --mot """ & Path.GetFullPath(motFile) & """"
        Next
        If Not cableConnected Then args &= " --cable-open"

        Dim info As New ProcessStartInfo("bash", args)
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.WorkingDirectory = Environment.CurrentDirectory
        info.EnvironmentVariables.Remove("LD_PRELOAD")
        m_process = Process.Start(info)

        Dim line As String
        Do
            Dim reading = m_process.StandardOutput.ReadLineAsync()
            If Not reading.Wait(START_TIMEOUT_MS) Then
                [Stop]()
                Throw New TimeoutException("The device stand-in did not start on COM" & portNumber & ".")
            End If
            line = reading.Result
            If line Is Nothing Then
                m_process.WaitForExit()
                Dim code As Integer = m_process.ExitCode
                m_process = Nothing
                Throw New InvalidOperationException("The device stand-in ended with code " & code & " (see stderr).")
            End If
        Loop Until line.StartsWith("READY")
        m_portNumber = portNumber
    End Sub

    ''' <summary>
    ''' The operator's hand, while the port stays: takes the motor off the interface (the cable
    ''' test fails, the motor answers nothing) or, when none is on, plugs on the next one.
    ''' </summary>
    Public Sub SwapMotor()
        m_process.StandardInput.WriteLine()
        m_process.StandardInput.Flush()
    End Sub

    ''' <summary>Stops the running stand-in, if any, and removes its COM link.</summary>
    Public Sub [Stop]()
        If m_process Is Nothing Then Return
        Try
            m_process.StandardInput.Close()
            If Not m_process.WaitForExit(15000) Then m_process.Kill()
        Catch ex As InvalidOperationException
        End Try
        m_process.Dispose()
        m_process = Nothing
        m_portNumber = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    Friend Shared Function ScriptPath() As String
        Return Path.Combine(RepositoryRoot(), "stubs", "Device", "with-device.sh")
    End Function

    Friend Shared Function RepositoryRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do While dir IsNot Nothing
            If File.Exists(Path.Combine(dir.FullName, "ECMFactoryProgrammer.slnx")) Then Return dir.FullName
            dir = dir.Parent
        Loop
        Throw New DirectoryNotFoundException("repository root not found")
    End Function

End Class
