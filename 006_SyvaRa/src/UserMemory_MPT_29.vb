Imports EcmMath
Imports System.IO
Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib

Partial Public Class UserMemory_MPT_29
    Inherits UserMemory

#Region " Local Variables "
    ''' <summary>
    ''' Byte = rpm * factor / 256. The low range (44) reaches 255 at about 1484 rpm. The high range
    ''' (22) reaches it at about 2967 rpm, with half the resolution.
    ''' </summary>
    Protected Const m_SpeedFactorLow As Integer = 44
    Protected Const m_SpeedFactorHigh As Integer = 22
    ''' <summary>
    ''' Off-delay scale, indexed by the 4-bit code in bits 7..4 of each _nvDelFlgN byte. Bit 0 of
    ''' those bytes is rotation and bits 3..1 hold the low demand bits, so every writer masks to its
    ''' own field.
    ''' </summary>
    Private ReadOnly arrOffDelayScale() As Byte = {0, 5, 7, 9, 12, 15, 20, 27, 36, 47, 63, 83, 110, 145, 193, 255}

    Dim HiLimRateSlopes() As Integer = {0, 4, 8, 12, 16, 20, 24, 28, 32, 36, 40, 44, 48, 52, 56, 60}
    Dim OneQuarterLowSpeedHPHiLimRates() As Double = {0.13, 0.26, 0.4, 0.53, 0.66, 0.79, 0.92, 1.06, 1.19, 1.32, 1.45, 1.58, 1.72, 1.85, 22}

    Private _DemandAdjusted0 As Boolean = False
    Private _DemandAdjusted1 As Boolean = False
    Private _DemandAdjusted2 As Boolean = False
    Private _DemandAdjusted3 As Boolean = False
    Private _origAFConstants(3) As Double

    ''' <summary>
    ''' Max Demand value; used with Torque Regulation
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SpeedDemandMax As Int16 = 1800

#End Region

    Public Sub New(Optional ByVal Path As String = "")
        MyBase.New("")

        Map = New MemoryMap(UserMemory.ProductTypes.MPT_29, Path)
        InitDefaults()

        GUID_ee = Guid.NewGuid

        'This field specifies that a 115v unit is the default setting in the 3000
        m_PgmVolts = "115v"

        m_secondaryUserMemory = New SecondaryUserMemory5P0(SecondaryUserMemory.ReadType.Full, Path)

        m_archiveInfo = New ECM_Archive_Info

        ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low

        MemoryMapType = 5
        blnAllowGUIDUpdate = True
    End Sub


#Region " Bits&Bytes specific decades "

    ''' <summary>
    ''' Indicates whether the signal is in Constant CFM Mode
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.CFM
        End Get
        Set(ByVal Value As Boolean)
            '_nvflg1, b3=1 b4=0
            If Value = True Then
                ' 231 is &HE7, which clears bits 4 and 3. And binds before Or, so 8 then sets bit
                ' 3.
                Me.ByteValueAt("_nvFlg1") = Convert.ToByte(Me.ByteValueAt("_nvFlg1") And 231 Or 8)
            Else
                ' Clears bits 3 and 4 together, so turning CFM off also clears the speed-mode bit.
                Me.ByteValueAt("_nvFlg1") = Convert.ToByte(Me.ByteValueAt("_nvFlg1") And 231)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the signal is in Constant Speed Mode
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal Value As Boolean)
            '_nvflg1, b3=0 b4=1
            If Value = True Then
                Me.ByteValueAt("_nvFlg1") = Convert.ToByte(Me.ByteValueAt("_nvFlg1") And 231 Or 16)
            Else
                ' Clears bits 3 and 4 together, so turning speed off also clears the CFM bit.
                Me.ByteValueAt("_nvFlg1") = Convert.ToByte(Me.ByteValueAt("_nvFlg1") And 231)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Represents the demands for the specified demand point in the 3P2's memory.
    ''' </summary>
    ''' <param name="tapNo">The demand point whose value should be accessed</param>
    ''' <value>The demand value of the specified demand point in 256th CFM</value>
    Default Public Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get
            ' The 11-bit demand is split: bits 10..3 sit in the _nvSpdN byte and bits 2..0 in bits
            ' 3..1 of _nvDelFlgN. Example: _nvSpd0 = 100 and _nvDelFlg0 = &H0B give 100 * 8 + 5 =
            ' 805.
            Dim spd As Int16
            Dim del As Int16
            Dim demandforTap As Int16

            Select Case tapNo
                Case Tap.T0
                    spd = CType(Me.ByteValueAt("_nvSpd0"), Int16)
                    del = CType(Me.ByteValueAt("_nvDelFlg0"), Int16)
                Case Tap.T1
                    spd = CType(Me.ByteValueAt("_nvSpd1"), Int16)
                    del = CType(Me.ByteValueAt("_nvDelFlg1"), Int16)
                Case Tap.T2
                    spd = CType(Me.ByteValueAt("_nvSpd2"), Int16)
                    del = CType(Me.ByteValueAt("_nvDelFlg2"), Int16)
                Case Tap.T3
                    'Per 3P2 SC 1.0 spec, SPEED3, SPEED4, SPEED5 are the same, 
                    'so we can read data just from SPEED3
                    spd = CType(Me.ByteValueAt("_nvSpd3"), Int16)
                    ' Taps 3 and 4 read only the first of their three copies (_nvSpd3/_nvDelFlg3
                    ' and _nvSpd6/_nvDelFlg6). The setter writes all three copies of each
                    ' together, so they stay equal.
                    del = ByteValueAt("_nvDelFlg3")
                Case Tap.T4
                    'Per 3P2 SC 1.0 spec, SPEED6, SPEED7, SPEED8 are the same
                    'so we can read data just from SPEED6
                    spd = CType(Me.ByteValueAt("_nvSpd6"), Int16)
                    del = ByteValueAt("_nvDelFlg6")
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
            If Me.RegMode = RegulationMode.SPEED AndAlso spd > 155 Then
                'set spd to pwm 100%
                spd = 155
                ' And binds tighter than Or, so only the three flag bits are merged. In SPEED mode
                ' the speed byte is capped at 155 on read only, so the result is at most 155 * 8 +
                ' 7 = 1247. The stored byte keeps its larger value.
                demandforTap = (spd << 3) Or (del >> 1) And 7 'lowest 3 bits of xxxDELflg
            Else
                'formula of calculating rpm in byte: RPM = Speed x 8 + [(xxxDELflg >> 1) & 7]
                demandforTap = (spd << 3) Or (del >> 1) And 7 'lowest 3 bits of xxxDELflg
            End If
            'demandforTap have to be 0 b3 b2 b1 b0 b2 b1 b0 at last 7 bits
            Return demandforTap
        End Get
        Set(ByVal Value As Short)
            '2 bytes field
            ' | speed byte         | spddelflgs byte |
            '0 00000000 00000000 000 00000 00000 00000
            If Value < 0 Or Value > 2047 Then
                ' Eleven bits is all the speed byte plus three flag bits can hold. A rejected
                ' value writes nothing.
                Throw New UserMemoryException("Demand value out of range.")
            End If
            ' Value >> 3 goes to the speed byte. (Value << 1) And &HE moves the low three bits to
            ' bits 3..1, and &HF1 keeps bit 0 (rotation) and bits 7..4 (off-delay code). Example:
            ' 805 gives speed byte 100 and flag bits 101.
            Select Case tapNo
                Case Tap.T0
                    'Speed byte
                    'Divide pwm level to 8, then assgin calculated value to MSB of 11 bits of Flow
                    Me.ByteValueAt("_nvSpd0") = CType(Value >> 3, Byte)
                    'fill 3 bit of spdDELflgs
                    'spddelFlgs = (spddelFlgs & 0xF1) | ((flow << 1) & 0x0E)
                    Me.ByteValueAt("_nvDelFlg0") = CType((Me.ByteValueAt("_nvDelFlg0") And &HF1) Or (Value << 1) And &HE, Byte)
                Case Tap.T1
                    'Divide pwm level to 8, then assgin calculated value to MSB of 11 bits of Flow
                    Me.ByteValueAt("_nvSpd1") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvDelFlg1") = CType((Me.ByteValueAt("_nvDelFlg1") And &HF1) Or (Value << 1) And &HE, Byte)
                Case Tap.T2
                    Me.ByteValueAt("_nvSpd2") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvDelFlg2") = CType((Me.ByteValueAt("_nvDelFlg2") And &HF1) Or (Value << 1) And &HE, Byte)
                Case Tap.T3
                    Me.ByteValueAt("_nvSpd3") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvSpd4") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvSpd5") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvDelFlg3") = CType((Me.ByteValueAt("_nvDelFlg3") And &HF1) Or (Value << 1) And &HE, Byte)
                    Me.ByteValueAt("_nvDelFlg4") = CType((Me.ByteValueAt("_nvDelFlg4") And &HF1) Or (Value << 1) And &HE, Byte)
                    Me.ByteValueAt("_nvDelFlg5") = CType((Me.ByteValueAt("_nvDelFlg5") And &HF1) Or (Value << 1) And &HE, Byte)
                Case Tap.T4
                    Me.ByteValueAt("_nvSpd6") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvSpd7") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvSpd8") = CType(Value >> 3, Byte)
                    Me.ByteValueAt("_nvDelFlg6") = CType((Me.ByteValueAt("_nvDelFlg6") And &HF1) Or (Value << 1) And &HE, Byte)
                    Me.ByteValueAt("_nvDelFlg7") = CType((Me.ByteValueAt("_nvDelFlg7") And &HF1) Or (Value << 1) And &HE, Byte)
                    Me.ByteValueAt("_nvDelFlg8") = CType((Me.ByteValueAt("_nvDelFlg8") And &HF1) Or (Value << 1) And &HE, Byte)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Set
    End Property


    ''' <summary>
    ''' The value indicating whether this tap has been calculated or whether this tap has been set by the user
    ''' </summary>
    ''' <param name="tapNo">The tap whose state is needed</param>
    ''' <value>The demand adjusted flag of a given tap</value>
    ''' <remarks>
    ''' Special comments about the implementation of the method
    ''' </remarks>
    Public Property IsDemandAdjusted(ByVal tapNo As Tap) As Boolean
        Get
            ' These flags live in fields only, not in memory bytes. Tap 4 always reads False, and
            ' its writes are dropped.
            Select Case tapNo
                Case Tap.T0
                    Return _DemandAdjusted0
                Case Tap.T1
                    Return _DemandAdjusted1
                Case Tap.T2
                    Return _DemandAdjusted2
                Case Tap.T3
                    Return _DemandAdjusted3
                Case Tap.T4
                    Return False
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As Boolean)
            Select Case tapNo
                Case Tap.T0
                    _DemandAdjusted0 = value
                Case Tap.T1
                    _DemandAdjusted1 = value
                Case Tap.T2
                    _DemandAdjusted2 = value
                Case Tap.T3
                    _DemandAdjusted3 = value
                Case Tap.T4
                    'do nothing
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets the low limit (elsewhere also called 'threshold') for a given demand point.
    ''' </summary>
    ''' <param name="tapNo">The demand point for which the threshold limit is needed.</param>
    ''' <value>The low limit for the specified demand point.</value>
    Public Property DemandLimit(ByVal tapNo As Tap, ByVal limit As TapLimit) As Byte
        Get
            If tapNo = Tap.T4 Then
                'Byte and High limits are unchanged, but since there is no speed value for TAP4, 
                'SpeedLimit is always zero for TAP4.
                If limit = TapLimit.Lower Then
                    ' Tap 4 has no limit bytes. Reads give the full range 0..255, and the setter
                    ' drops writes for it.
                    Return 0
                Else
                    Return 255
                End If
            End If

            ' Builds tags like "_nvSpd2_LL" from the second character of the enum name, so it
            ' relies on Tap names of the form T0..T3.
            Dim tagName As String = String.Format("_nvSpd{0}{1}", tapNo.ToString.Substring(1, 1), If(limit = TapLimit.Lower, "_LL", "_HL"))
            ' The lowest demand allowed when RegMode = Speed is 155. 
            ' If the default low limit of cnfgclock screen is differ from 32, so we have to adjust it.
            If Me.RegMode = RegulationMode.SPEED AndAlso Me.ByteValueAt(tagName) > 155 Then
                'Then we set the demand limit to 155
                Return 155
            Else
                Return Me.ByteValueAt(tagName)
            End If
        End Get
        Set(ByVal Value As Byte)

            If tapNo <> Tap.T4 Then
                ' not applicable for tap4
                Dim tagName As String = String.Format("_nvSpd{0}{1}", tapNo.ToString.Substring(1, 1), If(limit = TapLimit.Lower, "_LL", "_HL"))
                Me.ByteValueAt(tagName) = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Bits 2..0 of _nvFlg1 select the operating mode. Discrete reads true when bit 1 is set and
    ''' bit 0 is clear. Setting it clears bits 2..0 first, so PWM is dropped. Clearing it touches
    ''' bit 1 only.
    ''' </summary>
    Protected Overrides Property Discrete_Mode() As Boolean
        Get
            'Specified bit is 1, all the other bits are 0
            '_nvflg1 b1=1
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2) _
                AndAlso Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H1) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                '_nvflg1 b1=1
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And Convert.ToByte(&HF8)
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") Or Convert.ToByte(&H2)
            Else
                ' Clear the specified bit
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And Convert.ToByte(&HFD)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        Get
            Return ProductTypes.MPT_29
        End Get
    End Property

    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
        ' Always 5 taps, whatever the input voltage.
        Return 5
    End Function

    Public Overrides Property OpMode() As OperatingMode
        Get
            ' PWM is tested first. With bits 0 and 1 both set, both mode getters return False and
            ' this reports NORUN.
            If Me.PWM_Mode Then
                Return OperatingMode.PWM
            ElseIf Me.Discrete_Mode Then
                Return OperatingMode.TSTAT
            Else
                Return OperatingMode.NORUN
            End If
        End Get
        Set(ByVal Value As OperatingMode)
            ' Only the requested mode is asserted. The PWM and discrete setters clear the other
            ' mode bits themselves.
            Select Case Value
                Case OperatingMode.PWM
                    Me.PWM_Mode = True
                Case OperatingMode.TSTAT
                    Me.Discrete_Mode = True
                Case OperatingMode.NORUN
                    Me.NoRun_Mode = True
                Case Else
                    Throw New InvalidEnumArgumentException(Value.ToString)
            End Select
        End Set
    End Property

