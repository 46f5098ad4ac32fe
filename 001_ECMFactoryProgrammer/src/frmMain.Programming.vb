' Programs factory motors one at a time over the shared App.ComPort connection and keeps the
' form's exit and settings menus consistent with that work. ProgramMotors runs the batch and calls
' ProgramConnectedMotor for each motor. ProgramConnectedMotor reads the motor into UserMemoryMotor
' and checks that it may be programmed. It then calls StoreCopyOfProductionValues, merges the
' program's editable settings, and calls WriteToConnectedMotor, which writes the motor and reads
' it back into MotorToValidate for comparison. UserMemoryMotor must be filled by
' ProgramConnectedMotor before the other two run, because both read and change it in place.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.IO


Imports SyvaRa
Imports SyvaRa.ECM_Model_Defaults
Imports FentaFen.Reports
Imports ECM_ComPort_IO_Lib


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Single Part Definitions"

#End Region

    ''' <summary>
    ''' Copies the motor's production fields into fixed offsets of its secondary user memory image,
    ''' starting at offset 173. For ECM_SMA motors it then fills each archive page of
    ''' UserMemoryMotor from MtrPgm's archive definition. It returns False only when a referenced
    ''' archive file is missing and the operator chooses to stop; in that case the port is
    ''' disconnected first. Every other path returns True.
    ''' </summary>
    Private Function StoreCopyOfProductionValues(ByVal SmallChip As Boolean, _
                                    ByVal ContRev As Integer, ByVal mptMotorMPT As SyvaRa.UserMemory.ProductTypes) As Boolean


        Dim CM As ECM_ComPort_IO_Lib.CommManager

        CM = App.ComPort

        ' The layout depends on the secondary memory type. 3P0 and Endura put _nvPassmarks first
        ' and the checksum word at 190. 5P0 and SyMax put _nvPassmarksNew first, the four
        ' frequency bytes at 189 to 192 and the checksum at 194. Any other type leaves the
        ' secondary image untouched.
        If TypeOf (UserMemoryMotor.SecondaryUserMemory) Is SecondaryUserMemory3P0 OrElse _
            TypeOf (UserMemoryMotor.SecondaryUserMemory) Is SecondaryUserMemoryEndura Then
            With UserMemoryMotor.SecondaryUserMemory

                .ByteValueAt(173S) = UserMemoryMotor.ByteValueAt("_nvPassmarks")
                .ByteValueAt(174S) = UserMemoryMotor.ByteValueAt("_nvMfrDate0")
                .ByteValueAt(175S) = UserMemoryMotor.ByteValueAt("_nvMfrDate1")
                .ByteValueAt(176S) = UserMemoryMotor.ByteValueAt("_nvMfrDate2")
                .ByteValueAt(177S) = UserMemoryMotor.ByteValueAt("_nvMfrDate3")
                .ByteValueAt(178S) = UserMemoryMotor.ByteValueAt("_nvMfrDate4")
                .ByteValueAt(179S) = UserMemoryMotor.ByteValueAt("_nvMfrDate5")
                .ByteValueAt(180S) = UserMemoryMotor.ByteValueAt("_nvProgBy")
                .ByteValueAt(181S) = UserMemoryMotor.ByteValueAt("_nvCeiling")
                .ByteValueAt(182S) = UserMemoryMotor.ByteValueAt("_nvToolRevLim")
                .ByteValueAt(183S) = UserMemoryMotor.ByteValueAt("_nvVb2_ratio")
                .ByteValueAt(184S) = UserMemoryMotor.ByteValueAt("_ICT_CalRev")
                .ByteValueAt(185S) = UserMemoryMotor.ByteValueAt("_ICT_Fixt")
                .ByteValueAt(186S) = UserMemoryMotor.ByteValueAt("_nvFWRevShort")
                .ByteValueAt(187S) = UserMemoryMotor.ByteValueAt("_nvSpare219")
                .ByteValueAt(188S) = UserMemoryMotor.ByteValueAt("_nvSpdScale")
                .ByteValueAt(189S) = UserMemoryMotor.ByteValueAt("_nvMPT")
                ' The word takes 190 and 191, so the next single byte goes to 192.
                .WordValueAt(190S) = UserMemoryMotor.WordValueAt("_nvChecksum2")
                .ByteValueAt(192S) = UserMemoryMotor.ByteValueAt("_nvPassmarksNew")
                ' In this layout, offsets 193 to 196 get the constant &HFF instead of a named
                ' field.
                .ByteValueAt(193S) = &HFF
                .ByteValueAt(194S) = &HFF
                .ByteValueAt(195S) = &HFF
                .ByteValueAt(196S) = &HFF
                .ByteValueAt(197S) = UserMemoryMotor.ByteValueAt("_nvMflg0")
                .ByteValueAt(198S) = UserMemoryMotor.ByteValueAt("TB_ver_major")
                .ByteValueAt(199S) = UserMemoryMotor.ByteValueAt("TB_ver_minor")
                ' The two words at 200 and 202 close the block at offset 203 in both layouts. That
                ' gives 31 bytes from 173, the count used when WriteToConnectedMotor writes this
                ' memory from &HAD (173).
                .WordValueAt(200S) = UserMemoryMotor.WordValueAt("TB_ver_build")
                .WordValueAt(202S) = UserMemoryMotor.WordValueAt("TB_ver_rev")

            End With
        ElseIf TypeOf (UserMemoryMotor.SecondaryUserMemory) Is SecondaryUserMemory5P0 OrElse _
        TypeOf (UserMemoryMotor.SecondaryUserMemory) Is SecondaryUserMemorySyMax Then
            With UserMemoryMotor.SecondaryUserMemory

                .ByteValueAt(173S) = UserMemoryMotor.ByteValueAt("_nvPassmarksNew")
                .ByteValueAt(174S) = UserMemoryMotor.ByteValueAt("_nvMfrDate0")
                .ByteValueAt(175S) = UserMemoryMotor.ByteValueAt("_nvMfrDate1")
                .ByteValueAt(176S) = UserMemoryMotor.ByteValueAt("_nvMfrDate2")
                .ByteValueAt(177S) = UserMemoryMotor.ByteValueAt("_nvMfrDate3")
                .ByteValueAt(178S) = UserMemoryMotor.ByteValueAt("_nvMfrDate4")
                .ByteValueAt(179S) = UserMemoryMotor.ByteValueAt("_nvMfrDate5")
                .ByteValueAt(180S) = UserMemoryMotor.ByteValueAt("_nvProgBy")
                .ByteValueAt(181S) = UserMemoryMotor.ByteValueAt("_nvToolRevLim")
                .ByteValueAt(182S) = UserMemoryMotor.ByteValueAt("_nvVb2_ratio")
                .ByteValueAt(183S) = UserMemoryMotor.ByteValueAt("_ICT_CalRev")
                .ByteValueAt(184S) = UserMemoryMotor.ByteValueAt("_ICT_Fixt")
                .ByteValueAt(185S) = UserMemoryMotor.ByteValueAt("_nvFWRevShort")
                .ByteValueAt(186S) = UserMemoryMotor.ByteValueAt("_nvMechType")
                .ByteValueAt(187S) = UserMemoryMotor.ByteValueAt("_nvFcompRec")
                .ByteValueAt(188S) = UserMemoryMotor.ByteValueAt("_nvCeiling")
                .ByteValueAt(189S) = UserMemoryMotor.ByteValueAt("_nvFreq_cmp0")
                .ByteValueAt(190S) = UserMemoryMotor.ByteValueAt("_nvFreq_cmp1")
                .ByteValueAt(191S) = UserMemoryMotor.ByteValueAt("_nvFreq_cmp2")
                .ByteValueAt(192S) = UserMemoryMotor.ByteValueAt("_nvFreq_cmp3")
                .ByteValueAt(193S) = UserMemoryMotor.ByteValueAt("_nvMPT")
                ' The checksum word occupies 194 and 195, which leaves only 196 for the &HFF
                ' filler in this layout.
                .WordValueAt(194S) = UserMemoryMotor.WordValueAt("_nvChecksum2")
                .ByteValueAt(196S) = &HFF
                .ByteValueAt(197S) = UserMemoryMotor.ByteValueAt("_nvMflg0")
                .ByteValueAt(198S) = UserMemoryMotor.ByteValueAt("TB_ver_major")
                .ByteValueAt(199S) = UserMemoryMotor.ByteValueAt("TB_ver_minor")
                .WordValueAt(200S) = UserMemoryMotor.WordValueAt("TB_ver_build")
                .WordValueAt(202S) = UserMemoryMotor.WordValueAt("TB_ver_rev")

            End With
        End If

        ' Both MtrPgm.EE and UserMemoryMotor are cast to UserMemory3P0 here. DirectCast throws if
        ' either image is another type for an ECM_SMA motor.
        If mptMotorMPT = SyvaRa.UserMemory.ProductTypes.ECM_SMA Then

            With DirectCast(MtrPgm.EE, UserMemory3P0)
                ' Each archive field index is also a user area page index. The field's type
                ' decides where that page's 16 bytes come from.
                For Index As Int16 = 0 To .ArchiveInfo.FieldCount - 1
                    ' Page keys are copied only for fields 0 to 63, and an empty key leaves the
                    ' motor's key as it was. Field values below are still handled at every index.
                    If Index < 64 Then
                        If .ArchiveInfoFieldKey(Index) <> "" Then
                            ' Convert.ToInt16 throws FormatException on a non-numeric key, and
                            ' nothing in this method catches it.
                            DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageKey(Index) = Convert.ToInt16(.ArchiveInfoFieldKey(Index))
                        End If
                    End If

                    If .ArchiveInfoFieldType(Index) = SyvaRa.ECM_Archive_Field.ArchiveFieldValueTypes.FixedValue Then
                        ' FixedValue: each of the 16 bytes is parsed from its decimal string. An
                        ' empty string keeps the byte the motor already had.
                        For ByteIndex As Int16 = 0 To 15
                            If .ArchiveInfoFieldValue(Index, ByteIndex) <> "" Then
                                DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, ByteIndex) = Convert.ToInt16(.ArchiveInfoFieldValue(Index, ByteIndex))
                            End If
                        Next

                    ElseIf .ArchiveInfoFieldType(Index) = SyvaRa.ECM_Archive_Field.ArchiveFieldValueTypes.FileValue Then
                        ' FileValue: the non-empty byte strings are character codes that spell a
                        ' file name. For example, "65" and "66" give "AB", which becomes "AB.txt"
                        ' in the data file folder.
                        Dim sFileName As String = String.Empty
                        Dim sFilePath As String
                        Dim sValue As String
                        Dim sEncryptionType As String
                        Dim ByteIndex As Int16
                        Dim LowLevelProgrammingFile As IO.FileInfo
                        Dim LowLevelProgrammingStream As IO.StreamReader
                        sFilePath = IO.Path.Combine(Settings.DATA_FILE_PATH)
                        ' The trailing backslash lets the path be joined with the file name by
                        ' plain concatenation.
                        If Not sFilePath.EndsWith("\") Then
                            sFilePath &= "\"
                        End If
                        For ByteIndex = 0 To 15
                            If .ArchiveInfoFieldValue(Index, ByteIndex) <> "" Then
                                sFileName &= Chr(CInt(.ArchiveInfoFieldValue(Index, ByteIndex)))
                            End If
                        Next
                        If Not sFileName.EndsWith(".txt") Then
                            sFileName &= ".txt"
                        End If
                        LowLevelProgrammingFile = New IO.FileInfo(sFilePath & sFileName)
                        If LowLevelProgrammingFile.Exists() Then
                            LowLevelProgrammingStream = New IO.StreamReader(sFilePath & sFileName)
                            Try
                            ' The file's first line is a format letter, and each following line
                            ' feeds the next page byte in turn. With "A" or "B" the byte is the
                            ' code of the line's first character, because Asc on a whole string
                            ' also reads its first character. With "D" the line is parsed as a
                            ' decimal number. A blank line, or any other letter, writes nothing
                            ' but still advances ByteIndex. For example, the lines "D", "12", "",
                            ' "7" set byte 0 to 12, leave byte 1 unchanged and set byte 2 to 7.
                            sEncryptionType = LowLevelProgrammingStream.ReadLine()
                            ByteIndex = 0
                            sValue = LowLevelProgrammingStream.ReadLine()
                            Do While sValue IsNot Nothing
                                Dim sByteValue As String = sValue
                                If sByteValue <> "" Then
                                    Select Case sEncryptionType
                                        Case "A"
                                            DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, ByteIndex) = Convert.ToInt16(Asc(sByteValue(0)))
                                        Case "B"
                                            DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, ByteIndex) = Convert.ToInt16(Asc(sByteValue))
                                        Case "D"
                                            DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, ByteIndex) = Convert.ToInt16(sByteValue)
                                    End Select
                                End If
                                ByteIndex += 1
                                sValue = LowLevelProgrammingStream.ReadLine()
                            Loop
                            Finally
                                ' The reader is closed even when a conversion above throws.
                                LowLevelProgrammingStream.Close()
                            End Try
                            Continue For
                        Else
                            ' Yes skips this one field and keeps the page bytes read from the
                            ' motor. No disconnects and returns False, which ProgramConnectedMotor
                            ' treats as the operator stopping.
                            If System.Windows.Forms.MessageBox.Show(resManager.GetString("strFileDoesNotExist") & ": " & sFileName & _
                           "." & vbCrLf & vbCrLf & resManager.GetString("strYouCanIgnoreThisSpecificFieldsAndContinueOrStop") & _
                           vbCrLf & vbCrLf & resManager.GetString("strContinue") & "?", resManager.GetString("strWriteToMotor"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                Continue For
                            Else
                                CM.Disconnect(False)
                                Return False
                            End If
                        End If
                    ElseIf .ArchiveInfoFieldType(Index) = SyvaRa.ECM_Archive_Field.ArchiveFieldValueTypes.DateValue Then

                        ' DateValue: the current local time is stored as 16 ASCII characters in
                        ' the form MM-DD-YYYY HH:MM. Each part is zero-padded; hour 9, for
                        ' example, becomes "09", so byte 11 is '0' and byte 12 is '9'.
                        Dim dtArchiveNow As DateTime = Now
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 0) = Asc(Format(dtArchiveNow.Month, "00").Substring(0, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 1) = Asc(Format(dtArchiveNow.Month, "00").Substring(1, 1))

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 2) = Asc("-")

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 3) = Asc(Format(dtArchiveNow.Day, "00").Substring(0, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 4) = Asc(Format(dtArchiveNow.Day, "00").Substring(1, 1))

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 5) = Asc("-")

                        ' The year digits come from Year.ToString, so bytes 6 to 9 expect a
                        ' four-digit year.
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 6) = Asc(dtArchiveNow.Year.ToString.Substring(0, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 7) = Asc(dtArchiveNow.Year.ToString.Substring(1, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 8) = Asc(dtArchiveNow.Year.ToString.Substring(2, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 9) = Asc(dtArchiveNow.Year.ToString.Substring(3, 1))

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 10) = Asc(" ")

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 11) = Asc(Format(dtArchiveNow.Hour, "00").Substring(0, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 12) = Asc(Format(dtArchiveNow.Hour, "00").Substring(1, 1))

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 13) = Asc(":")

                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 14) = Asc(Format(dtArchiveNow.Minute, "00").Substring(0, 1))
                        DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, 15) = Asc(Format(dtArchiveNow.Minute, "00").Substring(1, 1))
                    ' MotorSerialNumberValue: the base-36 serial number is stored one ASCII
                    ' character per byte, starting at byte 0.
                    ElseIf .ArchiveInfoFieldType(Index) = SyvaRa.ECM_Archive_Field.ArchiveFieldValueTypes.MotorSerialNumberValue Then
                        For ByteIndex As Int16 = 0 To UserMemoryMotor.SerialNumberAsBase36.Length - 1
                            DirectCast(UserMemoryMotor, UserMemory3P0).UserAreaPageByte(Index, ByteIndex) = Asc(UserMemoryMotor.SerialNumberAsBase36.Substring(ByteIndex, 1))
                        Next
                    End If

                Next
            End With
        End If

        CM = Nothing
        Return True

    End Function


    ''' <summary>
    ''' Writes the prepared UserMemoryMotor to the connected motor and verifies it. ProgrammingError
    ''' receives the error of the last failure, and the method returns True only when the read-back
    ''' copy validates. Each failing step also writes a log entry naming the motor's serial number
    ''' and group.
    ''' </summary>
    Private Function WriteToConnectedMotor(ByRef ProgrammingError As SyvaRa.MELVAVELErrorMessage, _
                                           ByVal Group As String, _
                                            ByVal neverProgrammed As Boolean, _
                                            ByVal ContRev As Integer, _
                                               ByVal mptMotorMPT As SyvaRa.UserMemory.ProductTypes) As Boolean
        Dim Retries As UInt16 = 2
        Dim FlashRetries As UInt16 = 2

        Dim CM As ECM_ComPort_IO_Lib.CommManager
        CM = App.ComPort

        CM.ClearErrorMessage()

        ' The connection is tried only once. If it fails, the result is error 140 and no motor
        ' mode is attempted.
        If Not CM.Connected Then CM.ConnectToPI(True, False)
        If Not CM.Connected Then
            Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strUnableToConnectToTIB"))
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 140, MELVAVELErrorMessage.ErrorMessageCategory.RedX)
            Return False
        End If

        ' The whole sequence is repeated only after a failed validation followed by a successful
        ' TIB reset. Every other failure returns at once. With Retries = 2, this allows at most
        ' two full write and verify passes.
        For Ndx1 As UInt16 = 0 To Retries - 1
            ' The modes are checked on each pass, so a second pass re-enters only the modes that
            ' are no longer active.
            If Not CM.PassthroughModeActive Then
                If Not CM.EnterPIPassthroughMode(False, True) Then
                    Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strUnableToEstablishCommunicationsWithTheMotor"))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 150, MELVAVELErrorMessage.ErrorMessageCategory.RedX)
                    Return False
                End If
            End If

            If Not CM.TestModeActive Then
                If Not CM.EnterX13TestMode(False) Then
                    Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strUnableToEstablishCommunicationsWithTheMotor"))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 150, MELVAVELErrorMessage.ErrorMessageCategory.RedX)
                    Return False
                End If
            End If

            ' With Option Strict off the string "20" is converted for the comparison, so
            ' controller revision 20 lets the Braranex fan coil types through. The Talvato types
            ' below are excluded at every revision.
            If (mptMotorMPT <> UserMemory.ProductTypes.Braranex_Fan_Coil AndAlso mptMotorMPT <> UserMemory.ProductTypes.Braranex_Fan_Coil_3P0) _
               OrElse ContRev = "20" Then
                If mptMotorMPT <> UserMemory.ProductTypes.Talvato_Denki_Fan_Coil AndAlso mptMotorMPT <> UserMemory.ProductTypes.Talvato_Denki_Fan_Coil_3P0 Then
                    ' A failed secondary memory write is only logged. The main data flash write
                    ' still goes ahead.
                    If Not CM.WriteUserMemory(UserMemoryMotor.SecondaryUserMemory, &HAD, 0, 31) Then
                        Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strFailedAttemptAtWritingSecondaryMemoryToMotor"))
                    End If

                    ' ECM_SMA motors also get WriteSecondaryMemory, which is told whether the
                    ' motor was never programmed. A failure here is likewise only logged.
                    If mptMotorMPT = SyvaRa.UserMemory.ProductTypes.ECM_SMA Then
                        If Not WriteSecondaryMemory(UserMemoryMotor.SecondaryUserMemory, neverProgrammed) Then
                            Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strFailedAttemptAtWritingSecondaryMemoryToMotor"))
                        End If
                    End If
                End If
            End If

            Dim InFlashMode As Boolean = False
            ' Each flash attempt enters data flash mode, erases the EE block and then writes the
            ' whole image. A failure to enter the mode or to erase records error 70 (red X), and a
            ' failed write records error 80 (yellow triangle). With FlashRetries = 2 the method
            ' tries one more time before giving up.
            For Ndx2 As UInt16 = 0 To FlashRetries - 1

                If CM.EnterDataFlashMode Then
                    If Not CM.EraseDataFlashMemory(ECM_ComPort_IO_Lib.CommManager.DataMemoryBlock.EEDataBlock, False, False) Then
                        Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strFailedAttemptAtErasingDataFromMotor"))
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 70, MELVAVELErrorMessage.ErrorMessageCategory.RedX)
                    ElseIf Not CM.WriteUserMemory(UserMemoryMotor) Then
                        Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strFailedAttemptAtWritingToMotor"))
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 80, MELVAVELErrorMessage.ErrorMessageCategory.YellowTriangle)
                    Else
                        CM.ExitDataFlashMode(False)
                        ' InFlashMode becomes True only after a successful erase and write, once
                        ' flash mode has been left again.
                        InFlashMode = True
                        Exit For
                    End If

                Else
                    Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strMotorFailedToEnterDataFlashMode"))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 70, MELVAVELErrorMessage.ErrorMessageCategory.RedX)

                End If
            Next

            If Not InFlashMode Then Return False

            ' The motor is read back into MotorToValidate and compared with UserMemoryMotor over
            ' UserMemoryBytesToReadWrite bytes.
            CM.ReadUserMemory(MotorToValidate)

            If ValidateMotor(MotorToValidate, UserMemoryMotor, UserMemoryMotor.UserMemoryBytesToReadWrite) Then
                Return True
            Else
                Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.MotorError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, resManager.GetString("strFailedAttemptAtValidatingDataWrittenToMotor"))
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 200, MELVAVELErrorMessage.ErrorMessageCategory.YellowTriangle)
                ' A mismatch records error 200. The outer loop tries again only if the TIB reset
                ' succeeds. Otherwise, or after the last pass, the method returns False with that
                ' error.
                If Not CM.ResetTIB() Then Return False
            End If
        Next

        CM = Nothing
        Return False

    End Function

    ''' <summary>
    ''' Programs Quantity motors with MtrPgm, one at a time. After each motor the form waits for it
    ''' to be unplugged (tmrMotorDisconnect) and, from the second motor on, for the next one to be
    ''' plugged in. Link mode programs one motor. Stop ends the batch between motors.
    ''' </summary>
    Private Sub ProgramMotors(ByVal Quantity As Integer)
        ' Programmed counts only motors that were written and verified. Quantity is compared
        ' against it to end the batch.
        Dim Programmed As Integer = 0
        Dim LastMotor As Boolean
        Do
            UpdateProgress(Programmed, Quantity)
            UpdateStatus(StatusEnum.Programming)
            ' The first motor is programmed right away. For each later motor the loop polls the
            ' cable test until a motor is detected, disconnecting and pausing before each new
            ' check, and a Stop request ends the wait.
            Do Until Programmed = 0 OrElse blnStopRequested OrElse App.ComPort.TestCableConnections(64, UserMemory.ProductTypes.NONE)
                App.ComPort.Disconnect()
                Delay(dblMotorDisconnectInterval)
            Loop
            If blnStopRequested Then
                UpdateStatus(StatusEnum.Stopped)
                Return
            End If
            If Not ProgramConnectedMotor() Then
                UpdateStatus(StatusEnum.ProgrammingError)
                Return
            End If
            Programmed += 1
            UpdateProgress(Programmed, Quantity)
            If mnuOptionsLinkMode.Checked Then
                UpdateStatus(StatusEnum.ProgrammingCompleted)
                Return
            End If
            ' LastMotor is decided before the disconnect wait. With Quantity 3, motors 1 and 2
            ' wait to be unplugged before the next cycle. Motor 3 skips the wait loop and ends the
            ' batch, with the status set to WaitingForDisconnect and the timer started.
            LastMotor = blnStopRequested OrElse Programmed = Quantity
            UpdateStatus(StatusEnum.WaitingForDisconnect)
            tmrMotorDisconnect.Interval = CInt(dblMotorDisconnectInterval)
            tmrMotorDisconnect.Start()
            ' Nothing in this loop changes Status. It ends only when other handling moves Status
            ' off WaitingForDisconnect.
            Do While Not LastMotor AndAlso Status = StatusEnum.WaitingForDisconnect
                Delay(dblMotorDisconnectInterval)
            Loop
        Loop Until LastMotor
    End Sub

    ''' <summary>
    ''' Reads the connected motor into UserMemoryMotor, checks that it may take MtrPgm, puts the
    ''' program's settings over the motor's own values, writes and verifies it (MotorToValidate),
    ''' then counts, kicks and labels it as set. A refusal or an error is reported; both give False.
    ''' </summary>
    Private Function ProgramConnectedMotor() As Boolean
        Dim CM As ECM_ComPort_IO_Lib.CommManager = App.ComPort
        Dim ProgrammingError As SyvaRa.MELVAVELErrorMessage = Nothing
        Dim mptMotorMPT As SyvaRa.UserMemory.ProductTypes
        Dim ContRev As Short
        Dim ContType As Short
        Dim Group As String = ""
        Dim ErrMsg As String = ""
        Dim motfilespec As String = ""
        Dim neverProgrammed As Boolean = False
        ' Recovery starts as MotorDidNotRespond. If DetermineMPT or ReadUserMemory fails without
        ' setting ErrMsg, the checks below therefore report error 150.
        Dim Recovery As VerificationRecoveryStatus = VerificationRecoveryStatus.MotorDidNotRespond

        ' Clearing the image keeps the previous motor's data out of this run. The error label
        ' later checks it for Nothing.
        UserMemoryMotor = Nothing
        CM.ClearErrorMessage()
        If CM.DetermineMPT(mptMotorMPT, ContRev, ContType, False) Then
            UserMemoryMotor = NewUserMemory(mptMotorMPT)
            MotorToValidate = NewUserMemory(mptMotorMPT)
            If CM.ReadUserMemory(UserMemoryMotor) Then
                Group = UserMemoryMotor.Group(, Application.StartupPath)
                ' An empty GUID marks a motor that was never programmed. Such a motor skips the
                ' AllowReprogram check.
                neverProgrammed = (UserMemoryMotor.GUID_ee = Guid.Empty)
                ' The checks run in order and the first refusal sets ErrMsg. Detection and
                ' recovery run only after reprogramming, product type and control mode have all
                ' passed.
                If Not (neverProgrammed OrElse AllowReprogram()) Then
                    ErrMsg = resManager.GetString("strMotorPreviouslyProgrammed")
                ElseIf Not App.CheckMPT(MtrPgm.MotorProductType, mptMotorMPT) Then
                    ErrMsg = mptMotorMPT.ToString() & " <> " & MtrPgm.MotorProductType.ToString() & vbLf & resManager.GetString("strWriteMotorOperationHasBeenAborted")
                ElseIf App.EnsureControlMode(MtrPgm, UserMemoryMotor, Group, ErrMsg) Then
                    Recovery = DetectInvalidDataAndRecover(UserMemoryMotor, motfilespec, True, False)
                    ' Recovery is a set of flags, so the bit test aborts on a failed recovery file
                    ' save whatever other flags are set.
                    If (Recovery And VerificationRecoveryStatus.RecoveryFileSaveFailure) <> 0 Then ErrMsg = resManager.GetString("strWriteMotorOperationHasBeenAborted")
                End If
            End If
        End If

        ' This refusal path returns before any write. The message goes to the link mode results
        ' when link mode is on, and to a message box otherwise.
        If ErrMsg <> "" Then
            ' The motor may not take this program: nothing is written.
            CM.Disconnect()
            If mnuOptionsLinkMode.Checked Then
                WriteLinkModeResults(False, ErrMsg)
            Else
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, resManager.GetString("strWriteToMotor"))
            End If
            Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.UserError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, ErrMsg)
            Return False
        ElseIf (Recovery And VerificationRecoveryStatus.MotorDidNotRespond) <> 0 Then
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 150, MELVAVELErrorMessage.ErrorMessageCategory.RedX)
        ElseIf Recovery <> VerificationRecoveryStatus.VerificationPassed AndAlso (Recovery And VerificationRecoveryStatus.MotorFlashRequired) = 0 Then
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, 20, MELVAVELErrorMessage.ErrorMessageCategory.RedX)
        ElseIf StoreCopyOfProductionValues(SecondaryMemoryIsSmall(mptMotorMPT), ContRev, mptMotorMPT) Then
            ' The program brings the settings a customer may edit, and its GUID; the rest stays as
            ' the motor holds it.
            For Each row As DataRow In MtrPgm.EE.EEMap.EETable.Rows
                Dim Parameter As String = CStr(row("Parameter"))
                If MtrPgm.EE.EEMap.isCustomerEditable(Parameter) = "Y" AndAlso UserMemoryMotor.ParameterExist(Parameter) Then
                    Select Case CStr(row("Parameter_Size"))
                        Case "W" : UserMemoryMotor.WordValueAt(Parameter) = MtrPgm.EE.WordValueAt(Parameter)
                        Case "L" : UserMemoryMotor.LongWordValueAt(Parameter) = MtrPgm.EE.LongWordValueAt(Parameter)
                        Case Else : UserMemoryMotor.ByteValueAt(Parameter) = MtrPgm.EE.ByteValueAt(Parameter)
                    End Select
                End If
            Next
            ' Copying the program's GUID means the next read of this motor sees a non-empty GUID.
            ' Reprogramming it then goes through AllowReprogram.
            UserMemoryMotor.GUID_ee = MtrPgm.EE.GUID_ee

            ' CriticalProgramming covers the write itself. CloseApplication refuses to exit in
            ' this state.
            UpdateStatus(StatusEnum.CriticalProgramming)
            ' On success the motor is counted for cable wear and kicked if the setting asks for
            ' it. It is then disconnected, logged, reported to link mode and, if enabled, labelled
            ' with the newly written image.
            If WriteToConnectedMotor(ProgrammingError, Group, neverProgrammed, ContRev, mptMotorMPT) Then
                IncrementCableCount()
                If Globals.Settings.DO_PROGRAM_SUCCESS_MOTOR_KICK Then KickMotor(mptMotorMPT)
                CM.Disconnect()
                Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.NoError, UserMemoryMotor.SerialNumberAsBase36, MtrPgm.MdlName, Group, PgmSuccessMsg)
                If mnuOptionsLinkMode.Checked Then WriteLinkModeResults(True, PgmSuccessMsg)
                If Globals.Settings.PRINT_LABEL Then
                    UpdateStatus(StatusEnum.PrintingLabel)
                    MtrPgm.EE.Label.UserMemory = UserMemoryMotor
                    PrintLabel(MtrPgm.EE.Label)
                End If
                Return True
            End If
        Else
            ' The operator stopped at a missing archive file.
            Return False
        End If

        ' Execution reaches here for a recovery error or a failed write. On both paths
        ' ProgrammingError has been set before the error label and report use it.
        If Globals.Settings.PRINT_ERROR_LABEL Then
            PrintLabel(GenerateErrorLabelXML(CStr(ProgrammingError.ErrorNumber) & " - " & ProgrammingError.ManualModeTitle, If(UserMemoryMotor Is Nothing, "", UserMemoryMotor.SerialNumberAsBase36)))
        End If
        ReportError(ProgrammingError, mnuOptionsLinkMode.Checked, CM.ErrorMessage)
        CM.Disconnect()
        Return False
    End Function

    ''' <summary>
    ''' Returns the image of the motor being programmed, which is Nothing from the start of
    ''' ProgramConnectedMotor until a product type is detected.
    ''' </summary>
    Public ReadOnly Property MotorProgram() As UserMemory
        Get
            Return UserMemoryMotor
        End Get
    End Property

    ''' <summary>
    ''' Opens the settings dialog only after a correct password. The list populate timer stays
    ''' stopped while the dialog is open.
    ''' </summary>
    Private Sub mnuOptionsSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsSettings.Click

        If PromptUserForPassword() Then

            Dim SettingsDlg As dlgSettings = Nothing
            Try

                'setting the cursor to waitcursor to indicate to the user that the operation is still in progress
                Me.Cursor = Cursors.WaitCursor

                DisableListPopulateTimer()

                SettingsDlg = New dlgSettings
                ' Only OK applies the changes. This reloads the interface text, the cable wear bar
                ' maximum and the COM port number, rechecks the TIB version and sets the status to
                ' Stopped.
                If SettingsDlg.ShowDialog(Me) = DialogResult.OK Then

                    SyvaRa.UserInterface.UpdateInterfaceForm(Me, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
                    SyvaRa.UserInterface.UpdateInterfaceMenu(mnuFile, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
                    SyvaRa.UserInterface.UpdateInterfaceMenu(mnuOptions, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
                    SyvaRa.UserInterface.UpdateInterfaceMenu(mnuTools, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)
                    SyvaRa.UserInterface.UpdateInterfaceMenu(mnuHelp, "ECM_FactoryProgrammer." & Me.Name, GetType(frmMain).Assembly)

                    pbCableWearIndicator.Maximum = Settings.CABLE_THRESHOLD

                    App.ComPort.PortNo = ECM_ComPort_IO_Lib.My.MySettings.Default.COMMPORT

                    CorrectTIBVersion = CheckForCorrectTIBVersion()

                    UpdateStatus(StatusEnum.Stopped)
                End If

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message)
            Finally
                ' This runs on every exit path. The dialog is disposed, the list timer restarts
                ' with 1000 and the cursor is restored, so an exception still leaves the form
                ' usable.
                If SettingsDlg IsNot Nothing Then SettingsDlg.Dispose()
                RestartListPopulateTimer(1000)

                'restoring the default cursor
                Me.Cursor = Cursors.Default
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Allows exit when the status is Stopped, ProgrammingCompleted or LinkMode_Monitoring. After a
    ''' ProgrammingError it asks the operator to confirm. Any other status, such as Programming or
    ''' CriticalProgramming, is refused with a message.
    ''' </summary>
    Private Function CloseApplication() As Boolean

        If Not Status = StatusEnum.Stopped _
            AndAlso Not Status = StatusEnum.ProgrammingCompleted _
            AndAlso Not Status = StatusEnum.LinkMode_Monitoring Then

            If Status = StatusEnum.ProgrammingError Then
                If MsgBox(resManager.GetString("strAProgrammingErrorWasDetectedWithTheLastMotor") & _
                    " " & _
                    resManager.GetString("strAreYouSureYouWantToCloseTheApplication"), _
                    MsgBoxStyle.YesNo, resManager.GetString("strProgrammingError")) = MsgBoxResult.No Then

                    Return False
                End If
            Else
                MsgBox(resManager.GetString("strProgrammingOperationMustBeStoppedBeforeApplicationCanBeTerminated"), , resManager.GetString("strTerminationError"))
                Return False
            End If

        End If

        Return True

    End Function

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both the Exit menu (through Me.Close) and the window's close box come here. PrepForExit runs
    ''' only when closing is allowed, and only before the base Closing event. Otherwise the close is
    ''' cancelled.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If CloseApplication() Then
            PrepForExit()
            MyBase.OnClosing(e)
        Else
            e.Cancel = True
        End If
    End Sub


End Class
