' Shared helpers describe a second message format with its own command, error and memory-id byte
' values, including RAM, flash-memory and test-mode commands. ResponseMessageLength gives the base
' reply size for each command. CheckMessageLength compares a received count with the length byte
' at index 1 and, for the two data-flash reads, adds a 16-bit data count taken from bytes 4 and 5.
' Checksum repeats the modulo-255 check bytes of Protocol_V2, and the AsString functions map codes
' to text.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Public Class Protocol_X13

    ''' <summary>
    ''' Two pairs share values: Go and Start_Motor are both 71, and Read_Data_Flash_Memory and
    ''' Request_Control_Rev_And_Type are both 87. A Select Case matches the first case for a value,
    ''' so Go reads as "Start_Motor" with a 6-byte reply, and a reply whose first byte is 87 is
    ''' always treated as a data-flash read.
    ''' </summary>
    Public Enum t_commands As Byte
        Request_Firmware_Version = 86
        Request_Speed = 83
        Set_Rotation = 82
        Stop_Motor = 81
        Start_Motor = 71
        Set_Brake = 66
        Request_RAM_Word = 91
        Request_RAM_Byte = 92
        Set_RAM_Word = 93
        Set_RAM_Byte = 94
        Enter_Opto_Test_Mode = 79
        Request_Opto_Test_Results = 80
        Request_vEE_Checksum_Verification = 75
        Enter_Self_Calibrate_Mode = 76
        Read_Data_Flash_Memory = 87
        Enter_vEE_Erase_Write_Mode = 69
        Request_Torque = 99
        Erase_Flash_Memory_Block = 101
        Write_Flash_Memory = 119
        Exit_Data_Flash_Memory_Mode = 120
        Enter_Program_Flash_RW_Mode = 70
        Read_Secondary_Data_Flash_Memory = 77
        Write_Secondary_Flash_Memory = 78
        Request_Status_Byte = 89
        Exit_X13_Test_Mode = 88
        Request_Control_Rev = 73
        Request_Control_Rev_And_Type = 87
        Disable_Test_Mode_Flag = 68
        Request_BootLoader_Type = 74
        Go = 71
        Request_RAM_LongWord = &H6A  ' 106 decimal
        Set_RAM_LongWord = &H6B  ' 107 decimal
        Request_Feature_Rev = &H71
    End Enum

    Public Enum t_error_codes As Byte
        NAK = &H3F
        RNG = &H5E
        XOF = &H58
        OFLO = &H4F
        WAIT = &H57
        RUNX = &H23
        CMDX = &H2D
        BLCK = &H62
    End Enum

    Public Enum t_memory_ids As Byte
        OBJ_SYMM = &HFB
        KBUS = &HFC
        KU = &HFD
        MAXPER = &HFE
        ADVK2 = &HFF
        IZERO = &H0
        ISCALE = &H1
        DNSCL = &H2
        LIN = &H3
        SCOMP = &H4
        PCOMP = &H5
        ADVK1 = &H6
        ADVK3 = &H7
        CEILING = &H8
        KFL = &H9
        POSTSCL = &HA
        MAXRISE = &HB
        MAXTEMP = &HC
    End Enum

    ''' <summary>
    ''' ExceptionResponse and ACK are shared and not ReadOnly, so any code can change them for every
    ''' user of the class.
    ''' </summary>
    Public Shared ExceptionResponse As Byte = &H21     ' 33 decimal
    Public Shared ACK As Byte = &H6B     ' 107 decimal

    ''' <summary>
    ''' Values without a case get the fixed fallback text rather than Nothing, unlike the other
    ''' AsString functions.
    ''' </summary>
    Public Shared Function CommandAsString(ByVal cmd As t_commands) As String
        Select Case cmd
            Case t_commands.Enter_Opto_Test_Mode
                Return "Enter_Opto_Test_Mode"
            Case t_commands.Enter_Program_Flash_RW_Mode
                Return "Enter_Program_Flash_RW_Mode"
            Case t_commands.Enter_Self_Calibrate_Mode
                Return "Enter_Self_Calibrate_Mode"
            Case t_commands.Exit_X13_Test_Mode
                Return "Exit_X13_Test_Mode"
            Case t_commands.Request_Firmware_Version
                Return "Request_Firmware_Version"
            Case t_commands.Request_Opto_Test_Results
                Return "Request_Opto_Test_Results"
            Case t_commands.Request_Speed
                Return "Request_Speed"
            Case t_commands.Request_Status_Byte
                Return "Request_Status_Byte"
            Case t_commands.Request_vEE_Checksum_Verification
                Return "Request_vEE_Checksum_Verification"
            Case t_commands.Set_Brake
                Return "Set_Brake"
            Case t_commands.Set_Rotation
                Return "Set_Rotation"
            Case t_commands.Start_Motor
                Return "Start_Motor"
            Case t_commands.Stop_Motor
                Return "Stop_Motor"
            Case t_commands.Enter_vEE_Erase_Write_Mode
                Return "Enter_vEE_Erase_Write_Mode"
            Case t_commands.Request_Torque
                Return "Request_Torque"
            Case t_commands.Erase_Flash_Memory_Block
                Return "Erase_Flash_Memory_Block"
            Case t_commands.Exit_Data_Flash_Memory_Mode
                Return "Exit_Data_Flash_Memory_Mode"
            Case t_commands.Read_Data_Flash_Memory
                Return "Read_Data_Flash_Memory"
            Case t_commands.Request_RAM_Byte
                Return "Request_RAM_Byte"
            Case t_commands.Request_RAM_Word
                Return "Request_RAM_Word"
            Case t_commands.Set_RAM_Byte
                Return "Set_RAM_Byte"
            Case t_commands.Set_RAM_Word
                Return "Set_RAM_Word"
            Case t_commands.Write_Flash_Memory
                Return "Write_Flash_Memory"
            Case t_commands.Read_Secondary_Data_Flash_Memory
                Return "Read_Secondary_Data_Flash_Memory"
            Case t_commands.Write_Secondary_Flash_Memory
                Return "Write_Secondary_Flash_Memory"
            Case t_commands.Request_Control_Rev
                Return "Request Control Rev"
            Case t_commands.Disable_Test_Mode_Flag
                Return "Disable Test Mode Flag"
            Case t_commands.Request_BootLoader_Type
                Return "Request Bootloader Type"
            Case t_commands.Request_Feature_Rev
                Return "Request Feature Rev"
            Case Else
                Return "Missing Command As String"
        End Select
    End Function

    ''' <summary>
    ''' Some responses have fixed size and others are variable length.
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns>For fixed length responses, the exact count.  For variable length responses, only a base length.</returns>
    ''' <remarks>The value for variable length responses still need to be extended by the number of data bytes</remarks>
    Public Shared Function ResponseMessageLength(ByVal cmd As t_commands) As Integer
        ' Every named value, including Go and Request_Control_Rev_And_Type through their twins,
        ' reaches a case, so the exception is raised only for byte values cast to the enum without
        ' a name. Example: Request_RAM_Word gives 5 + 2 = 7.
        Select Case cmd
            Case t_commands.Enter_Opto_Test_Mode
                Return 2 + 2
            Case t_commands.Enter_Program_Flash_RW_Mode
                Return 2 + 2
            Case t_commands.Enter_Self_Calibrate_Mode
                Return 2 + 2
            Case t_commands.Enter_vEE_Erase_Write_Mode
                Return 2 + 2
            Case t_commands.Erase_Flash_Memory_Block
                Return 2 + 2
            Case t_commands.Exit_Data_Flash_Memory_Mode
                Return 2 + 2
            Case t_commands.Exit_X13_Test_Mode
                Return 2 + 2
            Case t_commands.Read_Data_Flash_Memory
                ' Base size only: for this command and Read_Secondary_Data_Flash_Memory,
                ' CheckMessageLength adds the data count from bytes 4 and 5.
                Return 6 + 2
            Case t_commands.Read_Secondary_Data_Flash_Memory
                Return 6 + 2
            Case t_commands.Request_Firmware_Version
                Return 8 + 2
            Case t_commands.Request_Opto_Test_Results
                Return 3 + 2
            Case t_commands.Request_RAM_Byte
                Return 4 + 2
            Case t_commands.Request_RAM_Word
                Return 5 + 2
            Case t_commands.Request_Speed
                Return 4 + 2
            Case t_commands.Request_Status_Byte
                Return 3 + 2
            Case t_commands.Request_Torque
                Return 4 + 2
            Case t_commands.Request_vEE_Checksum_Verification
                Return 8 + 2
            Case t_commands.Set_Brake
                Return 3 + 2
            Case t_commands.Set_RAM_Byte
                Return 4 + 2
            Case t_commands.Set_RAM_Word
                Return 5 + 2
            Case t_commands.Set_Rotation
                Return 3 + 2
            Case t_commands.Start_Motor
                Return 4 + 2
            Case t_commands.Stop_Motor
                Return 2 + 2
            Case t_commands.Write_Flash_Memory
                Return 2 + 2
            Case t_commands.Write_Secondary_Flash_Memory
                Return 2 + 2
            Case t_commands.Request_Control_Rev
                Return 6 + 2
            Case t_commands.Request_BootLoader_Type
                Return 6 + 2
            Case t_commands.Disable_Test_Mode_Flag
                Return 3 + 2
            Case t_commands.Request_RAM_LongWord
                Return 7 + 2
            Case t_commands.Set_RAM_LongWord
                Return 7 + 2
            Case t_commands.Request_Feature_Rev
                Return 6 + 2
            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' Expects bufLen to be at least 4 and to equal the length byte at index 1, plus a
    ''' little-endian count at indices 4 and 5 when byte 0 holds one of the two data-flash read
    ''' codes. Example: msgBuf(0) = 87, msgBuf(1) = 8, msgBuf(4) = 16 and msgBuf(5) = 0 expect
    ''' bufLen 24. For those codes the array must hold at least six elements.
    ''' </summary>
    Public Shared Function CheckMessageLength(ByVal msgBuf() As Byte, ByVal bufLen As Integer) As Boolean
        ' determine if message length is correct
        Dim MsgLen As Integer = 0

        ' For now, we know the smallest ever response message is 4 bytes long,
        ' Preamble (1 byte) + Message length (1 byte) + Checksum (2 bytes)
        If bufLen < 4 Then
            Return False
        End If

        MsgLen = msgBuf(1)

        ' msgBuf(5) * 256 is Integer arithmetic because 256 is an Integer literal, so counts up to
        ' 65535 are added without Byte overflow.
        If msgBuf(0) = CByte(t_commands.Read_Data_Flash_Memory) OrElse _
            msgBuf(0) = CByte(t_commands.Read_Secondary_Data_Flash_Memory) Then
            ' Account for possible bigger message sizes if Read Data Flash Memory command
            MsgLen += CInt((msgBuf(5) * 256) + msgBuf(4))
        End If

        ' Without the flash count the expected length tops out at 255; with it, it can reach 255 +
        ' 65535.
        If bufLen <> MsgLen Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' RNG, XOF, OFLO, WAIT, RUNX and CMDX have the same values and text as in Protocol_V2, and NAK
    ''' and BLCK are added; unlisted values return Nothing.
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
            Case t_error_codes.WAIT
                Return "Command cannot be executed now."
            Case t_error_codes.XOF
                Return "Buffer Full"
            Case t_error_codes.BLCK
                Return "Cannot Write. Block not erased/Write not successful"
            Case t_error_codes.NAK
                Return "Parity, Framing, or Checksum Error"

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Follows the same steps as Protocol_V2.Checksum, so both give identical bytes for the same
    ''' input. endOffSet is the last index summed, not a count: a 6-byte header at indices 0 to 5 is
    ''' covered by passing 5. Placing ChkLow and then ChkHigh after the covered bytes makes both
    ''' running sums end at 0.
    ''' </summary>
    Public Shared Sub Checksum(ByVal message() As Byte, ByVal endOffSet As Integer, _
    ByRef ChkLow As Byte, ByRef ChkHigh As Byte)
        Dim bFirstSum As Integer = 0
        Dim bSecondSum As Integer = 0
        For i As Integer = 0 To endOffSet
            ' Reducing modulo 255 at each step keeps both sums in 0 to 254.
            bFirstSum = CInt(bFirstSum + message(i)) Mod 255
            bSecondSum = CInt(bFirstSum + bSecondSum) Mod 255
        Next i
        ' ChkLow falls in 1 to 255, and ChkHigh depends on it, so the two assignments must stay in
        ' this order.
        ChkLow = Convert.ToByte(255 - CInt((bFirstSum + bSecondSum) Mod 255))
        ChkHigh = Convert.ToByte(255 - CInt((bFirstSum + Convert.ToInt16(ChkLow)) Mod 255))
    End Sub

End Class
