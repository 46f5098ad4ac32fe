Option Infer On

Imports System.Text
Imports SyvaRa
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Threading
Imports ComPortLogControl.ComPortLogControl
Imports ZALVOLOR.MacroObjects

Partial Public Class CommManager

    ' X13Test Modes

    ' PI (Product Interface) Variabiables

#Region "X13 Test Mode"
    ''********************************************************************************************************
    ' ** Name:         WriteMultipleByteMem()
    ' ** Parameters   OffSetLow          -> low byte of the start address of the section of data flash to be written to.
    ' **               OffSetHigh         -> high byte of the start address of the section of data flash to be written to.
    ' **               userMem            -> new data flash (pass by reference)
    ' **               NumBytesToWrite    -> number of bytes to be written to the data flash
    ' ** Returns:      True or False
    ' ** Description: This function calls functions to write the Primary Data Flash.  If it doesn't succeed after a master and slave reset the first time
    ' **               through, it will re-try to Enter X13 Test Mode, Enter Data Flash Erase/Write Mode, ......... and Write Data Flash two more times.
    ' *********************************************************************************************************
    Function WriteMultipleByteMem(ByRef userMem() As Byte, _
                                      Optional ByVal OffSetLow As Byte = 0, _
                                      Optional ByVal OffSetHigh As Byte = &H28, _
                                      Optional ByVal NumBytesToWrite As Int16 = 262) As Boolean
        Dim chkSumLow As Byte
        Dim chkSumHi As Byte
        ' Passes run 0 to 2, three in all.
        Dim NumRetries As Int16 = 0
        Dim ErrorString As String = String.Empty

        ' ** Setup Variables for the X13 command to be sent.
        Dim UserMemWriteBuffer(NumBytesToWrite + 3) As Byte     ' buffer used for writing to the data flash
        Dim idxByte As Int16
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        Dim replyBuffer(2100) As Byte
        Dim OpcWriteFlash As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Flash_Memory

        Dim ResponseTimeout As Int16

        ' This is the timeout handed to SendX13Command, scaled by size: 3 per byte plus 117. The
        ' default 262 bytes gives 262 * 3 + 117 = 903. The product is computed as Integer and then
        ' narrowed to Int16, so NumBytesToWrite above 10883 goes past 32767 and throws
        ' OverflowException.
        Dim TransmitTimeout As Int16 = NumBytesToWrite * 3 + 117

        ClearErrorMessage()

        ' Retry 3 times to enter X13 Test Mode, Enter Flash Mode, and Write Data Flash
        For NumRetries = 0 To 2

            ' *********************************************************************************************************************
            ' *****   Communicate with Windows to Verify Communication Status is True.  Connect to PI if necessary  ***************
            ' *********************************************************************************************************************
            If Not Connected Then ConnectToPI(True, False)

            ' ******************************************************************************************************************************
            ' *********** Enter PI Passthrough Mode   **************************************************************************************
            ' ******************************************************************************************************************************
            If Connected Then
                If Not PIPassthroughModeActive Then
                    EnterPIPassthroughMode(True, True)
                End If
                ' ******************************************************************************************************************************
                ' ************  Enter X13 Test Mode   ******************************************************************************************
                ' ******************************************************************************************************************************    
                If PIPassthroughModeActive Then
                    ' Communication with the ECM has already been verified.  Check if we are already in X13 Test Mode.
                    If Not X13TestModeActive Then EnterX13TestMode(False)
                    ' ***************************************************************************************************************************
                    ' ************  Enter Data Flash Write Mode   ********************************************************************************
                    ' ***************************************************************************************************************************
                    If X13TestModeActive Then
                        If Not DataFlashModeActive Then EnterDataFlashMode()

                        ' *************************************************************************************************************
                        ' ******************  Write Data Flash ************************************************************************
                        ' *************************************************************************************************************
                        ' ******** Load TransmitBuffer() with the Write Command's Parameters   **************** 
                        If DataFlashModeActive Then
                            ' The frame is a 4-byte header followed by the data: offset low,
                            ' offset high, count low, count high, then userMem from index 4.
                            ' UserMemWriteBuffer was sized to NumBytesToWrite + 4 for this.
                            ' userMem must hold at least NumBytesToWrite bytes or the copy loop
                            ' throws IndexOutOfRangeException.
                            UserMemWriteBuffer(0) = OffSetLow           ' Low Byte of "Offset"
                            UserMemWriteBuffer(1) = OffSetHigh          ' High Byte of "Offset"
                            ' The count is split into two bytes. The default 262 (&H106) gives a
                            ' low byte of 6 and a high byte of 1.
                            UserMemWriteBuffer(2) = NumBytesToWrite And &HFF    ' Low Byte of the number of Bytes
                            UserMemWriteBuffer(3) = (NumBytesToWrite >> 8) And &HFF ' High byte of number of bytes
                            For idxByte = 0 To NumBytesToWrite - 1
                                UserMemWriteBuffer(idxByte + 4) = userMem(idxByte)
                            Next
                            ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcWriteFlash)
                            ' The length sent is the 4 header bytes plus the data.
                            If Not SendX13Command(OpcWriteFlash, UserMemWriteBuffer, NumBytesToWrite + 4, ResponseByteCount, TransmitTimeout, Nothing) Then
                                ' The error code is logged only on the third pass, so a failure
                                ' that a retry recovers from leaves no error entry.
                                If NumRetries = 2 Then
                                    LogErrorMessage(ComErr.write_firmware_failure)
                                End If
                                ErrorString = "Write Data Flash Failure"
                                ' The next pass re-checks each mode flag and only re-enters the
                                ' modes that are no longer active.
                                Continue For
                            End If
                            NumBytesRead = BytesRead
                            ' After this assignment replyBuffer and RcvBuf are the same array, so
                            ' anything later read into RcvBuf also shows in replyBuffer; the
                            ' 2100-byte array allocated above is dropped.
                            replyBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

                            ' The first leg is only an acknowledgement: it must have exactly the
                            ' protocol's reply length and echo the opcode in byte 0.
                            If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcWriteFlash) Then
                                If NumRetries = 2 Then
                                    LogErrorMessage(ComErr.write_firmware_failure)
                                End If
                                ErrorString = "Write Data Flash Failure"
                                Continue For
                            End If

                            ' Process the second leg of the Write Data Flash reply which occurs when Data Flash Write complete
                            ResponseTimeout = 2000  ' ms 
                            NumBytesRead = (objPort.Read(RcvBuf, 8, ResponseTimeout))
                            ' ******************************************* CASE ONE *******************************************
                            If (NumBytesRead < 4) Then
                                If NumRetries = 2 Then
                                    LogErrorMessage(ComErr.write_firmware_failure)
                                    Log(LogClass.Send, "Write_Complete_Failure:", RcvBuf, NumBytesRead, CommandType.None)
                                End If
                                ErrorString = "Write Data Flash Failure"
                                Continue For
                            End If

                            ' **** Verify the the checksum of the Write_Complete Response *************
                            Protocol_X13.Checksum(RcvBuf, (NumBytesRead - 3), chkSumLow, chkSumHi)
                            ' Check if the Checksum is correct and if this response byte count is what we were expecting..
                            If (RcvBuf(NumBytesRead - 1) <> chkSumHi) Or (RcvBuf(NumBytesRead - 2) <> chkSumLow) Then
                                ' Reached when the last two bytes, low then high, do not match the
                                ' checksum computed over the start of the reply.
                                If NumRetries = 2 Then
                                    LogErrorMessage(ComErr.write_firmware_failure)
                                    Log(LogClass.Send, "Write_Complete: (Checksum Error):", RcvBuf, NumBytesRead, CommandType.None)
                                End If
                                ErrorString = "Write Data Flash Failure"
                                Continue For
                            End If

                            ' Check if the number of bytes read in and if the Opcode of the response returned is same as the Opcode for write_firmware command
                            If (NumBytesRead = 8) And (replyBuffer(0) = OpcWriteFlash) Then
                                ' The only success path: the completion reply must pass the
                                ' checksum and be exactly 8 bytes long.
                                WriteMultipleByteMem = True : Return (WriteMultipleByteMem)
                            Else
                                If NumRetries = 2 Then
                                    LogErrorMessage(ComErr.write_firmware_failure)
                                    Log(LogClass.Send, "Write_Complete_Failure:", RcvBuf, NumBytesRead, CommandType.None)
                                End If
                                ErrorString = "Write Data Flash Failure"
                                Continue For
                            End If

                        Else ' Flash Mode Not Enabled

                            ' No Continue For is needed; this is the end of the loop body, so the
                            ' next pass retries the mode entry.
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.flash_sequencing_failure)
                            End If 'NumRetries
                            ErrorString = "Flash Erase/Write Mode Not Active. Unable to Execute Write Command"
                        End If
                        ' *************************************************************************************************************
                    End If  'X13TestModeActive
                    '********************************************************************************************************************************
                End If  'PIPassthroughModeActive
                '********************************************************************************************************************************
            End If  ' Connected
            '********************************************************************************************************************************

        Next
        ' ******************************************************************************************************************************
        If (ErrorString <> "") Then
            ' If the procedure fails 3 times, Log It and Logout as False
            LogFalse(ErrorString)
        End If
        ' Reached only after three passes without success. If the port never connects, or a mode
        ' is never entered, ErrorString stays empty, so nothing is logged and False is still
        ' returned.
        WriteMultipleByteMem = False
    End Function

    ''' <summary>
    ''' Writes one byte of secondary memory at the given offset in up to three passes. Unlike
    ''' WriteMultipleByteMem it does not enter data flash mode first. The value written is always 1.
    ''' </summary>
    Function WriteSingleByteSecMem(ByVal StartingOffSetLow As Byte, ByVal StartingOffSetHigh As Byte) As Boolean
        Dim chkSumLow As Byte
        Dim chkSumHi As Byte
        Const NumBytesToWrite As Int16 = 1
        ' ** Setup Variables for the X13 command to be sent.
        Dim UserMemWriteBuffer(NumBytesToWrite + 3) As Byte     ' buffer used for writing to the data flash
        Dim replyBuffer(2100) As Byte
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        ' One byte gives 1 * 2.08 + 350 = 352.08, which CType rounds to 352.
        Dim ResponseTimeout As Int16 = CType(NumBytesToWrite * 2.08 + 350, Int16)
        Dim OpcWriteFlash As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Secondary_Flash_Memory
        Dim NumRetries As Int16 = 0
        Dim ErrorString As String = String.Empty

        ClearErrorMessage()

        ' Retry 3 times to enter X13 Test Mode, Enter Flash Mode, and Write Data Flash
        For NumRetries = 0 To 2

            ' *********************************************************************************************************************
            ' *****   Communicate with Windows to Verify Communication Status is True.  Connect to PI if necessary  ***************
            ' *********************************************************************************************************************
            If Not Connected Then ConnectToPI(True, False)

            ' ******************************************************************************************************************************
            ' *********** Enter Passthrough Mode   **************************************************************************************
            ' ******************************************************************************************************************************
            If Connected Then
                If Not PIPassthroughModeActive Then
                    EnterPIPassthroughMode(True, True)
                End If
                ' ******************************************************************************************************************************
                ' ************  Enter X13 Test Mode   ******************************************************************************************
                ' ******************************************************************************************************************************    
                If PIPassthroughModeActive Then
                    ' Communication with the ECM has already been verified.  Check if we are already in X13 Test Mode.
                    If Not X13TestModeActive Then EnterX13TestMode(False)
                    ' ***************************************************************************************************************************
                    ' ************  Enter Data Flash Write Mode   ********************************************************************************
                    ' ***************************************************************************************************************************
                    If X13TestModeActive Then

                        ' *************************************************************************************************************
                        ' ******************  Write Data Flash ************************************************************************
                        ' *************************************************************************************************************
                        ' ******** Load TransmitBuffer() with the Write Command's Parameters   **************** 
                        UserMemWriteBuffer(0) = StartingOffSetLow           ' Low Byte of "Offset"
                        UserMemWriteBuffer(1) = StartingOffSetHigh          ' High Byte of "Offset"
                        UserMemWriteBuffer(2) = NumBytesToWrite And &HFF    ' Low Byte of the number of Bytes
                        UserMemWriteBuffer(3) = (NumBytesToWrite >> 8) And &HFF ' High byte of number of bytes
                        ' The single data byte is fixed at 1; the count bytes above are 1 and 0.
                        UserMemWriteBuffer(4) = 1
                        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcWriteFlash)
                        ' Sends the 4-byte header plus the one data byte.
                        If Not SendX13Command(OpcWriteFlash, UserMemWriteBuffer, NumBytesToWrite + 4, ResponseByteCount, ResponseTimeout, Nothing) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.write_secondary_user_memory_failure)
                            End If
                            ErrorString = "Write Secondary Data Flash Failure"
                            Continue For
                        End If
                        NumBytesRead = BytesRead
                        replyBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

                        If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcWriteFlash) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.write_secondary_user_memory_failure)
                            End If
                            ErrorString = "Write Secondary Data Flash Failure"
                            Continue For
                        End If

                        ' Process the second leg of the Write Data Flash reply which occurs when Data Flash Write complete
                        NumBytesRead = (objPort.Read(RcvBuf, 8, ResponseTimeout))
                        ' Same completion leg as the primary write, but here fewer than 8 bytes
                        ' already fails.
                        If (NumBytesRead < 8) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.write_secondary_user_memory_failure)
                                Log(LogClass.Send, "Write_Complete_Failure:", RcvBuf, NumBytesRead, CommandType.None)
                            End If
                            ErrorString = "Write Secondary Data Flash Failure"
                            Continue For
                        End If

                        ' **** Verify the the checksum of the Write_Complete Response *************
                        Protocol_X13.Checksum(RcvBuf, (NumBytesRead - 3), chkSumLow, chkSumHi)

                        ' Check if this response byte count is what we were expecting..
                        If (NumBytesRead = 8) And (replyBuffer(0) = OpcWriteFlash) And _
                            (RcvBuf(NumBytesRead - 1) = chkSumHi) And (RcvBuf(NumBytesRead - 2) = chkSumLow) Then
                            ' Exactly 8 completion bytes with the opcode in byte 0 and a matching
                            ' checksum in the last two bytes is the only success path.
                            WriteSingleByteSecMem = True : Return (WriteSingleByteSecMem)
                        Else
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.write_secondary_user_memory_failure)
                                Log(LogClass.Send, "Write_Complete_Failure:", RcvBuf, NumBytesRead, CommandType.None)
                            End If
                            ErrorString = "Write Secondary Data Flash Failure"
                            Continue For
                        End If

                    End If  'X13TestModeActive
                    '********************************************************************************************************************************
                End If  'PIPassthroughModeActive
                '********************************************************************************************************************************
            End If  ' Connected
            '********************************************************************************************************************************

        Next
        ' ******************************************************************************************************************************
        If (ErrorString <> "") Then
            ' If the procedure fails 3 times, Log It and Logout as False
            LogFalse(ErrorString)
        End If
        WriteSingleByteSecMem = False
    End Function

    ''' <summary>
    ''' Reads secondary user memory into EE in up to three attempts. Offsets and count default to
    ''' EE's own values when passed as 0.
    ''' </summary>
    Function ReadUserMemory(ByRef EE As SyvaRa.SecondaryUserMemory, _
                            Optional ByRef ErrorMessage As String = "", _
                            Optional ByVal OffSetLow As Byte = 0, _
                            Optional ByVal OffSetHigh As Byte = 0, _
                            Optional ByVal NumBytesToRead As Int16 = 0) As Boolean
        Dim DataFlashReadBuffer(3) As Byte
        Dim RcvBuffer(2100) As Byte
        Dim idxByte As Int16
        Dim tempStartingOffsetLow As Byte
        Dim tempStartingOffsetHigh As Byte
        Dim tempBytesToReadWrite As Int16
        Dim NumBytesRead As Int16
        Dim NumRetries As Int16

        Dim ResponseByteCount As Int16
        Dim ResponseTimeout As Int16 = 1000
        Dim OpcReadSecDataFlash As Protocol_X13.t_commands = Protocol_X13.t_commands.Read_Secondary_Data_Flash_Memory

        Dim Version As String = Nothing
        ' Runs first and also connects and enters passthrough and X13 test mode. With False the
        ' test mode stays active for the read below. The result is ignored; on failure Version
        ' stays Nothing, and that is what EE.Firmware receives.
        ReadFirmwareVersion(Version, False)

        ' Set Offsets and number of bytes to read
        If (OffSetLow = 0) And (OffSetHigh = 0) Then
            ' Both offset bytes 0 means "use EE's own start offset", so address 0 cannot be
            ' requested through these parameters. A NumBytesToRead of 0 likewise means EE's own
            ' count.
            tempStartingOffsetLow = EE.UserMemoryStartingOffsetLow
            tempStartingOffsetHigh = EE.UserMemoryStartingOffsetHigh
        Else
            tempStartingOffsetLow = OffSetLow
            tempStartingOffsetHigh = OffSetHigh
        End If
        If (NumBytesToRead = 0) Then
            tempBytesToReadWrite = EE.UserMemoryBytesToReadWrite
        Else
            tempBytesToReadWrite = NumBytesToRead
        End If

        Dim ResponseBufferIndex As Int16
        ' Timeout is 2.4 per byte plus 117, rounded by Convert.ToInt16. For example, 100 bytes
        ' gives 357. Counts above 13604 exceed Int16 and throw OverflowException.
        ResponseTimeout = Convert.ToInt16(tempBytesToReadWrite * 2.4 + 117)
        Dim EEPROMIndex As Int16 = 0

        ClearErrorMessage()

        ' The two offset bytes form one address, high byte first. For example, high 2 and low &H6A
        ' give &H26A = 618.
        ResponseBufferIndex = (Convert.ToInt16(tempStartingOffsetHigh) << 8) + _
            Convert.ToInt16(tempStartingOffsetLow)

        ' *********************************************************************************************************************
        ' *****   Communicate with Windows to Verify Communication Status is True.  Connect to PI if necessary  ***************
        ' *********************************************************************************************************************
        If Not Connected Then ConnectToPI(True, False)

        ' ******************************************************************************************************************************
        ' *********** Enter Passthrough Mode   **************************************************************************************
        ' ******************************************************************************************************************************
        If Connected Then
            If Not PIPassthroughModeActive Then
                EnterPIPassthroughMode(True, True)
            End If
            ' ******************************************************************************************************************************
            ' ************  Enter X13 Test Mode   ******************************************************************************************
            ' ******************************************************************************************************************************    
            If PIPassthroughModeActive Then
                ' Communication with the ECM has already been verified.  Check if we are already in X13 Test Mode.
                If Not X13TestModeActive Then EnterX13TestMode(False)
                ' ***************************************************************************************************************************
                ' ************  Enter Data Flash Erase Mode   ********************************************************************************
                ' ***************************************************************************************************************************
                If X13TestModeActive Then

                    ' Retry 3 times to read the secondary user memory
                    For NumRetries = 0 To 2
                        ' ******************************************* READ USER MEM *******************************************
                        ResponseByteCount = (Protocol_X13.ResponseMessageLength(OpcReadSecDataFlash) + tempBytesToReadWrite)
                        ' Unlike the write functions, the modes are entered once before this loop;
                        ' a retry only re-sends the read command.
                        DataFlashReadBuffer(0) = tempStartingOffsetLow    ' Low Byte of our "Offset"
                        DataFlashReadBuffer(1) = tempStartingOffsetHigh   ' High Byte of our "Offset"
                        DataFlashReadBuffer(2) = CType(tempBytesToReadWrite And &HFF, Byte)
                        DataFlashReadBuffer(3) = CType((tempBytesToReadWrite >> 8) And &HFF, Byte)

                        If Not SendX13Command(OpcReadSecDataFlash, DataFlashReadBuffer, 4, ResponseByteCount, ResponseTimeout, Nothing) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.read_secondary_user_memory_failure)
                            End If
                            ErrorMessage = "Read Secondary User Memory Failure."
                            Continue For
                        End If
                        NumBytesRead = BytesRead
                        RcvBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

                        ' *** Check if config 1 ***
                        If (NumBytesRead >= 5) AndAlso _
                            (RcvBuffer(0) = 33) AndAlso _
                            (RcvBuffer(2) = 45) Then
                            ' A reply of at least 5 bytes with byte 0 = 33 and byte 2 = 45 ends
                            ' the read at once. There is no retry and LogFalse is not called; only
                            ' the error code and ErrorMessage are set.
                            LogErrorMessage(ComErr.read_secondary_user_memory_failure)
                            ErrorMessage = "Connected product does not support BlakBox diagnostics"
                            Return False
                        ElseIf (NumBytesRead <> ResponseByteCount) Or _
                            (RcvBuffer(0) <> OpcReadSecDataFlash) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.read_secondary_user_memory_failure)
                            End If
                            ErrorMessage = "Read Secondary User Memory Failure."
                            Continue For

                        End If

                        For idxByte = 0 To (tempBytesToReadWrite - 1)
                            ' Bytes are stored in EE at their memory address (offset + idxByte),
                            ' not from 0. The primary ReadUserMemory stores from index 0 instead.
                            EEPROMIndex = idxByte + ResponseBufferIndex
                            EE.ByteValueAt(EEPROMIndex) = _
                                RcvBuf(6 + idxByte)
                        Next idxByte

                        EE.Firmware = Version

                        ' Returns on the first reply that passes the checks; the loop only goes
                        ' round again after a failure.
                        Return True
                    Next NumRetries

                End If
                '********************************************************************************************************************************
            End If
            '********************************************************************************************************************************
        End If
        '********************************************************************************************************************************
        If ErrorMessage <> "" Then
            ' ErrorMessage is ByRef. If no read was attempted, its value is whatever the caller
            ' passed in; a non-empty value passed in is still logged here.
            LogFalse(ErrorMessage)
        End If
        ReadUserMemory = False
    End Function

    ''' <summary>
    ''' Reads primary user memory into EE, then reconciles EE's expected voltage with the motor
    ''' voltage read from it.
    ''' </summary>
    Function ReadUserMemory(ByRef EE As SyvaRa.UserMemory) As Boolean
        Dim DataFlashReadBuffer(3) As Byte
        Dim RcvBuffer(2100) As Byte
        Dim ReadTimeout As Int16
        Dim NumBytesRead As Int16
        Dim NumRetries As Int16 = 0
        Dim ErrorString As String = ""
        Dim Version As String = Nothing

        Dim ResponseByteCount As Int16
        Dim OpcReadDataFlash As Protocol_X13.t_commands = Protocol_X13.t_commands.Read_Data_Flash_Memory

        ClearErrorMessage()
        ' *********************************************************************************************************************
        ' *****   Communicate with Windows to Verify Communication Status is True.  Connect to PI if necessary  ***************
        ' *********************************************************************************************************************
        If Not Connected Then ConnectToPI(True, False)

        ' ******************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        ' ******************************************************************************************************************************
        If Connected Then
            If Not PIPassthroughModeActive Then
                EnterPIPassthroughMode(True, True)
            End If
            ' ******************************************************************************************************************************
            ' ************  Enter X13 Test Mode   ******************************************************************************************
            ' ******************************************************************************************************************************    
            If PIPassthroughModeActive Then
                ' Communication with the ECM has already been verified.  Check if we are already in X13 Test Mode.
                If Not X13TestModeActive Then EnterX13TestMode(False)
                ' ***************************************************************************************************************************
                ' ************  Enter Data Flash Erase Mode   ********************************************************************************
                ' ***************************************************************************************************************************
                If X13TestModeActive Then

                    ' ** Check the BlakBox addresses to figure out the memory map type
                    If Not RequestMemoryMapType(EE.MemoryMapType, EE.SecondaryUserMemory.BlakBoxType, False) Then
                        If NumRetries = 2 Then
                            LogErrorMessage(ComErr.read_user_memory_failure)
                        End If
                        ' A failed map-type request does not stop the read; the retry loop below
                        ' still runs. This text only reaches LogFalse if all reads also fail.
                        ErrorString = "Read User Memory Failure."
                    End If
                    ' ReadTimeout is the timeout passed to SendX13Command: 3 per byte plus 117. For
                    ' example, 262 bytes gives 903.
                    ReadTimeout = CInt(EE.UserMemoryBytesToReadWrite * 3 + 117)
                    For NumRetries = 0 To 2

                        ' ******************************************* READ USER MEM *******************************************
                        ResponseByteCount = (Protocol_X13.ResponseMessageLength(OpcReadDataFlash) + EE.UserMemoryBytesToReadWrite)
                        DataFlashReadBuffer(0) = CByte(EE.UserMemoryStartingOffsetLow)    ' Low Byte of our "Offset"
                        DataFlashReadBuffer(1) = CByte(EE.UserMemoryStartingOffsetHigh)   ' High Byte of our "Offset"
                        DataFlashReadBuffer(2) = CByte(EE.UserMemoryBytesToReadWrite And &HFF)
                        DataFlashReadBuffer(3) = CByte((EE.UserMemoryBytesToReadWrite >> 8) And &HFF)

                        If Not SendX13Command(OpcReadDataFlash, DataFlashReadBuffer, 4, ResponseByteCount, ReadTimeout, Nothing) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.read_user_memory_failure)
                            End If
                            ErrorString = "Read User Memory Failure."
                            Continue For
                        End If
                        NumBytesRead = BytesRead
                        RcvBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

                        If (NumBytesRead <> ResponseByteCount) Or (RcvBuffer(0) <> OpcReadDataFlash) Then
                            If NumRetries = 2 Then
                                LogErrorMessage(ComErr.read_user_memory_failure)
                            End If
                            ErrorString = "Read User Memory Failure."
                            Continue For

                        Else

                            ' ***********   Retrieve Data Flash Values   ****************************************************************
                            Dim UpdateVal As Boolean = EE.GUIDAutoUpdateAllowed
                            ' Auto update is switched off while the bytes are loaded. It is put
                            ' back to the caller's value only after the voltage handling, on the
                            ' success path. An exception in between leaves it False.
                            EE.GUIDAutoUpdateAllowed = False
                            For Indx3 As UInt16 = 0 To EE.UserMemoryBytesToReadWrite - 1
                                ' Data starts at reply index 6 and is stored from EE index 0. The
                                ' secondary read instead stores at the absolute address.
                                EE.ByteValueAt(Indx3) = RcvBuf(6 + Indx3)

                            Next Indx3
                            ' ** Read in voltage and see if it matches the program expected ***
                            Select Case EE.MotorVoltage
                                Case SyvaRa.UserMemory.MotorVoltageType.V115
                                    If EE.ProgramExpectedVoltage(True, "") = "460v" Then
                                        ' The expected voltage is changed first and the same bytes
                                        ' are loaded again afterwards, so the second load runs
                                        ' under the new setting. Swapping these two steps would
                                        ' reload under the old voltage.
                                        EE.ProgramExpectedVoltage(True, "") = "115v"
                                        '*** Reload the data flash in order to get the correct GUID ***
                                        For Indx3 As UInt16 = 0 To EE.UserMemoryBytesToReadWrite - 1
                                            EE.ByteValueAt(Indx3) = RcvBuf(6 + Indx3)

                                        Next Indx3
                                        '*** End of reload data flash ***
                                    Else
                                        EE.ProgramExpectedVoltage(False, "") = "115v"
                                    End If
                                Case SyvaRa.UserMemory.MotorVoltageType.V230
                                    If EE.ProgramExpectedVoltage(True, "") = "460v" Then
                                        EE.ProgramExpectedVoltage(True, "") = "230v"
                                        '*** Reload the data flash in order to get the correct GUID ***
                                        For Indx3 As UInt16 = 0 To EE.UserMemoryBytesToReadWrite - 1
                                            EE.ByteValueAt(Indx3) = RcvBuf(6 + Indx3)

                                        Next Indx3
                                        '*** End of reload data flash ***
                                    Else
                                        EE.ProgramExpectedVoltage(False, "") = "230v"
                                    End If
                                Case SyvaRa.UserMemory.MotorVoltageType.V277
                                    If EE.ProgramExpectedVoltage(True, "") = "460v" Then
                                        EE.ProgramExpectedVoltage(True, "") = "277v"
                                        '*** Reload the data flash in order to get the correct GUID ***
                                        For Indx3 As UInt16 = 0 To EE.UserMemoryBytesToReadWrite - 1
                                            EE.ByteValueAt(Indx3) = RcvBuf(6 + Indx3)

                                        Next Indx3
                                        '*** End of reload data flash ***
                                    Else
                                        EE.ProgramExpectedVoltage(False, "") = "277v"
                                    End If
                                Case SyvaRa.UserMemory.MotorVoltageType.V460
                                    ' When the expected voltage is already 460v the bytes are not
                                    ' loaded again; every other voltage reloads only when the
                                    ' expected value was 460v.
                                    If EE.ProgramExpectedVoltage(True, "") = "460v" Then
                                        '*** Don't reload if the program expected and motor input are the same ***
                                        EE.ProgramExpectedVoltage(False, "") = "460v"
                                    Else
                                        EE.ProgramExpectedVoltage(True, "") = "460v"
                                        '*** Reload the data flash in order to get the correct GUID ***
                                        For Indx3 As UInt16 = 0 To EE.UserMemoryBytesToReadWrite - 1
                                            EE.ByteValueAt(Indx3) = RcvBuf(6 + Indx3)

                                        Next Indx3
                                        '*** End of reload data flash ***
                                    End If
                                Case Else
                                    ' A voltage outside the four known types marks the expected
                                    ' voltage as "???v" without reloading.
                                    EE.ProgramExpectedVoltage(True, "") = "???v"
                            End Select
                            ' ** End of reading in the voltage ***
                            '*******************************************************************************************************************

                            ' Set the Motor InputVoltage to the Program Expected Input Voltage
                            EE.ProgramExpectedInputVoltage = EE.MotorInputsVoltage

                            EE.Firmware = Version
                            ' *** New GUID may change the Data Flash ***
                            EE.GUIDAutoUpdateAllowed = UpdateVal

                            ' Reached on the first reply that passes the length and opcode check;
                            ' later passes are not run.
                            Return True
                        End If


                        ' ******************************************************************************************************************

                    Next NumRetries
                End If      ' X13TestModeActive
                '********************************************************************************************************************************
            End If  'PIPassthroughModeActive
            '********************************************************************************************************************************

        End If  ' Connected
        '********************************************************************************************************************************

        ' --> After 3 retries -> Fail and go back to debug start screen
        If (ErrorString <> "") Then
            LogFalse(ErrorString)
        End If

        Return False
    End Function

    Function ReadAdjustRecords() As Int32()
        ' Always four slots, one per record number 0 to 3. A slot stays -1 when no record is
        ' found. The array is returned as is when the connection, passthrough mode or test mode
        ' fails, or the reply is rejected.
        Dim AdjustmentRecords() As Int32 = {-1, -1, -1, -1} ' Default to No Adjustment Records

        ' *********************************************************************************************************************
        ' *****   Communicate with Windows to Verify Communication Status is True.  Connect to PI if necessary  ***************
        ' *********************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If

        ' ******************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        ' ******************************************************************************************************************************
        If Connected Then
            If Not PIPassthroughModeActive Then
                EnterPIPassthroughMode(True, True)
            End If
            ' ******************************************************************************************************************************
            ' ************  Enter X13 Test Mode   ******************************************************************************************
            ' ******************************************************************************************************************************    
            If PIPassthroughModeActive Then
                ' Communication with the ECM has already been verified.  Check if we are already in X13 Test Mode.
                If Not X13TestModeActive Then
                    EnterX13TestMode(False)
                End If
                ' ***************************************************************************************************************************
                ' ************  Enter Data Flash Erase Mode   ********************************************************************************
                ' ***************************************************************************************************************************
                If X13TestModeActive Then
                    Dim OpcReadDataFlash As Protocol_X13.t_commands = Protocol_X13.t_commands.Read_Data_Flash_Memory
                    ' &H80 (128) is also the byte count requested below, so ResponseByteCount is
                    ' the fixed reply length plus these 128 data bytes.
                    Dim AddrRASecCoeff As Int16 = &H80
                    Dim ResponseByteCount As Int16 = (Protocol_X13.ResponseMessageLength(OpcReadDataFlash) + AddrRASecCoeff)
                    Dim DataFlashReadBuffer(3) As Byte  ' buffers the Offset & # Bytes to be read from data flash
                    '********************************************************************************************************
                    ' ******************************************* READ TACH Divisor  *******************************************
                    '********************************************************************************************************
                    DataFlashReadBuffer(0) = &H6A                       ' Low Byte of our "Offset"
                    DataFlashReadBuffer(1) = 2                          ' High Byte of our "Offset"
                    DataFlashReadBuffer(2) = 128                        ' 128 Low Byte of the number of Bytes 
                    DataFlashReadBuffer(3) = 0                          ' High byte of number of bytes
                    If SendX13Command(OpcReadDataFlash, DataFlashReadBuffer, 4, ResponseByteCount, 1000, Nothing) Then
                        ' Got a reply to the command... see if it comes from the right source
                        Dim RcvBuffer() As Byte = RcvBuf
                        ' A reply whose first byte is 33 is taken to be from the wrong source and
                        ' no records are read. Nothing is logged and the defaults are returned.
                        If Not (RcvBuffer(0) = 33) Then
                            ' We know we are connected to a controller, get the Adjustment Bytes
                            For Index As Integer = (AddrRASecCoeff - 3) To ((Protocol_X13.ResponseMessageLength(OpcReadDataFlash) - 2)) Step -2
                                If (RcvBuffer(Index) = 0) Then
                                    If AdjustmentRecords(0) = -1 Then AdjustmentRecords(0) = CInt(RcvBuffer(Index - 1))
                                End If
                                If (RcvBuffer(Index) = 1) Then
                                    If AdjustmentRecords(1) = -1 Then AdjustmentRecords(1) = CInt(RcvBuffer(Index - 1))
                                End If
                                If (RcvBuffer(Index) = 2) Then
                                    If AdjustmentRecords(2) = -1 Then AdjustmentRecords(2) = CInt(RcvBuffer(Index - 1))
                                End If
                                If (RcvBuffer(Index) = 3) Then
                                    If AdjustmentRecords(3) = -1 Then AdjustmentRecords(3) = CInt(RcvBuffer(Index - 1))
                                End If
                            Next Index
                        End If
                    End If
                End If
                '********************************************************************************************************************************
            End If
            '********************************************************************************************************************************
        End If
        '********************************************************************************************************************************
        Return AdjustmentRecords
    End Function

    ''' <summary>
    ''' Reads the six-character firmware version as "xx.yy.zz". On failure Version is left unchanged
    ''' and False is returned.
    ''' </summary>
    Function ReadFirmwareVersion(ByRef Version As String, ByVal ExitTestMode As Boolean) As Boolean

        Dim Index As Int16
        Dim reply() As Byte = Nothing
        Dim replyBuffer(1024) As Byte        ' buffer used for the firmware version reply
        Dim SourceDSPFirmwareVersionString As String
        Dim ResponseByteCount As Int16
        Dim TransmitTimeout As Int16 = c_transmit_timeout
        Dim OpcReadFirmwareVersion As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Firmware_Version   ' The procedure Is required So set Op Code
        ' ******************************************************************************************************************************
        ' *********** Check Communication Status is True.  Connect to PI if necessary   ************************************************
        ' ******************************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        '********************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        '********************************************************************************************************************************
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(False, True)
        ' Check if we really entered  Passthrough mode
        If Not PIPassthroughModeActive Then Return False
        ' ******************************************************************************************************************************
        ' ************  Enter X13 Test Mode   ******************************************************************************************
        ' ******************************************************************************************************************************    
        ' Check to see we really entered X13 Test Mode
        If Not X13TestModeActive Then EnterX13TestMode(False)
        If Not X13TestModeActive Then Return False

        ' ***************************************************************************************************************************
        ' ************  Enter read firmware   ********************************************************************************
        ' ***************************************************************************************************************************
        ' *** Send Read Firmware Version Command
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcReadFirmwareVersion)
        ' The command has no payload; reply is Nothing and the length is 0.
        If Not SendX13Command(OpcReadFirmwareVersion, reply, 0, ResponseByteCount, TransmitTimeout, Nothing) Then
            LogErrorMessage(ComErr.read_firmware_failure)
            Return LogFalse("Read Firmware Version Failure")
        End If

        ' Since we received a response, check if it was the one we expected..
        Dim NumBytesRead As Int16 = BytesRead
        replyBuffer = RcvBuf  'coerce the events, so that GetReply finds something to parse
        If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcReadFirmwareVersion) Then

            LogErrorMessage(ComErr.read_firmware_failure)
            Return LogFalse("Read Firmware Version Failure")
        End If

        ' Process the received firmware version number and strip out delimiters and covert to ASCII
        SourceDSPFirmwareVersionString = ""
        For Index = 0 To 5
            SourceDSPFirmwareVersionString += ChrW(replyBuffer(Index + 2))
        Next Index
        ' Reply bytes 2 to 7 are taken as six characters and dots are inserted after the 2nd and
        ' 4th. For example "010203" becomes "01.02.03"; after the first Insert the string is one
        ' longer, which is why the second position is 5. The characters are not checked to be
        ' digits.
        SourceDSPFirmwareVersionString = SourceDSPFirmwareVersionString.Insert(2, ".")
        SourceDSPFirmwareVersionString = SourceDSPFirmwareVersionString.Insert(5, ".")

        Version = SourceDSPFirmwareVersionString
        ' With False the controller stays in X13 test mode, so the next command skips re-entering
        ' it.
        If ExitTestMode Then
            ExitX13TestMode() ' y126_x13_exitdiag_mode()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False when the version cannot be read.
    ''' </summary>
    Public Function isFirmwareVersionAtLeast(ByVal necessaryVersion As String) As Boolean
        'checks, if version of current device is at least the given necessaryVersion
        Dim deviceVersion As String = ""
        ' Passing True takes the controller out of X13 test mode after the read, so a following
        ' command has to enter it again. A failed read makes the whole check False.
        If ReadFirmwareVersion(deviceVersion, True) Then
            Dim verDeviceMajor As String
            Dim verDeviceMinor As String
            Dim verDeviceRev As String
            Dim verNecessaryMajor As String
            Dim verNecessaryMinor As String
            Dim verNecessaryRev As String
            ' Both strings must contain at least three dot-separated parts; fewer makes the index
            ' 2 lookups below throw IndexOutOfRangeException.
            Dim deviceVersionParts() As String = deviceVersion.Split(CChar("."))
            Dim necessaryVersionParts() As String = necessaryVersion.Split(CChar("."))

            verDeviceMajor = deviceVersionParts(0).ToUpper()
            verDeviceMinor = deviceVersionParts(1).ToUpper()
            verDeviceRev = deviceVersionParts(2).ToUpper()
            verNecessaryMajor = necessaryVersionParts(0).ToUpper()
            verNecessaryMinor = necessaryVersionParts(1).ToUpper()
            verNecessaryRev = necessaryVersionParts(2).ToUpper()
            ' The parts are compared as strings, not numbers, so ordering is by character code.
            ' The device always yields two-character parts, so necessaryVersion must use two-digit
            ' parts too. "01.05.00" works, but "1.5.0" compares "01" < "1" and returns False.
            ' ToUpper makes letter parts compare without regard to case.
            If verDeviceMajor > verNecessaryMajor Then
                Return True
            End If
            If verDeviceMajor < verNecessaryMajor Then
                Return False
            End If
            If verDeviceMinor > verNecessaryMinor Then
                Return True
            End If
            If verDeviceMinor < verNecessaryMinor Then
                Return False
            End If
            If verDeviceRev >= verNecessaryRev Then
                Return True
            End If
            If verDeviceRev < verNecessaryRev Then
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stops the motor and optionally leaves X13 test mode. Test mode entry is sent on every call,
    ''' even when the flag already shows it active.
    ''' </summary>
    Function StopMotor(ByVal ExitTestMode As Boolean) As Boolean
        ' Stop Motor
        '
        Dim TransmitBuffer() As Byte = Nothing
        Dim RcvBuffer(1024) As Byte         ' buffer used for Stop Motor from flash
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        ' *** Timeout for this function is 2000
        Dim TransmitTimeout As Int16 = 2000
        Dim OpcStopMotor As Protocol_X13.t_commands = Protocol_X13.t_commands.Stop_Motor           ' The procedure Is required So set Op Code
        '********************************************************************************************************************************
        ' ******************************************************************************************************************************
        ' *********** Check Communication Status is True.  Connect to PI if necessary   ************************************************
        ' ******************************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        '********************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        '********************************************************************************************************************************
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        ' Check if we really entered  Passthrough mode
        If Not PIPassthroughModeActive Then Return False
        '********************************************************************************************************************************
        ' ******************************************************************************************************************************
        ' ************  Enter X13 Test Mode   ******************************************************************************************
        ' ******************************************************************************************************************************    
        ' Check to see we really entered X13 Test Mode
        If Not EnterX13TestMode(False) Then Return False
        ' Both the entry call's result and the flag must show test mode active.
        If Not X13TestModeActive Then Return False

        ' ***************************************************************************************************************************
        ' ************  Enter stop motor   ********************************************************************************
        ' ***************************************************************************************************************************

        ' *** Send Stop Motor Command
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcStopMotor)

        If Not SendX13Command(OpcStopMotor, TransmitBuffer, 0, ResponseByteCount, TransmitTimeout, Nothing) Then
            LogErrorMessage(ComErr.stop_motor_failure)
            Return LogFalse("Stop Motor Failure")
        End If
        NumBytesRead = BytesRead
        RcvBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

        If (NumBytesRead <> ResponseByteCount) Or (RcvBuffer(0) <> OpcStopMotor) Then
            LogErrorMessage(ComErr.stop_motor_failure)
            Return LogFalse("Stop Motor Failure")
        End If
        ' Test mode is left only on success; the failure returns above keep it active.
        If ExitTestMode Then
            ExitX13TestMode() ' y126_x13_exitdiag_mode()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sends the disable command with a single 0 byte. The controller stays in X13 test mode
    ''' afterwards.
    ''' </summary>
    Function DisableTestModeFlag() As Boolean
        Dim TransmitBuffer(0) As Byte
        Dim replyBuffer(1024) As Byte        ' buffer used for Disable and re-enable CPLD temp/current fault shutdown
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        Dim TransmitTimeout As Int16 = c_transmit_timeout
        Dim OpcDisbleTestModeFlag As Protocol_X13.t_commands = Protocol_X13.t_commands.Disable_Test_Mode_Flag
        ' ******************************************************************************************************************************
        ' *********** Check Communication Status is True.  Connect to PI if necessary   ************************************************
        ' ******************************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        '********************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        '********************************************************************************************************************************
        If Not Connected Then Return False
        ' If we were connected, Then we were either already or are now in Passthrough Mode.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        ' Check if we really entered  Passthrough mode
        If Not PIPassthroughModeActive Then Return False
        '********************************************************************************************************************************
        ' ******************************************************************************************************************************
        ' ************  Enter X13 Test Mode   ******************************************************************************************
        ' ******************************************************************************************************************************    
        ' Check to see we really entered X13 Test Mode

        If Not EnterX13TestMode(False) Then Return False
        If Not X13TestModeActive Then Return False

        ' ***************************************************************************************************************************
        ' ************  Enter disable x13 test Mode command   ********************************************************************************
        ' ***************************************************************************************************************************
        ' *** Get the Command Loaded
        TransmitBuffer(0) = 0
        ' One payload byte, 0, is sent.
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcDisbleTestModeFlag)
        If Not SendX13Command(OpcDisbleTestModeFlag, TransmitBuffer, 1, ResponseByteCount, TransmitTimeout, Nothing) Then
            LogErrorMessage(ComErr.disable_test_mode_failure)
            Return LogFalse("Disable Test Mode Flag Failure")
        End If

        ' Since we received a response, check if it was the one we expected..
        NumBytesRead = BytesRead
        replyBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

        If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcDisbleTestModeFlag) Then
            LogErrorMessage(ComErr.disable_test_mode_failure)
            Return LogFalse("Disable Test Mode Flag Failure")
        End If
        Return True
    End Function

    ''' <summary>
    ''' The rotation value is sent as one byte. Converting it to Byte throws OverflowException for a
    ''' value outside 0 to 255.
    ''' </summary>
    Function SetRotation(ByVal Rotation As RotDirs) As Boolean
        Dim SourceMotorRotationByte(0) As Byte
        Dim replyBuffer(1024) As Byte        ' buffer used for the set rotation reply
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        Dim TransmitTimeout As Int16 = c_transmit_timeout
        Dim OpcSetRotation As Protocol_X13.t_commands = Protocol_X13.t_commands.Set_Rotation
        ' ******************************************************************************************************************************
        ' *********** Check Communication Status is True.  Connect to PI if necessary   ************************************************
        ' ******************************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        '********************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        '********************************************************************************************************************************
        If Not Connected Then Return False
        ' If we were connected, Then we were either already or are now in Passthrough Mode.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        ' Check if we really entered  Passthrough mode
        If Not PIPassthroughModeActive Then Return False
        '********************************************************************************************************************************
        ' ******************************************************************************************************************************
        ' ************  Enter X13 Test Mode   ******************************************************************************************
        ' ******************************************************************************************************************************    
        ' Check to see we really entered X13 Test Mode
        If Not EnterX13TestMode(False) Then Return False
        If Not X13TestModeActive Then Return False

        ' ***************************************************************************************************************************
        ' ************  Enter set rotation   ********************************************************************************
        ' ***************************************************************************************************************************
        ' *** Get the Command Loaded
        SourceMotorRotationByte(0) = Rotation
        ' *** Send Set Rotation Command
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcSetRotation)
        ' Sends the one rotation byte as the payload.
        If Not SendX13Command(OpcSetRotation, SourceMotorRotationByte, 1, ResponseByteCount, TransmitTimeout, Nothing) Then
            LogErrorMessage(ComErr.set_rotation_failure)
            Return LogFalse("Set Rotation Failure")
        End If

        ' Since we received a response, check if it was the one we expected..
        NumBytesRead = BytesRead
        replyBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

        If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcSetRotation) Then
            LogErrorMessage(ComErr.set_rotation_failure)
            Return LogFalse("Set Rotation Failure")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts the motor at a percentage of maximum torque, sent as a 16-bit value.
    ''' </summary>
    Function Go(ByVal PercentMaxTorque As Single, ByVal ExitTestMode As Boolean) As Boolean
        Dim TorqueValue As Int32 ' This needs to be sent as a 16 bit number calculated by: %max torque/100 * 65535
        Const SourceMotorTorqueBytes As Int16 = 2
        Dim TransmitBuffer(SourceMotorTorqueBytes - 1) As Byte
        Dim replyBuffer(1024) As Byte        ' buffer used for the start motor reply
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        Dim TransmitTimeout As Int16 = c_transmit_timeout
        Dim OpcGo As Protocol_X13.t_commands = Protocol_X13.t_commands.Start_Motor
        ' ******************************************************************************************************************************
        ' *********** Check Communication Status is True.  Connect to PI if necessary   ************************************************
        ' ******************************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        '********************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        '********************************************************************************************************************************
        If Not Connected Then Return False
        ' If we were connected, Then we were either already or are now in Passthrough Mode.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        ' Check if we really entered  Passthrough mode
        If Not PIPassthroughModeActive Then Return False
        '********************************************************************************************************************************
        ' ******************************************************************************************************************************
        ' ************  Enter X13 Test Mode   ******************************************************************************************
        ' ******************************************************************************************************************************    
        ' Check to see we really entered X13 Test Mode
        If Not EnterX13TestMode(False) Then Return False
        If Not X13TestModeActive Then Return False

        ' ***************************************************************************************************************************
        ' ************  Enter Go   ********************************************************************************
        ' ***************************************************************************************************************************
        ' *** Get the Command Loaded from 0% to 100%
        TorqueValue = CInt((PercentMaxTorque / 100) * 65535)
        ' TorqueValue is PercentMaxTorque scaled to 0..65535 and sent low byte first. 100 gives
        ' 65535 (&HFF, &HFF). 50 gives 32767.5, which CInt rounds to even, 32768 (&H00, &H80).
        ' Inputs outside 0..100 are not rejected; the And &HFF masks drop the higher bits, so the
        ' caller must keep the value in range.
        TransmitBuffer(0) = CByte(TorqueValue And &HFF)
        TransmitBuffer(1) = CByte((TorqueValue >> 8) And &HFF)
        ' *** Send Start Motor Command
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcGo)
        If Not SendX13Command(OpcGo, TransmitBuffer, 2, ResponseByteCount, TransmitTimeout, Nothing) Then
            LogErrorMessage(ComErr.go_failure)
            ' Unlike StopMotor, Go leaves test mode on failure as well when ExitTestMode is set.
            If ExitTestMode Then
                ExitX13TestMode()
            End If
            Return LogFalse("Go Failure")
        End If
        ' Since we received a response, check if it was the one we expected..
        NumBytesRead = BytesRead
        replyBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

        If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcGo) Then
            LogErrorMessage(ComErr.go_failure)
            If ExitTestMode Then
                ExitX13TestMode()
            End If
            Return LogFalse("Go Failure")
        End If
        If ExitTestMode Then
            ExitX13TestMode() ' y126_x13_exitdiag_mode()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Stops the motor, enters opto test mode and checks the result byte. Test mode is left only
    ''' when the test passes and ExitTestMode is set.
    ''' </summary>
    Function DoOptoTest(ByVal ExitTestMode As Boolean) As Boolean

        '************* Fire off Enter Opto Test Mode *****************************************************
        ' ******************************************************************************************************************************
        ' *********** Check Communication Status is True.  Connect to PI if necessary   ************************************************
        ' ******************************************************************************************************************************
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        '********************************************************************************************************************************
        ' *********** Enter PI Passthrough Mode   **************************************************************************************
        '********************************************************************************************************************************
        If Not Connected Then Return False
        ' If we were connected, Then we were either already or are now in Passthrough Mode.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        ' Check if we really entered  Passthrough mode
        If Not PIPassthroughModeActive Then
            Return False   ' Shut down comms with a false
        End If
        '********************************************************************************************************************************
        ' ******************************************************************************************************************************
        ' ************  Enter X13 Test Mode   ******************************************************************************************
        ' ******************************************************************************************************************************    
        If Not X13TestModeActive Then EnterX13TestMode(False)
        ' Test mode must be active here. The StopMotor call that follows re-sends test mode entry
        ' itself, and its result is ignored, so the opto test goes on even if the stop fails.
        If Not X13TestModeActive Then Return False
        '********************************************************************************************************************************
        ' *** Stop the motor prior to starting the test ***   
        StopMotor(False)
        '********************************************************************************************************************************
        '** Send enter opto test mode Command
        Dim TransmitBuffer() As Byte = Nothing
        Dim replyBuffer(1024) As Byte        ' buffer used for enter opto test
        Dim NumBytesRead As Int16
        Dim ResponseByteCount As Int16
        Dim TransmitTimeout As Int16 = c_transmit_timeout
        Dim OpcEnterOptoTestMode As Protocol_X13.t_commands = Protocol_X13.t_commands.Enter_Opto_Test_Mode

        ' *** Send Enter Opto Test Mode Command
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcEnterOptoTestMode)
        ' The return value is ignored; success is judged only by the BytesRead and RcvBuf checks
        ' below.
        SendX13Command(OpcEnterOptoTestMode, TransmitBuffer, 0, ResponseByteCount, TransmitTimeout, Nothing)

        ' Since we received a response, check if it was the one we expected..
        NumBytesRead = BytesRead
        replyBuffer = RcvBuf 'coerce the events, so that GetReply finds something to parse

        If (NumBytesRead <> ResponseByteCount) Or (replyBuffer(0) <> OpcEnterOptoTestMode) Then
            LogErrorMessage(ComErr.opto_test_failure)
            Return LogFalse("Opto Test Failure")
        End If

        Dim OptoTestTransmitBuffer() As Byte = Nothing
        Dim OptoTestReceiveBuffer(1024) As Byte        ' buffer used for the opto test results

        ' 300 is the timeout for the results request only; the entry command above used the
        ' default 200.
        TransmitTimeout = 300 ' Originally the timeout here was 41.9 ms
        Dim OpcOptoTestResults As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Opto_Test_Results  ' The procedure Is required So set Op Code
        ResponseByteCount = Protocol_X13.ResponseMessageLength(OpcOptoTestResults)
        SendX13Command(OpcOptoTestResults, OptoTestTransmitBuffer, 0, (5), TransmitTimeout, Nothing)
        OptoTestReceiveBuffer = RcvBuf

        If (BytesRead <> ResponseByteCount) Or (OptoTestReceiveBuffer(0) <> OpcOptoTestResults) Then
            LogErrorMessage(ComErr.opto_test_failure)
            Return LogFalse("Opto Test Failure")
        ElseIf ((CInt(OptoTestReceiveBuffer(2)) Or &H78) <> &HFF) Then
            LogErrorMessage(ComErr.opto_test_failure)
            Return LogFalse("Opto Test Failure")
        Else

            If ExitTestMode Then
                ExitX13TestMode()
            End If
            Return True
        End If

    End Function


#End Region


End Class
