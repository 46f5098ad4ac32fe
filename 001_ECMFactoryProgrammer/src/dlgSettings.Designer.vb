<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSettings))
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbPgmFiles = New System.Windows.Forms.GroupBox()
        Me.cmdRecoveryPathBrowse = New System.Windows.Forms.Button()
        Me.lblRecoveryPath = New System.Windows.Forms.Label()
        Me.txtRecoveryPath = New System.Windows.Forms.TextBox()
        Me.cmdLicenceBrowser = New System.Windows.Forms.Button()
        Me.lblLicencePath = New System.Windows.Forms.Label()
        Me.txtLicencePath = New System.Windows.Forms.TextBox()
        Me.lblPgmFilesFilter = New System.Windows.Forms.Label()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.cmdPgmFilesDirBrowse = New System.Windows.Forms.Button()
        Me.lblPgmFilesDir = New System.Windows.Forms.Label()
        Me.txtPgmFilesDir = New System.Windows.Forms.TextBox()
        Me.chkIncludeSubFolders = New System.Windows.Forms.CheckBox()
        Me.cmdLinkModeDirBrowse = New System.Windows.Forms.Button()
        Me.lblLinkModeDir = New System.Windows.Forms.Label()
        Me.txtLinkModeDir = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.gbPwdProtection = New System.Windows.Forms.GroupBox()
        Me.lblPwdProtection = New System.Windows.Forms.Label()
        Me.cmdLabelInfoDir = New System.Windows.Forms.Button()
        Me.lblLabelInfoDir = New System.Windows.Forms.Label()
        Me.txtLabelInfoDir = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkStartInLinkMode = New System.Windows.Forms.CheckBox()
        Me.chkDisplayErrors = New System.Windows.Forms.CheckBox()
        Me.chkShowUI = New System.Windows.Forms.CheckBox()
        Me.chkBlinkOnError = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboLabelSelection = New System.Windows.Forms.ComboBox()
        Me.chkShiftToPrintableArea = New System.Windows.Forms.CheckBox()
        Me._enableMotorPulse = New System.Windows.Forms.CheckBox()
        Me.cboCommPort = New System.Windows.Forms.ComboBox()
        Me.chkPerformAdditionalBarcodeProcessing = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkPrintErrorLabel = New System.Windows.Forms.CheckBox()
        Me.cboAllowReprogram = New System.Windows.Forms.ComboBox()
        Me.cboPrinter = New System.Windows.Forms.ComboBox()
        Me.chkPrintLabel = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboLanguageSelection = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nudCableThreshold = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkDisallowConcurrentInstances = New System.Windows.Forms.CheckBox()
        Me.gbPgmFiles.SuspendLayout()
        Me.gbPwdProtection.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.nudCableThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        resources.ApplyResources(Me.cmdOk, "cmdOk")
        Me.cmdOk.Name = "cmdOk"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'gbPgmFiles
        '
        resources.ApplyResources(Me.gbPgmFiles, "gbPgmFiles")
        Me.gbPgmFiles.Controls.Add(Me.cmdRecoveryPathBrowse)
        Me.gbPgmFiles.Controls.Add(Me.lblRecoveryPath)
        Me.gbPgmFiles.Controls.Add(Me.txtRecoveryPath)
        Me.gbPgmFiles.Controls.Add(Me.cmdLicenceBrowser)
        Me.gbPgmFiles.Controls.Add(Me.lblLicencePath)
        Me.gbPgmFiles.Controls.Add(Me.txtLicencePath)
        Me.gbPgmFiles.Controls.Add(Me.lblPgmFilesFilter)
        Me.gbPgmFiles.Controls.Add(Me.txtFilter)
        Me.gbPgmFiles.Controls.Add(Me.cmdPgmFilesDirBrowse)
        Me.gbPgmFiles.Controls.Add(Me.lblPgmFilesDir)
        Me.gbPgmFiles.Controls.Add(Me.txtPgmFilesDir)
        Me.gbPgmFiles.Controls.Add(Me.chkIncludeSubFolders)
        Me.gbPgmFiles.Name = "gbPgmFiles"
        Me.gbPgmFiles.TabStop = False
        '
        'cmdRecoveryPathBrowse
        '
        resources.ApplyResources(Me.cmdRecoveryPathBrowse, "cmdRecoveryPathBrowse")
        Me.cmdRecoveryPathBrowse.Name = "cmdRecoveryPathBrowse"
        '
        'lblRecoveryPath
        '
        resources.ApplyResources(Me.lblRecoveryPath, "lblRecoveryPath")
        Me.lblRecoveryPath.Name = "lblRecoveryPath"
        '
        'txtRecoveryPath
        '
        resources.ApplyResources(Me.txtRecoveryPath, "txtRecoveryPath")
        Me.txtRecoveryPath.Name = "txtRecoveryPath"
        Me.txtRecoveryPath.ReadOnly = True
        '
        'cmdLicenceBrowser
        '
        resources.ApplyResources(Me.cmdLicenceBrowser, "cmdLicenceBrowser")
        Me.cmdLicenceBrowser.Name = "cmdLicenceBrowser"
        '
        'lblLicencePath
        '
        resources.ApplyResources(Me.lblLicencePath, "lblLicencePath")
        Me.lblLicencePath.Name = "lblLicencePath"
        '
        'txtLicencePath
        '
        resources.ApplyResources(Me.txtLicencePath, "txtLicencePath")
        Me.txtLicencePath.Name = "txtLicencePath"
        Me.txtLicencePath.ReadOnly = True
        '
        'lblPgmFilesFilter
        '
        resources.ApplyResources(Me.lblPgmFilesFilter, "lblPgmFilesFilter")
        Me.lblPgmFilesFilter.Name = "lblPgmFilesFilter"
        '
        'txtFilter
        '
        resources.ApplyResources(Me.txtFilter, "txtFilter")
        Me.txtFilter.Name = "txtFilter"
        '
        'cmdPgmFilesDirBrowse
        '
        resources.ApplyResources(Me.cmdPgmFilesDirBrowse, "cmdPgmFilesDirBrowse")
        Me.cmdPgmFilesDirBrowse.Name = "cmdPgmFilesDirBrowse"
        '
        'lblPgmFilesDir
        '
        resources.ApplyResources(Me.lblPgmFilesDir, "lblPgmFilesDir")
        Me.lblPgmFilesDir.Name = "lblPgmFilesDir"
        '
        'txtPgmFilesDir
        '
        resources.ApplyResources(Me.txtPgmFilesDir, "txtPgmFilesDir")
        Me.txtPgmFilesDir.Name = "txtPgmFilesDir"
        Me.txtPgmFilesDir.ReadOnly = True
        '
        'chkIncludeSubFolders
        '
        resources.ApplyResources(Me.chkIncludeSubFolders, "chkIncludeSubFolders")
        Me.chkIncludeSubFolders.Name = "chkIncludeSubFolders"
        Me.chkIncludeSubFolders.UseVisualStyleBackColor = True
        '
        'cmdLinkModeDirBrowse
        '
        resources.ApplyResources(Me.cmdLinkModeDirBrowse, "cmdLinkModeDirBrowse")
        Me.cmdLinkModeDirBrowse.Name = "cmdLinkModeDirBrowse"
        '
        'lblLinkModeDir
        '
        resources.ApplyResources(Me.lblLinkModeDir, "lblLinkModeDir")
        Me.lblLinkModeDir.Name = "lblLinkModeDir"
        '
        'txtLinkModeDir
        '
        resources.ApplyResources(Me.txtLinkModeDir, "txtLinkModeDir")
        Me.txtLinkModeDir.Name = "txtLinkModeDir"
        Me.txtLinkModeDir.ReadOnly = True
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'gbPwdProtection
        '
        resources.ApplyResources(Me.gbPwdProtection, "gbPwdProtection")
        Me.gbPwdProtection.Controls.Add(Me.lblPwdProtection)
        Me.gbPwdProtection.Controls.Add(Me.lblPassword)
        Me.gbPwdProtection.Controls.Add(Me.txtPassword)
        Me.gbPwdProtection.Name = "gbPwdProtection"
        Me.gbPwdProtection.TabStop = False
        '
        'lblPwdProtection
        '
        resources.ApplyResources(Me.lblPwdProtection, "lblPwdProtection")
        Me.lblPwdProtection.Name = "lblPwdProtection"
        '
        'cmdLabelInfoDir
        '
        resources.ApplyResources(Me.cmdLabelInfoDir, "cmdLabelInfoDir")
        Me.cmdLabelInfoDir.Name = "cmdLabelInfoDir"
        '
        'lblLabelInfoDir
        '
        resources.ApplyResources(Me.lblLabelInfoDir, "lblLabelInfoDir")
        Me.lblLabelInfoDir.Name = "lblLabelInfoDir"
        '
        'txtLabelInfoDir
        '
        resources.ApplyResources(Me.txtLabelInfoDir, "txtLabelInfoDir")
        Me.txtLabelInfoDir.Name = "txtLabelInfoDir"
        Me.txtLabelInfoDir.ReadOnly = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.chkStartInLinkMode)
        Me.GroupBox1.Controls.Add(Me.chkDisplayErrors)
        Me.GroupBox1.Controls.Add(Me.chkShowUI)
        Me.GroupBox1.Controls.Add(Me.lblLinkModeDir)
        Me.GroupBox1.Controls.Add(Me.txtLinkModeDir)
        Me.GroupBox1.Controls.Add(Me.cmdLinkModeDirBrowse)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'chkStartInLinkMode
        '
        resources.ApplyResources(Me.chkStartInLinkMode, "chkStartInLinkMode")
        Me.chkStartInLinkMode.Name = "chkStartInLinkMode"
        Me.chkStartInLinkMode.UseVisualStyleBackColor = True
        '
        'chkDisplayErrors
        '
        resources.ApplyResources(Me.chkDisplayErrors, "chkDisplayErrors")
        Me.chkDisplayErrors.Name = "chkDisplayErrors"
        Me.chkDisplayErrors.UseVisualStyleBackColor = True
        '
        'chkShowUI
        '
        resources.ApplyResources(Me.chkShowUI, "chkShowUI")
        Me.chkShowUI.Name = "chkShowUI"
        Me.chkShowUI.UseVisualStyleBackColor = True
        '
        'chkBlinkOnError
        '
        resources.ApplyResources(Me.chkBlinkOnError, "chkBlinkOnError")
        Me.chkBlinkOnError.Name = "chkBlinkOnError"
        Me.chkBlinkOnError.Tag = ""
        Me.chkBlinkOnError.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.cboLabelSelection)
        Me.GroupBox3.Controls.Add(Me.chkBlinkOnError)
        Me.GroupBox3.Controls.Add(Me.chkShiftToPrintableArea)
        Me.GroupBox3.Controls.Add(Me._enableMotorPulse)
        Me.GroupBox3.Controls.Add(Me.cboCommPort)
        Me.GroupBox3.Controls.Add(Me.chkPerformAdditionalBarcodeProcessing)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.chkPrintErrorLabel)
        Me.GroupBox3.Controls.Add(Me.txtLabelInfoDir)
        Me.GroupBox3.Controls.Add(Me.cboAllowReprogram)
        Me.GroupBox3.Controls.Add(Me.cboPrinter)
        Me.GroupBox3.Controls.Add(Me.lblLabelInfoDir)
        Me.GroupBox3.Controls.Add(Me.cmdLabelInfoDir)
        Me.GroupBox3.Controls.Add(Me.chkPrintLabel)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.cboLanguageSelection)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.nudCableThreshold)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'cboLabelSelection
        '
        resources.ApplyResources(Me.cboLabelSelection, "cboLabelSelection")
        Me.cboLabelSelection.CausesValidation = False
        Me.cboLabelSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLabelSelection.Items.AddRange(New Object() {resources.GetString("cboLabelSelection.Items"), resources.GetString("cboLabelSelection.Items1"), resources.GetString("cboLabelSelection.Items2")})
        Me.cboLabelSelection.Name = "cboLabelSelection"
        '
        'chkShiftToPrintableArea
        '
        resources.ApplyResources(Me.chkShiftToPrintableArea, "chkShiftToPrintableArea")
        Me.chkShiftToPrintableArea.Name = "chkShiftToPrintableArea"
        Me.chkShiftToPrintableArea.UseVisualStyleBackColor = True
        '
        '_enableMotorPulse
        '
        resources.ApplyResources(Me._enableMotorPulse, "_enableMotorPulse")
        Me._enableMotorPulse.Name = "_enableMotorPulse"
        Me._enableMotorPulse.UseVisualStyleBackColor = True
        '
        'cboCommPort
        '
        resources.ApplyResources(Me.cboCommPort, "cboCommPort")
        Me.cboCommPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCommPort.Name = "cboCommPort"
        '
        'chkPerformAdditionalBarcodeProcessing
        '
        resources.ApplyResources(Me.chkPerformAdditionalBarcodeProcessing, "chkPerformAdditionalBarcodeProcessing")
        Me.chkPerformAdditionalBarcodeProcessing.Name = "chkPerformAdditionalBarcodeProcessing"
        Me.chkPerformAdditionalBarcodeProcessing.Tag = ""
        Me.chkPerformAdditionalBarcodeProcessing.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'chkPrintErrorLabel
        '
        resources.ApplyResources(Me.chkPrintErrorLabel, "chkPrintErrorLabel")
        Me.chkPrintErrorLabel.Name = "chkPrintErrorLabel"
        Me.chkPrintErrorLabel.UseVisualStyleBackColor = True
        '
        'cboAllowReprogram
        '
        resources.ApplyResources(Me.cboAllowReprogram, "cboAllowReprogram")
        Me.cboAllowReprogram.AllowDrop = True
        Me.cboAllowReprogram.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAllowReprogram.Items.AddRange(New Object() {resources.GetString("cboAllowReprogram.Items"), resources.GetString("cboAllowReprogram.Items1"), resources.GetString("cboAllowReprogram.Items2")})
        Me.cboAllowReprogram.Name = "cboAllowReprogram"
        '
        'cboPrinter
        '
        resources.ApplyResources(Me.cboPrinter, "cboPrinter")
        Me.cboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinter.Name = "cboPrinter"
        '
        'chkPrintLabel
        '
        resources.ApplyResources(Me.chkPrintLabel, "chkPrintLabel")
        Me.chkPrintLabel.Checked = True
        Me.chkPrintLabel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPrintLabel.Name = "chkPrintLabel"
        Me.chkPrintLabel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cboLanguageSelection
        '
        resources.ApplyResources(Me.cboLanguageSelection, "cboLanguageSelection")
        Me.cboLanguageSelection.CausesValidation = False
        Me.cboLanguageSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLanguageSelection.Items.AddRange(New Object() {resources.GetString("cboLanguageSelection.Items"), resources.GetString("cboLanguageSelection.Items1"), resources.GetString("cboLanguageSelection.Items2")})
        Me.cboLanguageSelection.Name = "cboLanguageSelection"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'nudCableThreshold
        '
        resources.ApplyResources(Me.nudCableThreshold, "nudCableThreshold")
        Me.nudCableThreshold.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudCableThreshold.Name = "nudCableThreshold"
        Me.nudCableThreshold.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.chkDisallowConcurrentInstances)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'chkDisallowConcurrentInstances
        '
        resources.ApplyResources(Me.chkDisallowConcurrentInstances, "chkDisallowConcurrentInstances")
        Me.chkDisallowConcurrentInstances.Name = "chkDisallowConcurrentInstances"
        Me.chkDisallowConcurrentInstances.UseVisualStyleBackColor = True
        '
        'dlgSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbPwdProtection)
        Me.Controls.Add(Me.gbPgmFiles)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSettings"
        Me.ShowInTaskbar = False
        Me.gbPgmFiles.ResumeLayout(False)
        Me.gbPgmFiles.PerformLayout()
        Me.gbPwdProtection.ResumeLayout(False)
        Me.gbPwdProtection.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.nudCableThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbPgmFiles As System.Windows.Forms.GroupBox
    Friend WithEvents lblPgmFilesFilter As System.Windows.Forms.Label
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents cmdPgmFilesDirBrowse As System.Windows.Forms.Button
    Friend WithEvents lblPgmFilesDir As System.Windows.Forms.Label
    Friend WithEvents txtPgmFilesDir As System.Windows.Forms.TextBox
    Friend WithEvents chkIncludeSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents FolderBrowserDialog1 As New FolderDialogCustom.VistaFolderBrowserDialog
    Friend WithEvents cmdLinkModeDirBrowse As System.Windows.Forms.Button
    Friend WithEvents lblLinkModeDir As System.Windows.Forms.Label
    Friend WithEvents txtLinkModeDir As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents gbPwdProtection As System.Windows.Forms.GroupBox
    Friend WithEvents lblPwdProtection As System.Windows.Forms.Label
    Friend WithEvents cmdLabelInfoDir As System.Windows.Forms.Button
    Friend WithEvents lblLabelInfoDir As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkShowUI As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents _enableMotorPulse As System.Windows.Forms.CheckBox
    Friend WithEvents cboCommPort As System.Windows.Forms.ComboBox
    Friend WithEvents chkPerformAdditionalBarcodeProcessing As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkPrintErrorLabel As System.Windows.Forms.CheckBox
    Friend WithEvents cboPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents chkPrintLabel As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboLanguageSelection As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudCableThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboAllowReprogram As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkDisplayErrors As System.Windows.Forms.CheckBox
    Friend WithEvents txtLabelInfoDir As System.Windows.Forms.TextBox
    Friend WithEvents chkBlinkOnError As System.Windows.Forms.CheckBox
    Friend WithEvents chkShiftToPrintableArea As System.Windows.Forms.CheckBox
    Friend WithEvents cmdLicenceBrowser As System.Windows.Forms.Button
    Friend WithEvents lblLicencePath As System.Windows.Forms.Label
    Friend WithEvents txtLicencePath As System.Windows.Forms.TextBox
    Friend WithEvents chkStartInLinkMode As System.Windows.Forms.CheckBox
    Friend WithEvents cmdRecoveryPathBrowse As System.Windows.Forms.Button
    Friend WithEvents lblRecoveryPath As System.Windows.Forms.Label
    Friend WithEvents txtRecoveryPath As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkDisallowConcurrentInstances As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents cboLabelSelection As ComboBox
    Friend WithEvents Label7 As Label
End Class
