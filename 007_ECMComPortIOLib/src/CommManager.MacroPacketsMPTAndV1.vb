Imports System.Threading
Imports SyvaRa
Imports ZALVOLOR.MacroObjects
Imports ECM_Logger

Partial Public Class CommManager
#Region "Definitions"

#End Region

#Region "Variables"

#Region "State Machine"

#End Region

#End Region

    'X13 variables


    ''' <summary>
    ''' Writes cmd, waits, then checks the reply against the response commands named in
    ''' cmd.CommandReponses, taken from the macro that matches cmd.ProtocolVersion. It returns True
    ''' only when one of them matches.
    ''' </summary>
    Private Function SendPacket(ByVal cmd As Command, ByVal protocols As MacroCollection) As Boolean


        'always return a value
        '**************************************************************
        '*  Variables
        '**************************************************************
        Dim buf() As Byte
        Dim protocolMacro As Macro = Nothing
        Dim activeCommand As Command = Nothing

        '*********************************
        '*  Write bytes into port
        '*********************************
        buf = cmd.CmdToByteArray

        ' These checks run before comState changes, so an early return leaves the state as it was.
        If (Connected = False) Then
            Return LogFalse("Motor Programming Module Not Connected.")
        End If

        If comState = cState.NotActive Then
            Return LogFalse("COM Port Not Activated")
        End If

        If (objPort.IsOpen = False) Then
            ' try to open it
            objPort.Open(Convert.ToInt16(PortNo))
            If (objPort.IsOpen = False) Then
                Return LogFalse("COM Port Not Open to send message.")
            End If
        End If

        Log(ComPortLogControl.ComPortLogControl.LogClass.Command, cmd.Name, buf, Convert.ToInt16(buf.Length), ComPortLogControl.ComPortLogControl.CommandType.nonMacro)

        ' ** Set COM State to WaitForReply
        comState = cState.WaitForReply

        'make sure the pi is in passthrough mode
        'this command doesn't work if the command is already in passthrough mode,
        ' so 1, allow single attempt, and 2, ignore return value (sends can still work without).
        If Not PIPassthroughModeActive Then
            ' The result is not checked; the send goes ahead either way.
            EnterPIPassthroughMode(True, True)
        End If

        ' The buffer is cleared before writing so that leftover bytes from an earlier exchange are
        ' not taken as this command's reply.
        ClearReceiveBuffer()
        BytesWritten = objPort.Write(buf, cmd.Length)

        Dim activeMacro As Macro = Nothing

        For Each protocolMacro In protocols
            ' An "airkom" macro also serves commands whose ProtocolVersion is "v2". The first
            ' match wins; with no match, activeCommand stays Nothing and the send is reported as
            ' failed.
            If protocolMacro.Name.ToLower() = cmd.ProtocolVersion.ToLower OrElse
            (protocolMacro.Name.ToLower() = "airkom" And
             cmd.ProtocolVersion.ToLower() = "v2") Then
                activeMacro = protocolMacro
                Exit For
            End If
        Next

        '*********************************
        '*  Wait a little for response message
        '*********************************
        Thread.Sleep(c_message_responsetime)

        ' There is no polling: the single read below happens after the fixed
        ' c_message_responsetime wait.
        BytesRead = 0

        Dim MsgOK As Boolean = False
        Dim MsgInvalid As Boolean = False

        Dim logMsg As String = "Response:"
        For Each cmdResponse As CommandResponse In cmd.CommandReponses
            If activeMacro IsNot Nothing Then
                For Each macroCmd As Command In activeMacro.Commands
                    If macroCmd.CommandMode = Command.CommandModes.Send Or
                        macroCmd.CommandMode = Command.CommandModes.Receive Then

                        If macroCmd.Name.ToLower = cmdResponse.Name.ToLower Then
                            activeCommand = macroCmd

                            ' The port is read only once, sized by the first response whose name
                            ' matches. Every later candidate is checked against these same bytes.
                            If BytesRead = 0 Then
                                BytesRead = objPort.Read(RcvBuf, activeCommand.Length, 0)
                            End If
                            logMsg &= CheckifGoodResponse(activeCommand, MsgOK)
                            If MsgOK Then Exit For
                        End If
                    End If
                Next
                If MsgOK Then Exit For
            End If
        Next

        MsgInvalid = Not MsgOK
        If activeCommand Is Nothing Then
            MsgInvalid = True
        End If
        ' This pass tries every Response-mode command of the macro on the same bytes to name what
        ' arrived. A match here only names the reply for the log; MsgOK is cleared afterwards, so
        ' the send is still reported as failed.
        If MsgInvalid Then
            logMsg = "Unexpected Response: "
            For Each cmdResponse As CommandResponse In cmd.CommandReponses
                If activeMacro IsNot Nothing Then
                    For Each macroCmd As Command In activeMacro.Commands
                        If macroCmd.CommandMode = Command.CommandModes.Receive Then
                            logMsg &= CheckifGoodResponse(macroCmd, MsgOK)
                            If MsgOK Then Exit For
                        End If
                    Next
                End If
            Next
            MsgOK = False
        End If

        Log(ComPortLogControl.ComPortLogControl.LogClass.Response, logMsg, RcvBuf, Convert.ToInt16(BytesRead), ComPortLogControl.ComPortLogControl.CommandType.nonMacro)

        ' ** Set COM State to ReadyToSend
        comState = cState.ReadyToSend

        Return MsgOK

    End Function

    ''' <summary>
    ''' checks that the reponse byte definitions match the data recieved.
    ''' </summary>
    Function CheckifGoodResponse(ByVal c As Command, ByRef MsgOk As Boolean) As String

        ' Returns the names found in the reply. MsgOk stays True only when the length, every
        ' pattern byte and both checksum bytes match.
        Dim strResp As String = String.Empty    'return string of resposes
        Dim rcvidx As Integer = 0               'receive buffer index

        Dim ChksumLowidx As Integer
        Dim ChksumLow As Byte
        Dim ChksumHighidx As Integer
        Dim ChksumHigh As Byte
        ' This is set once, at the first checksum byte met, to the index just before it. The high
        ' and low checksums then cover the same span, whichever of them comes first in the
        ' definitions.
        Dim chkfromidx As Integer = -1

        MsgOk = True


        'OK, first does the length match
        If BytesRead <> c.Length Then
            ' The read length was set by the first candidate response, so a candidate of any other
            ' length fails here without its bytes being inspected.
            MsgOk = False
            Return strResp
        End If

        'ok, now check dynamic values
        For Each bd As ByteDefinition In c.ByteDefinintions
            ' Only the low nibble is compared (mask SW_KEYCONST_L), so a pattern of 0x23 also
            ' accepts 0x03 or 0x13 in that position.
            If bd.ByteType = ByteDefinition.ByteTypes.Constant Then
                'check bytes for mask match
                If (Convert.ToInt32(bd.Value) And SW_KEYCONST_L) = (RcvBuf(rcvidx) And SW_KEYCONST_L) Then
                    'good
                Else
                    MsgOk = False
                    Exit For
                End If
            ElseIf bd.ByteType = ByteDefinition.ByteTypes.Argument Then
                For argIdx As Integer = 0 To c.Arguments.Count - 1
                    ' Byte Type is argument so the argument Type should be the enum ececute command.
                    If c.Arguments(argIdx).CommandType = Argument.ArgumentTranslations.Enumeration Then
                        For enumIndx As Integer = 0 To c.Arguments(argIdx).ArgumentEnums.Count - 1
                            ' Only the first enum value equal to the byte is named, and the
                            ' comparison is numeric, through Double.
                            If (RcvBuf(rcvidx) = Convert.ToDouble(c.Arguments(argIdx).ArgumentEnums(enumIndx).Value)) Then
                                strResp = strResp + c.Arguments(argIdx).ArgumentEnums(enumIndx).Name + ","
                                Exit For
                            End If
                        Next
                    End If
                Next
            ElseIf bd.ByteType = ByteDefinition.ByteTypes.CheckSumFletcherHigh Then
                If chkfromidx < 0 Then
                    chkfromidx = rcvidx - 1
                End If

                ChksumHigh = c.ChecksumFletcherHigh(RcvBuf, chkfromidx)
                ChksumHighidx = rcvidx

            ElseIf bd.ByteType = ByteDefinition.ByteTypes.CheckSumFletcherLow Then
                If chkfromidx < 0 Then
                    chkfromidx = rcvidx - 1
                End If

                ChksumLow = c.ChecksumFletcherLow(RcvBuf, chkfromidx)
                ChksumLowidx = rcvidx
            ElseIf bd.ByteType = ByteDefinition.ByteTypes.CheckSumV1High Then

                If chkfromidx < 0 Then
                    chkfromidx = rcvidx - 1
                End If

                ChksumHigh = c.ChecksumV1High(RcvBuf, chkfromidx)
                ChksumHighidx = rcvidx
            ElseIf bd.ByteType = ByteDefinition.ByteTypes.CheckSumV1Low Then
                If chkfromidx < 0 Then
                    chkfromidx = rcvidx - 1
                End If
                ChksumLow = c.ChecksumV1Low(RcvBuf, chkfromidx)
                ChksumLowidx = rcvidx
            End If
            ' There is one receive byte per byte definition, so the definitions must list every
            ' byte of the reply, in order.
            rcvidx = rcvidx + 1

        Next

        'if we made it this far, then the response is good, so capture data bytes
        If MsgOk Then

            ' The reply is compared against the checksums computed in the loop. If either byte
            ' differs, the reply is rejected and nothing is copied out.
            If (RcvBuf(ChksumHighidx) <> ChksumHigh) Or (RcvBuf(ChksumLowidx) <> ChksumLow) Then
                If ((m_log IsNot Nothing)) Then
                    m_log.Log(ComPortLogControl.ComPortLogControl.LogClass.Response, "Checksum Error on Received Data" & vbCrLf, ComPortLogControl.ComPortLogControl.CommandType.nonMacro)
                End If

                MsgOk = False
            Else

                For idx As Integer = 0 To c.ByteDefinintions.Count - 1
                    ' This writes into the macro's own Command object, so these values stay in the
                    ' macro until the next good reply to the same command.
                    c.ByteDefinintions(idx).Value = RcvBuf(idx).ToString()
                Next
                c.AlwaysShowUnfriendly = True
                c.ToString()

                For argIdx As Integer = 0 To c.Arguments.Count - 1
                    If c.Arguments(argIdx).Value IsNot Nothing Then
                        strResp = strResp + c.Arguments(argIdx).Name + "=" + c.Arguments(argIdx).Value + ","
                    End If
                Next
            End If
        End If

        Return strResp
    End Function

    ''' <summary>
    ''' Sends command to request the communication protocol version number
    ''' it Will attempt to read the communication protocol version with protocol version 2/3 commnads, 
    ''' Protocal version 1 and Then Climte
    '''   If Successful, returns the communication protocol version returned by the motor control.  
    '''   If it fails (probably because either the PI does not have a motor attached or the MCU is Old)
    '''   it attempts to determine if PI has a motor attached and logs appropriate error messages.
    ''' </summary>
    ''' <returns>  If Successful, returns the version, Version Numbers return as 1.1, 1.2, 1.3, 2.1, 2.2, 2.3 
    '''   If it fails (probably because either the PI does not have a motor attached or the MCU is Old)
    '''   it attempts to determine if PI has a motor attached and logs appropriate error messages.  0= ERROR</returns>
    Public Function RequestCommunicationProtocolVersion(Optional ByVal device_Addr As Byte = 0) As Integer
        Dim CommVersion As Integer = 0

        ' Order matters, since a positive result ends the search. V1 reports only 1 on success,
        ' never a version, and each V1 attempt retries three times on its own.
        CommVersion = RequestMotorProgramVersionV2(device_Addr)
        If (CommVersion > 0) Then
            Return CommVersion
        End If

        CommVersion = RequestMotorProgramVersionV1()
        If (CommVersion > 0) Then
            Return CommVersion
        End If

        CommVersion = RequestMotorProgramVersionClimateTalk()
        Return CommVersion
    End Function

    ''' <summary>
    ''' determines information about the attached motor
    ''' </summary>
    Public Function DetermineMPT(ByRef mpt As UserMemory.ProductTypes, ByRef rev As Short, ByRef [type] As Short, ByVal exitTestMode As Boolean) As Boolean
        Dim x13Cmd As Protocol_X13.t_commands
        ClearErrorMessage()

        ' This needs a connection, passthrough and X13 test mode, in that order. Each is entered
        ' on demand, and a failure returns False before anything is sent.
        If Connected = False Then ConnectToPI(True, False)
        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(False, True)
        End If
        If (PIPassthroughModeActive = False) Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If
        If (X13TestModeActive = False) Then
            Return False
        End If

        '  Make Command Packet
        x13Cmd = Protocol_X13.t_commands.Request_Control_Rev

        Dim buf() As Byte
        ' This local hides the RcvBuf field, so the reply parsed here does not touch the buffer
        ' used by SendPacket.
        Dim RcvBuf() As Byte

        buf = BuildX13Message(x13Cmd, Nothing)
        RcvBuf = SendX13Packet(buf, -1)
        If (RcvBuf Is Nothing OrElse RcvBuf.Length = 0) Then
            mpt = UserMemory.ProductTypes.NONE
        ElseIf (RcvBuf(0) = 33) Then
            mpt = UserMemory.ProductTypes.MKV
        ElseIf (RcvBuf.Length < 5) Then                                       'invalid message....
            mpt = UserMemory.ProductTypes.NONE
        Else
            Dim tempVal As Integer = -1
            ' Only lengths 5 and 8 are parsed. A reply of 6, 7 or more than 8 bytes sets mpt to
            ' -1 and leaves rev and type as the caller passed them.
            If (RcvBuf.Length = 5) Then
                'might be something else...
                'do I need to check the "length" payload
                rev = RcvBuf(2)
                [type] = -1
                mpt = DetermineMPTFromRev(rev)
            ElseIf (RcvBuf.Length = 8) Then
                rev = RcvBuf(2)
                [type] = RcvBuf(3)

                ' The product type is little-endian in bytes 4 and 5: bytes 0x1B, 0x00 give 27.
                tempVal = RcvBuf(4) + RcvBuf(5) * 256

                If [Enum].IsDefined(GetType(UserMemory.ProductTypes), tempVal) Then
                    mpt = CType(tempVal, UserMemory.ProductTypes)
                Else
                    mpt = DetermineMPTFromRev(rev)
                End If

                ' A product type of 0, or one not defined in the enum, falls back to the rev
                ' table.
                If (mpt = 0) Then
                    mpt = DetermineMPTFromRev(rev)
                End If
            Else
                mpt = UserMemory.ProductTypes.NONE
            End If
        End If

        ' Test mode is left before the failure check, so a failed lookup still exits it when
        ' asked.
        If (exitTestMode = True) Then
            ExitX13TestMode()
        End If

        If mpt = UserMemory.ProductTypes.NONE Then
            LogErrorMessage(ComErr.request_controller_revision_failure)
            Return LogFalse("Determine MPT Failure: Unsupported MPT Value returned")
        End If
        Return True


    End Function

    ''' <summary>
    ''' determine the mpt based on rev only.
    ''' </summary>
    Public Function DetermineMPTFromRev(ByVal rev As Short) As UserMemory.ProductTypes

        ' Unlisted revs give -1, which DetermineMPT reports as an unsupported MPT value.
        Select Case rev
            Case 20 'x31
                Return UserMemory.ProductTypes.X3_1
            Case 128 To 139    'MKV
                Return UserMemory.ProductTypes.MKV
            Case 160, 161
                Return CType(9, UserMemory.ProductTypes)
            Case 32, 33, 34 'ctdf101
                Return UserMemory.ProductTypes.CTDF101
            Case 30, 40, 41, 180 To 185
                Return CType(10, UserMemory.ProductTypes)
            Case 200
                Return CType(11, UserMemory.ProductTypes)
            Case 220
                Return UserMemory.ProductTypes.ZALVOLOR_ECM
            Case 221
                Return CType(24, UserMemory.ProductTypes)
            Case 60, 61
                Return UserMemory.ProductTypes.DRF101
            Case 240
                Return CType(19, UserMemory.ProductTypes)
            Case 150
                Return UserMemory.ProductTypes.ZALVOLOR_ECM_DFW_V2
            Case 80, 81
                Return CType(27, UserMemory.ProductTypes)
            Case Else
                Return UserMemory.ProductTypes.NONE
        End Select


    End Function

    ''' <summary>
    ''' True only when dicMotorReadAllowed has an entry for mpt and that entry lists appmpt.
    ''' </summary>
    Public Function IsMotorReadAllowed(ByVal mpt As UserMemory.ProductTypes,
                                        ByVal appmpt As UserMemory.ProductTypes,
                                        ByVal exitTestMode As Boolean) As Boolean

        Dim productypes() As UserMemory.ProductTypes = Nothing
        'check dic for executable appmpt
        If (dicMotorReadAllowed.ContainsKey(mpt)) Then
            productypes = dicMotorReadAllowed(mpt)
        Else
            Return False
        End If

        If (productypes.Contains(appmpt)) Then
            Return True
        End If


        Return False
    End Function


