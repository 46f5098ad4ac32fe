' Sends single motor-controller commands over the PI passthrough link, in two protocol forms: V1
' setters and queries built on SendV1Command, and V2 motor commands built on SendV2Command
' followed by GetReply. Every method first makes sure the class's shared connection exists through
' ConnectToPI and that passthrough mode is active through EnterPIPassthroughMode. If either step
' fails, it returns False, 0, "0" or Nothing. V1 setters pack scaled values little-endian into a
' request buffer, and V1 queries read the controller's answer from the shared RcvBuf and scale the
' raw bytes back. V2 calls check the reply length against Protocol_V2.ResponseMessageLength and an
' acknowledgment byte at index 4. Failures are reported as a logged error code, an OnErrorStatus
' event and a LogFalse text entry.
Imports System.IO.Ports
Imports ComPortLogControl.ComLogControl
Imports SyvaRa.Galdario_Objects
Imports SyvaRa.HSAC_Objects
Imports SyvaRa.SyvaRa
Imports ECM_Configuration_Manager
Imports MacroObjects

Partial Public Class CommManager

#Region "Private variables"
    ' Internal state objects
    ' RS232 data connected to the COM port directly to the I2C port of the CCD/HSAC controller.
    ' Any PI commands are ignored and no echo is expected from the PI when sending data from the COM port to the I2C port.

    ' System Error Library

