' Jobs of the program (001 frmMain), each started from its control as the operator starts it,
' against the device stand-in (stubs/Device) on COM72. The tests begin behind the licence check
' (BehindTheLicenceCheck.vb): the form and its ECMApplication are made without their constructors,
' and given what InitializeApplication sets after a passed check. Each test runs on a thread of its own that makes, uses and disposes the form, as the
' program's UI thread does. The test classes run one at a time (CommTests.vb).
' Before writing, DetectInvalidDataAndRecover looks the motor's group up in GroupLookup.xml beside
' Application.StartupPath (under the test host, the SDK's test host folder) and tells a group not
' found there in a message box; the programming tests answer the boxes the program shows.

Imports System.IO
Imports System.Resources
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports ECM_ComPort_IO_Lib
Imports ECM_FactoryProgrammer
Imports ProgramGlobals = ECM_FactoryProgrammer.Globals
Imports ECM_Toolbox_Application
Imports SyvaRa
Imports Xunit

Public Class ProgramJobTests
    Implements IDisposable

    Private Const PORT As Integer = 72

    Private ReadOnly m_device As New DeviceFixture
    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), "programjobs-" & Guid.NewGuid().ToString("N"))
    Private m_form As frmMain

    Public Sub New()
        Directory.CreateDirectory(m_folder)
        With ProgramGlobals.Settings
            .DATA_FILE_PATH = m_folder
            .LINK_MODE_FILE_PATH = m_folder
            .PROGRAMS_FILTER = ""
            .INCLUDE_SUB_FOLDERS = False
            .DISPLAY_ERRORS_IN_LINK_MODE = False
            .DATA_RECOVERY_PATH = m_folder
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_device.Dispose()
        ' dlgSettings' OK saves the settings: back to their defaults.
        ProgramGlobals.Settings.Reset()
        ECM_ComPort_IO_Lib.My.MySettings.Default.Reset()
        Directory.Delete(m_folder, True)
    End Sub

    ''' <summary>Runs the job on a UI thread of its own, with the form made behind the licence check.</summary>
    Private Sub OnUiThread(ByVal job As Action)
        OnStaThread(Sub()
                        Try
                            m_form = ProgramBehindTheLicenceCheck()
                            job()
                        Finally
                            ProgramGlobals.App.ComPort.Disconnect()
                            If m_form IsNot Nothing Then m_form.Dispose()
                        End Try
                    End Sub)
    End Sub

    ''' <summary>
    ''' frmMain and its ECMApplication as they stand after InitializeApplication passed the licence
    ''' check: the form's own fields and components, the application's port, licence holder and
    ''' schema versions, the logger, the log window and the Stopped status.
    ''' </summary>
    Private Function ProgramBehindTheLicenceCheck() As frmMain
        Dim app As ECMApplication = AppBehindLicenceCheck(New CommManager(PORT))
        SetMember(app, "_AlternativeCustomernames", New List(Of String))
        CallMember(app, "SetSchemaVersions")
        app.License.CustomerName = "Acme"
        ProgramGlobals.App = app
        ProgramGlobals.Logger = New cLogger()
        ProgramGlobals.CorrectTIBVersion = True

        Dim form As frmMain = CType(FormatterServices.GetUninitializedObject(GetType(frmMain)), frmMain)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(form, Nothing)
        SetMember(form, "programList", New List(Of String))
        SetMember(form, "populateWorker", New System.ComponentModel.BackgroundWorker())
        SetMember(form, "fileListPopulatedSema", New Threading.ManualResetEvent(False))
        SetMember(form, "LinkModeHashTable", New Hashtable())
        SetMember(form, "PgmSuccessMsg", New ResourceManager("ECM_FactoryProgrammer.strRosettaStone", GetType(frmMain).Assembly).GetString("strSuccessfullyProgrammedMotor"))
        SetMember(form, "ErrorFilePath", AppDomain.CurrentDomain.BaseDirectory)
        CallMember(form, "InitializeComponent")
        form.Show()
        ProgramGlobals.MainForm = form
        app.LogControl = Member(Of ComPortLogControl.ComPortLogControl)(form, "txtLog")
        CallMember(form, "UpdateStatus", [Enum].Parse(GetType(frmMain).GetNestedType("StatusEnum", ANY), "Stopped"))
        Return form
    End Function

    Private Function Status() As String
        Return Member(Of Object)(m_form, "Status").ToString()
    End Function

    ''' <summary>An application file of product type mpt holding one published program per name.</summary>
    Private Sub WriteApplication(ByVal name As String, ByVal mpt As UserMemory.ProductTypes, ParamArray programs() As String)
        Dim xml As String = "<?xml version=""1.0""?><application><filter /><SchemaVer>9</SchemaVer><customer>" & UserMemory.Encode("Acme") &
                            "</customer><MotorProductType>" & CInt(mpt) & "</MotorProductType><motorPrograms>"
        For i As Integer = 0 To programs.Length - 1
            Dim mdl As ECM_Model = NewModel(mpt)
            mdl.MdlName = programs(i)
            mdl.Notes = "Notes of " & programs(i)
            mdl.PublicationStatus = ECM_Model.PubState.Published
            mdl.EE.GUID_ee = Guid.NewGuid()
            mdl.ReadFromEE()
            xml &= mdl.GetXML(CShort(i), 9)
        Next
        File.WriteAllText(Path.Combine(m_folder, name & "." & ECM_Application.AppFileType), xml & "</motorPrograms></application>")
    End Sub

    ''' <summary>
    ''' Lists the application files as the populate worker does, on this thread (Mono's WinForms
    ''' reports a worker's completion to the first UI thread of the process only), and selects a
    ''' program.
    ''' </summary>
    Private Sub SelectProgram(ByVal item As String)
        CallMember(m_form, "populateWorker_DoWork", Nothing, Nothing)
        CallMember(m_form, "populateWorker_RunWorkerCompleted", Nothing, Nothing)
        Member(Of ComboBox)(m_form, "cboProgram").SelectedItem = item
    End Sub

    ''' <summary>The motor's user memory as the stand-in holds it now.</summary>
    Private Function ReadMotor(ByVal mpt As UserMemory.ProductTypes) As UserMemory
        Dim motor As UserMemory = NewUserMemory(mpt)
        Assert.True(ProgramGlobals.App.ComPort.ReadUserMemory(motor), ProgramGlobals.App.ComPort.ErrorMessage)
        ProgramGlobals.App.ComPort.Disconnect()
        Return motor
    End Function

    ''' <summary>
    ''' Turns link mode on with a LinkMode.txt of these lines in its folder, lets the form run until
    ''' the file is processed, turns link mode off and gives the results file.
    ''' </summary>
    Private Function RunLinkMode(ParamArray lines() As String) As String
        Dim results As String = Path.Combine(m_folder, "LinkModeResults.txt")
        File.WriteAllLines(Path.Combine(m_folder, "LinkMode.txt"), lines)
        Member(Of MenuItem)(m_form, "mnuOptionsLinkMode").PerformClick()
        Dim deadline As Date = Now.AddSeconds(120)
        Do Until (File.Exists(results) AndAlso Status() = "LinkMode_Monitoring") OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.False(File.Exists(Path.Combine(m_folder, "LinkMode.txt")))
        Member(Of MenuItem)(m_form, "mnuOptionsLinkMode").PerformClick()
        Assert.Equal("Stopped", Status())
        Return File.ReadAllText(results)
    End Function

    ''' <summary>Answers each message box shown on this thread with OK.</summary>
    Private Function AnswerMessageBoxes() As Timer
        Dim answerer As New Timer With {.Interval = 100}
        AddHandler answerer.Tick, Sub()
                                      For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                          If box IsNot m_form AndAlso box.Modal Then
                                              box.DialogResult = DialogResult.OK
                                          End If
                                      Next
                                  End Sub
        answerer.Start()
        Return answerer
    End Function

    ''' <summary>The image of a motor new from the line: made on 14 Dec 2026, never programmed.</summary>
    Private Function NewMotorFile(ByVal serialNumber As Integer) As String
        Dim motor As UserMemory = NewUserMemory(UserMemory.ProductTypes.X13)
        motor.ByteValueAt("_nvMfrDate0") = 26
        motor.ByteValueAt("_nvMfrDate1") = 12
        motor.ByteValueAt("_nvMfrDate2") = 14
        motor.LongWordValueAt("_nvSerNum") = serialNumber
        motor.GUID_ee = Guid.Empty
        motor.RecalculateStoredChecksums()
        Dim motFile As String = Path.Combine(m_folder, serialNumber & ".mot")
        motor.SaveToMotorolaHexFile(motFile)
        Return motFile
    End Function

    ''' <summary>Programs a quantity of motors from cmdStartStop.</summary>
    Private Sub ProgramMotors(ByVal quantity As Integer)
        Member(Of NumericUpDown)(m_form, "nudQuantity").Value = quantity
        Using AnswerMessageBoxes()
            Member(Of Button)(m_form, "cmdStartStop").PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub SelectsAProgramFromTwoApplicationFiles()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1", "Blower 2")
            WriteApplication("Pumps", UserMemory.ProductTypes.X13, "Pump 1")

            SelectProgram("Pumps~Pump 1")

            Assert.Equal(3, Member(Of ComboBox)(m_form, "cboProgram").Items.Count)
            Assert.Equal("Pump 1", Member(Of ECM_Model)(m_form, "MtrPgm").MdlName)
            Assert.Equal("Notes of Pump 1", Member(Of TextBox)(m_form, "txtNotes").Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub ProgramsFoundTwiceInSubFoldersAreNotListed()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1", "Blower 2")
            Dim appFile As String = Path.Combine(m_folder, "Blowers." & ECM_Application.AppFileType)
            Directory.CreateDirectory(Path.Combine(m_folder, "Old"))
            File.Copy(appFile, Path.Combine(m_folder, "Old", Path.GetFileName(appFile)))
            ProgramGlobals.Settings.INCLUDE_SUB_FOLDERS = True

            Using AnswerMessageBoxes()
                SelectProgram("Blowers~Blower 1")
            End Using

            Assert.Equal(0, Member(Of ComboBox)(m_form, "cboProgram").Items.Count)
            Assert.False(ProgramGlobals.Settings.INCLUDE_SUB_FOLDERS)
        End Sub)
    End Sub

    <Fact>
    Public Sub FieldAdjustProgramIsRefusedOnAMotorWithoutAdjustMode()
        OnUiThread(Sub()
            Dim program As New UserMemory_MPT_29()
            program.ByteValueAt("_nvFeatureSet") = &HFF
            program.SetFieldAdjustableTaps(True)
            SetMember(m_form, "MtrPgm", New ECM_Model_MPT_29(program))
            Dim motor As New UserMemory_MPT_29()
            motor.ByteValueAt("_nvFeatureSet") = &HDF ' all but field adjust
            SetMember(m_form, "UserMemoryMotor", motor)

            Using AnswerMessageBoxes()
                Assert.False(CBool(CallMember(m_form, "EnsureControlMode", "", "")))
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub LinkModeProcessesOneLinkModeFile()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1")
            SelectProgram("Blowers~Blower 1")
            m_device.Start("X13", PORT)

            ' The stand-in's motor holds a program already; the file does not allow reprogramming it.
            Dim results As String = RunLinkMode("ALLOW_REPROGRAM=No")

            Assert.Contains(",Failure,", results)
            Assert.Contains("programmed before", results)
        End Sub)
    End Sub

    <Fact>
    Public Sub AllowReprogramYesFromSettingsLetsStartReprogramAMotor()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1", "Blower 2")
            ' The motor holds Blower 2 already.
            SelectProgram("Blowers~Blower 2")
            Dim motFile As String = Path.Combine(m_folder, "motor.mot")
            Member(Of ECM_Model)(m_form, "MtrPgm").EE.RecalculateStoredChecksums()
            Member(Of ECM_Model)(m_form, "MtrPgm").EE.SaveToMotorolaHexFile(motFile)
            m_device.Start("X13", PORT, motFile:=motFile)
            Member(Of ComboBox)(m_form, "cboProgram").SelectedItem = "Blowers~Blower 1"
            With ProgramGlobals.Settings
                .PRINT_LABEL = False
                .LICENCE_PATH = m_folder
                .LABEL_INFO_FILE_PATH = m_folder
            End With
            ' The port the dialog offers and saves is the stand-in's.
            ECM_ComPort_IO_Lib.My.MySettings.Default.COMMPORT = PORT
            Using answerer As Timer = AnswerMessageBoxes(), settings As New dlgSettings
                settings.Show()
                Member(Of ComboBox)(settings, "cboAllowReprogram").Text = "Yes"
                Member(Of Button)(settings, "cmdOk").PerformClick()
            End Using

            ProgramMotors(1)

            Assert.Equal("WaitingForDisconnect", Status())
            Assert.Equal(Member(Of ECM_Model)(m_form, "MtrPgm").EE.GUID_ee, ReadMotor(UserMemory.ProductTypes.X13).GUID_ee)
        End Sub)
    End Sub

    <Fact>
    Public Sub FrenchSavedFromSettingsRelabelsTheMenus()
        OnUiThread(Sub()
            ProgramGlobals.Settings.LANGUAGE = "FRANÇAISE"
            Dim mnuFile As MenuItem = Member(Of MenuItem)(m_form, "mnuFile")

            ' InitializeApplication checks the settings with a dlgSettings, which takes up the
            ' language, then relabels the form and its menus.
            Call New dlgSettings().Dispose()
            UserInterface.UpdateInterfaceMenu(mnuFile, "ECM_FactoryProgrammer.frmMain", GetType(frmMain).Assembly)

            Assert.Equal("&Fichier", mnuFile.Text)
            Assert.Equal("&Quitter", mnuFile.MenuItems(1).Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub FrenchChosenInSettingsRelabelsTheDialogAtItsSize()
        OnUiThread(Sub()
            Using settings As New dlgSettings
                settings.Show()
                Dim size As Drawing.Size = settings.ClientSize

                Member(Of ComboBox)(settings, "cboLanguageSelection").Text = "FRENCH"

                Assert.Equal("FRANÇAISE", Member(Of ComboBox)(settings, "cboLanguageSelection").Text)
                Assert.Equal("NON", Member(Of ComboBox)(settings, "cboAllowReprogram").Text)
                Assert.Equal(size, settings.ClientSize)
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub ProgramOfAnotherProductTypeIsRefused()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1")
            SelectProgram("Blowers~Blower 1")
            m_device.Start("ECM_5_0", PORT)
            Dim before() As Byte = ReadMotor(UserMemory.ProductTypes.ECM_5_0).vEE

            Dim results As String = RunLinkMode("ALLOW_REPROGRAM=Yes")

            Assert.Contains(",Failure,", results)
            Assert.Contains("ECM_5_0", results)
            Assert.Equal(before, ReadMotor(UserMemory.ProductTypes.ECM_5_0).vEE)
        End Sub)
    End Sub

    <Fact>
    Public Sub AuditReadsTheMotorAndNamesItsProgram()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1", "Blower 2")
            SelectProgram("Blowers~Blower 2")
            Dim program As UserMemory = Member(Of ECM_Model)(m_form, "MtrPgm").EE
            program.RecalculateStoredChecksums()
            Dim motFile As String = Path.Combine(m_folder, "motor.mot")
            program.SaveToMotorolaHexFile(motFile)
            m_device.Start("X13", PORT, motFile:=motFile)

            ' mnuFileAudit shows this report in a message box.
            Dim report As String = CStr(CallMember(m_form, "AuditAMotor"))

            Assert.Contains(": Blowers~Blower 2", report)
            Assert.Contains(program.GetMotorInfo(), report)
        End Sub)
    End Sub

    <Fact>
    Public Sub CableTestRunsUntilStopped()
        OnUiThread(Sub()
            m_device.Start("X13", PORT)
            Dim countAtStop As String = Nothing
            Dim cableTest As Button = Member(Of Button)(m_form, "cmdCableTest")
            Using stopper As New Timer With {.Interval = 50}
                AddHandler stopper.Tick, Sub()
                                             If countAtStop Is Nothing AndAlso Member(Of TextBox)(m_form, "txtCableTestCount").Text = "2" Then
                                                 countAtStop = "2"
                                                 cableTest.PerformClick()
                                             End If
                                         End Sub
                stopper.Start()
                cableTest.PerformClick()
            End Using

            Assert.Equal("2", countAtStop)
            Assert.Equal("Stopped", Status())
        End Sub)
    End Sub

    <Fact>
    Public Sub ProgramsOneMotorAndPrintsItsLabelToFile()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1")
            SelectProgram("Blowers~Blower 1")
            Dim program As ECM_Model = Member(Of ECM_Model)(m_form, "MtrPgm")
            program.EE.Label.ReportDefinition = "<DrawablePicture><DrawableText ContentType=""SerialNumber"" Text="""" /><DrawableText ContentType=""TextFromFile1"" Text="""" /></DrawablePicture>"
            File.WriteAllText(Path.Combine(m_folder, "LabelInfo.txt"), "TextFromFile1=Line 7" & vbLf)
            With ProgramGlobals.Settings
                .LABEL_INFO_FILE_PATH = m_folder
                .PRINT_LABEL = True
                .PRINT_TO_FILE = True
                .PRINT_TO_FILE_PATH = Path.Combine(m_folder, "label.txt")
            End With
            m_device.Start("X13", PORT, motFile:=NewMotorFile(1001))

            ProgramMotors(1)

            Assert.Equal("WaitingForDisconnect", Status())
            Dim motor As UserMemory = ReadMotor(UserMemory.ProductTypes.X13)
            Assert.Equal(program.EE.GUID_ee, motor.GUID_ee)
            Assert.Equal(1001, CInt(motor.LongWordValueAt("_nvSerNum")))
            Assert.Equal({motor.SerialNumberAsBase36, "Line 7"}, File.ReadAllLines(ProgramGlobals.Settings.PRINT_TO_FILE_PATH))
        End Sub)
    End Sub

    <Fact>
    Public Sub ProgramsABatchOfTwoMotorsPluggedInTurn()
        OnUiThread(Sub()
            WriteApplication("Blowers", UserMemory.ProductTypes.X13, "Blower 1")
            SelectProgram("Blowers~Blower 1")
            ProgramGlobals.Settings.PRINT_LABEL = False
            m_device.Start("X13", PORT, {NewMotorFile(1001), NewMotorFile(1002)})
            Dim swaps As Integer = 0
            ' The operator unplugs the motor programmed from the TIB and plugs in the next; the TIB stays on the port.
            Using operatorHand As New Timer With {.Interval = 200}
                AddHandler operatorHand.Tick, Sub()
                                              If (Status() = "WaitingForDisconnect" AndAlso swaps = 0) OrElse (Status() = "Programming" AndAlso swaps = 1) Then
                                                  m_device.SwapMotor()
                                                  swaps += 1
                                              End If
                                          End Sub
                operatorHand.Start()
                ProgramMotors(2)
            End Using

            Assert.Equal(2, swaps)
            Assert.Equal(2, Member(Of ProgressBar)(m_form, "pbBatchProgress").Value)
            Assert.Equal("WaitingForDisconnect", Status())
            Dim second As UserMemory = ReadMotor(UserMemory.ProductTypes.X13)
            Assert.Equal(1002, CInt(second.LongWordValueAt("_nvSerNum")))
            Assert.Equal(Member(Of ECM_Model)(m_form, "MtrPgm").EE.GUID_ee, second.GUID_ee)
        End Sub)
    End Sub

End Class