#Region "High Limit Rates"
    Public Function GetHighLimitRates() As String()
        Dim fQHightLimitRates() As Double


        fQHightLimitRates = OneQuarterLowSpeedHPHiLimRates

        ' Dim s(n) makes n + 1 slots, so 15 rates give 16 strings. Slot 0 is "None" and slot i + 1
        ' holds rate i, formatted with two decimals in the current culture.
        Dim s_HighLimitRates(fQHightLimitRates.GetUpperBound(0) + 1) As String
        s_HighLimitRates(0) = "None"
        Dim i As Integer
        For i = 0 To fQHightLimitRates.Count - 1
            s_HighLimitRates(i + 1) = fQHightLimitRates(i).ToString("N2", System.Globalization.CultureInfo.CurrentCulture)
        Next
        Return s_HighLimitRates
    End Function
#End Region

    Public Overrides Property OutputState() As Output_Mode
        Get
            'Gets the analog output mode
            'oputmod(1:0) ‘output mode
            '  '00 (0) - Off
            '  '01 (1) - Alarm (Output ON when running)
            '  '10 (2) - Tach (Blink)
            '  '11 - Tach (Actual Speed)

            '_nvoutput_mode b2,b1,b0=000 for OFF
            '_nvoutput_mode b2,b1,b0=010 for Output_Blink
            '_nvoutput_mode b2,b1,b0=011 for Output_Tach
            '_nvoutput_mode b2,b1,b0=100 for Output_Limit_Under_Speed
            '_nvoutput_mode b2,b1,b0=110 for Output_Limit_Over_Under_Speed
            '_nvoutput_mode b2,b1,b0=111 for Output_Limit_Over_Speed
            '_nvoutput_mode b3=1, for Output_Adjust_Mode

            'Seems there are two field effect the Output.
            '1 is '_nvFlg5', 
            '2 is '_nvFlg3'. '_nvFlg5' effect the highest priority of the output

            'Satisfied _nvFlg5(1) = 1 means NAC-2 has higer prioirty of Analogout forced on, 
            '_nvFlg3 b2,b1,b0 = 000 output mode when off is OFF
            'Vaidate if High Prio Analogout forced on first.
            If (Me.ByteValueAt("_nvFlg3") And &H07) = &H00 Then
                ' With bits 2..0 of _nvFlg3 at zero, bit 1 of _nvFlg5 tells adjust mode from off.
                ' The setter clears bits 2..0 before setting that bit, so the two never combine.
                If (Me.ByteValueAt("_nvFlg5") And &H02) <> 0 Then
                    Return Output_Mode.Output_AdjustMode
                End If
                Return Output_Mode.Output_OFF
            End If

            Select Case (Me.ByteValueAt("_nvFlg3") And &H07)
            Case &H02 '_nvFlg3 b2,b1,b0 = 010 ' When off is BLINK
                Return Output_Mode.Output_Blink
            Case &H03 '_nvFlg3 b2,b1,b0 = 011
                Return Output_Mode.Output_Tach
            Case &H04  '_nvFlg3 b2,b1,b0 = 100
                Return Output_Mode.Output_Limit_Under_Speed
            Case &H06  '_nvFlg3 b2,b1,b0 = 110
                Return Output_Mode.Output_Limit_Over_Under_Speed
            Case &H07  '_nvFlg3 b2,b1,b0 = 111
                Return Output_Mode.Output_Limit_Over_Speed
            ' Patterns 001 and 101 have no mode and throw.
            Case Else
                Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Output_Mode)
            '_nvFlg5 (1) = 0
            '_nvFlg3 b2, b1, b0 = 000

            Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") And &HF8
            ' Both fields are cleared first, so Output_Hall, Output_Blink_Special and unlisted
            ' values read back as Output_OFF.
            Me.ByteValueAt("_nvFlg5") = Me.ByteValueAt("_nvFlg5") And &HFD

            Select Case Value
            Case Output_Mode.Output_Blink
                '_nvFlg3 b2,b1,b0 = 010
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H2
            Case Output_Mode.Output_Tach
                '_nvFlg3 b2,b1,b0 = 011
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H3
            Case Output_Mode.Output_Limit_Under_Speed
                '_nvFlg3 b2,b1,b0 = 100
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H4
            Case Output_Mode.Output_Limit_Over_Under_Speed
                '_nvFlg3 b2,b1,b0 = 110
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H6
            Case Output_Mode.Output_Limit_Over_Speed
                '_nvFlg3 b2,b1,b0 = 111
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H7
            Case Output_Mode.Output_AdjustMode
                '_nvFlg5 (1) = 1
                Me.ByteValueAt("_nvFlg5") = Me.ByteValueAt("_nvFlg5") Or &H2
            Case Output_Mode.Output_Hall
                'Do nothing
            Case Output_Mode.Output_Blink_Special
                'Do nothing
            Case Else
            End Select

        End Set
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            Return 13
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return 13
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Copy A starts at 0 * 256 + 212 = 212 and copy B at 1 * 256 + 0 = 256.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return 212
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
            Return 6
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return 6
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' True when bit 0 of _nvFlg1 is set and bit 1 is clear. Setting it clears bits 2..0, sets bit
    ''' 0, and also clears bit 0 of _nvFlg2. Clearing it affects bit 0 of _nvFlg1 only.
    ''' </summary>
    Protected Overrides Property PWM_Mode() As Boolean
        'Only specified bit is 1, all other bit are 0
        'm_nvFlg1 b0=1 
        'm_nvFlg2 b0=0
        Get
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H1) _
                    AndAlso Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H2) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                'm_nvFlg1 b0 = 1  'indicates PWM_Mode
                'And &HF8 means b2,b1,b0 = 000
                'm_nvFlg2 b0=0
                'Specifying bit is set to high, All other bits are low
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HF8) Or &H1
                Me.ByteValueAt("_nvFlg2") = Me.ByteValueAt("_nvFlg2") And &HFE
            Else
                'Clear Specified bit
                'm_nvFlg1 b0=0 
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HFE
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit 0 of the tap's _nvDelFlg byte, 1 for CW. Reads use the first copy (_nvDelFlg3 or
    ''' _nvDelFlg6); writes set all three copies of taps 3 and 4.
    ''' </summary>
    Public Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
        'DEV3P-680, this tpye seems should be added for 3P1
        Get
            Dim delflg As Byte

            Select Case tapNo
                Case Tap.T0
                    delflg = Me.ByteValueAt("_nvDelFlg0")
                Case Tap.T1
                    delflg = Me.ByteValueAt("_nvDelFlg1")
                Case Tap.T2
                    delflg = Me.ByteValueAt("_nvDelFlg2")
                Case Tap.T3
                    delflg = Me.ByteValueAt("_nvDelFlg3")
                Case Tap.T4
                    delflg = Me.ByteValueAt("_nvDelFlg6")
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select

            'b0 = direction, 1 is CW
            If (delflg And &H1) = 1 Then
                Return Rotation_Direction.CW
            Else
                Return Rotation_Direction.CCW
            End If
        End Get
        Set(ByVal Value As Rotation_Direction)
            Dim dir As Integer = 0
            If Value = Rotation_Direction.CW Then
                dir = 1
            End If

            Select Case tapNo
                Case Tap.T0
                    ' And binds before Or, so bit 0 is replaced and bits 7..1 are kept.
                    Me.ByteValueAt("_nvDelFlg0") = Me.ByteValueAt("_nvDelFlg0") And &HFE Or dir
                Case Tap.T1
                    Me.ByteValueAt("_nvDelFlg1") = Me.ByteValueAt("_nvDelFlg1") And &HFE Or dir
                Case Tap.T2
                    Me.ByteValueAt("_nvDelFlg2") = Me.ByteValueAt("_nvDelFlg2") And &HFE Or dir
                Case Tap.T3
                    Me.ByteValueAt("_nvDelFlg3") = Me.ByteValueAt("_nvDelFlg3") And &HFE Or dir
                    Me.ByteValueAt("_nvDelFlg4") = Me.ByteValueAt("_nvDelFlg4") And &HFE Or dir
                    Me.ByteValueAt("_nvDelFlg5") = Me.ByteValueAt("_nvDelFlg5") And &HFE Or dir
                Case Tap.T4
                    Me.ByteValueAt("_nvDelFlg6") = Me.ByteValueAt("_nvDelFlg6") And &HFE Or dir
                    Me.ByteValueAt("_nvDelFlg7") = Me.ByteValueAt("_nvDelFlg7") And &HFE Or dir
                    Me.ByteValueAt("_nvDelFlg8") = Me.ByteValueAt("_nvDelFlg8") And &HFE Or dir
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            ' Only one-quarter horsepower has a label; any other value prints "???".
            Select Case Me.Horsepower
                Case HP.OneQuarter
                    Return "1/4"
                Case Else
                    Return CStr("???")
            End Select
        End Get
    End Property

    Public Function CalculatePWMSpeedAsByte(ByVal speedAsRPM As Integer) As Short
        ' Crossing 1484 rpm switches SpeedRange and rescales the stored PWM minimum and maximum as
        ' a side effect. With factor 44 a byte tops out at 255 * 256 / 44 ≈ 1484 rpm, and factor
        ' 22 reaches about 2967 rpm. Example: 1000 rpm is 1000 * 44 / 256 = 171.875, stored as 172
        ' in the low range, and 86 in the high range.
        If SpeedRange = Speed_Range.Low AndAlso speedAsRPM > 1484 Then
            ' Force pwm value to 'High' range;
            ' Do this by scaling the pwm value for 22 multipliers instead of 44
            PWMDemand(PWMDemandLevel.Min) = CalcSpeedToByteValue(SpeedInRPM(PWMDemand(PWMDemandLevel.Min)), GetSpeedFactorBySpeedRange(Speed_Range.High))
            PWMDemand(PWMDemandLevel.Max) = CalcSpeedToByteValue(SpeedInRPM(PWMDemand(PWMDemandLevel.Max)), GetSpeedFactorBySpeedRange(Speed_Range.High))
            SpeedRange = Speed_Range.High
        ElseIf SpeedRange = Speed_Range.High AndAlso speedAsRPM <= 1484 Then
            'Indicates whether we can change SpeedRange from High to Low
            Dim canUseLowRange As Boolean = True
            'Only speedAsRPM <= 1484, min and max pwm both have to less than 1484.
            If SpeedInRPM(Me.PWMDemand(PWMDemandLevel.Min)) > 1484 _
                OrElse SpeedInRPM(Me.PWMDemand(PWMDemandLevel.Max)) > 1484 Then
                canUseLowRange = False
            End If
            If True = canUseLowRange Then
                ' Force pwm value to 'Low' range;
                ' Do this by scaling the pwm value for 44 multipliers instead of 22
                PWMDemand(PWMDemandLevel.Min) = CalcSpeedToByteValue(SpeedInRPM(PWMDemand(PWMDemandLevel.Min)), GetSpeedFactorBySpeedRange(Speed_Range.Low))
                PWMDemand(PWMDemandLevel.Max) = CalcSpeedToByteValue(SpeedInRPM(PWMDemand(PWMDemandLevel.Max)), GetSpeedFactorBySpeedRange(Speed_Range.Low))
                SpeedRange = Speed_Range.Low
            End If
        End If
        ' Encoded with whatever SpeedRange is now in effect, capped at 255.
        Return CalcSpeedToByteValue(speedAsRPM, GetSpeedFactorBySpeedRange(SpeedRange))
    End Function

    ''' <summary>
    ''' The integer product is divided as Double, capped at 255 and rounded half to even by
    ''' Convert.ToInt16. Example: 1484 rpm at factor 44 is 255.06, giving 255.
    ''' </summary>
    Public Function CalcSpeedToByteValue(ByVal SpeedAsRPMvalue As Integer, ByVal SpeedFactor As Integer) As Short
        'SpeedAsRPMvalue * SpeedFactor / 256
        Return Convert.ToInt16(Math.Min((SpeedAsRPMvalue * SpeedFactor) / 256, &HFF))
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        ' Decodes with the current SpeedRange, so after a range change the same byte means a
        ' different rpm.
        Return SpeedInRPM(Speed, GetSpeedFactorBySpeedRange(SpeedRange))
    End Function

    ''' <summary>
    ''' Fixed factor 22, independent of SpeedRange. Word 100 gives 100 * 256 / 22 / 8 ≈ 145.45,
    ''' rounded to 145. DiscreteSpeedInWord(145) gives 145 * 176 / 256 ≈ 99.7, rounded to 100.
    ''' </summary>
    Public Function DiscreteSpeedInRPM(ByVal SpeedInWord As Short) As Integer
        Dim RPM As Integer
        'RPM = (((short)speed & 0xFF) << 8) / 22 / 8
        RPM = Convert.ToInt32(Math.Round(((SpeedInWord * 256) / 22) / 8))
        Return RPM
    End Function

    Public Function DiscreteSpeedInWord(ByVal SpeedInRPM As Integer) As Short
        'mpt in word/64 in rpm = word * 22
        '8 bits in word = 1 bit in rpm
        'mtp in word/64 = RPM/64/8
        Return Convert.ToInt16(Math.Round((SpeedInRPM * 22 * 8) / 256))
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
        'RPM = Speed * 256 / speedFactor
        'The value of Speed is 0 when filed is blank, 0 demand of TAP4 or 0 demand of TAP3 for MPT-28
        'So if demand of TAP3 is 0 for MPT28, RPM is 0
        If Speed > 0 Then
            ' raw * 256 / factor, rounded. 172 with factor 44 gives 1000.7, rounded to 1001, so
            ' encode and decode need not round-trip exactly. Zero and negative values are returned
            ' unchanged.
            Return Convert.ToInt32((Speed * 256) / SpdFactor)
        Else
            Return Speed
        End If
    End Function

    ''' <summary>
    ''' Taps T0 through T(NumTaps - 1) are active. NumTaps outside 1..5, including the default 0,
    ''' makes every tap inactive.
    ''' </summary>
    Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState
        'The value TAP2 for example should be set to 0 according 3P2
        'If user selects 3 taps, We set the demand for the 3 tap , which is TAP3.
        If NumTaps < 0 Then
            Return TapState.inactive
        ElseIf NumTaps < 1 Or NumTaps > 5 Then
            Return TapState.inactive
        Else
            If NumTaps = 1 Then
                Select Case tapNo
                    Case Tap.T0
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select
            ElseIf NumTaps = 2 Then
                Select Case tapNo
                    Case Tap.T0, Tap.T1
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select
            ElseIf NumTaps = 3 Then
                Select Case tapNo
                    Case Tap.T0, Tap.T1, Tap.T2
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select
            ElseIf NumTaps = 4 Then
                Select Case tapNo
                    Case Tap.T0, Tap.T1, Tap.T2, Tap.T3
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select
            ElseIf NumTaps = 5 Then
                Select Case tapNo
                    Case Tap.T0, Tap.T1, Tap.T2, Tap.T3, Tap.T4
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select
            Else
                Return TapState.inactive
            End If
        End If

    End Function

    Public Overrides ReadOnly Property Taps() As Short
        Get
            ' The count comes from the highest tap with a nonzero demand, so a zero demand below
            ' it is not noticed. Tap 4 counts only when field-adjustable taps (bit 5 of _nvFlg5)
            ' are off. The result is never below 1.
            If Me.GetFieldAdjustableTaps = False AndAlso Me.Demand(Tap.T4) <> 0 Then
                Return 5
            ElseIf Me.Demand(Tap.T3) <> 0 Then
                Return 4
            ElseIf Me.Demand(Tap.T2) <> 0 Then
                Return 3
            ElseIf Me.Demand(Tap.T1) <> 0 Then
                Return 2
            Else
                Return 1
            End If
        End Get
    End Property

