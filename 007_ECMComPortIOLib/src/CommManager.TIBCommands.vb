Imports ComPortLogControl
Imports ComPortLogControl.ComPortLogControl
Imports System.IO
Imports System.IO.Ports
Imports System.ComponentModel
Imports SyvaRa
Imports ECM_Toolbox_Exception_Lib.ECM_ExceptionLogger
Imports ECM_Toolbox_Exception_Lib

Partial Public Class CommManager

#Region "Events"

#End Region

#Region "Data"
    '*******************************************************************
    '  Baudrate choices
    '*******************************************************************

#End Region

#Region "Constants"
    '******************************************************************************
    '  Time constants required by ECM/MPC's.
    '******************************************************************************

#End Region

#Region "TIB Commands"

    'TIB Lowercase T Command
    Private Function TIB_Lowercase_t_Command() As Byte()

        ' ******************************************************************************************************
        ' Name      : TIB_Lowercase_t_Command
        '
        ' Detail    : Reads motor speed and airflow high and low bytes.
        ' returns the 6 byte response
        '
        ' *******************************************************************************************************

        TIB_Lowercase_t_Command = {&H74, &HD} '"t" Command, "CR"

        ' Make sure the comport is opened.
        If (objPort.IsOpen = False) Then
            ConnectToPI(True, False)       ' Make sure not in PIPassThrough mode.
        End If

        ClearReceiveBuffer()

        With objPort
            Log(LogClass.Send, "TIB t (Read RPM) Command:", TIB_Lowercase_t_Command, 2, CommandType.TIB_t)
            .Write(TIB_Lowercase_t_Command, 2)  ' 74 0D

            BytesRead = 0
            BytesRead = .Read(RcvBuf, 6, 300)

            ' Write to Log
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_t)
        End With

        If intLowercase_t_Count = 0 Then
            intLowercase_t_Count += 1
        End If
        Return RcvBuf

    End Function

    'TIB N Command - Set Positive Max Volts
    Public Function SetTIBPositiveMaxVolts() As Boolean

        SetTIBPositiveMaxVolts = True

        Dim byteCommandBytes As Byte() = {&H4E, &H2B, &HFF, &HD}

        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB N+ (Set + Max Volts) Command:", byteCommandBytes, byteCommandBytes.Length, CommandType.TIB_N)            '  write the TIB command to the port
            objPort.Write(byteCommandBytes, 4)   ';  sends "N+ Return"
            Threading.Thread.Sleep(100)

            BytesRead = .Read(RcvBuf, 4, 0)
            ' Write to Log
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_N)

            If BytesRead <> 4 OrElse (RcvBuf(0) <> byteCommandBytes(0) OrElse RcvBuf(1) <> byteCommandBytes(1) OrElse RcvBuf(2) <> byteCommandBytes(2)) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True

    End Function         '  SetTIBPositiveMaxVolts


    'TIB A Command
    Public Function TIB_Uppercase_A_Command() As Boolean

        TIB_Uppercase_A_Command = True

        Dim TIBCommand As Byte()
        TIBCommand = {&H41, &HD}

        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB A Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_A)              '  write the TIB command to the port

            objPort.Write(TIBCommand, TIBCommand.Length)   ';  sends A Return '41 0D
            Threading.Thread.Sleep(700)
            '  get the response from the TIB
            BytesRead = .Read(RcvBuf, TIBCommand.Length + 1, 0)
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_A)
            If ((BytesRead <> TIBCommand.Length + 1) OrElse (RcvBuf(0) <> TIBCommand(0)) OrElse (RcvBuf(1) <> 6) OrElse (RcvBuf(2) <> TIBCommand(1))) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True

    End Function   '  TIB_Uppercase_A_Command

    'TIB Lowercase C Command
    Public Function TIB_Lowercase_c_Command() As Byte()
        Dim TIBCommand As Byte()
        TIBCommand = {&H63, &HD}

        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB c (Read Input Currents) Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_c)                 '  write the TIB command to the port
            objPort.Write(TIBCommand, TIBCommand.Length)    ';  sends "c Return"
            Threading.Thread.Sleep(100)

            BytesRead = .Read(RcvBuf, 4, 0)
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_c)
            If BytesRead < 3 OrElse RcvBuf(0) <> TIBCommand(0) Then
                '  ERROR!
                Return Nothing
            End If
            Return RcvBuf
        End With

    End Function '  TIB_Lowercase_c_Command

    'TIB Lowercase "f" Command
    Public Function TIB_Lowercase_f_Command() As Byte()
        Dim TIBCommand As Byte()
        TIBCommand = {&H66, &HD}

        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB f (Read Input Currents) Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_f)                 '  write the TIB command to the port
            objPort.Write(TIBCommand, TIBCommand.Length)    ';  sends "f Return"
            Threading.Thread.Sleep(100)

            BytesRead = .Read(RcvBuf, 5, 0)
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_f)

            If (BytesRead <> 5 OrElse RcvBuf(0) <> TIBCommand(0)) Then
                '  ERROR!
                Return Nothing
            End If
        End With

        Return RcvBuf
    End Function

    'TIB H Command
    Public Function TIB_Uppercase_H_Command() As Boolean

        ' ******************************************************************************************************
        ' Name      : TIB_Uppercase_H_Command
        ' Detail    : Do ECM passthrough Command. 
        '
        ' *******************************************************************************************************

        Dim TIB_H_Command As Byte()
        TIB_H_Command = {&H48, &HD}

        TIB_Uppercase_H_Command = True

        ClearReceiveBuffer()
        With objPort

            Log(LogClass.Send, "TIB H Command:", TIB_H_Command, TIB_H_Command.Length, CommandType.TIB_H)

            '  write the TIB command to the port
            objPort.Write(TIB_H_Command, TIB_H_Command.Length)   ';  sends "H Return"
            Threading.Thread.Sleep(c_transmit_timeout)
            '  get the response from the TIB
            BytesRead = .Read(RcvBuf, TIB_H_Command.Length, 0)

            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_H)

            If BytesRead <> TIB_H_Command.Length OrElse RcvBuf(0) <> TIB_H_Command(0) OrElse RcvBuf(1) <> TIB_H_Command(1) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True

    End Function       '  TIB_Uppercase_H_Command

    'TIB Uppercase "J" Command
    Public Function TIB_Uppercase_J_Command() As Boolean

        TIB_Uppercase_J_Command = True

        Dim TIB_J_Command As Byte()
        TIB_J_Command = {&H4A, &H45, &H41, &HD}  ';JEA()
        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB JEA Command:", TIB_J_Command, TIB_J_Command.Length, CommandType.TIB_J)
            objPort.Write(TIB_J_Command, TIB_J_Command.Length)    ';  sends "JEA Return"
            '  get the response from the TIB
            BytesRead = .Read(RcvBuf, TIB_J_Command.Length, 500)

            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_J)
            If (BytesRead <> TIB_J_Command.Length - 1) OrElse (RcvBuf(0) <> TIB_J_Command(0) OrElse RcvBuf(1) <> 6) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True
    End Function        '  TIB_Uppercase_J_Command


    'TIB P Command - Turn PWM Drivers ON/OFF
    Public Function TIB_Uppercase_P_Command(ByVal myByte As Byte) As Boolean
        Dim TIBCommand As Byte() = {80, myByte, 13}
        TIB_Uppercase_P_Command = True
        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB P Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_P)         '  write the TIB command to the port
            objPort.Write(TIBCommand, TIBCommand.Length)    ';  sends P&HX Return"
            Threading.Thread.Sleep(100)

            '  get the response from the TIB
            BytesRead = .Read(RcvBuf, TIBCommand.Length, 0)
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_P)
            If (BytesRead <> TIBCommand.Length OrElse RcvBuf(0) <> TIBCommand(0) OrElse RcvBuf(1) <> TIBCommand(1)) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True

    End Function        '  TIB_Uppercase_P_Command


    'TIB N Command - Set Amplitude of PWM Wave
    Public Function TIB_Uppercase_N_Command(ByVal modeByte As Byte, ByVal amplitude As Byte) As Boolean
        TIB_Uppercase_N_Command = True
        Dim TIBCommand As Byte() = {&H4E, modeByte, amplitude, &HD}
        '  Set either the positive or negative PWM amplitude 

        '  The amplitude parameter can range from 1 to 255.
        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB N Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_N)              '  write the TIB command to the port
            objPort.Write(TIBCommand, TIBCommand.Length)
            Threading.Thread.Sleep(100)

            BytesRead = .Read(RcvBuf, TIBCommand.Length, 0)

            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_N)
            If (BytesRead <> TIBCommand.Length OrElse RcvBuf(0) <> TIBCommand(0) OrElse RcvBuf(1) <> TIBCommand(1) OrElse RcvBuf(2) <> TIBCommand(2) OrElse RcvBuf(3) <> TIBCommand(3)) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True

    End Function        '  TIB_Uppercase_N_Command

    'TIB R Command - Read EE memory
    Public Function TIB_Uppercase_R_Command(ByVal BaseAddr As Byte, ByVal NumBytes As Byte) As Byte()
        Dim TIBCommand As Byte() = {&H52, BaseAddr, NumBytes, &HD}
        '  read bytes from NV Memory

        ClearReceiveBuffer()
        Threading.Thread.Sleep(100)
        With objPort
            '  write the TIB command to the port
            Threading.Thread.Sleep(100)
            Log(LogClass.Send, "TIB R (Read EE memory) Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_R)
            .Write(TIBCommand, TIBCommand.Length)
            Threading.Thread.Sleep(2100)
            '  get the response from the TIB
            BytesRead = .Read(RcvBuf, 4 + NumBytes, 0)

            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_R)
            If BytesRead <> TIBCommand.Length + NumBytes OrElse RcvBuf(0) <> TIBCommand(0) OrElse RcvBuf(1) <> TIBCommand(1) OrElse RcvBuf(2) <> TIBCommand(2) Then
                '  ERROR!
                Return Nothing
            End If
        End With


        Return RcvBuf
    End Function       '  TIB_Uppercase_R_Command


    'TIB W Command - Write EE memory
    Public Function TIB_Uppercase_W_Command(ByVal BaseAddr As Byte, ByVal NumBytes As Byte, ByVal memArray As Byte()) As Boolean
        Dim TIBCommand As Byte() = {&H57, &HD}
        ReDim TIBCommand(NumBytes + 3)
        TIBCommand(0) = &H57
        TIBCommand(1) = BaseAddr
        TIBCommand(2) = NumBytes

        Dim i As Integer
        For i = 0 To NumBytes - 1
            TIBCommand(i + 3) = memArray(i)
        Next
        TIBCommand(i + 3) = &HD
        '  write bytes to NV Memory

        ClearReceiveBuffer()
        With objPort
            Log(LogClass.Send, "TIB W (Write EE memory) Command:", TIBCommand, TIBCommand.Length, CommandType.TIB_W)
            .Write(TIBCommand, TIBCommand.Length)
            '  get the response from the TIB
            '  allow for the firmware write time.
            BytesRead = .Read(RcvBuf, 5, 3000)
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_W)

            If ((BytesRead <> 5) OrElse (RcvBuf(0) <> TIBCommand(0) OrElse RcvBuf(1) <> TIBCommand(1) OrElse RcvBuf(2) <> TIBCommand(2) OrElse RcvBuf(3) <> &H6)) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True
    End Function

    'TIB X Command - Set PWM Amplitude
    Public Function TIB_Uppercase_X_Command(ByVal signalValue As Short) As Boolean
        Dim TIBCommand As Byte()
        TIB_Uppercase_X_Command = True

        If (tibVersion >= 24) Then
            'Firmware version 2.4 and up requires a 'P' flag as third byte
            TIBCommand = {&H58, Convert.ToByte(signalValue), &H50, &HD}
        Else
            TIBCommand = {&H58, Convert.ToByte(signalValue), &HD}
        End If

        '  Send TIB X command to set the PWM amplitude to a specified value
        ClearReceiveBuffer()
        ' Make sure the comport is opened.
        If (objPort.IsOpen = False) Then
            ConnectToPI(True, False)       ' Make sure not in PIPassThrough mode.
        End If

        With objPort
            Log(LogClass.Send, "TIB X (Set PWM) Command:", TIBCommand, Convert.ToInt16(TIBCommand.Length), CommandType.TIB_X)
            .Write(TIBCommand, TIBCommand.Length)     '  Send the X amplitude
            BytesRead = .Read(RcvBuf, TIBCommand.Length, 0)
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_X)

            If BytesRead <> TIBCommand.Length OrElse RcvBuf(0) <> TIBCommand(0) OrElse RcvBuf(1) <> TIBCommand(1) Then
                '  ERROR!
                Return False
            End If
        End With

        Return True

    End Function 'TIB_Uppercase_X_Command

    'TIB Uppercase G Command
    Private Function TIB_Uppercase_G_Command() As Byte()

        ' ******************************************************************************************************
        ' Name      : TIB_Uppercase_G_Command
        '
        ' Detail    : Reads motor speed high and low bytes.
        ' - 4 bytes returned
        '
        ' *******************************************************************************************************

        TIB_Uppercase_G_Command = {&H47, &HD} '"G" Command, "CR"

        ' Make sure the comport is opened.
        If (objPort.IsOpen = False) Then
            ConnectToPI(True, False)       ' Make sure not in PIPassThrough mode.
        End If

        ClearReceiveBuffer()

        With objPort
            Log(LogClass.Send, "TIB G (Read RPM) Command:", TIB_Uppercase_G_Command, 2, CommandType.TIB_G)
            .Write(TIB_Uppercase_G_Command, 2)  ' 47 0D
            BytesRead = 0
            BytesRead = .Read(RcvBuf, 4, 300)

            ' Write to Log
            Log(LogClass.Receive, "Response:", RcvBuf, BytesRead, CommandType.TIB_G)
        End With

        Return RcvBuf

    End Function

    Public Function TIBGetMotorRPM() As Double

        ' ******************************************************************************************************
        ' Name      : TIBGetMotorRPM
        ' Detail    : Sends the TIB get speed command for the TIB version and computes the speed
        ' from the response. Returns 0 if the response packet has the wrong length.
        ' *******************************************************************************************************

        ' Category Variables
        Dim dblByteHigh As Double
        Dim dblByteLow As Double

        Dim rcvByte() As Byte

        If (tibVersion < 20) Then
            rcvByte = TIB_Uppercase_G_Command()

            If BytesRead <> 4 Then
                ' Return 0 if Response packet Wrong Length
                TIBGetMotorRPM = 0
                Exit Function
            End If
        Else
            rcvByte = TIB_Lowercase_t_Command()

            If BytesRead <> 6 Then
                ' Return 0 if Response packet Wrong Length
                TIBGetMotorRPM = 0
                Exit Function
            End If
        End If

        dblByteHigh = Convert.ToDouble(rcvByte(1))
        dblByteLow = Convert.ToDouble(rcvByte(2))
        ' Return MotorRPM information from response packet
        TIBGetMotorRPM = GetSpeed(dblByteHigh, dblByteLow)

    End Function


    Public Function TIBGetMotorRPM_CFM() As Double()

        ' ******************************************************************************************************
        ' Name      : TIBGetMotorRPM_CFM
        ' Engineer  : depreciated
        ' Describe    : Gets Cubic feet per minute (Airflow) and RPM.
        '*******************************************************************************************************

        Dim rpm, CFM As Double
        Dim highByte, lowByte, cfmHighByte, cfmLowByte As Double

        Dim TibReturn(1) As Double

        Dim rcvByte() As Byte
        If (tibVersion < 20) Then
            rcvByte = TIB_Uppercase_G_Command()

            If BytesRead <> 4 Then
                TibReturn(0) = 0
                TibReturn(1) = 0
                Return TibReturn
            End If

            highByte = Convert.ToDouble(rcvByte(1))
            lowByte = Convert.ToDouble(rcvByte(2))
            rpm = GetSpeed(highByte, lowByte)
            TibReturn(0) = rpm
            TibReturn(1) = 0
        Else
            rcvByte = TIB_Lowercase_t_Command()

            If BytesRead <> 6 Then
                TibReturn(0) = 0
                TibReturn(1) = 0
                Return TibReturn
            End If

            If Not (IsNothing(rcvByte)) Then
                highByte = Convert.ToDouble(rcvByte(1))
                lowByte = Convert.ToDouble(rcvByte(2))
                cfmHighByte = Convert.ToDouble(rcvByte(3))
                cfmLowByte = Convert.ToDouble(rcvByte(4))
                rpm = GetSpeed(highByte, lowByte)
                CFM = GetCFM(cfmHighByte, cfmLowByte)
            End If
            TibReturn(0) = rpm
            TibReturn(1) = CFM
        End If

        Return TibReturn
    End Function
    'Calculate the airflow from the responce bytes
    Private Function GetCFM(ByVal byHigh As Double, ByVal byLow As Double) As Integer

        If ((byHigh > 0 Or byLow > 0) And (byHigh <> 39)) Then
            Return Convert.ToInt32((256 * byHigh) + byLow)
        Else
            Return 0
        End If
    End Function

    ' Calculate the speed from the response bytes
    Private Function GetSpeed(ByVal byHigh As Double, ByVal byLow As Double) As Integer

        Dim intSpeed As Double
        Dim Velocity As Double

        Select Case tibVersion
            Case 5 To 8
                If ((byHigh > 0) Or (byLow > 0)) And byHigh <> 39 Then
                    intSpeed = (256 * byHigh) + byLow
                    Velocity = 9.216E+06 / ((16 * intSpeed) + byHigh + 108)
                Else
                    Velocity = 0
                End If
            Case Is >= 20
                If ((byHigh > 0) Or (byLow > 0)) And byHigh <> 39 Then
                    intSpeed = (256 * byHigh) + byLow
                    If intSpeed > 0 Then
                        Velocity = 5.104167E+06 / intSpeed
                    Else
                        Velocity = 0
                    End If
                Else
                    Velocity = 0
                End If
            Case Else
                Velocity = 0
        End Select

        Return Convert.ToInt32(Velocity)
    End Function
    '  Tests the cable connections to the MPC
    Public Function TestCableConnections(Optional ByVal CableTestValue As Byte = &H40, Optional ByVal objMPT As UserMemory.ProductTypes = UserMemory.ProductTypes.NONE) As Boolean

        If (objPort.IsOpen = False) Then
            If objMPT = UserMemory.ProductTypes.BT Then
                ConnectToPI(True, True) 'B/T we want to force SAM 3 Pin if a SAM is found even with ACK errors
            Else
                ConnectToPI(True, False) 'Only SAM 5 Pin will force SAM mode if ACK is not returned.
            End If
        End If

        If (Not objPort.IsOpen) Then
            Return False
        End If

        If (PIPassthroughModeActive) Then
            ResetTIB()
        End If

        With objPort

            ' SW-4 Force Enable, but not Fire Signal Enable.  This allows for VBAT power supply.
            Dim byteArrFSWcmd() As Byte = {&H77, &HE6, &HD}
            ClearReceiveBuffer()
            .Write(byteArrFSWcmd, 3)
            Threading.Thread.Sleep(100)
            BytesRead = .Read(RcvBuf, 3, 0)

            If (BytesRead <> 3) Or (RcvBuf(0) <> &H77) Then
                LogErrorMessage(CommManager.ComErr.cable_connections_failure)
                Return False
            End If

            Threading.Thread.Sleep(100)

            Dim byteArrPackettoSend() As Byte = {&H4E, &H2B, &HFF, &HD}
            ClearReceiveBuffer()

            '  Send TIB N+return Amplitude_byte to ensure a 100% PWM is yielded on the SW line.
            .Write(byteArrPackettoSend, 4)
            Threading.Thread.Sleep(100)
            BytesRead = .Read(RcvBuf, 4, 0)
            If BytesRead <> 4 Then
                LogErrorMessage(CommManager.ComErr.cable_connections_failure)
                Return False
            End If

            Threading.Thread.Sleep(100)

            Dim byteArrFSWcmd2() As Byte = {SW_KEYCONST_H, &HD}
            ClearReceiveBuffer()
            .Write(byteArrFSWcmd2, 2)
            Threading.Thread.Sleep(1000)
            BytesRead = .Read(RcvBuf, 5, 0)

            If BytesRead <> 5 Then
                LogErrorMessage(CommManager.ComErr.cable_connections_failure)
                Return False
            Else
                If ((RcvBuf(2) And CableTestValue) = CableTestValue) OrElse (objMPT = UserMemory.ProductTypes.BT AndAlso RcvBuf(0) = SW_KEYCONST_H AndAlso RcvBuf(1) = &HFF AndAlso RcvBuf(2) = &H0 AndAlso RcvBuf(3) = &HFF AndAlso RcvBuf(4) = &HD) Then
                    ClearReceiveBuffer()
                    .ClearErrors()
                    'Cable test Passed
                    Return True
                Else
                    LogErrorMessage(CommManager.ComErr.cable_connections_failure)
                    Return False
                End If
            End If

        End With
    End Function
    Public Function ReportTIBVersion() As Integer

        If (objPort.IsOpen = False) Then
            ConnectToPI(True, False)
        End If

        If (objPort.IsOpen = False) Then
            Return 0
        End If

        '  Ensure the TIB is not in passthrough mode.
        If (PIPassthroughModeActive) Then
            ResetTIB()
        End If

        Dim TIBcmd As Byte() = {&H6E, &HD} 'byteCommandAsString:="n CR"
        '  get version of code loaded on TIB

        ClearReceiveBuffer()
        objPort.Write(TIBcmd, 2)
        BytesRead = objPort.Read(RcvBuf, 3, 0)

        'check for echo
        If (BytesRead <> 3) Or (RcvBuf(0) <> &H6E) Then
            LogErrorMessage(CommManager.ComErr.tib_init_failure)
            Return 0
        End If

        Return (Convert.ToInt16(RcvBuf(1)))

    End Function                                          '  ReportTIBVersion


    Public Function EnterPIPassthroughMode(Optional ByVal ForceExit As Boolean = True, Optional ByVal AttemptSAMM As Boolean = True) As Boolean
        'Protocol:  Uppercase "P" ProgramFlash, &H31 ("1"), Return
        EnterPIPassthroughMode = False
        Dim SAMMLevel As Short = -1

        If PIPassthroughModeActive = True Then
            Return True
        End If

        If (Not Connected) Then
            ConnectToPI(True, False)
        End If

        If Not Connected Then
            Return False
        End If

        '----- LOOPING --------
        'Level -1 uses the saved communications mode, levels 0 to 2 standard mode,
        '  levels 3, 5 and 7 SAM 5 pin mode, levels 4, 6 and 8 SAM 3 pin mode.
        While Not PIPassthroughModeActive And (SAMMLevel < 9)
            If AttemptSAMM = True Then

                Select Case SAMMLevel
                    Case -1
                        Select Case My.MySettings.Default.DEFAULT_COMMUNICATIONS_MODE.ToUpper
                            Case "STANDARD"
                                Call EnterPIPassthroughMode_Standard()
                            Case "SAMM3PIN"
                                Call EnterPIPassthroughMode_SAMM3Pin()
                            Case "SAMM5PIN"
                                Call EnterPIPassthroughMode_SAMM5Pin()
                            Case Else
                        End Select
                    Case Is < 3
                        Call EnterPIPassthroughMode_Standard()
                    Case 3, 5, 7
                        Call EnterPIPassthroughMode_SAMM5Pin()
                    Case 4, 6, 8
                        Call EnterPIPassthroughMode_SAMM3Pin()
                End Select
            Else
                If SAMMLevel > 2 Then
                    Return False
                End If

                Call EnterPIPassthroughMode_Standard()
                PIPassthroughModeActive = True
                Return True

            End If

            PIPassthroughModeActive = True

            If EnterX13TestMode(True) Then

                If ForceExit = True Then
                    ExitX13TestMode()
                End If
                PIPassthroughModeActive = True

                Select Case SAMMLevel
                    Case 0, 1, 2
                        My.MySettings.Default.DEFAULT_COMMUNICATIONS_MODE = "STANDARD"
                    Case 3, 5, 7
                        My.MySettings.Default.DEFAULT_COMMUNICATIONS_MODE = "SAMM5PIN"
                    Case 4, 6, 8
                        My.MySettings.Default.DEFAULT_COMMUNICATIONS_MODE = "SAMM3PIN"
                End Select
                Return True
            Else
                PIPassthroughModeActive = False
                ResetTIB()
            End If
            SAMMLevel += 1
        End While

        Return PIPassthroughModeActive

    End Function

    Private Sub EnterPIPassthroughMode_Standard()

        With objPort

            Dim TIBcmd As Byte() = {&H50, &H31, &HD}      'byteCommandAsString:="P1 CR"
            '"Program Flash"
            ClearReceiveBuffer()
            .Write(TIBcmd, 3)
            .Read(RcvBuf, 3, 0)
            '  TIB now in programming mode

            Dim passthroughCommand() As Byte = {&H72, &HD}                    'byteCommandAsString:="r CR"
            ClearReceiveBuffer()
            .Write(passthroughCommand, 2)
            Threading.Thread.Sleep(100)

            .Baudrate = m_baudrate
            Threading.Thread.Sleep(m_mtrinitdelay)
            ClearReceiveBuffer()
            .ClearErrors()
        End With


    End Sub

    Private Sub EnterPIPassthroughMode_SAMM5Pin()
        With objPort

            Dim TIBcmd As Byte() = {&H50, &H31, &HD}      'byteCommandAsString:="P1 CR"
            '"Program Flash"
            ClearReceiveBuffer()
            .Write(TIBcmd, 3)
            .Read(RcvBuf, 3, 0)
            '  TIB now in programming mode
            Dim TIBcmd2() As Byte = {&H64, &H3B, &HD}                    'byteCommandAsString:="d; CR"
            ClearReceiveBuffer()
            .Write(TIBcmd2, 3)
            Threading.Thread.Sleep(100)

            Dim passthroughCommand() As Byte = {&H72, &H1, &HD}
            ClearReceiveBuffer()
            .Write(passthroughCommand, 3)
            Threading.Thread.Sleep(100)

            .Baudrate = m_baudrate
            Threading.Thread.Sleep(m_mtrinitdelay)
            ClearReceiveBuffer()
            .ClearErrors()
        End With

    End Sub
    Private Sub EnterPIPassthroughMode_SAMM3Pin()
        With objPort

            Dim TIBcmd As Byte() = {&H50, &H31, &HD}      'byteCommandAsString:="P1 CR"
            '"Program Flash"
            ClearReceiveBuffer()
            .Write(TIBcmd, 3)
            .Read(RcvBuf, 3, 0)
            '  TIB now in programming mode

            Dim TIBcmd2() As Byte = {&H64, &H23, &HD}                    'byteCommandAsString:="d# CR"
            ClearReceiveBuffer()
            .Write(TIBcmd2, 3)
            Threading.Thread.Sleep(100)

            Dim passthroughCommand() As Byte = {&H72, &H3, &HD}
            ClearReceiveBuffer()
            .Write(passthroughCommand, 3)
            Threading.Thread.Sleep(100)

            .Baudrate = m_baudrate
            Threading.Thread.Sleep(m_mtrinitdelay)
            ClearReceiveBuffer()
            .ClearErrors()
        End With

    End Sub

    Private Sub ClearReceiveBuffer()

        'Clear the input stream in case any old garbage is still stuck there
        Array.Clear(RcvBuf, 0, RcvBuf.Length)
        BytesRead = 0

        If objPort.PurgePort(SerialPort.Purge.receiveOnly) = False Then
            LogErrorMessage(CommManager.ComErr.comport_purge_failure)
        End If
    End Sub

    Public Function BaudRates() As Collection
        '  Return a list of available baudrates
        Return New Collection From {{"2400"}, {"4800"}, {"9600"}, {"19200"}}
    End Function                          ' BaudRates

    Public Function BaudRateFromString(ByVal baudAsString As String) As t_baudrate

        Select Case baudAsString
            Case "2400"
                Return t_baudrate.b2400
            Case "4800"
                Return t_baudrate.b4800
            Case "9600"
                Return t_baudrate.b9600
            Case "19200"
                Return t_baudrate.b19200
            Case Else
                '  ERROR!
                Return t_baudrate.b4800
        End Select

    End Function                      '  BaudRateFromString

    Public Property BaudRate() As t_baudrate
        Get
            '  Return current baudrate
            Return m_baudrate
        End Get
        Set(ByVal eBaud As t_baudrate)
            '  Set baudrate to "b"
            m_baudrate = eBaud
        End Set
    End Property     '  BaudRate

    Public Function BaudRateAsString(ByVal b As t_baudrate) As String
        '  Return the baudrate as a string
        Select Case b
            Case t_baudrate.b2400
                Return "2400"
            Case t_baudrate.b4800
                Return "4800"
            Case t_baudrate.b9600
                Return "9600"
            Case t_baudrate.b19200
                Return "19200"
            Case Else
                '  ERROR!
                Return Nothing
        End Select

    End Function '  BaudRateAsString