#End Region

    ''' <summary>
    ''' Checks four blower constants against fixed ranges, turns each into the byte encoding of the
    ''' V1 Set_Blower_Constants command and sends them as a five-byte payload. It returns False on a
    ''' range error, a missing connection or passthrough, or a failed send.
    ''' </summary>
    Function SetBlowerConstantsV1( _
             ByVal A1 As Double, _
             ByVal A2 As Double, _
             ByVal A3 As Double, _
             ByVal A4 As Double) As Boolean

        ' The request buffer holds 257 bytes, but only the length passed to SendV1Command is sent,
        ' here five bytes.
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Blower_Constants
        Dim buffer(0 To 256) As Byte
        Dim bA1 As Byte
        Dim bA2 As Byte
        Dim bA3_LSB As Byte
        Dim bA3_MSB As Byte
        Dim bA4 As Byte
        Dim iA3 As Integer

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ' The return value of ConnectToPI is not used, so Connected is read again below and
            ' alone decides whether to go on.
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            ' PIPassthroughModeActive is read again after the attempt, so a failed switch ends the
            ' call before anything is sent.
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        ' Perform command parameter validation and setup
        If A1 > 2 Then
            ' LogFalse records the text, and its result is returned directly as the method's
            ' failure value.
            Return LogFalse("Failure: Blower Constant A1 cannot be > 2")
        ElseIf A1 < 1 Then
            Return LogFalse("Failure: Blower Constant A1 cannot be < 1")
        Else
            ' A1 in 1..2 maps linearly onto 0..255, rounding half up by adding 0.5 before Int. For
            ' example, 1.5 gives Int(127.5 + 0.5) = 128.
            bA1 = Int((A1 - 1) * 255 + 0.5)
        End If

        If A2 > 1 Then
            Return LogFalse("Failure: Blower Constant A2 cannot be > 1")
        ElseIf A2 < 0 Then
            Return LogFalse("Failure: Blower Constant A2 cannot be < 0")
        Else
            ' A2 in 0..1 maps onto 0..255 the same way. For example, 0.2 gives Int(51 + 0.5) = 51.
            bA2 = Int(A2 * 255 + 0.5)
        End If

        If A3 > 1 Then
            Return LogFalse("Failure: Blower Constant A3 cannot be > 1")
        ElseIf A3 <= 0 Then
            Return LogFalse("Failure: Blower Constant A3 cannot be < 0")
        Else
            ' A3 becomes log2(1/A3)/2 scaled by 4096, so A3 = 1 gives 0 and A3 = 0.5 gives 2048.
            ' For A3 = 0.7, log2(1.4286) = 0.5146, halved is 0.2573, and times 4096 is 1053.85,
            ' which Int truncates to 1053 (0x041D).
            iA3 = Int(System.Math.Log((1 / A3)) / System.Math.Log(2) / 2 * 4096)
            ' The mask 240 keeps only the upper four bits of the low byte. For 1053 (0x041D) the
            ' low byte sent is 0x10 = 16, and for 2048 it is 0.
            bA3_LSB = iA3 And 240
            ' The mask 65280 keeps bits 8..15, and dividing by 256 moves them down. For 1053 this
            ' gives 1024 / 256 = 4.
            bA3_MSB = Int((iA3 And 65280) / 256)
        End If

        If A4 > 1.99 Then
            Return LogFalse("Failure: Blower Constant A4 cannot be > 1.99")
        ElseIf A4 < 0 Then
            Return LogFalse("Failure: Blower Constant A4 cannot be < 0")
        Else
            ' A4 is halved before scaling so that the 0..1.99 range fits one byte. For example,
            ' 1.0 gives Int(127.5 + 0.5) = 128, and 1.99 gives Int(253.725 + 0.5) = 254.
            bA4 = Int(A4 * 255 / 2 + 0.5)
        End If

        ' The payload order is A1, A2, A3 low, A3 high, A4, and the length 5 passed below must
        ' match it.
        buffer(0) = bA1
        buffer(1) = bA2
        buffer(2) = bA3_LSB
        buffer(3) = bA3_MSB
        buffer(4) = bA4

        If SendV1Command(cmdOp, buffer, 5, True, Nothing) = False Then
            LogErrorMessage(ComErr.set_blower_constants_failure)
            ' The event carries a description looked up with ErrLib for the V1 protocol from
            ' buffer(3), together with the whole buffer, so handlers can inspect the raw bytes.
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            Return LogFalse("Set Blower Constants Failure")
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Sends the three speed-loop gains unchanged as a three-byte payload in KP, KI, KD order. The
    ''' Byte parameters already limit each gain to 0..255, so no further range check is made.
    ''' </summary>
    Function SetSpeedLoopConstantsV1( _
        ByVal KP As Byte, _
        ByVal KI As Byte, _
        ByVal KD As Byte) As Boolean

        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Speed_Loop_Constants
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If
        buffer(0) = KP
        buffer(1) = KI
        buffer(2) = KD

        If SendV1Command(cmdOp, buffer, 3, True, Nothing) = False Then
            LogErrorMessage(ComErr.set_speed_loop_constants_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            Return LogFalse("Set Speed Loop Constants Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Encodes an RPM demand as RPM × 22 in a little-endian 16-bit pair and sends it with the
    ''' Set_Speed command.
    ''' </summary>
    Function SetSpeedDemandV1(ByVal RPM As Single) As Boolean

        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Speed
        Dim buffer(0 To 256) As Byte
        Dim iSpeed As Integer

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If
        ' Assigning the Single product to an Integer rounds to the nearest whole number. For
        ' example, 1000 RPM gives 22000 = 0x55F0, which is sent as 0xF0 then 0x55. Only the low 16
        ' bits are sent, so the encoding covers up to about 2978 RPM.
        iSpeed = RPM * 22
        buffer(0) = iSpeed And 255
        buffer(1) = (iSpeed >> 8) And 255

        If SendV1Command(cmdOp, buffer, 2, True, Nothing) = False Then
            LogErrorMessage(ComErr.set_speed_demand_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            Return LogFalse("Set Speed Demand Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Encodes a torque demand given as a percent of full scale into a little-endian 16-bit value,
    ''' where 100 percent is 65535.
    ''' </summary>
    Function SetTorqueDemandV1(ByVal PercentMaxTorque As Single) As Boolean

        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Torque
        Dim buffer(0 To 256) As Byte

        Dim iTorque As Integer

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        ' For example, 50 percent gives 0.5 × 65535 = 32767.5, which the Integer conversion rounds
        ' to the even value 32768 (0x8000). The bytes sent are 0x00 then 0x80.
        iTorque = (PercentMaxTorque / 100) * 65535
        buffer(0) = iTorque And 255
        buffer(1) = (iTorque >> 8) And 255

        If SendV1Command(cmdOp, buffer, 2, True, Nothing) = False Then
            LogErrorMessage(ComErr.set_torque_demand_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            Return LogFalse("Set Torque Demand Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends the airflow demand with no scaling, as a little-endian 16-bit value.
    ''' </summary>
    Function SetAirFlowDemandV1(ByVal CFMValue As Int16) As Boolean
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Set_Airflow_Demand
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If
        ' Each byte is masked to 0..255 after the shift. For example, 500 (0x01F4) is sent as 0xF4
        ' then 0x01.
        buffer(0) = CFMValue And 255
        buffer(1) = (CFMValue >> 8) And 255

        If SendV1Command(cmdOp, buffer, 2, True, Nothing) = False Then
            LogErrorMessage(ComErr.set_airflow_demand_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            Return LogFalse("Set Airflow Demand Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Requests the current speed with an empty payload and converts the reply back to RPM. It
    ''' returns 0 when the connection, the passthrough mode or the send fails.
    ''' </summary>
    Function RequestSpeedV1() As Integer
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Speed
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        ' With a payload length of 0, only the command goes out, and the answer is read from
        ' RcvBuf afterwards.
        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_speed_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Speed Failure")
            Return 0
        Else
            ' The data starts at RcvBuf(4), low byte first. For example, 0xF0 and 0x55 give 22000,
            ' and 22000 / 22 = 1000 RPM. This is the inverse of SetSpeedDemandV1, and the quotient
            ' is rounded to Integer on return.
            Return ((RcvBuf(5) * 256 + RcvBuf(4)) / 22)
        End If
    End Function

    ''' <summary>
    ''' Returns the one revision byte the controller sends at RcvBuf(5), or 0 on any failure.
    ''' </summary>
    Function RequestControllerRevisionV1() As Integer
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Control_Rev
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_controller_revision_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Controller Revision Failure")
            Return 0
        Else
            Return RcvBuf(5)
        End If
    End Function

    ''' <summary>
    ''' Returns the controller type byte at RcvBuf(4), or 0 on any failure, using the same exchange
    ''' as the other single-byte queries.
    ''' </summary>
    Function RequestControllerTypeV1() As Integer
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Control_Type
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_controller_type_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Controller Type Failure")
            Return 0
        Else
            Return RcvBuf(4)
        End If
    End Function

    ''' <summary>
    ''' Returns the raw status byte at RcvBuf(4) without decoding it into flags, or 0 on any
    ''' failure.
    ''' </summary>
    Function RequestStatusV1() As Integer
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Status_Byte
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_status_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Status Failure")
            Return 0
        Else
            Return RcvBuf(4)
        End If
    End Function

    ''' <summary>
    ''' Returns the history byte at RcvBuf(4), or 0 on any failure. Only this one byte of the reply
    ''' is passed back to the caller.
    ''' </summary>
    Function RequestHistoryV1() As Integer
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_History_Block
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_history_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request History Failure")
            Return 0
        Else
            Return RcvBuf(4)
        End If
    End Function

    ''' <summary>
    ''' Reads the 16-bit torque value from RcvBuf(4..5) and reports it as a percent of 65535,
    ''' reversing the encoding of SetTorqueDemandV1.
    ''' </summary>
    Function RequestTorqueV1() As Single
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Torque
        Dim buffer(0 To 256) As Byte

        Dim iResult As Integer
        Dim dResult As Single

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_torque_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Torque Failure")
            Return 0
        Else
            ' The high byte at index 5 is shifted up by multiplying by 256 and then ORed with the
            ' low byte at index 4. For example, 0x80 and 0x00 give 32768.
            iResult = RcvBuf(5)
            iResult = iResult * 256
            iResult = iResult Or RcvBuf(4)
            ' Converts the raw value back to percent of 0 to 65535. The result is stored in a
            ' Single, so fractions of a percent are kept. For example, 32768 gives about 50.
            dResult = 100 * (iResult / 65535)
            Return dResult
        End If
    End Function

    ''' <summary>
    ''' Builds a 32-bit serial value from four reply bytes and returns it formatted by HextoBase36.
    ''' Any failure returns the string "0".
    ''' </summary>
    Function RequestSerialNumberV1() As String

        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Serial_Number
        Dim buffer(0 To 256) As Byte

        Dim iResult As Integer

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return "0"
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return "0"
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_serial_number_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Serial Number Failure")
            Return "0"
        Else

            ' Unlike the other V1 replies, this value is assembled most significant byte first,
            ' from RcvBuf(4) to RcvBuf(7). For example, bytes 0x01, 0x02, 0x03, 0x04 give
            ' 0x01020304, and a first byte of 0x80 or more sets the sign bit of the Integer.
            iResult = RcvBuf(4)
            iResult = iResult << 8
            iResult = iResult Or RcvBuf(5)
            iResult = iResult << 8
            iResult = iResult Or RcvBuf(6)
            iResult = iResult << 8
            iResult = iResult Or RcvBuf(7)

            Return HextoBase36(iResult)
        End If
    End Function

    ''' <summary>
    ''' Requests a temperature measurement and converts the raw 16-bit reply with a fixed offset and
    ''' divisor. It returns 0 on any failure.
    ''' </summary>
    Function RequestTemperatureV1() As Single
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Temperature_Measurement
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If

        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_temperature_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Temperature Failure")
            Return 0
        Else
            ' The raw value (high byte at index 5) plus 1070 is divided by 353.08, and CInt then
            ' rounds the result to a whole number. For example, raw 10000 gives 11070 / 353.08 =
            ' 31.35, which is returned as 31.
            Return CInt(((CInt(RcvBuf(5)) << 8 Or RcvBuf(4)) + 1070) / 353.08)
        End If
    End Function

    ''' <summary>
    ''' Requests a voltage measurement and scales the raw 16-bit reply by VOLTAGE_FACTOR. It returns
    ''' 0 on any failure.
    ''' </summary>
    Function RequestVoltageV1() As Single
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Voltage_Measurement
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return 0
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return 0
        End If


        If SendV1Command(cmdOp, buffer, 0, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_voltage_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Voltage Failure")
            Return 0
        Else
            ' The multiplication binds tighter than Or, so this is the high byte times 256, then
            ' ORed with the low byte.
            Dim iVoltage As Integer = (RcvBuf(5) * 256 Or RcvBuf(4))
            Dim dVoltage As Double = iVoltage * VOLTAGE_FACTOR
            ' The Double result is narrowed to the Single return type.
            Return dVoltage
        End If
    End Function

    ''' <summary>
    ''' Fetches several measurements in one V1 exchange and decodes consecutive 16-bit pairs from
    ''' RcvBuf into a MultipleReadings value, adding a CFM figure from a separate call. It returns
    ''' Nothing on a connection, passthrough or send failure.
    ''' </summary>
    Function RequestMultReadingsV1() As MultipleReadings
        Dim cmdOp As Protocol_V1.t_commands = Protocol_V1.t_commands.Request_Multiple_Readings
        Dim buffer(0 To 256) As Byte

        Dim MotorReadings As MultipleReadings

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return Nothing
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return Nothing
        End If


        ' The one payload byte is the mask that selects which readings the controller returns, and
        ' the fixed byte positions decoded below depend on it.
        buffer(0) = Protocol_V1.Multiple_ReadingsMask

        If SendV1Command(cmdOp, buffer, 1, True, Nothing) = False Then
            LogErrorMessage(ComErr.request_multiple_readings)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V1", buffer(3)), buffer)
            LogFalse("Request Multiple Motor Readings Failure")
            Return Nothing
        End If
        With MotorReadings
            ' Each pair has its high byte at the even index and its low byte just below it: torque
            ' 5/6, speed 7/8, temperature 9/10, volts 11/12, demand slew 13/14, input watts 15/16
            ' and shaft watts 17/18.
            .Torque = RcvBuf(6)                        ' Get Torque
            .Torque = CInt(.Torque) << 8               ' Shift Left 8 bits
            .Torque = (CInt(.Torque) Or RcvBuf(5))     ' Get Torque LSB and OR them together
            ' This uses the same percent-of-65535 scaling as RequestTorqueV1.
            .Torque = 100 * (.Torque / 65535)

            .Speed = RcvBuf(8)                        ' Get Speed
            .Speed <<= 8                            ' Shift Left 8 bits
            ' This uses the same divide-by-22 conversion to RPM as RequestSpeedV1.
            .Speed = (.Speed Or CInt(RcvBuf(7))) / 22 ' Get Speed LSB and OR them together

            .Temperature = RcvBuf(10)
            .Temperature <<= 8
            ' This uses the same offset and divisor as RequestTemperatureV1, but CInt here wraps
            ' only the sum, so the quotient itself is not rounded at this step.
            .Temperature = CInt((.Temperature Or CInt(RcvBuf(9))) + 1070) / 353.08

            .Volts = RcvBuf(12)
            .Volts <<= 8
            ' The voltage is scaled by VOLTAGE_FACTOR, as in RequestVoltageV1. Demand slew and
            ' input watts below are kept as raw counts.
            .Volts = (.Volts Or RcvBuf(11)) * VOLTAGE_FACTOR

            .DemandSlew = RcvBuf(14)
            .DemandSlew <<= 8
            .DemandSlew = (.DemandSlew Or RcvBuf(13))

            .InputWatts = RcvBuf(16)
            .InputWatts <<= 8
            .InputWatts = (.InputWatts Or RcvBuf(15))

            .ShaftWatts = RcvBuf(18)
            .ShaftWatts <<= 8
            ' Shaft watts is the only power figure divided down, by 5. For example, raw 1000 gives
            ' 200.
            .ShaftWatts = (.ShaftWatts Or CInt(RcvBuf(17))) / 5

            ' The CFM value does not come from this reply. It is element 1 of the array returned
            ' by TIBGetMotorRPM_CFM, which is a further exchange with the controller.
            .CFM = CSng(TIBGetMotorRPM_CFM()(1))

            Return MotorReadings
        End With

    End Function


    ''' <summary>
    ''' Confirm the presence of a compatible centrifugal motor
    ''' </summary>
    Function IsRBCECMMotorV2(ByVal txtControlRev As String, _
                             ByVal txtSerialNum As String, _
                             ByVal txtControlType As String, _
                             Optional ByVal device_Addr As Byte = 0) As Boolean

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        ' The challenge is built from the current time, with each part's decimal digits read as
        ' hex. For example, second 45 gives Val("&H45&") = 69, so a time part from 0 to 59 always
        ' fits in a byte.
        Dim buff(0 To 7) As Byte
        buff(0) = Val("&H" & Second(Now()) & "&")
        buff(1) = Val("&H" & Month(Now()) & "&")
        buff(2) = Val("&H" & Minute(Now()) & "&")
        '   Take the value of the last 2 digits of the current year
        buff(3) = Val("&H" & Format(Now, "yy") & "&")
        buff(4) = Val("&H" & Day(Now()) & "&")
        buff(5) = Val("&H" & Hour(Now()) & "&")
        Dim strMsg As String = ""
        ' The six challenge bytes are copied one character each into a string so that
        ' AddPartialChecksum can work on them. The characters it leaves at positions 6 and 7
        ' become the last two payload bytes.
        For i As Int32 = 0 To 5
            strMsg &= ChrW(CInt(buff(i)))
        Next
        strMsg = AddPartialChecksum(strMsg)
        buff(6) = CByte(AscW(strMsg.Substring(6, 1)))
        buff(7) = CByte(AscW(strMsg.Substring(7, 1)))

        Dim buffer(0 To 256) As Byte
        Dim CommandCode As Protocol_V2.t_commands = Protocol_V2.t_commands.Request_SW_Key
        Dim expectedResponseBytesCount As Int16
        ' The eight-byte challenge goes out in buff, and the reply is then collected into the
        ' separate buffer with GetReply.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, CommandCode, buff, 8, False, Nothing)

        expectedResponseBytesCount = Protocol_V2.ResponseMessageLength(CommandCode)
        ' BytesRead is a class member, not a local, so other members can see this count after the
        ' call.
        BytesRead = GetReply(buffer, expectedResponseBytesCount, 0)
        ' Or evaluates both tests. The reply must have the full expected length and byte 4 must
        ' equal 163, or validation fails before any checksum work.
        If BytesRead <> expectedResponseBytesCount _
          Or buffer(4) <> 163 Then
            LogErrorMessage(ComErr.zalvolor_motor_validation_failure)
            RaiseEvent OnErrorStatus(Me, "ZALVOLOR Motor Validation Failure", buffer)
            Return LogFalse("ZALVOLOR Motor Validation Failure")
        End If

        ' The low three bits of the first challenge character choose a position from 1 to 8 in
        ' strMsg. For example, a first byte of 69 gives (69 And 7) + 1 = 6, which is the sixth
        ' character, the hour byte.
        Dim iDevCode As Int32 = (AscW(Left(strMsg, 1)) And 7) + 1
        Dim strDevChk As String = Mid(strMsg, iDevCode, 1)
        ' CInt throws if txtControlRev is not numeric text, and the same applies to txtControlType
        ' below.
        Dim strID As String = ChrW(CInt(txtControlRev))
        Dim iHighSerNum As Int32
        Dim iLowSerNum As Int32
        Dim i0 As Int32, i1 As Int32
        ' Base36toHex splits the trimmed serial text into four values returned by reference. Two
        ' of them follow the revision character, and the other two follow the fixed "C" character.
        Base36toHex(Trim(txtSerialNum), iHighSerNum, iLowSerNum, i0, i1)
        strID &= ChrW(iHighSerNum)
        strID &= ChrW(iLowSerNum)
        strID &= "" & ChrW(&HF)
        strID &= strDevChk
        strID &= "" & ChrW(Asc("C"))
        strID &= ChrW(i0)
        strID &= ChrW(i1)
        ' The string ends with reply bytes 5 and 6, making 11 characters in all: revision, two
        ' serial parts, &HF, the chosen challenge character, "C", two more serial parts, control
        ' type and the two reply bytes.
        strID &= ChrW(CInt(txtControlType)) & ChrW(buffer(5)) & ChrW(buffer(6))

        ' The motor is accepted only when ValidMsgChecksum returns True for this string, and
        ' otherwise the same failure report as above is made.
        If ValidMsgChecksum(strID) Then Return True

        LogErrorMessage(ComErr.zalvolor_motor_validation_failure)
        RaiseEvent OnErrorStatus(Me, "ZALVOLOR Motor Validation Failure", buffer)
        Return LogFalse("ZALVOLOR Motor Validation Failure")

    End Function


    ''' <summary>
    ''' Sends the V2 Start_Motor command to device_Addr with no payload. It succeeds when the reply
    ''' has the length Protocol_V2.ResponseMessageLength gives and byte 4 equals 107.
    ''' </summary>
    Function StartMotorV2(Optional ByVal device_Addr As Byte = 0) As Boolean

        Dim commandCode As Protocol_V2.t_commands = Protocol_V2.t_commands.Start_Motor
        Dim expectedResponseBytesCount As Int16
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        ' The same buffer is used for the request and the reply, so after GetReply it holds the
        ' controller's answer.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, commandCode, buffer, 0, True, Nothing)

        expectedResponseBytesCount = Protocol_V2.ResponseMessageLength(commandCode)
        ' Or evaluates both tests. On failure, byte 5 of the reply is passed to ErrLib.Lookup for
        ' the V2 protocol to describe the error in the event.
        If GetReply(buffer, expectedResponseBytesCount, 0) <> expectedResponseBytesCount _
          Or buffer(4) <> 107 Then
            LogErrorMessage(ComErr.start_motor_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", buffer(5)), buffer)
            Return LogFalse("Start Motor Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Performs the same exchange as StartMotorV2 with the Stop_Motor command, and 107 at byte 4 is
    ''' again the accepted reply.
    ''' </summary>
    Function StopMotorV2(Optional ByVal device_Addr As Byte = 0) As Boolean

        Dim commandCode As Protocol_V2.t_commands = Protocol_V2.t_commands.Stop_Motor
        Dim expectedResponseBytesCount As Int16
        Dim buffer(0 To 256) As Byte

        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, commandCode, buffer, 0, True, Nothing)

        expectedResponseBytesCount = Protocol_V2.ResponseMessageLength(commandCode)

        If GetReply(buffer, expectedResponseBytesCount, 0) <> expectedResponseBytesCount _
          Or buffer(4) <> 107 Then
            LogErrorMessage(ComErr.stop_motor_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", buffer(5)), buffer)
            Return LogFalse("Stop Motor Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends a BrakeSetting as a one-byte V2 payload. Unlike start and stop, success here needs
    ''' byte 4 of the reply to echo the command code.
    ''' </summary>
    Function SetBrakeV2(ByVal Brake As BrakeSetting, Optional ByVal device_Addr As Byte = 0) As Boolean

        Dim commandCode As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Brake
        Dim expectedResponseBytesCount As Int16
        Dim buffer(0 To 256) As Byte
        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        ' The numeric value of the enum becomes the single payload byte.
        buffer(0) = Brake
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, commandCode, buffer, 1, True, Nothing)

        expectedResponseBytesCount = Protocol_V2.ResponseMessageLength(commandCode)

        If GetReply(buffer, expectedResponseBytesCount, 0) <> expectedResponseBytesCount _
          Or buffer(4) <> commandCode Then
            LogErrorMessage(ComErr.set_brake_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", buffer(5)), buffer)
            Return LogFalse("Set Brake Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends a RotDirs value as a one-byte V2 payload, and success needs the expected reply length
    ''' and the command code echoed at byte 4.
    ''' </summary>
    Function SetRotationV2(ByVal Rotation As RotDirs, Optional ByVal device_Addr As Byte = 0) As Boolean

        Dim commandCode As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Rotation
        Dim expectedResponseBytesCount As Int16
        Dim buffer(0 To 256) As Byte
        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If
        buffer(0) = Rotation
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, commandCode, buffer, 1, True, Nothing)

        expectedResponseBytesCount = Protocol_V2.ResponseMessageLength(commandCode)

        If GetReply(buffer, expectedResponseBytesCount, 0) <> expectedResponseBytesCount _
          Or buffer(4) <> commandCode Then
            LogErrorMessage(ComErr.set_rotation_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", buffer(5)), buffer)
            Return LogFalse("Set Rotation Failure")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends a PercentCutBackSlope value as a one-byte V2 payload, using the same reply check as
    ''' SetBrakeV2 and SetRotationV2.
    ''' </summary>
    Function SetCutbackSlopeV2(ByVal Slope As PercentCutBackSlope, Optional ByVal device_Addr As Byte = 0) As Boolean

        Dim commandCode As Protocol_V2.t_commands = Protocol_V2.t_commands.Set_Cutback_Slope
        Dim expectedResponseBytesCount As Int16
        Dim buffer(0 To 256) As Byte
        ' Use the PI passthrough buffer mode to send messages to the controller
        If Connected = False Then
            ConnectToPI(True, False)
        End If
        If Connected = False Then
            Return False
        ElseIf PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
            If PIPassthroughModeActive = False Then Return False
        End If

        ' Masking with 255 before CByte keeps only the low byte, so the conversion cannot
        ' overflow. For example, a value of 300 would be sent as 44.
        buffer(0) = CByte(Slope And 255)
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, commandCode, buffer, 1, True, Nothing)

        expectedResponseBytesCount = Protocol_V2.ResponseMessageLength(commandCode)

        If GetReply(buffer, expectedResponseBytesCount, 0) <> expectedResponseBytesCount _
          Or buffer(4) <> commandCode Then
            LogErrorMessage(ComErr.set_cutback_slope_failure)
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", buffer(5)), buffer)
            Return LogFalse("Set Cutback Slope Failure")
        Else
            Return True
        End If
    End Function



End Class