#Region "OffDelay"
    Public Property MaxOffDelay() As Short
        Get
            Return CType(Me.ByteValueAt("_nvDelMax"), Short)
        End Get
        Set(ByVal Value As Short)
            ' Only the low byte is stored: 300 becomes 44, and -1 becomes 255.
            Me.ByteValueAt("_nvDelMax") = CType(Value And &HFF, Byte)
        End Set
    End Property

    Public Property OffDelay(ByVal tapNo As Tap) As Short
        Get
            ' Delay = table entry * MaxOffDelay * 0.1 / 4. Example: code 4 selects 12, and with
            ' MaxOffDelay 100 this gives 12 * 100 * 0.1 / 4 = 30.
            Dim delay As Int16
            Dim scaleCode As Byte

            Select Case tapNo
                Case Tap.T0
                    scaleCode = CType((Me.ByteValueAt("_nvDelFlg0") >> 4) And &HF, Byte)
                Case Tap.T1
                    scaleCode = CType((Me.ByteValueAt("_nvDelFlg1") >> 4) And &HF, Byte)
                Case Tap.T2
                    scaleCode = CType((Me.ByteValueAt("_nvDelFlg2") >> 4) And &HF, Byte)
                Case Tap.T3
                    scaleCode = CType((Me.ByteValueAt("_nvDelFlg3") >> 4) And &HF, Byte)
                Case Tap.T4
                    scaleCode = CType((Me.ByteValueAt("_nvDelFlg6") >> 4) And &HF, Byte)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select

            'IN3P2 we have ost as parameter and P02
            'P11 which is 0.1 and P02 which is 4
            delay = CType(Math.Round((arrOffDelayScale(scaleCode) * MaxOffDelay * 0.1 / 4), 0), Int16)

            Return delay
        End Get
        Set(ByVal Value As Short)
            Dim scaleToSet As Byte
            Dim scaleCode As Byte

            'IN3P2 we have ost as parameter
            scaleToSet = arrOffDelayScale.OrderBy(Function(s) Math.Abs(s - Value * 4 * 10 / MaxOffDelay)).First()

            ' The setter inverts that with the table entry nearest to Value * 40 / MaxOffDelay: 30
            ' with MaxOffDelay 100 gives 12, which is code 4. A MaxOffDelay of 0 gives code 0.
            scaleCode = CType(Array.IndexOf(arrOffDelayScale, scaleToSet), Byte)

            Select Case tapNo
                Case Tap.T0
                    ' Keeps bits 3..0 (demand bits and rotation) and replaces only the delay code.
                    Me.ByteValueAt("_nvDelFlg0") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg0") And &HF), Byte)
                Case Tap.T1
                    Me.ByteValueAt("_nvDelFlg1") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg1") And &HF), Byte)
                Case Tap.T2
                    Me.ByteValueAt("_nvDelFlg2") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg2") And &HF), Byte)
                Case Tap.T3
                    Me.ByteValueAt("_nvDelFlg3") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg3") And &HF), Byte)
                    Me.ByteValueAt("_nvDelFlg4") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg4") And &HF), Byte)
                    Me.ByteValueAt("_nvDelFlg5") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg5") And &HF), Byte)
                Case Tap.T4
                    Me.ByteValueAt("_nvDelFlg6") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg6") And &HF), Byte)
                    Me.ByteValueAt("_nvDelFlg7") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg7") And &HF), Byte)
                    Me.ByteValueAt("_nvDelFlg8") = CType(scaleCode << 4 Or (Me.ByteValueAt("_nvDelFlg8") And &HF), Byte)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Set
    End Property
