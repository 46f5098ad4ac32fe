' Sends protocol-2 (V2), ClimateTalk and X13 commands to motors through the PI interface and turns
' the replies into numbers, strings, flags or motor lists. Each method that talks to the port
' first connects and enters passthrough mode on demand, then checks again and gives up with its
' return type's default value if either step failed. V2 methods send a frame with SendV2Command
' and accept a reply from GetReply only if it has the expected length and echoes the command code.
' ClimateTalk methods rely on SendClimateTalkCommand and then read fields from the shared RcvBuf,
' so a result must be taken before the next command overwrites it. PingMotorV2 and a successful
' SetAddressV2 end with Disconnect, so the next call reconnects. Most failures are logged, raised
' through OnErrorStatus with a code looked up in ErrLib, and passed to LogFalse.
Imports ComPortLogControl
Imports SyvaRa
Imports ECM_Toolbox_Exception_Lib
Imports Motors.ApplicationBlocks.ConfigurationManagement
Imports ECM_Logger
Imports Microsoft.Win32
Imports System.Threading

Partial Public Class CommManager

#Region "Events and Constants"

#End Region

#Region "Methods"

    '-----------------------------------------------------------------
    '------------------PROTOCOL 2 COMMANDS --------------------------
    '-----------------------------------------------------------------

    Public Function RequestVoltageV2(Optional ByVal device_Addr As Byte = 0) As Single
        ' Reads a 16-bit raw voltage from the addressed device and scales it by VOLTAGE_FACTOR. A
        ' failed connection, passthrough or reply yields 0, the Single default that Return Nothing
        ' produces.
        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Request_Voltage_Measurement
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        ' Connection is attempted only once. The second check turns a failed attempt into the
        ' default result instead of sending on a closed port; passthrough is handled the same way
        ' below.
        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ' Sends with a data count of 0, then ResponseData is reused as the receive buffer for
        ' GetReply.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, Cmd, ResponseData, 0, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        ' The reply is valid only if GetReply returns exactly the expected length and byte 4
        ' echoes the command code. On failure, byte 5 is treated as the device's error code for
        ' ErrLib.
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.request_voltage_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            LogFalse("Request Voltage Failure")
            Return Nothing
        End If

        ' Byte 6 is the high byte and byte 5 the low byte: bytes 5=&H10 and 6=&H02 give &H0210 =
        ' 528 before scaling.
        Return Convert.ToSingle((CInt(ResponseData(6)) << 8 Or ResponseData(5)) * VOLTAGE_FACTOR)

    End Function

    ''' <summary>
    ''' Converts the 16-bit reading as (raw + 1070) / 353.08, rounded to a whole number by
    ''' Convert.ToInt32. For example, raw 9522 gives 10592 / 353.08 ≈ 29.999, which is returned as
    ''' 30.
    ''' </summary>
    Public Function RequestTemperatureV2(Optional ByVal device_Addr As Byte = 0) As Single
        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Request_Temperature_Measurement
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, Cmd, ResponseData, 0, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.request_temperature_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            LogFalse("Request Temperature Failure")
            Return Nothing
        End If

        Return Convert.ToInt32(((CInt(ResponseData(6)) << 8 Or ResponseData(5)) + 1070) / 353.08)

    End Function

    ''' <summary>
    ''' Pings addresses 1 up to UpperLimit in order and collects the motors whose reply was complete
    ''' and checksum-valid. Scanning stops early when ExpectedNumberOfMotors motors have been kept.
    ''' It also stops when a ping cannot reach the port, in which case the motors found so far are
    ''' returned.
    ''' </summary>
    Public Function EnumerateMotorsV2(Optional ByVal ExpectedNumberOfMotors As Short = 1, Optional ByVal UpperLimit As Short = 254) As MotorCollection

        Dim i As Short
        Dim m As New Motor
        Dim Mtrs As New MotorCollection

        For i = 1 To UpperLimit
            m = New Motor(i)
            ' PingMotorV2 returns False only when it could not connect or enter passthrough, not
            ' when an address is silent, so a silent address does not end the scan.
            If Not PingMotorV2(m) Then
                Return Mtrs
            Else
                ' Open marks a short or missing reply, and Conflict marks a bad checksum or an
                ' overlong reply. Only motors with neither flag are kept.
                If Not m.Open AndAlso Not m.Conflict Then
                    Mtrs.Add(m)
                End If
                ' Comparing a Short with Nothing compares it with 0, so passing 0 turns off the
                ' early exit and the whole range is scanned.
                If ExpectedNumberOfMotors <> Nothing Then
                    If ExpectedNumberOfMotors = Mtrs.Count Then Exit For
                End If
            End If
        Next

        Return Mtrs
    End Function

    ''' <summary>
    ''' Writes a Request_Control_Type frame straight to objPort and classifies the reply by its
    ''' length into Mtr.Open and Mtr.Conflict. It returns True whenever the exchange took place,
    ''' even if no motor answered, so callers must read the flags. Mtr.Tested is set once the frame
    ''' is written.
    ''' </summary>
    Public Function PingMotorV2(ByRef Mtr As Motor) As Boolean

        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Request_Control_Type

        Dim Response_Msg_Length As Short
        ' Eight bytes (indices 0 to 7) hold the whole outgoing frame built below.
        Dim ResponseData(7) As Byte 'Command preamble checksum etc.'
        Dim CHK1, CHK0 As Byte
        Dim K As Short

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return LogFalse("COM Port Not Open to send message.")
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            ' Disconnects before returning False, so the next call starts by connecting again.
            Disconnect(True)
            Return LogFalse("Motor not in Pass Through Mode.")
        End If

        ' Frame layout: preamble, total length 8, protocol version, target address, command, two
        ' checksum bytes, then a carriage return.
        ResponseData(0) = Protocol_V2.Preamble(Protocol_V2.t_device_codes.All_Devices, Protocol_V2.t_message_category.CM)
        ResponseData(1) = &H8 '* 8 characters long
        ResponseData(2) = Protocol_V2.ProtocolVersion
        ' Convert.ToByte throws OverflowException if Mtr.Address is outside 0 to 255.
        ResponseData(3) = Convert.ToByte(Mtr.Address)
        ResponseData(4) = Cmd
        Dim J As Integer = 5
        ' The checksum bytes go at indices 5 and 6, directly after the command byte at index 4.
        Protocol_V2.Checksum(ResponseData, 4, ResponseData(J), ResponseData(J + 1))
        ResponseData(J + 2) = &HD 'CR'

        ' Emptying the receive side first means the read below counts only bytes that arrive after
        ' this frame.
        ClearReceiveBuffer()
        K = Convert.ToInt16(objPort.Write(ResponseData, ResponseData.Length)) '* Send message

        Mtr.Tested = True
        System.Threading.Thread.Sleep(c_message_responsetime) '* Hold off until slave can reply
        ' The read limit is 255 times the expected reply length, so a reply longer than expected
        ' is still counted and lands in the Conflict branch below.
        Response_Msg_Length = Convert.ToInt16(objPort.Read(RcvBuf, Protocol_V2.ResponseMessageLength(Cmd) * 255, 0))

        If Response_Msg_Length = Protocol_V2.ResponseMessageLength(Cmd) Then '* The motor adheres to expected command structure'

            Mtr.Open = False '* The response was complete, so it does not meet the criteria for an open port.
            ' CHK0 is compared with the byte at length-3 and CHK1 with the byte at length-2, just
            ' before the final byte.
            Protocol_V2.Checksum(RcvBuf, Response_Msg_Length - 4, CHK0, CHK1)

            'Verify the checksum is correct
            If RcvBuf(Response_Msg_Length - 2) <> CHK1 Or RcvBuf(Response_Msg_Length - 3) <> CHK0 Then
                'Illegal checksum...bad message from motor
                Mtr.Conflict = True
            Else
                Mtr.Conflict = False
            End If

        ElseIf Response_Msg_Length < Protocol_V2.ResponseMessageLength(Cmd) Then
            ' A short or empty read means nothing answered in full at this address.
            Mtr.Open = True
            Mtr.Conflict = False
        ElseIf Response_Msg_Length > Protocol_V2.ResponseMessageLength(Cmd) Then
            ' More bytes than one reply is flagged as a conflict rather than as an open address.
            Mtr.Open = False
            Mtr.Conflict = True
        End If

        ' Disconnects after every completed ping, so each ping in EnumerateMotorsV2 reconnects and
        ' re-enters passthrough.
        Disconnect(True)
        Return True
    End Function

    ''' <summary>
    ''' Sends Set_Address to the device at OldAddress, with NewAddress as the one payload byte. Both
    ''' addresses must fit in 0 to 255, or Convert.ToByte throws. It disconnects on success, but a
    ''' reply failure returns False without disconnecting.
    ''' </summary>
    Public Function SetAddressV2(ByVal OldAddress As Short, ByVal NewAddress As Short) As Boolean
        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Address
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            ' In a Boolean function, Return Nothing returns False.
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Disconnect(True)
            Return False
        End If

        ResponseData(0) = Convert.ToByte(NewAddress) 'New device address'

        ' OldAddress selects the device, and the data count of 1 takes ResponseData(0) as the
        ' payload.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, Convert.ToByte(OldAddress), Cmd, ResponseData, 1, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.set_address_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            Return LogFalse("Set Address Failure")
        End If

        Disconnect(True)
        Return True

    End Function

    ''' <summary>
    ''' Same exchange as SetAddressV2 but with Set_Address_Conditional. It leaves the connection
    ''' open on success and does not disconnect when passthrough fails.
    ''' </summary>
    Public Function SetAddressConditionalV2(ByVal OldAddress As Short, ByVal NewAddress As Short) As Boolean
        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Address_Conditional
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ResponseData(0) = Convert.ToByte(NewAddress) 'New device address'

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, Convert.ToByte(OldAddress), Cmd, ResponseData, 1, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.set_address_conditional_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            Return LogFalse("Set Address Conditional Failure")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Moves the motor from OldAddress to OldAddress + 1 and pings the new address. This repeats up
    ''' to 25 times until the motor answers there with a complete, non-conflicting reply. False
    ''' means a set or ping call failed outright, or the motor never answered so.
    ''' </summary>
    Public Function ReAddressMotorV2(ByVal OldAddress As Short) As Boolean

        ' The target address stays at OldAddress + 1 for every attempt; only the attempt count
        ' changes.
        Dim m As Short = Convert.ToInt16(OldAddress + 1)
        Dim Mtr As New Motor
        Dim i As Short
        Dim MotorAddressed As Boolean = False

        i = 0
        Do Until i = 25 Or MotorAddressed

            Mtr = New Motor(m)

            ' Each attempt re-sends the change from OldAddress and then pings the target. Because
            ' SetAddressV2 disconnects on success, the ping reconnects.
            If Not SetAddressV2(OldAddress, m) Then
                Return False
            End If

            i += 1S
            If Not PingMotorV2(Mtr) Then
                Return False
            End If

            ' A conflicting reply leaves MotorAddressed False, so it is retried the same way as a
            ' silent one.
            If Not Mtr.Conflict Then
                If Not Mtr.Open Then
                    MotorAddressed = True
                Else
                    MotorAddressed = False
                End If
            End If

        Loop

        Return MotorAddressed
    End Function

    ''' <summary>
    ''' This function will set the pulse time scale of a motor.
    ''' </summary>
    ''' <returns>True or False depicting success or failure</returns>
    ''' <param name="TimeScale">The pulse time scale to set</param>
    ''' <remarks></remarks>
    Public Function SetPulseTimeScaleV2(ByVal TimeScale As Byte, Optional ByVal device_addr As Byte = 0) As Boolean
        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Pulse_Time_Scale
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ResponseData(0) = TimeScale 'New Time Scale

        ' The connection stays open after success, unlike SetAddressV2.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_addr, Cmd, ResponseData, 1, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.set_pulse_time_scale_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            Return LogFalse("Set Pulse Time Scale Failure")
        End If

        Return True
    End Function

    ''' <summary>
    ''' This function will set the pulse time amplitude scale of a motor.
    ''' </summary>
    ''' <param name="Scale">The pulse amplitude scale to set</param>
    ''' <returns>True of false depicting success or failure.</returns>
    ''' <remarks></remarks>
    Public Function SetPulseAmplitudeScaleV2(ByVal Scale As Integer, Optional ByVal device_Addr As Byte = 0) As Boolean

        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Pulse_Amplitude_Scale
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ' Splits Scale little-endian: 1000 (&H03E8) is sent as &HE8 then &H03. Scale must be 0 to
        ' 65535; a negative value or one above 65535 makes Convert.ToByte throw OverflowException.
        ResponseData(0) = Convert.ToByte(Scale And &HFF) 'Lower byte
        ResponseData(1) = Convert.ToByte(Scale >> 8) 'Upper byte

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, Cmd, ResponseData, 2, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.set_pulse_amplitude_scale_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            Return LogFalse("Set Pulse Amplitude Scale Failure")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns reply byte 5 widened to Single, or 0 when any step fails.
    ''' </summary>
    Public Function EnumerateMotorProfilesV2(Optional ByVal device_Addr As Byte = 0) As Single
        Const Cmd As Protocol_V2.t_commands = Protocol_V2.t_commands.Read_Pulse_Profile_Catalog
        Dim Response_Msg_Length As Int16
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, Cmd, ResponseData, 0, True, Nothing)

        Response_Msg_Length = Convert.ToInt16(Protocol_V2.ResponseMessageLength(Cmd))
        If GetReply(ResponseData, Response_Msg_Length, 0) <> Response_Msg_Length Or ResponseData(4) <> Cmd Then
            LogErrorMessage(ComErr.read_pulse_profile_catalog_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)
            LogFalse("Read Pulse Profile Catalog Failure")
            Return Nothing
        End If

        Return ResponseData(5)

    End Function

    ''' <summary>
    ''' Validates the motor with a time-seeded challenge. It sends six date/time bytes plus a
    ''' partial checksum. It then rebuilds an expected string from the given control revision,
    ''' serial number and control type, one character picked from the challenge, and the two bytes
    ''' the motor returned. The motor is accepted only if that string's checksum is valid.
    ''' </summary>
    Public Function IsRBCECMMotorClimateTalk(ByVal txtControlRev As String, ByVal txtSerialNum As String, ByVal txtControlType As String) As Boolean
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Software_Key 'ClimateTalk Validate
        Dim i As Integer
        Dim strValidation As String
        Dim HCP, HCR, HSN1, HRN2 As Integer
        Dim PTR As String
        Dim PTRPosition As Integer

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If

        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        Dim MsgData(8) As Byte
        MsgData(0) = 1                'SubCommand
        ' The decimal digits of each date field are read as hex, so second 45 becomes &H45 (69);
        ' every field stays below 256 this way.
        MsgData(1) = Convert.ToByte(Val("&H" & Second(Now) & "&"))  'Second
        MsgData(2) = Convert.ToByte(Val("&H" & Month(Now) & "&"))  'Month
        MsgData(3) = Convert.ToByte(Val("&H" & Minute(Now) & "&"))  'Minute
        MsgData(4) = Convert.ToByte(Val("&H" & Format(Now, "yy") & "&")) 'Year
        MsgData(5) = Convert.ToByte(Val("&H" & Day(Now) & "&"))  'Day
        MsgData(6) = Convert.ToByte(Val("&H" & Hour(Now) & "&"))  'Hour
        strValidation = ""
        ' Takes indices 1 to 6 only, so the subcommand byte is not part of the checksummed string.
        For i = 1 To 6
            strValidation += ChrW(MsgData(i))
        Next
        ' AddPartialChecksum appends two characters at zero-based positions 6 and 7, which become
        ' the last two payload bytes.
        strValidation = AddPartialChecksum(strValidation)
        MsgData(7) = Convert.ToByte(AscW(strValidation.Substring(6, 1)))  'CHK0
        MsgData(8) = Convert.ToByte(AscW(strValidation.Substring(7, 1)))  'CHK1

        Const intReturnLength As Integer = 9
        Dim ResponseData(256) As Byte

        If SendClimateTalkCommand(Cmd, intReturnLength, MsgData, Nothing) = False Then
            LogErrorMessage(ComErr.zalvolor_motor_validation_failure)
            RaiseEvent OnErrorStatus(Me, "ZALVOLOR Motor Validation Failure", ResponseData)
            Return LogFalse("ZALVOLOR Motor Validation Failure")
        Else
            'Figure out Position of PTR in the validation string
            PTRPosition = (AscW(Left(strValidation, 1)) And 7) + 1
            ' The position is 1 to 8, taken from the low three bits of the seconds byte. For
            ' example, &H45 And 7 = 5, so the 6th character, the hour byte, is picked.
            PTR = Mid(strValidation, PTRPosition, 1)

            ' CInt throws InvalidCastException if txtControlRev or txtControlType is not numeric
            ' text.
            strValidation = ChrW(CInt(txtControlRev)) 'Control Revision
            ' Base36toHex fills HRN2, HCP, HCR and HSN1 from the trimmed serial number. These
            ' values are placed in a fixed order, with the constants &HF and "C" around the picked
            ' character.
            Base36toHex(Trim(txtSerialNum), HRN2, HCP, HCR, HSN1)
            strValidation += ChrW(HRN2)
            strValidation += ChrW(HCP)
            strValidation += ChrW(&HF)
            strValidation += PTR
            strValidation += "C"
            strValidation += ChrW(HCR)
            strValidation += ChrW(HSN1)
            strValidation += ChrW(CInt(txtControlType)) 'Control type

            ' RcvBuf bytes 7 and 8 from the motor's reply are appended as the checksum the rebuilt
            ' string must match.
            strValidation = strValidation & ChrW(RcvBuf(7)) & ChrW(RcvBuf(8))

            If ValidMsgChecksum(strValidation) = True Then
                Return True
            Else
                LogErrorMessage(ComErr.zalvolor_motor_validation_failure)
                RaiseEvent OnErrorStatus(Me, "ZALVOLOR Motor Validation Failure", ResponseData)
                Return LogFalse("ZALVOLOR Motor Validation Failure")
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads four 16-bit little-endian values from RcvBuf: torque at bytes 7-8, speed at 9-10,
    ''' temperature at 11-12 and volts at 13-14.
    ''' </summary>
    Public Function RequestOptPointClimateTalk() As MultipleReadings
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Opt_Point
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Opt_Point
        Dim ResponseData(256) As Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ReDim ResponseData(256)

        ' The one payload byte sent is this command's t_Return_Length value.
        ResponseData(0) = Return_Length


        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.request_multiple_readings)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", ResponseData(7)), ResponseData)
            LogFalse("Request Motor Operating Point Failure")
            Return Nothing
        End If

        ' The fields are set on the function's own return variable, which Return then hands back.
        With RequestOptPointClimateTalk
            .Torque = RcvBuf(8)
            .Torque = Convert.ToInt32(.Torque) << 8
            .Torque = Convert.ToInt32(.Torque) Or RcvBuf(7)
            ' Torque becomes a percentage of 65535: raw &H8000 (32768) gives about 50.0.
            .Torque = 100.0F * (.Torque / 65535.0F)
            .Speed = RcvBuf(10)
            .Speed = .Speed << 8
            ' Speed is raw / 22, rounded: raw 22000 gives 1000.
            .Speed = Convert.ToInt32((.Speed Or RcvBuf(9)) / 22)
            .Temperature = RcvBuf(12)
            .Temperature = .Temperature << 8
            ' Temperature divides by 352 and volts by 2.57; each is rounded with Convert.ToInt32,
            ' which rounds halves to even.
            .Temperature = Convert.ToInt32((.Temperature Or RcvBuf(11)) / 352)
            .Volts = RcvBuf(14)
            .Volts = .Volts << 8
            .Volts = Convert.ToInt32((.Volts Or RcvBuf(13)) / 2.57)
            Return RequestOptPointClimateTalk
        End With

    End Function

    ''' <summary>
    ''' Returns reply byte RcvBuf(7), or 0 on any failure.
    ''' </summary>
    Public Function RequestSoftwareVersionClimateTalk() As Integer '-- ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Software_Version
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Software_Version
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ReDim ResponseData(256)

        ResponseData(0) = Return_Length

        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.request_software_version_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", ResponseData(7)), ResponseData)
            LogFalse("Request Software Version Failure")
            Return 0
        End If

        Return RcvBuf(7)

    End Function

    ''' <summary>
    ''' Same pattern as RequestSoftwareVersionClimateTalk but for Request_Control_Rev. Its error
    ''' event reports RcvBuf itself.
    ''' </summary>
    Public Function RequestControllerRevisionClimateTalk() As Integer '-- ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Control_Rev
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Control_Rev
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ReDim ResponseData(256)

        ResponseData(0) = Return_Length

        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.request_controller_revision_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", RcvBuf(7)), RcvBuf)
            LogFalse("Request Controller Revision Failure")
            Return 0
        End If

        Return RcvBuf(7)

    End Function

    ''' <summary>
    ''' Returns RcvBuf(7) from the Request_Control_Type reply, or 0 on failure.
    ''' </summary>
    Public Function RequestControllerTypeClimateTalk() As Integer '-- ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Control_Type
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Control_Rev
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ReDim ResponseData(256)

        ResponseData(0) = Return_Length

        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.request_controller_type_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", RcvBuf(7)), RcvBuf)
            LogFalse("Request Controller Type Failure")
            Return 0
        End If

        Return RcvBuf(7)
    End Function

    ''' <summary>
    ''' Tries Request_Software_Version up to three times, pausing 300 ms after each failure. A
    ''' success returns 3 without reading RcvBuf. After three failures it logs and returns 0.
    ''' </summary>
    Public Function RequestMotorProgramVersionClimateTalk() As Integer '-- ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Software_Version
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Software_Version
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ReDim ResponseData(256)

        ResponseData(0) = Return_Length

        Dim i = 0

        Do While i < 3
            If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
                i = i + 1
                Thread.Sleep(300)
            Else
                Return 3
            End If
        Loop

        LogErrorMessage(ComErr.motor_program_version_failure)
        RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", RcvBuf(7)), RcvBuf)
        LogFalse("Request Motor Program Version Failure")
        Return 0

    End Function

    ''' <summary>
    ''' Builds the serial number from RcvBuf bytes 9 to 12, most significant first, and formats it
    ''' with HextoBase36. Any failure returns the string "0".
    ''' </summary>
    Public Function RequestSerialNumberClimateTalk() As String '-- ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Serial_Number
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Serial_Number
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return "0"
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return "0"
        End If


        ReDim ResponseData(256)

        ResponseData(0) = Return_Length

        Dim SerialValue As Integer

        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.request_serial_number_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", RcvBuf(9)), RcvBuf)
            LogFalse("Request Serial Number Failure")
            Return "0"
        End If

        ' For example, bytes &H00, &H01, &H02 and &H03 give &H00010203 = 66051.
        SerialValue = RcvBuf(9)
        SerialValue <<= 8
        SerialValue = SerialValue Or RcvBuf(10)
        SerialValue <<= 8
        SerialValue = SerialValue Or RcvBuf(11)
        SerialValue <<= 8
        SerialValue = SerialValue Or RcvBuf(12)

        Return HextoBase36(SerialValue)

    End Function

    ''' <summary>
    ''' Returns the little-endian value at RcvBuf bytes 7-8 divided by 4 and rounded: &amp;H0FA0
    ''' (4000) gives 1000.
    ''' </summary>
    Public Function RequestSpeedClimateTalk() As Integer '--ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Request_Speed
        Const Return_Length As Protocol_ClimateTalk.t_Return_Length = Protocol_ClimateTalk.t_Return_Length.Request_Software_Version
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If


        ReDim ResponseData(256)

        ResponseData(0) = Return_Length

        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.request_speed_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", RcvBuf(7)), RcvBuf)
            LogFalse("Request Motor Speed Failure")
            Return 0
        End If


        Return Convert.ToInt32((CInt(RcvBuf(8)) << 8 Or RcvBuf(7)) / 4)
    End Function

    ''' <summary>
    ''' Sends the RunStop value as the single payload byte and returns whether
    ''' SendClimateTalkCommand succeeded.
    ''' </summary>
    Public Function StopStartMotorClimateTalk(ByVal StartStop As RunStop) As Boolean '-- ClimateTalk
        Const Cmd As Protocol_ClimateTalk.t_commands = Protocol_ClimateTalk.t_commands.Start_Stop_Motor
        Dim ResponseData(256) As Byte

        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If

        ReDim ResponseData(256)

        ResponseData(0) = StartStop

        If SendClimateTalkCommand(Cmd, 1, ResponseData, Nothing) = False Then
            LogErrorMessage(ComErr.stop_motor_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("ClimateTalk", RcvBuf(7)), RcvBuf)
            LogFalse("Request Motor Torque Failure")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads one RAM byte, identified by id, over X13. This needs passthrough mode and then X13
    ''' test mode, each entered once on demand and then rechecked. outValue is written only when the
    ''' reply passes the checks; otherwise it keeps the caller's value and the result is False.
    ''' </summary>
    Public Function RequestRAMByteTM(ByVal id As Byte, ByRef outValue As Byte) As Boolean
        Const Cmd As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_RAM_Byte


        If Not Connected Then
            ConnectToPI(True, False)
        End If
        If Not Connected Then
            Return Nothing
        End If
        If Not PIPassthroughModeActive Then
            EnterPIPassthroughMode(True, True)
        End If
        If Not PIPassthroughModeActive Then
            Return Nothing
        End If
        If Not X13TestModeActive Then
            EnterX13TestMode(False)
        End If
        If Not X13TestModeActive Then
            Return Nothing
        End If

        Dim Data = New Byte() {id}
        Dim Msg = BuildX13Message(Cmd, Data)

        Dim ReplyMsg = SendX13Packet(Msg, -1)

        Dim PacketTest As Boolean = True
        ' A valid reply is exactly 6 bytes, with byte 0 matching the sent preamble/address byte
        ' and byte 2 matching the sent command. Byte 3 carries the value.
        If ReplyMsg.Length = 6 Then
            If ReplyMsg(0) <> Msg(0) Then PacketTest = False ' preamble/address
            If ReplyMsg(2) <> Msg(2) Then PacketTest = False ' command sent reply
        Else
            PacketTest = False ' packet wrong size
        End If

        If PacketTest Then
            outValue = ReplyMsg(3)
            Return True
        End If

        Return LogFalse(String.Format("Failed to get value of byte ID {0}", id))

    End Function

#End Region

End Class
