Imports ECM_ComPort_IO_Lib
Imports System.Drawing.Printing

Public Class dlgSettings

    ''' <summary>
    ''' Recreated in cboLanguageSelection_SelectedIndexChanged after the UI culture changes;
    ''' GetString calls without a culture argument resolve against the thread's CurrentUICulture.
    ''' </summary>
    Private resManager As New System.Resources.ResourceManager("ECM_FactoryProgrammer.strRosettaStone", GetType(frmMain).Assembly)
    ''' <summary>
    ''' True only while InitThisDialog runs, so that selecting the stored printer does not make
    ''' cboPrinter_SelectedIndexChanged open a save dialog or rewrite the printer settings.
    ''' </summary>
    Private LoadingUI As Boolean = False
    ''' <summary>
    ''' Last label index seen by the language handler, used to restore the label selection when it
    ''' reads -1.
    ''' </summary>
    Dim _labelSelection As Integer

    ''' <summary>
    ''' InitializeComponent must run first because InitThisDialog reads and fills the
    ''' designer-created controls.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitThisDialog()

    End Sub

    Private Sub InitThisDialog()
        'Data: Init the UI from system settings

        Dim DefaultLanguage As String = ""

        ' Set before any combo selection below so that the printer SelectedIndexChanged handler
        ' returns immediately during loading.
        LoadingUI = True

        Me.Cursor = System.Windows.Forms.Cursors.Default

        'Comm Ports
        cboCommPort.Items.Clear()
        Dim ports() As String = CommManager.ComPorts(True)
        For Each port As String In ports
            cboCommPort.Items.Add(port)
        Next

        'Printers
        cboPrinter.Items.Clear()
        ' Index 0 is a pseudo-printer meaning print to a text file. cmdOk_Click, ValidInputs and
        ' cboPrinter_SelectedIndexChanged all treat SelectedIndex 0 as that choice, so real
        ' printers must start at index 1.
        cboPrinter.Items.Add("*Print to Text File*")
        For Each sPrinterName As String In PrinterSettings.InstalledPrinters
            cboPrinter.Items.Add(sPrinterName)
        Next

        If Globals.Settings.PRINT_TO_FILE Then
            cboPrinter.SelectedIndex = 0
        Else
            cboPrinter.SelectedItem = Globals.Settings.PRINTER
        End If

        txtPgmFilesDir.Text = Globals.Settings.DATA_FILE_PATH
        ' An empty stored path falls back to the document path; the same fallback is used for the
        ' recovery, link mode and label info folders.
        If txtPgmFilesDir.Text = "" Then
            txtPgmFilesDir.Text = SyvaRa.Globals.DocumentPath
        End If

        txtRecoveryPath.Text = Globals.Settings.DATA_RECOVERY_PATH
        If txtRecoveryPath.Text = "" Then
            txtRecoveryPath.Text = SyvaRa.Globals.DocumentPath
        End If

        txtFilter.Text = Globals.Settings.PROGRAMS_FILTER

        'Select appropriate index 
        If Globals.Settings.SELECTED_LABEL_INDEX < cboLabelSelection.Items.Count() Then
            ' A stored index at or beyond the item count falls back to the first label, e.g. index
            ' 5 with 3 items selects 0.
            cboLabelSelection.SelectedIndex = Globals.Settings.SELECTED_LABEL_INDEX
        Else
            cboLabelSelection.SelectedIndex = 0
        End If

        'Language
        DefaultLanguage = Globals.Settings.LANGUAGE
        If DefaultLanguage <> "" Then
            ' The stored value is the combo text saved by cmdOk_Click, so it may be in English or
            ' French depending on the language active when it was saved. Both spellings map to the
            ' same resource key, which is then shown in the current language. Unknown text shows
            ' auto detect, and an empty value leaves the combo as designed.
            Select Case DefaultLanguage.ToUpper
                Case "AUTO DETECT"
                    cboLanguageSelection.Text = resManager.GetString("strAutoDetect")
                Case "DÉTECTION AUTOMATIQUE"
                    cboLanguageSelection.Text = resManager.GetString("strAutoDetect")
                Case "ENGLISH"
                    cboLanguageSelection.Text = resManager.GetString("strEnglish")
                Case "ANGLAISE"
                    cboLanguageSelection.Text = resManager.GetString("strEnglish")
                Case "FRENCH"
                    cboLanguageSelection.Text = resManager.GetString("strFrench")
                Case "FRANÇAISE"
                    cboLanguageSelection.Text = resManager.GetString("strFrench")
                Case Else
                    cboLanguageSelection.Text = resManager.GetString("strAutoDetect")
            End Select
        End If

        ' The library stores only the port number, so "COM" is prefixed here and stripped again
        ' with Substring(3) in cmdOk_Click, e.g. 4 becomes "COM4" and "COM4" becomes 4.
        cboCommPort.SelectedItem = "COM" & ECM_ComPort_IO_Lib.My.MySettings.Default.COMMPORT

        nudCableThreshold.Text = Globals.Settings.CABLE_THRESHOLD

        If Globals.Settings.LINK_MODE_FILE_PATH = "" Then
            txtLinkModeDir.Text = SyvaRa.Globals.DocumentPath
        Else
            txtLinkModeDir.Text = Globals.Settings.LINK_MODE_FILE_PATH
        End If

        If Globals.Settings.LABEL_INFO_FILE_PATH = "" Then
            txtLabelInfoDir.Text = SyvaRa.Globals.DocumentPath
        Else
            txtLabelInfoDir.Text = Globals.Settings.LABEL_INFO_FILE_PATH
        End If

        'Allow Reprogram
        DefaultLanguage = Globals.Settings.ALLOW_REPROGRAM
        If DefaultLanguage <> "" Then
            ' Same bilingual mapping as the language setting, applied to the stored reprogram
            ' choice; unrecognised text falls back to No.
            Select Case DefaultLanguage.ToUpper
                Case "NO"
                    cboAllowReprogram.Text = resManager.GetString("strNo")
                Case "NON"
                    cboAllowReprogram.Text = resManager.GetString("strNo")
                Case "PROMPT"
                    cboAllowReprogram.Text = resManager.GetString("strPrompt")
                Case "COMMANDE"
                    cboAllowReprogram.Text = resManager.GetString("strPrompt")
                Case "YES"
                    cboAllowReprogram.Text = resManager.GetString("strYes")
                Case "OUI"
                    cboAllowReprogram.Text = resManager.GetString("strYes")
                Case Else
                    cboAllowReprogram.Text = resManager.GetString("strNo")
            End Select
        End If

        'Password
        txtPassword.Text = Globals.Settings.PASSWORD

        'Checkboxes
        _enableMotorPulse.Checked = Globals.Settings.DO_PROGRAM_SUCCESS_MOTOR_KICK
        chkIncludeSubFolders.Checked = Globals.Settings.INCLUDE_SUB_FOLDERS
        chkPerformAdditionalBarcodeProcessing.Checked = Globals.Settings.PERFORM_ADDITIONAL_BARCODE_PROCESSING
        chkPrintLabel.Checked = Globals.Settings.PRINT_LABEL
        chkPrintErrorLabel.Checked = Globals.Settings.PRINT_ERROR_LABEL
        ' The checkbox is the inverse of the stored flag; cmdOk_Click inverts it back.
        chkShiftToPrintableArea.Checked = Not Globals.Settings.PRINT_ORIGIN_AT_MARGINS
        chkShowUI.Checked = Globals.Settings.SHOW_UI_DURING_PROGRAMMING
        chkBlinkOnError.Checked = Globals.Settings.BLINK_ON_ERROR
        chkDisplayErrors.Checked = Globals.Settings.DISPLAY_ERRORS_IN_LINK_MODE
        chkStartInLinkMode.Checked = Globals.Settings.FORCE_LINK_MODE

        'Licence
        If String.IsNullOrEmpty(Globals.Settings.Licence_Location) Then
            ' With no stored licence location, the LICENCE_PATH setting is shown instead.
            txtLicencePath.Text = Globals.Settings.LICENCE_PATH
        Else
            ' A location containing ".dat" is treated as a file, and only its folder is shown,
            ' e.g. "C:\Lic\key.dat" becomes "C:\Lic". Otherwise the value is shown as a folder.
            If Globals.Settings.Licence_Location.Contains(".dat") Then
                txtLicencePath.Text = System.IO.Path.GetDirectoryName(Globals.Settings.Licence_Location)
            Else
                txtLicencePath.Text = Globals.Settings.Licence_Location
                txtPassword.Focus()
            End If
        End If

        chkDisallowConcurrentInstances.Checked = Globals.Settings.DISSALOW_CONCURRENT_INSTANCES

        ' Loading is done; later printer selections by the user are handled normally.
        LoadingUI = False

    End Sub
    ''' <summary>
    ''' Nothing is written unless ValidInputs(True) passes; on failure the message has been shown
    ''' and the dialog stays open for correction.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        'Data: Copy from form and write updated settings to system

        If ValidInputs(True) Then
            'File paths
            Globals.Settings.DATA_FILE_PATH = txtPgmFilesDir.Text
            Globals.Settings.DATA_RECOVERY_PATH = txtRecoveryPath.Text
            Globals.Settings.PROGRAMS_FILTER = txtFilter.Text
            Globals.Settings.INCLUDE_SUB_FOLDERS = chkIncludeSubFolders.Checked

            'Selected Label
            Globals.Settings.SELECTED_LABEL_INDEX = cboLabelSelection.SelectedIndex

            'Language
            Globals.Settings.LANGUAGE = cboLanguageSelection.Text

            'Comm Port
            ECM_ComPort_IO_Lib.My.MySettings.Default.COMMPORT = CInt(cboCommPort.Text.Substring(3))
            ' The COM port is saved immediately to the library's own settings, separately from
            ' WriteCurrentConfigData below.
            ECM_ComPort_IO_Lib.My.MySettings.Default.Save()

            'Printer
            Globals.Settings.PRINTER = cboPrinter.Text
            ' PRINTER receives the combo text even for the file pseudo-printer; PRINT_TO_FILE is
            ' what tells the two cases apart.
            If cboPrinter.SelectedIndex = 0 Then
                Globals.Settings.PRINT_TO_FILE = True
            Else
                Globals.Settings.PRINT_TO_FILE = False
            End If


            'Cable Threshold
            Globals.Settings.CABLE_THRESHOLD = CInt(nudCableThreshold.Text)

            'Link Mode Dir
            Globals.Settings.LINK_MODE_FILE_PATH = txtLinkModeDir.Text

            'Label Info File Path
            Globals.Settings.LABEL_INFO_FILE_PATH = txtLabelInfoDir.Text

            'Allow Reprogram Label INFO
            Globals.Settings.ALLOW_REPROGRAM = cboAllowReprogram.Text

            'Password
            Globals.Settings.PASSWORD = txtPassword.Text

            'Checkboxes
            Globals.Settings.DO_PROGRAM_SUCCESS_MOTOR_KICK = _enableMotorPulse.Checked
            Globals.Settings.PERFORM_ADDITIONAL_BARCODE_PROCESSING = chkPerformAdditionalBarcodeProcessing.Checked
            Globals.Settings.PRINT_LABEL = chkPrintLabel.Checked
            Globals.Settings.PRINT_ERROR_LABEL = chkPrintErrorLabel.Checked
            Globals.Settings.PRINT_ORIGIN_AT_MARGINS = Not chkShiftToPrintableArea.Checked
            Globals.Settings.BLINK_ON_ERROR = chkBlinkOnError.Checked
            Globals.Settings.SHOW_UI_DURING_PROGRAMMING = chkShowUI.Checked
            Globals.Settings.DISPLAY_ERRORS_IN_LINK_MODE = chkDisplayErrors.Checked
            Globals.Settings.FORCE_LINK_MODE = chkStartInLinkMode.Checked

            'Disconnect
            Globals.Settings.DISSALOW_CONCURRENT_INSTANCES = chkDisallowConcurrentInstances.Checked

            'License
            Globals.Settings.Licence_Location = txtLicencePath.Text

            'Write settings to system
            Globals.App.WriteCurrentConfigData()

            'Log
            Globals.Logger.LogEvent(cLogger.EventCategory.SystemEntry, cLogger.ErrorCategory.NoError, "", "", "", resManager.GetString("strSystemSettingsStored"))

            ' Setting DialogResult before Close lets the caller of ShowDialog see OK.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Close()

        End If

    End Sub
    ''' <summary>
    ''' Checks run in a fixed order and return False at the first failure. DisplayErrors controls
    ''' every message box except the password-length one, which always shows. Checked in order:
    ''' program, recovery and licence folders, COM port, printer, cable threshold, link mode and
    ''' label info folders, then password length.
    ''' </summary>
    Function ValidInputs(ByVal DisplayErrors As Boolean) As Boolean

        'Verify values stored in dialog box are valid.
        'If parameters are not valid, not then display message box

        Dim PortFound As Boolean = False
        Dim sPrinterName As String

        If Not System.IO.Directory.Exists(txtPgmFilesDir.Text) Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strProgramFilesDirectoryError") & vbNewLine & resManager.GetString("strDirectoryDoesNotExist"), MsgBoxStyle.Critical, resManager.GetString("strDirectoryError"))
            End If
            Return False
        End If

        If Not System.IO.Directory.Exists(txtRecoveryPath.Text) Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strRecoveryFileDirectoryError") & vbNewLine & resManager.GetString("strDirectoryDoesNotExist"), MsgBoxStyle.Critical, resManager.GetString("strDirectoryError"))
            End If
            Return False
        End If

        If Not System.IO.Directory.Exists(txtLicencePath.Text) Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strLicensePathError") & vbNewLine & resManager.GetString("strDirectoryDoesNotExist"), MsgBoxStyle.Critical, resManager.GetString("strDirectoryError"))
            End If
            Return False
        End If

        ' The selected text must exactly match one of the ports reported by
        ' CommManager.ComPorts(False).
        For Each port As String In CommManager.ComPorts(False)
            If port.ToString = cboCommPort.Text Then
                PortFound = True
                Exit For
            End If
        Next

        If Not PortFound Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strCommPortSelectionError") & "." & vbCrLf & resManager.GetString("strSelectedCommPortNotFound") & " " & resManager.GetString("strPleaseSelectAValidCommPortAndTryAgain"), MsgBoxStyle.Critical, resManager.GetString("strCommPortSelectionError"))
            End If
            Return False
        End If

        ' PortFound is reused here as the printer-found flag.
        PortFound = False
        If cboPrinter.SelectedIndex = 0 Then
            PortFound = True
        Else
            For Each sPrinterName In PrinterSettings.InstalledPrinters
                If sPrinterName.ToString = cboPrinter.SelectedItem Then
                    PortFound = True
                    Exit For
                End If
            Next
        End If

        ' A missing printer only fails when label printing is enabled; with printing off, the
        ' chain goes on to the cable threshold checks.
        If Not PortFound AndAlso chkPrintLabel.Checked = True Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strPrinterSelectionError") & "." & vbCrLf & resManager.GetString("strSelectedPrinterNotFound") & " " & resManager.GetString("strPleaseSelectAValidPrinterAndTryAgain"), MsgBoxStyle.Critical, resManager.GetString("strPrinterSelectionError"))
            End If
            Return False
        ElseIf nudCableThreshold.Text = 0 Then
            If DisplayErrors Then
                If MsgBox(resManager.GetString("strCableThresholdWarning") & "." & vbCrLf & resManager.GetString("strASettingOfZeroForTheCableThresholdMeansNoCableWarningMessagesWillBeGenerated") & vbNewLine & resManager.GetString("strAreYouSureYouWantToDisableTheseCableWarnings"), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, resManager.GetString("strCableThresholdWarning")) = MsgBoxResult.Yes Then
                Else
                    Return False
                End If
            End If
        ElseIf nudCableThreshold.Text < 0 Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strCableThresholdError") & "." & vbCrLf & resManager.GetString("strPleaseSelectAValidCableThresholdAndTryAgain"), MsgBoxStyle.Critical, resManager.GetString("strCableThresholdError"))
            End If
            Return False
        End If

        If Not System.IO.Directory.Exists(txtLinkModeDir.Text) Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strLinkModeDirectoryError") & vbNewLine & resManager.GetString("strDirectoryDoesNotExist"), MsgBoxStyle.Critical, resManager.GetString("strDirectoryError"))
            End If
            Return False
        End If

        If Not System.IO.Directory.Exists(txtLabelInfoDir.Text) Then
            If DisplayErrors Then
                MsgBox(resManager.GetString("strLabelInfoDirectoryError") & vbNewLine & resManager.GetString("strDirectoryDoesNotExist"), MsgBoxStyle.Critical, resManager.GetString("strDirectoryError"))
            End If
            Return False
        End If

        ' An empty password is allowed; otherwise its length must be 5 to 15 inclusive, so 4
        ' characters fail and 15 pass.
        If txtPassword.Text <> "" And (txtPassword.Text.Length < 5 Or txtPassword.Text.Length > 15) Then
            MessageBox.Show(resManager.GetString("strPleaseEnterAPasswordBetween5And15CharactersLong"), resManager.GetString("strInvalidPasswordLength"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Validation runs silently. Valid settings close the dialog with Cancel. Invalid settings
    ''' prompt the user: Yes returns to the dialog, and any other answer prepares the main form for
    ''' exit and ends the process with End.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        'close dialog without saving any changes
        If ValidInputs(False) Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Close()
        Else
            If MsgBox(resManager.GetString("strSettingsValuesAreNotAllValid") & " " & vbCrLf & resManager.GetString("strThisApplicationCannotRunWithoutValidSettings") & vbNewLine & vbNewLine & resManager.GetString("strDoYouWantToReturnToTheSettingsDialogToProvideValidValues") & vbNewLine & vbNewLine & resManager.GetString("strPressingNoWillEndThisApplication") & vbNewLine, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, resManager.GetString("strSettingsError")) <> MsgBoxResult.Yes Then
                Globals.MainForm.PrepForExit()
                End
            End If
        End If

    End Sub
    ''' <summary>
    ''' The browser starts at the current text and its selected path replaces the text box value.
    ''' The same FolderBrowserDialog1 is used by every browse button and is disposed after each use.
    ''' </summary>
    Private Sub cmdPgmFilesDirBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPgmFilesDirBrowse.Click

        'Browse for the Program File Directory
        Dim newDir As String

        FolderBrowserDialog1.SelectedPath = txtPgmFilesDir.Text
        If FolderBrowserDialog1.ShowDialog Then
            newDir = FolderBrowserDialog1.SelectedPath
            txtPgmFilesDir.Text = newDir
        End If
        FolderBrowserDialog1.Dispose()

    End Sub
    Private Sub cmdRecoveryPathBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRecoveryPathBrowse.Click

        'Browse for the Recovery Program File Directory
        Dim newDir As String

        FolderBrowserDialog1.SelectedPath = txtRecoveryPath.Text
        If FolderBrowserDialog1.ShowDialog Then
            newDir = FolderBrowserDialog1.SelectedPath
            txtRecoveryPath.Text = newDir
        End If
        FolderBrowserDialog1.Dispose()

    End Sub
    ''' <summary>
    ''' The new folder is compared with the stored licence location, not with the text box. A
    ''' trailing backslash is trimmed first, so "C:\Lic\" matches a selection of "C:\Lic". A
    ''' different folder is taken only after the user confirms, because it takes effect only after a
    ''' restart.
    ''' </summary>
    Private Sub cmdLicenceBrowser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLicenceBrowser.Click

        Dim currentLicencePath As String = Globals.Settings.Licence_Location

        FolderBrowserDialog1.SelectedPath = txtLicencePath.Text

        If (FolderBrowserDialog1.ShowDialog) Then

            If Not String.IsNullOrEmpty(currentLicencePath) AndAlso currentLicencePath.Substring(currentLicencePath.Length - 1) = "\" Then
                currentLicencePath = currentLicencePath.Remove(currentLicencePath.Length - 1, 1)
            End If


            If currentLicencePath = FolderBrowserDialog1.SelectedPath Then
                txtLicencePath.Text = currentLicencePath
            Else
                If MessageBox.Show("License path has been modified. The software will need to be closed in order for this setting to take effect. Do you want to updated the new path", "Licence Path Selection", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    txtLicencePath.Text = FolderBrowserDialog1.SelectedPath
                End If

            End If

        End If
        FolderBrowserDialog1.Dispose()

    End Sub
    ''' <summary>
    ''' Clamps a value above Maximum back to Maximum when the control loses focus.
    ''' </summary>
    Private Sub nudCableThreshold_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles nudCableThreshold.Validating

        'don't allow values higher than the defined max
        If nudCableThreshold.Value > nudCableThreshold.Maximum Then
            nudCableThreshold.Value = nudCableThreshold.Maximum
        End If

    End Sub
    ''' <summary>
    ''' Unlike the program and recovery folders, this folder is stored with a trailing backslash,
    ''' e.g. "D:\Link" becomes "D:\Link\".
    ''' </summary>
    Private Sub cmdLinkModeDirBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinkModeDirBrowse.Click

        'Browse for the Link Mode ECM Data Directory
        Dim newDir As String

        FolderBrowserDialog1.SelectedPath = txtLinkModeDir.Text
        If FolderBrowserDialog1.ShowDialog Then
            newDir = FolderBrowserDialog1.SelectedPath
            txtLinkModeDir.Text = newDir
            If Not txtLinkModeDir.Text.EndsWith("\") Then
                txtLinkModeDir.Text &= "\"
            End If
        End If
        FolderBrowserDialog1.Dispose()

    End Sub
    ''' <summary>
    ''' Same as the link mode browse: the chosen folder always ends with a backslash.
    ''' </summary>
    Private Sub cmdLabelInfoDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLabelInfoDir.Click

        'Browse for the Label Info ECM Data File Directory
        Dim newDir As String

        FolderBrowserDialog1.SelectedPath = txtLabelInfoDir.Text
        If FolderBrowserDialog1.ShowDialog Then
            newDir = FolderBrowserDialog1.SelectedPath
            txtLabelInfoDir.Text = newDir
            If Not txtLabelInfoDir.Text.EndsWith("\") Then
                txtLabelInfoDir.Text &= "\"
            End If
        End If
        FolderBrowserDialog1.Dispose()

    End Sub
    ''' <summary>
    ''' The combo texts are mapped to resource keys using the strings of the culture active before
    ''' the switch. Then the UI culture changes, the resource manager is rebuilt and the keys are
    ''' looked up again. Example: with English active, picking "French" gives key strFrench and
    ''' culture fr-FR. The French text for strFrench then differs from "French", so the form is
    ''' retranslated and both combos are refilled in French.
    ''' </summary>
    Private Sub cboLanguageSelection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLanguageSelection.SelectedIndexChanged

        'Language selection have been changed. Update
        Dim foundString As String = ""
        Dim languageString As String = cboLanguageSelection.Text.ToUpper

        Dim autoDetect As String = resManager.GetString("strAutoDetect")
        Dim english As String = resManager.GetString("strEnglish")
        Dim french As String = resManager.GetString("strFrench")
        Dim allowReprogram As String = ""
        Dim no As String = resManager.GetString("strNo")
        Dim prompt As String = resManager.GetString("strPrompt")
        Dim yes As String = resManager.GetString("strYes")

        Select Case languageString
            Case autoDetect.ToUpper
                foundString = "strAutoDetect"
            Case english.ToUpper
                foundString = "strEnglish"
            Case french.ToUpper
                foundString = "strFrench"
            Case Else
                foundString = "strAutoDetect"

        End Select

        ' Captured as a resource key before the culture changes so the reprogram choice can be
        ' shown again in the new language.
        Select Case cboAllowReprogram.Text.ToUpper
            Case no.ToUpper
                allowReprogram = "strNo"
            Case prompt.ToUpper
                allowReprogram = "strPrompt"
            Case yes.ToUpper
                allowReprogram = "strYes"
            Case Else
                allowReprogram = "strNo"
        End Select


        Select Case languageString
            Case autoDetect.ToUpper
                ' Auto detect uses the thread's formatting culture as the UI culture.
                Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentCulture

            Case english.ToUpper
                Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US")

            Case french.ToUpper
                Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("fr-FR")

            Case Else
                Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentCulture

        End Select

        ' Keeps _labelSelection current, or restores it when the selection has been cleared to -1.
        If cboLabelSelection.SelectedIndex <> -1 Then
            _labelSelection = cboLabelSelection.SelectedIndex
        Else
            cboLabelSelection.SelectedIndex = _labelSelection
        End If

        resManager = New System.Resources.ResourceManager("ECM_FactoryProgrammer.strRosettaStone", GetType(frmMain).Assembly)

        ' Because the UI culture was just changed, this returns the chosen language's own name in
        ' that language.
        languageString = resManager.GetString(foundString)

        ' Retranslation happens only when the displayed text differs from the new translation. If
        ' setting the combo text below raises this event again, the texts then match and the work
        ' is not repeated.
        If languageString.ToUpper() <> cboLanguageSelection.Text.ToUpper() Then
            SyvaRa.UserInterface.UpdateInterfaceForm(Me, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
            cboLanguageSelection.Text = languageString
            cboAllowReprogram.Text = resManager.GetString(allowReprogram)

        End If

    End Sub

    ''' <summary>
    ''' Changes are written to Globals.Settings at once, not on OK.
    ''' </summary>
    Private Sub cboPrinter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPrinter.SelectedIndexChanged

        If LoadingUI Then Exit Sub

        ' The file pseudo-printer asks for an output file. Cancelling that dialog clears the
        ' print-to-file flag, the printer and the selection. Clearing the selection to -1
        ' re-enters this handler through the Else branch, which finds no selected item and keeps
        ' PRINTER empty.
        If cboPrinter.SelectedIndex = 0 Then

            Globals.Settings.PRINT_TO_FILE = True

            Dim dlg As SaveFileDialog = New SaveFileDialog()
            dlg.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
            If (dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Globals.Settings.PRINT_TO_FILE_PATH = dlg.FileName
            Else
                Globals.Settings.PRINT_TO_FILE = False
                Globals.Settings.PRINTER = ""
                cboPrinter.SelectedIndex = -1
            End If
        Else
            Globals.Settings.PRINT_TO_FILE = False
            If IsNothing(cboPrinter.SelectedItem) Then
                Globals.Settings.PRINTER = ""

            Else
                Globals.Settings.PRINTER = cboPrinter.SelectedItem.ToString
            End If
        End If
    End Sub

End Class