#Region " Helpers "
    Public Function IsRBCECMMotorV1(ByVal txtControlRev As String, ByVal txtSerialNum As String, ByVal txtControlType As String) As Boolean
        If Not Connected Then ConnectToPI(True, False)

        If Not Connected Then Return False
        '**************************************************************
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        Dim buf(7) As Byte
        ' Each date or time field's decimal digits are read as hex: second 45 gives &H45 = 69, and
        ' month 12 gives 18. The largest field value, 59, gives 89, so every field fits in a byte.
        buf(0) = Convert.ToByte(Val("&H" & Second(Now) & "&"))
        buf(1) = Convert.ToByte(Val("&H" & Month(Now) & "&"))
        buf(2) = Convert.ToByte(Val("&H" & Minute(Now) & "&"))
        buf(3) = Convert.ToByte(Val("&H" & Format(Now, "yy") & "&"))
        buf(4) = Convert.ToByte(Val("&H" & Day(Now) & "&"))
        buf(5) = Convert.ToByte(Val("&H" & Hour(Now) & "&"))

        '***********************************
        '* Determine serial number (for this tool of this version)
        '***********************************
        Dim Snstring As String = ""
        For i As Integer = 0 To 5
            Snstring &= ChrW(buf(i))
        Next
        ' AddPartialChecksum must return at least eight characters, since characters 7 and 8
        ' become buf(6) and buf(7).
        Snstring = AddPartialChecksum(Snstring)

        buf(6) = Convert.ToByte(AscW(Snstring.Substring(6, 1)))
        buf(7) = Convert.ToByte(AscW(Snstring.Substring(7, 1)))

        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_SW_Key
        ' Eight bytes are sent: the six date bytes and the two checksum characters.
        If Not SendV1Command(V1command, buf, 8, False, Nothing) Then
            LogErrorMessage(ComErr.zalvolor_motor_validation_failure)
            RaiseEvent OnErrorStatus(Me, "ZALVOLOR Motor Validation Failure", RcvBuf)

            Return LogFalse("ZALVOLOR Motor Validation Failure")
        Else
            '***********************************
            '* Pick offset and extract one-byte Serial number
            '***********************************
            Dim intOffset As Integer = (AscW(Left(Snstring, 1)) And 7) + 1
            ' The offset is the low three bits of the first byte plus one, so it runs from 1 to 8
            ' for the 1-based Mid. For example, buf(0) = 69 gives offset 6, the sixth character.
            Dim Snbyte As String = Mid(Snstring, intOffset, 1)

            '***********************************
            '* Big-endian representation of transmitted data
            '***********************************
            Dim bigendian As String = ChrW(Convert.ToInt32(Val(txtControlRev)))

            '* Big-endian strings are transmitted in hex pairs.  
            '* So these serial number digits assume the case of a 0x30 Mask; 
            '* converting Alphanumerics to base-36, Leftmost Digits to the Left Nibble.
            Dim sn1 As Integer
            Dim sn2 As Integer
            Dim sn3 As Integer
            Dim sn4 As Integer
            Base36toHex(Trim(txtSerialNum), sn1, sn2, sn3, sn4)
            ' Ten characters are checked, in this order: control rev, sn1, sn2, the SW_KEYCONST_L
            ' character, Snbyte, "C", sn3, sn4, control type, then reply bytes 4 and 5.
            bigendian &= ChrW(sn1)
            bigendian &= ChrW(sn2)
            bigendian &= ChrW(SW_KEYCONST_L)

            '* Follow with the offset-based Serial number byte
            bigendian &= Snbyte
            '* Follow with High-nibble Date-Code digits, then product type...
            bigendian &= "C"
            bigendian &= ChrW(sn3)
            bigendian &= ChrW(sn4)
            bigendian &= ChrW(Convert.ToInt32(Val(txtControlType)))

            '* Follow with transmitted checksum.
            bigendian &= ChrW(RcvBuf(4))
            bigendian &= ChrW(RcvBuf(5))

            ' RcvBuf(4) and RcvBuf(5) come from the field, so it must hold the Request_SW_Key
            ' reply by this point.
            If ValidMsgChecksum(bigendian) Then Return True

            LogErrorMessage(CommManager.ComErr.zalvolor_motor_validation_failure)
            RaiseEvent OnErrorStatus(Me, "ZALVOLOR Motor Validation Failure", RcvBuf)

            Return LogFalse("ZALVOLOR Motor Validation Failure")
        End If
    End Function

    ''' <summary>
    ''' sends the request for motor program (protocol) version
    ''' </summary>
    ''' <returns> 1 success (motor attached), 0 failure</returns>
    Public Function RequestMotorProgramVersionV1() As Integer
        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Micro_Program_Version
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return 0
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return 0

        '*********************
        'Send command and get response
        '*********************


        For i As Integer = 0 To 2
            If SendV1Command(V1command, data, 0, True, Nothing) Then
                Return 1
            End If
            ' Up to three attempts are made, 300 ms apart, and the pause also follows the last
            ' failure.
            Thread.Sleep(300)
        Next
        LogErrorMessage(CommManager.ComErr.request_controller_type_failure)
        RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", RcvBuf(3)), RcvBuf)

        LogFalse("Request Motor Program Version Failure")
        Return 0
    End Function

    ''' <summary>
    ''' starts the motor
    ''' </summary>
    Public Function StartMotorV1() As Boolean
        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Start_Motor
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        '*********************
        'Send command and get response
        '*********************
        If Not SendV1Command(V1command, data, 0, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.start_motor_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Start Motor Failure")
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' stops the motor
    ''' </summary>
    Public Function StopMotorV1() As Boolean
        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Stop_Motor
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        '************
        'Send command and get response
        '************

        If Not SendV1Command(V1command, data, 0, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.stop_motor_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Stop Motor Failure")
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' sets the brake of the motor
    ''' </summary>
    Public Function SetBrakeV1(ByVal Brake As CommManager.BrakeSetting) As Boolean
        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Brake
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        ' CByte throws OverflowException for a Brake value outside 0 to 255, whereas the slope,
        ' slew and air flow setters mask their values instead.
        data(0) = CByte(Brake)

        If Not SendV1Command(V1command, data, 1, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.set_brake_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Set Brake Failure")
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' sets the rotation of the motor
    ''' </summary>
    Public Function SetRotationV1(ByVal Rotation As CommManager.RotDirs) As Boolean

        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Rotation
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        data(0) = CByte(Rotation)

        If Not SendV1Command(V1command, data, 1, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.set_rotation_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Set Rotation Failure")
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' sets the Cutback Slope of the motor
    ''' </summary>
    Public Function SetCutbackSlopeV1(ByVal Slope As CommManager.PercentCutBackSlope) As Boolean
        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Cutback_Slope
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        ' Only the low byte of the Slope value is sent.
        data(0) = Convert.ToByte(Slope And 255)

        If Not SendV1Command(V1command, data, 1, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.set_cutback_slope_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Set Cutback Slope Failure")
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' sets the maximum air flow of the motor
    ''' </summary>
    Public Function SetMaxAirFlowV1(ByVal MaxAirFlow As Short) As Boolean


        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Max_CFM
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        ' The low byte goes first: 1200 (0x04B0) is sent as 0xB0, 0x04. The shift is arithmetic on
        ' Short, and the masks keep negative values in byte range, so -1 sends 0xFF, 0xFF.
        data(0) = Convert.ToByte(MaxAirFlow And 255)
        data(1) = Convert.ToByte((MaxAirFlow >> 8) And 255)

        If Not SendV1Command(V1command, data, 2, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.set_max_air_flow_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Set Max Air Flow Failure")
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' sets the Cutback Speed of the motor
    ''' </summary>
    Public Function SetCutbackSpeedV1(ByVal CutbackSpeed As Integer) As Boolean

        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Speed_Limit
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        '* Coding of Cutback Speed is <SliderPosition> * <MAX_MOTOR_HZ> / 256
        '* To account for rounding, do the multiplication first; divide last.
        data(0) = Convert.ToByte(Convert.ToInt32(Int(CutbackSpeed * 22 / 256)) And 255)

        ' The byte set above is floor(CutbackSpeed × 22 / 256), so 200 gives 17 and 255 gives 21.
        ' From 2979 upward the quotient reaches 256, and the mask wraps it back to 0.
        If Not SendV1Command(V1command, data, 1, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.set_cutback_speed_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Set Cutback Speed Failure")
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' sets the Slew Rate of the motor
    ''' </summary>
    Public Function SetSlewRateV1(ByVal Slewvalue As CommManager.Slewrate) As Boolean

        Dim V1command As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Slew_Rate
        Dim data(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False
        '**************************************************************
        ' 1st bit set to on 0 required, ie 03 valid, 13 invalid, 23 valid, doesn't seem to be based on even parity so the function doesn't work correctly.
        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)

        If Not PIPassthroughModeActive Then Return False

        data(0) = Convert.ToByte(Slewvalue And 255)

        If Not SendV1Command(V1command, data, 1, True, Nothing) Then
            LogErrorMessage(CommManager.ComErr.set_slew_rate_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", data(3)), data)
            Return LogFalse("Set Slew Rate Failure")
        Else
            Return True
        End If

    End Function

#End Region


End Class
