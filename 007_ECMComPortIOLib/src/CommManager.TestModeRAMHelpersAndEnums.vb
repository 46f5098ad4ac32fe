Option Strict Off
Option Explicit On

Imports System.IO.Ports
Imports System.Text
Partial Public Class CommManager

#Region "Private constants"

#End Region

#Region "Private Variables"

    '-----------------------------
    'Objects used in this class
    '-----------------------------

    'Variable that will hold our comport object

    'An array of buffers used to receive data

    '-----------------------------
    'Helper routines
    '-----------------------------

    ' Special ComPort name comparer to sort ComPorts by number (not by string)
    Private Class ComPortComparer
        Implements IComparer(Of String)

        ''' <summary>
        ''' Sorts port names by the number after their first three characters, so "COM10" comes
        ''' after "COM2" rather than before it. A name shorter than three characters makes Substring
        ''' throw, and one of exactly three characters never parses.
        ''' </summary>
        Private Function comparePortNames(ByVal a As String, ByVal b As String) As Integer Implements IComparer(Of String).Compare
            Dim intA As Integer, intB As Integer
            If Not Integer.TryParse(a.Substring(3), intA) Then
                Return -1
            End If
            If Not Integer.TryParse(b.Substring(3), intB) Then
                Return -1
            End If
            Return intA.CompareTo(intB)
        End Function

    End Class
#End Region

#Region "Motor Settings Setting and Configuration Routines"


#Region "Test Mode designated commands"

    Public Function RequestRAMWordTM(ByVal id As Byte, ByRef outValueLow As Byte, ByRef outValueHigh As Byte) As Boolean
        Dim txmsgtype As Protocol_X13.t_commands 'Response message variable
        txmsgtype = Protocol_X13.t_commands.Request_RAM_Word

        ' Each step here runs only if the one before it succeeded: connect, then passthrough, then
        ' X13 test mode. If any flag is still False afterwards, the method returns its failure
        ' value and nothing is sent.
        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return False
        End If

        ' Build Command
        Dim messagedata(0) As Byte
        messagedata(0) = (id)   'Byte ID
        Dim msgtosend() As Byte = BuildX13Message(txmsgtype, messagedata)
        Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

        Dim bstatus As Boolean = True
        'Validate message response
        If rxmsg.Length = 7 Then
            ' A valid reply is exactly 7 bytes. Byte 0 and byte 2 must match the request, byte 1
            ' must hold the length 7, and bytes 3 and 4 carry the value low byte first.
            If rxmsg(0) <> msgtosend(0) Then
                bstatus = False 'Invalid packet size
            End If
            If rxmsg(1) <> 7 Then
                bstatus = False 'Invalid packet size
            End If
            If rxmsg(2) <> msgtosend(2) Then
                bstatus = False 'Invalid checksum
            End If
        Else
            bstatus = False 'Invalid response packet size
        End If

        If bstatus = True Then
            outValueLow = rxmsg(3)
            outValueHigh = rxmsg(4)
            Return True
        Else
            Return LogFalse(String.Format("Failed to get value of byte ID {0}", id))
        End If
    End Function

    ''' <summary>
    ''' The reply is checked the same way as in RequestRAMWordTM, for the 9-byte long word reply,
    ''' and it is read as a 32-bit value from bytes 3 to 6, least significant byte first.
    ''' </summary>
    Public Function RequestRAMLongWordTM(ByVal id As Byte, ByRef outValue As UInt32) As Boolean
        Dim txmsgtype As Protocol_X13.t_commands 'Response message variable
        txmsgtype = Protocol_X13.t_commands.Request_RAM_LongWord

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return False
        End If

        ' Build Command
        Dim messagedata(0) As Byte
        messagedata(0) = (id)   'Byte ID
        Dim msgtosend() As Byte = BuildX13Message(txmsgtype, messagedata)
        Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

        Dim bstatus As Boolean = True
        'Validate message response
        If rxmsg.Length = 9 Then
            If rxmsg(0) <> msgtosend(0) Then
                bstatus = False 'Invalid packet size
            End If
            If rxmsg(1) <> 9 Then
                bstatus = False 'Invalid packet size
            End If
            If rxmsg(2) <> msgtosend(2) Then
                bstatus = False 'Invalid checksum
            End If
        Else
            bstatus = False 'Invalid response packet size
        End If

        ' rxmsg(6) * 16777216 + rxmsg(5) * 65536 + rxmsg(4) * 256 + rxmsg(3)
        If bstatus = True Then
            ' The '#' makes the first product a Double, so a top byte of 128 or more cannot
            ' overflow Integer. For example, bytes 78 56 34 12 give &H12345678.
            outValue = (rxmsg(6) * 16777216# + rxmsg(5) * 65536 + rxmsg(4) * 256 + rxmsg(3))
            Return True
        Else
            Return LogFalse(String.Format("Failed to get value of byte ID {0}", id))
        End If
    End Function
    Public Function SetRAMByteTM(ByVal id As Byte, ByVal value As Byte) As Boolean
        Dim txmsgtype As Protocol_X13.t_commands 'Response message variable
        txmsgtype = Protocol_X13.t_commands.Set_RAM_Byte

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return False
        End If

        ' Build Command
        Dim messagedata(1) As Byte
        messagedata(0) = (id)   'Byte ID
        messagedata(1) = (value)                                        'Byte data to set
        Dim msgtosend() As Byte = BuildX13Message(txmsgtype, messagedata)
        Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

        Dim bstatus As Boolean = True
        'Validate message response
        If rxmsg.Length = msgtosend.Length Then
            'Check if send and response packets match
            For idx As Integer = 0 To msgtosend.Length - 1
                ' A set command only succeeds if the controller echoes back the exact bytes it was
                ' sent, with the same length.
                If msgtosend(idx) <> rxmsg(idx) Then
                    bstatus = False
                    Exit For
                End If
            Next
        Else
            bstatus = False 'Invalid response packet size
        End If

        If bstatus = True Then
            Return True
        Else
            Return LogFalse(String.Format("Failed to set byte ID {0} to {1}", id, value))
        End If
    End Function
    Public Function SetRAMWordTM(ByVal id As Byte, ByVal valueLow As Byte, ByVal valueHigh As Byte) As Boolean
        Dim txmsgtype As Protocol_X13.t_commands 'Response message variable
        txmsgtype = Protocol_X13.t_commands.Set_RAM_Word

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return False
        End If

        ' Build Command
        Dim messagedata(2) As Byte
        messagedata(0) = (id)   'Byte ID
        messagedata(1) = (valueLow)                                        'Byte data to set
        messagedata(2) = (valueHigh)                                        'Byte data to set
        Dim msgtosend() As Byte = BuildX13Message(txmsgtype, messagedata)
        Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

        Dim bstatus As Boolean = True
        'Validate message response
        If rxmsg.Length = msgtosend.Length Then
            'Check if send and response packets match
            For idx As Integer = 0 To msgtosend.Length - 1
                If msgtosend(idx) <> rxmsg(idx) Then
                    bstatus = False
                    Exit For
                End If
            Next
        Else
            bstatus = False 'Invalid response packet size
        End If

        If bstatus = True Then
            Return True
        Else
            Return LogFalse(String.Format("Failed to set byte ID {0} to {1}", id, valueLow + valueHigh * 256))
        End If
    End Function
    ''' <summary>
    ''' Under Option Strict Off, the Single is rounded to a whole number (banker's rounding) before
    ''' its four bytes are taken, so any fraction is lost. For example, 1000.6 is sent as 1001,
    ''' which goes out as E9 03 00 00 after the ID, low byte first.
    ''' </summary>
    Public Function SetRAMLongWordTM(ByVal id As Byte, ByVal value As Single) As Boolean
        Dim txmsgtype As Protocol_X13.t_commands 'Response message variable
        txmsgtype = Protocol_X13.t_commands.Set_RAM_LongWord

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return False
        End If

        ' Build Command
        Dim messagedata() As Byte = {id, value And 255, (value >> 8) And &HFF, (value >> 16) And &HFF, (value >> 24) And &HFF}
        Dim msgtosend() As Byte = BuildX13Message(txmsgtype, messagedata)
        Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

        Dim bstatus As Boolean = True
        'Validate message response
        If rxmsg.Length = msgtosend.Length Then
            'Check if send and response packets match
            For idx As Integer = 0 To msgtosend.Length - 1
                If msgtosend(idx) <> rxmsg(idx) Then
                    bstatus = False
                    Exit For
                End If
            Next
        Else
            bstatus = False 'Invalid response packet size
        End If

        If bstatus = True Then
            Return True
        Else
            Return LogFalse(String.Format("Failed to set byte ID {0} to {1}", id, value))
        End If
    End Function

