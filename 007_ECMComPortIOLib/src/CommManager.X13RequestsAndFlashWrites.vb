Option Strict Off
Option Explicit On

#Region " Imports "
Imports System.Threading
Imports System.Runtime.Remoting.Metadata.W3cXsd2001
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports ComPortLogControl.ComPortLogControl
Imports ECM_Logger
#End Region

Partial Public Class CommManager

#Region " Variables "

#End Region

#Region " Commands "

#Region " X13 Test Mode Commands "
    ''' <summary>
    ''' Sends a Request Control Rev X13 command and parses the response for the controller revision
    ''' </summary>
    ''' <param name="Rev">[Output] Controller hardware revision number. Will return a value of zero if the function fails.</param>
    ''' <param name="ExitTestMode">[Input] Boolean value indicating whether or not to exit/negate X13 test mode</param>
    ''' <returns>True if command is successful. False if command fails.</returns>
	Public Function RequestControlRev(ByRef Rev As Single, ByVal ExitTestMode As Boolean) As Boolean
        Dim Idata() As Byte = Nothing	'no data needed for this command.
        Dim lngIdatalength As Short
        Dim lngBytesToRead As Short
        ' This command waits 500 ms instead of the 200 ms default.
        Dim intTimeoutMs As Short = 500
        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Control_Rev

        ClearErrorMessage()
        ' Each mode is entered only if not already active, and it is re-checked after the attempt
        ' because the Enter calls do not return a result.
        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
		If Not PIPassthroughModeActive Then Return False

		If Not X13TestModeActive Then EnterX13TestMode(False)
		If Not X13TestModeActive Then Return False

		lngBytesToRead = Protocol_X13.ResponseMessageLength(Command)
		If Not SendX13Command(Command, Idata, 0, lngBytesToRead, intTimeoutMs, Nothing) Then
			LogErrorMessage(ComErr.request_controller_revision_failure)
			Return LogFalse("Request Control Rev Failure")
		End If

        'Check response message and validate everything
		lngIdatalength = BytesRead
		Dim Response() As Byte = RcvBuf
		' On a wrong length or a wrong echoed command byte, the command is sent once more and an
		' 8-byte reply is expected instead.
		If lngIdatalength <> lngBytesToRead Or _
		   Response(0) <> Command _
		Then
            'Resend message, looking for different rev?? - In X1.4 a rev of 1.3 would also start bootloader
            lngBytesToRead = 8
			If Not SendX13Command(Command, Idata, 0, lngBytesToRead, intTimeoutMs, Nothing) Then
				LogErrorMessage(ComErr.request_controller_revision_failure)
				Return LogFalse("Request Control Rev Failure")
			End If

            '2nd Check response message and validate everything
			lngIdatalength = BytesRead
            Response = RcvBuf
            If lngIdatalength <> lngBytesToRead Or _
               Response(0) <> Command _
            Then
                'PI did not respond with the expected response to the cmd.
				LogErrorMessage(ComErr.request_controller_revision_failure)
				Return LogFalse("Request Control Rev Failure")
			End If
        End If

        ' Rev receives the whole byte value, 0 to 255, with no scaling.
        Rev = Response(2)

        If ExitTestMode Then ExitX13TestMode()

        Return True
    End Function
    Public Function RequestMemoryMapType(ByRef MapType As Integer, ByRef BlkBoxType As Byte, ByVal ExitTestMode As Boolean) As Boolean
        Dim Idata() As Byte = Nothing	'no data needed for this command.
        Dim lngIdatalength As Short
        Dim lngBytesToRead As Short
        Dim intTimeoutMs As Short = 500
        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_BootLoader_Type

        ClearErrorMessage()
        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(ExitTestMode, True)
        If Not PIPassthroughModeActive Then Return False

        If Not X13TestModeActive Then EnterX13TestMode(False)
        If Not X13TestModeActive Then Return False

        lngBytesToRead = Protocol_X13.ResponseMessageLength(Command)
        If Not SendX13Command(Command, Idata, 0, lngBytesToRead, intTimeoutMs, Nothing) Then
            LogErrorMessage(ComErr.request_controller_revision_failure)
            Return LogFalse("Request Boot Loader Type Failure")
        End If

        'Check response message and validate everything
        lngIdatalength = BytesRead
        Dim Response() As Byte = RcvBuf
        ' A malformed reply is not treated as a failure here. Both outputs become 0 and the
        ' function still returns True, so callers must read 0 as unknown.
        If lngIdatalength <> lngBytesToRead Or _
           Response(0) <> Command _
        Then
            MapType = 0
            BlkBoxType = 0
        Else
            MapType = Response(3)
            BlkBoxType = Response(4)
        End If

        If ExitTestMode Then ExitX13TestMode()

        Return True
    End Function
    Public Function RequestControlRevAndType(ByRef Rev As Short, ByRef Type As Short, _
                                             ByVal ExitTestMode As Boolean, _
                                             Optional ByVal OffSetLow As Byte = &HC8, _
                                             Optional ByVal OffSetHigh As Byte = &H28, _
                                             Optional ByVal NumBytesToRead As Short = &H106) As Boolean

