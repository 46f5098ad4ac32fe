''' <summary>
''' Defines the V1 wire vocabulary: one-byte command opcodes, one-byte error codes with readable
''' descriptions, and shared marker bytes (exception, ACK, CMD, DAT). ResponseMessageLength gives
''' the expected reply size per command. CheckMessageLength compares a received buffer against the
''' total length carried in byte 1. Checksum produces a 16-bit additive sum split into low and high
''' bytes. Every member is Shared and stateless.
''' </summary>
Public Class Protocol_V1
    Public Enum t_commands As Byte
        ''' <summary>
        ''' This value is written in decimal, unlike the hex values around it. It is 86, that is
        ''' &amp;H56, which does not clash with any other command.
        ''' </summary>
        Request_Micro_Program_Version = 86
        Request_Control_Rev = &H49
        Request_Control_Type = &H4A
        Request_Multiple_Readings = &HA2
        Request_Serial_Number = &H4E
        Request_Speed = &H53
        Request_Torque = &H54
        Request_Status_Byte = &H59
        Request_Temperature_Measurement = &H5B
        Request_Voltage_Measurement = &H57
        Request_History_Block = &H48
        Set_Airflow_Demand = &H44
        Set_Max_CFM = &H4D
        Set_Brake = &H42
        Set_Rotation = &H52
        Set_Slew_Rate = &H46
        Set_Blower_Constants = &H41
        Set_Cutback_Slope = &H50
        Set_Speed_Limit = &H4C
        Set_Speed = &H4F
        Set_Torque = &H28
        Start_Motor = &H47
        Stop_Motor = &H51
        Request_SW_Key = &HA3
        Set_Speed_Loop_Constants = &H4B
    End Enum
    ''' <summary>
    ''' Some error codes share values with commands: WAIT and Request_Voltage_Measurement are both
    ''' &amp;H57, and OFLO and Set_Speed are both &amp;H4F. The two enums therefore cannot be merged
    ''' into one lookup.
    ''' </summary>
    Public Enum t_error_codes As Byte
        NAK = &H3E
        RNG = &H5E
        XOF = &H58
        OFLO = &H4F
        WAIT = &H57
        RUNX = &H23
        VERX = &H2A
        CMDX = &H2D
    End Enum
    ''' <summary>
    ''' These are Shared and not ReadOnly, so one value applies to every caller in the process.
    ''' </summary>
    Public Shared ExceptionResponse As Byte = &H21
    Public Shared ACK As Byte = &H6B
    Public Shared CMD As Byte = &H63
    Public Shared DAT As Byte = &H64
    Public Shared Multiple_ReadingsMask As Byte = &H7F
    ''' <summary>
    ''' Always 1 for this protocol class.
    ''' </summary>
    Public Shared Function ProtocolVersion() As Byte
        Return 1
    End Function
    Public Shared Function CheckMessageLength(msgBuf() As Byte, bufLen As Integer) As Boolean
        Dim expectedLen As Integer = 0
        If bufLen < 4 Then Return False
        ' Byte 1 carries the frame's full length. A 9-byte buffer passes only if byte 1 is 9.
        ' Buffers shorter than 4 bytes are rejected before any read.
        expectedLen = msgBuf(1)
        If bufLen <> expectedLen Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Request_Multiple_Readings, Request_Temperature_Measurement and Request_Voltage_Measurement
    ''' have no case, so like any other unlisted value they return Nothing.
    ''' </summary>
    Public Shared Function CommandAsString(cmd As t_commands) As String
        Select Case cmd
            Case t_commands.Request_Micro_Program_Version
                Return "Request_Micro_Program_Version"
            Case t_commands.Request_Control_Rev
                Return "Request_Control_Rev"
            Case t_commands.Request_Control_Type
                Return "Request_Control_Type"
            Case t_commands.Request_Serial_Number
                Return "Request_Serial_Number"
            Case t_commands.Request_Speed
                Return "Request_Speed"
            Case t_commands.Request_Torque
                Return "Request_Torque"
            Case t_commands.Request_Status_Byte
                Return "Request_Status_Byte"
            Case t_commands.Request_History_Block
                Return "Request_History_Block"
            Case t_commands.Set_Airflow_Demand
                Return "Set_Airflow_Demand"
            Case t_commands.Set_Max_CFM
                Return "Set_Max_CFM"
            Case t_commands.Set_Brake
                Return "Set_Brake"
            Case t_commands.Set_Rotation
                Return "Set_Rotation"
            Case t_commands.Set_Slew_Rate
                Return "Set_Slew_Rate"
            Case t_commands.Set_Blower_Constants
                Return "Set_Blower_Constants"
            Case t_commands.Set_Cutback_Slope
                Return "Set_Cutback_Slope"
            Case t_commands.Set_Speed_Limit
                Return "Set_Speed_Limit"
            Case t_commands.Set_Torque
                Return "Set_Torque"
            Case t_commands.Set_Speed
                Return "Set Speed"
            Case t_commands.Start_Motor
                Return "Start_Motor"
            Case t_commands.Stop_Motor
                Return "Stop_Motor"
            Case t_commands.Request_SW_Key
                Return "Request Software Key"
            Case t_commands.Set_Speed_Loop_Constants
                Return "Set Speed Loop Constants"
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Start_Motor and Stop_Motor expect only 2 bytes, well under the 8 or more of every other
    ''' listed command.
    ''' </summary>
    Public Shared Function ResponseMessageLength(cmd As t_commands) As Integer
        Select Case cmd
            Case t_commands.Request_Micro_Program_Version
                Return 8
            Case t_commands.Request_Control_Rev
                Return 9
            Case t_commands.Request_Control_Type
                Return 9
            Case t_commands.Request_Serial_Number
                Return 11
            Case t_commands.Request_Speed
                Return 9
            Case t_commands.Request_Torque
                Return 9
            Case t_commands.Request_Status_Byte
                Return 8
            Case t_commands.Request_History_Block
                Return 9
            Case t_commands.Set_Airflow_Demand
                Return 9
            Case t_commands.Set_Max_CFM
                Return 9
            Case t_commands.Set_Brake
                Return 8
            Case t_commands.Set_Rotation
                Return 8
            Case t_commands.Set_Slew_Rate
                Return 8
            Case t_commands.Set_Blower_Constants
                Return 12
            Case t_commands.Set_Cutback_Slope
                Return 8
            Case t_commands.Set_Speed_Limit
                Return 8
            Case t_commands.Set_Torque
                Return 9
            Case t_commands.Set_Speed
                Return 9
            Case t_commands.Start_Motor
                Return 2
            Case t_commands.Stop_Motor
                Return 2
            Case t_commands.Request_SW_Key
                Return 8
            Case t_commands.Set_Speed_Loop_Constants
                Return 11

            Case t_commands.Request_Multiple_Readings
                Return 20
            ' Request_Temperature_Measurement and Request_Voltage_Measurement have no case, so
            ' asking for them throws InvalidEnumArgumentException just like an out-of-range value.
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function

    Public Shared Function ErrorCodeAsString(errcode As t_error_codes) As String
        Select Case errcode
            Case t_error_codes.NAK
                Return "Parity, Framing or Checksum error"
            Case t_error_codes.RNG
                Return "Operand out of legal range"
            Case t_error_codes.XOF
                Return "Buffer Full"
            Case t_error_codes.OFLO
                Return "Buffer Overrun"
            Case t_error_codes.WAIT
                Return "Command cannot be executed now."
            Case t_error_codes.RUNX
                Return "Running Parameters not complete."
            Case t_error_codes.VERX
                Return "Protocol Version not valid"
            Case t_error_codes.CMDX
                Return "Unrecognized Command"
            Case Else
                Return Nothing
        End Select
    End Function
    Public Shared Sub Checksum(message() As Byte, sz As Integer, ByRef ChkLow As Byte, ByRef ChkHigh As Byte)
        Dim total As Integer = 0
        ' Bytes 0 through sz inclusive are summed as plain Integers with no modulus. sz is
        ' therefore the last index covered.
        For i As Integer = 0 To sz
            total = total + CType(message(i), Integer)
        Next
        ' Low byte is total Mod 256 and high byte is the floored total / 256. For example, a total
        ' of 300 gives ChkLow 44 and ChkHigh 1.
        ChkLow = Convert.ToByte(total Mod 256)
        ' Convert.ToByte throws OverflowException once the total reaches 65536, since total / 256
        ' would then be 256 or more.
        ChkHigh = Convert.ToByte(Int(total / 256))
    End Sub
End Class