#End Region


#Region "Logging"

    Private Sub Log(ByVal lgClass As LogClass, ByVal hdr As String, ByVal msg() As Byte, ByVal sz As Short, Optional ByVal lgType As CommandType = Nothing)
        Dim i As Short
        Dim str As String
        str = (hdr & " ")
        If ((sz = 5) AndAlso (msg(0) = Protocol_X13.ExceptionResponse) AndAlso (msg(1) = 5)) Then
            str = str & "[" & Protocol_X13.ErrorCodeAsString(CType(msg(2), Protocol_X13.t_error_codes)) & "] "
        End If
        If ((sz = 7) AndAlso (msg(0) = Protocol_V1.ExceptionResponse) AndAlso (msg(1) = 7)) Then
            str = str & "[" & Protocol_V1.ErrorCodeAsString(CType(msg(3), Protocol_V1.t_error_codes)) & "] "
        End If

        If ((sz = 9) AndAlso (msg(0) = Protocol_V2.ExceptionResponse) AndAlso _
            (msg(1) = 9)) Then
        End If


        For i = 0 To sz - 1
            str = str & " " & Format(msg(i), "X").PadLeft(2, "0"c)
        Next i

        If Not m_log Is Nothing Then
            m_log.Log(lgClass, str & vbCrLf, lgType)
        End If

        RaiseEvent OnStatus(Me, lgClass, str)

        ' debugging output
        Debug.Print(str)


    End Sub

    Private Function LogFalse(ByVal msg As String) As Boolean

        ' always called from an invalid condition, so returning FALSE, and logging the error

        If Not m_log Is Nothing Then
            m_log.Log(LogClass.Msg, msg & vbCrLf, Nothing)
        End If

        Return False

    End Function

    Public Sub SetLogWindow(ByRef log As ComPortLogControl.ComPortLogControl)

        '****************************************************************
        '  Set log window to view serial traffic
        '
        '  Accepts:
        '		log 	 reference to log window
        '****************************************************************

        m_log = log

    End Sub

    Private Sub LogSend(ByVal strMsg As String)

        If Not m_log Is Nothing Then
            m_log.Log((LogClass.Send), strMsg, Nothing)
        End If

    End Sub

    Private Sub LogRcv(ByVal strMsg As String)

        If Not m_log Is Nothing Then
            m_log.Log((LogClass.Receive), strMsg, Nothing)
        End If

    End Sub

#End Region

End Class