#Region " Local Varibles "
        Dim Retry As Short
        Dim ErrorMessage As String = ""
        Dim CMD_LenBytes As Short = 2
        Dim IData(3) As Byte
        Dim Response(2100) As Byte
        Dim ECMMajorVersion As String

        ' This value goes in the timeout argument of SendX13Command. With the default of &H106
        ' (262) bytes it is 262 * 3 + 117 = 903.
        Dim intTimeoutMs As Short = NumBytesToRead * 3 + 117
        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Read_Data_Flash_Memory
#End Region

        ClearErrorMessage()
        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then GoTo ExitWithError
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then GoTo ExitWithError
        If Not X13TestModeActive Then EnterX13TestMode(False)
        If Not X13TestModeActive Then GoTo ExitWithError

		' Up to three attempts are made. The error code is logged only on the last one, and a
		' firmware version read must succeed before each attempt.
		For Retry = 0 To 2
            If Not ReadFirmwareVersion(ECMMajorVersion, False) Then
                ErrorMessage = "Read User Memory Failure. Unable to get firmware version."
            Else
                ' The reply is expected to carry the 2 requested data bytes on top of the normal
                ' response length.
                Dim lngBytesToRead As Short = Protocol_X13.ResponseMessageLength(Command) + CMD_LenBytes
                ' The header always asks for 2 bytes at OffSetHigh:OffSetLow, whatever
                ' NumBytesToRead is. With the defaults the offset is &H28C8.
                IData(0) = OffSetLow
                IData(1) = OffSetHigh
                IData(2) = 2
                IData(3) = 0
                If Not SendX13Command(Command, IData, 4, lngBytesToRead, intTimeoutMs, Nothing) Then
                    If Retry = 2 Then LogErrorMessage(ComErr.request_controller_revision_and_type_failure)
                    ErrorMessage = "Read User Memory Failure. Failed to get appropriate response when attempting to determine the controller revision."
                Else
                    Dim lngIdatalength As Short = BytesRead
                    Response = RcvBuf
                    If lngIdatalength <> lngBytesToRead Or Response(0) <> Command Then
                        If Retry = 2 Then LogErrorMessage(ComErr.request_controller_revision_and_type_failure)
                        ErrorMessage = "Read User Memory Failure. Failed to get appropriate response when attempting to determine the controller revision."
                    Else
                        ' Revision and type are the two data bytes, at indexes 6 and 7 of the
                        ' reply.
                        Rev = Response(6)
                        Type = Response(7)
                        If ExitTestMode Then ExitX13TestMode()
                        Return True
                    End If
                End If
            End If
        Next

' This label is also reached from the connection checks with ErrorMessage still empty, so nothing
' is logged for those. Test mode is exited here on failure too, if requested.
ExitWithError:
		If ErrorMessage <> "" Then LogFalse(ErrorMessage)
		If ExitTestMode Then ExitX13TestMode()
		Return False

    End Function

#End Region

