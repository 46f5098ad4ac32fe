' The program (001) started as the README starts it: from its build folder, under Mono, against the
' device stand-in (on COM9, so that a stand-in left on COM1 does not stop the start), as a new user
' (an empty HOME) with no licence file. The program's own message boxes are answered with xdotool.

Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports ECM_Toolbox_Application
Imports Xunit

Public Class ProgramStartTests

    Private Const WAIT_MS As Integer = 240000

    ''' <summary>
    ''' Behind the install-data check: the user settings hold install data that 009 itself made (no
    ''' licence record). The licence search finds no file: its prompt (No), the nag (OK), the end.
    ''' </summary>
    <Fact>
    Public Sub StartWithoutLicenceShowsPromptAndNagThenEnds()
        Dim home As String = StartProgram(True, "^License File Not Found$", "n", "^License$", "Return")
        ' No licence file was made anywhere the program looks.
        Assert.Empty(Directory.GetFiles(home, "ECM_License*.dat", SearchOption.AllDirectories))
        Assert.Empty(Directory.GetFiles(ProgramDir(), "ECM_License*.dat"))
        Directory.Delete(home, True)
    End Sub

    ''' <summary>
    ''' A new user: the shipped INSTALL_DATA cannot be read, so ECMApplication reports the
    ''' configuration as corrupted and frmMain's recovery box (untitled) ends the program.
    ''' </summary>
    <Fact>
    Public Sub NewUserStartReportsCorruptedConfigurationThenEnds()
        Directory.Delete(StartProgram(False, "^Application Configuration Error$", "Return", "^OK$", "Return"), True)
    End Sub

    ''' <summary>
    ''' Starts the program under a new HOME (seeded with readable install data if asked), answers each
    ''' (title pattern, key) pair in turn and checks it ends by itself with exit code 0. Returns HOME.
    ''' </summary>
    Private Shared Function StartProgram(ByVal seedInstallData As Boolean, ByVal ParamArray answers() As String) As String
        Dim exe As String = Path.Combine(ProgramDir(), "ECMFactoryProgrammer.exe")
        Assert.True(File.Exists(exe), "001 is not built")
        Dim home As String = Path.Combine(Path.GetTempPath(), "ecmfp-home-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        If seedInstallData Then
            ' Mono's settings provider keeps user settings in ~/.local/share/<company>/<exe>_Url_<SHA-1
            ' of the exe's code base>/user.config (the company being the entry namespace's first part).
            Dim hash As String = BitConverter.ToString(SHA1.Create().ComputeHash(Encoding.UTF8.GetBytes(New Uri(exe).AbsoluteUri))).Replace("-", "").ToLowerInvariant()
            Dim config As String = Path.Combine(home, ".local", "share", "ECM_FactoryProgrammer", "ECMFactoryProgrammer.exe_Url_" & hash, "user.config")
            Directory.CreateDirectory(Path.GetDirectoryName(config))
            Dim userConfig = <configuration>
                                 <configSections>
                                     <sectionGroup name="userSettings" type="System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089">
                                         <section name="ECM_Toolbox_Application.My.MySettings" type="System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" requirePermission="false"/>
                                     </sectionGroup>
                                 </configSections>
                                 <userSettings><ECM_Toolbox_Application.My.MySettings>
                                         <setting name="INSTALL_DATA" serializeAs="String">
                                             <value><%= InstallData.SerializeAndEncrypt(New InstallData) %></value>
                                         </setting>
                                     </ECM_Toolbox_Application.My.MySettings></userSettings>
                             </configuration>
            userConfig.Save(config)
        End If

        Dim info As New ProcessStartInfo("bash", String.Format("""{0}"" --port 9 -- mono ECMFactoryProgrammer.exe", DeviceFixture.ScriptPath()))
        info.UseShellExecute = False
        info.WorkingDirectory = ProgramDir()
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
                For i As Integer = 0 To answers.Length - 1 Step 2
                    Answer(answers(i), answers(i + 1))
                Next
                Assert.True(program.WaitForExit(60000), "the program did not end after its last box")
            Catch ex As TimeoutException
                If Not program.HasExited Then program.Kill()
                program.WaitForExit()
                Throw New TimeoutException(ex.Message & ControlChars.Lf & output.Result & errors.Result)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
            program.WaitForExit()
            Assert.DoesNotContain("Unhandled Exception", output.Result & errors.Result)
            Assert.Equal(0, program.ExitCode)
        End Using
        Return home
    End Function

    ''' <summary>
    ''' Waits for a visible window whose title matches the pattern, sends it the key and waits until it
    ''' is gone, so that the next pattern does not find it again.
    ''' </summary>
    Private Shared Sub Answer(ByVal titlePattern As String, ByVal key As String)
        Dim search As String = String.Format("search --onlyvisible --name ""{0}""", titlePattern)
        ' xdotool ends with no window when one that it is reading closes under it (an X error): search again.
        Dim found() As String = {}
        Dim searched As Integer = 0
        Do While found.Length = 0
            If searched > WAIT_MS Then Throw New TimeoutException("no box '" & titlePattern & "' showed")
            found = Windows(XDoTool(search.Replace("search", "search --sync"), WAIT_MS))
            searched += 1000
            If found.Length = 0 Then Threading.Thread.Sleep(1000)
        Loop
        Dim window As String = found(0)
        Threading.Thread.Sleep(1000)
        XDoTool(String.Format("windowfocus --sync {0} key {1}", window, key), 10000)
        Dim waited As Integer = 0
        Do While Array.IndexOf(Windows(XDoTool(search, 10000)), window) >= 0
            If waited > 30000 Then Throw New TimeoutException("the box '" & titlePattern & "' stayed open")
            Threading.Thread.Sleep(500)
            waited += 500
        Loop
    End Sub

    Private Shared Function Windows(ByVal ids As String) As String()
        Return ids.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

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

    Private Shared Function ProgramDir() As String
        Return Path.Combine(DeviceFixture.RepositoryRoot(), "001_ECMFactoryProgrammer", "src", "bin", "Debug")
    End Function

End Class