#End Region

    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Raw 255 is the full output torque of 14, so 128 gives about 7.03.
    ''' </summary>
    Public Overrides Function TorqueInOzFt(ByVal Torque As Short) As Double
        Return GetFullOutputTorque() * Torque / 255
    End Function

    Public Overrides ReadOnly Property MotorInputsVoltage() As Ctl_Voltage_Level
        Get
            Return Ctl_Voltage_Level.Low
        End Get
    End Property

    Protected Overrides Sub SetControlVoltage(ByVal voltage As Ctl_Voltage)
        Select Case voltage
            Case Ctl_Voltage.AC
                ' Bit 7 of _nvFlg1 selects the control voltage: 0 for AC, 1 for DC. Other bits are
                ' unchanged.
                Me.ByteValueAt("_nvFlg1") = CByte(Me.ByteValueAt("_nvFlg1") And &H7F)
            Case Ctl_Voltage.DC
                Me.ByteValueAt("_nvFlg1") = CByte(Me.ByteValueAt("_nvFlg1") Or &H80)
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Sub

    ''' <summary>
    ''' Provides the full Output Toquqe of a 3P2.
    ''' </summary>
    ''' <returns>A Double precision value representing the full Output Toquqe of a 3P2</returns>
    ''' <remarks>
    ''' The Full Output Toquqe depends on the Taps Selected and Horsepower
    ''' </remarks>
    Public Overrides Function GetFullOutputTorque() As Double
        'Full Output Toquqe Table
        'HP |  1 Taps |  2 Taps |  3 Taps |  4 Taps |  5 Taps | type (byte)
        '1/4|   3.5   |    7    |   12.6  |   9.33  |   14    |     5     
        Select Case Me.Horsepower
            Case HP.OneQuarter
                ' Returns 14 for one-quarter horsepower whatever the tap count; any other
                ' horsepower throws.
                Return 14
            Case Else
                Throw New InvalidEnumArgumentException("Horsepower", Me.Horsepower, GetType(HP))
        End Select
    End Function

