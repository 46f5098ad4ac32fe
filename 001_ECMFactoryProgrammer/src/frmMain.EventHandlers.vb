' Handles the main form's menu, button, timer and help events for programming motors. The firmware
' menu items open App.ComPort, read one value, show it and disconnect. The start/stop and
' cable-test buttons either start work or set blnStopRequested, chosen by the current Status.
' Selecting a program resolves the combo entry to an ECM_Model held in MtrPgm, which both start
' and preview need. The link mode timer polls for a request file, loads its lines into
' LinkModeHashTable, programs one motor through ProgramMotors and then resumes polling.
Imports Microsoft.VisualBasic.FileIO
Imports System.Reflection
Imports System.Resources
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports C1.C1Report
Imports RBReports
Imports System.Threading
Imports ECM_Toolbox_Application
Imports ComPortLogControl
Imports SyvaRa

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Enum StatusEnum
        Programming
        CriticalProgramming
        Stopped
        LinkMode_Monitoring
        CableTesting
        WaitingForDisconnect
        ProgrammingError
        PrintingLabel
        ProgrammingCompleted
    End Enum

    <Flags()> _
    Private Enum VerificationRecoveryStatus
        VerificationPassed = 0
        VerificationFailed = 1
        RecoveryFileNotFound = 2
        RecoveryFileLoadFailure = 4
        RecoveryFileSaveFailure = 8
        MotorDidNotRespond = 16
        MotorFlashRequired = 32
    End Enum

    Private Sub mnuToolsReadProgModFirmwareRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsReadProgModFirmwareRev.Click
        Dim tibVersion As Integer

        tibVersion = 0

        ' Without a port object there is nothing to connect to, so the user is told to check the
        ' port settings and nothing else runs.
        If App Is Nothing OrElse App.ComPort Is Nothing Then
            MessageBox.Show(resManager.GetString("strUnableToAttemptConnectionToProgrammingInterfaceModule") & ControlChars.NewLine & ControlChars.NewLine & _
                resManager.GetString("strCheckCommPortSettingsAndTryAgain"), resManager.GetString("strProgInterfaceModuleFirmwareVersion"), MessageBoxButtons.OK)
            Exit Sub
        Else
            Cursor = Cursors.WaitCursor
            With App.ComPort
                ' The error text is cleared first so that the message shown on failure comes only
                ' from this attempt.
                .ClearErrorMessage()
                .ConnectToPI(True, False)
                ' --- attempt to read TIB version --- '
                tibVersion = .ReportTIBVersion()
                ' A version of 0 is treated as a failed read. Both branches restore the cursor
                ' before the dialog and disconnect after it, so the port is released either way.
                If tibVersion = 0 Then
                    Cursor = Cursors.Default
                    MessageBox.Show(resManager.GetString("strUnableToReadProgrammingInterfaceModuleFirmwareVersion") & ControlChars.NewLine & ControlChars.NewLine & _
                        App.ComPort.ErrorMessage, resManager.GetString("strProgInterfaceModuleFirmwareVersion"), MessageBoxButtons.OK)
                    .Disconnect(False)
                Else
                    Cursor = Cursors.Default
                    MessageBox.Show(resManager.GetString("strTheFirmwareVersionInTheCurrentlyConnectedProgrammingInterfaceModuleIs") & ControlChars.NewLine & ControlChars.NewLine & _
                        tibVersion.ToString(), resManager.GetString("strProgInterfaceModuleFirmwareVersion"), MessageBoxButtons.OK)
                    .Disconnect(False)
                End If

            End With
        End If
    End Sub

    Private Sub mnuToolsReadMotorFirmwareRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsReadMotorFirmwareRev.Click
        Dim sRevision As String

        sRevision = ""

        If App Is Nothing OrElse App.ComPort Is Nothing Then
            MessageBox.Show(resManager.GetString("strUnableToAttemptConnectionToMotor") & ControlChars.NewLine & ControlChars.NewLine & _
                resManager.GetString("strCheckCommPortSettingsAndTryAgain"), resManager.GetString("strMotorFirmwareVersion"), MessageBoxButtons.OK)
            Exit Sub
        Else
            Cursor = Cursors.WaitCursor
            With App.ComPort
                .ClearErrorMessage()
                .ConnectToPI(True, False)
                ' --- attempt to read motor firmware version --- '
                If Not .ReadFirmwareVersion(sRevision, True) Then
                    Cursor = Cursors.Default
                    MessageBox.Show(resManager.GetString("strUnableToReadMotorFirmwareVersion") & ControlChars.NewLine & ControlChars.NewLine & _
                        App.ComPort.ErrorMessage, resManager.GetString("strMotorFirmwareVersion"), MessageBoxButtons.OK)
                    .Disconnect(False)
                Else
                    Cursor = Cursors.Default
                    MessageBox.Show(resManager.GetString("strTheFirmwareVersionInTheCurrentlyConnectedMotorIs") & ControlChars.NewLine & ControlChars.NewLine & _
                        sRevision, resManager.GetString("strMotorFirmwareVersion"), MessageBoxButtons.OK)
                    .Disconnect(False)
                End If

            End With
        End If
    End Sub

    Private Sub mnuToolsEditECMErrorMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsEditECMErrorMessages.Click
        ' The editor opens only after the password check, and Using disposes the dialog once it
        ' closes.
        If PromptUserForPassword() Then
            Using frmEditMsgs As New frmECMErrorMessagesEditor
                frmEditMsgs.ShowDialog()
            End Using
        End If
    End Sub

    Private Sub mnuOptionsRefreshProgramList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsRefreshProgramList.Click
        ' The list is rebuilt through the populate timer rather than directly from this click.
        RestartListPopulateTimer(100)
    End Sub

    Private Sub tmrBlink_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrBlink.Tick
        ' --- toggle red-black --- '
        If lblStatus.BackColor = DefaultBackColor Then
            lblStatus.ForeColor = Color.Yellow
            lblStatus.BackColor = Color.Red
            lblStatusError.ForeColor = Color.Black
            lblStatusError.BackColor = DefaultBackColor
        Else
            lblStatus.ForeColor = Color.Black
            lblStatus.BackColor = DefaultBackColor
            lblStatusError.ForeColor = Color.Yellow
            lblStatusError.BackColor = Color.Red
        End If
    End Sub

    Private Sub tmrMotorDisconnect_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMotorDisconnect.Tick
        ' If the cable test fails, both this timer and the blink timer are stopped, so the status
        ' stops flashing and shows Stopped.
        If Not App.ComPort.TestCableConnections(64, UserMemory.ProductTypes.NONE) Then
            ' --- a bad cable or motor was disconnected, stop the program --- '
            tmrMotorDisconnect.Stop()
            tmrBlink.Stop()
            UpdateStatus(StatusEnum.Stopped)
        End If
    End Sub

    Private Sub RunPopulateTimerLogic()
        ' RunWorkerAsync throws if the worker is already busy, so a request that arrives mid-run
        ' is dropped rather than queued.
        If Not populateWorker.IsBusy Then
            populateWorker.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Matches the signature of a BackgroundWorker RunWorkerCompleted handler.
    ''' </summary>
    Public Delegate Sub RunWorkerCompletedDelegate(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    Private Sub mnuHelpFactPgmrHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpFactPgmrHelp.Click
        Help.ShowHelp(Me, HF, HelpNavigator.TableOfContents)
    End Sub

    Private Sub frmMain_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' With no mouse button down, help was asked for by key rather than by clicking a control,
        ' so the table of contents opens instead of a popup.
        If Control.MouseButtons = 0 Then Help.ShowHelp(Me, HF, HelpNavigator.TableOfContents) : hlpevent.Handled = True : Exit Sub

        ' Under the pointer, the control's tooltip text becomes the popup; a control with no
        ' tooltip gets no popup, but the event is still marked handled.
        Dim C As Control = GetChildAtPoint(PointToClient(hlpevent.MousePos))
        Dim Tip As String = ToolTip1.GetToolTip(C)

        If Tip <> "" Then
            Help.ShowPopup(C, Tip, hlpevent.MousePos())
        End If
        hlpevent.Handled = True
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' The license page is looked up in the entry assembly's folder and opened with the shell's
        ' default program for .htm files.
        System.Diagnostics.Process.Start(System.IO.Path.GetDirectoryName([System].Reflection.Assembly.GetEntryAssembly.Location) + "\license_agreement.htm")
    End Sub

    Private Sub cboProgram_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProgram.SelectedIndexChanged
        ' The item reads "AppName~ModelName"; the model is loaded from its application file.
        MtrPgm = Nothing
        If cboProgram.SelectedIndex >= 0 Then
            ' The limit of 2 keeps everything after the first delimiter as the model name, even if
            ' that name itself contains the delimiter.
            Dim Names() As String = cboProgram.SelectedItem.ToString().Split(DelimChar.ToCharArray(), 2)
            Dim modelFileCompiler As New SyvaRa.ECM_ModelFileCompiler
            ' Each selection re-enumerates the application files on disk and loads every
            ' application whose name matches. If several models share the name, the last one found
            ' wins.
            For Each ThisApp As SyvaRa.ECM_Application_Info In modelFileCompiler.EnumerateECMX13Applications(Globals.Settings.DATA_FILE_PATH, Globals.Settings.PROGRAMS_FILTER, Globals.Settings.INCLUDE_SUB_FOLDERS)
                If ThisApp.AppName = Names(0) Then
                    For Each Model As SyvaRa.ECM_Model In modelFileCompiler.LoadApplication(ThisApp).Models
                        If Model.MdlName = Names(1) Then MtrPgm = Model
                    Next
                End If
            Next
        End If
        ' Runs even when nothing is selected, so the summary reflects the cleared MtrPgm.
        DisplayProgramSummary()
    End Sub

    Private Sub cmdStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStartStop.Click
        ' While programming or printing, the button only requests a stop and refreshes the display
        ' for the current status. In any other state it starts programming the chosen quantity,
        ' but only if a program is selected.
        If Status = StatusEnum.Programming OrElse Status = StatusEnum.CriticalProgramming OrElse Status = StatusEnum.PrintingLabel Then
            blnStopRequested = True
            UpdateStatus(Status)
        ElseIf MtrPgm IsNot Nothing Then
            ProgramMotors(CInt(nudQuantity.Value))
        End If
    End Sub

    Private Sub cmdCableTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCableTest.Click
        If Status = StatusEnum.CableTesting Then
            blnStopRequested = True
            UpdateStatus(StatusEnum.CableTesting)
        Else
            ' The count is reset and the stop flag cleared before starting, since the flag may
            ' still be True from an earlier stop request.
            txtCableTestCount.Text = "0"
            blnStopRequested = False
            StartCableTests()
        End If
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        ' Does nothing when no program is selected; the label definition comes from the selected
        ' model's EE data.
        If MtrPgm IsNot Nothing Then PrintLabel(MtrPgm.EE.Label, True)
    End Sub

    Private Sub mnuFileAudit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileAudit.Click
        ' An empty report means AuditAMotor has already shown why.
        Dim Report As String = AuditAMotor()
        ' The cursor is restored whatever the audit returned.
        Cursor = Cursors.Default
        If Report <> "" Then MessageBox.Show(Report, resManager.GetString("strAuditMotor"), MessageBoxButtons.OK)
    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        ' The dialog title comes from the menu text with the '&' accelerator marker removed and
        ' trailing dots trimmed, so "&About..." becomes "About".
        MessageBox.Show(Me.Text & ControlChars.NewLine & ControlChars.NewLine & App.CustomerName & ControlChars.NewLine & App.License.ExpirationDate.ToShortDateString(), _
                        mnuHelpAbout.Text.Replace("&", "").TrimEnd("."c), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub mnuOptionsCaptureSerialTraffic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsCaptureSerialTraffic.Click
        ' The port library reads its own setting for each line it sends or receives.
        mnuOptionsCaptureSerialTraffic.Checked = Not mnuOptionsCaptureSerialTraffic.Checked
        ECM_ComPort_IO_Lib.My.MySettings.Default.LOG_SERIAL_TRAFFIC = mnuOptionsCaptureSerialTraffic.Checked
        ' Saving makes the capture choice last beyond this session as well as take effect now.
        ECM_ComPort_IO_Lib.My.MySettings.Default.Save()
    End Sub

    Private Sub mnuOptionsLinkMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsLinkMode.Click
        mnuOptionsLinkMode.Checked = Not mnuOptionsLinkMode.Checked
        EnableDisableLinkMode()
    End Sub

    ''' <summary>
    ''' Follows mnuOptionsLinkMode: checked starts watching for the link mode file (tmrLinkMode)
    ''' and shows the monitoring status; unchecked stops the timer and returns to Stopped.
    ''' </summary>
    Private Sub EnableDisableLinkMode()
        If mnuOptionsLinkMode.Checked Then
            tmrLinkMode.Start()
            UpdateStatus(StatusEnum.LinkMode_Monitoring)
        Else
            tmrLinkMode.Stop()
            UpdateStatus(StatusEnum.Stopped)
        End If
    End Sub

    Private Sub mnuOptionsResetCableWear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsResetCableWear.Click
        If PromptUserForPassword() Then
            ' The progress bar, the stored CABLE_COUNT and the written configuration are all
            ' zeroed. The log entry records the new count and the bar's Maximum as the threshold.
            pbCableWearIndicator.Value = 0
            Globals.Settings.CABLE_COUNT = 0
            Globals.App.WriteCurrentConfigData()
            Logger.LogEvent(cLogger.EventCategory.SystemEntry, cLogger.ErrorCategory.NoError, "", "", "", resManager.GetString("strCableCount") & "0, " & resManager.GetString("strThresholdAt") & pbCableWearIndicator.Maximum & ".")
        End If
    End Sub

    Private Sub mnuOptionsViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsViewLog.Click
        ' Opens the log file with whatever program the shell associates with its type.
        Process.Start(Logger.FullLogFilename)
    End Sub

    Private Sub mnuOptionsViewSerialLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsViewSerialLog.Click
        txtLog.Visible = Not txtLog.Visible
        ' The menu check mark mirrors the log box's visibility, so the two cannot drift apart.
        mnuOptionsViewSerialLog.Checked = txtLog.Visible
    End Sub

    Private Sub nudQuantity_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudQuantity.Validating
        'don't allow values higher than the defined max
        If nudQuantity.Value > nudQuantity.Maximum Then
            nudQuantity.Value = nudQuantity.Maximum
        End If
    End Sub

    Private Sub tmrLinkMode_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLinkMode.Tick
        ' The link mode file asks for one motor to be programmed with the selected program; its
        ' KEY=value lines are the options for that motor (ALLOW_REPROGRAM). The results go to the
        ' link mode output file.
        Dim LinkFile As String = NormalizePath(Globals.Settings.LINK_MODE_FILE_PATH) & Globals.Settings.LINK_MODE_FILE_NAME
        If IO.File.Exists(LinkFile) Then
            ' The timer is stopped first, so no second tick can start another run while this
            ' request is being programmed.
            tmrLinkMode.Stop()
            ' Options from an earlier request are cleared so they cannot carry over.
            LinkModeHashTable.Clear()
            For Each Line As String In IO.File.ReadAllLines(LinkFile)
                ' The key is the text before the first '=', trimmed and upper-cased; the value is
                ' everything after it, trimmed. For example, " allow_reprogram = yes=1" gives key
                ' "ALLOW_REPROGRAM" and value "yes=1". Lines without '=' are skipped, and a
                ' repeated key keeps its last value.
                If Line.Contains("=") Then LinkModeHashTable(Line.Split("="c)(0).Trim().ToUpper()) = Line.Substring(Line.IndexOf("="c) + 1).Trim()
            Next
            ' The request file is deleted before programming so the same request is not picked up
            ' again on a later tick.
            IO.File.Delete(LinkFile)
            ProgramMotors(1)
            ' Polling resumes only if link mode is still checked; if it was switched off during
            ' programming, the timer stays stopped.
            If mnuOptionsLinkMode.Checked Then EnableDisableLinkMode()
        End If
    End Sub
End Class
