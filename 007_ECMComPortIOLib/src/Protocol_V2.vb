' Shared helpers describe one version of a byte-oriented motor-control message format. Enums name
' the device, command, error and message-category byte values, and the functions build, size and
' verify messages around those values. Preamble packs a device code and a category into one byte,
' and ResponseMessageLength gives the expected reply size for each command. CheckMessageLength
' compares a received count with the length byte at index 1, and Checksum derives two check bytes
' from running sums modulo 255. The AsString functions turn enum values into display text, and
' apart from two writable shared bytes nothing keeps state.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Public Class Protocol_V2

    ''' <summary>
    ''' Device codes fill the upper four bits of the preamble; every value here is at most 7, so
    ''' shifting left by 4 stays within a byte (7 &lt;&lt; 4 = 112).
    ''' </summary>
    Public Enum t_device_codes As Byte
        Outdoor_Fan = 4
        Draft_Inducer = 5
        Blower = 6
        All_Devices = 7
        Comm_Frig = 3
    End Enum

    ''' <summary>
    ''' Set_Speed and Set_Speed_Demand share the value 79, so a Select Case matches the first case
    ''' for 79, which below is always Set_Speed_Demand: CommandAsString(Set_Speed) gives
    ''' "Set_Speed_Demand" and its reply length is 10.
    ''' </summary>
    Public Enum t_commands As Byte
        Request_Demand = 69        'Current airflow or pressure for blower/draft inducer.
        Request_Micro_Program_Version = 86  '(Byte 0: Major Version, Byte 1: Minor Version)
        Request_History_Word = 72
        Request_Control_Rev = 73
        Request_Control_Type = 74
        Request_Multiple_Readings = &HA2  'Readings for numerous parameters.
        Request_Serial_Number = 78  'Reads the Electronic Control serial number.
        Request_Speed = 83          'Speed in RPM
        Request_Torque = 84
        Request_Status_Byte = 89
        Request_Temperature_Measurement = 91 'Reads the EC temperature
        Request_Voltage_Measurement = 87    'Input Voltage

        Set_Airflow_Demand = 68     'Current airflow demand
        Set_Brake = 66              '(0: Disable Brake, 1: Enable Brake.)
        Set_Speed_Demand = 79
        Set_Max_CFM = 77
        Set_Rotation = 82
        Set_Slew_Rate = 70

        Set_Blower_Constants = 65
        Set_Cutback_Slope = 80
        Set_Speed_Limit = 76        'Sets the speed limit.
        Set_Torque = &H28
        Set_Speed = 79

        Start_Motor = 71            '(0: Stop Motor, 1: Start Motor)
        Stop_Motor = 81
        Request_SW_Key = &HA3       'Authentication Key
        Set_Speed_Loop_Constants = 75

        'Profile Commands
        Store_Profile_In_Buffer_Page = &H81      'Ventilation Profile
        Execute_Script_Command = &H7E
        Load_And_Execute_Profile = &H7A
        Set_Address = 88
        Set_Address_Conditional = 67
        Set_Pulse_Time_Scale = &H82
        Set_Pulse_Amplitude_Scale = &H7D
        Read_Pulse_Profile_Catalog = &H83

    End Enum

    Public Enum t_error_codes As Byte
        RNG = &H5E
        XOF = &H58
        OFLO = &H4F
        WAIT = &H57
        RUNX = &H23
        VERX = &H2A
        CMDX = &H2D
    End Enum

    ''' <summary>
    ''' Categories fill the lower four bits of the preamble; 1, 2 and 4 each fit there and never
    ''' carry into the device-code bits.
    ''' </summary>
    Public Enum t_message_category As Byte
        CM = &H1
        RP = &H4
        CMS = &H2
    End Enum
    ''' <summary>
    ''' Shared and not ReadOnly, so any code can change this value for every user of the class.
    ''' </summary>
    Public Shared ExceptionResponse As Byte = &H64     ' 100 decimal
    ''' <summary>
    ''' ANDing a byte with 127 keeps its low seven bits and clears the top bit; like
    ''' ExceptionResponse it is shared and writable.
    ''' </summary>
    Public Shared Multiple_ReadingsMask As Byte = &H7F   ' 127 decimal

    ''' <summary>
    ''' Builds the first message byte as device code times 16 plus category. Example: Blower (6)
    ''' with CM (1) gives 96 + 1 = 97; the largest listed pair, All_Devices with RP, gives 112 + 4 =
    ''' 116, so the Byte arithmetic stays in range for every listed value.
    ''' </summary>
    Public Shared Function Preamble(ByVal device_code As t_device_codes, ByVal message_category As t_message_category) As Byte
        Return CByte((CByte(device_code) << 4) + CByte(message_category))
    End Function

    ''' <summary>
    ''' Returns the constant 2; nothing else in this class reads it.
    ''' </summary>
    Public Shared Function ProtocolVersion() As Byte
        Return 2
    End Function

    ''' <summary>
    ''' Most strings copy the enum name, later ones use spaces, and Request_SW_Key reads as
    ''' "Request_Software_Key", so the text cannot be parsed back into the enum. Any value without a
    ''' case, including an arbitrary byte cast to the enum, returns Nothing.
    ''' </summary>
    Public Shared Function CommandAsString(ByVal cmd As t_commands) As String
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return "Request_Control_Rev"
            Case t_commands.Request_Control_Type
                Return "Request_Control_Type"
            Case t_commands.Request_Demand
                Return "Request_Demand"
            Case t_commands.Request_History_Word
                Return "Request_History_Word"
            Case t_commands.Request_Micro_Program_Version
                Return "Request_Micro_Program_Version"
            Case t_commands.Request_Multiple_Readings
                Return "Request_Multiple_Readings"
            Case t_commands.Request_Serial_Number
                Return "Request_Serial_Number"
            Case t_commands.Request_Speed
                Return "Request_Speed"
            Case t_commands.Request_Torque
                Return "Request_Torque"
            Case t_commands.Request_Voltage_Measurement
                Return "Request_Voltage_Measurement"
            Case t_commands.Request_Status_Byte
                Return "Request_Status_Byte"
            Case t_commands.Set_Airflow_Demand
                Return "Set_Airflow_Demand"
            Case t_commands.Set_Blower_Constants
                Return "Set_Blower_Constants"
            Case t_commands.Set_Brake
                Return "Set_Brake"
            Case t_commands.Set_Cutback_Slope
                Return "Set_Cutback_Slope"
            Case t_commands.Set_Max_CFM
                Return "Set_Max_CFM"
            Case t_commands.Set_Rotation
                Return "Set_Rotation"
            Case t_commands.Set_Slew_Rate
                Return "Set_Slew_Rate"
            Case t_commands.Set_Speed_Demand
                Return "Set_Speed_Demand"
            Case t_commands.Set_Speed_Limit
                Return "Set_Speed_Limit"
            Case t_commands.Set_Torque
                Return "Set_Torque"
            Case t_commands.Start_Motor
                Return "Start_Motor"
            Case t_commands.Stop_Motor
                Return "Stop_Motor"
            Case t_commands.Request_SW_Key
                Return "Request_Software_Key"
            Case t_commands.Set_Speed_Loop_Constants
                Return "Set Speed Loop Constants"
            Case t_commands.Store_Profile_In_Buffer_Page
                Return "Store Profile In Buffer Page"
            Case t_commands.Execute_Script_Command
                Return "Execute Script Command"
            Case t_commands.Load_And_Execute_Profile
                Return "Load and Execute Profile"
            Case t_commands.Set_Address
                Return "Set Address"
            Case t_commands.Set_Address_Conditional
                Return "Set Address Conditional"
            Case t_commands.Set_Pulse_Time_Scale
                Return "Set Pulse Time Scale"
            Case t_commands.Set_Pulse_Amplitude_Scale
                Return "Set Pulse Amplitude Scale"
            Case t_commands.Read_Pulse_Profile_Catalog
                Return "Read Pulse Profile Catalog"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns the total byte count expected in the reply to cmd, written as a sum of parts. Totals
    ''' range from 8 (Start_Motor, Stop_Motor, Store_Profile_In_Buffer_Page, Execute_Script_Command)
    ''' to 23 (Request_Multiple_Readings); for example, Request_Speed gives 2 + 4 + 2 + 2 = 10.
    ''' </summary>
    Public Shared Function ResponseMessageLength(ByVal cmd As t_commands) As Integer
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Temperature_Measurement
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Control_Type
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Demand
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_History_Word
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Micro_Program_Version
                Return 2 + 3 + 2 + 2
            Case t_commands.Request_Serial_Number
                Return 2 + 6 + 2 + 2
            Case t_commands.Request_Multiple_Readings
                Return 2 + 17 + 2 + 2
            Case t_commands.Request_Speed
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Torque
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Voltage_Measurement
                Return 2 + 4 + 2 + 2
            Case t_commands.Request_Status_Byte
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Airflow_Demand
                Return 2 + 4 + 2 + 2
            Case t_commands.Set_Blower_Constants
                Return 2 + 2 + 5 + 2 + 2
            Case t_commands.Set_Brake
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Cutback_Slope
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Max_CFM
                Return 2 + 4 + 2 + 2
            Case t_commands.Set_Rotation
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Slew_Rate
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Speed_Demand
                Return 2 + 4 + 2 + 2
            Case t_commands.Set_Speed_Limit
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Torque
                Return 2 + 4 + 2 + 2
            Case t_commands.Start_Motor
                Return 2 + 2 + 2 + 2
            Case t_commands.Stop_Motor
                Return 2 + 2 + 2 + 2
            Case t_commands.Request_SW_Key
                Return 2 + 4 + 2 + 2
            Case t_commands.Set_Speed_Loop_Constants
                Return 2 + 3 + 2 + 2 + 2

                ' Profile-related command responses
            Case t_commands.Store_Profile_In_Buffer_Page
                Return 2 + 2 + 2 + 2
            Case t_commands.Execute_Script_Command
                Return 2 + 2 + 2 + 2
            Case t_commands.Load_And_Execute_Profile
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Address
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Address_Conditional
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Pulse_Time_Scale
                Return 2 + 3 + 2 + 2
            Case t_commands.Set_Pulse_Amplitude_Scale
                Return 2 + 4 + 2 + 2
            Case t_commands.Read_Pulse_Profile_Catalog
                Return 2 + 4 + 2 + 2
            Case Else
                ' A byte value with no case here, such as one cast in from received data, raises
                ' InvalidEnumArgumentException instead of yielding a length, so callers must catch
                ' it or pass only listed commands.
                Throw New InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' Accepts a buffer only when bufLen is at least 4 and equals the length byte at index 1, so
    ''' that byte counts the whole message. Example: bufLen 10 with msgBuf(1) = 10 passes, while
    ''' msgBuf(1) = 9 or bufLen 3 fails. bufLen is the caller's count of valid bytes, not
    ''' msgBuf.Length.
    ''' </summary>
    Public Shared Function CheckMessageLength(ByVal msgBuf() As Byte, ByVal bufLen As Integer) As Boolean
        ' determine if message length is correct
        Dim MsgLen As Integer = 0

        ' The smallest response message is 4 bytes long:
        ' Preamble (1 byte) + Message length (1 byte) + Checksum (2 bytes) = 4
        ' The Preamble is verified elsewhere.
        If bufLen < 4 Then
            Return False
        End If

        ' The Byte widens to Integer, so the stored length is 0 to 255 and a buffer longer than
        ' 255 bytes can never pass.
        MsgLen = msgBuf(1)

        If bufLen <> MsgLen Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Unlisted values return Nothing, so a caller formatting an error must handle that.
    ''' </summary>
    Public Shared Function ErrorCodeAsString(ByVal errcode As t_error_codes) As String
        Select Case errcode
            Case t_error_codes.CMDX
                Return "Unrecognized Command"
            Case t_error_codes.OFLO
                Return "Buffer Overrun"
            Case t_error_codes.RNG
                Return "Operand out of legal range"
            Case t_error_codes.RUNX
                Return "Running Parameters not complete."
            Case t_error_codes.VERX
                Return "Protocol Version not valid"
            Case t_error_codes.WAIT
                Return "Command cannot be executed now."
            Case t_error_codes.XOF
                Return "Buffer Full"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Comm_Frig is the only code whose text differs from its enum name; unlisted values return
    ''' Nothing.
    ''' </summary>
    Public Shared Function DeviceCodeAsString(ByVal devcode As t_device_codes) As String
        Select Case devcode
            Case t_device_codes.All_Devices
                Return "All_Devices"
            Case t_device_codes.Blower
                Return "Blower"
            Case t_device_codes.Draft_Inducer
                Return "Draft_Inducer"
            Case t_device_codes.Outdoor_Fan
                Return "Outdoor_Fan"
            Case t_device_codes.Comm_Frig
                Return "Commercial Refrigeration"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Unlisted category values return Nothing.
    ''' </summary>
    Public Shared Function MessageCategoryAsString(ByVal msgcategory As t_message_category) As String
        Select Case msgcategory
            Case t_message_category.CM
                Return "Command"
            Case t_message_category.CMS
                Return "Command, Response Suppressed"
            Case t_message_category.RP
                Return "Reply"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Computes two Fletcher-style check bytes over message(0) through message(sz) inclusive, so sz
    ''' is the last index covered, not a count, and must be below message.Length. Example: bytes {1,
    ''' 2} with sz = 1 leave the sums at 3 and 4, giving ChkLow = 255 - 7 = 248 and ChkHigh = 255 -
    ''' (3 + 248) = 4; rerunning the sums over 1, 2, 248, 4 ends with both at 0.
    ''' </summary>
    Public Shared Sub Checksum(ByVal message() As Byte, ByVal sz As Integer, _
    ByRef ChkLow As Byte, ByRef ChkHigh As Byte)
        Dim bFirstSum As Integer = 0
        Dim bSecondSum As Integer = 0
        For i As Integer = 0 To sz
            ' Reducing modulo 255 at every step keeps both sums in 0 to 254, so the Integer
            ' arithmetic never overflows, however long the message is.
            bFirstSum = CInt(bFirstSum + message(i)) Mod 255
            bSecondSum = CInt(bFirstSum + bSecondSum) Mod 255
        Next i
        ' The remainder is 0 to 254, so ChkLow lands in 1 to 255 and Convert.ToByte cannot throw.
        ChkLow = Convert.ToByte(255 - CInt((bFirstSum + bSecondSum) Mod 255))
        ' Depends on ChkLow, so it must be computed second; its value is likewise 1 to 255.
        ChkHigh = Convert.ToByte(255 - CInt((bFirstSum + Convert.ToInt16(ChkLow)) Mod 255))
    End Sub
End Class