#Region "Demand Conversion based on Regulation Mode"
#Region "Torque"

    ''' <summary>
    ''' Converts Torque in Newton Metres into the correct internal format according to the MPT
    ''' </summary>
    ''' <param name="demand">Demand to be converted. Torque in NewtonMetres is expected.</param>
    ''' <returns>Torque in internal format</returns>
    ''' <remarks>
    ''' Maximum Torque Supported is 14.0. Values over 14.0 are assumed to be 14.0.
    ''' Minimum Torque supported is 0.001. Values less than that are assumed to be 0.
    ''' </remarks>
    Public Function TorqueInByte(ByVal demand As Double) As Short
        ' Uses the factor of the current RegMode, so it scales torque only while RegMode is
        ' TORQUE. Example: 7.0 * 255 / 14 = 127.5, stored as 128. Results above 255 are capped;
        ' negative input is not raised to 0.
        Return Math.Min(Convert.ToInt16(demand * GetDemandConversionFactor()), 255)
    End Function

#End Region

#Region "Airflow"

    ''' <summary>
    ''' Converts Airflow in CFM into the correct internal format according to the MPT
    ''' </summary>
    ''' <param name="demand">Demand to be converted</param>
    ''' <returns>Airflow in internal format</returns>
    ''' <remarks>
    ''' Demand should be in CFM.
    ''' 255 = Max CFM
    ''' <c>AC = Ceil((X1 * 255) / Max CFM)</c>
    ''' </remarks>
    Public Function AirflowInByte(ByVal demand As Short) As Short
        ' Adds 0.5 before Convert.ToInt16, which itself rounds half to even. With AirflowDemandMax
        ' 2000, 1000 CFM gives 127.5 + 0.5 = 128.
        AirflowInByte = Math.Min(Convert.ToInt16((demand * GetDemandConversionFactor()) + 0.5), 255)
    End Function

#End Region

#Region "PWM"
    Public Function ProperPWMDemandInByte(ByVal Dmnd As Double) As Short
        ' Percent is scaled to 0..255 whatever the RegMode: 50 gives 127.5, which CInt rounds to
        ' 128.
        If DemandUnits = UnitsType.Percent Then
            'Percent
            Return CInt((Dmnd * 255) / 100)
        Else
            'CFM
            Select Case RegMode
                Case RegulationMode.CFM
                    Return AirflowInByte(Dmnd)

                Case RegulationMode.TORQUE
                    Return TorqueInByte(ConvertDemand(CSng(Dmnd), DemandUnits, UnitsType.English))

                Case RegulationMode.SPEED
                    ' In SPEED mode this can switch SpeedRange and rescale the stored PWM limits.
                    Return CalculatePWMSpeedAsByte(Dmnd)
            End Select
            ' An unlisted RegMode returns the input unscaled.
            Return Dmnd
        End If
    End Function

#End Region

#Region "Limits"

    ''' <summary>
    ''' Applies a high or low limit value in respect to the selected regulation mode and the demand units
    ''' </summary>
    ''' <param name="demand">The limit value that should be scaled</param>
    ''' <returns>The scaled limit value</returns>
    Public Function ProperLimitInByte(ByVal demand As Double) As Short
        If DemandUnits = UnitsType.Percent Then
            'Percent
            Return CInt((demand * 255) / 100)
        Else
            'CFM
            Select Case RegMode
                Case RegulationMode.CFM
                    Return AirflowInByte(demand)

                Case RegulationMode.TORQUE
                    Return TorqueInByte(ConvertDemand(CSng(demand), DemandUnits, UnitsType.English))

                Case RegulationMode.SPEED
                    ' Limits always use factor 22, independent of SpeedRange and without switching
                    ' it. LimitFromByteValueByRegMode decodes with the same 22. Example: 1484 rpm
                    ' gives 127.5, stored as 128.
                    Return CalcSpeedToByteValue(demand, 22)
            End Select
            Return demand
        End If
    End Function


