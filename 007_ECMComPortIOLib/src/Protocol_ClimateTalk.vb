''' <summary>
''' Holds the ClimateTalk framing tables used to build and check motor messages. For each t_commands
''' value, lookup functions give the send length, expected reply length, message type, payload
''' message type and payload ID. Each of these lookups throws InvalidEnumArgumentException for a
''' value it does not list, while CommandAsString returns Nothing instead. CheckMessageLength
''' validates a received frame from the length byte at index 3, and Checksum produces the two
''' trailing check bytes with Fletcher-16 arithmetic. All members are Shared, so no instance is
''' needed.
''' </summary>
Public Class Protocol_ClimateTalk
    ''' <summary>
    ''' Values run 0 through 9 in declaration order because only the first is set explicitly.
    ''' Inserting a member shifts every value after it.
    ''' </summary>
    Public Enum t_commands As Byte
        Request_Software_Version = 0
        Request_Control_Rev
        Request_Control_Type
        Request_Power_Level
        Request_Serial_Number
        Request_Speed
        Request_Torque
        Request_Opt_Point
        Request_Software_Key
        Start_Stop_Motor
    End Enum
    ''' <summary>
    ''' Several members share the value 0, so a t_Return_Length value alone cannot be turned back
    ''' into a command name.
    ''' </summary>
    Public Enum t_Return_Length As Byte
        Request_Software_Version = 1
        Request_Control_Rev = 0
        Request_Control_Type = 0
        Request_Power_Level = 0
        Request_Serial_Number = 5
        Request_Speed = 1
        Request_Torque = 1
        Request_Opt_Point = 7
        Request_Software_Key = 1
        Start_Stop_Motor = 0
    End Enum
    ''' <summary>
    ''' These are Shared fields, so one value is seen by every caller in the process.
    ''' </summary>
    Public Shared ExceptionResponse As Byte = &H64
    Public Shared Multiple_ReadingsMask As Byte = &H1F

    ''' <summary>
    ''' Returns Nothing for a value outside the enum, so log text built from it must allow for
    ''' Nothing.
    ''' </summary>
    Public Shared Function CommandAsString(cmd As t_commands) As String
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return "Request_Control_Rev"
            Case t_commands.Request_Control_Type
                Return "Request_Control_Type"
            Case t_commands.Request_Power_Level
                Return "Request_Power_Level"
            Case t_commands.Request_Software_Version
                Return "Request_Software_Version"
            ' The label for Request_Opt_Point is "Request_Multiple_Readings", not the member's own
            ' name.
            Case t_commands.Request_Opt_Point
                Return "Request_Multiple_Readings"
            Case t_commands.Request_Serial_Number
                Return "Request_Serial_Number"
            Case t_commands.Request_Speed
                Return "Request_Speed"
            Case t_commands.Request_Torque
                Return "Request_Torque"
            Case t_commands.Request_Software_Key
                Return "Request_Software_Key"

            Case t_commands.Start_Stop_Motor
                Return "Start_Stop_Motor"
            Case Else
                Return Nothing
        End Select
    End Function
    Public Shared Function CheckMessageLength(msgBuf() As Byte, bufLen As Integer) As Boolean
        Dim expectedLen As Integer = 0
        If bufLen < 4 Then Return False
        ' The total length is the byte at index 3 plus 6, computed as an Integer, so even 255
        ' gives 261 without overflow. For example, byte 3 = 4 requires exactly 10 bytes. Checking
        ' bufLen < 4 first keeps the index 3 read inside the buffer.
        expectedLen = msgBuf(3) + 6
        If bufLen <> expectedLen Then Return False
        Return True
    End Function
    Public Shared Function ResponseMessageLength(cmd As t_commands) As Integer
        '32 byte returns except for Serial NumberNo.  So the overall 
        '(returned msg length --3 for address, message type and checksum 
        'bytes) minus 
        ' Request_Multiple_Readings=6 + the mask byte =7
        ' Request_Software_Key = 5 + the package length value=6
        ' Request_Serial_Number = 13 + the package length value =14
        Select Case cmd
            ' With CheckMessageLength's rule, a 10-byte reply has 4 in byte 3, and the 17-byte
            ' Request_Opt_Point reply has 11.
            Case t_commands.Request_Control_Rev
                Return 10
            Case t_commands.Request_Control_Type
                Return 10
            Case t_commands.Request_Power_Level
                Return 10
            Case t_commands.Request_Software_Version
                Return 11
            Case t_commands.Request_Serial_Number
                Return 15
            Case t_commands.Request_Opt_Point
                Return 17
            Case t_commands.Request_Speed
                Return 11
            Case t_commands.Request_Torque
                Return 11
            Case t_commands.Request_Software_Key
                Return 11
            Case t_commands.Start_Stop_Motor
                Return 7
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select

    End Function
    ''' <summary>
    ''' Every plain request is 10 bytes. Only Request_Software_Key (18) and Start_Stop_Motor (9)
    ''' differ.
    ''' </summary>
    Public Shared Function SendMessageLength(cmd As t_commands) As Integer
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return 10
            Case t_commands.Request_Control_Type
                Return 10
            Case t_commands.Request_Power_Level
                Return 10
            Case t_commands.Request_Serial_Number
                Return 10
            Case t_commands.Request_Software_Version
                Return 10
            Case t_commands.Request_Opt_Point
                Return 10
            Case t_commands.Request_Speed
                Return 10
            Case t_commands.Request_Torque
                Return 10
            Case t_commands.Request_Software_Key
                Return 18
            Case t_commands.Start_Stop_Motor
                Return 9
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    ''' <summary>
    ''' Request_Control_Type, Request_Opt_Point and Request_Software_Key share one message type, and
    ''' most other requests share another. The payload fields below are what tell commands apart
    ''' within a type.
    ''' </summary>
    Public Shared Function Message_Type(cmd As t_commands) As Integer
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return 29
            Case t_commands.Request_Control_Type
                Return 32
            Case t_commands.Request_Power_Level
                Return 29
            Case t_commands.Request_Serial_Number
                Return 29
            Case t_commands.Request_Software_Version
                Return 29
            Case t_commands.Request_Opt_Point
                Return 32
            Case t_commands.Request_Speed
                Return 29
            Case t_commands.Request_Torque
                Return 29
            Case t_commands.Request_Software_Key
                Return 32
            Case t_commands.Start_Stop_Motor
                Return 3
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    Public Shared Function Payload_Message_Type(cmd As t_commands) As Integer
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return 14
            Case t_commands.Request_Control_Type
                Return 6
            Case t_commands.Request_Power_Level
                Return 14
            Case t_commands.Request_Serial_Number
                Return 14
            Case t_commands.Request_Software_Version
                Return 14
            Case t_commands.Request_Opt_Point
                Return 6
            Case t_commands.Request_Speed
                Return 2
            Case t_commands.Request_Torque
                Return 2
            Case t_commands.Request_Software_Key
                Return 6
            Case t_commands.Start_Stop_Motor
                Return 0
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    ''' <summary>
    ''' Request_Software_Version and Request_Speed both use payload ID 0. They differ only in
    ''' Payload_Message_Type, 14 versus 2.
    ''' </summary>
    Public Shared Function Payload_ID(cmd As t_commands) As Integer
        Select Case cmd
            Case t_commands.Request_Control_Rev
                Return 4
            Case t_commands.Request_Control_Type
                Return 74
            Case t_commands.Request_Power_Level
                Return 17
            Case t_commands.Request_Serial_Number
                Return 5
            Case t_commands.Request_Software_Version
                Return 0
            Case t_commands.Request_Opt_Point
                Return 162
            Case t_commands.Request_Speed
                Return 0
            Case t_commands.Request_Torque
                Return 2
            Case t_commands.Request_Software_Key
                Return 163
            Case t_commands.Start_Stop_Motor
                Return 134
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    ''' <summary>
    ''' Both running sums are reduced modulo 255, which is Fletcher-16 arithmetic. The two outputs
    ''' are the check bytes that make the whole frame's Fletcher sums come out to zero.
    ''' </summary>
    Public Shared Sub Checksum(message() As Byte, sz As Integer, ByRef ChkLow As Byte, ByRef ChkHigh As Byte)
        Dim total As Integer = 0
        Dim lowTotal As Integer = 0
        ' The loop runs to sz inclusive, so sz is the index of the last byte covered, not a count.
        For i As Integer = 0 To sz
            total = (total + CType(message(i), Integer)) Mod 255
            lowTotal = (total + lowTotal) Mod 255
        Next
        ' Each result is 255 minus a value in 0..254, so it always fits in a Byte. Example: bytes
        ' {1, 2} with sz = 1 give total 3 and lowTotal 4, so ChkLow = 255 - 7 = 248 and ChkHigh =
        ' 255 - ((3 + 248) Mod 255) = 4.
        ChkLow = Convert.ToByte(255 - ((total + lowTotal) Mod 255))
        ChkHigh = Convert.ToByte(255 - ((total + Convert.ToInt16(ChkLow)) Mod 255))
    End Sub
End Class