#End Region
    Public Function SetRegModeTM(ByVal regMode As SyvaRa.UserMemory.RegulationMode) As Boolean
        'straight 32 bit register write Variables
        Dim regConfig As Byte = &H0
        Dim nRegConfig As Byte

        ' Regulation Mode straight 32-bit register
        Const btRegIdReg1 As Byte = &HB

        If Not RequestRAMByteTM(btRegIdReg1, regConfig) Then
            Return False
        End If
        ' &HE7 clears bits 3 and 4 and keeps every other bit. Speed then sets bit 3 and torque
        ' sets bit 4, so &H1F becomes &H07 and then &H0F for speed. The write below only happens
        ' when this changes the byte.
        nRegConfig = regConfig And &HE7
        Select Case regMode
            Case SyvaRa.UserMemory.RegulationMode.SPEED
                nRegConfig = nRegConfig Or &H8
            Case SyvaRa.UserMemory.RegulationMode.TORQUE
                nRegConfig = nRegConfig Or &H10
            Case Else
                'Any other mode is not supported
                Return LogFalse(String.Format("Regulation Mode {0} is not supported", regMode.ToString()))
        End Select

        'Now write the new value only if it is different from the original
        If regConfig <> nRegConfig AndAlso Not SetRAMByteTM(btRegIdReg1, CByte(nRegConfig)) Then
            Return False
        End If

        Return True

    End Function

    '-----------------------------------------------------------------------------------------
    'SetCutbackSlope 
    '-----------------------------------------------------------------------------------------
    Public Function SetCutbackSlopeTM(ByVal Slope As CommManager.PercentCutBackSlope) As Boolean
        ' Only the low byte of the slope value is written, to RAM ID &H7.
        Return SetRAMByteTM(&H7, CByte(Slope And &HFF))
    End Function
    '-----------------------------------------------------------------------------------------
    'SetCutbackSpeed 
    '-----------------------------------------------------------------------------------------
    Public Function SetCutbackSpeedTM(ByVal CutbackSpeed As Integer) As Boolean
        ' The speed is scaled by 22/256 and rounded down, and only the low 8 bits are kept. For
        ' example, 1000 gives 85, and 3000 gives 257, which is sent as 1.
        Return SetRAMByteTM(&H6, CByte(CInt(Int((CutbackSpeed * 22) / 256)) And &HFF))
    End Function
    Public Function SetSlewRateTM(ByVal Slewvalue As Slewrate) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The mode word at &amp;HB is written before any constant is checked. If a constant is
    ''' rejected, the mode word and every constant before it have already been written.
    ''' </summary>
    Public Function SetBlowerConstantsTM(ByVal A1 As Double, ByVal A2 As Double, ByVal A3 As Double, ByVal A4 As Double) As Boolean
        Dim bytValLow As Byte
        Dim bytValHi As Byte

        'First we enable the static "MANUAL Configuration" mode
        If Not RequestRAMWordTM(&HB, bytValLow, bytValHi) Then
            Return False
        End If
        ' The low byte is forced to &H09 and bit 1 of the high byte is cleared. The CCFM overload
        ' sets that same bit instead.
        bytValLow = &H9
        bytValHi = CByte(bytValHi And &HFD)
        If Not SetRAMWordTM(&HB, bytValLow, bytValHi) Then
            Return False
        End If

        'Set Blower Constant A1
        If A1 > 2.0 Then
            Return LogFalse("Failure: Blower Constant A1 cannot be > 2")
        ElseIf A1 < 1.0 Then
            Return LogFalse("Failure: Blower Constant A1 cannot be < 1")
        Else
            ' A1 must be between 1 and 2 and is mapped onto 0 to 255, rounding half up. For
            ' example, A1 = 1.5 gives 128.
            bytValLow = CByte(Int((A1 - 1) * 255 + 0.5))
            If Not SetRAMWordTM(CByte(&HC), bytValLow, CByte(0)) Then
                Return False
            End If
        End If

        'Set Blower Constant A2
        If A2 > 1.0 Then
            Return LogFalse("Failure: Blower Constant A2 cannot be > 1")
        ElseIf A2 < 0.0 Then
            Return LogFalse("Failure: Blower Constant A2 cannot be < 0")
        Else
            ' A2 must be between 0 and 1 and is mapped onto 0 to 255, rounding half up. For
            ' example, A2 = 0.5 gives 128.
            bytValLow = CByte(Int((A2 * 255) + 0.5))
            If Not SetRAMWordTM(CByte(&HD), bytValLow, CByte(0)) Then
                Return False
            End If
        End If

        'Set Blower Constant A3
        If A3 > 1.0 Then
            Return LogFalse("Failure: Blower Constant A3 cannot be > 1")
        ElseIf A3 <= 0.0 Then
            Return LogFalse("Failure: Blower Constant A3 cannot be < 0")
        Else
            ' The stored word is log2(1/A3) / 2 * 4096, and the low byte keeps only its upper four
            ' bits. For example, A3 = 0.5 gives 2048, sent as low &H00 and high &H08. A3 = 0.25
            ' gives 4096, sent with high byte &H10. A3 must be above 0 so the logarithm stays
            ' finite.
            bytValLow = CByte(CInt(Int(Math.Log(1 / A3) / Math.Log(2.0) / 2 * 4096)) And &HF0)
            bytValHi = CByte(Int((CInt(Int(Math.Log(1 / A3) / Math.Log(2.0) / 2 * 4096)) And &HFF00) / 256))
            If Not SetRAMWordTM(CByte(&HE), bytValLow, bytValHi) Then
                Return False
            End If
        End If

        'Set Blower Constant A4
        If A4 > 1.99 Then
            Return LogFalse("Failure: Blower Constant A4 cannot be > 1.99")
        ElseIf A4 < 0.0 Then
            Return LogFalse("Failure: Blower Constant A4 cannot be < 0")
        Else
            ' A4 must be between 0 and 1.99 and is halved before mapping onto 0 to 255. For
            ' example, A4 = 1.0 gives 128.
            bytValLow = CByte(Int(((A4 * 255) / 2) + 0.5))
            ' SW_KEYCONST_L (&HF) is used here as the RAM ID for A4.
            If Not SetRAMWordTM(CByte(SW_KEYCONST_L), bytValLow, CByte(0)) Then
                Return False
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Mpt goes through CDbl, so an empty or non-numeric string throws instead of returning False.
    ''' A value of 40 writes K0 to K6 to IDs 47 to 53. Any other value writes them to IDs 35 to 41.
    ''' </summary>
    Public Function SetBlowerConstantsTM(ByVal K0 As Single, ByVal K1 As Single, ByVal K2 As Single, ByVal K3 As Single, ByVal K4 As Single, ByVal K5 As Single, ByVal K6 As Single, ByVal Mpt As String) As Boolean
        Dim bytValLow As Byte
        Dim bytValHi As Byte
        Const AlphaCoeffK0 As Byte = 47
        Const auiCoeffK0 As Byte = 35
        If CDbl(Trim(Mpt)) = 40 Then

            'Set the CCFM update mode
            If Not RequestRAMWordTM(&HB, bytValLow, bytValHi) Then
                Return False
            End If
            ' Both branches first set the same CCFM update mode: low byte &H08, with bit 1 of the
            ' high byte set.
            bytValLow = &H8
            bytValHi = CByte(bytValHi Or &H2)
            If Not SetRAMWordTM(CByte(&HB), bytValLow, bytValHi) Then
                Return False
            End If

            ' Each K is rounded to a whole number by SetRAMLongWordTM. Writing stops at the first
            ' failure, and the coefficients before it stay written.
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 0, K0)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 1, K1)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 2, K2)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 3, K3)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 4, K4)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 5, K5)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(AlphaCoeffK0 + 6, K6)) Then
                Return False

            End If
        Else
            'Set the CCFM update mode
            If Not RequestRAMWordTM(&HB, bytValLow, bytValHi) Then
                Return False
            End If
            bytValLow = &H8
            bytValHi = CByte(bytValHi Or &H2)
            If Not SetRAMWordTM(CByte(&HB), bytValLow, bytValHi) Then
                Return False
            End If

            If Not (SetRAMLongWordTM(auiCoeffK0 + 0, K0)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(auiCoeffK0 + 1, K1)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(auiCoeffK0 + 2, K2)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(auiCoeffK0 + 3, K3)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(auiCoeffK0 + 4, K4)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(auiCoeffK0 + 5, K5)) Then
                Return False
            End If
            If Not (SetRAMLongWordTM(auiCoeffK0 + 6, K6)) Then
                Return False
            End If
        End If
        Return True
    End Function
    Public Function IsCCFM2Supported() As Boolean
        Dim FeatureFlags As UInt32

        'First read the Controller, Feature and Revision 
        If Not RequestFeatureRevTM(FeatureFlags) Then
            Return False
        End If

        'Then check for the CCFM2 support feature flag 
        If (FeatureFlags And 0) <> 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    Private Function ConvertBinary16ToRAMValue(ByVal byteLow As Byte, ByVal byteHigh As Byte) As UInt32
        Dim value16 As Int16
        Dim retValue32 As UInt32
        Dim shiftCount As Byte
        value16 = byteHigh * 256 + byteLow
        retValue32 = value16 And &H3FF

        'Decode value
        shiftCount = (value16 And &H7C00) >> 10

        If (value16 And &H7FFF) Then
            retValue32 = retValue32 Or &H400
        End If
        Dim shiftCount2 As Int16
        shiftCount2 = shiftCount - 10
        If shiftCount2 > 0 Then
            retValue32 <<= shiftCount2
        Else
            retValue32 <<= shiftCount
            retValue32 >>= 10
        End If

        If value16 < 0 Then
            retValue32 = -retValue32
        End If

        Return retValue32
    End Function
    Public Function SetSpeedLoopConstantsTM(ByVal KP As Byte, ByVal KI As Byte, ByVal KD As Byte) As Boolean
        Return True
    End Function

    ' RequestTorque
    '
    ' Purpose: Request Motor Torque from Test Mode and return value.
    '
    ' Parameters:
    '   none
    ' Returns:
    '   Returns the Torque if the PI responds successfully and -1.0 if the PI doesn't respond.
    '   Also logs error if something fails
    '
    Public Function RequestTorqueTM() As Single
        ' Returns -1 on any failure, and a valid reading is between 0 and 100. Callers must test
        ' for -1 rather than for a negative value in general.
        Dim t As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Torque
        Dim Motor_Torque As Integer

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return -1
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return -1
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return -1
        End If

        'Build and Send Request_Torque command 
        Dim msgtosend() As Byte = BuildX13Message(t, Nothing)
        Dim response() As Byte = SendX13Packet(msgtosend, -1)

        'Verify the response 
        If response.Length <> 6 Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Error_, "Unexpected Response Rcvd:", response, Convert.ToInt16(response.Length), ComPortLogControl.ComPortLogControl.CommandType.None)
            LogErrorMessage(CommManager.ComErr.request_torque_failure)
            Return -1
        End If

        If response(0) <> t Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Error_, "Unexpected Response Rcvd:", response, Convert.ToInt16(response.Length), ComPortLogControl.ComPortLogControl.CommandType.None)
            LogErrorMessage(CommManager.ComErr.request_torque_failure)
            Return -1
        End If

        ' The raw torque is bytes 2 and 3, low byte first, as a fraction of 65535. For example,
        ' &H8000 gives about 50.0 percent.
        Motor_Torque = response(3) * 256 + response(2)

        'Convert the torque which should be a MAX of 65.535
        '{(motor torque reading)/655.35} = {Percent Torque}

        RequestTorqueTM = Convert.ToSingle(100 * (Motor_Torque / 65535))

    End Function

    'Reads the Main Power Control Status Byte 
    '                           
    ' Parameters:
    '    none                                                                
    Public Function RequestStatusContinuousTM() As Integer
        ' Returns 0 on any failure, which cannot be told apart from a real status byte of 0. A
        ' valid reply is 5 bytes, with the command in byte 0 and the status in byte 2.
        Dim t As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Status_Byte

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return 0
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return 0
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return 0
        End If

        Dim msgtosend() As Byte = BuildX13Message(t, Nothing)
        Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

        'Verify the response 
        If rxmsg.Length <> 5 Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Error_, "Unexpected Response Rcvd:", rxmsg, Convert.ToInt16(rxmsg.Length), ComPortLogControl.ComPortLogControl.CommandType.None)
            LogErrorMessage(CommManager.ComErr.request_status_failure)
            Return 0
        End If

        If rxmsg(0) <> t Then
            Log(ComPortLogControl.ComPortLogControl.LogClass.Error_, "Unexpected Response Rcvd:", rxmsg, Convert.ToInt16(rxmsg.Length), ComPortLogControl.ComPortLogControl.CommandType.None)
            LogErrorMessage(CommManager.ComErr.request_status_failure)
            Return 0
        End If

        'Return the value 
        Return rxmsg(2)
    End Function
    ''' <summary>
    ''' The request is sent up to three times. featureFlags is only assigned on success, so on
    ''' failure it keeps the value the caller passed in.
    ''' </summary>
    Public Function RequestFeatureRevTM(ByRef featureFlags As UInt32) As Boolean
        Dim t As Protocol_X13.t_commands = Protocol_X13.t_commands.Request_Feature_Rev
        Dim responseSize As Int16 = Protocol_X13.ResponseMessageLength(t) 'Response message varible
        Dim attempt = 0

        If Connected = False Then
            ConnectToPI(True, False)
        End If

        If Connected = False Then
            Return False
        End If

        If PIPassthroughModeActive = False Then
            EnterPIPassthroughMode(True, True)
        End If

        If PIPassthroughModeActive = False Then
            Return False
        End If

        If X13TestModeActive = False Then
            EnterX13TestMode(False)
        End If

        If X13TestModeActive = False Then
            Return False
        End If

        Dim msgtosend() As Byte = BuildX13Message(t, Nothing)
        While attempt < 3
            attempt += 1
            Dim rxmsg() As Byte = SendX13Packet(msgtosend, -1)    'Send packet and receive response

            'Verify the response 
            If rxmsg.Length = Protocol_X13.ResponseMessageLength(t) Then
                If rxmsg(0) = msgtosend(0) Then
                    ' The flags are bytes 2 to 5, least significant byte first. For example, 01 00
                    ' 00 80 gives &H80000001. CUInt keeps the top shift unsigned.
                    featureFlags = CUInt(rxmsg(2)) + (CUInt(rxmsg(3)) << 8) + (CUInt(rxmsg(4)) << 16) + (CUInt(rxmsg(5)) << 24)
                    Return True
                End If
            End If
        End While
        Return False
    End Function

    'HextoBase36
    'Convert 4-byte hex value to 6-byte base 36 value
    '(A-Z)(0-9)
    Private Function HextoBase36(ByVal Hexval As Integer) As String
        ' Any exception during the conversion returns "000000".
        Dim Base36() As Integer
        ReDim Base36(5)
        Dim Base36val As String
        Dim index As Short
        Dim [Rem] As Byte
        Dim rollover As Byte
        Dim returnchar As Byte
        Dim Msbyte As Byte
        Dim Mid2byte As Byte
        Dim Mid1byte As Byte
        Dim LSbyte As Byte

        Try
            Base36val = ""
            ' The sign bit is masked off and added back as 128, so a negative Integer still yields
            ' an unsigned top byte.
            If (Hexval < 0) Then Msbyte = CByte((Hexval And &H7F000000) / &H1000000 + 128) Else Msbyte = CByte((Hexval And &H7F000000) / &H1000000)
            Mid2byte = CByte((Hexval And &HFF0000) / &H10000)
            Mid1byte = CByte((Hexval And &HFF00&) / &H100&)
            LSbyte = CByte((Hexval And &HFF&))

            ' Each factor is a base-36 digit of that byte's place value. 256 is 7,4; 65536 is
            ' 1,14,20,16; and 16777216 is 9,35,21,13,28. Each column therefore adds byte times
            ' digit, and the loop below turns the sums into single digits.
            Base36(4) = Msbyte * 9
            Base36(3) = Msbyte * 35 + Mid2byte * 1
            Base36(2) = Msbyte * 21 + Mid2byte * 14
            Base36(1) = Msbyte * 13 + Mid2byte * 20 + Mid1byte * 7
            Base36(0) = Msbyte * 28 + Mid2byte * 16 + Mid1byte * 4 + LSbyte

            ' This carries each column's overflow into the next, from the least significant column
            ' upward. Base36(5) only receives carries and is never reduced itself.
            For index = 0 To 4
                [Rem] = CByte(Int(Base36(index) / 36))
                Base36(index) = Base36(index) Mod 36
                Base36(index + 1) = Base36(index + 1) + [Rem]
            Next

            For index = 5 To 0 Step -1
                ' Digits 0 to 9 map to '0' to '9'. Adding 7 more skips the ASCII gap, so 10 to 35
                ' map to 'A' to 'Z'.
                returnchar = CByte(Base36(index) + 48)
                If returnchar > 57 Then returnchar = CByte(returnchar + 7)
                Base36val = Base36val & ChrW(returnchar)
            Next

            HextoBase36 = Base36val
        Catch ex As Exception
            HextoBase36 = "000000"
        End Try

    End Function

    ''' <summary>
    ''' The input is left-padded with zeros and only its rightmost six characters are used. Letters
    ''' are read as uppercase, so A = 10 and Z = 35.
    ''' </summary>
    Private Sub Base36toHex(ByVal Snum As String, ByRef MSbyte As Integer, ByRef M2byte As Integer, ByRef L2byte As Integer, ByRef LSbyte As Integer)
        ' This routine converts a 6 digit base-36 number to four 1-byte hex values.
        Dim base36(5) As Integer
        Dim chartoconvert As Integer
        'Assure the reverse conversion 
        Snum = Microsoft.VisualBasic.Right("000000" & Snum, 6)

        For i As Integer = 0 To 5
            chartoconvert = Microsoft.VisualBasic.AscW(Microsoft.VisualBasic.Mid(Snum, 6 - i, 1))
            If chartoconvert < 58 Then
                base36(i) = CInt((chartoconvert - 48))
            Else
                base36(i) = CInt((chartoconvert - 55))
            End If
        Next i
        ' The factors are powers of 36 written in base 256. For example, 1296 is 5,16; 46656 is
        ' 182,64; 1679616 is 25,161,0; and 60466176 is 3,154,164,0. Each byte is summed first,
        ' then normalised by the carry chain below.
        MSbyte = base36(5) * 3
        M2byte = base36(5) * 154 + base36(4) * 25
        L2byte = base36(5) * 164 + base36(4) * 161 + base36(3) * 182 + base36(2) * 5
        LSbyte = base36(3) * 64 + base36(2) * 16 + base36(1) * 36 + base36(0)
        Dim carry As Integer
        carry = Int(LSbyte / 256)
        LSbyte = LSbyte Mod 256
        L2byte = L2byte + carry
        carry = Int(L2byte / 256)
        L2byte = L2byte Mod 256
        M2byte = M2byte + carry
        carry = Int(M2byte / 256)
        M2byte = M2byte Mod 256
        MSbyte = MSbyte + carry
        ' Six base-36 digits top out at 2176782335, which fits in 32 bits, so this last carry is
        ' always 0.
        carry = Int(MSbyte / 256)
        MSbyte = MSbyte Mod 256


    End Sub

    ''' <summary>
    ''' Appends the two running sums modulo 255 without finishing them. For example, "A" (65) gets
    ''' the two characters 65 and 65 appended.
    ''' </summary>
    Private Function AddPartialChecksum(ByVal Msg As String) As String
        ' Add a partial checksum to this message.
        '
        ' The checksum values are chosen to insure that the lower three bits of
        ' all four bytes in the character are mutually different.  They are
        ' also chosen to insure that none of the bytes has a hex value of 00, FF,
        ' or 2D (the minus sign).  This later restriction guarantees that no byte
        ' gets confused with the ASCII newline (hex 0A) character or a minus sign.

        AddPartialChecksum = ""

        'Checksum variables
        Dim chkSum1 As Integer   'Sum of bytes
        Dim chkSum2 As Integer   'Accumulated Sum of bytes
        chkSum1 = 0
        chkSum2 = 0
        Dim i, N As Integer
        N = Microsoft.VisualBasic.Len(Msg)
        For i = 1 To N
            chkSum1 = (chkSum1 + AscW(Mid(Msg, i, 1))) Mod 255
            chkSum2 = (chkSum1 + chkSum2) Mod 255
        Next i

        AddPartialChecksum = Msg & ChrW(chkSum1) & ChrW(chkSum2)
    End Function

    ''' <summary>
    ''' The two appended bytes make both running sums over the message plus its checksum come to 0
    ''' modulo 255, which is what ValidMsgChecksum tests. For example, "A" gets 125 then 65: the
    ''' sums run (65,65), then (190,0), then (0,0).
    ''' </summary>
    Private Function AddChecksum(ByVal Msg As String) As String
        ' Add a complete checksum to this message.
        '
        ' The checksum values are chosen to insure that the lower three bits of
        ' all four bytes in the characters of the input message are mutually different.
        ' They are chosen to insure that none of the 8 bytes is a minus sign (hex 2D).
        ' This later restriction guarantees that none of the bytes will get confused with
        ' an ASCII minus sign.

        AddChecksum = ""

        'Checksum variables
        Dim chkSum1 As Integer
        Dim chkSum2 As Integer
        Dim Ssum As Integer
        Dim prtlChkSum1 As Integer
        Dim prtlChkSum2 As Integer
        chkSum1 = 0
        chkSum2 = 0
        Dim i, N As Integer
        N = Microsoft.VisualBasic.Len(Msg)
        For i = 1 To N
            chkSum1 = (chkSum1 + AscW(Mid(Msg, i, 1))) Mod 255
            chkSum2 = (chkSum1 + chkSum2) Mod 255
        Next i
        'Hold sums for partial checksum
        Ssum = chkSum1
        'Finish the rest of the checksum bytes
        chkSum1 = 255 - (Ssum + chkSum2) Mod 255  'cks5
        chkSum2 = 255 - (Ssum + chkSum1) Mod 255  'cks6

        AddChecksum = Msg & ChrW(chkSum1) & ChrW(chkSum2)
    End Function
    Private Function ValidMsgChecksum(ByVal Msg As String) As Boolean

        ' Verify the checksum on this message
        ValidMsgChecksum = True
        'Checksum variables
        Dim chkSum1 As Integer
        Dim chkSum2 As Integer
        chkSum1 = 0
        chkSum2 = 0
        Dim i, N As Integer
        N = Microsoft.VisualBasic.Len(Msg)
        For i = 1 To N
            chkSum1 = (chkSum1 + AscW(Mid(Msg, i, 1))) Mod 255
            chkSum2 = (chkSum1 + chkSum2) Mod 255
        Next i

        ' Only a message whose last two characters came from AddChecksum passes. A message from
        ' AddPartialChecksum does not end at zero sums.
        If (chkSum1 <> 0) Or (chkSum2 <> 0) Then
            ValidMsgChecksum = False
        End If

    End Function
    'ReadResponse()
    'This function provides an ordered response to all commands
    'It will read response until cr, lf, or ':' or ','. Response
    'is captured in RcvBuf. It increases the buffer size 
    'for long messages such as read history command or any 
    'other commands returning multiple lines. It returns the
    'number of bytes received, 0 when none were received.
    '
    Private Function ReadResponse() As Integer

        Dim i As Integer
        ReadResponse = 0
        Dim wSize As Integer = -1
        wSize = objPort.Read(TempRcvBuf, 4096, 0)
        'xfer each bytes into RcvBuf
        For i = 0 To wSize - 1
            RcvBuf(i) = TempRcvBuf(i)
        Next
        ' The byte count, which the callers compare with the length the reply carries.
        ReadResponse = wSize
    End Function
    Private Function CT_ReadResponse() As Integer

        CT_ReadResponse = 0
        Dim wSize As Integer = -1

        wSize = objPort.Read(TempRcvBuf, 4096, 0)

        Array.Copy(TempRcvBuf, RcvBuf, wSize)

        ' The byte count, which the caller compares with the length the reply carries.
        CT_ReadResponse = wSize
    End Function
    ''' <summary>
    ''' Any exception is swallowed, and the size reached so far is returned.
    ''' </summary>
    Private Function ReadX13Response() As Integer
        Dim UserBufferSize As Integer = 0     ' size of the user response buffer
        ReadX13Response = 0
        Try
            Dim txtra As Integer = 0
            'Read the X13 message 
            UserBufferSize = ReadResponse()
            If UserBufferSize = 0 Then
                Exit Function
            End If
            'Verify message length matches what is expeccted
            If UserBufferSize <> RcvBuf(1) Then
                ' If the length in byte 1 does not match the byte count, the raw count is returned
                ' with no extra-length handling.
                ReadX13Response = UserBufferSize
                Exit Function
            End If
            Dim msgtype As Byte = RcvBuf(0)
            'Extract the exra bytes from the Datalog and User_Data reply messages 
            If msgtype = &H4D OrElse msgtype = 87 Then    'M or W type message 
                ' 'M' and 'W' replies carry an extra-byte count in bytes 4 and 5, low byte first,
                ' which is added to the length. For example, a 7-byte header with 02 01 gives 7 +
                ' 258 = 265.
                txtra = RcvBuf(5) * 256 + RcvBuf(4)   'There are extra bytes in this message 
            End If
            If txtra > 0 Then
                UserBufferSize = UserBufferSize + txtra
            End If
        Catch ex As Exception
        End Try
        ReadX13Response = UserBufferSize
    End Function

    ''' <summary>
    ''' An empty source leaves the destination unchanged and returns True.
    ''' </summary>
    Private Function CopyProperty(ByRef strSourceSetting As String, ByRef intDestinationSetting As Integer) As Boolean
        Try
            If intDestinationSetting.ToString = "" OrElse intDestinationSetting.ToString <> strSourceSetting Then
                If strSourceSetting <> "" Then
                    ' A source that is not a number returns False, and TryParse has already set
                    ' the destination to 0.
                    If Not Integer.TryParse(strSourceSetting, intDestinationSetting) Then
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            ' Error processing property "<strPropertyName>": 
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Private Structures"

#End Region

#Region "Error Codes"

    Public Enum ComErr
        none
        comport_invalid_failure
        comport_open_failure
        tib_init_failure
        enter_test_mode_failure
        read_firmware_failure
        read_user_memory_failure
        read_secondary_user_memory_failure
        write_secondary_user_memory_failure
        start_motor_failure
        stop_motor_failure
        enter_data_flash_failure
        exit_data_flash_failure
        erase_data_flash_failure
        write_firmware_failure
        flash_sequencing_failure
        cable_connections_failure
        opto_test_failure
        checksum_error
        motor_program_version_failure
        set_brake_failure
        set_rotation_failure
        set_cutback_speed_failure
        set_cutback_slope_failure
        set_max_air_flow_failure
        set_slew_rate_failure
        set_blower_constants_failure
        set_speed_demand_failure
        set_torque_demand_failure
        set_airflow_demand_failure
        request_speed_failure
        request_checksum_failure
        request_controller_revision_failure
        request_controller_type_failure
        request_demand_failure
        request_horsepower_failure
        request_protocol_version_failure
        request_status_failure
        request_multiple_readings
        request_history_failure
        request_torque_failure
        request_serial_number_failure
        request_voltage_failure
        motor_airflow_mode_failure
        motor_speed_mode_failure
        motor_torque_mode_failure
        zalvolor_motor_validation_failure
        request_software_version_failure
        request_temperature_failure
        set_speed_loop_constants_failure
        store_profile_in_buffer_failure
        execute_buffer_failure
        load_and_execute_profile_failure
        set_address_failure
        set_address_conditional_failure
        set_pulse_time_scale_failure
        set_pulse_amplitude_scale_failure
        read_pulse_profile_catalog_failure
        request_controller_revision_and_type_failure
        disable_test_mode_failure
        go_failure
        comport_purge_failure
    End Enum

#End Region
#Region "Previously Public Global Parameters"
    Public Enum Horsepower
        OneQuarter = 2
        OneThird = 3
        OneHalf = 4
        ThreeQuarter = 5
        One = 6
    End Enum
    Public Enum Coefficient
        Coefficient1 = 114
        Coefficient2 = 115
        Coefficient3 = 116
        Coefficient4 = 117
        Coefficient5 = 118
    End Enum
    Public Enum MotorProtocols As Byte
        NONE
        V1
        V2
        ClimateTalk
        TEST_MODE
    End Enum
    Public Enum MotorModes As Byte
        Speed
        Torque
        Airflow
    End Enum

    Public Enum BrakeSetting As Byte
        BrakeOff
        BrakeOn
    End Enum
    Public Structure MultipleReadings
        Public Torque As Single
        Public Speed As Integer
        Public Temperature As Integer
        Public Volts As Integer
        Public DemandSlew As Integer
        Public InputWatts As Integer
        Public ShaftWatts As Integer
        Public CFM As Single
    End Structure
    Public Enum DataMemoryBlock As Integer
        BootLoaderBlock
        EEDataBlock
    End Enum
    Public Enum MemorySectionNumber As Integer
        main_program = -2
        datablock_a = -1
        motor_settings
        application_settings
        production_settings
        extended_settings
        other_settings
    End Enum
    Public Enum HorsepowerClimateTalk
        Undefined = 0
        OneThird = 3
        OneHalf = 6
        ThreeQuarter = 9
        One = 12
        Two = 24
    End Enum

#End Region

#Region "Public Delegates"

    Public Delegate Sub OnErrorStatusEventHandler(ByVal sender As CommManager, ByVal errorstatus As String, ByVal outbuf() As Byte)


#End Region


End Class