#End Region

    Public Function DemandFromByteValueByRegMode(ByVal Dmnd As Short) As Double
        Dim newDemand As Double

        If Me.DemandUnits = UnitsType.Percent Then
            'Percent
            newDemand = (Dmnd * 100) / 255
        Else
            'CFM
            Select Case Me.RegMode
                Case RegulationMode.CFM
                    newDemand = CalcDemandByteValueToAirflowUnits(Dmnd)

                Case RegulationMode.TORQUE
                    newDemand = ConvertDemand(CSng(CalcDemandByteValueToTorque(Dmnd)), UnitsType.English, Me.DemandUnits)

                Case RegulationMode.SPEED
                    newDemand = CalcDemandByteValueToSpeed(Dmnd)
                Case Else
                    newDemand = Dmnd
            End Select
        End If
        Return newDemand
    End Function

    ''' <summary>
    ''' Recalculates a low or high limit in respect to the currently regulation mode for display purposes
    ''' </summary>
    ''' <param name="Dmnd">The limit to recalculate</param>
    ''' <returns>The recalculated limit value</returns>
    Public Function LimitFromByteValueByRegMode(ByVal Dmnd As Short) As Double
        Dim newLimit As Double

        If Me.DemandUnits = UnitsType.Percent Then
            'Percent
            newLimit = (Dmnd * 100) / 255
        Else
            'CFM
            Select Case Me.RegMode
                Case RegulationMode.CFM
                    newLimit = CalcDemandByteValueToAirflowUnits(Dmnd)

                Case RegulationMode.TORQUE
                    newLimit = ConvertDemand(CSng(CalcDemandByteValueToTorque(Dmnd)), UnitsType.English, Me.DemandUnits)

                Case RegulationMode.SPEED
                    newLimit = CalcDemandByteValueToSpeed(Dmnd, 22)
                Case Else
                    newLimit = Dmnd
            End Select
        End If

        Return newLimit
    End Function

#End Region

#Region "Speed & SpeedRange"
    ''' <summary>
    ''' Re-encodes the PWM minimum and maximum after a range change: decode with the old factor,
    ''' encode with the current one. A limit whose rpm equals OldSpeedValue is left as stored.
    ''' CalculatePWMSpeedAsByte may itself switch the range again when a limit crosses 1484 rpm.
    ''' </summary>
    Private Sub UpdateDemands(ByVal OldSpeedRange As Speed_Range, ByVal OldSpeedValue As Double)
        'Demand was defined in old speed range
        Dim newValue As Double

        newValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Min), GetSpeedFactorBySpeedRange(OldSpeedRange))
        If newValue <> OldSpeedValue Then
            PWMDemand(PWMDemandLevel.Min) = CalculatePWMSpeedAsByte(newValue)
        End If

        newValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Max), GetSpeedFactorBySpeedRange(OldSpeedRange))
        If newValue <> OldSpeedValue Then
            PWMDemand(PWMDemandLevel.Max) = CalculatePWMSpeedAsByte(newValue)
        End If
    End Sub

    ''' <summary>
    ''' Returns High when either PWM limit exceeds 1484 rpm and differs from f_OldSpeedValue, with
    ''' both limits decoded using the current SpeedRange. Otherwise it returns Low, and it always
    ''' returns Low when OpMode is not PWM. In the low range a byte of 255 decodes to 1484 rpm, so
    ''' only a high-range reading can exceed 1484.
    ''' </summary>
    Private Function CalcNewSpeedRangeBySpeedValueAndOpMode(ByVal f_OldSpeedValue As Double) As Speed_Range
        Dim newSpeedValue As Double

        Dim newSpeedRange As Speed_Range = Speed_Range.Low
        If Me.OpMode = OperatingMode.PWM Then
            'Low -> High
            newSpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Min))
            If newSpeedValue <> f_OldSpeedValue Then
                If newSpeedValue > 1484 Then
                    newSpeedRange = Speed_Range.High
                End If
            End If

            newSpeedValue = SpeedInRPM(Me.PWMDemand(PWMDemandLevel.Max))
            If newSpeedValue <> f_OldSpeedValue Then
                If newSpeedValue > 1484 Then
                    newSpeedRange = Speed_Range.High
                End If
            End If
        End If

        Return newSpeedRange
    End Function

    Public Sub UpdateSpeedRangeBySpeedValue(ByVal NewSpeedValue As Double, ByVal OldSpeedValue As Double)
        '1484 is used since in 3P2 it is simpler to get the initial SpeedFactor correct (since 5P0 demands allow
        'higher resolution to 1505, the way the 3P2 is programmed, it makes 1484 more natural to set as the limit)
        Dim newSpeedRange As Speed_Range = Speed_Range.Low
        ' The previous range is captured here so UpdateDemands can decode the stored limits with
        ' the old factor after SpeedRange changes.
        Dim OldSpeedRange As Speed_Range = SpeedRange

        If NewSpeedValue > 1484 Then
            If RegMode = RegulationMode.SPEED Then
                newSpeedRange = Speed_Range.High
            End If
        End If

        ' Or evaluates both sides. A switch to High always happens. A switch to Low happens only
        ' when the stored PWM limits agree with Low.
        If SpeedRange <> newSpeedRange AndAlso
            (newSpeedRange = Speed_Range.High Or newSpeedRange = CalcNewSpeedRangeBySpeedValueAndOpMode(OldSpeedValue)) Then
            ' SpeedRange must be set before UpdateDemands, because CalculatePWMSpeedAsByte encodes
            ' in the current range while UpdateDemands decodes with the old range passed in.
            SpeedRange = newSpeedRange
            UpdateDemands(OldSpeedRange, OldSpeedValue)
        End If
    End Sub

    ''' <summary>
    ''' Returns the speed factor at a specified SpeedRange
    ''' </summary>
    ''' <param name="SpdRng">SpeedRange</param>
    ''' <returns>Short value indicating Speed Factor</returns>
    ''' <remarks>
    ''' Lo Range = 44
    ''' Hi Range = 22
    ''' </remarks>
    Public Function GetSpeedFactorBySpeedRange(ByVal SpdRng As Speed_Range) As Short
        Select Case SpdRng
            Case Speed_Range.Low
                Return m_SpeedFactorLow
            Case Speed_Range.High
                Return m_SpeedFactorHigh
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    Public Property SpeedRange() As Speed_Range
        Get
            Return GetSpeedRange()
        End Get
        Set(ByVal Value As Speed_Range)
            SetSpeedRange(Value)
        End Set
    End Property

    ''' <summary>
    ''' The Speed that One byte is max
    ''' </summary>
    Public Property MultipliersHighLimitSpeed(Optional ByVal truncate As Boolean = False) As Int16
        Get
            Return GetMultipliersHighLimitSpeed()
        End Get
        Set(ByVal value As Int16)
            SetMultipliersHighLimitSpeed(value)
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the multipliers high limit Rate
    ''' </summary>
    ''' <value>The short value representing the high limit rate. The tag name is "CUTNL" in 3P2</value>
    ''' <returns>The short value representing the high limit rate.</returns>
    ''' <remarks>
    ''' The high limit rate has an influence on the slope of the speed curve.
    ''' speed_slope := (high_limit_speed - low_limit_speed) / ((10 * (cutNLNo / OST)) + low_limit_speed)
    ''' </remarks>
    Public Property MultipliersHighLimitRate() As Short
        Get
            Return GetMultipliersHighLimitRate()
        End Get
        Set(ByVal Value As Short)
            SetMultipliersHighLimitRate(Value)
        End Set
    End Property
#End Region

#Region "Demand Constants"
    Public Function GetDemandScaleFactor() As Short
        'Dividing
        Return 1
    End Function
    Public Function GetDemandShiftFactor() As Short
        ' Shift Scale
        Return CShort(-GetDemandSpeedExponent())
    End Function

    Private Function GetDemandSpeedExponent() As Short
        Return Convert.ToInt16(Me.ByteValueAt("_nvSpdExp"))
    End Function

    Public Function GetDemandSpeedFactor() As Short
        If Me.SpeedRange = Speed_Range.High Then
            Return m_SpeedFactorHigh
        Else
            Return m_SpeedFactorLow
        End If
    End Function


    ''' <summary>
    ''' The A constants used to calculate the demand
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase")> _
    Public Overloads Property DemandConstant_Airflow(ByVal Constant As ConstantLetter, Optional ByVal Emulate2P3 As Boolean = False) As Double
        Get
            Return GetDemandConstant(Constant)
        End Get
        Set(ByVal Value As Double)
            SetDemandConstant(Constant, Value, Emulate2P3)
        End Set
    End Property
    Private Function GetDemandConstant(ByVal constant As ConstantLetter) As Double
        Select Case constant
            Case ConstantLetter.A1
                ' A1 = byte / 255 + 1, range 1..2. A2 = byte / 255, range 0..1. A4 = byte * 2 /
                ' 255, range 0..2.
                Return (Me.ByteValueAt(LookupDemandConstantTag(constant)) / &HFF) + 1
            Case ConstantLetter.A2
                Return Me.ByteValueAt(LookupDemandConstantTag(constant)) / &HFF
            Case ConstantLetter.A3
                ' A3 is stored as a 16-bit word w with A3 = 4 ^ (-w / 4096), since high / 16 + low
                ' / 4096 equals w / 4096. Example: w = 0 gives 1, w = 4096 gives 0.25, and w =
                ' 65535 gives about 2.33E-10.
                Dim valueCombined As Integer = Me.WordValueAt(LookupDemandConstantTag(constant))
                Dim lowByte As Short = CType(valueCombined And 255, Short)
                Dim highByte As Short = CType((valueCombined And &HFF00) >> 8, Short)
                ' Use System.Math instead of conv.mpower for better precision
                Dim div As Double = Math.Exp(((highByte / 16) + (lowByte / 4096)) * 2 * Math.Log(2))
                If div = 0 Then
                    Return 1
                Else
                    Return 1 / div
                End If
            Case ConstantLetter.A4
                Return ((Me.ByteValueAt(LookupDemandConstantTag(constant)) * 2) / &HFF)
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ' Returns the lookup tag matching the specified demand constant letter
    Private Shared Function LookupDemandConstantTag(ByVal constant As ConstantLetter) As String
        Select Case constant
            Case ConstantLetter.A1
                Return "_nvA1"
            Case ConstantLetter.A2
                Return "_nvA2"
            Case ConstantLetter.A3
                Return "_nvA3"
            Case ConstantLetter.A4
                Return "_nvA4"
            Case Else
                Throw New InvalidDataException("Invalid demand constant letter value")
        End Select
    End Function

    ''' <summary>
    ''' Writes a demand constant value to the user memory
    ''' </summary>
    ''' <param name="constant">The constant which should be written</param>
    ''' <param name="value">The value to write</param>
    ''' <remarks>This method explicitly avoids resolution and rounding losses - 
    ''' it is able to save any value from the admittedly rather large decimal value range any demand constant may have.
    ''' However, this also means that both strings which are fed into this method and strings
    ''' which are read from this method should always be formated with a explicit number of decimal points
    ''' in order to avoid such losses.</remarks>
    Private Sub SetDemandConstant(ByVal constant As ConstantLetter, ByVal value As Double, Optional ByVal Emulate2P3 As Boolean = False)

        ' Same clamps and encoding as the Double branch, computed in Single precision.
        If Emulate2P3 = True Then

            ' We should stick to the 3P2 limits of the demand constants, as laid down in the specification, 
            ' otherwise we won't be able to write a test case for verifying the 3P2 write demand constants process. 
            '
            ' We do so by calculating everything as single and comparing/constraining to 3P2 demand constants as single values.

            Dim valueAsSingle As Single = CSng(value)

            'The raw storage value of the constant
            Select Case constant

                Case ConstantLetter.A1
                    If valueAsSingle > 2 Then valueAsSingle = 2
                    If valueAsSingle < 1 Then valueAsSingle = 1
                    Dim constantByte As Short = CShort(((valueAsSingle - 1) * 255))
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CByte(constantByte And 255)

                Case ConstantLetter.A2
                    If valueAsSingle > 1 Then valueAsSingle = 1
                    If valueAsSingle < 0 Then valueAsSingle = 0
                    Dim constantByte As Short = CShort((valueAsSingle * 255))
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CByte(constantByte And 255)

                Case ConstantLetter.A3
                    If valueAsSingle > 0.001 Then valueAsSingle = 0.001
                    If valueAsSingle < 2.34E-10F Then valueAsSingle = 2.34E-10F
                    Dim constantInt As Integer = CInt(Math.Log(1 / valueAsSingle) / Math.Log(2) / 2 * 4096)
                    Me.WordValueAt(LookupDemandConstantTag(constant)) = constantInt And 65535

                Case ConstantLetter.A4
                    If valueAsSingle > 2 Then valueAsSingle = 2
                    If valueAsSingle < 0 Then valueAsSingle = 0
                    Dim constantByte As Short = CShort(((valueAsSingle * 255) / 2))
                    Me.ByteValueAt(LookupDemandConstantTag(UserMemory.ConstantLetter.A4)) = CByte(constantByte And 255)

                Case Else
                    Exit Sub
            End Select

        Else

            Select Case constant

                Case ConstantLetter.A1
                    If value > 2 Then value = 2
                    If value < 1 Then value = 1
                    ' (value - 1) * 255, rounded half to even. 1.5 gives 128, which reads back as
                    ' about 1.502.
                    Dim constantByte As Short = CShort(((value - 1) * 255))
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CByte(constantByte And 255)

                Case ConstantLetter.A2
                    If value > 1 Then value = 1
                    If value < 0 Then value = 0
                    Dim constantByte As Short = CShort((value * 255))
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CByte(constantByte And 255)

                Case ConstantLetter.A3
                    If value > 0.001 Then value = 0.001
                    If value < 2.34E-10 Then value = 2.34E-10
                    ' Inverse of the read: w = log2(1 / A3) / 2 * 4096, rounded. The clamps keep w
                    ' inside 16 bits: 0.001 gives about 20410, and 2.34E-10 gives about 65521.
                    Dim constantInt As Integer = CInt(Math.Log(1 / value) / Math.Log(2) / 2 * 4096)
                    Me.WordValueAt(LookupDemandConstantTag(constant)) = constantInt And 65535

                Case ConstantLetter.A4
                    If value > 2 Then value = 2
                    If value < 0 Then value = 0
                    ' value * 255 / 2. 1.0 gives 127.5, stored as 128 and read back as about
                    ' 1.0039.
                    Dim constantByte As Short = CShort(((value * 255) / 2))
                    Me.ByteValueAt(LookupDemandConstantTag(UserMemory.ConstantLetter.A4)) = CByte(constantByte And 255)

                Case Else
                    Exit Sub
            End Select

        End If

    End Sub

    ''' <summary>
    ''' The original Airflow Constants
    ''' </summary>
    Public Property OriginalAirflowConstant(ByVal constant As ConstantLetter) As Double
        Get
            ' Indexes constant - 1 into a four-slot array, so only constant values 1..4 are valid.
            ' This property reads and writes only the field, not the memory bytes.
            Return _origAFConstants(constant - 1)
        End Get
        Set(ByVal Value As Double)
            _origAFConstants(constant - 1) = Value
        End Set
    End Property

    Public Property MultiplierAuxOutBlink(Optional ByVal truncate As Boolean = False) As Double
        Get
            ' Reading writes 1 into _nvCfmScl when it holds 0, so a read can change the memory
            ' image.
            If Me.ByteValueAt("_nvCfmScl") = 0 Then
                ' Is not programmed yet, set it to default value
                Me.ByteValueAt("_nvCfmScl") = 1
            End If

            Return CalcMultiplierAuxOutBlink(Me.ByteValueAt("_nvCfmScl"))
        End Get
        Set(ByVal value As Double)
            If value = 0 Then
                ' A stored 0 is later read back as 1 by the getter.
                Me.ByteValueAt("_nvCfmScl") = CByte(0)

            Else
                Dim constantRaw As Double = CalcMultiplierAuxOutBlink(value)

                ' Results above 255 are capped. Otherwise truncate floors, and the default
                ' conversion rounds half to even.
                If constantRaw > 255 Then
                    Me.ByteValueAt("_nvCfmScl") = CByte(255)

                ElseIf truncate Then
                    Me.ByteValueAt("_nvCfmScl") = CType(Int(constantRaw), Byte)

                Else
                    Me.ByteValueAt("_nvCfmScl") = CType(constantRaw, Byte)

                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' The same formula converts both ways: raw = 2560 / (multiplier * factor) and multiplier =
    ''' 2560 / (raw * factor). In CFM mode with AirflowDemandMax 2000 the factor is 0.1275, so raw 1
    ''' gives about 20078.
    ''' </summary>
    Public Function CalcMultiplierAuxOutBlink(ByVal value As Double) As Double
        Return 2560 / (value * Me.GetDemandConversionFactor)

    End Function

    Public Property [A1]() As Double
        Get
            Return GetDemandConstant(UserMemory.ConstantLetter.A1)
        End Get
        Set(ByVal Value As Double)
            SetDemandConstant(UserMemory.ConstantLetter.A1, Value, False)
        End Set
    End Property

    Public Property [A2]() As Double
        Get
            Return GetDemandConstant(UserMemory.ConstantLetter.A2)
        End Get
        Set(ByVal Value As Double)
            SetDemandConstant(UserMemory.ConstantLetter.A2, Value, False)
        End Set
    End Property

    Public Property [A3]() As Double
        Get
            Return GetDemandConstant(UserMemory.ConstantLetter.A3)
        End Get
        Set(ByVal Value As Double)
            SetDemandConstant(UserMemory.ConstantLetter.A3, Value, False)
        End Set
    End Property

    Public Property [A4]() As Double
        Get
            Return GetDemandConstant(UserMemory.ConstantLetter.A4)
        End Get
        Set(ByVal Value As Double)
            SetDemandConstant(UserMemory.ConstantLetter.A4, Value, False)
        End Set
    End Property
#End Region

#End Region

#Region "Internal Only"
    Private Function GetSpeedRange() As Speed_Range
        ' Low when ClearBit at position 1 leaves _nvVspFlgs unchanged. SetSpeedRange writes the
        ' same position and ignores values other than Low and High.
        If Me.ByteValueAt("_nvVspFlgs") = ClearBit(Me.ByteValueAt("_nvVspFlgs"), 1) Then
            Return Speed_Range.Low
        Else
            Return Speed_Range.High
        End If
    End Function

    Private Sub SetSpeedRange(ByVal s_NewSpeedRange As Speed_Range)
        Select Case s_NewSpeedRange
            Case Speed_Range.Low
                Me.ByteValueAt("_nvVspFlgs") = ClearBit(Me.ByteValueAt("_nvVspFlgs"), 1)
            Case Speed_Range.High
                Me.ByteValueAt("_nvVspFlgs") = SetBit(Me.ByteValueAt("_nvVspFlgs"), 1)
        End Select
    End Sub

    Public Overrides Function GetFullOutputAirflow() As Short
        Return 2000
    End Function

    Public Overrides Function GetMinFullOutputAirflow() As Short
        Return 1
    End Function

    Private Function GetMultipliersHighLimitSpeed() As Int16
        ' _nvCutOff is written as rpm * 22 / 256 and read back scaled by 2 ^ _nvSpdExp, so the
        ' round trip holds only when _nvSpdExp is 8.
        Dim speed As Int16 = Me.CalcDemandByteValueToSpeed(CType(Me.ByteValueAt("_nvCutOff"), Int16), 22)

        Return speed
    End Function

    Public Function CalcDemandByteValueToSpeed(ByVal demandByteValue As Int16) As Int16
        ' demand / factor * 2 ^ _nvSpdExp, rounded, because GetDemandShiftFactor returns the
        ' negated exponent. Example: byte 128, factor 22 and _nvSpdExp 8 give 128 / 22 * 256 ≈
        ' 1489.45, rounded to 1489. This inverts CalcSpeedToByteValue's / 256 only when _nvSpdExp
        ' is 8.
        Return Convert.ToInt16(Math.Round((demandByteValue / CDbl(GetDemandSpeedFactor)) / (2 ^ GetDemandShiftFactor)) * GetDemandScaleFactor)
    End Function

    Public Function CalcDemandByteValueToSpeed(ByVal demandByteValue As Int16, ByVal speedFactor As Short) As Int16
        Return Convert.ToInt16(Math.Round((demandByteValue / CDbl(speedFactor)) / (2 ^ GetDemandShiftFactor)) * GetDemandScaleFactor)
    End Function

    ''' <summary>
    ''' Converts demand value from internal memory representation back into torque units.
    ''' </summary>
    ''' <param name="demandByteValue">Internal demand value to be converted.</param>
    ''' <returns>Recalculated torque demand value.</returns>
    ''' <remarks>The demand value should be given as an (internal) demand byte value.</remarks>
    Public Function CalcDemandByteValueToTorque(ByVal demandByteValue As Int16) As Double
        'Convert torque back to units from internal format

        'Positive value indicate valid demand has been set

        If demandByteValue > 0 Then
            Return demandByteValue / Me.GetDemandConversionFactor()
        Else
            Return demandByteValue

        End If

    End Function

    ''' <summary>
    ''' Converts demand value from internal memory representation back into airflow units.
    ''' </summary>
    ''' <param name="demandByteValue">Internal demand value to be converted.</param>
    ''' <returns>Recalculated airflow demand value.</returns>
    ''' <remarks>The demand value should be given as an (internal) demand byte value.</remarks>
    Public Function CalcDemandByteValueToAirflowUnits(ByVal demandByteValue As Int16) As Double
        'Convert airflow back to units from internal format

        If demandByteValue > 0 Then
            Return demandByteValue / Me.GetDemandConversionFactor()
        Else
            Return demandByteValue
        End If

    End Function

#Region "Demand Max Value"

    Public ReadOnly Property DemandMaxValue() As Double
        Get
            ' In CFM mode this is the fixed 2000 from GetFullOutputAirflow, not AirflowDemandMax,
            ' so percent conversions use 2000 whatever _nvMaxCFM holds.
            If Me.RegMode = RegulationMode.CFM Then
                Return Me.GetFullOutputAirflow
            ElseIf Me.RegMode = RegulationMode.SPEED Then
                Return Me.DemandMaxValueAsSpeed
            Else
                Return Me.GetFullOutputTorque()
            End If
        End Get
    End Property


    Public Property DemandMaxValueAsSpeed() As Int16
        Get
            Return m_SpeedDemandMax
        End Get
        Set(ByVal Value As Short)
            m_SpeedDemandMax = Value
        End Set
    End Property

#End Region

#Region "Demand Max Airflow Value"
    ''' <summary>
    ''' The airflow at which one byte is max
    ''' </summary>
    Public Property AirflowDemandMax() As Short
        Get
            Dim aDM As Short = CType(Me.WordValueAt("_nvMaxCFM"), Short)
            ' A _nvMaxCFM word of 0 reads as the 2000 CFM default. The setter clamps to 1..3000
            ' before writing.
            Return CType(IIf(aDM = 0, GetFullOutputAirflow(), aDM), Short)
        End Get
        Set(ByVal Value As Short)
            Value = AirflowDemandMaxValidation(Value)
            Me.WordValueAt("_nvMaxCFM") = Value
        End Set
    End Property

    Public Function AirflowDemandMaxValidation(ByVal Value As Short) As Int16
        'The max value of CFM at which one is byte max is 3000
        'The min value of CFM at which one is byte max is 1
        If Value > 3000 Then
            Return 3000
        ElseIf Value < Me.GetMinFullOutputAirflow Then
            Return Me.GetMinFullOutputAirflow
        Else
            Return Value
        End If
    End Function