#Region " X13 Test Mode/Flash Mode Commands "

	''' <summary>
	''' Sends a Request Speed X13 command and parses the response for the engine RPM
	''' </summary>
	''' <param name="RPM">[Output] Engine RPM. Will return a value of zero if the function fails.</param>
    ''' <param name="ExitTestMode">[Input] Boolean value indicating whether or not to exit/negate X13 test mode</param>
	''' <returns>True if command is successful. False if command fails.</returns>
	Public Function RequestSpeed(ByRef RPM As Single, ByVal ExitTestMode As Boolean) As Boolean
		Dim Idata() As Byte = Nothing	'no data needed for this command.
		Dim lngIdatalength As Short
		Dim lngBytesToRead As Short
		Dim intTimeoutMs As Short = c_transmit_timeout	'default timeout of 200msec
		Dim lngRPM As Integer
		Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Speed

        If Not Connected Then ConnectToPI(True, False)
		If Not Connected Then Return False
		If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
		If Not PIPassthroughModeActive Then Return False

		If Not X13TestModeActive Then EnterX13TestMode(False)
		If Not X13TestModeActive Then Return False

		'Command may only be called in test mode. It is rejected if the engine is running.

		lngBytesToRead = Protocol_X13.ResponseMessageLength(Command)
        If Not SendX13Command(Command, Idata, 0, lngBytesToRead, intTimeoutMs, Nothing) Then
            LogErrorMessage(ComErr.request_speed_failure)
            Return LogFalse("Request Motor Speed Failure")
        End If

		'Check response message and validate everything
        lngIdatalength = BytesRead
        Dim Response() As Byte = RcvBuf
        If lngIdatalength <> lngBytesToRead Or _
           Response(0) <> Command _
        Then
            'PI did not respond with the expected response to the cmd.
            LogErrorMessage(ComErr.request_speed_failure)
            Return LogFalse("Request Motor Speed Failure")
        End If

        ' The speed is a little-endian 16-bit value. For example, bytes &H10, &H27 give 10000, and
        ' 10000 / 22 is about 454.5.
        lngRPM = Response(2) + (Response(3) * 256)
		RPM = lngRPM / 22.0!

		If ExitTestMode Then ExitX13TestMode()

		Return True
	End Function

    Public Function RequestMemoryChecksumVerification(ByVal MemorySection As MemorySectionNumber, _
                                                      ByRef ChecksumOk As Boolean, _
                                                      ByRef ChkLow As Byte, _
                                                      ByRef ChkHigh As Byte, _
                                                      ByRef ChkLowH As Byte, _
                                                      ByRef ChkHighH As Byte, _
                                                      ByVal ExitTestMode As Boolean) As Boolean

        Dim TestBlock() As Byte = New Byte(0) {}
		Dim Response() As Byte = New Byte(1024) {}
		Dim ExpectedResponseSize As Short
		Dim intTimeoutMs As Short = 500	'default timeout
		Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_vEE_Checksum_Verification

        ChecksumOk = False
        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(False, True)
        If Not PIPassthroughModeActive Then Return False
		If Not X13TestModeActive Then EnterX13TestMode(False)
		If Not X13TestModeActive Then Return False

		' The section number is sent as one byte. CByte throws if the enum value is above 255.
		TestBlock(0) = CByte(MemorySection)

        ExpectedResponseSize = Protocol_X13.ResponseMessageLength(Command)
        If Not SendX13Command(Command, TestBlock, 1, ExpectedResponseSize, intTimeoutMs, Nothing) Then
            LogErrorMessage(ComErr.request_checksum_failure)
            Return LogFalse("Request Memory Checksum Failure")
        End If

        'Check response message and validate everything
        Dim BytesInResponse As Short = BytesRead
        Response = RcvBuf
        If BytesInResponse <> ExpectedResponseSize Or _
           Response(0) <> Command _
        Then
            'PI did not respond with the expected response to the cmd.
            ChkLow = Response(2)
            LogErrorMessage(ComErr.request_checksum_failure)
            Return LogFalse("Request Memory Checksum Failure")
        End If

        ' ChecksumOk reports what the controller found. The function still returns True when the
        ' checksum does not match, because True means only that the exchange succeeded.
        ChecksumOk = (Response(3) = Protocol_X13.ACK)
        ' The four checksum bytes are returned as received, at indexes 4 to 7.
        ChkLow = Response(4)
        ChkHigh = Response(5)
        ChkLowH = Response(6)
        ChkHighH = Response(7)

        If ExitTestMode Then ExitX13TestMode()

        Return True
    End Function

    ''' <summary>
    ''' Sends an Erase Data Flash X13 command. Requires all three vEE blocks to be erased before program operation can resume.
    ''' </summary>
    ''' <returns>True if command is successful. False if command fails.</returns>
	Public Function EraseDataFlashMemory(ByVal block As DataMemoryBlock, _
                                         ByVal ExitFlashMode As Boolean, _
                                         ByVal ExitTestMode As Boolean) As Boolean

        Dim Retry As Short
        Dim ErrorMessage As String = ""
		Dim IData(0) As Byte
		Dim Response(2100) As Byte
        Dim intIdataLen As Short
        Dim TimeOut As Short = c_transmit_timeout
		Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Erase_Flash_Memory_Block

        If Not Connected Then ConnectToPI(True, False)
		If Not Connected Then Return False

		If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
		If Not PIPassthroughModeActive Then Return False

		If Not X13TestModeActive Then EnterX13TestMode(False)
		If Not X13TestModeActive Then Return False

		If Not DataFlashModeActive Then EnterDataFlashMode()
		' Erase is only accepted in data flash mode, which is entered on top of test mode.
		If Not DataFlashModeActive Then LogErrorMessage(ComErr.flash_sequencing_failure) : ErrorMessage = "Flash Erase/Write Mode Not Active. Unable to Execute Erase Command" : GoTo ExitWithError

        For Retry = 0 To 2
            If block = DataMemoryBlock.EEDataBlock Then
                ' The erase target is chosen by one ASCII letter: "B" for EEDataBlock, "A" for any
                ' other block.
                IData(0) = Asc("B")
            Else
                IData(0) = Asc("A")
            End If

            intIdataLen = Protocol_X13.ResponseMessageLength(Command)
            If Not SendX13Command(Command, IData, 1, intIdataLen, TimeOut, Nothing) Then
                If Retry = 2 Then LogErrorMessage(ComErr.erase_data_flash_failure)
                ErrorMessage = "Erase Data Flash Failure" : GoTo NextTry
            End If

            'Check response message and validate everything
            Dim BytesInResponse As Short = BytesRead
            Response = RcvBuf
            If BytesInResponse <> intIdataLen Or _
               Response(0) <> Command Then
                'Didn't get correct number of bytes, or PI did not respond with the expected response to the cmd.
                If Retry = 2 Then LogErrorMessage(ComErr.erase_data_flash_failure)
                ErrorMessage = "Erase Data Flash Failure"
                GoTo NextTry
            End If

            ' The first reply only acknowledges the erase. The 5-byte completion message can take
            ' up to 9000 ms.
            BytesInResponse = GetReply(RcvBuf, 5, 9000)
			If BytesInResponse > 2 Then
                Dim CsumHi As Byte
                Dim CsumLo As Byte
                ' The last two bytes hold the checksum, high byte then low byte, and the bytes
                ' before them are passed in to recompute it.
                Protocol_X13.Checksum(RcvBuf, BytesInResponse - 3, CsumHi, CsumLo)
                If RcvBuf(BytesInResponse - 1) <> CsumLo Or _
                   RcvBuf(BytesInResponse - 2) <> CsumHi _
                Then
                    ' A checksum mismatch, or a completion of 2 bytes or fewer, falls through to
                    ' the next attempt.
                    If Retry = 2 Then
                        LogErrorMessage(ComErr.erase_data_flash_failure)
                        Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Response: (Checksum Error):", RcvBuf, BytesInResponse, ComPortLogControl.ComPortLogControl.CommandType.None)
                    End If
                ElseIf BytesInResponse <> 5 Or Response(0) <> Command Then
                    'Didn't get correct number of bytes, or PI did not respond with the expected response to the cmd.
                    If Retry = 2 Then LogErrorMessage(ComErr.erase_data_flash_failure)
                    ErrorMessage = "Erase Data Flash Failure"
                    GoTo NextTry
                Else
                    'Command completed
                    Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Response:", RcvBuf, BytesInResponse, ComPortLogControl.ComPortLogControl.CommandType.None)
                    ' Flash mode is left before test mode. On the failure paths neither mode is
                    ' exited.
                    If ExitFlashMode Then ExitDataFlashMode(ExitTestMode)
                    If ExitTestMode Then ExitX13TestMode()
                    Return True
                End If
            End If
