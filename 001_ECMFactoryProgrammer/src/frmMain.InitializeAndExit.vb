' Builds the main programming window and runs its startup and shutdown sequence. The designer
' method creates the menus, batch controls, cable wear meter, status labels and log control.
' InitializeApplication first checks the runtime license, usage and expiration, and only then
' shows the form. It then sets up the logger, the serial port check, the settings dialog,
' interface updates, the cable meter, a one-second populate timer and Link Mode. PrepForExit does
' the reverse: it copies Link Mode and the cable count back into Globals.Settings, writes the
' configuration, logs termination and deletes the Link Mode file.
Imports System.Diagnostics
Imports System.Threading
Imports System.Xml.Serialization
Imports System.IO

Imports ECM_ComPort_IO_Lib.CommManager

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mnu = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuFileAudit = New System.Windows.Forms.MenuItem()
        Me.mnuFileExit = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsSettings = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsViewLog = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsViewSerialLog = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsCaptureSerialTraffic = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsResetCableWear = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsRefreshProgramList = New System.Windows.Forms.MenuItem()
        Me.mnuOptionsLinkMode = New System.Windows.Forms.MenuItem()
        Me.mnuTools = New System.Windows.Forms.MenuItem()
        Me.mnuToolsReadProgModFirmwareRev = New System.Windows.Forms.MenuItem()
        Me.mnuToolsReadMotorFirmwareRev = New System.Windows.Forms.MenuItem()
        Me.mnuToolsEditECMErrorMessages = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuHelpFactPgmrHelp = New System.Windows.Forms.MenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.cboProgram = New System.Windows.Forms.ComboBox()
        Me.lblProgram = New System.Windows.Forms.Label()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.cmdStartStop = New System.Windows.Forms.Button()
        Me.imgButtonIconsList = New System.Windows.Forms.ImageList(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.nudQuantity = New System.Windows.Forms.NumericUpDown()
        Me.gbPgmSummary = New System.Windows.Forms.GroupBox()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.lblVoltage = New System.Windows.Forms.Label()
        Me.txtVoltage = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.lblHP = New System.Windows.Forms.Label()
        Me.txtHP = New System.Windows.Forms.TextBox()
        Me.lblBatchProgress = New System.Windows.Forms.Label()
        Me.pbBatchProgress = New System.Windows.Forms.ProgressBar()
        Me.gbCableMonitor = New System.Windows.Forms.GroupBox()
        Me.pbCableWearIndicator = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblCableTest = New System.Windows.Forms.Label()
        Me.txtCableTestCount = New System.Windows.Forms.TextBox()
        Me.cmdCableTest = New System.Windows.Forms.Button()
        Me.tmrLinkMode = New System.Windows.Forms.Timer(Me.components)
        Me.C1Report1 = New C1.C1Report.C1Report()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMotorType = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblStatusCompleted = New System.Windows.Forms.Label()
        Me.lblStatusProgramming = New System.Windows.Forms.Label()
        Me.lblStatusError = New System.Windows.Forms.Label()
        Me.tmrBlink = New System.Windows.Forms.Timer(Me.components)
        Me.tmrMotorDisconnect = New System.Windows.Forms.Timer(Me.components)
        Me.txtLog = New ComPortLogControl.ComPortLogControl()
        CType(Me.nudQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPgmSummary.SuspendLayout()
        Me.gbCableMonitor.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.C1Report1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnu
        '
        Me.mnu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuOptions, Me.mnuTools, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileAudit, Me.mnuFileExit})
        Me.mnuFile.Tag = "mnuFile"
        resources.ApplyResources(Me.mnuFile, "mnuFile")
        '
        'mnuFileAudit
        '
        Me.mnuFileAudit.Index = 0
        Me.mnuFileAudit.Tag = "mnuFileAudit"
        resources.ApplyResources(Me.mnuFileAudit, "mnuFileAudit")
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 1
        Me.mnuFileExit.Tag = "mnuFileExit"
        resources.ApplyResources(Me.mnuFileExit, "mnuFileExit")
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 1
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptionsSettings, Me.mnuOptionsViewLog, Me.mnuOptionsViewSerialLog, Me.mnuOptionsCaptureSerialTraffic, Me.mnuOptionsResetCableWear, Me.mnuOptionsRefreshProgramList, Me.mnuOptionsLinkMode})
        Me.mnuOptions.Tag = "mnuOptions"
        resources.ApplyResources(Me.mnuOptions, "mnuOptions")
        '
        'mnuOptionsSettings
        '
        Me.mnuOptionsSettings.Index = 0
        Me.mnuOptionsSettings.Tag = "mnuOptionsSettings"
        resources.ApplyResources(Me.mnuOptionsSettings, "mnuOptionsSettings")
        '
        'mnuOptionsViewLog
        '
        Me.mnuOptionsViewLog.Index = 1
        Me.mnuOptionsViewLog.Tag = "mnuOptionsViewLog"
        resources.ApplyResources(Me.mnuOptionsViewLog, "mnuOptionsViewLog")
        '
        'mnuOptionsViewSerialLog
        '
        Me.mnuOptionsViewSerialLog.Index = 2
        Me.mnuOptionsViewSerialLog.Tag = "mnuOptionsViewSerialLog"
        resources.ApplyResources(Me.mnuOptionsViewSerialLog, "mnuOptionsViewSerialLog")
        '
        'mnuOptionsCaptureSerialTraffic
        '
        Me.mnuOptionsCaptureSerialTraffic.Index = 3
        Me.mnuOptionsCaptureSerialTraffic.Tag = "mnuOptionsCaptureSerialTraffic"
        resources.ApplyResources(Me.mnuOptionsCaptureSerialTraffic, "mnuOptionsCaptureSerialTraffic")
        '
        'mnuOptionsResetCableWear
        '
        Me.mnuOptionsResetCableWear.Index = 4
        Me.mnuOptionsResetCableWear.Tag = "mnuOptionsResetCableWear"
        resources.ApplyResources(Me.mnuOptionsResetCableWear, "mnuOptionsResetCableWear")
        '
        'mnuOptionsRefreshProgramList
        '
        Me.mnuOptionsRefreshProgramList.Index = 5
        Me.mnuOptionsRefreshProgramList.Tag = "mnuOptionsRefreshProgramList"
        resources.ApplyResources(Me.mnuOptionsRefreshProgramList, "mnuOptionsRefreshProgramList")
        '
        'mnuOptionsLinkMode
        '
        Me.mnuOptionsLinkMode.Index = 6
        Me.mnuOptionsLinkMode.Tag = "mnuOptionsLinkMode"
        resources.ApplyResources(Me.mnuOptionsLinkMode, "mnuOptionsLinkMode")
        '
        'mnuTools
        '
        Me.mnuTools.Index = 2
        Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuToolsReadProgModFirmwareRev, Me.mnuToolsReadMotorFirmwareRev, Me.mnuToolsEditECMErrorMessages})
        Me.mnuTools.Tag = "mnuTools"
        resources.ApplyResources(Me.mnuTools, "mnuTools")
        '
        'mnuToolsReadProgModFirmwareRev
        '
        Me.mnuToolsReadProgModFirmwareRev.Index = 0
        Me.mnuToolsReadProgModFirmwareRev.Tag = "mnuToolsReadProgModFirmwareRev"
        resources.ApplyResources(Me.mnuToolsReadProgModFirmwareRev, "mnuToolsReadProgModFirmwareRev")
        '
        'mnuToolsReadMotorFirmwareRev
        '
        Me.mnuToolsReadMotorFirmwareRev.Index = 1
        Me.mnuToolsReadMotorFirmwareRev.Tag = "mnuToolsReadMotorFirmwareRev"
        resources.ApplyResources(Me.mnuToolsReadMotorFirmwareRev, "mnuToolsReadMotorFirmwareRev")
        '
        'mnuToolsEditECMErrorMessages
        '
        Me.mnuToolsEditECMErrorMessages.Index = 2
        Me.mnuToolsEditECMErrorMessages.Tag = "mnuToolsEditECMErrorMessages"
        resources.ApplyResources(Me.mnuToolsEditECMErrorMessages, "mnuToolsEditECMErrorMessages")
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 3
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpFactPgmrHelp, Me.mnuHelpAbout, Me.MenuItem1})
        Me.mnuHelp.Tag = "mnuHelp"
        resources.ApplyResources(Me.mnuHelp, "mnuHelp")
        '
        'mnuHelpFactPgmrHelp
        '
        Me.mnuHelpFactPgmrHelp.Index = 0
        Me.mnuHelpFactPgmrHelp.Tag = "mnuHelpFactPgmrHelp"
        resources.ApplyResources(Me.mnuHelpFactPgmrHelp, "mnuHelpFactPgmrHelp")
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 1
        Me.mnuHelpAbout.Tag = "mnuHelpAbout"
        resources.ApplyResources(Me.mnuHelpAbout, "mnuHelpAbout")
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.Tag = "MenuItem1"
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'cboProgram
        '
        Me.cboProgram.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cboProgram, "cboProgram")
        Me.cboProgram.Name = "cboProgram"
        '
        'lblProgram
        '
        resources.ApplyResources(Me.lblProgram, "lblProgram")
        Me.lblProgram.Name = "lblProgram"
        '
        'lblQuantity
        '
        resources.ApplyResources(Me.lblQuantity, "lblQuantity")
        Me.lblQuantity.Name = "lblQuantity"
        '
        'cmdStartStop
        '
        Me.cmdStartStop.BackColor = System.Drawing.Color.NavajoWhite
        resources.ApplyResources(Me.cmdStartStop, "cmdStartStop")
        Me.cmdStartStop.ImageList = Me.imgButtonIconsList
        Me.cmdStartStop.Name = "cmdStartStop"
        Me.cmdStartStop.UseVisualStyleBackColor = False
        '
        'imgButtonIconsList
        '
        Me.imgButtonIconsList.ImageStream = CType(resources.GetObject("imgButtonIconsList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButtonIconsList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgButtonIconsList.Images.SetKeyName(0, "")
        Me.imgButtonIconsList.Images.SetKeyName(1, "")
        Me.imgButtonIconsList.Images.SetKeyName(2, "")
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Name = "lblStatus"
        '
        'nudQuantity
        '
        resources.ApplyResources(Me.nudQuantity, "nudQuantity")
        Me.nudQuantity.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudQuantity.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudQuantity.Name = "nudQuantity"
        Me.nudQuantity.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'gbPgmSummary
        '
        Me.gbPgmSummary.Controls.Add(Me.cmdPreview)
        Me.gbPgmSummary.Controls.Add(Me.lblVoltage)
        Me.gbPgmSummary.Controls.Add(Me.txtVoltage)
        Me.gbPgmSummary.Controls.Add(Me.txtNotes)
        Me.gbPgmSummary.Controls.Add(Me.lblNotes)
        Me.gbPgmSummary.Controls.Add(Me.lblHP)
        Me.gbPgmSummary.Controls.Add(Me.txtHP)
        resources.ApplyResources(Me.gbPgmSummary, "gbPgmSummary")
        Me.gbPgmSummary.Name = "gbPgmSummary"
        Me.gbPgmSummary.TabStop = False
        '
        'cmdPreview
        '
        resources.ApplyResources(Me.cmdPreview, "cmdPreview")
        Me.cmdPreview.ImageList = Me.imgButtonIconsList
        Me.cmdPreview.Name = "cmdPreview"
        '
        'lblVoltage
        '
        resources.ApplyResources(Me.lblVoltage, "lblVoltage")
        Me.lblVoltage.Name = "lblVoltage"
        '
        'txtVoltage
        '
        resources.ApplyResources(Me.txtVoltage, "txtVoltage")
        Me.txtVoltage.Name = "txtVoltage"
        Me.txtVoltage.ReadOnly = True
        '
        'txtNotes
        '
        resources.ApplyResources(Me.txtNotes, "txtNotes")
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ReadOnly = True
        '
        'lblNotes
        '
        resources.ApplyResources(Me.lblNotes, "lblNotes")
        Me.lblNotes.Name = "lblNotes"
        '
        'lblHP
        '
        resources.ApplyResources(Me.lblHP, "lblHP")
        Me.lblHP.Name = "lblHP"
        '
        'txtHP
        '
        resources.ApplyResources(Me.txtHP, "txtHP")
        Me.txtHP.Name = "txtHP"
        Me.txtHP.ReadOnly = True
        '
        'lblBatchProgress
        '
        resources.ApplyResources(Me.lblBatchProgress, "lblBatchProgress")
        Me.lblBatchProgress.Name = "lblBatchProgress"
        '
        'pbBatchProgress
        '
        resources.ApplyResources(Me.pbBatchProgress, "pbBatchProgress")
        Me.pbBatchProgress.Name = "pbBatchProgress"
        '
        'gbCableMonitor
        '
        Me.gbCableMonitor.Controls.Add(Me.pbCableWearIndicator)
        resources.ApplyResources(Me.gbCableMonitor, "gbCableMonitor")
        Me.gbCableMonitor.Name = "gbCableMonitor"
        Me.gbCableMonitor.TabStop = False
        '
        'pbCableWearIndicator
        '
        resources.ApplyResources(Me.pbCableWearIndicator, "pbCableWearIndicator")
        Me.pbCableWearIndicator.Name = "pbCableWearIndicator"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblCableTest)
        Me.GroupBox1.Controls.Add(Me.txtCableTestCount)
        Me.GroupBox1.Controls.Add(Me.cmdCableTest)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'lblCableTest
        '
        resources.ApplyResources(Me.lblCableTest, "lblCableTest")
        Me.lblCableTest.Name = "lblCableTest"
        '
        'txtCableTestCount
        '
        resources.ApplyResources(Me.txtCableTestCount, "txtCableTestCount")
        Me.txtCableTestCount.Name = "txtCableTestCount"
        Me.txtCableTestCount.ReadOnly = True
        '
        'cmdCableTest
        '
        resources.ApplyResources(Me.cmdCableTest, "cmdCableTest")
        Me.cmdCableTest.ImageList = Me.imgButtonIconsList
        Me.cmdCableTest.Name = "cmdCableTest"
        '
        'tmrLinkMode
        '
        Me.tmrLinkMode.Interval = 250
        '
        'C1Report1
        '
        Me.C1Report1.ReportDefinition = resources.GetString("C1Report1.ReportDefinition")
        Me.C1Report1.ReportName = "C1Report1"
        '
        'lblMotorType
        '
        resources.ApplyResources(Me.lblMotorType, "lblMotorType")
        Me.lblMotorType.Name = "lblMotorType"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'lblStatusCompleted
        '
        Me.lblStatusCompleted.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblStatusCompleted, "lblStatusCompleted")
        Me.lblStatusCompleted.Name = "lblStatusCompleted"
        '
        'lblStatusProgramming
        '
        Me.lblStatusProgramming.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblStatusProgramming, "lblStatusProgramming")
        Me.lblStatusProgramming.Name = "lblStatusProgramming"
        '
        'lblStatusError
        '
        Me.lblStatusError.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblStatusError, "lblStatusError")
        Me.lblStatusError.Name = "lblStatusError"
        '
        'txtLog
        '
        Me.txtLog.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.txtLog, "txtLog")
        Me.txtLog.LogPaused = False
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblStatusError)
        Me.Controls.Add(Me.lblStatusProgramming)
        Me.Controls.Add(Me.lblStatusCompleted)
        Me.Controls.Add(Me.lblMotorType)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbCableMonitor)
        Me.Controls.Add(Me.lblBatchProgress)
        Me.Controls.Add(Me.pbBatchProgress)
        Me.Controls.Add(Me.gbPgmSummary)
        Me.Controls.Add(Me.nudQuantity)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdStartStop)
        Me.Controls.Add(Me.lblQuantity)
        Me.Controls.Add(Me.lblProgram)
        Me.Controls.Add(Me.cboProgram)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Menu = Me.mnu
        Me.Name = "frmMain"
        CType(Me.nudQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPgmSummary.ResumeLayout(False)
        Me.gbPgmSummary.PerformLayout()
        Me.gbCableMonitor.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.C1Report1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region "   InitializeApplication()"

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Insert your own application initialization code inside this method.
    ''' </summary>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------------------
    Private Sub InitializeApplication()
        ' Startup order matters: the license gates run before Me.Show, so an unlicensed or
        ' over-used copy exits without ever showing the main window.
        Dim blnValidSettings As Boolean
        Dim dlgPrefs As dlgSettings

        'Update application according to project properties and designer settings.
        Me.Cursor = Cursors.WaitCursor

        'Update Status to 'Stopped'
        Status = StatusEnum.Stopped

        'Disable all menus.
        mnuFile.Enabled = False
        ' Nothing in this method sets the four top-level menus back to Enabled, so they stay
        ' disabled while the startup checks and dialogs below run.
        mnuOptions.Enabled = False
        mnuTools.Enabled = False
        mnuHelp.Enabled = False

        'Update the form's caption bar.
        UpdateTitle()

        'Make sure we have a license file on startup
        If App.LicenseFileNotFound Then
            ' The nag form is disposed explicitly because a form shown with ShowDialog is only
            ' hidden, not disposed, when it closes.
            With New ECM_Toolbox_Application.frmLicenseNag
                .Message = "Runtime License Not Found. A license file Is required To use this tool. Software will close."
                .ShowDialog()
                .Dispose()
            End With

            'Now we quit
            Me.Close()
            End
        End If

        'check for usage of toolbox
        If App.UsageAllowed = False Then
            ' Same pattern as the missing-license case: show the message modally, dispose the
            ' form, then close and terminate the process with End.
            With New ECM_Toolbox_Application.frmLicenseNag
                .Message = "Exceeded Allowed Usage Of this software. License Renewal Is required. Software will close."
                .ShowDialog()
                .Dispose()
            End With

            'Now we quit
            Me.Close()
            End
        End If

        'Check the expiration date
        Dim lngDaysLeft As Long = DateDiff(DateInterval.Day, Now, App.License.ExpirationDate)
        ' The branches run most urgent first. For example, 0 days left gives the "expire today"
        ' alert, 7 days gives the 10-day alert and 20 days gives the 30-day warning. 45 days shows
        ' nothing, and nothing is shown at all unless EnforceExpirationDate is True.
        If App.License.EnforceExpirationDate = True AndAlso App.Expired = True Then
            ' Unlike the two checks above, this expired branch has no Close or End after the
            ' dialog, so startup continues once it is dismissed.
            With New ECM_Toolbox_Application.frmLicenseNag
                .Message = "Your license to use this application has expired." + ControlChars.NewLine + ControlChars.NewLine +
                   "Please contact your ZalroLia representative for a new license file with a later expiration date."
                .ShowDialog()
            End With
        ElseIf App.License.EnforceExpirationDate = True AndAlso lngDaysLeft = 0 Then
            MessageBox.Show("Your license to use this application will expire today." + ControlChars.NewLine + ControlChars.NewLine +
               "Please contact your ZalroLia representative for a new license file with a later expiration date.",
               "License Expiration Alert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf App.License.EnforceExpirationDate = True AndAlso lngDaysLeft <= 10 Then
            MessageBox.Show("Your license to use this application will expire in " & lngDaysLeft & " day(s)." + ControlChars.NewLine + ControlChars.NewLine +
               "Please contact your ZalroLia representative for a new license file with a later expiration date.",
               "License Expiration Alert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf App.License.EnforceExpirationDate = True AndAlso lngDaysLeft <= 30 Then
            MessageBox.Show("Your license to use this application will expire in " & lngDaysLeft & " days." + ControlChars.NewLine + ControlChars.NewLine +
               "Please contact your ZalroLia representative for a new license file with a later expiration date.",
               "License Expiration Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        'Normal designer startup code (should come after license and expiration code).
        Me.Show()
        ' The window is restored and activated so that the startup message boxes below have a
        ' visible owner in front.
        Me.WindowState = FormWindowState.Normal
        Me.Activate()

        'set the Globals Mainform property
        Globals.MainForm = Me

        'Hide Serial Log.
        If App.ForInternalUse = False Then mnuOptionsViewSerialLog.Visible = False

        'Logging Serial Traffic
        mnuOptionsCaptureSerialTraffic.Checked = ECM_ComPort_IO_Lib.My.MySettings.Default.LOG_SERIAL_TRAFFIC

        'Turn off LinkMode (jic)
        tmrLinkMode.Enabled = True
        ' Stop sets Enabled back to False, so the net effect of these two lines is that the Link
        ' Mode timer is off until Link Mode is explicitly turned on.
        tmrLinkMode.Stop()

        'Setup Log and Program Activity tabs to show LogControl.
        'NOTE: Set the LogControl property here and not in the designer! If the designer does it
        'for you, you may get a *MESSY* exception when attempting to display the designer though.
        App.LogControl = txtLog
        ' The log control is handed to App here, in code rather than in the designer, as the
        ' comment above requires.
        App.LogControl.Parent = Me

        'Instantiate the Logger.
        Logger = New cLogger

        'Check to see if Logger data file is write-protected.
        If Logger.IsDBWritable() = False Then
            ' When the log file is not writable the startup event is skipped entirely, because of
            ' the ElseIf. It is only attempted on a writable file.
            MessageBox.Show(String.Format("The Programming Log file is write-protected.{0}{1}" & _
                            "Please ensure that '{2}' is writable and restart this application if you " & _
                            "wish to track programming sessions.", Environment.NewLine, Environment.NewLine, Logger.FullLogFilename), _
                            "Log File Write-Protected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf Logger.LogStartupEvent(resManager.GetString("strSystemInitialization")) = False Then
            MessageBox.Show(String.Format("There was a problem accessing the Programming Log file.{0}{1}" & _
                            "The Programming Log file may be corrupted and therefore a new file " & _
                            "will be created.", Environment.NewLine, Environment.NewLine), "Log File Corrupted", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' A failed startup entry is treated as a corrupt log, so a fresh log file is started
            ' instead of aborting.
            Logger.StartNewLog()
        End If

        Dim sPort As String = ""
        Dim blnPortAvailable As Boolean = False
        ' The port number setting is turned into a name. A setting of 3, for example, is compared
        ' as "COM3" against each name returned by ComPorts.
        sPort = "COM" & ECM_ComPort_IO_Lib.My.MySettings.Default.COMMPORT

        For Each c As String In ComPorts(True)
            If c.ToString = sPort Then
                blnPortAvailable = True
                Exit For
            End If
        Next

        'Display communications port warning message.
        If Not blnPortAvailable Then
            ' This is only a warning. Startup continues even when the saved port is not in the
            ' list.
            MessageBox.Show(resManager.GetString("strItAppearsYouHavePreviouslyRunThisApplication") & sPort & resManager.GetString("strWhichIsCurrentlyNotAvailable") & ControlChars.NewLine & ControlChars.NewLine & _
                            resManager.GetString("strTheSolutionToThisProblem") & ControlChars.NewLine & resManager.GetString("strIfThePortIsStillUnavailable"), _
                             resManager.GetString("strCommunicationsPortUnavailable"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Check to see if valid settings exist yet.
        ' Obtain the settings form.
        dlgPrefs = New dlgSettings
        ' The settings dialog is created only to validate the stored settings and is disposed
        ' straight away. It is shown to the user only when validation fails.
        blnValidSettings = dlgPrefs.ValidInputs(False)
        ' Dispose of the form
        dlgPrefs.Dispose()
        If Not blnValidSettings Then
            ' Summon the settings form.
            Me.Show()
            ' The wait cursor is dropped while the user edits settings, then restored because
            ' startup work continues afterwards.
            Me.Cursor = Cursors.Default
            mnuOptionsSettings_Click(Me, New EventArgs())
            Me.Cursor = Cursors.WaitCursor
        End If

        'Update form and menus for user interface.
        SyvaRa.UserInterface.UpdateInterfaceForm(Me, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
        ' The form and each top-level menu are updated against the same key,
        ' "ECM_FactoryProgrammer." plus the form name, and the same assembly.
        SyvaRa.UserInterface.UpdateInterfaceMenu(mnuFile, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
        SyvaRa.UserInterface.UpdateInterfaceMenu(mnuOptions, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
        SyvaRa.UserInterface.UpdateInterfaceMenu(mnuTools, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
        SyvaRa.UserInterface.UpdateInterfaceMenu(mnuHelp, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)

        'Update form's caption bar again based on UI choices.
        UpdateTitle()

        ' Verify correct version of TotalInstaller Blaster is installed
        Globals.CorrectTIBVersion = CheckForCorrectTIBVersion()

        ' Setup for Cable Wear Monitor
        pbCableWearIndicator.Maximum = Globals.Settings.CABLE_THRESHOLD
        ' Maximum is assigned first because a ProgressBar rejects a Value above its current
        ' Maximum.
        pbCableWearIndicator.Value = Globals.Settings.CABLE_COUNT

        'Clean up any existing Motorola files in the local Motorola directory.
        CleanUpMotorolaFiles()

        Me.Cursor = Cursors.Default

        'Disable application as necessary.
        UpdateStatus(StatusEnum.Stopped)

        'Timer to periodically check to see if .xml files for error and program mod codes exist.
        'If not, create them.
        populateTimer = New System.Windows.Forms.Timer
        ' Each tick, once a second, calls RunPopulateTimerLogic. The timer lives for the rest of
        ' the session, since nothing here stops it.
        populateTimer.Interval = 1000
        AddHandler populateTimer.Tick, AddressOf RunPopulateTimerLogic
        populateTimer.Enabled = True

        ' The menu item is checked before EnableDisableLinkMode is called. Either the remembered
        ' state from the last exit or the forced setting turns Link Mode on.
        If Globals.Settings.STARTUP_IN_LINK_MODE OrElse Globals.Settings.FORCE_LINK_MODE Then
            mnuOptionsLinkMode.Checked = True
            EnableDisableLinkMode()
        End If

        'Use Settings.ERROR_DATA_FILE_PATH if it has a value.
        If Globals.Settings.ERROR_DATA_FILE_PATH = "" Then
            ' An empty setting falls back to the application's startup folder.
            ErrorFilePath = Application.StartupPath
        Else
            ErrorFilePath = Globals.Settings.ERROR_DATA_FILE_PATH
        End If
        ' The resolved path is written back into the setting, so after startup it is no longer
        ' empty in memory.
        Globals.Settings.ERROR_DATA_FILE_PATH = ErrorFilePath
    End Sub

    ''' <summary>
    ''' Any exception while building the caption is swallowed, leaving the previous title in place.
    ''' </summary>
    Private Sub UpdateTitle()
        Try
            Me.Text =
                String.Format("ECM Factory Programmer - v{0}", Global.SyvaRa.Globals.GetApplicationVersionDisplay())
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Saves the current settings and removes the Link Mode file before the application exits.
    ''' </summary>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------------------
    Public Sub PrepForExit()

        'Save LinkMode state for next startup.
        If mnuOptionsLinkMode.Checked Then
            ' The Link Mode menu's checked state at exit becomes the STARTUP_IN_LINK_MODE value
            ' that InitializeApplication reads on the next start.
            Globals.Settings.STARTUP_IN_LINK_MODE = True
        Else
            Globals.Settings.STARTUP_IN_LINK_MODE = False
        End If
        ' During a session the cable wear bar's Value is the running cable count, so it is copied
        ' back into settings before they are written.
        Globals.Settings.CABLE_COUNT = pbCableWearIndicator.Value

        'Ensure settings saved.
        App.WriteCurrentConfigData()
        ' Logger is Nothing if InitializeApplication never reached its construction, so the
        ' termination entry is only written when a logger exists.
        If Logger IsNot Nothing Then Logger.LogEvent(cLogger.EventCategory.SystemEntry, cLogger.ErrorCategory.NoError, "", "", "", resManager.GetString("strSystemTermination"))

        'Delete Link Mode file
        Dim fi As New FileInfo(NormalizePath(Globals.Settings.LINK_MODE_FILE_PATH) & Globals.Settings.LINK_MODE_FILE_NAME)
        ' The file name is appended directly to the normalized folder path. Any failure while
        ' checking or deleting the file is ignored so that exit continues.
        Try
            If fi.Exists Then
                fi.Delete()
                If Logger IsNot Nothing Then Logger.LogEvent(cLogger.EventCategory.SystemEntry, cLogger.ErrorCategory.NoError, "", "", "", resManager.GetString("strDeletedLinkModeFileOnExit"))
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
