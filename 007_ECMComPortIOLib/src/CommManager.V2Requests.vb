Imports System.Threading

Imports SyvaRa.EcmGlobalDeclarations
Imports SyvaRa
Imports ECM_Toolbox_Exception_Lib

Partial Public Class CommManager

#Region "V2 Request-Response Methods"

    ' SETS MAXIMUM AIR FLOW BASED ON MAXFLOW VALUE PASSED
    Public Function SetMaxAirFlowV2(ByVal MaxAirFlow As Short, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Max_CFM
        Dim ByteCount As Short
        ' Indices 0 to 256, so 257 bytes. The array holds the outgoing payload first and is then
        ' passed to GetReply for the reply.
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = Convert.ToByte(MaxAirFlow And &HFF)
        ' Low byte first: 1000 = &H03E8 goes out as &HE8, &H03. A negative Short goes out as its
        ' two's-complement bytes, since both bytes are masked to 0 to 255.
        ResponseData(1) = Convert.ToByte((MaxAirFlow >> 8) And &HFF)

        ' The payload goes out from ResponseData, and the reply is read back into the same array.
        ' The reply counts only when exactly ResponseMessageLength(pt) bytes arrive and byte 4
        ' echoes the command code; otherwise the error event is raised. Both sides of Or are
        ' evaluated, and index 4 is always inside the array.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 2, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_max_air_flow_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Max Air Flow Failure")
        End If

        Return True
    End Function

    ' SETS CUTBACK SPEED BASED ON CUTBACKSPEED VALUE PASSED
    Public Function SetCutbackSpeedV2(ByVal CutbackSpeed As Integer, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Speed_Limit
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = Convert.ToByte(Convert.ToInt32(Int(CutbackSpeed * 22 / 256)) And &HFF)

        ' The byte sent is the high byte of the speed word CutbackSpeed * 22, truncated by Int.
        ' This is the same 22 counts per rpm used by SetSpeedDemandV2 and RequestSpeedV2. Example:
        ' 1200 rpm gives 26400 / 256 = 103.125, sent as 103. From 2979 rpm upward the quotient
        ' reaches 256, and the And &HFF mask wraps it to a small value.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 1, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_cutback_speed_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Cutback Speed Failure")
        End If

        Return True
    End Function

    ' SETS SLEW RATE BASED ON SLEWTIME PASSED
    Public Function SetSlewRateV2(ByVal SlewTime As Short, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Slew_Rate
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = Convert.ToByte(Convert.ToInt32(Int(3276 / SlewTime)) And &HFF)    '*.32 = 6553.6/20 = 3276

        ' The byte sent is Int(3276 / SlewTime) And &HFF, so a longer SlewTime sends a smaller
        ' byte. Example: SlewTime 20 gives 163.8, sent as 163. SlewTime must be 13 or more to stay
        ' under 256 (13 gives 252); 12 gives 273, which the mask turns into 17. Zero makes the
        ' quotient infinite, and Convert.ToInt32 then throws OverflowException before anything is
        ' sent.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 1, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_slew_rate_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Slew Rate Failure")
        End If

        Return True

    End Function

    ' SETS BLOWER CONSTANTS BASED ON FEED-FORWARD CONSTANTS PASSED 
    ' WHICH ADJUST THE SPEED AND TORQUE AS THEY LEVEL-OFF TO A "TERMINAL VELOCITY"
    Public Function SetBlowerConstantsV2(ByVal A1 As Double, ByVal A2 As Double, ByVal A3 As Double, ByVal A4 As Double, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Blower_Constants
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte
        Dim d1, d2, d3, d4, d5 As Byte

        ' Connection and passthrough are set up before the constants are checked, so an
        ' out-of-range constant still causes a connect attempt. Nothing is sent until all four
        ' constants pass their checks.
        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        'CONVERT DECIMAL TO BINARY. THE UNDERLYING VB.NET COMPILER DOES THIS BEHIND-THE-SCENES!
        '-------------------------------------------------------------------------------------

        If A1 > 2 Then Return LogFalse("Failure: Blower Constant A1 cannot be > 2")
        ' With the check above, A1 lies in 1 to 2, so d1 = Int((A1 - 1) * 255 + 0.5) spans 0 to
        ' 255; example: A1 = 1.5 gives Int(128.0) = 128. A NaN constant passes both comparisons
        ' and makes the conversion throw OverflowException instead of returning False. The same
        ' holds for A2, A3 and A4.
        If A1 < 1 Then Return LogFalse("Failure: Blower Constant A1 cannot be < 1")

        ' DOUBLE DECIMALS MUST BE TAKEN INTO ACCOUNT WHEN CONVERTED TO BINARY, THE UNDERLYING VB.NET COMPILER TRUNCATES 
        ' WITHOUT ROUNDING THEREFORE THE "0.5" AT THE END OF EACH BINARY CONVERSION IS NEEDED FOR ROUNDING FACTOR

        d1 = Convert.ToByte(Int(((A1 - 1) * 255) + 0.5))   'SCALE VALUE 0-255

        If A2 > 1 Then Return LogFalse("Failure: Blower Constant A2 cannot be > 1")
        If A2 < 0 Then Return LogFalse("Failure: Blower Constant A2 cannot be < 0")
        ' A2 in 0 to 1 maps to 0 to 255 with rounding; example: 0.4 gives Int(102.5) = 102.
        d2 = Convert.ToByte(Int(A2 * 255 + 0.5))           'SCALE VALUE 0-255

        'ORIGINALLY DECLARED AS    VariableName_WORD ( SWSingStatus )
        'Scaling originally stated A3(.999-.5) / (value)
        'UPDATED 02/09/2012 FOR CHANGES TO BLOWER CONSTANT SCALING ROUTINE
        '(Msb 3 nibbles could be used for significant digits if smart scaling routine exploited, 4 nibbles long and only msb is mask)

        'Word/nibble 1 & 2 is the truncated series of significant digits (001-999 by definition) msb scaled to lsb .001-.999
        'Word/nibble 3 is the exponent base 2 (0-9) IF OVER NINE SOMETHING IS WRONG   -UPDATED 09/17/2013 TO ALLOW VALUES OUT TO 15
        'Word/nibble 4 is an insertion of zero to mask the upper 4 bits of the second byte
        'Test result:  .5019 returns 9019, .999 returns 3919, .500 returns 0005

        If A3 > 1 Then
            Return LogFalse("Failure: Blower Constant A3 cannot be > 1")
        ElseIf A3 <= 0 Then
            ' Zero is rejected here as well as negatives, so 1 / A3 below is always finite and
            ' log2(1 / A3) is never negative.
            Return LogFalse("Failure: Blower Constant A3 cannot be < 0")
        End If
        'Ln(1/A)/ Ln(2) /2 * 4096)) And &HFF00
        d3 = Convert.ToByte(Convert.ToInt32(Int(Math.Log(1.0 / A3) / Math.Log(2) / 2 * 4096)) And 240)

        ' d3 and d4 carry the 16-bit value Int(log2(1 / A3) / 2 * 4096), truncated with no 0.5
        ' rounding. d4 is its high byte, and d3 keeps only bits 4 to 7 of its low byte because And
        ' 240 clears the low nibble. Example A3 = 0.7: log2(1 / 0.7) = 0.5146, halved and times
        ' 4096 gives 1053 = &H041D, so d3 = &H10 and d4 = &H04. A3 = 0.5 gives 2048, so d3 = 0 and
        ' d4 = 8. A3 = 1 gives zero in both. Below about 2^-32 the value needs more than 16 bits,
        ' and those upper bits are dropped.
        d4 = Convert.ToByte(Int((Convert.ToInt32(Int(Math.Log(1.0 / A3) / Math.Log(2) / 2 * 4096)) And &HFF00) / 256)) 'SCALE (A3 < 111.00) VALUE 0-255 

        If A4 > 1.99 Then Return LogFalse("Failure: Blower Constant A4 cannot be > 1.99")
        If A4 < 0 Then Return LogFalse("Failure: Blower Constant A4 cannot be < 0")

        ' A4 maps to Int(A4 * 127.5 + 0.5): 1.99 gives 254 and 1.0 gives 128, so 255 is never
        ' reached.
        d5 = Convert.ToByte(Int((A4 * 255 / 2) + 0.5))    'SCALE A4 VALUE 0-255

        ResponseData(0) = d1
        ResponseData(1) = d2
        ResponseData(2) = d3
        ResponseData(3) = d4
        ResponseData(4) = d5

        ' Payload order is d1 to d5 in ResponseData(0) to ResponseData(4). The reply is read into
        ' the same array, so ResponseData(4) is compared with the command code afterwards.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 5, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_blower_constants_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Blower Constants Failure")
        End If

        Return True
    End Function

	' SETS SPEED LOOP CONSTANTS (KP/KI/KD) BASED ON PARAMETERS PASSED
	Public Function SetSpeedLoopConstantsV2(ByVal KP As Byte, ByVal KI As Byte, ByVal KD As Byte, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Speed_Loop_Constants
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = KP
        ResponseData(1) = KI
        ResponseData(2) = KD

        ' KP, KI and KD go out as three raw bytes in that order, with no scaling.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 3, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_speed_loop_constants_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Speed Loop Constants Failure")
        End If

        Return True
    End Function

    'STORES PROFILE IN BUFFER PAGE (0-15)
    Public Function StoreProfileInBufferPageV2(ByVal ByteData() As Byte, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim FullArrayLength As Short
        Dim ByteToFillTo As Integer

        ' A Nothing array throws NullReferenceException here, and more than 32767 elements
        ' overflow the Short. Arrays longer than 16 bytes are cut to their first 16 bytes; shorter
        ' ones, including empty, are padded with zeros.
        FullArrayLength = ByteData.GetLength(0)

        'FILLS BUFFER PAGE
        If FullArrayLength < 16 Then

            ' ReDim Preserve gives the local parameter a new 16-byte array; the caller's array
            ' keeps its own length.
            ReDim Preserve ByteData(0 To 15)

            ByteToFillTo = FullArrayLength

            For i As Integer = ByteToFillTo To 15

                ByteData(i) = 0

            Next

        End If

        Return Me.StoreProfileInBufferPageV2(ByteData(0), ByteData(1), ByteData(2), ByteData(3), ByteData(4), ByteData(5), ByteData(6), ByteData(7),
                                              ByteData(8), ByteData(9), ByteData(10), ByteData(11), ByteData(12), ByteData(13), ByteData(14), ByteData(15), device_Addr)

    End Function

    ''' <summary>
    ''' Sends the 16 bytes as one buffer page, Bt0 first.
    ''' </summary>
    Public Function StoreProfileInBufferPageV2(ByVal Bt0 As Byte,
                                               ByVal Bt1 As Byte,
                                               ByVal Bt2 As Byte,
                                               ByVal Bt3 As Byte,
                                               ByVal Bt4 As Byte,
                                               ByVal Bt5 As Byte,
                                               ByVal Bt6 As Byte,
                                               ByVal Bt7 As Byte,
                                               ByVal Bt8 As Byte,
                                               ByVal Bt9 As Byte,
                                               ByVal Bt10 As Byte,
                                               ByVal Bt11 As Byte,
                                               ByVal Bt12 As Byte,
                                               ByVal Bt13 As Byte,
                                               ByVal Bt14 As Byte,
                                               ByVal Bt15 As Byte, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Store_Profile_In_Buffer_Page
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = Bt0
        ResponseData(1) = Bt1
        ResponseData(2) = Bt2
        ResponseData(3) = Bt3
        ResponseData(4) = Bt4
        ResponseData(5) = Bt5
        ResponseData(6) = Bt6
        ResponseData(7) = Bt7
        ResponseData(8) = Bt8
        ResponseData(9) = Bt9
        ResponseData(10) = Bt10
        ResponseData(11) = Bt11
        ResponseData(12) = Bt12
        ResponseData(13) = Bt13
        ResponseData(14) = Bt14
        ResponseData(15) = Bt15

        ' Only the reply length is checked for this command; byte 4 is not compared with the
        ' command code.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 16, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Then

            LogErrorMessage(ComErr.store_profile_in_buffer_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Store Profile In Buffer Page Failure")
        End If

        Return True
    End Function

    'LOADS AND EXECUTES PROFILE
    Public Function LoadAndExecuteProfileV2(ByVal ProfileNumber As Byte, Optional ByVal device_addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Load_And_Execute_Profile
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = ProfileNumber

        ' The profile number goes out as a single raw byte.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_addr, pt, ResponseData, 1, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.load_and_execute_profile_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Load and Execute Profile Failure")
        End If

        Return True
    End Function

    ' EXECUTES THE COMMAND IN BYTE0 OF THE EXECUTION BUFFER
    Public Function ExecuteScriptCommandV2(Optional ByVal device_Addr As Byte = 0) As Boolean
        ' Sends no payload. Success needs only a reply of the expected length, with no check of
        ' the echoed command code.
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Execute_Script_Command
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Then

            LogErrorMessage(ComErr.execute_buffer_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Execute Profile Failure")
        End If

        Return True
    End Function

    ' SET SPEED DEMAND TO THE RPM PASSED
    Public Function SetSpeedDemandV2(ByVal RPM As Single, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Speed_Demand
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte
        Dim RPM_Int As Integer

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        RPM_Int = Convert.ToInt32(RPM * 22)
        ' RPM is scaled by 22 and rounded to nearest by Convert.ToInt32, with halves going to
        ' even, then sent low byte first. Example: 1200 rpm gives 26400 = &H6720, sent as &H20,
        ' &H67. Only 16 bits go out, so RPM above about 2978.9 wraps.
        ResponseData(0) = Convert.ToByte(RPM_Int And &HFF)
        ResponseData(1) = Convert.ToByte((RPM_Int >> 8) And &HFF)

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 2, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_speed_demand_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Speed Demand Failure")
        End If

        Return True
    End Function

    ' SET TORQUE LIMIT DEMAND TO THE PERCENTMAXTORQUE PASSED
    Public Function SetTorqueDemandV2(ByVal PercentMaxTorque As Single, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Torque
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte
        Dim PercentMaxTorque_Int As Integer

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        PercentMaxTorque_Int = Convert.ToInt32(PercentMaxTorque / 100 * 65535)
        ' The percent is scaled so that 100 maps to 65535, rounded to nearest with halves to even.
        ' Example: 50 gives 32767.5, sent as 32768 = &H8000, that is bytes &H00, &H80. Values over
        ' 100 need more than 16 bits and wrap under the mask.
        ResponseData(0) = Convert.ToByte(PercentMaxTorque_Int And &HFF)
        ResponseData(1) = Convert.ToByte((PercentMaxTorque_Int >> 8) And &HFF)

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 2, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_torque_demand_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Torque Demand Failure")
        End If

        Return True
    End Function

    ' SET AIR-FLOW DEMAND TO THE CFM PASSED
    Public Function SetAirFlowDemandV2(ByVal CFMValue As Short, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Set_Airflow_Demand
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return False

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return False


        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        ResponseData(0) = Convert.ToByte(CFMValue And &HFF)
        ' Low byte first, the same layout as SetMaxAirFlowV2. OrElse below skips the byte-4 test
        ' when the length is already wrong.
        ResponseData(1) = Convert.ToByte((CFMValue >> 8) And &HFF)

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 2, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount OrElse ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.set_airflow_demand_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return LogFalse("Set Air Flow Demand Failure")
        End If

        Return True
    End Function

    ' REQUEST CURRENT RPM SPEED
    Public Function RequestSpeedV2(Optional ByVal device_Addr As Byte = 0) As Integer
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Speed
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        ' Nothing in a function returning Integer yields 0, so a failed request and a real reading
        ' of 0 rpm look the same to the caller. The same holds for the other numeric request
        ' methods below.
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_speed_failure)
            LogFalse("Request Speed Failure")

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            Return Nothing
        End If


        ' The speed word comes low byte first in bytes 5 and 6 and is divided by 22 with rounding
        ' to nearest; raw 26400 returns 1200. The largest raw value, 65535, returns 2979.
        Return Convert.ToInt32(((CInt(ResponseData(6)) << 8) Or ResponseData(5)) / 22)

    End Function

    ' REQUEST CURRENT CONTROLLER REVISION
    Public Function RequestControllerRevisionV2(Optional ByVal device_Addr As Byte = 0) As Integer
        ' device_Addr is not passed on; the request below always goes to address 0.
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Control_Rev
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_controller_revision_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Controller Revision Failure")

            Return Nothing
        End If

        ' The revision is the single byte 6, 0 to 255; 0 is also what a failed request returns.
        Return ResponseData(6)

    End Function

    ' REQUEST MOTOR CONTORLLER VERSION 
    Public Function RequestMotorProgramVersionV2(Optional ByVal device_Addr As Byte = 0) As Integer
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Micro_Program_Version
        Dim id_num As Short
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------
        Dim retry As Integer = 0
        ' Up to three sends, with a 300 ms pause after each one that yields no bytes, including
        ' the last. A silent device therefore costs three reply waits plus 900 ms. The loop stops
        ' at the first reply with any bytes at all; a short or mismatched reply is not retried and
        ' fails the check below.
        While retry < 3 'added retries because the blower sometimes stops responding to the Request Program version command (and everything else) temporarily

            SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
            '------------------------------------------
            'DETERMINE BYTES WAITING IN INPUT BUFFER
            '------------------------------------------
            ByteCount = Protocol_V2.ResponseMessageLength(pt)
            '------------------------------------
            'READ BYTES FROM PORT INTO DATA ARRAY
            '------------------------------------
            id_num = GetReply(ResponseData, ByteCount, 0)
            If id_num > 0 Then
                Exit While
            End If

            retry += 1
            Thread.Sleep(300)

        End While


        ' After the loop, id_num holds the byte count of the last attempt, so three silent
        ' attempts leave 0 and land here.
        If id_num <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_controller_type_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Program Version Failure")

            Return Nothing
        End If

        Return 2

    End Function

    ' REQUEST MOTOR CONTORLLER TYPE
    Public Function RequestControllerTypeV2(Optional ByVal device_Addr As Byte = 0, Optional mpt As UserMemory.ProductTypes = UserMemory.ProductTypes.P) As Integer
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Control_Type
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_controller_type_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Controller Type Failure")

            Return Nothing
        End If

        Dim ctp As Integer


        ' The type is byte 6 unless that byte is zero, in which case byte 5 is used. If both are
        ' zero the result is 0, the same value a failed request returns.
        If ResponseData(6) = 0 Then
            ctp = ResponseData(5)
        Else
            ctp = ResponseData(6)
        End If

        Return ctp

    End Function

    ' REQUEST MOTOR STATUS BYTE
    Public Function RequestStatusV2(Optional ByVal device_Addr As Byte = 0) As Integer
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Status_Byte
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_status_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Status Failure")

            Return Nothing
        End If

        ' On success byte 5 is the status itself; only on failure is the same byte treated as an
        ' error code for ErrLib.
        Return ResponseData(5)

    End Function

    ' REQUEST MOTOR HISTORY WORD (PREVIOUSLY CALLED STATUS WORD)
    Public Function RequestHistoryV2(Optional ByVal device_Addr As Byte = 0) As Integer
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_History_Word
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_history_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request History Failure")

            Return Nothing
        End If

        Return ResponseData(5)
    End Function

    ' REQUEST MULTIPLE MOTOR READINGS 
    Public Function RequestMultReadingsV2(Optional ByVal device_Addr As Byte = 0) As MultipleReadings
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Multiple_Readings
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------
        ResponseData(0) = Protocol_V2.Multiple_ReadingsMask
        ' One payload byte, the mask from Protocol_V2.Multiple_ReadingsMask. The reply check below
        ' uses <, so a read longer than ResponseMessageLength(pt) is accepted here, unlike the
        ' exact-length checks elsewhere.
        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 1, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------
        If GetReply(ResponseData, ByteCount, 0) < ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_multiple_readings)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Multiple Motor Readings Failure")

            Return Nothing
        End If
        ' The reply holds little-endian 16-bit words: torque in bytes 6 and 7, speed 8 and 9,
        ' temperature 10 and 11, volts 12 and 13, demand slew 14 and 15, input watts 16 and 17,
        ' shaft watts 18 and 19. DemandSlew and InputWatts are stored unscaled.
        Dim readings As New CommManager.MultipleReadings
        readings.Torque = ResponseData(7)
        readings.Torque = Convert.ToInt32(readings.Torque) << 8
        readings.Torque = Convert.ToInt32(readings.Torque) Or ResponseData(6)
        ' Torque becomes a percent, with raw 65535 giving 100; raw 32768 gives about 50.0.
        readings.Torque = (100.0F * (readings.Torque / 65535.0F))
        readings.Speed = ResponseData(9)
        readings.Speed = readings.Speed << 8
        ' Same 22 counts per rpm as RequestSpeedV2; raw 26400 gives 1200.
        readings.Speed = Convert.ToInt32((readings.Speed Or ResponseData(8)) / 22)
        'convert into degrees F
        readings.Temperature = ResponseData(11)
        readings.Temperature <<= 8
        ' Example: raw 30000 gives (30000 + 1070) / 353.08 = 87.997, stored as 88.
        readings.Temperature = Convert.ToInt32(((readings.Temperature Or ResponseData(10)) + 1070) / 353.08)
        readings.Volts = ResponseData(13)
        readings.Volts <<= 8
        readings.Volts = Convert.ToInt32((readings.Volts Or ResponseData(12)) * VOLTAGE_FACTOR)
        readings.DemandSlew = ResponseData(SW_KEYCONST_L)
        readings.DemandSlew <<= 8
        readings.DemandSlew = (readings.DemandSlew Or ResponseData(14))
        readings.InputWatts = ResponseData(17)
        readings.InputWatts <<= 8
        readings.InputWatts = (readings.InputWatts Or ResponseData(16))
        readings.ShaftWatts = ResponseData(19)
        readings.ShaftWatts <<= 8
        ' Example: raw 22740 / 227.4 gives 100.
        readings.ShaftWatts = Convert.ToInt32((readings.ShaftWatts Or ResponseData(18)) / 227.4)
        ' CFM is not taken from this reply. It comes from element 1 of a separate
        ' TIBGetMotorRPM_CFM call, which is given no device address.
        readings.CFM = Convert.ToSingle(TIBGetMotorRPM_CFM()(1))

        Return readings
    End Function

    ' REQUEST CURRENT MOTOR TORQUE
    Public Function RequestTorqueV2(Optional ByVal device_Addr As Byte = 0) As Single
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Torque
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte
        Dim torqueValue As Integer

        If Not Connected Then ConnectToPI(True, False)
        If Not Connected Then Return Nothing

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return Nothing

        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_torque_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Torque Failure")

            Return Nothing
        End If

        torqueValue = ResponseData(6)
        torqueValue <<= 8
        torqueValue = (torqueValue Or ResponseData(5))

        ' This reverses the scaling in SetTorqueDemandV2: raw 65535 gives 100 and raw 32768 gives
        ' about 50.0008. A failed request returns 0.
        Return Convert.ToSingle(100 * (torqueValue / 65535))

    End Function

    ' REQUEST SERIAL CONTROL NUMBER 
    Public Function RequestSerialNumberV2(Optional ByVal device_Addr As Byte = 0) As String
        Dim pt As Protocol_V2.t_commands
        pt = Protocol_V2.t_commands.Request_Serial_Number
        Dim ByteCount As Short
        Dim ResponseData(256) As Byte
        Dim serialNum As Integer


        If Not Connected Then ConnectToPI(True, False)
        ' Failures in this method return the string "0", not Nothing.
        If Not Connected Then Return "0"

        If Not PIPassthroughModeActive Then EnterPIPassthroughMode(True, True)
        If Not PIPassthroughModeActive Then Return "0"


        '----------------------------------------------------
        'DETERMINE RESPONSE MESSAGE LENGTH FOR THE FUNCTION 
        '----------------------------------------------------

        SendV2Command(Protocol_V2.t_device_codes.All_Devices, device_Addr, pt, ResponseData, 0, True, Nothing)
        '------------------------------------------
        'DETERMINE BYTES WAITING IN INPUT BUFFER
        '------------------------------------------
        ByteCount = Protocol_V2.ResponseMessageLength(pt)
        '------------------------------------
        'READ BYTES FROM PORT INTO DATA ARRAY
        '------------------------------------

        If GetReply(ResponseData, ByteCount, 0) <> ByteCount Or ResponseData(4) <> pt Then

            LogErrorMessage(ComErr.request_serial_number_failure)

            '------------------------------------
            'Send Error Status to Front End
            '------------------------------------
            RaiseEvent OnErrorStatus(Me, ErrLib.Lookup("V2", ResponseData(5)), ResponseData)

            LogFalse("Request Serial Number Failure")

            Return "0"
        End If

        ' Unlike the other replies, the serial number is big-endian, with byte 5 as the most
        ' significant. Bytes &H00, &H01, &HE2, &H40 give 123456. A byte 5 of &H80 or more makes
        ' serialNum negative before it reaches HextoBase36.
        serialNum = ResponseData(5)
        serialNum <<= 8
        serialNum = (serialNum Or ResponseData(6))
        serialNum <<= 8
        serialNum = (serialNum Or ResponseData(7))
        serialNum <<= 8
        serialNum = (serialNum Or ResponseData(8))

        Return HextoBase36(serialNum)
    End Function

#End Region

End Class
