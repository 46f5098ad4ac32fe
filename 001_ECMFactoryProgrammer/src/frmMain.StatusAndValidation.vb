Imports System.Threading
Imports System.IO
Imports System.Drawing.Printing
Imports COM_Port_Log.COM_Port_Log_Control
Imports System.Configuration
Imports The_Motor_Doctor.The_Motor_Doctor
Imports FentaFen.Framework.UI
Imports Motors.Licensing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the BackgroundWorker thread. Timer access goes through the invoke helpers, and
    ''' programList is read by the completed handler only after this returns.
    ''' </summary>
    Private Sub populateWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles populateWorker.DoWork

        Dim EnumAppCollection As SyvaRa.ECM_Application_Infos
        Dim ThisApp As SyvaRa.ECM_Application_Info
        Dim modelFileCompiler As New SyvaRa.ECM_ModelFileCompiler
        Dim FirstString As String
        Dim SecondString As String

        ' From the worker thread this only posts the disable to the UI thread. It takes effect
        ' when the UI thread processes it, not before this line returns.
        DisableListPopulateTimer()

        Try

            ' Pass specific parameters to the model file enumerator
            SyvaRa.ECM_ModelFileCompiler.ForeignProgramAllowed = Globals.App.CanAccessForeignPrograms
            SyvaRa.ECM_ModelFileCompiler.ZALVOLORUser = Globals.App.ForInternalUse
            SyvaRa.ECM_ModelFileCompiler.Customer = Globals.App.CustomerName
            SyvaRa.ECM_ModelFileCompiler.AlternativeNames = Globals.App.AlternativeCustomerNames

            ' These compiler settings are Shared, so they apply to every ECM_ModelFileCompiler,
            ' not only modelFileCompiler here. All of them are set before
            ' EnumerateECMX13Applications is called.
            SetSchemaVersions()

            ' Loop through each application and model contained in the selected folder
            programList.Clear()
            EnumAppCollection = modelFileCompiler.EnumerateECMX13Applications(Globals.Settings.DATA_FILE_PATH, _
                                                                              Globals.Settings.PROGRAMS_FILTER, Globals.Settings.INCLUDE_SUB_FOLDERS)
            For Each ThisApp In EnumAppCollection
                For Each ThisModel As SyvaRa.ECM_Model_Info In ThisApp.ModelInfos
                    ' Only add production models to the list
                    If ThisModel.PubStatus = SyvaRa.ECM_Model.PubState.Published Then
                        ' The "~"-joined name is what appears in cboProgram and what the duplicate
                        ' check compares.
                        programList.Add(ThisApp.AppName & DelimChar & ThisModel.MdlName)
                    End If
                Next
            Next

            ' Check for duplicate files (only when subfolders are included in our directory searches)
            If Globals.Settings.INCLUDE_SUB_FOLDERS = True Then
                ' With fewer than two entries this loop does not run and no duplicate check
                ' happens.
                For Index = 1 To programList.Count - 1
                    FirstString = programList(Index - 1)
                    ' IndexOf returns the first position of FirstString, so this compares the
                    ' entry right after that first occurrence. With "A~M1", "A~M1", "B~M2", Index
                    ' 1 gives FirstString "A~M1" at position 0 and SecondString "A~M1" at position
                    ' 1, which counts as a duplicate.
                    SecondString = programList(programList.IndexOf(FirstString) + 1)
                    If FirstString.Equals(SecondString) OrElse programList.IndexOf(FirstString, Index) >= 0 Then
                        ' Sub-folder search stays off after this, so later populates only look in
                        ' the top folder.
                        Globals.Settings.INCLUDE_SUB_FOLDERS = False
                        ' The list is emptied so the completed handler fills cboProgram with
                        ' nothing rather than with duplicate names.
                        programList.Clear()
                        MsgBox(resManager.GetString("strDuplicateFilesErrorMsg1") & ControlChars.NewLine & ControlChars.NewLine & resManager.GetString("strDuplicateFilesErrorMsg2"), _
                        MsgBoxStyle.Critical, resManager.GetString("strDuplicateFilesError"))
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are only logged. programList keeps whatever was added before the failure, and
            ' the completed handler still shows it.
            Globals.Logger.LogEvent(LogEventCategory:=cLogger.EventCategory.GeneralEntry, LogErrorCategory:=cLogger.ErrorCategory.SystemError, serialNumber:=String.Empty, model:=String.Empty, group:="", notes:=ex.Message)
        Finally
            'For some reason the timer WILL get disabled and we have tried to enable it
            'but have not been able to track down why.  It might be easier to start it
            'when program start is done and just let it rip basically... but then reprogoramming
            'will be tricky..
            RestartListPopulateTimer(updateInterval) 'index to the next hour
        End Try

    End Sub

    ''' <summary>
    ''' Interval is in milliseconds, and the populate worker passes updateInterval, 3600*1000, which is one hour.
    ''' From another thread the call is queued with BeginInvoke and returns immediately.
    ''' </summary>
    Private Sub RestartListPopulateTimer(ByVal interval As Integer)
        'Here we need to make sure that the UI elements are being accessed via the GUI thread
        'because this code is called from a different thread than the GUI.
        If InvokeRequired Then
            BeginInvoke(New Action(Of Integer)(AddressOf RestartListPopulateTimer), interval)
        Else
            If populateTimer IsNot Nothing Then
                populateTimer.Interval = interval
                populateTimer.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' This helper function simply handles the invoke required calls for disabling the list
    ''' populate timer.
    ''' </summary>
    Private Sub DisableListPopulateTimer()
        'Here we need to make sure that the UI elements are being accessed via the GUI thread
        'because this code is called from a different thread than the GUI.
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf DisableListPopulateTimer))
        Else
            If populateTimer IsNot Nothing Then
                populateTimer.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler fills the program list control with the programs found in the
    ''' selected folder.
    ''' </summary>
    Private Sub populateWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles populateWorker.RunWorkerCompleted
        Dim f As RunWorkerCompletedDelegate
        Dim ExistingText As String


        'Here we need to make sure that the UI elements are being accessed via the GUI thread
        'because this code is called from a different thread than the GUI.
        If cboProgram.InvokeRequired Then
            'call a delegate to invoke the proper thread.
            f = New RunWorkerCompletedDelegate(AddressOf populateWorker_RunWorkerCompleted)
            ' Invoke blocks until the re-entered handler finishes on the UI thread, then execution
            ' continues below on this thread.
            Invoke(f, New Object() {sender, e})
        Else
            'save the program selected by the user  
            ExistingText = cboProgram.Text
            'now flush all the rest of the info.
            'Make sure to clear the control on the GUI thread
            Me.cboProgram.Items.Clear()

            ' Entries have the form "AppName~ModelName", the same form built in DoWork.
            For Each AppName As String In programList
                Me.cboProgram.Items.Add(AppName)
            Next
            ' Restores the text shown before the clear, so a reload does not wipe the operator's
            ' choice.
            cboProgram.Text = ExistingText
        End If
        'notify that the wait is over.
        fileListPopulatedSema.Set()
    End Sub


    ''' <summary>
    ''' This subroutine updates the application status and control enable/disable status
    ''' based on the current operating state of the program.
    ''' </summary>
    ''' <param name="State">The current or new state of the application.</param>
    Private Sub UpdateStatus(ByVal State As frmMain.StatusEnum)
        ' There is no InvokeRequired check here, so callers must already be on the UI thread.
        Status = State
        Select Case Status

            Case StatusEnum.Stopped

                ' Clear the second string for the next operation
                StatusMsgLine2 = ""

                ' Clear the flag to indicate stop was not requested by the user
                blnStopRequested = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatus.Text = resManager.GetString("strReady")
                cmdStartStop.Text = resManager.GetString("strStart")
                cmdStartStop.ImageIndex = 0
                txtCableTestCount.Text = ""

                ' Update Enable/Disable status of the controls
                cmdStartStop.Enabled = True
                ' Batch quantity and the cable test are only offered when
                ' Globals.CorrectTIBVersion is set.
                If (Globals.CorrectTIBVersion) Then
                    nudQuantity.Enabled = True
                    cmdCableTest.Enabled = True
                Else
                    nudQuantity.Enabled = False
                    cmdCableTest.Enabled = False
                End If
                cboProgram.Enabled = True
                cmdPreview.Enabled = True
                mnuFile.Enabled = True
                mnuFileAudit.Enabled = True
                mnuOptions.Enabled = True
                mnuOptionsLinkMode.Enabled = True
                mnuOptionsResetCableWear.Enabled = True
                mnuOptionsSettings.Enabled = True
                mnuOptionsViewLog.Enabled = True
                mnuTools.Enabled = True
                mnuToolsReadProgModFirmwareRev.Enabled = True
                mnuToolsReadMotorFirmwareRev.Enabled = True
                mnuHelp.Enabled = True

                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusProgramming.BackColor = System.Windows.Forms.Control.DefaultBackColor

            Case StatusEnum.ProgrammingCompleted

                ' Clear the second string for the next operation
                StatusMsgLine2 = ""

                ' Clear the flag to indicate stop was not requested by the user
                blnStopRequested = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatus.Text = resManager.GetString("strReady")
                ' The Stopped state leaves lblStatusCompleted alone, so this green stays lit until
                ' Programming, ProgrammingError or another state that resets it.
                lblStatusCompleted.BackColor = Color.Green
                cmdStartStop.Text = resManager.GetString("strStart")
                cmdStartStop.ImageIndex = 0
                txtCableTestCount.Text = ""

                ' Update Enable/Disable status of the controls
                cmdStartStop.Enabled = True
                If (Globals.CorrectTIBVersion) Then
                    nudQuantity.Enabled = True
                    cmdCableTest.Enabled = True
                Else
                    nudQuantity.Enabled = False
                    cmdCableTest.Enabled = False
                End If
                cboProgram.Enabled = True
                cmdPreview.Enabled = True
                mnuFile.Enabled = True
                mnuFileAudit.Enabled = True
                mnuOptions.Enabled = True
                mnuOptionsLinkMode.Enabled = True
                mnuOptionsResetCableWear.Enabled = True
                mnuOptionsSettings.Enabled = True
                mnuOptionsViewLog.Enabled = True
                mnuTools.Enabled = True
                mnuToolsReadProgModFirmwareRev.Enabled = True
                mnuToolsReadMotorFirmwareRev.Enabled = True
                mnuHelp.Enabled = True

                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusProgramming.BackColor = System.Windows.Forms.Control.DefaultBackColor

            Case StatusEnum.ProgrammingError

                ' Clear the second string for the next operation
                StatusMsgLine2 = ""

                ' Clear the flag to indicate stop was not requested by the user
                blnStopRequested = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatus.Text = resManager.GetString("strProgrammingError")
                cmdStartStop.Text = resManager.GetString("strStart")
                cmdStartStop.ImageIndex = 0
                txtCableTestCount.Text = ""

                ' Update Enable/Disable status of the controls
                cmdStartStop.Enabled = True
                If (Globals.CorrectTIBVersion) Then
                    nudQuantity.Enabled = True
                    cmdCableTest.Enabled = True
                Else
                    nudQuantity.Enabled = False
                    cmdCableTest.Enabled = False
                End If
                cboProgram.Enabled = True
                cmdPreview.Enabled = True
                mnuFile.Enabled = True
                mnuFileAudit.Enabled = True
                mnuOptions.Enabled = True
                mnuOptionsLinkMode.Enabled = True
                mnuOptionsResetCableWear.Enabled = True
                mnuOptionsSettings.Enabled = True
                mnuOptionsViewLog.Enabled = True
                mnuTools.Enabled = True
                mnuToolsReadProgModFirmwareRev.Enabled = True
                mnuToolsReadMotorFirmwareRev.Enabled = True
                mnuHelp.Enabled = True

                lblStatusCompleted.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Yellow
                lblStatusError.BackColor = Color.Red
                lblStatusProgramming.BackColor = System.Windows.Forms.Control.DefaultBackColor

                ' Check if we should be blinking the error color
                If Globals.Settings.BLINK_ON_ERROR Then
                    ' Once started, the blink only stops when the state moves to Programming.
                    ' Other states leave tmrBlink running.
                    tmrBlink.Interval = intBlinkInterval
                    tmrBlink.Start()
                End If

            Case StatusEnum.WaitingForDisconnect

                ' Clear the second string for the next operation
                StatusMsgLine2 = ""

                ' Update Enable/Disable status of the controls
                nudQuantity.Enabled = False
                cboProgram.Enabled = False
                cmdPreview.Enabled = False
                mnuFile.Enabled = False
                mnuFileAudit.Enabled = False
                mnuOptions.Enabled = False
                mnuTools.Enabled = False
                mnuToolsReadProgModFirmwareRev.Enabled = False
                mnuToolsReadMotorFirmwareRev.Enabled = False
                mnuHelp.Enabled = False
                cmdCableTest.Enabled = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusCompleted.BackColor = Color.Green
                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusProgramming.BackColor = System.Windows.Forms.Control.DefaultBackColor

                ' Overrides the black set above, so the waiting message is shown in green.
                lblStatus.ForeColor = Color.Green
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatus.Text = resManager.GetString("strWaitingForCableDisconnect")
                cmdStartStop.Text = resManager.GetString("strStart")
                cmdStartStop.ImageIndex = 0
                cmdStartStop.Enabled = False

                ' StatusMsgLine2 was cleared at the start of this case, so this adds an empty
                ' second line.
                lblStatus.Text = lblStatus.Text & ControlChars.NewLine & StatusMsgLine2

            Case StatusEnum.Programming

                ' Update Enable/Disable status of the controls
                tmrBlink.Stop()
                nudQuantity.Enabled = False
                cboProgram.Enabled = False
                cmdPreview.Enabled = False
                mnuFile.Enabled = False
                mnuFileAudit.Enabled = False
                mnuOptions.Enabled = False
                mnuTools.Enabled = False
                mnuToolsReadProgModFirmwareRev.Enabled = False
                mnuToolsReadMotorFirmwareRev.Enabled = False
                mnuHelp.Enabled = False
                cmdCableTest.Enabled = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusCompleted.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusProgramming.BackColor = Color.Yellow

                ' blnStopRequested is cleared only by Stopped, ProgrammingCompleted,
                ' ProgrammingError and LinkMode_Monitoring. The stopping texts therefore persist
                ' through the other states until one of those is reached.
                If blnStopRequested Then
                    ' In link mode the Start/Stop button is never enabled in this state.
                    If mnuOptionsLinkMode.Checked Then
                        lblStatus.Text = resManager.GetString("strLinkModeStopping")
                        cmdStartStop.Text = resManager.GetString("strStart")
                        cmdStartStop.ImageIndex = 0
                        cmdStartStop.Enabled = False
                    Else
                        lblStatus.Text = resManager.GetString("strStopping")
                        cmdStartStop.Text = resManager.GetString("strStopping")
                        cmdStartStop.Enabled = False
                    End If
                Else
                    If mnuOptionsLinkMode.Checked Then
                        lblStatus.Text = resManager.GetString("strLinkModeProgrammingInProgress")
                        cmdStartStop.Text = resManager.GetString("strStart")
                        cmdStartStop.ImageIndex = 0
                        cmdStartStop.Enabled = False
                    Else
                        lblStatus.Text = resManager.GetString("strProgrammingInProgress")
                        cmdStartStop.Text = resManager.GetString("strStop")
                        cmdStartStop.ImageIndex = 1
                        cmdStartStop.Enabled = True
                    End If
                End If

                lblStatus.Text = lblStatus.Text & ControlChars.NewLine & StatusMsgLine2

            ' Unlike the neighbouring states, this one does not clear StatusMsgLine2, so a second
            ' line set by the caller is appended.
            Case StatusEnum.CriticalProgramming
                lblStatus.ForeColor = Color.Red
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatus.Text = resManager.GetString("strCriticalOperationInProgress") & ControlChars.NewLine & resManager.GetString("strDoNotDisconnectTheMotor")
                ' Update Enable/Disable status of the controls
                nudQuantity.Enabled = False
                cboProgram.Enabled = False
                cmdPreview.Enabled = False
                mnuFile.Enabled = False
                mnuFileAudit.Enabled = False
                mnuOptions.Enabled = False
                mnuHelp.Enabled = False
                mnuTools.Enabled = False
                mnuToolsReadProgModFirmwareRev.Enabled = False
                mnuToolsReadMotorFirmwareRev.Enabled = False
                cmdCableTest.Enabled = False
                lblStatusCompleted.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusProgramming.BackColor = Color.Yellow

                If blnStopRequested Then
                    If mnuOptionsLinkMode.Checked Then
                        cmdStartStop.Text = resManager.GetString("strStart")
                        cmdStartStop.ImageIndex = 0
                        cmdStartStop.Enabled = False
                    Else
                        cmdStartStop.Text = resManager.GetString("strStopping")
                        cmdStartStop.ImageIndex = 1
                        cmdStartStop.Enabled = False
                    End If
                Else
                    If mnuOptionsLinkMode.Checked Then
                        cmdStartStop.Text = resManager.GetString("strStart")
                        cmdStartStop.ImageIndex = 0
                        cmdStartStop.Enabled = False
                    Else
                        cmdStartStop.Text = resManager.GetString("strStop")
                        cmdStartStop.ImageIndex = 1
                        cmdStartStop.Enabled = True
                    End If
                End If

                lblStatus.Text = lblStatus.Text & ControlChars.NewLine & StatusMsgLine2

            Case StatusEnum.LinkMode_Monitoring

                ' Clear the second string for the next operation
                StatusMsgLine2 = ""

                ' Clear the flag to indicate stop was not requested by the user
                blnStopRequested = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                ' The status quotes the link mode name and names the file being watched.
                lblStatus.Text = """" & resManager.GetString("strLinkMode") & """. " & ControlChars.NewLine & resManager.GetString("strMonitoringFor") & " " & Globals.Settings.LINK_MODE_FILE_NAME & "."
                cmdStartStop.Text = resManager.GetString("strStart")
                cmdStartStop.ImageIndex = 0
                txtCableTestCount.Text = ""

                ' Update Enable/Disable status of the controls
                cmdStartStop.Enabled = False
                nudQuantity.Enabled = False
                cmdCableTest.Enabled = False
                cboProgram.Enabled = False
                cmdPreview.Enabled = False
                ' File and Options stay enabled along with mnuOptionsLinkMode, so the operator can
                ' still leave link mode.
                mnuFile.Enabled = True
                mnuFileAudit.Enabled = False
                mnuOptions.Enabled = True
                mnuOptionsLinkMode.Enabled = True
                mnuOptionsResetCableWear.Enabled = False
                mnuOptionsSettings.Enabled = False
                mnuOptionsViewLog.Enabled = False
                mnuHelp.Enabled = False
                mnuTools.Enabled = False
                mnuToolsReadProgModFirmwareRev.Enabled = False
                mnuToolsReadMotorFirmwareRev.Enabled = False

            Case StatusEnum.CableTesting
                ' Update Enable/Disable status of the controls
                nudQuantity.Enabled = False
                cboProgram.Enabled = False
                cmdPreview.Enabled = False
                mnuFile.Enabled = False
                mnuFileAudit.Enabled = False
                mnuOptions.Enabled = False
                mnuTools.Enabled = False
                mnuToolsReadProgModFirmwareRev.Enabled = False
                mnuToolsReadMotorFirmwareRev.Enabled = False
                mnuHelp.Enabled = False
                cmdStartStop.Enabled = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusCompleted.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusProgramming.BackColor = System.Windows.Forms.Control.DefaultBackColor

                If Not blnStopRequested Then
                    ' During a cable test, cmdCableTest acts as its Stop button and is enabled
                    ' only with the correct TIB version.
                    cmdCableTest.Text = resManager.GetString("strStop")
                    cmdCableTest.ImageIndex = 1
                    If Globals.CorrectTIBVersion Then
                        cmdCableTest.Enabled = True
                    Else
                        cmdCableTest.Enabled = False
                    End If
                Else
                    cmdCableTest.Text = resManager.GetString("strStopping")
                    cmdCableTest.ImageIndex = 1
                    cmdCableTest.Enabled = False
                End If

                ' lblStatus.Text is not reset in this state, so each call appends StatusMsgLine2
                ' to the text already shown.
                lblStatus.Text = lblStatus.Text & ControlChars.NewLine & StatusMsgLine2

            Case StatusEnum.PrintingLabel
                ' Clear the second string for the next operation
                StatusMsgLine2 = ""

                ' Update Enable/Disable status of the controls
                nudQuantity.Enabled = False
                cboProgram.Enabled = False
                cmdPreview.Enabled = False
                mnuFile.Enabled = False
                mnuFileAudit.Enabled = False
                mnuOptions.Enabled = False
                mnuTools.Enabled = False
                mnuToolsReadProgModFirmwareRev.Enabled = False
                mnuToolsReadMotorFirmwareRev.Enabled = False
                mnuHelp.Enabled = False
                cmdCableTest.Enabled = False

                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusCompleted.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusError.ForeColor = Color.Black
                lblStatusError.BackColor = System.Windows.Forms.Control.DefaultBackColor
                lblStatusProgramming.BackColor = Color.Yellow

                If blnStopRequested Then
                    If mnuOptionsLinkMode.Checked Then
                        lblStatus.Text = resManager.GetString("strLinkModeStopping")
                        cmdStartStop.Text = resManager.GetString("strStart")
                        cmdStartStop.ImageIndex = 0
                        cmdStartStop.Enabled = False
                    Else
                        lblStatus.Text = resManager.GetString("strStopping")
                        cmdStartStop.Text = resManager.GetString("strStopping")
                        cmdStartStop.Enabled = False
                    End If
                Else
                    If mnuOptionsLinkMode.Checked Then
                        lblStatus.Text = resManager.GetString("strLinkModePrintingLabel")
                        cmdStartStop.Text = resManager.GetString("strStart")
                        cmdStartStop.ImageIndex = 0
                        cmdStartStop.Enabled = False
                    Else
                        lblStatus.Text = resManager.GetString("strPrintingLabel")
                        cmdStartStop.Text = resManager.GetString("strStop")
                        cmdStartStop.ImageIndex = 1
                        cmdStartStop.Enabled = True
                    End If
                End If

                lblStatus.Text = lblStatus.Text & ControlChars.NewLine & StatusMsgLine2
        End Select

        ' DoEvents repaints the new state at once. It also lets other queued UI events, such as
        ' clicks, run before this returns.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' This subroutine updates the progress bars and labels based on the
    ''' current point of operation.
    ''' </summary>
    ''' <param name="CurVal">Current point of operation within the batch of motors.</param>
    ''' <param name="BatchSize">Total number of motors in the batch.</param>
    Private Sub UpdateProgress(ByVal CurVal As Long, ByVal BatchSize As Long)
        ' Determine whether we are programming a batch or a single motor

        ' Check for batch programming
        If BatchSize >= 2 Then
            ' Set the maximum value of the progress bar to be the number of motors
            ' we are attempting to program
            pbBatchProgress.Maximum = BatchSize
            pbBatchProgress.Minimum = 0

            ' Advance the progress bar and label for the completion of the current point
            If CurVal <= BatchSize Then
                ' A ProgressBar throws if Value is outside Minimum..Maximum, so a CurVal past
                ' BatchSize leaves the bar where it was. With CurVal 3 and BatchSize 10, the label
                ' ends in "3 of 10".
                pbBatchProgress.Value = CurVal
            End If
            pbBatchProgress.Visible = True

            lblBatchProgress.Text = resManager.GetString("strBatchProgress") & ": " & CurVal & " " & resManager.GetString("strOf") & " " & BatchSize
            lblBatchProgress.Visible = True
        Else
            ' Set the maximum value of the progress bar to be the number of motors
            ' we are attempting to program
            pbBatchProgress.Maximum = BatchSize
            pbBatchProgress.Minimum = 0

            ' Advance the progress bar and label for the completion of the current point
            If CurVal <= BatchSize Then
                ' For a single motor the bar is still kept in range, but it is hidden along with
                ' its label.
                pbBatchProgress.Value = CurVal
            End If
            pbBatchProgress.Visible = False

            lblBatchProgress.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' This subroutine increments the cable count.
    ''' </summary>
    Private Sub IncrementCableCount()
        ' This check runs before the increment, so the saved and logged count is the value before
        ' this use. At 20, the count 20 is written and the bar then moves to 21. The very first
        ' call, at 0, also writes.
        If pbCableWearIndicator.Value Mod 10 = 0 Then
            Globals.Settings.CABLE_COUNT = pbCableWearIndicator.Value

            ' Write out current configuration data
            Globals.App.WriteCurrentConfigData()

            Globals.Logger.LogEvent(LogEventCategory:=cLogger.EventCategory.SystemEntry, LogErrorCategory:=cLogger.ErrorCategory.NoError, _
                                    serialNumber:="", model:="", group:="", notes:=resManager.GetString("strCableCount") & pbCableWearIndicator.Value & ", " & _
                                                                           resManager.GetString("strThresholdAt") & pbCableWearIndicator.Maximum & ".")
        End If

        ' Increment the cable wear progress bar
        If pbCableWearIndicator.Value < pbCableWearIndicator.Maximum Then
            pbCableWearIndicator.Value += 1
        End If
    End Sub

    ''' <summary>
    ''' Updates the various fields on the form based on the program selected by the user.
    ''' </summary>
    Private Sub DisplayProgramSummary()

        ' With nothing selected, the fields are blanked and MtrPgm is not read.
        If cboProgram.SelectedIndex < 0 Then
            txtHP.Text = ""
            txtNotes.Text = ""
            txtVoltage.Text = ""
            Return
        End If

        ' Assign the text to the TextBox control
        txtNotes.Text = MtrPgm.Notes
        txtHP.Text = MtrPgm.EE.RptHorsepower
        txtVoltage.Text = MtrPgm.EE.DisplayExpectedVoltage
    End Sub

    ''' <summary>
    ''' This function prompts the user for a password, if necessary.
    ''' </summary>
    ''' <returns>A boolean value indicating whether or not the user entered
    ''' the correct password.</returns>
    Private Function PromptUserForPassword() As Boolean
        ' Determine whether or not a password is to be accepted
        If Globals.Settings.PASSWORD = "" Then
            ' An empty PASSWORD setting means no prompt at all.
            Return True
        Else
            ' Load a password dialog
            Using dlgPasswordForm As New dlgPassword()

            ' Prompt the user for a password
            If dlgPasswordForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Return True
            Else
                Return False
            End If
            End Using
        End If
    End Function

    ''' <summary>
    ''' This function determines whether a user can reprogram an
    ''' ECMPlus motor that has previously been programmed. User can either be
    ''' prompted before reprogramming each previously programmed motor, or
    ''' allow reprogramming without prompting.
    ''' </summary>
    ''' <returns>Boolean flag indicating whether programming of the motor is permitted.</returns>
    Private Function AllowReprogram() As Boolean
        If Not mnuOptionsLinkMode.Checked Then
            ' Determine policy regarding reprogramming of the motor
            Select Case Globals.Settings.ALLOW_REPROGRAM
                Case resManager.GetString("strYes").ToUpper
                    ' Allow the user to reprogram the motor
                    Return True
                Case resManager.GetString("strPrompt").ToUpper
                    ' Prompt the user, before reprogramming, for each subsequent
                    ' motor programmed
                    If MessageBox.Show(resManager.GetString("strMotorPreviouslyProgrammed") & ControlChars.NewLine & resManager.GetString("strOverwriteProgramming"), resManager.GetString("strAllowReprogram"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Return True
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        Else
            ' In link mode the policy comes from LinkModeHashTable. A missing key denies, and both
            ' sides are uppercased before comparing.
            If LinkModeHashTable.Contains("ALLOW_REPROGRAM") Then
                If CStr(LinkModeHashTable("ALLOW_REPROGRAM")).ToUpper = resManager.GetString("strYes").ToUpper Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    Private Sub CleanUpMotorolaFiles()
        Dim FileName As String
        ' GetFiles searches only the top folder, not sub-folders.
        Dim FileNames() As String = IO.Directory.GetFiles(SyvaRa.Globals.DocumentPath, "*.mot")

        For Each FileName In FileNames
            ' Deletes .mot files whose creation time is more than three months before today's
            ' midnight. A file created exactly three months ago at noon survives today and is
            ' deleted on the next run after midnight.
            If IO.File.GetCreationTime(FileName).AddMonths(3) < Now.Date Then
                IO.File.Delete(FileName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This function validates that the information written to an ECMPlus
    ''' motor (user memory, etc.) was correctly stored in memory.
    ''' </summary>
    ''' <param name="MotorToValidate">The motor containing the data to validate</param>
    ''' <returns>Boolean flag indicates whether or not data is programmed/stored correctly.</returns>
    Private Function ValidateMotor(ByVal MotorToValidate As SyvaRa.UserMemory, ByVal MotorToValidateAgainst As SyvaRa.UserMemory, ByVal maxLen As UShort) As Boolean
        Dim thisrow As Data.DataRow
        Dim indx As Integer
        Dim parameter As String
        Dim paramSize As String

        For indx = 0 To MotorToValidateAgainst.EEMap.EETable.Rows.Count - 1
            thisrow = MotorToValidateAgainst.EEMap.EETable.Rows(indx)

            ' A missing or non-numeric Offset_Dec is ignored, and the row is still compared below.
            Try
                ' Returns True at the first row whose offset is past maxLen. Rows after it are
                ' never compared, so the EE table's row order decides how much gets checked. With
                ' maxLen 64, a row at offset 70 ends validation, while a row at exactly 64 is
                ' still compared.
                If Convert.ToInt32(thisrow("Offset_Dec")) > maxLen Then
                    Return True
                End If
            Catch ex As Exception
            End Try

            parameter = CStr(thisrow("Parameter"))
            paramSize = CStr(thisrow("Parameter_Size"))

            ' Size codes other than B, W, L and A are skipped and cannot fail validation.
            Select Case paramSize
                Case "B"
                    If MotorToValidate.ByteValueAt(parameter) <> MotorToValidateAgainst.ByteValueAt(parameter) Then
                        Return False
                    End If
                Case "W"
                    If MotorToValidate.WordValueAt(parameter) <> MotorToValidateAgainst.WordValueAt(parameter) Then
                        Return False
                    End If
                Case "L"
                    If MotorToValidate.LongWordValueAt(parameter) <> MotorToValidateAgainst.LongWordValueAt(parameter) Then
                        Return False
                    End If
                Case "A"
                    If MotorToValidate.AsciiValueAt(parameter) <> MotorToValidateAgainst.AsciiValueAt(parameter) Then
                        Return False
                    End If
            End Select
        Next indx

        Return True
    End Function

    Private Function ValidateMotor(ByVal motorToValidate As SyvaRa.SecondaryUserMemory, ByRef refMotor As SyvaRa.SecondaryUserMemory, Optional ByVal offset As Short = -1, Optional ByVal length As Short = -1) As Boolean
        ' A negative offset means the reference memory's own window is used. The start comes from
        ' its high and low bytes, and the length comes from UserMemoryBytesToReadWrite even if a
        ' length was passed. High 1 and low 32 give 1 * 256 + 32 = 288.
        If offset < 0 Then
            offset = (CShort(refMotor.UserMemoryStartingOffsetHigh) << 8) + CShort(refMotor.UserMemoryStartingOffsetLow)
            length = refMotor.UserMemoryBytesToReadWrite
        ElseIf length < 0 Then
            length = refMotor.UserMemoryBytesToReadWrite
        End If

        ' A length of zero compares nothing and returns True.
        For i As Short = 0 To length - 1
            If motorToValidate.ByteValueAt(offset + i) <> refMotor.ByteValueAt(offset + i) Then Return False
        Next i

        Return True
    End Function

    ''' <summary>
    ''' This subroutine introduces an interface for outputting ECM
    ''' error codes and displaying error message descriptions.
    ''' </summary>
    ''' <param name="ErrorToReport">A technician-friendly ECM error message.</param>
    Private Sub ReportError(ByVal ErrorToReport As SyvaRa.MELVAVELErrorMessage, Optional ByVal LinkMode As Boolean = False, Optional ByVal ExtraInformation As String = "")
        ' Check the operating mode
        If Not LinkMode Then
            ' Outside link mode, errors are only shown and never written to the link mode file.
            Dim dlgDisplayECMError As New dlgDisplayECMErrorMessage()

            ' Display the error and a technician-friendly error message
            dlgDisplayECMError.DisplayMessage(ErrorToReport, ExtraInformation)
        Else
            ' Check whether or not we want to display errors in link mode
            If Globals.Settings.DISPLAY_ERRORS_IN_LINK_MODE Then
                Dim dlgDisplayECMError As New dlgDisplayECMErrorMessage()

                ' Display the error and a technician-friendly error message
                dlgDisplayECMError.DisplayMessage(ErrorToReport, ExtraInformation)

                ' Write out the result and error information to the link mode file
                WriteLinkModeResults(False, CStr(ErrorToReport.ErrorNumber) & " - " & ErrorToReport.LinkModeDescription, ErrorToReport)
            Else
                ' Write out the result and error information to the link mode file
                WriteLinkModeResults(False, CStr(ErrorToReport.ErrorNumber) & " - " & ErrorToReport.LinkModeDescription, ErrorToReport)
            End If
        End If
    End Sub

    ''' <summary>
    ''' NA is set explicitly here and then again by the loop, which covers every ProductTypes value.
    ''' </summary>
    Private Sub SetSchemaVersions()
        SyvaRa.ECM_ModelFileCompiler.SchemaVersion(SyvaRa.UserMemory.ProductTypes.NA) = Globals.App.SchemaVersion(SyvaRa.UserMemory.ProductTypes.NA)
        For Each item As String In System.Enum.GetValues(GetType(SyvaRa.UserMemory.ProductTypes))
            SyvaRa.ECM_ModelFileCompiler.SchemaVersion(CInt(item)) = Globals.App.SchemaVersion(CInt(item))
        Next
    End Sub

End Class
