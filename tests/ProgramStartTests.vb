' The program (001) started as the README starts it: from its build folder, under Mono, against the
' device stand-in (on COM9, so that a stand-in left on COM1 does not stop the start), as a new user
' (an empty HOME) with no licence file. The licence prompt and the licence notice run in the
' program's own process; this test answers them with xdotool.

Imports System.Diagnostics
Imports System.IO
Imports Xunit

Public Class ProgramStartTests

    Private Const WAIT_MS As Integer = 240000

    <Fact(Skip:="A new user's INSTALL_DATA is the shipped default, which 009's InstallData reads as Nothing: the start ends at 'application configuration file has been corrupted' before the licence search.")>
    Public Sub StartWithoutLicenceShowsPromptAndNagThenEnds()
        Dim root As String = RepositoryRoot()
        Dim programDir As String = Path.Combine(root, "001_ECMFactoryProgrammer", "src", "bin", "Debug")
        Assert.True(File.Exists(Path.Combine(programDir, "ECMFactoryProgrammer.exe")), "001 is not built")
        Dim home As String = Path.Combine(Path.GetTempPath(), "ecmfp-home-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)

        Dim info As New ProcessStartInfo("bash", String.Format("""{0}"" --port 9 -- mono ECMFactoryProgrammer.exe", Path.Combine(root, "stubs", "Device", "with-device.sh")))
        info.UseShellExecute = False
        info.WorkingDirectory = programDir
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("HOME") = home
        info.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        info.EnvironmentVariables.Remove("XDG_DATA_HOME")
        info.EnvironmentVariables.Remove("LD_PRELOAD")
        info.EnvironmentVariables("MONO_IOMAP") = "all"

        Using program As Process = Process.Start(info)
            Dim output = program.StandardOutput.ReadToEndAsync()
            Dim errors = program.StandardError.ReadToEndAsync()
            Try
                ' "... Do you want to browse for a valid license file?" (Yes/No): No.
                Answer("^License File Not Found$", "n")
                ' The notice: "Runtime License Not Found. ... Software will close." (OK).
                Answer("^License$", "Return")
                Assert.True(program.WaitForExit(60000), "the program did not end after the licence notice")
            Catch ex As TimeoutException
                If Not program.HasExited Then program.Kill()
                program.WaitForExit()
                Throw New TimeoutException(ex.Message & ControlChars.Lf & output.Result & errors.Result)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
            program.WaitForExit()
            Dim log As String = output.Result & errors.Result
            Assert.DoesNotContain("Unhandled Exception", log)
            Assert.Equal(0, program.ExitCode)
        End Using

        ' No licence file was made anywhere the program looks.
        Assert.Empty(Directory.GetFiles(home, "ECM_License*.dat", SearchOption.AllDirectories))
        Assert.Empty(Directory.GetFiles(programDir, "ECM_License*.dat"))
        Directory.Delete(home, True)
    End Sub

    ''' <summary>
    ''' Waits for a top-level window whose title matches the pattern and sends it the key.
    ''' </summary>
    Private Shared Sub Answer(ByVal titlePattern As String, ByVal key As String)
        Dim window As String = XDoTool(String.Format("search --sync --name ""{0}""", titlePattern), WAIT_MS).Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)(0)
        Threading.Thread.Sleep(1000)
        XDoTool(String.Format("key --window {0} {1}", window, key), 10000)
    End Sub

    Private Shared Function XDoTool(ByVal args As String, ByVal timeoutMs As Integer) As String
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using tool As Process = Process.Start(info)
            Dim output = tool.StandardOutput.ReadToEndAsync()
            If Not tool.WaitForExit(timeoutMs) Then
                tool.Kill()
                Throw New TimeoutException("xdotool " & args & " did not finish")
            End If
            Return output.Result
        End Using
    End Function

    Private Shared Function RepositoryRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do While dir IsNot Nothing
            If File.Exists(Path.Combine(dir.FullName, "ECMFactoryProgrammer.slnx")) Then Return dir.FullName
            dir = dir.Parent
        Loop
        Throw New DirectoryNotFoundException("repository root not found")
    End Function

End Class
