Option Strict Off
Option Explicit On

Imports SyvaRa

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
	#Region "Members"
	#End Region
	'end private

	#Region "Methods"

#Region "AuditAMotor"
	''' <summary>
	''' Returns an empty string when a failure was already shown in a message box or the customer
	''' may not read the motor. It returns the "may be corrupted" text when the motor reports a bad
	''' section checksum, and otherwise returns the full report text. The caller can tell these
	''' cases apart only by the string.
	''' </summary>
	Private Function AuditAMotor() As String
		Dim intCurrentMemMap As Integer
		Dim bytMemMapVersion As Byte
		Dim bytChecksumMSB_Motor_Specific As Byte
		Dim bytChecksumLSB_Motor_Specific As Byte
		Dim bytChecksumMSB_Application_Specific As Byte
		Dim bytChecksumLSB_Application_Specific As Byte
		Dim bytChecksumMSB_Production As Byte
		Dim bytChecksumLSB_Production As Byte
		Dim bytChecksumMSB_Extended As Byte
		Dim bytChecksumLSB_Extended As Byte
		' These calculated-checksum bytes are shared scratch outputs for every verification
		' request below. Only the pass flags and the stored extended MSB are looked at afterwards.
		Dim bytChecksumMSB_calc As Byte
		Dim bytChecksumLSB_calc As Byte

		Dim CurrentMotorType As SyvaRa.UserMemory.ProductTypes = SyvaRa.UserMemory.ProductTypes.Legacy
		Dim UserMemoryMotor As SyvaRa.UserMemory
		Dim controllerRevision As Single = 0.0
		Dim controllerType As Short = 0
		' This stays the "unknown" text unless the data file holds an application whose model GUID
		' matches the motor's GUID.
		Dim strAppName As String = resManager.GetString("strUnknown")

		Dim intVerifyCall As Integer

		' The flags start True so that a section that is never checked, such as extended settings
		' on other map types, cannot fail the combined test further down.
		Dim blnOK_Motor_Specific As Boolean = True
		Dim blnOK_Application_Specific As Boolean = True
		Dim blnOK_Production As Boolean = True
		Dim blnOK_Extended As Boolean = True

		Dim CommPort As ECM_ComPort_IO_Lib.CommManager = App.ComPort
		' Each early-return path below resets the cursor to Default before showing its message
		' box.
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		' The error message is cleared first because passthrough failure is detected only by
		' ErrorMessage being non-empty, not by a return value.
		CommPort.ClearErrorMessage()
		Call CommPort.ConnectToPI()
		If Not CommPort.Connected Then
			Me.Cursor = System.Windows.Forms.Cursors.Default
			Call MessageBox.Show(resManager.GetString("strUnableToConnectToTIB") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return ""
		Else
			Call CommPort.EnterPIPassthroughMode(False)
			If CommPort.ErrorMessage.Length > 0 Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(resManager.GetString("strUnableToEstablishCommunicationsWithTheMotor") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			' The memory map type lands in intVerifyCall. It decides below whether the extended
			' section exists, and it is copied into the memory object before the read.
			If Not CommPort.RequestMemoryMapType(intVerifyCall, bytMemMapVersion, False) Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			' A False return means the request itself failed and aborts the audit. A checksum
			' mismatch instead comes back as blnOK_Motor_Specific = False and is handled by the
			' combined test further down.
			If Not CommPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.motor_settings, blnOK_Motor_Specific, bytChecksumMSB_Motor_Specific, bytChecksumLSB_Motor_Specific, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(resManager.GetString("strErrorVerifyingMotorChecksumsStoredInMotor") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			If Not CommPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.application_settings, blnOK_Application_Specific, bytChecksumMSB_Application_Specific, bytChecksumLSB_Application_Specific, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(resManager.GetString("strErrorVerifyingApplicationChecksumsStoredInMotor") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			If Not CommPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.production_settings, blnOK_Production, bytChecksumMSB_Production, bytChecksumLSB_Production, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(resManager.GetString("strErrorVerifyingProductionChecksumsStoredInMotor") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			' The extended settings section is checked only when the motor reports memory map type
			' 4 or 5.
			If ((intVerifyCall = 4) Or (intVerifyCall = 5)) Then
				If Not CommPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.extended_settings, blnOK_Extended, bytChecksumMSB_Extended, bytChecksumLSB_Extended, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
					' When the extended request fails but the stored MSB it returned equals 45,
					' the section is counted as OK and the audit goes on instead of aborting.
					If bytChecksumMSB_Extended = Convert.ToByte(45) Then
						blnOK_Extended = True
					Else
						CommPort.Disconnect()
						Me.Cursor = System.Windows.Forms.Cursors.Default
						Call MessageBox.Show(resManager.GetString("strErrorVerifyingExtendedChecksumsStoredInMotor") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return ""
					End If
				End If
			End If

			' Any section that failed its checksum ends the audit. The event is logged and the
			' port disconnected, and the corruption text is returned instead of an empty string,
			' so it is shown as the result.
			If Not (blnOK_Motor_Specific And blnOK_Application_Specific And blnOK_Production And blnOK_Extended) Then
				Call Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , Me.MtrPgm.MdlName, , resManager.GetString("strTheConnectedMotorContainsInvalidData"))
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Return resManager.GetString("strApplicationDataStoredInMotorMayBeCorrupted")
			End If

			If Not CommPort.DetermineMPT(CurrentMotorType, controllerRevision, controllerType, False) Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(resManager.GetString("strUnableToDetermineMotorType") & ControlChars.Lf & CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			' A product type of -1 from DetermineMPT is treated as Legacy so that NewUserMemory
			' still gets a usable type.
			If CurrentMotorType = -1 Then
				CurrentMotorType = UserMemory.ProductTypes.Legacy
			End If
			' NewUserMemory builds the memory object for the detected type. It is given the map
			' type before ReadUserMemory so the read uses the right layout.
			UserMemoryMotor = NewUserMemory(CurrentMotorType)
			UserMemoryMotor.MemoryMapType = intVerifyCall

			' Clearing here means any message shown on read failure comes from ReadUserMemory
			' alone.
			CommPort.ClearErrorMessage()

			If Not CommPort.ReadUserMemory(UserMemoryMotor) Then
				CommPort.Disconnect()
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			Dim contRev As Integer = UserMemoryMotor.ByteValueAt("_nvContRev")
			' A Legacy motor whose _nvContRev byte is 20 is re-read as an X13 HV layout. The new
			' object fully replaces the first read, and GUID auto-update is turned off before it
			' is filled.
			If CurrentMotorType = UserMemory.ProductTypes.Legacy AndAlso contRev = 20 Then
				CurrentMotorType = UserMemory.ProductTypes.X13HV
				UserMemoryMotor = New UserMemoryX13_HV("")
				UserMemoryMotor.GUIDAutoUpdateAllowed = False
				If Not CommPort.ReadUserMemory(UserMemoryMotor) Then
					CommPort.Disconnect()
					Me.Cursor = System.Windows.Forms.Cursors.Default
					Call MessageBox.Show(CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return ""
				End If
			End If

			' The port is closed here, so none of the later steps touch the motor.
			Call CommPort.Disconnect()

			' A refused customer gets its own message and the same empty-string result as a
			' communication failure.
			If Not CustomerCanReadProgram(UserMemoryMotor) Then
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Call MessageBox.Show(resManager.GetString("strMotorWasProgrammedForAnotherCustomer") + ControlChars.CrLf + ControlChars.CrLf + resManager.GetString("strNotAuthorizedToReadMotor"), resManager.GetString("strAuditMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return ""
			End If

			'This does not prevent the user from reading the data: just letting him know checksums are bad
			If Not UserMemoryMotor.Checksums_OK Then
				' This checksum warning does not stop the audit. The report is still built and
				' returned.
				Call MessageBox.Show(resManager.GetString("strChecksumErrorInDataFromMotor") + ControlChars.CrLf + ControlChars.CrLf + resManager.GetString("strDataMayBeCorrupt"), resManager.GetString("strChecksumError"), MessageBoxButtons.OK)
			End If

			Dim cmp As New SyvaRa.ECM_ModelFileCompiler()
			' The compiler's schema version for this product type is set from App before any
			' application file is loaded.
			ECM_ModelFileCompiler.SchemaVersion(CurrentMotorType) = App.SchemaVersion(CurrentMotorType)

			Dim appInfo As ECM_Application_Info
			' Nothing here means no application in the data file carries the motor's GUID, and the
			' name stays "unknown".
			appInfo = cmp.GetAppInfoForGUID(Globals.Settings.DATA_FILE_PATH, UserMemoryMotor.GUID_ee.ToString)

			If Not appInfo Is Nothing Then
				Dim Application As ECM_Application
				Application = cmp.LoadApplication(appInfo)

				' Find the model that had the same GUID
				For Each Model As ECM_Model In Application.Models
					' GUIDs are compared as strings. The first matching model wins and gives a
					' name like AppName + DelimChar + MdlName.
					If Model.EE.GUID_ee.ToString = UserMemoryMotor.GUID_ee.ToString Then
						strAppName = Application.Info.AppName & DelimChar & Model.MdlName
						Exit For
					End If
				Next
			End If

			CommPort = Nothing

            ' The report is a header line, a blank line, the name line, another blank line, then
            ' the memory object's own GetMotorInfo text.
            Dim motorInfoText As New System.Text.StringBuilder()

            motorInfoText.AppendLine(resManager.GetString("strProgramInformation") & ":")
            motorInfoText.AppendLine()

            motorInfoText.AppendLine(resManager.GetString("strName") + ": " + strAppName)
            motorInfoText.AppendLine()

            motorInfoText.AppendLine(UserMemoryMotor.GetMotorInfo())

            UserMemoryMotor = Nothing

            Return motorInfoText.ToString
        End If
	End Function
#End Region

#Region "Customer Can Read Program"
	''' <summary>
	''' The checks run in this order: foreign-program access allows everything, then an exact
	''' customer match, then blank motor letters, then any related customer ID. For example,
	''' CustomerID "AB " matches letters "AB", and letters "CD" match a related entry " CD" after
	''' trimming.
	''' </summary>
	Private Function CustomerCanReadProgram(ByVal m_EE As UserMemory) As Boolean
		If Globals.App.CanAccessForeignPrograms Then
			Return True
		Else
			' Only the application's ID is trimmed here. The motor's letters are compared as
			' stored, so letters with trailing spaces fail this test and fall through to the
			' related-ID loop.
			If (Globals.App.CustomerID.Trim = m_EE.CustomerLetters) Then
				Return True
			ElseIf (m_EE.CustomerLetters.Trim = "") Then
				Return True
			Else
				For Each sCustomerID As String In Globals.App.RelatedCustomerIDS
					If (m_EE.CustomerLetters = sCustomerID.Trim) Then
						Return True
					End If
				Next
				'if here: did not find a match in related Customers...		
				Return False
			End If
		End If
	End Function
#End Region

#Region "Write Motor Flash"
	''' <summary>
	''' Enters data-flash mode, erases the EE data block, then writes the given memory, stopping at
	''' the first step that fails. WriteErrMessage is set only on failure, from the port's
	''' ErrorMessage, and is left untouched on success.
	''' </summary>
	Private Function WriteMotorFlash(ByRef NewUserMemoryMotor As UserMemory, ByRef WriteErrMessage As String) As Boolean
		Dim WriteSuccess As Boolean = False

		' There is a fixed 500 ms pause before the port is asked to enter data-flash mode.
		System.Threading.Thread.Sleep(500)
		If App.ComPort.EnterDataFlashMode() Then
			If App.ComPort.EraseDataFlashMemory(ECM_ComPort_IO_Lib.CommManager.DataMemoryBlock.EEDataBlock, False, False) Then
				If App.ComPort.WriteUserMemory(NewUserMemoryMotor) Then
					WriteSuccess = True
				Else
					WriteErrMessage = App.ComPort.ErrorMessage
				End If
			Else
				WriteErrMessage = App.ComPort.ErrorMessage
			End If
			' Once data-flash mode was entered it is exited whether the erase or the write
			' succeeded or not. The result of the exit call is not checked.
			App.ComPort.ExitDataFlashMode(False)
		Else
			WriteErrMessage = App.ComPort.ErrorMessage
		End If
		Return WriteSuccess
	End Function
#End Region

#Region "Write Secondary Memory to motor"
	''' <summary>
	''' With usedOnly set, each used block is written in its own call and the first failure returns
	''' False. An empty block list returns True with nothing written. Otherwise the whole configured
	''' range is written in one call.
	''' </summary>
	Private Function WriteSecondaryMemory(ByVal ee As SecondaryUserMemory, ByVal usedOnly As Boolean) As Boolean
		Dim BytesToReadWrite As Integer = ee.UserMemoryBytesToReadWrite
		' The start offset is the high byte shifted left 8 bits plus the low byte. For example,
		' high 0x01 and low 0x20 give 256 + 32 = 288.
		Dim StartOffset As Integer = Convert.ToInt16(CType(ee.UserMemoryStartingOffsetHigh, Int16) << 8) + CType(ee.UserMemoryStartingOffsetLow, Int16)
		If usedOnly Then
			Dim blocklist As List(Of SecondaryMemoryBlock) = Nothing
			blocklist = ee.GetUsedMemoryBlocks
			For Each block As SecondaryMemoryBlock In blocklist
				If Not Globals.App.ComPort.WriteSecondaryMemory(ee, block.Offset, block.Length)	Then
					Return False
				End If
			Next
			Return True
		End If
		Return Globals.App.ComPort.WriteSecondaryMemory(ee, StartOffset, BytesToReadWrite)
	End Function
#End Region

#Region "Kick Motor to Identify Success"
	''' <summary>
	''' Runs the motor briefly clockwise as a visible success signal. Every failure, including
	''' exceptions, is only logged with the same message, so callers never see an error from this
	''' method.
	''' </summary>
	Private Sub KickMotor(ByVal mpt As UserMemory.ProductTypes)
		Dim kickPct As Single = 3.0
		Dim kickTimeSecs As Single = 1

		Try
			Single.TryParse(Globals.Settings.MOTOR_KICK_LEVEL_PCT, kickPct)
			' A negative level becomes 5 percent and anything above 100 is capped at 100. For
			' example, a setting of "150" gives 100.
			If kickPct < 0 Then kickPct = 5
			If kickPct > 100 Then kickPct = 100

			'Note: the motor must run longer than the watchdog time... It also needs to run long
			'enough for us to verify that it ran.  So I added a separate timer
			'in this case i increased the maximum time, because right now
			'I just want to confirm I can start and stop the motor quickly, and slightly longer
			'than the watchdog timer.
			Single.TryParse(Globals.Settings.MOTOR_KICK_TIME_SECS, kickTimeSecs)
			' The run time is kept between its limits: negative becomes 1 second and anything over
			' 10 becomes 10.
			If kickTimeSecs < 0 Then kickTimeSecs = 1
			If kickTimeSecs > 10 Then kickTimeSecs = 10

			With Globals.App.ComPort
				' Rotation is set before the motor starts, and a failure here exits before Go is
				' ever called.
				If Not .SetRotation(ECM_ComPort_IO_Lib.CommManager.RotDirs.CW) Then
					Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , "", "", resManager.GetString("strErrorInitiatingProgrammingSuccessfulMotorPulseIndicator"))
					Exit Sub
				End If

				' The level goes as a percentage; Go scales it to the 16-bit torque value.
				If Not .Go(kickPct, False) Then
					Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , "", "", resManager.GetString("strErrorInitiatingProgrammingSuccessfulMotorPulseIndicator"))
					Exit Sub
				End If

				' The Single seconds value becomes milliseconds through an implicit conversion, so
				' 2.5 seconds sleeps for 2500 ms.
				System.Threading.Thread.Sleep(kickTimeSecs * 1000)
				'It is possible that the connection was lost, or that we accidentally pulled the power
				'In that case, an error message may have already been set, and we certainly wshould NOT
				'be putting up another one.  So, not zeroing the error message field at this point
				If Not .StopMotor(False) Then
					Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , "", "", resManager.GetString("strErrorInitiatingProgrammingSuccessfulMotorPulseIndicator"))
				End If
			End With
		Catch ex As Exception
			' An exception anywhere above, including from the settings parse, is logged with the
			' same pulse-indicator message.
			Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , "", "", resManager.GetString("strErrorInitiatingProgrammingSuccessfulMotorPulseIndicator"))
		End Try
	End Sub
#End Region

#Region "Cable Test"
	''' <summary>
	''' Repeats cable tests until blnStopRequested is set or a test fails, updating the count and
	''' status label on each pass. After the loop ends, for either reason, the port is disconnected
	''' and the button and status are reset.
	''' </summary>
	Private Sub StartCableTests()
		While Not blnStopRequested
			UpdateStatus(StatusEnum.CableTesting)
			' The counter advances only while its text is numeric. Otherwise the text stays as
			' entered and is used as-is in the messages.
			If IsNumeric(txtCableTestCount.Text) Then
				txtCableTestCount.Text = CStr(CDbl(txtCableTestCount.Text) + 1)
			End If
			If Not App.ComPort.TestCableConnections(64, SyvaRa.UserMemory.ProductTypes.NONE) Then
				' A failure shows a message box and ends the loop, so the label keeps the number
				' of the test that failed.
				MsgBox(resManager.GetString("strFailureOnCableTestNumber") & txtCableTestCount.Text & ".", MsgBoxStyle.Exclamation, resManager.GetString("strCableTestFailure"))
				lblStatus.Text = resManager.GetString("strFailureOnCableTest") & txtCableTestCount.Text & "."
				Exit While
			Else
				lblStatus.Text = resManager.GetString("strSuccessOnCableTest") & txtCableTestCount.Text & "."
			End If
		End While
		App.ComPort.Disconnect()
		cmdCableTest.Text = resManager.GetString("strStart")
		cmdCableTest.ImageIndex = 0
		UpdateStatus(StatusEnum.Stopped)
	End Sub

	''' <summary>
	''' Waits for the given time while pumping UI messages with DoEvents, so the form stays
	''' responsive. A zero or negative value returns at once.
	''' </summary>
	Private Sub Delay(ByVal milliseconds As Double)
		Dim StartTime As Date = Now
		Dim StopTime As Date = StartTime.AddMilliseconds(milliseconds)
		While (StartTime < StopTime)
			System.Windows.Forms.Application.DoEvents()
			StartTime = Now
		End While
	End Sub
#End Region

#Region "Detect And Recover From Invalid Data"
	''' <summary>
	''' Returns VerificationRecoveryStatus flags joined with Or. A motor that does not answer gives
	''' MotorDidNotRespond. Bad checksums give VerificationFailed plus whatever recovery outcome
	''' follows. Good checksums give the default status, or RecoveryFileSaveFailure when the user
	''' stops after a failed recovery save. UserMemoryMotor and motfilespec are replaced in place on
	''' some paths.
	''' </summary>
	Private Function DetectInvalidDataAndRecover(ByRef UserMemoryMotor As UserMemory, ByRef motfilespec As String, ByVal validateMotorChecksums As Boolean, ByVal verifyOnly As Boolean) As VerificationRecoveryStatus
        Dim motorErrorInfo As String = ""  ' This variable holds information about motor errors and displays that to the user via a message box shown in this subroutine, otherwise if it is EMPTY it means there was no error. 
        Dim group As String = ""
        Dim serial As String = ""

        Dim bytChecksumMSB_Motor_Specific As Byte
        Dim bytChecksumLSB_Motor_Specific As Byte
        Dim bytChecksumMSB_Application_Specific As Byte
        Dim bytChecksumLSB_Application_Specific As Byte
        Dim bytChecksumMSB_Extended As Byte
        Dim bytChecksumLSB_Extended As Byte
        Dim bytChecksumMSB_Production As Byte
        Dim bytChecksumLSB_Production As Byte
        Dim bytChecksumMSB_calc As Byte
        Dim bytChecksumLSB_calc As Byte

        Dim blnOK_Motor_Specific As Boolean = True
        Dim blnOK_Application_Specific As Boolean = True
        Dim blnOK_Production As Boolean = True
        Dim blnOK_Extended As Boolean = True
        Dim blnOK_User_Memory As Boolean = True
        Dim ReturnStatus As VerificationRecoveryStatus

        ' IF validateMotorChecksums is NOT TRUE it is assumed we are calling function only to check data in the file 
        If validateMotorChecksums Then
            ' Need to ask the motor to return if the motor checksums are valid, we don't want to assume this based on passed value!
            If Not Globals.App.ComPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.motor_settings, blnOK_Motor_Specific, bytChecksumMSB_Motor_Specific, bytChecksumLSB_Motor_Specific, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
                ' The ElseIf chain stops at the first request that fails, so later sections are
                ' not queried once one cannot be read.
                motorErrorInfo = "Unable to verify checksums of motor specific settings section of connected motor." & vbCrLf & Globals.App.ComPort.ErrorMessage
            ElseIf Not Globals.App.ComPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.application_settings, blnOK_Application_Specific, bytChecksumMSB_Application_Specific, bytChecksumLSB_Application_Specific, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
                motorErrorInfo = "Unable to verify checksums of application specific settings section of connected motor." & vbCrLf & Globals.App.ComPort.ErrorMessage
            ElseIf Not Globals.App.ComPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.production_settings, blnOK_Production, bytChecksumMSB_Production, bytChecksumLSB_Production, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
                motorErrorInfo = "Unable to verify checksums of production control values section of connected motor." & vbCrLf & Globals.App.ComPort.ErrorMessage
            ElseIf UserMemoryMotor.MemoryMapType = 4 Or UserMemoryMotor.MemoryMapType = 5 Then
                If Not Globals.App.ComPort.RequestMemoryChecksumVerification(ECM_ComPort_IO_Lib.CommManager.MemorySectionNumber.extended_settings, blnOK_Extended, bytChecksumMSB_Extended, bytChecksumLSB_Extended, bytChecksumMSB_calc, bytChecksumLSB_calc, False) Then
                    ' As in AuditAMotor, a failed extended request whose stored MSB equals 45
                    ' counts as a pass.
                    If bytChecksumMSB_Extended = 45 Then
                        blnOK_Extended = True
                    Else
                        motorErrorInfo = "Unable to verify checksums of extended values section of connected motor." & vbCrLf & Globals.App.ComPort.ErrorMessage
                    End If
                End If
            End If
        Else
            'Note: in the else case, I'm not using the flags as a comparison, but rather, am assuming the 
            'flags were previously verified.
            blnOK_User_Memory = UserMemoryMotor.Checksums_OK
        End If

        'done checking motor checksums:  return any failures to the user.
        If motorErrorInfo <> String.Empty Then
            ' there is some issue communicating with the motor, perhaps it has lost power between the initial
            ' communications challange and this request to verify it's data integrity.
            Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , Me.MtrPgm.MdlName, , motorErrorInfo)
            ' A communication failure returns at once, without offering recovery.
            Return VerificationRecoveryStatus.MotorDidNotRespond
        ElseIf Not ((blnOK_Motor_Specific) And (blnOK_Application_Specific) And (blnOK_Production) And (blnOK_Extended) And (blnOK_User_Memory)) Then
            'motor reported a check sum error.  This calls for some action, and allows the user to switch the project
            'which is a little strange.
            Dim ToUserMemoryStatus As VerificationRecoveryStatus = VerificationRecoveryStatus.VerificationFailed
            ' We now return to the main form the status of recovery actions.  This eliminates repetitious
            ' attempts to recover at higher levels. All attempts are made in this scope.
            'Rather than try to fix a 4 layers of checksum, indicating which one is bad here, we just
            'say the data is corrupted.
            Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , Me.MtrPgm.MdlName, , resManager.GetString("strTheConnectedMotorContainsInvalidData"))
            ' Yes starts recovery. No falls to the end and returns VerificationFailed alone.
            If MessageBox.Show(resManager.GetString("strTheConnectedMotorContainsInvalidData") + vbCrLf + _
            resManager.GetString("strRecoveryFromThisConditionMayBePossible") + vbCrLf + vbCrLf + _
            resManager.GetString("strIfYouClickTheYesButton") + vbCrLf + vbCrLf + _
            resManager.GetString("strDoYouWantToContinue"), resManager.GetString("strMotorError"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Dim dlg As ECM_Toolbox_Application.dlgEnterGroupAndSerialNumber
                Dim recoveryFileFound As Boolean = False

                ' The dialog repeats until a recovery file is found, the user cancels the dialog,
                ' or the user declines to try again.
                Do
                    dlg = New ECM_Toolbox_Application.dlgEnterGroupAndSerialNumber()

                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        group = dlg.Group.ToUpper()
                        serial = dlg.SerialNumber.ToUpper()
                        dlg.Close()
                        dlg.Dispose()

                        ' The recovery file is named from the upper-cased group and serial. For
                        ' example, group "ab" and serial "x7" give AB_X7.mot in
                        ' DATA_RECOVERY_PATH.
                        motfilespec = IO.Path.Combine(Globals.Settings.DATA_RECOVERY_PATH, group & "_" & serial & ".mot")
                        If Not New IO.FileInfo(motfilespec).Exists Then

                            Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , Me.MtrPgm.MdlName, , resManager.GetString("strSalvageDataForMotorNotFound"))
                            If MessageBox.Show(resManager.GetString("strSalvageDataForMotorNotFound") + vbCrLf + _
                            resManager.GetString("strDoYouWantToTryAgain") + vbCrLf + vbCrLf + _
                            resManager.GetString("strIfTouClickTheYesButtonYouWillHaveAnotherChance") + vbCrLf + vbCrLf + _
                            resManager.GetString("strDoYouWantToContinue"), resManager.GetString("strMotorError"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                Exit Do
                            End If
                        Else
                            recoveryFileFound = True
                            Exit Do
                        End If
                    Else
                        dlg.Dispose()
                        Exit Do
                    End If
                Loop

                If Not recoveryFileFound Then
                    ' For example, the result here is VerificationFailed Or RecoveryFileNotFound.
                    ToUserMemoryStatus = ToUserMemoryStatus Or VerificationRecoveryStatus.RecoveryFileNotFound
                    Return ToUserMemoryStatus
                End If

                Dim ToUserMemory As UserMemory = NewUserMemory(UserMemoryMotor.MotorProductType)

                'Check that the ToUserMemory just created is not Nothing before using it, otherwise an 
                'exception will be thrown if it is used and was set to nothing
                If Not ToUserMemory Is Nothing Then
                    ' The saved file is loaded into a fresh object of the motor's product type,
                    ' which then replaces the caller's UserMemoryMotor. MotorFlashRequired tells
                    ' the caller this memory still has to be written to the motor.
                    ToUserMemory.LoadFromMotorolaHexFile(motfilespec)
                    UserMemoryMotor = NewUserMemory(UserMemoryMotor.MotorProductType)
                    UserMemoryMotor = ToUserMemory
                    ToUserMemory = Nothing
                    ToUserMemoryStatus = ToUserMemoryStatus Or VerificationRecoveryStatus.MotorFlashRequired
                Else
                    Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, , Me.MtrPgm.MdlName, , resManager.GetString("strReadOfSalvageFileFailed"))
                    MessageBox.Show(resManager.GetString("strConnectedMotorContainsInvalidData") + " " + resManager.GetString("strReadOfSalvageFileFailed"), resManager.GetString("strWriteToMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ToUserMemoryStatus = ToUserMemoryStatus Or VerificationRecoveryStatus.RecoveryFileLoadFailure
                    Return ToUserMemoryStatus
                End If

                ' a reset will have cleared the passthrough mode
                If UserMemoryMotor.MotorProductType = UserMemory.ProductTypes.ECM_3_52_PSC Then
                    ' The connection is rebuilt in order: ConnectToPI, passing True as the second
                    ' argument for ECM_3_52_PSC motors, then passthrough, then X13 test mode.
                    Call Globals.App.ComPort.ConnectToPI(, True)
                Else
                    Call Globals.App.ComPort.ConnectToPI()
                End If
                Call Globals.App.ComPort.EnterPIPassthroughMode()
                Call Globals.App.ComPort.EnterX13TestMode(False)
                Return ToUserMemoryStatus
            End If
            Return ToUserMemoryStatus
        Else
            ' On the good-checksum path, unless verifyOnly is set, the code makes sure a recovery
            ' file exists for this motor.
            If Not verifyOnly Then
                Dim found As Boolean = False
                ' The group comes from the lookup file under the startup path. If it is not found,
                ' the user is warned across a disconnect and reconnect, and the code goes on with
                ' whatever group text was returned.
                group = UserMemoryMotor.Group(found, System.Windows.Forms.Application.StartupPath).ToUpper()
                If Not found Then
                    Globals.App.ComPort.Disconnect()
                    MessageBox.Show(resManager.GetString("strConnectedMotorBelongsToAGroupNotRecognizedInGroupLookupFile"), resManager.GetString("strWriteToMotor"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If UserMemoryMotor.MotorProductType = UserMemory.ProductTypes.ECM_3_52_PSC Then
                        Call Globals.App.ComPort.ConnectToPI(, True)
                    Else
                        Call Globals.App.ComPort.ConnectToPI()
                    End If
                    Call Globals.App.ComPort.EnterPIPassthroughMode()
                    Call Globals.App.ComPort.EnterX13TestMode(False)
                End If
                serial = UserMemoryMotor.SerialNumberAsBase36.ToUpper()

                motfilespec = IO.Path.Combine(Globals.Settings.DATA_RECOVERY_PATH, group & "_" & serial & ".mot")
                ' An existing recovery file is never overwritten, so the first saved copy for a
                ' group and serial is kept.
                If Not New IO.FileInfo(motfilespec).Exists() Then
                    Try
                        UserMemoryMotor.SaveToMotorolaHexFile(motfilespec)
                    Catch ex As Exception
                        Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.FileError, , Me.MtrPgm.MdlName, , "Unable to save recovery file")
                        ' The user is asked only outside link mode, or when errors are shown in
                        ' link mode. Answering No adds RecoveryFileSaveFailure, while Yes or no
                        ' prompt returns without that flag.
                        If (mnuOptionsLinkMode.Checked = False) OrElse Globals.Settings.DISPLAY_ERRORS_IN_LINK_MODE Then
                            Call Globals.Logger.LogEvent(cLogger.EventCategory.ErrorEntry, cLogger.ErrorCategory.MotorError, serial, Me.MtrPgm.MdlName, group, resManager.GetString("strUnableToSaveRecoveryContinueYesNo"))
                            If MessageBox.Show(resManager.GetString("strUnableToSaveRecoveryContinueYesNo"), resManager.GetString("strWriteToMotor"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                                ReturnStatus = ReturnStatus Or VerificationRecoveryStatus.RecoveryFileSaveFailure
                            End If
                        End If
                    End Try
                End If
            End If
            Return ReturnStatus
        End If
    End Function
#End Region

#Region "EnsureControlMode"
	'NOTE THIS DOES WRITE A MESSAGE TO THE DISPLAY IF YOU ARE NOT IN LINK MODE.
	Private Function EnsureControlMode(ByRef Group As String, Optional ByRef strErrMsg As String = "") As Boolean
		'Purpose: verify the motor is in a control mode allowed
		'for the current application before writing to the motor.
		'This situation may occur if:
		'	user selects an application from an external file that is genneric and
		'   uses all different modes for different motors than the motor originally
		'   selected and also uses additional motors that the motor originally selected
		'   does not use.
		Dim comm As ECM_ComPort_IO_Lib.CommManager = App.ComPort
		' Each failing check below overwrites ErrMsg, so when several fail, only the last one's
		' text is reported.
		Dim ErrMsg As String = ""

		'Insure the modes are allowed
		Select Case MtrPgm.EE.OpMode
			' Each operating mode and regulation mode the program requires must be allowed by the
			' connected motor's memory. Modes not listed here are not checked.
			Case SyvaRa.UserMemory.OperatingMode.PWM
				If (Not Me.UserMemoryMotor.PWM_Mode_Allowed) Then
					ErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInVariableSpeed") + vbLf + _
							resManager.GetString("strWriteMotorOperationHasBeenAborted")
				End If
			Case SyvaRa.UserMemory.OperatingMode.SERIAL
				If (Not Me.UserMemoryMotor.Serial_Input_Mode_Allowed) Then
					ErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInSerialInput") + vbLf + _
							resManager.GetString("strWriteMotorOperationHasBeenAborted")
				End If
			Case SyvaRa.UserMemory.OperatingMode.TSTAT
				If (Not Me.UserMemoryMotor.Discrete_Mode_Allowed) Then
					ErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInDiscreteInput") + vbLf + _
							resManager.GetString("strWriteMotorOperationHasBeenAborted")
				End If
		End Select

		Select Case MtrPgm.EE.RegMode
			Case SyvaRa.UserMemory.RegulationMode.CFM
				If (Not Me.UserMemoryMotor.Constant_CFM_Mode_Allowed) Then
					ErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInConstantCFM") + vbLf + _
							resManager.GetString("strWriteMotorOperationHasBeenAborted")
				End If

			Case SyvaRa.UserMemory.RegulationMode.SPEED
				If (Not Me.UserMemoryMotor.Constant_Speed_Mode_Allowed) Then
					ErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInConstantSpeed") + vbLf + _
							resManager.GetString("strWriteMotorOperationHasBeenAborted")
				End If

		End Select

		' Only MPT_29 programs check field-adjustable taps, so the cast of EE below is reached
		' only for that product type.
		If MtrPgm.MotorProductType = SyvaRa.UserMemory.ProductTypes.MPT_29 Then
			' For MPT_29 programs, EE is a UserMemory_MPT_29.
			If CType(Me.MtrPgm.EE, SyvaRa.UserMemory_MPT_29).GetFieldAdjustableTaps Then
				If Not Me.UserMemoryMotor.Field_Adjust_Mode_Allowed Then
					ErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInAdjustMode") + vbLf + _
							resManager.GetString("strWriteMotorOperationHasBeenAborted")
				End If
			End If
		End If

		' On failure the port is disconnected and strErrMsg set. The reason goes to a message box
		' outside link mode or to the link-mode results, and the abort is logged under the motor's
		' serial and the given group.
		If ErrMsg.Length > 0 Then
			comm.Disconnect()
			strErrMsg = ErrMsg			'set optional parameter so calling function knows why motor operations failed
            'DO NOT WRITE TO DISPLAY IF LINK MODE
			If Not mnuOptionsLinkMode.Checked Then
				MsgBox(ErrMsg & ControlChars.CrLf & App.ComPort.ErrorMessage, MsgBoxStyle.Exclamation, resManager.GetString("strWriteToMotor"))
			Else
				Call WriteLinkModeResults(False, resManager.GetString("strOperatingModeOrRegulationModeRestriction"), Nothing)
			End If
			Call Logger.LogEvent(cLogger.EventCategory.GeneralEntry,
								 cLogger.ErrorCategory.UserError,
								 Me.UserMemoryMotor.SerialNumberAsBase36,
								 Me.MtrPgm.MdlName,
								 Group,
								 resManager.GetString("strProgrammingAbortedDueToControlModeMismatch")
								)

			Return False
		Else
			' On success the port is left connected. Only the local reference is dropped.
			comm = Nothing
			Return True
		End If
	End Function
#End Region

#End Region
	'end methods

End Class
