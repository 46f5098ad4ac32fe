' Frames and sends commands over the serial port in four message formats (Protocol_V1,
' Protocol_V2, ClimateTalk and X13), checks the replies, and runs the X13 test-mode and
' data-flash-mode handshakes and the memory reads built on them. The public command builders
' assemble a byte frame ending in a checksum pair and pass it to a private packet sender. The
' sender checks the connection, enters passthrough mode if needed, clears the receive buffer and
' writes; except for V2, it then reads the reply into the shared RcvBuf and BytesRead and checks
' it. comState is WaitForReply during each exchange that passes the guards and is reset to
' ReadyToSend afterwards. Memory access follows a fixed order: connection, then passthrough mode,
' then X13 test mode, then the data-flash or read command, with X13TestModeActive and
' DataFlashModeActive recording which modes are believed active.
Imports System.Threading
Imports ECM_Toolbox_Exception_Lib
Imports ECM_Logger
Imports System.Reflection
Imports ComPortLogControl

Partial Public Class CommManager

   ' module-level FIELD VARIABLES:


   ' Protocol_V1 Packet Handling
   Private Function SendV1Packet(ByVal cmd As Protocol_V1.t_commands, ByVal msg() As Byte, Optional ByVal ValidateChecksum As Boolean = True, Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      ' Sends a framed V1 message and judges the reply. It is True only when the reply passes the
      ' length check and is either an ACK of at most two bytes or a longer reply that does not
      ' start with 38 and passes the checksum test when ValidateChecksum is set. The three guards
      ' return LogFalse's result before comState changes.
      If Not Connected Then
         Return LogFalse("Motor Programming Module Not Connected.")
      End If

      If comState = cState.NotActive Then
         Return LogFalse("COM Port Not Activated")
      End If

      If objPort.IsOpen = False Then
         Return LogFalse("COM Port Not Open to send message.")
      End If

      comState = cState.WaitForReply 'waiting for reply

      'enter passthrough mode, if not done so already
      If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

      ClearReceiveBuffer()
      'now write the message

      BytesWritten = objPort.Write(msg, msg.Length)
      ' The fixed c_message_responsetime pause gives the device time to answer before ReadResponse
      ' fills RcvBuf and returns the byte count.
      Thread.Sleep(c_message_responsetime)

      BytesRead = ReadResponse() 'read the response
      Dim bValid As Boolean = True

      If Protocol_V1.CheckMessageLength(RcvBuf, BytesRead) Then
         ' Replies longer than two bytes carry data: a first byte of 38 is logged as an error
         ' response, and any other first byte is checked by checksum when ValidateChecksum is set.
         If BytesRead > 2 Then  ' Non Acknowledge Responses have length > 1
            If RcvBuf(0) = 38 Then
               If m_log IsNot Nothing Then
                  m_log.Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Error response" + vbCrLf, ComPortLogControl.ComPortLogControl.CommandType.Other)
               End If
               bValid = False
            ElseIf ValidateChecksum Then
               'Get Message Checksum and Validate
               Dim checkSum_h As Byte
               Dim checkSum_l As Byte
               ' The reply layout matches SendV1Command: checksum high at BytesRead-3, low at
               ' BytesRead-2, terminator last, so the summed range ends at index BytesRead-4. For
               ' a 10-byte reply, indexes up to 6 are summed and compared with indexes 7 and 8.
               Protocol_V1.Checksum(RcvBuf, BytesRead - 4, checkSum_h, checkSum_l)
               If RcvBuf(BytesRead - 2) <> checkSum_l Or RcvBuf(BytesRead - 3) <> checkSum_h Then
                  If m_log IsNot Nothing Then
                     m_log.Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Checksum Error on Received Data" + vbCrLf, ComPortLogControl.ComPortLogControl.CommandType.Other)
                  End If
                  bValid = False
               End If
            End If
         ElseIf RcvBuf(0) = Protocol_V1.ACK Then
            ' OK Response received (Eeprom Program commands)
         Else
            ' A reply of two bytes or fewer that is not ACK is rejected, and it is logged with the
            ' same text as a checksum failure.
            If m_log IsNot Nothing Then
               m_log.Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Checksum Error on Received Data" + vbCrLf, ComPortLogControl.ComPortLogControl.CommandType.Other)
            End If
            bValid = False
         End If

      Else
         ' Ack Response or Response with Variable Data Length
         bValid = False
         ' Replies that fail Protocol_V1.CheckMessageLength are rejected and logged with their raw
         ' bytes.
         Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Unexpected Response:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.Other)
      End If

      comState = cState.ReadyToSend ' ready to send again

      Return bValid  'return the result to the calling function
   End Function

   ''' <summary>
   ''' Logs and writes a V2 frame but reads no reply. Once the guards pass, it returns True as soon
   ''' as the write is done, and no reply bytes are placed in RcvBuf.
   ''' </summary>
   Private Function SendV2Packet(ByVal cmd As Protocol_V2.t_commands, ByVal msg() As Byte, Optional ByVal ValidateChecksum As Boolean = True, Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      If Not Connected Then
         Return LogFalse("Motor Programming Module Not Connected.")
      End If

      If comState = cState.NotActive Then
         Return LogFalse("COM Port Not Activated")
      End If

      If objPort.IsOpen = False Then
         Return LogFalse("COM Port Not Open to send message.")
      End If

      Log(ComPortLogControl.ComPortLogControl.LogClass.Send, Protocol_V2.CommandAsString(cmd), msg, msg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)

      comState = cState.WaitForReply 'waiting for reply

      'enter passthrough mode, if not done so already
      If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

      ClearReceiveBuffer()
      'now write the message

      BytesWritten = objPort.Write(msg, msg.Length)

      Dim bValid As Boolean = True
      comState = cState.ReadyToSend ' ready to send again

      Return bValid  'return the result to the calling function
   End Function

   ''' <summary>
   ''' Works like SendV1Packet but reads with CT_ReadResponse, and every reply that passes the
   ''' length check is validated by checksum; there is no ACK case and no error-byte case.
   ''' </summary>
   Private Function SendClimateTalkPacket(ByVal cmd As Protocol_ClimateTalk.t_commands, ByVal msg() As Byte, Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      If Not Connected Then
         Return LogFalse("Motor Programming Module Not Connected.")
      End If

      If comState = cState.NotActive Then
         Return LogFalse("COM Port Not Activated")
      End If

      If objPort.IsOpen = False Then
         Return LogFalse("COM Port Not Open to send message.")
      End If

      comState = cState.WaitForReply 'waiting for reply

      'enter passthrough mode, if not done so already
      If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

      ClearReceiveBuffer()
      'now write the message
      BytesWritten = objPort.Write(msg, msg.Length)
      Thread.Sleep(c_message_responsetime)
      BytesRead = CT_ReadResponse() 'read the response
      Dim bValid As Boolean = True

      If Protocol_ClimateTalk.CheckMessageLength(RcvBuf, BytesRead) Then
         'Get Message Checksum and Validate

         Dim checkSum_h As Byte
         Dim checkSum_l As Byte

         ' ClimateTalk replies end with the checksum pair and have no terminator: high at
         ' BytesRead-2, low at BytesRead-1, summing indexes up to BytesRead-3. For an 11-byte
         ' reply, indexes 0 to 8 are summed and compared with 9 and 10.
         Protocol_ClimateTalk.Checksum(RcvBuf, BytesRead - 3, checkSum_h, checkSum_l)

         If RcvBuf(BytesRead - 1) <> checkSum_l Or RcvBuf(BytesRead - 2) <> checkSum_h Then
            If m_log IsNot Nothing Then
               m_log.Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Checksum Error on Received Data" + vbCrLf, ComPortLogControl.ComPortLogControl.CommandType.Other)
            End If
            bValid = False
         End If

      Else
         ' Ack Response or Response with Variable Data Length
         bValid = False
         Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Unexpected Response:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.Other)
      End If

      comState = cState.ReadyToSend ' ready to send again

      Return bValid  'return the result to the calling function
   End Function

   ''' <summary>
   ''' Reads an X13 reply through the parameterless ReadX13Response and returns a copy of exactly
   ''' BytesRead bytes. A reply with a bad checksum or a failed length check is still returned after
   ''' logging. Only a well-formed reply whose first byte is neither the sent command byte nor
   ''' Protocol_X13.ExceptionResponse is replaced by an empty array.
   ''' </summary>
   Private Function ReadX13Response(ByVal cmdMsg As Byte()) As Byte()
      Dim RespMsg() As Byte = {}
      Dim ChkSum_h, ChkSum_l As Byte

      BytesRead = ReadX13Response()
      ' With BytesRead of 0 the bounds 0 To -1 give an empty array, so the length check then sees
      ' a zero-length message.
      ReDim RespMsg(0 To BytesRead - 1) 'holds the response message
      Array.Copy(RcvBuf, RespMsg, RespMsg.Length)
      If Protocol_X13.CheckMessageLength(RespMsg, RespMsg.Length) Then
         Protocol_X13.Checksum(RespMsg, RespMsg.Length - 3, ChkSum_h, ChkSum_l)
         If RespMsg(RespMsg.Length - 1) <> ChkSum_l Or RespMsg(RespMsg.Length - 2) <> ChkSum_h Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response (w/Chksum error):", RespMsg, RespMsg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)
         Else
            If RespMsg(0) = cmdMsg(0) OrElse RespMsg(0) = Protocol_X13.ExceptionResponse Then
               Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response:", RespMsg, RespMsg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)
            Else
               Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Unexpected Response Rcvd:", RespMsg, RespMsg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)
               RespMsg = {}
            End If
         End If
      Else
         Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Unexpected Response Rcvd:", RespMsg, RespMsg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)
      End If
      Return RespMsg
   End Function

   ''' <summary>
   ''' Sends a prebuilt X13 frame and returns the bytes that arrive, with no checksum or echo check.
   ''' It returns Nothing if a guard fails and an empty array if nothing is read. A rcvDelay of -1
   ''' asks for a delay computed from the expected reply size.
   ''' </summary>
   Private Function SendX13Packet(ByVal cmdMsg() As Byte, Optional ByVal rcvDelay As Int32 = -1) As Byte()
      If Not Connected Then
         LogFalse("Motor Programming Module Not Connected.")
         Return Nothing
      End If

      If comState = cState.NotActive Then
         LogFalse("COM Port Not Activated")
         Return Nothing
      End If

      If objPort.IsOpen = False Then
         LogFalse("COM Port Not Open to send message.")
         Return Nothing
      End If

      Log(ComPortLogControl.ComPortLogControl.LogClass.Send, Protocol_X13.CommandAsString(cmdMsg(0)), cmdMsg, cmdMsg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)

      comState = cState.WaitForReply

      If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True) 'enter passthrough mode, if not done so already

      BytesRead = 0
      ClearReceiveBuffer()
      BytesWritten = objPort.Write(cmdMsg, cmdMsg.Length)

      ' Fixed delay based on number of bytes returned from the MPC
      Dim bytesReturned As Int32 = Protocol_X13.ResponseMessageLength(cmdMsg(0))
      If rcvDelay = -1 Then
         rcvDelay = c_transmit_timeout
         ' Replies of 50 bytes or fewer keep c_transmit_timeout. Longer ones get 1000/450 ms per
         ' byte; for 90 expected bytes, 1000 * 90 / 450 = 200 ms.
         If bytesReturned > 50 Then
            rcvDelay = CShort((1000 * bytesReturned) / 450)  ' Allow 80% of baud rate (20% overhead.)
         End If
      End If

      ' GetReply turns a read exception into a count of 0, so on that path the method returns an
      ' empty array instead of throwing.
      BytesRead = GetReply(RcvBuf, bytesReturned, rcvDelay)
      Dim RespMsg(0 To BytesRead - 1) As Byte
      Array.Copy(RcvBuf, RespMsg, BytesRead)
      Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response:", RespMsg, RespMsg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)

      comState = cState.ReadyToSend ' ready to send again

      Return RespMsg
   End Function

   ''' <summary>
   ''' Sends an X13 frame and reads up to szResponse bytes into RcvBuf, waiting up to rcvDelay. It
   ''' is True only when the length check passes and the last two bytes match the checksum. The
   ''' reply stays in RcvBuf and its length in BytesRead, and ExitDataFlashMode, EnterDataFlashMode
   ''' and the memory reads inspect them after this returns.
   ''' </summary>
   Private Function SendX13Packet(ByVal cmd As Protocol_X13.t_commands, ByVal msg() As Byte, ByVal szResponse As Int16, ByVal rcvDelay As Int16, Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      Dim CheckSum_h, CheckSum_l As Byte
      Dim bValid As Boolean = False

      If Not Connected Then
         Return LogFalse("Motor Programming Module Not Connected.")
      End If

      If comState = cState.NotActive Then
         Return LogFalse("COM Port Not Activated")
      End If

      If objPort.IsOpen = False Then
         Return LogFalse("COM Port Not Open to send message.")
      End If

      Log(ComPortLogControl.ComPortLogControl.LogClass.Send, Protocol_X13.CommandAsString(cmd), msg, msg.Length, ComPortLogControl.ComPortLogControl.CommandType.Other)

      comState = cState.WaitForReply

      If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True) 'enter passthrough mode, if not done so already

      ClearReceiveBuffer()
      BytesWritten = objPort.Write(msg, msg.Length)

      ' objPort.Read is called directly, not through GetReply, so a read exception propagates to
      ' the caller instead of becoming a zero count.
      BytesRead = objPort.Read(RcvBuf, szResponse, rcvDelay)

      If Protocol_X13.CheckMessageLength(RcvBuf, BytesRead) Then
         ' X13 replies have no terminator, so the checksum pair is the last two bytes and the
         ' summed range ends at BytesRead-3.
         Protocol_X13.Checksum(RcvBuf, BytesRead - 3, CheckSum_h, CheckSum_l)
         If RcvBuf(BytesRead - 1) <> CheckSum_l Or RcvBuf(BytesRead - 2) <> CheckSum_h Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response (w/Chksum error):", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.Other)
            bValid = False
         Else
            Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.Other)
            bValid = True
         End If
      Else
         bValid = False
         Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Unexpected Response Rcvd:", RcvBuf, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.Other)
      End If

      comState = cState.ReadyToSend ' ready to send again

      Return bValid
   End Function

   ' Protocol_V1 Commands
   Public Function SendV1Command(ByVal command As Protocol_V1.t_commands, ByVal commandData() As Byte, _
                                    ByVal sz As Int32, Optional ByVal ValidateChecksum As Boolean = True, _
                                    Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      ' Builds a V1 frame of sz+7 bytes: CMD marker, total length, protocol version, command, sz
      ' bytes from commandData, checksum high and low, and a carriage return. commandData must
      ' hold at least sz bytes. For sz = 2 the frame is 9 bytes: data at 4 and 5, checksum over
      ' indexes up to 5 stored at 6 and 7, CR at 8.
      Dim bsum As Int32

      Dim msg_buffer(0 To sz + 6) As Byte

      msg_buffer(0) = Protocol_V1.CMD
      msg_buffer(1) = sz + 7
      msg_buffer(2) = Protocol_V1.ProtocolVersion
      msg_buffer(3) = command

      ' bsum tracks the next free index and ends at 4 + sz, where the checksum pair is written.
      bsum = 4
      For i As Int32 = 0 To sz - 1
         msg_buffer(i + 4) = commandData(i)
         bsum = bsum + 1
      Next i

      'Get Message Checksum
      Protocol_V1.Checksum(msg_buffer, sz + 3, msg_buffer(bsum), msg_buffer(bsum + 1))
      msg_buffer(bsum + 2) = 13     'add the terminating CarriageReturn

      'send the message
      If expectedResponses Is Nothing Then
         Return SendV1Packet(command, msg_buffer, ValidateChecksum, Nothing)
      Else
         Return SendV1Packet(command, msg_buffer, ValidateChecksum, expectedResponses)
      End If

   End Function

   Public Function SendV2Command(ByVal device_code As Protocol_V2.t_device_codes, ByVal device_Addr As Byte, ByVal command As Protocol_V2.t_commands, ByVal commandData() As Byte, _
                                    ByVal sz As Int32, Optional ByVal ValidateChecksum As Boolean = True, _
                                    Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      ' Builds a V2 frame of sz+8 bytes: preamble from the device code and message category, total
      ' length, protocol version, device address, command, data, checksum pair and carriage
      ' return. For sz = 3 the frame is 11 bytes: data at 5 to 7, checksum over indexes up to 7
      ' stored at 8 and 9, CR at 10.
      Dim bsum As Int32

      Dim msg_buffer(0 To sz + 7) As Byte

      msg_buffer(0) = Protocol_V2.Preamble(device_code, Protocol_V2.t_message_category.CM)
      msg_buffer(1) = sz + 8
      msg_buffer(2) = Protocol_V2.ProtocolVersion
      msg_buffer(3) = device_Addr
      msg_buffer(4) = command

      bsum = 5

      For i As Int32 = 0 To sz - 1
         msg_buffer(i + 5) = commandData(i)
         bsum = bsum + 1
      Next i

      'Get Message Checksum
      Protocol_V2.Checksum(msg_buffer, sz + 4, msg_buffer(bsum), msg_buffer(bsum + 1))
      msg_buffer(bsum + 2) = 13     'add the terminating CarriageReturn

      'send the message
      If expectedResponses Is Nothing Then
         Return SendV2Packet(command, msg_buffer, ValidateChecksum, Nothing)
      Else
         Return SendV2Packet(command, msg_buffer, ValidateChecksum, expectedResponses)
      End If

   End Function

   Public Function SendClimateTalkCommand(ByVal command As Protocol_ClimateTalk.t_commands, ByVal BuffLen As Integer, ByVal BuffData() As Byte, Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      ' The frame size comes from Protocol_ClimateTalk.SendMessageLength(command), not from
      ' BuffLen. The frame holds a header, the payload ID, BuffLen data bytes and a checksum pair
      ' with no terminator, so BuffLen must fill it exactly. That means length - 8 for a 9-byte
      ' frame and length - 9 otherwise; a larger BuffLen runs past the array.
      Dim CheckSumRL As Integer
      Dim i As Integer

      Dim CTMessage(0 To Protocol_ClimateTalk.SendMessageLength(command) - 1) As Byte

      CTMessage(0) = &HA ' DLE Control Character
      CTMessage(1) = Protocol_ClimateTalk.Message_Type(command) ' Send Message Request/Response  (Binary is 05 / Text is 06)
      CTMessage(2) = 0 '4 bits Field Length
      CTMessage(3) = Protocol_ClimateTalk.SendMessageLength(command) - 6 ' 1 bits Message Byte Length
      CTMessage(4) = Protocol_ClimateTalk.Payload_Message_Type(command)
      'Extended Message Length
      If Protocol_ClimateTalk.SendMessageLength(command) = 9 Then
         CheckSumRL = 5
      Else
         CTMessage(5) = 0 ' 1 bits Extended Message Byte Length
         CheckSumRL = 6
      End If

      ' CheckSumRL moves forward as bytes are written and ends at the index of the checksum high
      ' byte. For a 9-byte frame with BuffLen 1: ID at 5, data at 6, checksum over indexes up to 6
      ' stored at 7 and 8.
      CTMessage(CheckSumRL) = Protocol_ClimateTalk.Payload_ID(command) ' 1 bits CT API (application ) ID
      CheckSumRL = CheckSumRL + 1
      For i = 0 To BuffLen - 1
         CTMessage(CheckSumRL) = BuffData(i)
         CheckSumRL = CheckSumRL + 1
      Next

      Call Protocol_ClimateTalk.Checksum(CTMessage, CheckSumRL - 1, CTMessage(CheckSumRL), CTMessage(CheckSumRL + 1))

      'send the message
      If expectedResponses Is Nothing Then
         Return SendClimateTalkPacket(command, CTMessage, Nothing)
      Else
         Return SendClimateTalkPacket(command, CTMessage, expectedResponses)
      End If

   End Function

   ' Protocol_X13 Packet Handling
   Public Function BuildX13Message(ByVal command As Protocol_X13.t_commands, ByVal commandData() As Byte) As Byte()
      ' Builds an X13 frame of data length + 4 bytes: command byte, length byte, the data and a
      ' checksum pair, with no terminator. A commandData of Nothing gives a 4-byte frame. With 4
      ' data bytes the frame is 8 bytes, with the checksum over indexes up to 5 stored at 6 and 7.
      Dim count As Int32 = 0   ' Command Data Length
      Dim i As Int32
      Dim bcount As Int32

      If commandData IsNot Nothing Then
         count = commandData.Length
      End If

      Dim msg_buffer(0 To count + 3) As Byte
      msg_buffer(0) = command ' command character
      ' The two flash-write commands always carry 8 in the length byte, whatever the data size;
      ' every other command carries the real frame length.
      If command = Protocol_X13.t_commands.Write_Flash_Memory OrElse command = Protocol_X13.t_commands.Write_Secondary_Flash_Memory Then
         msg_buffer(1) = 8
      Else
         msg_buffer(1) = count + 4
      End If

      bcount = 2
      For i = 0 To count - 1
         msg_buffer(i + 2) = commandData(i)
         bcount = bcount + 1
      Next i

      Protocol_X13.Checksum(msg_buffer, count + 1, msg_buffer(bcount), msg_buffer(bcount + 1))

      Return msg_buffer
   End Function

   Public Function SendX13Command(ByVal command As Protocol_X13.t_commands, ByVal commandData() As Byte) As Byte()
      ' Returns the raw reply bytes from the array-returning SendX13Packet, or Nothing if one of
      ' its guards fails.
      Dim msg_buffer() As Byte = BuildX13Message(command, commandData)
      Return SendX13Packet(msg_buffer)
   End Function

   Public Function SendX13Command(ByVal command As Protocol_X13.t_commands, ByVal commandData() As Byte, ByVal sz As Int16, ByVal szResponse As Int16, ByVal rcvDelay As Int16, Optional ByVal expectedResponses As ZALVOLOR.MacroObjects.Command() = Nothing) As Boolean
      ' The frame is built from commandData alone. The result is the Boolean SendX13Packet result,
      ' and on True the validated reply is in RcvBuf with its length in BytesRead.
      Dim bValid As Boolean

      Dim msg_buffer() As Byte = BuildX13Message(command, commandData)

      If expectedResponses Is Nothing Then
         bValid = SendX13Packet(command, msg_buffer, szResponse, rcvDelay, Nothing)
      Else
         bValid = SendX13Packet(command, msg_buffer, szResponse, rcvDelay, expectedResponses)
      End If

      Return bValid
   End Function

   Public Function GetReply(ByRef reply() As Byte, ByVal sz As Int16, Optional ByVal timeout As Int32 = 0) As Int16
      ' Reads up to sz bytes into reply within timeout and also stores the count in the shared
      ' BytesRead; any exception from the read is swallowed and reported as 0 bytes.
      Try
         BytesRead = objPort.Read(reply, sz, timeout)
      Catch ex As Exception
         BytesRead = 0
      End Try

      Return BytesRead
   End Function

   Public Sub ExitX13TestMode()
      ' Sends the 4-byte X13 exit frame only when connected, in passthrough mode and flagged as in
      ' test mode. The reply is logged but not checked, and the flag is cleared once an exchange
      ' finishes without an exception, which ends the loop after one pass. Only exceptions cause
      ' another try, up to three in all. On the third failure a CommException is thrown if
      ' FirstErrorMessage is empty; otherwise the method returns with X13TestModeActive still
      ' True.
      Dim bRetries As Int16 = 0
      Dim Msg(0 To 3) As Byte
      Dim RespMsg(0 To 3) As Byte

      ReDim RespMsg(0 To 3)

      If Not Connected Then Exit Sub
      If Not PIPassthroughModeActive Then Exit Sub
      If Not X13TestModeActive Then Exit Sub     'should already be exited?

      Do While bRetries < 3 And X13TestModeActive
         'now exit test mode
         Try
            Msg(0) = CByte(Asc("X")) ' command character
            Msg(1) = &H4
            ' The summed range ends at index 1 and covers the command and length bytes; the pair
            ' goes at 2 and 3.
            Call Protocol_X13.Checksum(Msg, 1, Msg(2), Msg(3))
            ClearReceiveBuffer()

            Log(ComPortLogControl.ComPortLogControl.LogClass.Send, "Exit_X13_Test_Mode:", Msg, 4, ComPortLogControl.ComPortLogControl.CommandType.Other)
            BytesWritten = objPort.Write(Msg, 4)
            BytesRead = objPort.Read(RespMsg, 4, 400)
            Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response:", RespMsg, BytesRead, ComPortLogControl.ComPortLogControl.CommandType.Other)
            System.Threading.Thread.Sleep(750) 'delay 750ms
            X13TestModeActive = False
         Catch ex As Exception
            If bRetries = 2 AndAlso FirstErrorMessage = "" Then
               Throw New CommException("Exception Exiting Test Mode", ex)
            End If
         End Try
         bRetries = CShort(bRetries + 1)
      Loop
      RespMsg = Nothing
      Msg = Nothing
      bRetries = 0
   End Sub

   Public Function EnterX13TestMode(Optional ByVal forceEnter As Boolean = False) As Boolean
      ' Returns True at once when already flagged as in test mode, unless forceEnter is set.
      ' Otherwise it leaves data-flash mode and makes up to six attempts, each a 10-byte frame
      ' with a checksum over indexes up to 6 and a closing carriage return. An acceptance reply or
      ' an already-in-test-mode reply sets the flag, stops the motor and clears the error message.
      Dim replyLength As Int16
      Dim retMsg(0 To 9) As Byte
      Dim bRetries As Int16 = 0

      If Not forceEnter AndAlso X13TestModeActive Then
         Return True 'already in test mode
      End If

      If Not Connected Then
         Return LogFalse("Connection failed entering Test Mode")
      End If
      If DataFlashModeActive Then
         ' Passing False keeps ExitDataFlashMode from also sending the test-mode exit.
         ExitDataFlashMode(False)
      End If

      Do While bRetries < 6
         ' bRetries Mod 2 is non-zero on odd attempts, which VB treats as True: attempts 0, 2 and
         ' 4 send q, and attempts 1, 3 and 5 send a.
         If bRetries Mod 2 Then
            retMsg(0) = Asc("a")
         Else
            retMsg(0) = Asc("q")
         End If
         retMsg(1) = &HA
         retMsg(2) = &H2
         retMsg(3) = &H0
         retMsg(4) = &HA1
         retMsg(5) = &H53   'S
         retMsg(6) = &HB8
         Call Protocol_X13.Checksum(retMsg, 6, retMsg(7), retMsg(8))
         retMsg(9) = &HD
         ClearReceiveBuffer()

         If bRetries <> 0 Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Send, "Retrying to Enter Test Mode:", retMsg, 10, ComPortLogControl.ComPortLogControl.CommandType.Other)
         Else
            Log(ComPortLogControl.ComPortLogControl.LogClass.Send, "Enter Test Mode:", retMsg, 10, ComPortLogControl.ComPortLogControl.CommandType.Other)
         End If

         BytesWritten = objPort.Write(retMsg, 10)
         ' GetReply waits up to 400 ms for 8 bytes and returns 0 if the read throws.
         replyLength = GetReply(RcvBuf, 8, 400)

         Log(ComPortLogControl.ComPortLogControl.LogClass.Exception, "Response:", RcvBuf, replyLength, ComPortLogControl.ComPortLogControl.CommandType.Other)
         ' And does not short-circuit, so every byte test runs even when fewer than 8 bytes
         ' arrived; index 3 and the bytes after index 4 are not checked.
         If replyLength = 8 And (RcvBuf(0) And SW_KEYCONST_L) = 4 And RcvBuf(1) = &H8 And RcvBuf(2) = &H2 And RcvBuf(4) = &HA1 Then
            'Recieved expected response (8 characters starting with 0x04 (or 0x34 or 0x74 or 0xB4) 0x08 0x02 ... 0xA1 ...
            X13TestModeActive = True
            StopMotor(False)
            ClearErrorMessage()
            Return True
         ElseIf (RcvBuf(0)) = &H21 And (RcvBuf(1)) = &H5 And (RcvBuf(2)) = &H3F And (RcvBuf(3)) = &HED And (RcvBuf(4)) = &HAC Then
            'could not enter into test mode because its already in test mode
            Log(ComPortLogControl.ComPortLogControl.LogClass.Debug, "Already in Test Mode", RcvBuf, 0, ComPortLogControl.ComPortLogControl.CommandType.Other)
            X13TestModeActive = True
            StopMotor(False)
            ClearErrorMessage()
            Return True
         Else
            ' ExitX13TestMode returns at once unless the flag is True, so the flag is set briefly
            ' to make it send the exit frame and is cleared before the next attempt. A
            ' CommException from ExitX13TestMode passes out of this method.
            X13TestModeActive = True
            LogErrorMessage(ComErr.enter_test_mode_failure)
            ExitX13TestMode()
            X13TestModeActive = False
            bRetries = CShort(bRetries + 1)
         End If
      Loop

      LogErrorMessage(ComErr.enter_test_mode_failure)
      ' After six failures bRetries is 6, and the log message reports that count.
      Return LogFalse("Failed to Enter Test Mode after " & bRetries & " attempts.")
   End Function

   Public Sub ExitDataFlashMode(ByVal ExitTestMode As Boolean)
      ' Clears DataFlashModeActive before trying, so the flag is False afterwards even if every
      ' attempt fails. It makes up to three attempts with the exit command and no data. Success
      ' needs a valid reply of exactly the expected length whose first byte echoes the command.
      ' Failures are logged only on the last attempt, and on success ExitTestMode decides whether
      ' ExitX13TestMode follows.
      Dim bRetries As Int16 = 0
      Dim RetryLimit As Int16 = 3
      Dim msgData() As Byte = Nothing
      Dim RespMsg(0 To 1024) As Byte
      Dim ReadTimeout As Int16 = c_transmit_timeout
      Dim replyLength As Int16
      Dim resp_len As Int16
      Dim ExitDataFlashCommand As Protocol_X13.t_commands

      ExitDataFlashCommand = Protocol_X13.t_commands.Exit_Data_Flash_Memory_Mode

      If Not DataFlashModeActive Then Exit Sub

      DataFlashModeActive = False

      Do While bRetries < RetryLimit
         resp_len = Protocol_X13.ResponseMessageLength(ExitDataFlashCommand)
         If Not SendX13Command(ExitDataFlashCommand, msgData, 0, resp_len, ReadTimeout) Then
            If bRetries = 2 Then
               LogErrorMessage(ComErr.exit_data_flash_failure)
               LogFalse("Exit Data Flash Mode Failure - Attempt " & bRetries & " of " & RetryLimit)
            End If
         Else
            replyLength = CShort(BytesRead)
            ' RespMsg now refers to the shared RcvBuf itself, which holds the reply SendX13Packet
            ' just read.
            RespMsg = RcvBuf
            If replyLength <> resp_len Or RespMsg(0) <> CType(ExitDataFlashCommand, Byte) Then
               If bRetries = 2 Then
                  LogErrorMessage(ComErr.exit_data_flash_failure)
                  LogFalse("Exit Data Flash Mode Failure - Attempt " & bRetries & " of " & RetryLimit)
               End If
            Else
               If ExitTestMode Then
                  Call ExitX13TestMode()
               End If
               Exit Do
            End If
         End If
         bRetries = CShort(bRetries + 1)
      Loop
   End Sub

   Public Function EnterDataFlashMode() As Boolean
      ' Goes through the chain of connecting, passthrough mode and X13 test mode as needed, then
      ' makes up to three attempts with Enter_vEE_Erase_Write_Mode and two data bytes.
      ' DataFlashModeActive is cleared first and set only after a reply of the expected length
      ' echoes the command. If any stage of the chain fails, no attempt is made, errorfilter stays
      ' empty and False is returned without the final LogFalse.
      Dim bRetries As Int16
      Dim retMsg() As Byte
      Dim retData() As Byte
      Dim errorfilter As String

      bRetries = 0
      errorfilter = ""
      DataFlashModeActive = False

      ReDim retMsg(0 To 1)
      ReDim retData(0 To 1024)

      Dim resp_len As Int16
      Dim ReadTimeout As Short = c_transmit_timeout
      Dim replyLength As Int16
      Dim EnterDataFlashCommand As Protocol_X13.t_commands

      EnterDataFlashCommand = Protocol_X13.t_commands.Enter_vEE_Erase_Write_Mode

      ' Each stage re-checks its flag after trying to enter it, so a failed connect, passthrough
      ' entry or test-mode entry skips the stages after it.
      If Not Connected Then ConnectToPI(True, False)

      If Connected Then
         If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

         If PIPassthroughModeActive Then
            If Not X13TestModeActive Then EnterX13TestMode()

            If X13TestModeActive Then
               'now enter into Data Flash Memory mode
               Do While bRetries < 3
                  retMsg(0) = &HB9 '- Start Address in X-13 Program Memory
                  retMsg(1) = &HA  '- Disable new Flash programming Security 
                  resp_len = Protocol_X13.ResponseMessageLength(EnterDataFlashCommand)

                  If Not SendX13Command(EnterDataFlashCommand, retMsg, 2, resp_len, ReadTimeout) Then
                     If bRetries = 2 Then LogErrorMessage(ComErr.enter_data_flash_failure)
                     errorfilter = "Enter Data Flash Mode Failure"
                  Else
                     ' The reply check reads BytesRead and RcvBuf, which SendX13Packet left there.
                     replyLength = CShort(BytesRead)
                     retData = RcvBuf
                     If replyLength <> resp_len Or retData(0) <> CType(EnterDataFlashCommand, Byte) Then
                        If bRetries = 2 Then
                           LogErrorMessage(ComErr.enter_data_flash_failure)
                        End If
                        errorfilter = "Enter Data Flash Mode Failure"
                     Else
                        DataFlashModeActive = True
                        Return True
                     End If
                  End If

                  'Responses have a fixed time so check our delay
                  Thread.Sleep(1200)
                  ' Each failed attempt has already waited 1200 ms, and the stop-motor command is
                  ' sent again before the next try.
                  StopMotor(False) 'resend the Stop motor command
                  bRetries = CShort(bRetries + 1)
               Loop
            End If
         End If
      End If

      ' Only the text of the last failure is logged, once, after all attempts.
      If errorfilter <> "" Then LogFalse(errorfilter)
      Return False
   End Function

   Public Function ReadSingleByteMem(ByVal StartingOffSetLow As Byte, ByVal StartingOffSetHigh As Byte, ByRef ResultByte As Byte) As Boolean
      ' Reads one data-flash byte at the 16-bit offset given as low and high bytes. It uses the
      ' same connect, passthrough and test-mode chain as EnterDataFlashMode and makes up to three
      ' attempts. It returns True and sets ResultByte only for a reply of the expected length that
      ' echoes the command.
      Dim numBytes As Int16 = 1
      Dim retData(0 To 3) As Byte
      Dim RespData(0 To 9) As Byte
      Dim bRetries As Int16
      Dim resp_len As Int16
      ' The timeout in ms grows with the byte count: 1 * 2.08 + 117 = 119.08, which CShort rounds
      ' to 119.
      Dim tout As Int16 = CShort(numBytes * 2.08 + 117)
      Dim ReadData_command As Protocol_X13.t_commands
      Dim errorfilter As String

      bRetries = 0
      errorfilter = ""
      ClearErrorMessage()

      ReadData_command = Protocol_X13.t_commands.Read_Data_Flash_Memory

      If Not Connected Then ConnectToPI(True, False)

      If Connected Then
         If Not PIPassthroughModeActive Then EnterPIPassthroughMode(False, True)

         If PIPassthroughModeActive Then
            If Not X13TestModeActive Then EnterX13TestMode()

            If X13TestModeActive Then
               Do While bRetries < 3
                  ' The expected reply length is the command's base length plus one data byte.
                  resp_len = CShort(Protocol_X13.ResponseMessageLength(ReadData_command) + numBytes)
                  retData(0) = StartingOffSetLow 'ControlType
                  retData(1) = StartingOffSetHigh
                  ' The request carries offset low, offset high, then the byte count low and high;
                  ' a count of 1 is sent as 1, 0.
                  retData(2) = CByte(numBytes And &HFF)
                  retData(3) = CByte((numBytes >> 8) And &HFF)
                  If Not SendX13Command(ReadData_command, retData, 4, resp_len, tout) Then
                     If bRetries = 2 Then
                        LogErrorMessage(ComErr.read_secondary_user_memory_failure)
                     End If
                     errorfilter = "Read Secondary User Memory Failure."
                  Else
                     Dim replyLength As Int16 = CShort(BytesRead)
                     RespData = RcvBuf
                     ' The data byte is read from reply index 6, the same position
                     ' ReadMultipleByteMem copies from.
                     If replyLength = resp_len And RespData(0) = CType(ReadData_command, Byte) Then
                        'Parse data from returned protocol message
                        ResultByte = RespData(6)
                        Return True
                     Else
                        If bRetries = 2 Then
                           LogErrorMessage(ComErr.read_secondary_user_memory_failure)
                        End If
                        errorfilter = "Read Secondary User Memory Failure."
                     End If
                  End If
                  bRetries = CShort(bRetries + 1)
               Loop
            End If
         End If
      End If

      If errorfilter <> "" Then LogFalse(errorfilter)
      Return False
   End Function

   Public Function ReadMultipleByteMem(ByRef myResults() As Byte, Optional ByVal OffSetLow As Byte = 0, Optional ByVal OffSetHigh As Byte = &H28, Optional ByVal NumBytesToRead As Int16 = 262) As Boolean
      ' Reads NumBytesToRead data-flash bytes into myResults, starting at the offset formed by
      ' OffSetLow and OffSetHigh. It uses the same mode chain and three-attempt loop as
      ' ReadSingleByteMem. myResults is not allocated here and must already hold at least
      ' NumBytesToRead elements.
      Dim bRetries As Int16 = 0
      Dim errorfilter As String = ""
      Dim numBytes As Int16
      Dim ReadData_command As Protocol_X13.t_commands
      Dim ReadSize(0 To 3) As Byte
      Dim RespData(0 To 2100) As Byte
      Dim resp_len As Int16
      Dim Counter As Int16
      Dim StartingOffSetLow As Byte
      Dim StartingOffSetHigh As Byte
      Dim tout As Int16

      ReadData_command = Protocol_X13.t_commands.Read_Data_Flash_Memory
      StartingOffSetLow = OffSetLow
      StartingOffSetHigh = OffSetHigh
      numBytes = NumBytesToRead
      ' The timeout grows by 3 ms per byte over a 117 ms base: the default 262 bytes give 262 * 3
      ' + 117 = 903 ms.
      tout = CShort(numBytes * 3 + 117)
      ClearErrorMessage()

      If Not Connected Then ConnectToPI(True, False)

      If Connected Then
         If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
         If PIPassthroughModeActive Then
            If Not X13TestModeActive Then EnterX13TestMode()

            If X13TestModeActive Then
               Do While bRetries < 3
                  resp_len = CShort(Protocol_X13.ResponseMessageLength(ReadData_command) + numBytes)
                  ReadSize(0) = StartingOffSetLow 'ControlType
                  ReadSize(1) = StartingOffSetHigh
                  ' The count is sent low byte first: 262 is 106 hex, sent as 6 then 1.
                  ReadSize(2) = CByte(numBytes And &HFF)
                  ReadSize(3) = CByte((numBytes >> 8) And &HFF)

                  If Not SendX13Command(ReadData_command, ReadSize, 4, resp_len, tout) Then
                     If bRetries = 2 Then LogErrorMessage(ComErr.read_user_memory_failure)
                     errorfilter = "Read User Memory Failure."
                  Else
                     Dim replyLength As Int16 = CShort(BytesRead)
                     RespData = RcvBuf
                     ' A reply counts only if its length is the base length plus numBytes and its
                     ' first byte echoes the read command.
                     If replyLength = resp_len And RespData(0) = CType(ReadData_command, Byte) Then
                        'Parse data from returned protocol message
                        For Counter = 0 To (numBytes - 1)
                           ' Reply bytes from index 6 onward are copied in order, so myResults(0)
                           ' receives reply index 6 and myResults(numBytes - 1) receives index
                           ' numBytes + 5.
                           myResults(Counter) = RespData(Counter + 6)
                        Next
                        Return True
                     Else
                        If bRetries = 2 Then LogErrorMessage(ComErr.read_user_memory_failure)
                        errorfilter = "Read User Memory Failure."
                     End If
                  End If
                  bRetries = CShort(bRetries + 1)
               Loop
            End If
         End If
      End If

      If errorfilter <> "" Then LogFalse(errorfilter)
      Return False
   End Function

End Class