#End Region

    ''' <summary>
    ''' Raw full scale is 255. CFM mode scales by AirflowDemandMax (the _nvMaxCFM word, or 2000 when
    ''' it is 0). Other modes scale by DemandMaxValue: 1800 rpm by default in SPEED and 14 in
    ''' TORQUE. Example: 255 / 14 ≈ 18.21 per unit of torque.
    ''' </summary>
    Private Function GetDemandConversionFactor() As Double
        If RegMode = RegulationMode.CFM Then
            Return 255.0F / AirflowDemandMax
        Else
            Return 255 / DemandMaxValue()
        End If
    End Function

#End Region

#Region "Unit conversion between internal and user's units representation"

    Public Function ConvertDemand(ByVal value As Single, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType) As Double
        ' Equal units return the input unchanged, even in modes the other paths reject. All other
        ' conversions go through English base units.
        If toUnits = fromUnits Then
            Return value
        End If

        Dim baseDemandValue As Single
        baseDemandValue = ConvertDemandToBaseUnits(value, fromUnits)
        Return ConvertDemandFromBaseUnits(baseDemandValue, toUnits)
    End Function

    Private Function ConvertDemandToBaseUnits(ByVal value As Single, ByVal fromUnits As UnitsType) As Single
        Select Case fromUnits
            Case UnitsType.Percent
                'There is no internal caching mechanism, so GetFullOutputAirflow, GetFullOutputTorque is 3_P29's DemandMaxValue
                'We want to speed up, so we use DemandMaxValue at the next statement
                Return CSng((value / 100) * Me.DemandMaxValue)
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                ' Metric input converts only in TORQUE or SPEED mode, where rpm is the same in
                ' both systems. CFM mode throws NotSupportedException here.
                If Me.RegMode = RegulationMode.TORQUE Then
                    Return CSng(value * AF_FACTOR_NEWTON_METERS)
                    'One Torque unit is equal to 1.3557 Newton-Metres
                ElseIf Me.RegMode = RegulationMode.SPEED Then
                    Return value
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    Private Function ConvertDemandFromBaseUnits(ByVal value As Single, ByVal toUnits As UnitsType) As Single
        Select Case toUnits
            Case UnitsType.Percent
                ' A DemandMaxValue of zero or less yields 100 instead of dividing by it.
                If Me.DemandMaxValue > 0 Then
                    'There is no internal caching mechanism, so GetFullOutputAirflow, GetFullOutputTorque is 3_P29's DemandMaxValue
                    'We want to speed up, so we use DemandMaxValue at the next statement
                    Return CSng((value / Me.DemandMaxValue) * 100)
                Else
                    Return 100
                End If
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    Return CSng(value * AF_FACTOR_CUBIC_METER_PER_HOUR)
                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    Return CSng(value / AF_FACTOR_NEWTON_METERS)
                ElseIf Me.RegMode = RegulationMode.SPEED Then
                    Return value
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

#End Region


#Region "High Limit Multipliers"

    Private Overloads Sub SetMultipliersHighLimitSpeed(ByVal value As Short)
        Me.ByteValueAt("_nvCutOff") = CByte(Me.CalcSpeedToByteValue(value, 22))

    End Sub

    Private Function GetMultipliersHighLimitRate() As Short
        Return Convert.ToInt16(Me.ByteValueAt("_nvCutNL"))
    End Function

    Private Sub SetMultipliersHighLimitRate(ByVal value As Short)
        ' Only the low byte is stored, so 256 becomes 0.
        Me.ByteValueAt("_nvCutNL") = CByte(value And 255)
    End Sub

#End Region

    Public Function GetFieldAdjustableTaps() As Boolean
        ' Field-adjustable taps are bit 5 (value 32) of _nvFlg5, the same position
        ' SetFieldAdjustableTaps writes.
        Return (Me.ByteValueAt("_nvFlg5") And 32) > 0
    End Function

    Public Sub SetFieldAdjustableTaps(ByVal Adjustable As Boolean)
        If Adjustable Then
            Me.ByteValueAt("_nvFlg5") = SetBit(Me.ByteValueAt("_nvFlg5"), 5)
        Else
            Me.ByteValueAt("_nvFlg5") = ClearBit(Me.ByteValueAt("_nvFlg5"), 5)
        End If
    End Sub
End Class