NextTry:
        Next

ExitWithError:
        If ErrorMessage <> "" Then LogFalse(ErrorMessage)
		Return False
	End Function

#End Region

    ''' <summary>Send the Write Flash Memory Command.</summary>
    ''' <param name="EE">The image of the vEE data to be written</param>
    ''' <param name="OffSetLow">The least significant byte of the write memory location</param>
    ''' <param name="OffSetHigh">The most significant byte of the write memory location</param>
    ''' <param name="NumBytesToWrite">The number of bytes to write to the memory location</param>
    ''' <returns>True if command executed successfully, false if not</returns>
    Public Function WriteUserMemory(ByRef EE As SyvaRa.SecondaryUserMemory, _
                                    ByVal OffSetLow As Byte, _
                                    ByVal OffSetHigh As Byte, _
                                    ByVal NumBytesToWrite As Integer _
                                   ) As Boolean
        ' This method does not connect, enter passthrough or enter test mode, and it does not
        ' retry. The caller must set these up first. Failures are recorded only in
        ' FirstErrorMessage, not in the log.
        Dim bufcounter As Short 'bytes read back from serial port
        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Secondary_Flash_Memory
        ' The timeout grows with the data size. For example, 256 bytes give 256 * 2.08 + 300 =
        ' 832.48, which rounds to 832 ms. More than about 15600 bytes would overflow Short.
        Dim intTimeoutMs As Short = NumBytesToWrite * 2.08 + 300
        Dim IData(NumBytesToWrite + 3) As Byte
        Dim i, StartOffset, EndOffset As Short
        Dim ExpectedResponseSize As Short

        ClearErrorMessage()
        ' For example, OffSetHigh &H28 and OffSetLow &HC8 give 10440. EndOffset is inclusive.
        StartOffset = (CShort(OffSetHigh) << 8) + CShort(OffSetLow)
        EndOffset = StartOffset + (NumBytesToWrite - 1)
        IData(0) = OffSetLow
        IData(1) = OffSetHigh
        ' The length is sent little-endian after the 2 offset bytes, so the payload is 4 header
        ' bytes plus the data.
        IData(2) = CByte(NumBytesToWrite And &HFF)
        IData(3) = CByte(NumBytesToWrite >> 8 And &HFF)
        For i = StartOffset To EndOffset
            IData(i - StartOffset + 4) = EE.ByteValueAt(i)
        Next

        ExpectedResponseSize = Protocol_X13.ResponseMessageLength(Command)
        If Not SendX13Command(Command, IData, NumBytesToWrite + 4, ExpectedResponseSize, intTimeoutMs, Nothing) Then
            Return False
        End If

        'Check response message and validate everything
        If BytesRead < ExpectedResponseSize Or RcvBuf(0) <> CByte(Command) Then
            'PI did not respond with the expected response to the cmd.
            FirstErrorMessage = "Write Secondary Data Flash Failure - Preamble Validation"
            Return False
        End If

        'Sometimes reply comes back in 2 messages. Since serial read buffer is cleared, need to read again for 2nd part.
        If bufcounter < ExpectedResponseSize + 8 Then bufcounter = GetReply(RcvBuf, 8, 2000)

        'This is the confirmation that the flash write completed.
        If bufcounter < 8 Then
            FirstErrorMessage = "Write Secondary Data Flash Failure - No/Invalid Write Completed Response"
            Return False
        End If

        ' The reply is accepted as the 8-byte completion alone or as the acknowledgement followed
        ' by the completion.
        If Not (bufcounter = 8 Or bufcounter = ExpectedResponseSize + 8) Or RcvBuf(0) <> CByte(Command) Then
            'Didn't get correct number of bytes, or PI did not respond with the expected response to the cmd.
            FirstErrorMessage = "Write Secondary Data Flash Failure - Write Completed Response Error"
            Return False
        End If

        Return True
    End Function

    ''' <summary>Send the Write Secondary User Memory to Data Flash Command with Retry Logic</summary>
    ''' <param name="EE">The image of user data to be written</param>
    ''' <param name="offset">The flash memory location to be written to</param>
    ''' <param name="length">The length of data to write to flash</param>
    ''' <returns>True if command executed successfully, false if not</returns>
    Public Function WriteSecondaryMemory(ByVal EE As SyvaRa.SecondaryUserMemory, _
                                         ByVal offset As Integer, _
                                         ByVal length As Integer) As Boolean

        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Secondary_Flash_Memory
        Dim retry As Short = 0
        Dim IData(length + 3) As Byte
        Dim i As Integer
        ' For example, 256 bytes give 256 * 2.08 + 117 = 649.48, so the timeout is 649 ms.
        Dim intTimeoutMs As Short = length * 2.08 + 117
        Dim packet As Byte()
        Dim Response As Byte()
        Dim complete As Boolean

        'Build the message
        IData(0) = CByte(offset And &HFF)
        ' Only the low 16 bits of offset are sent. The same offsets are used to read the image and
        ' to address the flash.
        IData(1) = CByte(offset >> 8 And &HFF)
        IData(2) = CByte(length And &HFF)
        IData(3) = CByte(length >> 8 And &HFF)
        For i = offset To offset + length - 1
            IData(i - offset + 4) = EE.ByteValueAt(CShort(i))
        Next

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False
        If Not X13TestModeActive Then EnterX13TestMode(False)
        If Not X13TestModeActive Then Return False

        'Build the actual message out of the CommandBytes + CheckSum bytes
        packet = BuildX13Message(Command, IData)

        complete = False
        For retry = 0 To 2
            Response = SendX13Packet(packet, intTimeoutMs)

            'If response contains response, we don't need to look for a complete message
            If Response.Length >= 8 AndAlso Response(0) = Command Then
                complete = True
                Exit For
                'Only contains response "in progress", look for complete message
            ElseIf Response.Length >= 4 AndAlso Response(0) = Command Then
                'reset response message buffer
                ReDim Response(7)
                ' This overwrites the shared BytesRead field with the completion length.
                BytesRead = GetReply(Response, 8, 9000)
                If BytesRead = 8 AndAlso Response(0) = Command Then
                    complete = True
                    Exit For
                End If
            End If
            ' The failure and the last reply are logged only after the third attempt.
            If retry = 2 Then
                LogErrorMessage(ComErr.write_secondary_user_memory_failure)
                Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Write_Complete_Failure:", Response, Response.Length, ComPortLogControl.ComPortLogControl.CommandType.None)
            End If
        Next

        If Not complete Then LogFalse("Write Secondary Data Flash Failure")
        Return complete
    End Function

    Public Function WriteSecondaryMemory(ByVal userMem() As Byte, _
                                         ByVal userMemOffset As Short, _
                                         ByVal secMemOffset As Short, _
                                         ByVal BytesToWrite As Short) As Boolean

        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Secondary_Flash_Memory
        Dim retry As Short = 0
        Dim IData(BytesToWrite + 3) As Byte
        Dim i As Short
        ' For example, 100 bytes give 100 * 2.08 + 117 = 325 ms.
        Dim intTimeoutMs As Short = BytesToWrite * 2.08 + 117
        Dim packet As Byte()
        Dim Response As Byte()
        Dim complete As Boolean

        'Build the message
        IData(0) = CByte(secMemOffset And &HFF)
        ' The offset and length are masked to 8 bits after the shift, so a negative Short still
        ' gives its two's-complement bytes.
        IData(1) = CByte(CShort(secMemOffset >> 8) And &HFF)
        IData(2) = CByte(BytesToWrite And &HFF)
        IData(3) = CByte(CShort(BytesToWrite >> 8) And &HFF)
        ' userMemOffset + BytesToWrite - 1 must fit in Short and must be inside userMem.
        For i = userMemOffset To CShort(userMemOffset + BytesToWrite - 1)
            IData(i - userMemOffset + 4) = userMem(i)
        Next

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False
        If Not X13TestModeActive Then EnterX13TestMode(False)
        If Not X13TestModeActive Then Return False

        'Build the actual message out of the CommandBytes + CheckSum bytes
        packet = BuildX13Message(Command, IData)

        complete = False
        For retry = 0 To 2
            Response = SendX13Packet(packet, intTimeoutMs)

            ' As in the other overload, the in-progress acknowledgement is followed by the
            ' completion message, which alone counts as success.
            If Response.Length >= 4 AndAlso Response(0) = Command Then
                ReDim Response(7)
                If GetReply(Response, 8, 9000) = 8 AndAlso Response(0) = Command Then
                    complete = True
                    Exit For
                End If
            End If
            If retry = 2 Then
                LogErrorMessage(ComErr.write_secondary_user_memory_failure)
                Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Write_Complete_Failure:", Response, Response.Length, ComPortLogControl.ComPortLogControl.CommandType.None)
            End If
        Next

        If Not complete Then LogFalse("Write Secondary Data Flash Failure")
        Return complete
    End Function


    ''' <summary>
    ''' Send a Write Flash Memory command. Writes a block of data to anywhere in the ECM's (non protected) memory.
    ''' </summary>
    ''' <param name="EE">Reference to a 'virtual' vEE object which contains the data to be written to the ECM</param>
    ''' <returns>True if the command is successfully sent and received by the ECM</returns>
    Public Function WriteUserMemory(ByRef EE As SyvaRa.UserMemory) As Boolean
        Dim IData(EE.UserMemoryBytesToReadWrite + 3) As Byte
        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Flash_Memory
        Dim lngTimeout As Short
        Dim ExpectedResponseSize As Short

        ' For example, 256 bytes give a timeout of 256 * 3 + 150 = 918 ms.
        lngTimeout = EE.UserMemoryBytesToReadWrite * 3 + 150

        IData(0) = EE.UserMemoryStartingOffsetLow
        IData(1) = EE.UserMemoryStartingOffsetHigh
        IData(2) = CByte(EE.UserMemoryBytesToReadWrite And &HFF)
        IData(3) = CByte(CShort(EE.UserMemoryBytesToReadWrite >> 8) And &HFF)

        Dim i As UShort

        'Stored Checksums are updated here to allow the application to access
        ' object properties to calculate the checksums.
        EE.RecalculateStoredChecksums()

        ' UserMemoryBytesToReadWrite must be at least 1. A bound of -1 cannot be converted to the
        ' UShort counter. The image is copied from index 0, not from the starting offset sent in
        ' the header.
        For i = 0 To CShort(EE.UserMemoryBytesToReadWrite - 1)
            IData(i + 4) = EE.ByteValueAt(i)
        Next

        ExpectedResponseSize = Protocol_X13.ResponseMessageLength(Command)
        If Not SendX13Command(Command, IData, EE.UserMemoryBytesToReadWrite + 4, ExpectedResponseSize, lngTimeout, Nothing) Then
            Return False
        End If

        'Check response message and validate everything
        If BytesRead <> ExpectedResponseSize OrElse _
           RcvBuf(0) <> CByte(Command) Then
            'PI did not respond with the expected response to the cmd.
            Return False
        Else

            'This is the confirmation that the flash write completed.
            BytesRead = CShort(objPort.Read(RcvBuf, 8, lngTimeout))
            ' Fewer than 3 bytes cannot hold a 2-byte checksum, and the index arithmetic below
            ' would go out of range.
            If BytesRead < 3 Then Return False
            Dim CheckSumHigh As Byte
            Dim CheckSumLow As Byte
            Protocol_X13.Checksum(RcvBuf, BytesRead - 3, CheckSumHigh, CheckSumLow)
            If RcvBuf(BytesRead - 1) <> CheckSumLow Or _
               RcvBuf(BytesRead - 2) <> CheckSumHigh _
            Then
                Return False
            ElseIf BytesRead <> 8 Or RcvBuf(0) <> CByte(Command) Then
                'Didn't get correct number of bytes, or PI did not respond with the expected response to the cmd.
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Sends a Write Flash Memory X13 Command to the PI and processes the expected response. In this case, the response has been defined to be 
    ''' the marker area OR'd with the byte to be marked.
    ''' </summary>
    ''' <param name="OrigPassmarksValue">Original memory value within the specified data flash block to which to-be-marked value is B-OR-ed.</param>
    ''' <param name="OffSetLow">Offset low byte. This is the least significant byte of the data flash memory location offset to the starting address of the data flash memory block.</param>
    ''' <param name="OffSetHigh">Offset high byte. This is the most significant byte of the data flash memory location offset to the starting address of the data flash memory block.</param>
    ''' <returns>True if command was sent successfully and received a valid response. False otherwise.</returns>
    Public Function MarkFactoryProgrammerInitialRead(ByVal OrigPassmarksValue As UShort, _
                                                            ByVal OffSetLow As Short, _
                                                            ByVal ExitFlashMode As Boolean, _
                                                            ByVal ExitTestMode As Boolean, _
                                                            Optional ByVal OffSetHigh As Byte = &H28, _
                                                            Optional ByVal NumBytesToWrite As Short = 1) As Boolean
        Dim Retry As Short
        Dim ErrorMessage As String = ""
        Dim IData(NumBytesToWrite + 3) As Byte
        Dim Response(2100) As Byte
        ' This local shadows the BytesRead field. The field is read explicitly through Me below.
        Dim BytesRead As Short
        Dim lngIdatalength As Short
        Dim TimeOut As Short = 400
        Dim temp As Short
        Dim CharsRead As Short
        Dim CsumHi As Byte
        Dim CsumLo As Byte
        Dim ReplyPart(7) As Byte
        Dim Command As Protocol_X13.t_commands = Protocol_X13.t_commands.Write_Flash_Memory

        ClearErrorMessage()
        ' This method only makes sure test mode and flash mode are active. It does not connect or
        ' enter passthrough itself.
        If Not X13TestModeActive Then EnterX13TestMode(False)
        If Not X13TestModeActive Then Return False

        If Not DataFlashModeActive Then EnterDataFlashMode()
        If Not DataFlashModeActive Then LogErrorMessage(ComErr.flash_sequencing_failure) : ErrorMessage = "Flash Erase/Write Mode Not Active. Unable to Execute Write Command" : GoTo ExitWithError


        For Retry = 0 To 2

            IData(0) = CByte(OffSetLow)
            IData(1) = OffSetHigh
            IData(2) = CByte(NumBytesToWrite And &HFF)
            IData(3) = CByte(CShort(NumBytesToWrite >> 8) And &HFF)

            ' A one-byte mark writes the original value with bit 5 cleared and every other bit
            ' kept.
            If NumBytesToWrite = 1 Then
                'passmarks are single byte marks:
                '        Bit 0: Post Jump Fault
                '        Bit 1: Post Clear Fault
                '        Bit 2: Post Special Initialization Fault
                '        Bit 3: Post Initialization and programming interface initial marking.
                '        Bit 4: Post User Segment Initialization
                IData(4) = CByte(OrigPassmarksValue And &HDF)
            Else
                'or double byte word numbers (NumByesToWrite = 2) which require some other bitwise action.
                Dim tmpWord As UShort
                ' A two-byte mark keeps only bit 0 of the original value, and the high byte is
                ' always 0.
                tmpWord = CUShort(OrigPassmarksValue And 1) 'true marking bit is initialized to 1
                IData(4) = CByte(tmpWord And &HFF)
                IData(5) = CByte(CUShort(tmpWord >> 8) And &HFF)
            End If

            lngIdatalength = Protocol_X13.ResponseMessageLength(Command)
            If Not SendX13Command(Command, IData, NumBytesToWrite + 4, lngIdatalength, TimeOut, Nothing) Then
                If Retry = 2 Then LogErrorMessage(ComErr.write_firmware_failure)
                ErrorMessage = "Write Data Flash Failure" : GoTo NextRetry
            End If

            'Check response message and validate everything
            BytesRead = Me.BytesRead
            Response = RcvBuf
            If BytesRead <> lngIdatalength Or _
               Response(0) <> Command Then
                'Didn't get correct number of bytes, or PI did not respond with the expected response to the cmd.
                If Retry = 2 Then LogErrorMessage(ComErr.write_firmware_failure)
                ErrorMessage = "Write Data Flash Failure"
                GoTo NextRetry
            Else

                'Check for confirmation that the flash write completed.
                temp = 10
                BytesRead = 0
                Do Until temp = 0 Or BytesRead = 8
                    CharsRead = objPort.Read(ReplyPart, 8 - BytesRead, 0)
                    Array.Copy(ReplyPart, 0, RcvBuf, BytesRead, CharsRead)
                    BytesRead = CShort(BytesRead + CharsRead)
                    temp = CShort(temp - 1)
                Loop

                ' Fewer than 4 bytes are too short for the checksum check below, so the attempt is
                ' retried.
                If BytesRead < 4 Then
                    If Retry = 2 Then
                        LogErrorMessage(ComErr.write_firmware_failure)
                        Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Write_Complete_Failure:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.None)
                    End If
                    ErrorMessage = "Write Data Flash Failure"
                    GoTo NextRetry
                End If
                Protocol_X13.Checksum(RcvBuf, BytesRead - 3, CsumHi, CsumLo)
                If RcvBuf(BytesRead - 1) <> CsumLo Or _
                   RcvBuf(BytesRead - 2) <> CsumHi _
                Then
                    If Retry = 2 Then
                        LogErrorMessage(ComErr.write_firmware_failure)
                        Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Write_Complete: (Checksum Error):", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.None)
                    End If
                    ErrorMessage = "Write Data Flash Failure"
                    GoTo NextRetry
                ElseIf BytesRead <> 8 Or Response(0) <> Command Then
                    If Retry = 2 Then
                        LogErrorMessage(ComErr.write_firmware_failure)
                        Log(ComPortLogControl.ComPortLogControl.LogClass.Failure_High, "Write_Complete_Failure:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.None)
                    End If
                    ErrorMessage = "Write Data Flash Failure"
                Else
                    'Command completed
                    Log(ComPortLogControl.ComPortLogControl.LogClass.Success_Low, "Write_Completed_Success:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.None)
                    ' Flash mode is exited with False, independent of ExitTestMode. Test mode is
                    ' exited separately after it.
                    If ExitFlashMode Then ExitDataFlashMode(False)
                    If ExitTestMode Then ExitX13TestMode()
                    Return True
                End If
            End If
NextRetry:
        Next

ExitWithError:
        If ErrorMessage <> "" Then LogFalse(ErrorMessage)
        Return False
    End Function

    ''' <summary>
    ''' This needs only the connection and passthrough mode, not X13 test mode. It returns whatever
    ''' SendPacket reports.
    ''' </summary>
    Public Function SendCommand(ByVal cmd As ZALVOLOR.MacroObjects.Command, _
                                ByVal protocols As ZALVOLOR.MacroObjects.MacroCollection) As Boolean

        Dim Response(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        'send packet
        Return SendPacket(cmd, protocols)

    End Function

#End Region

End Class
