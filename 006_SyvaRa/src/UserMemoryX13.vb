' Maps the X13 product's user-memory image onto typed motor settings: each property reads or
' writes named byte variables through ByteValueAt, packing modes, delays, slew rates and rotation
' into bit fields of shared flag bytes. The constructor zeroes the m_vEE array, builds a MemoryMap
' for X13 and the given Path, and copies that map's default table into memory through InitDefaults
' before it creates the secondary memory, so Map must exist before any default is loaded. Per-tap
' setters fan one value out to a group of consecutive slots, and the group boundaries move with
' ControlPowerSource, so DC and AC motors keep taps T2 to T5 in different slots. Taps counts the
' taps in use from non-zero demand slots, TapActive turns that count plus the input and output
' types into a per-tap state, and the Rpt properties and GetMotorInfo use that state to build
' report text. ProgramExpectedVoltage can switch to another map and reload the defaults while
' keeping the low-speed limit byte.
Option Explicit On
Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib
''' <summary>
''' Specialises UserMemory for the X13 product; all memory access below goes through ByteValueAt,
''' WordValueAt and LongWordValueAt, addressed by variable name or, in InitDefaults, by decimal
''' offset.
''' </summary>
Public Class UserMemoryX13
    Inherits UserMemory

    '--> Common Methods
    Sub New(Optional ByVal Path As String = "")
        ' initialize user memory
        ' with the defaults.
        MyBase.New("")
        ' _spdShift and _spdScale are the only product-specific inputs to SpeedInRPM; the divisor
        ' there becomes 2^2*22 = 88, so changing either value rescales every RPM figure this class
        ' reports.
        _spdShift = 2
        _spdScale = 3
        ' Indexed by OnDelay, a 3-bit field holding 0 to 7, so the eight entries cover every
        ' possible field value; removing an entry would make RptOnDelay throw an index error for
        ' the highest codes.
        arrOnDelayScale = New Byte() {0, 9, 19, 30, 40, 50, 61, 71}
        ' Indexed by OffDelay, a 4-bit field holding 0 to 15, so exactly sixteen entries are
        ' needed for RptOffDelay to look up every possible code without going out of range.
        arrOffDelayScale = New Byte() {0, 5, 7, 9, 12, 15, 20, 27, 36, 47, 63, 83, 110, 145, 193, 255}
        ' Held False while the memory is cleared and the defaults are written, and set back to
        ' True as the last step of the constructor.
        blnAllowGUIDUpdate = False
        ' Initialize User Memory with Defaults
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)     ' Clear the User Memory
            m_vEE(i) = 0
        Next
        '-> Initialize Memory Variables from Defaults File
        Map = New MemoryMap(ProductTypes.X13, Path)
        ' Loads the defaults and also clears m_firmware; a bad row raises UserMemoryException from
        ' here, so the constructor fails before the GUID or the secondary memory is set up.
        InitDefaults()

        ' Each new instance gets a fresh random GUID, so two objects built from the same defaults
        ' file still carry different identifiers.
        GUID_ee = Guid.NewGuid
        '-> Set ECM Program Expected Voltage to 230v
        m_PgmVolts = "230v"
        '-> Set up the Secondary User Memory
        m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.X13, SecondaryUserMemory.ReadType.Full)

        ' Restored only after all initial writes, so every default load above runs with the flag
        ' False.
        blnAllowGUIDUpdate = True
    End Sub
    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        Get
            Return ProductTypes.X13
        End Get
    End Property
    '> 0 - Regulation Modes
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            ' Reads the mode through RegMode, so the getter reports whatever regulation mode that
            ' property derives and does not check the bits itself.
            Return RegMode = RegulationMode.CFM
        End Get
        Set(ByVal Value As Boolean)
            ' When the feature is not allowed, the requested value is ignored and the CFM bit is
            ' cleared, so setting True on a motor without the feature still leaves CFM mode off.
            If Constant_CFM_Mode_Allowed Then
                If Value Then
                    ' Binds as (flags And 231) Or 8: mask 231 clears bits 3 and 4 (values 8 and
                    ' 16), then bit 3 is set, so CFM and constant-speed mode can never both be on;
                    ' for example &H13 becomes &H03 and then &H0B.
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And 231 Or 8  'CFM Mode Enabled
                Else
                    ' Mask 247 clears only bit 3, leaving the constant-speed bit 4 as it was.
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And 247 'Disabled
                End If
            Else
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And 247 'Disabled
            End If
        End Set
    End Property
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            ' Like Constant_CFM_Mode, this goes through RegMode rather than testing bit 4
            ' directly.
            Return RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal Value As Boolean)
            ' Mirrors the CFM setter: a disallowed mode is forced off whatever value is passed.
            If Constant_Speed_Mode_Allowed Then
                If Value Then
                    ' Clears bits 3 and 4 with mask 231 and then sets bit 4 (value 16), which
                    ' switches CFM mode off as a side effect of enabling constant speed.
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And 231 Or 16 'Const Spd Mode Enabled
                Else
                    ' Mask 239 clears only bit 4, so disabling constant speed never touches the
                    ' CFM bit.
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And 239 'Disabled
                End If
            Else
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And 239 'Disabled
            End If
        End Set
    End Property
    '> 0 - Demand Values
    Default Public Overloads Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get
            ' Each tap reads the first slot of the group its setter writes: T3 reads _nvSpd4, T4
            ' reads _nvSpd6 and T5 reads _nvSpd12, which on a DC motor are written by T2, T4 and
            ' T4 respectively.
            Select Case tapNo
                Case Tap.T0
                    Return Convert.ToInt16(ByteValueAt("_nvSpd0"))
                Case Tap.T1
                    Return Convert.ToInt16(ByteValueAt("_nvSpd1"))
                Case Tap.T2
                    Return Convert.ToInt16(ByteValueAt("_nvSpd2"))
                Case Tap.T3
                    Return Convert.ToInt16(ByteValueAt("_nvSpd4"))
                Case Tap.T4
                    Return Convert.ToInt16(ByteValueAt("_nvSpd6"))
                Case Tap.T5
                    Return Convert.ToInt16(ByteValueAt("_nvSpd12"))
                Case Else
                    ' Tap values outside T0 to T5 are rejected instead of reading an arbitrary
                    ' slot.
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Checked before any write so that CByte below never overflows and a rejected value
            ' leaves every slot untouched.
            If Value < 0 Or Value > 255 Then Throw New UserMemoryException("Torque value out of range.")
            Select Case tapNo
                Case Tap.T0 'Demand offset 0
                    ' T0 and T1 each own a single slot, while the later taps fan out to several.
                    ByteValueAt("_nvSpd0") = CByte(Value)
                Case Tap.T1 'Demand offset 1
                    ByteValueAt("_nvSpd1") = CByte(Value)
                Case Tap.T2 'Demand offset 2
                    ' T2 writes the pair _nvSpd2 and _nvSpd3; on DC it also covers _nvSpd4 and
                    ' _nvSpd5, which on AC belong to T3.
                    ByteValueAt("_nvSpd2") = CByte(Value) 'set 1st tap
                    ByteValueAt("_nvSpd3") = CByte(Value)
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = CByte(Value) 'set 3rd tap for DC motors
                        ByteValueAt("_nvSpd5") = CByte(Value)
                    End If
                ' On a DC motor this case writes nothing, because T2 has already claimed _nvSpd4
                ' and _nvSpd5; reading Demand(T3) on DC therefore returns the T2 value.
                Case Tap.T3 'Demand offset 2
                    'Byte(4) -- for AC, it's MultiTap for T2, For DC, for T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = CByte(Value) 'set 3rd tap for AC
                        ByteValueAt("_nvSpd5") = CByte(Value)
                    End If
                Case Tap.T4 'Demand offset 2
                    ' T4 writes _nvSpd6 through _nvSpd11 for both supplies, and on DC it also
                    ' covers _nvSpd12 through _nvSpd17, the group that T5 owns on AC.
                    ByteValueAt("_nvSpd6") = CByte(Value) 'set 4th tap for DC, 3rd tap for AC
                    ByteValueAt("_nvSpd7") = CByte(Value)
                    ByteValueAt("_nvSpd8") = CByte(Value) 'set 5th tap for DC
                    ByteValueAt("_nvSpd9") = CByte(Value)
                    ByteValueAt("_nvSpd10") = CByte(Value) 'set 12v for DC
                    ByteValueAt("_nvSpd11") = CByte(Value)
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd12") = CByte(Value) 'set 6TH tap for DC motors
                        ByteValueAt("_nvSpd13") = CByte(Value)
                        ByteValueAt("_nvSpd14") = CByte(Value)
                        ByteValueAt("_nvSpd15") = CByte(Value)
                        ByteValueAt("_nvSpd16") = CByte(Value) 'Stat Tap
                        ByteValueAt("_nvSpd17") = CByte(Value)
                    End If
                ' On DC this case writes nothing because T4 has already filled _nvSpd12 to
                ' _nvSpd17; on AC it owns those six slots.
                Case Tap.T5
                    'Byte(8)  -- for AC, it's Nothing for T3, 4th tap for DC
                    If ControlPowerSource <> Ctl_Voltage.DC Then 'for AC
                        ByteValueAt("_nvSpd12") = CByte(Value)
                        ByteValueAt("_nvSpd13") = CByte(Value)
                        ByteValueAt("_nvSpd14") = CByte(Value)
                        ByteValueAt("_nvSpd15") = CByte(Value)
                        ByteValueAt("_nvSpd16") = CByte(Value)
                        ByteValueAt("_nvSpd17") = CByte(Value)
                    End If
            End Select  'end select case
        End Set
    End Property
    ''' <summary>
    ''' Operating-mode bits share _nvFlg1: bit 0 (1) is PWM, bit 1 (2) discrete and bit 2 (4)
    ''' serial, while bits 3 and 4 hold the regulation modes above.
    ''' </summary>
    Protected Overrides Property Discrete_Mode() As Boolean
        Get
            ' x = (x Or 2) is true only when bit 1 is already set; for example &H02 gives true and
            ' &H01 gives false.
            If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 2) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Mask &HF8 clears all three mode bits before bit 1 is set, so turning discrete
                ' mode on turns PWM and serial mode off.
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HF8
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or 2
            Else
                ' Mask &HFD clears only bit 1 and leaves the other mode bits as they were.
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HFD
            End If
        End Set
    End Property
    '> 5 - Motor Info
    Public Overrides Function GetFullOutputTorque() As Double
        ' The torque figure depends only on Horsepower; any value not listed gives 0.0, so callers
        ' get zero full-scale torque for an unrecognised rating.
        Select Case Horsepower
            Case HP.One
                Return 80.0
            Case HP.ThreeQuarter
                Return 60.0
            Case HP.OneHalf
                Return 40.0
            Case HP.OneThird
                Return 27.0
            Case HP.OneThirdSpecial
                Return 17.0     '*800-1850 RPM
            Case HP.OneHalfSpecial
                Return 25.5     '*800-1850 RPM
            Case HP.ThreeQuarterSpecial
                Return 38.0     '*800-1850 RPM
            Case HP.OneSpecial
                Return 51.0     '*800-1850 RPM
            Case Else
                Return 0.0
        End Select
    End Function
    ''' <summary>
    ''' The answer depends only on the low four bits of _nvFeatureSet2, checked from the lowest bit
    ''' up, so the lowest set bit wins: &amp;H0C gives 3, &amp;H03 gives 1, and no bits set gives 5.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
        Dim b1 As Boolean = (ByteValueAt("_nvFeatureSet2") And 1) > 0
        Dim b2 As Boolean = (ByteValueAt("_nvFeatureSet2") And 2) > 0
        Dim b3 As Boolean = (ByteValueAt("_nvFeatureSet2") And 4) > 0
        Dim b4 As Boolean = (ByteValueAt("_nvFeatureSet2") And 8) > 0

        'Check Values for NumTaps
        If b1 Then
            Return 1
        ElseIf b2 Then
            Return 2
        ElseIf b3 Then
            Return 3
        ElseIf b4 Then
            Return 4
        Else
            Return 5
        End If
    End Function
    '> 5 - Operating Modes
    Public Overrides Property OpMode() As OperatingMode
        Get
            ' PWM is checked first, but the PWM_Mode getter also requires bit 1 clear, so a byte
            ' with both bits 0 and 1 set reports TSTAT; with none of the three bits set the result
            ' is NORUN.
            If PWM_Mode Then
                Return OperatingMode.PWM
            ElseIf Discrete_Mode Then
                Return OperatingMode.TSTAT
            ElseIf Serial_Input_Mode Then
                Return OperatingMode.SERIAL
            Else
                Return OperatingMode.NORUN
            End If
        End Get
        Set(ByVal value As OperatingMode)
            ' Each branch clears the other two modes before setting its own, so at most one mode
            ' bit remains set; any other value, NORUN included, clears all three.
            Select Case value
                Case OperatingMode.PWM
                    Discrete_Mode = False
                    Serial_Input_Mode = False
                    PWM_Mode = True
                Case OperatingMode.TSTAT
                    PWM_Mode = False
                    Serial_Input_Mode = False
                    Discrete_Mode = True
                Case OperatingMode.SERIAL
                    PWM_Mode = False
                    Discrete_Mode = False
                    Serial_Input_Mode = True
                Case Else
                    PWM_Mode = False
                    Discrete_Mode = False
                    Serial_Input_Mode = False
            End Select
        End Set
    End Property
    Public Overrides Property OutputState() As Output_Mode
        Get
            ' Output state is kept in the low two bits of _nvFlg3 through the private
            ' GetOutputMode and SetOutputMode helpers at the end of the class.
            Return GetOutputMode()
        End Get
        Set(ByVal value As Output_Mode)
            SetOutputMode(value)
        End Set
    End Property
    '> 6 - Production Data Copy
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            ' The Short count and the High/Low byte pair below describe the same length, 13 =
            ' &H000D, split into bytes; changing one without the others would give callers
            ' inconsistent sizes.
            Return 13 '&H0D
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return &H0  '=0
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return &HD
        End Get
    End Property
    ''' <summary>
    ''' Together with the low byte this forms the start offset &amp;H00D4, so copy block A covers
    ''' offsets 212 to 224.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return &H0
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return &HD4     '=212
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
            ' Block B is 6 bytes long, matching the High/Low pair &H00 and &H06 below.
            Return 6
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return &H0
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return &H6
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            ' High byte &H01 with low byte &H00 gives start offset &H0100, so copy block B covers
            ' offsets 256 to 261.
            Return &H1
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return &H0
        End Get
    End Property
    Protected Overrides Property PWM_Mode() As Boolean
        Get
            ' True only when bit 0 is set and bit 1 is clear; &H01 gives true, while &H03 gives
            ' false and is reported as discrete mode by OpMode.
            If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 1) AndAlso ByteValueAt("_nvFlg1") <> (ByteValueAt("_nvFlg1") Or 2) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Like the other mode setters, it clears the three mode bits with &HF8 first, so
                ' enabling PWM disables discrete and serial mode.
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HF8
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or 1
            Else
                ' Mask &HFE clears only bit 0.
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HFE
            End If
        End Set
    End Property
    '> 7 - Rotation
    Public Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
        Get
            'Determine the Direction of Rotation after getting from User Memory
            Select Case tapNo
                ' Rotation is decoded by GetRotation from each group's first delay-flag byte, the
                ' same slots that OnDelay and OffDelay read for that tap.
                Case Tap.T0
                    Return GetRotation(ByteValueAt("_nvDelFlg0"))
                Case Tap.T1
                    Return GetRotation(ByteValueAt("_nvDelFlg1"))
                Case Tap.T2 'start with Tap2 to set multi-tap too
                    Return GetRotation(ByteValueAt("_nvDelFlg2"))
                Case Tap.T3
                    Return GetRotation(ByteValueAt("_nvDelFlg4"))
                Case Tap.T4
                    Return GetRotation(ByteValueAt("_nvDelFlg6"))
                Case Tap.T5
                    Return GetRotation(ByteValueAt("_nvDelFlg12"))
                Case Else
                    ' Unknown taps throw, as in the other per-tap getters.
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Rotation_Direction)
            'Set the Direction of Rotation into User Memory
            Select Case tapNo
                Case Tap.T0
                    ' SetRotation takes the current byte and the direction and returns the byte to
                    ' store, so the other fields in the same flag byte are passed through it
                    ' rather than overwritten here.
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), Value)
                    ' T0 and T1 also update _nvVspFlgs, so that byte always carries the direction
                    ' of whichever of these two taps was set last.
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), Value)
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), Value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), Value)
                Case Tap.T2 'start with Tap2 to set multi-tap too
                    ' Same fan-out as Demand: T2 covers _nvDelFlg2 and _nvDelFlg3, and on DC also
                    ' _nvDelFlg4 and _nvDelFlg5.
                    ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), Value)
                    ByteValueAt("_nvDelFlg3") = SetRotation(ByteValueAt("_nvDelFlg3"), Value)
                    If ControlPowerSource = Ctl_Voltage.DC Then 'DC
                        ByteValueAt("_nvDelFlg4") = SetRotation(ByteValueAt("_nvDelFlg4"), Value)
                        ByteValueAt("_nvDelFlg5") = SetRotation(ByteValueAt("_nvDelFlg5"), Value)
                    End If
                Case Tap.T3
                    ' Only AC motors let T3 set _nvDelFlg4 and _nvDelFlg5; on DC they follow T2.
                    If ControlPowerSource <> Ctl_Voltage.DC Then 'AC
                        ByteValueAt("_nvDelFlg4") = SetRotation(ByteValueAt("_nvDelFlg4"), Value)
                        ByteValueAt("_nvDelFlg5") = SetRotation(ByteValueAt("_nvDelFlg5"), Value)
                    End If
                Case Tap.T4
                    ' T4 writes _nvDelFlg6 to _nvDelFlg11 for both supplies and, on DC,
                    ' _nvDelFlg12 to _nvDelFlg17 as well.
                    ByteValueAt("_nvDelFlg6") = SetRotation(ByteValueAt("_nvDelFlg6"), Value)
                    ByteValueAt("_nvDelFlg7") = SetRotation(ByteValueAt("_nvDelFlg7"), Value)
                    ByteValueAt("_nvDelFlg8") = SetRotation(ByteValueAt("_nvDelFlg8"), Value)
                    ByteValueAt("_nvDelFlg9") = SetRotation(ByteValueAt("_nvDelFlg9"), Value)
                    ByteValueAt("_nvDelFlg10") = SetRotation(ByteValueAt("_nvDelFlg10"), Value)
                    ByteValueAt("_nvDelFlg11") = SetRotation(ByteValueAt("_nvDelFlg11"), Value)
                    If ControlPowerSource = Ctl_Voltage.DC Then 'DC
                        ByteValueAt("_nvDelFlg12") = SetRotation(ByteValueAt("_nvDelFlg12"), Value)
                        ByteValueAt("_nvDelFlg13") = SetRotation(ByteValueAt("_nvDelFlg13"), Value)
                        ByteValueAt("_nvDelFlg14") = SetRotation(ByteValueAt("_nvDelFlg14"), Value)
                        ByteValueAt("_nvDelFlg15") = SetRotation(ByteValueAt("_nvDelFlg15"), Value)
                        ByteValueAt("_nvDelFlg16") = SetRotation(ByteValueAt("_nvDelFlg16"), Value)
                        ByteValueAt("_nvDelFlg17") = SetRotation(ByteValueAt("_nvDelFlg17"), Value)
                    End If
                Case Tap.T5
                    ' On DC the T5 slots are driven by T4, so this case changes nothing there.
                    If ControlPowerSource <> Ctl_Voltage.DC Then 'AC
                        ByteValueAt("_nvDelFlg12") = SetRotation(ByteValueAt("_nvDelFlg12"), Value)
                        ByteValueAt("_nvDelFlg13") = SetRotation(ByteValueAt("_nvDelFlg13"), Value)
                        ByteValueAt("_nvDelFlg14") = SetRotation(ByteValueAt("_nvDelFlg14"), Value)
                        ByteValueAt("_nvDelFlg15") = SetRotation(ByteValueAt("_nvDelFlg15"), Value)
                        ByteValueAt("_nvDelFlg16") = SetRotation(ByteValueAt("_nvDelFlg16"), Value)
                        ByteValueAt("_nvDelFlg17") = SetRotation(ByteValueAt("_nvDelFlg17"), Value)
                    End If
            End Select
        End Set
    End Property
    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            ' Labels follow the same horsepower cases as GetFullOutputTorque; a rating not listed
            ' is shown as "???" instead of raising an error.
            Select Case Horsepower
                Case HP.One
                    Return "1 (Up to 1200 RPM)"
                Case HP.ThreeQuarter
                    Return "3/4 (Up to 1200 RPM)"
                Case HP.OneHalf
                    Return "1/2 (Up to 1200 RPM)"
                Case HP.OneThird
                    Return "1/3 (Up to 1200 RPM)"
                Case HP.OneSpecial
                    Return "1 (Up to 1800 RPM)"
                Case HP.ThreeQuarterSpecial
                    Return "3/4 (Up to 1800 RPM)"
                Case HP.OneHalfSpecial
                    Return "1/2 (Up to 1800 RPM)"
                Case HP.OneThirdSpecial
                    Return "1/3 (Up to 1800 RPM)"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property
    Protected Overrides Property Serial_Input_Mode() As Boolean
        Get
            ' Tests bit 2 (value 4) with the same x = (x Or mask) idiom as Discrete_Mode.
            If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 4) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Clears the three mode bits with &HF8 and then sets bit 2, making serial mode
                ' exclusive.
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HF8
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or 4
            Else
                ' Mask &HFB clears only bit 2.
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HFB
            End If
        End Set
    End Property
    '> 8 - Slew Rate
    Public Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            ' The off (down) slew rate is the low nibble of each _nvSr byte; the number is turned
            ' into text with CStr before GetSlewRate, so &H5A in _nvSr2 yields "10" for T2.
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr0") And &HF))
                Case Tap.T1
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr1") And &HF))
                Case Tap.T2
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr2") And &HF))
                Case Tap.T3
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr4") And &HF))
                Case Tap.T4
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr6") And &HF))
                Case Tap.T5
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr12") And &HF))
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Slew_Rate)
            ' Accepts codes 0 to 15 so the value fits the 4-bit field.
            If Convert.ToByte(Value) < 0 Or Convert.ToByte(Value) > 15 Then Throw New UserMemoryException("Slew Down(Off) value out of range.")
            ' Keeps only the low nibble, which is the field this setter owns.
            Dim s As Byte = Convert.ToByte(Value) And &HF
            Select Case tapNo
                Case Tap.T0 'Slew offset 0

                Case Tap.T1 'Slew offset 1
                    ' Mask &HF0 keeps the on-slew high nibble before the new low nibble is merged
                    ' in: old &H3A with code 5 becomes &H30 Or 5 = &H35.
                    ByteValueAt("_nvSr1") = CByte(s Or (ByteValueAt("_nvSr1") And &HF0))
                Case Tap.T2 'Slew offset 2
                    ByteValueAt("_nvSr2") = CByte(s Or (ByteValueAt("_nvSr2") And &HF0))
                    ByteValueAt("_nvSr3") = CByte(s Or (ByteValueAt("_nvSr3") And &HF0))
                    ' Slot groups follow the same DC and AC split as Demand and Rotation, so a
                    ' rate set on T2 of a DC motor also lands in _nvSr4 and _nvSr5.
                    If ControlPowerSource = Ctl_Voltage.DC Then      'set 3rd tap for DC
                        ByteValueAt("_nvSr4") = CByte(s Or (ByteValueAt("_nvSr4") And &HF0))
                        ByteValueAt("_nvSr5") = CByte(s Or (ByteValueAt("_nvSr5") And &HF0))
                    End If
                Case Tap.T3 'Torque offset 2
                    ' On AC only; on DC, T3 has no slots of its own and the call changes nothing.
                    If ControlPowerSource <> Ctl_Voltage.DC Then     'set 3rd tap for AC
                        ByteValueAt("_nvSr4") = CByte(s Or (ByteValueAt("_nvSr4") And &HF0))
                        ByteValueAt("_nvSr5") = CByte(s Or (ByteValueAt("_nvSr5") And &HF0))
                    End If
                Case Tap.T4 'Torque offset 2 'treat 4th speed same for DC
                    ' T4 writes _nvSr6 to _nvSr11 for both supplies, and on DC the next six slots
                    ' as well.
                    ByteValueAt("_nvSr6") = CByte(s Or (ByteValueAt("_nvSr6") And &HF0))
                    ByteValueAt("_nvSr7") = CByte(s Or (ByteValueAt("_nvSr7") And &HF0))
                    ByteValueAt("_nvSr8") = CByte(s Or (ByteValueAt("_nvSr8") And &HF0))
                    ByteValueAt("_nvSr9") = CByte(s Or (ByteValueAt("_nvSr9") And &HF0))
                    ByteValueAt("_nvSr10") = CByte(s Or (ByteValueAt("_nvSr10") And &HF0))
                    ByteValueAt("_nvSr11") = CByte(s Or (ByteValueAt("_nvSr11") And &HF0))
                    If ControlPowerSource = Ctl_Voltage.DC Then  'Set 5th tap for DC
                        ByteValueAt("_nvSr12") = CByte(s Or (ByteValueAt("_nvSr12") And &HF0))
                        ByteValueAt("_nvSr13") = CByte(s Or (ByteValueAt("_nvSr13") And &HF0))
                        ByteValueAt("_nvSr14") = CByte(s Or (ByteValueAt("_nvSr14") And &HF0))
                        ByteValueAt("_nvSr15") = CByte(s Or (ByteValueAt("_nvSr15") And &HF0))
                        ByteValueAt("_nvSr16") = CByte(s Or (ByteValueAt("_nvSr16") And &HF0))
                        ByteValueAt("_nvSr17") = CByte(s Or (ByteValueAt("_nvSr17") And &HF0))
                    End If
                Case Tap.T5
                    ' On DC, _nvSr12 to _nvSr17 follow T4, so this branch runs only for AC.
                    If ControlPowerSource <> Ctl_Voltage.DC Then     'Set 5th tap for AC
                        ByteValueAt("_nvSr12") = CByte(s Or (ByteValueAt("_nvSr12") And &HF0))
                        ByteValueAt("_nvSr13") = CByte(s Or (ByteValueAt("_nvSr13") And &HF0))
                        ByteValueAt("_nvSr14") = CByte(s Or (ByteValueAt("_nvSr14") And &HF0))
                        ByteValueAt("_nvSr15") = CByte(s Or (ByteValueAt("_nvSr15") And &HF0))
                        ByteValueAt("_nvSr16") = CByte(s Or (ByteValueAt("_nvSr16") And &HF0))
                        ByteValueAt("_nvSr17") = CByte(s Or (ByteValueAt("_nvSr17") And &HF0))
                    End If
            End Select
        End Set
    End Property
    Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T0
                    ' The on (up) slew rate is the high nibble: the byte is shifted right by four
                    ' and masked, so &H95 yields "9".
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr0") >> 4) And &HF))
                Case Tap.T1
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr1") >> 4) And &HF))
                Case Tap.T2
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr2") >> 4) And &HF))
                Case Tap.T3
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr4") >> 4) And &HF))
                Case Tap.T4 'Tap 4 for AC
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr6") >> 4) And &HF))
                Case Tap.T5 '5th Pass Tap
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr12") >> 4) And &HF))
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Slew_Rate)
            ' Same 0 to 15 range as SlewOff, since this value must fit the high nibble.
            If Convert.ToByte(Value) < 0 Or Convert.ToByte(Value) > 15 Then Throw New UserMemoryException("Slew Up(On) value out of range.")
            ' Shifting a code of at most 15 left by four gives at most &HF0, so the result still
            ' fits the byte without losing bits.
            Dim s As Byte = Convert.ToByte(Value) << 4
            Select Case tapNo
                Case Tap.T0 'Slew offset 0

                Case Tap.T1 'Slew offset 1
                    ' Mask &HF keeps the off-slew low nibble: old &H35 with code 9 becomes &H90 Or
                    ' 5 = &H95.
                    ByteValueAt("_nvSr1") = CByte(s Or (ByteValueAt("_nvSr1") And &HF))
                Case Tap.T2 'Slew offset 2
                    ByteValueAt("_nvSr2") = CByte(s Or (ByteValueAt("_nvSr2") And &HF))
                    ByteValueAt("_nvSr3") = CByte(s Or (ByteValueAt("_nvSr3") And &HF))
                    ' DC motors share _nvSr4 and _nvSr5 with T2, as in every other per-tap setter
                    ' here.
                    If ControlPowerSource = Ctl_Voltage.DC Then      'set 3rd tap for DC
                        ByteValueAt("_nvSr4") = CByte(s Or (ByteValueAt("_nvSr4") And &HF))
                        ByteValueAt("_nvSr5") = CByte(s Or (ByteValueAt("_nvSr5") And &HF))
                    End If
                Case Tap.T3 'Torque offset 2
                    If ControlPowerSource <> Ctl_Voltage.DC Then     'set 3rd tap for AC
                        ByteValueAt("_nvSr4") = CByte(s Or (ByteValueAt("_nvSr4") And &HF))
                        ByteValueAt("_nvSr5") = CByte(s Or (ByteValueAt("_nvSr5") And &HF))
                    End If
                Case Tap.T4 'Torque offset 2 'treat 4th speed same for DC
                    ' T4 covers six slots for both supplies, and twelve on DC.
                    ByteValueAt("_nvSr6") = CByte(s Or (ByteValueAt("_nvSr6") And &HF))
                    ByteValueAt("_nvSr7") = CByte(s Or (ByteValueAt("_nvSr7") And &HF))
                    ByteValueAt("_nvSr8") = CByte(s Or (ByteValueAt("_nvSr8") And &HF))
                    ByteValueAt("_nvSr9") = CByte(s Or (ByteValueAt("_nvSr9") And &HF))
                    ByteValueAt("_nvSr10") = CByte(s Or (ByteValueAt("_nvSr10") And &HF))
                    ByteValueAt("_nvSr11") = CByte(s Or (ByteValueAt("_nvSr11") And &HF))
                    If ControlPowerSource = Ctl_Voltage.DC Then      'Set 5th tap for DC
                        ByteValueAt("_nvSr12") = CByte(s Or (ByteValueAt("_nvSr12") And &HF))
                        ByteValueAt("_nvSr13") = CByte(s Or (ByteValueAt("_nvSr13") And &HF))
                        ByteValueAt("_nvSr14") = CByte(s Or (ByteValueAt("_nvSr14") And &HF))
                        ByteValueAt("_nvSr15") = CByte(s Or (ByteValueAt("_nvSr15") And &HF))
                        ByteValueAt("_nvSr16") = CByte(s Or (ByteValueAt("_nvSr16") And &HF))
                        ByteValueAt("_nvSr17") = CByte(s Or (ByteValueAt("_nvSr17") And &HF))
                    End If
                Case Tap.T5
                    ' AC only; on DC, T4 has already written these slots.
                    If ControlPowerSource <> Ctl_Voltage.DC Then     'Set 5th tap for AC
                        ByteValueAt("_nvSr12") = CByte(s Or (ByteValueAt("_nvSr12") And &HF))
                        ByteValueAt("_nvSr13") = CByte(s Or (ByteValueAt("_nvSr13") And &HF))
                        ByteValueAt("_nvSr14") = CByte(s Or (ByteValueAt("_nvSr14") And &HF))
                        ByteValueAt("_nvSr15") = CByte(s Or (ByteValueAt("_nvSr15") And &HF))
                        ByteValueAt("_nvSr16") = CByte(s Or (ByteValueAt("_nvSr16") And &HF))
                        ByteValueAt("_nvSr17") = CByte(s Or (ByteValueAt("_nvSr17") And &HF))
                    End If
            End Select
        End Set
    End Property
    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Int32
        ' Uses Speed*256*_spdScale/(2^_spdShift*22); with the constructor values a Speed of 100
        ' gives 76800/88 = 872.73, which CInt rounds to 873.
        Return CInt(Speed * 256 * _spdScale / ((2 ^ _spdShift) * 22))
    End Function
    '> 8 - Tap Properties
    Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Int32 = 0) As TapState
        'Used to Determine of this Tap is Used in the Current Configuration
        If NumTaps = 0 Then NumTaps = Taps
        ' Passing 0 falls back to Taps; if the count is still below 1, only T4 and T5 can show as
        ' output taps, and every other tap falls through to the range check below and is reported
        ' inactive.
        If NumTaps < 1 Then
            Select Case tapNo
                Case Tap.T1 : Return TapState.inactive
                Case Tap.T2 : Return TapState.inactive
                Case Tap.T3 : Return TapState.inactive
                Case Tap.T4 : If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                        Return TapState.inactive
                    Else
                        Return TapState.output
                    End If
                Case Tap.T5 : If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                        Return TapState.inactive
                    Else
                        Return TapState.output
                    End If
            End Select
        End If

        ' Counts outside 1 to 5 report every tap inactive; T0 is inactive in every branch of this
        ' method.
        If NumTaps < 1 Or NumTaps > 5 Then
            Return TapState.inactive
        ElseIf NumTaps = 1 Then
            Select Case tapNo
                Case Tap.T1 : Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select
        ElseIf NumTaps = 2 Then
            ' The AC and DC branches for two taps give the same result: T1 and T2 active, plus T4
            ' and T5 as outputs when the output type text is "T4 Out, T5 12v".
            If CStr(RptInputType) <> "DC" Then
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T4 : Return TapState.output
                        Case Tap.T5 : Return TapState.output
                        Case Else : Return TapState.inactive
                    End Select
                End If
            Else
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T4 : Return TapState.output
                        Case Tap.T5 : Return TapState.output
                        Case Else : Return TapState.inactive
                    End Select
                End If
            End If
        ElseIf NumTaps = 3 Then
            ' With three taps, AC marks T1 to T3 active and adds T4 and T5 as outputs when the
            ' output type allows it.
            If CStr(RptInputType) <> "DC" Then
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T3 : Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T3 : Return TapState.active
                        Case Tap.T4 : Return TapState.output
                        Case Tap.T5 : Return TapState.output
                        Case Else : Return TapState.inactive
                    End Select
                End If
            Else
                ' DC with three taps marks T1, T2 and T4 active and skips T3, matching the DC slot
                ' layout in which T2 also fills the third slot group.
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T4 : Return TapState.active
                        Case Else : Return TapState.inactive 'No tap
                    End Select
                Else
                    ' DC with three taps and the "T4 Out, T5 12v" output type reports every tap
                    ' inactive.
                    Return TapState.inactive 'No tap
                End If
            End If
        ElseIf NumTaps = 4 Then
            ' Four taps: AC without the output type marks T1 to T4 active; AC with it reports
            ' every tap inactive.
            If CStr(RptInputType) <> "DC" Then
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T3 : Return TapState.active
                        Case Tap.T4 : Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Return TapState.inactive 'No tap
                End If
            Else
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                Else
                End If
                ' For DC with four taps both branches reach this line, so every tap is reported
                ' inactive whatever the output type.
                Return TapState.inactive 'No tap
            End If
        ElseIf NumTaps = 5 Then
            ' Five taps: only AC without the output type gives active taps, T1 to T5.
            If CStr(RptInputType) <> "DC" Then
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1 : Return TapState.active
                        Case Tap.T2 : Return TapState.active
                        Case Tap.T3 : Return TapState.active
                        Case Tap.T4 : Return TapState.active
                        Case Tap.T5 : Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Return TapState.inactive 'No tap
                End If
            Else
                If CStr(RptOutputType) <> "T4 Out, T5 12v" Then
                Else
                End If
                ' For DC with five taps, every tap is reported inactive whatever the output type.
                Return TapState.inactive 'No tap
            End If
        Else
            Return TapState.inactive
        End If  'End IF for Number of Taps
    End Function
    Public Overrides ReadOnly Property Taps() As Short
        Get
            ' The count comes from the highest group whose first demand slot is non-zero, so
            ' setting a tap's Demand to 0 removes it from the count; for example, _nvSpd12 = 0 and
            ' _nvSpd6 = 120 gives 4 on DC and 3 on AC.
            If ByteValueAt("_nvSpd12") <> 0 Then
                If ControlPowerSource = Ctl_Voltage.DC Then Return 5
                ' On AC, a non-zero _nvSpd12 and a non-zero _nvSpd6 both give 3.
                Return 3
            ElseIf ByteValueAt("_nvSpd6") <> 0 Then
                If ControlPowerSource = Ctl_Voltage.DC Then Return 4
                Return 3
            ElseIf ByteValueAt("_nvSpd4") <> 0 Then
                If ControlPowerSource = Ctl_Voltage.DC Then Return 3
                ' On AC a non-zero _nvSpd4 gives 2, the same as a non-zero _nvSpd2 alone.
                Return 2
            ElseIf ByteValueAt("_nvSpd2") <> 0 Then
                Return 2
            ElseIf ByteValueAt("_nvSpd1") <> 0 Then
                Return 1
            Else
                ' All demand slots from _nvSpd1 upward are zero; _nvSpd0 is not checked, so the T0
                ' demand never affects the count.
                Return 0
            End If
        End Get
    End Property
    '> 9 - User Memory
    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            ' The block is 262 bytes starting at &H2800, formed from the high byte &H28 and low
            ' byte &H00 below.
            Return 262
        End Get
    End Property
    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            ' The one pass-mark byte uses the same high offset byte as the main user-memory block.
            Return &H28
        End Get
    End Property
    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            '** new data offset value
            Return &H28
        End Get
    End Property
    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            '** new data offset value
            Return &H0
        End Get
    End Property
    '> 11 - Voltages
    Public Overrides Property ProgramExpectedVoltage(Optional ByVal ReInitialize As Boolean = True, Optional ByVal Path As String = "") As String
        Get
            ' The getter ignores both optional parameters and returns the stored label.
            Return m_PgmVolts
        End Get
        Set(ByVal Value As String)
            'Only if actual change, save the low speed limit, compare and re-initialize
            If Value <> m_PgmVolts Then
                ' The map is swapped only when moving to or from "460v"; for example "230v" to
                ' "120v" just updates m_PgmVolts, while "230v" to "460v" loads the X13HV map and
                ' "460v" to "230v" loads the X13 map again.
                If Value = "460v" Or m_PgmVolts = "460v" Then 'Include OLD value to RESET the defaults
                    ' The low-speed limit is saved before the defaults are reloaded and written
                    ' back after, so it survives the reload; reversing this order would leave the
                    ' map's default in _nvLospdLim.
                    Dim saveSpdLim As Byte = ByteValueAt("_nvLospdLim")
                    'Reset the defaults if necessary
                    Map = New MemoryMap(If(Value = "460v", ProductTypes.X13HV, ProductTypes.X13), Path)
                    ' With ReInitialize False the map changes but the memory bytes keep their
                    ' current values; only _nvLospdLim is written again.
                    If ReInitialize Then InitDefaults()             'Re-initialize the object if called for
                    ByteValueAt("_nvLospdLim") = saveSpdLim
                End If
                ' Stored only after any reload, so the old label is still in place while the map
                ' is being rebuilt.
                m_PgmVolts = Value
            End If
            ' Runs on every assignment, even when the value did not change.
            SetMotorVoltage()
        End Set
    End Property
    Public Overrides Function GetMotorInfo() As String
        ' Builds a fixed-width text table: labels are padded to 12 characters and each of the five
        ' tap columns to 10.
        Dim sbInfo As New Text.StringBuilder
        ' No operating-mode line is written when neither discrete nor PWM mode is set, such as in
        ' serial mode or no-run.
        If Discrete_Mode Then
            sbInfo.AppendLine("Op. Mode  : Discrete Speeds")
        ElseIf PWM_Mode Then
            sbInfo.AppendLine("Op. Mode  : Variable Speed")
        End If
        sbInfo.AppendLine("Input Type: " & RptInputType)
        sbInfo.AppendLine("Rotation  : " & RptDirOfRotation)
        sbInfo.AppendLine()
        sbInfo.Append("Tap #".PadRight(12))
        sbInfo.Append("1".PadRight(10))
        sbInfo.Append("2".PadRight(10))
        sbInfo.Append("3".PadRight(10))
        sbInfo.Append("4".PadRight(10))
        sbInfo.Append("5".PadRight(10))
        sbInfo.AppendLine()
        sbInfo.Append("Off Delay".PadRight(12))
        ' Only T1 to T5 appear; T0 is never shown, and each Rpt call runs TapActive again for its
        ' tap.
        sbInfo.Append(RptOffDelay(Tap.T1).PadRight(10))
        sbInfo.Append(RptOffDelay(Tap.T2).PadRight(10))
        sbInfo.Append(RptOffDelay(Tap.T3).PadRight(10))
        sbInfo.Append(RptOffDelay(Tap.T4).PadRight(10))
        sbInfo.Append(RptOffDelay(Tap.T5).PadRight(10))
        sbInfo.AppendLine()
        sbInfo.Append("On Delay".PadRight(12))
        sbInfo.Append(RptOnDelay(Tap.T1).PadRight(10))
        sbInfo.Append(RptOnDelay(Tap.T2).PadRight(10))
        sbInfo.Append(RptOnDelay(Tap.T3).PadRight(10))
        sbInfo.Append(RptOnDelay(Tap.T4).PadRight(10))
        sbInfo.Append(RptOnDelay(Tap.T5).PadRight(10))
        sbInfo.AppendLine()
        ' RptTorque is used here without any other code in this class calling it.
        sbInfo.Append("Torque".PadRight(12))
        sbInfo.Append(RptTorque(Tap.T1).PadRight(10))
        sbInfo.Append(RptTorque(Tap.T2).PadRight(10))
        sbInfo.Append(RptTorque(Tap.T3).PadRight(10))
        sbInfo.Append(RptTorque(Tap.T4).PadRight(10))
        sbInfo.Append(RptTorque(Tap.T5).PadRight(10))
        sbInfo.AppendLine()
        sbInfo.Append("Torque(%)".PadRight(12))
        sbInfo.Append(RptPctFullOutput(Tap.T1).PadRight(10))
        sbInfo.Append(RptPctFullOutput(Tap.T2).PadRight(10))
        sbInfo.Append(RptPctFullOutput(Tap.T3).PadRight(10))
        sbInfo.Append(RptPctFullOutput(Tap.T4).PadRight(10))
        sbInfo.Append(RptPctFullOutput(Tap.T5).PadRight(10))
        sbInfo.AppendLine()
        Return sbInfo.ToString
    End Function
    '> Common Methods Used by Multiple Software systems
    Private Sub InitDefaults()
        'Copy the default values into the Memory Array
        'The Defaults should be loaded into the DataView, EETable object before this Methods is called
        With Map.EETable
            ' Any exception in the loop is wrapped in a UserMemoryException; rows handled before
            ' the failing row have already been written and are not rolled back.
            Try
                For irow As Integer = 0 To .Rows.Count - 1
                    Dim rowMemVar As DataRow = .Rows(irow)
                    ' Offset_Dec is parsed as UInt16, so a negative or non-numeric offset aborts
                    ' the whole load.
                    Dim var_Offset_Dec As UInt16 = UInt16.Parse(CStr(rowMemVar.Item("Offset_Dec")))
                    Dim val_dflt As String
                    If Not rowMemVar.IsNull("Parameter_Default") Then
                        val_dflt = CStr(rowMemVar.Item("Parameter_Default"))
                    Else
                        val_dflt = ""
                    End If
                    ' Rows with a null Parameter_Size are skipped, so those offsets keep the zero
                    ' written by the constructor or whatever value was there before a reload.
                    If Not rowMemVar.IsNull("Parameter_Size") Then
                        ' DirectCast requires the size column to hold a String; any other type
                        ' raises an invalid-cast exception, which the Catch wraps.
                        Select Case DirectCast(rowMemVar.Item("Parameter_Size"), String)
                            Case "B"
                                ' "B" parses a Short and keeps the low byte, so a default of "300"
                                ' is stored as 300 And &HFF = 44, and values beyond the Short
                                ' range abort the load.
                                ByteValueAt(var_Offset_Dec) = CByte(Short.Parse(val_dflt) And &HFF)
                            Case "W"
                                ' "W" keeps the low 16 bits of an Integer default.
                                WordValueAt(var_Offset_Dec) = Integer.Parse(val_dflt) And &HFFFF
                            Case "L"
                                ' "L" stores the parsed Long without masking.
                                LongWordValueAt(var_Offset_Dec) = Long.Parse(val_dflt)
                            Case "U"
                                ' "U" and every unrecognised size code are treated as a single
                                ' byte parsed as an Integer, so their default can exceed the Short
                                ' range that "B" allows.
                                ByteValueAt(var_Offset_Dec) = CByte(Integer.Parse(val_dflt) And &HFF)
                            Case Else
                                ByteValueAt(var_Offset_Dec) = CByte(Integer.Parse(val_dflt) And &HFF)
                        End Select
                    End If
                Next irow
            Catch ex As Exception
                Throw New UserMemoryException("Unable to initialize User Memory from Defaults.", ex)
            End Try
        End With
        ' Cleared after every default load, including reloads from ProgramExpectedVoltage.
        m_firmware = ""
    End Sub
    Public Property MaxOffDelay() As Short
        Get
            ' _nvDelMax is both the multiplier and the band selector in RptOnDelay and
            ' RptOffDelay.
            Return Convert.ToInt16(ByteValueAt("_nvDelMax"))
        End Get
        Set(ByVal Value As Short)
            ' Masking with &HFF keeps Convert.ToByte in range: 300 is stored as 44, and -1 as 255.
            ByteValueAt("_nvDelMax") = Convert.ToByte(Value And &HFF)
        End Set
    End Property
    ''' <summary>
    ''' The on delay is bits 1 to 3 of each _nvDelFlg byte, which gives the 0 to 7 range used to
    ''' index arrOnDelayScale.
    ''' </summary>
    Public Overloads Property OnDelay(ByVal tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    ' For &H3B, shifting right by one gives &H1D and the mask &H7 leaves 5.
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg0")) >> 1) And &H7)
                Case Tap.T1
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg1")) >> 1) And &H7)
                Case Tap.T2
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg2")) >> 1) And &H7)
                Case Tap.T3
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg4")) >> 1) And &H7)
                Case Tap.T4
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg6")) >> 1) And &H7)
                Case Tap.T5
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg12")) >> 1) And &H7)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Values above 7 would spill into the off-delay nibble, so they are rejected before
            ' any write.
            If Value < 0 Or Value > 7 Then Throw New UserMemoryException("OffDelay value out of range.")
            ' A value of at most 7 shifted left by one gives at most 14, landing in bits 1 to 3.
            Dim s As Byte = CByte(Value << 1)
            Select Case tapNo
                Case Tap.T1
                    ' Mask &HF1 keeps bit 0 and the off-delay bits 4 to 7: old &H31 with value 5
                    ' becomes &H31 Or &H0A = &H3B.
                    ByteValueAt("_nvDelFlg1") = CByte(s Or (ByteValueAt("_nvDelFlg1") And &HF1))
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = CByte(s Or (ByteValueAt("_nvDelFlg2") And &HF1))
                    ByteValueAt("_nvDelFlg3") = CByte(s Or (ByteValueAt("_nvDelFlg3") And &HF1))
                    ' Same DC and AC slot grouping as Demand, Rotation and the slew rates.
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = CByte(s Or (ByteValueAt("_nvDelFlg4") And &HF1))
                        ByteValueAt("_nvDelFlg5") = CByte(s Or (ByteValueAt("_nvDelFlg5") And &HF1))
                    End If
                Case Tap.T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = CByte(s Or (ByteValueAt("_nvDelFlg4") And &HF1))
                        ByteValueAt("_nvDelFlg5") = CByte(s Or (ByteValueAt("_nvDelFlg5") And &HF1))
                    End If
                ' On DC, T4 covers _nvDelFlg6 through _nvDelFlg17.
                Case Tap.T4 'Treat Taps 4-2 the same for DC
                    ByteValueAt("_nvDelFlg6") = CByte(s Or (ByteValueAt("_nvDelFlg6") And &HF1))
                    ByteValueAt("_nvDelFlg7") = CByte(s Or (ByteValueAt("_nvDelFlg7") And &HF1))
                    ByteValueAt("_nvDelFlg8") = CByte(s Or (ByteValueAt("_nvDelFlg8") And &HF1))
                    ByteValueAt("_nvDelFlg9") = CByte(s Or (ByteValueAt("_nvDelFlg9") And &HF1))
                    ByteValueAt("_nvDelFlg10") = CByte(s Or (ByteValueAt("_nvDelFlg10") And &HF1))
                    ByteValueAt("_nvDelFlg11") = CByte(s Or (ByteValueAt("_nvDelFlg11") And &HF1))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = CByte(s Or (ByteValueAt("_nvDelFlg12") And &HF1))
                        ByteValueAt("_nvDelFlg13") = CByte(s Or (ByteValueAt("_nvDelFlg13") And &HF1))
                        ByteValueAt("_nvDelFlg14") = CByte(s Or (ByteValueAt("_nvDelFlg14") And &HF1))
                        ByteValueAt("_nvDelFlg15") = CByte(s Or (ByteValueAt("_nvDelFlg15") And &HF1))
                        ByteValueAt("_nvDelFlg16") = CByte(s Or (ByteValueAt("_nvDelFlg16") And &HF1))
                        ByteValueAt("_nvDelFlg17") = CByte(s Or (ByteValueAt("_nvDelFlg17") And &HF1))
                    End If
                ' AC only; on DC the T5 slots are written through T4.
                Case Tap.T5
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = CByte(s Or (ByteValueAt("_nvDelFlg12") And &HF1))
                        ByteValueAt("_nvDelFlg13") = CByte(s Or (ByteValueAt("_nvDelFlg13") And &HF1))
                        ByteValueAt("_nvDelFlg14") = CByte(s Or (ByteValueAt("_nvDelFlg14") And &HF1))
                        ByteValueAt("_nvDelFlg15") = CByte(s Or (ByteValueAt("_nvDelFlg15") And &HF1))
                        ByteValueAt("_nvDelFlg16") = CByte(s Or (ByteValueAt("_nvDelFlg16") And &HF1))
                        ByteValueAt("_nvDelFlg17") = CByte(s Or (ByteValueAt("_nvDelFlg17") And &HF1))
                    End If
            End Select
        End Set
    End Property
    Public ReadOnly Property On_Delay_Allowed() As Boolean
        Get
            ' On delay is allowed only when the top bit of _nvFeatureSet is set; for example &H80
            ' or &HC3 gives True and &H7F gives False.
            Return (ByteValueAt("_nvFeatureSet") And &H80) = &H80
        End Get
    End Property
    ''' <summary>
    ''' The off delay is the high nibble of each _nvDelFlg byte, which gives the 0 to 15 range used
    ''' to index arrOffDelayScale.
    ''' </summary>
    Public Overloads Property OffDelay(ByVal tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    ' For &HCB, shifting right by four and masking with &HF leaves 12.
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg0")) >> 4) And &HF)
                Case Tap.T1
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg1")) >> 4) And &HF)
                Case Tap.T2
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg2")) >> 4) And &HF)
                Case Tap.T3
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg4")) >> 4) And &HF)
                Case Tap.T4
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg6")) >> 4) And &HF)
                Case Tap.T5
                    Return CShort((Convert.ToInt16(ByteValueAt("_nvDelFlg12")) >> 4) And &HF)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Codes 0 to 15 fill the whole high nibble.
            If Value < 0 Or Value > 15 Then Throw New UserMemoryException("OffDelay value out of range.")
            ' A code of at most 15 shifted left by four gives at most &HF0, so CByte cannot
            ' overflow.
            Dim s As Byte = CByte(Value << 4)
            Select Case tapNo
                Case Tap.T1
                    ' Mask &HF keeps the on-delay bits and bit 0: old &H3B with code 12 becomes
                    ' &H0B Or &HC0 = &HCB.
                    ByteValueAt("_nvDelFlg1") = CByte(s Or (ByteValueAt("_nvDelFlg1") And &HF))
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = CByte(s Or (ByteValueAt("_nvDelFlg2") And &HF))
                    ByteValueAt("_nvDelFlg3") = CByte(s Or (ByteValueAt("_nvDelFlg3") And &HF))
                    ' DC motors also give T2 the third group of slots, as the other per-tap
                    ' setters do.
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = CByte(s Or (ByteValueAt("_nvDelFlg4") And &HF))
                        ByteValueAt("_nvDelFlg5") = CByte(s Or (ByteValueAt("_nvDelFlg5") And &HF))
                    End If
                Case Tap.T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = CByte(s Or (ByteValueAt("_nvDelFlg4") And &HF))
                        ByteValueAt("_nvDelFlg5") = CByte(s Or (ByteValueAt("_nvDelFlg5") And &HF))
                    End If
                ' On DC, T4 covers both its own six slots and the six slots that T5 owns on AC.
                Case Tap.T4 'All Taps are the Same for DC
                    ByteValueAt("_nvDelFlg6") = CByte(s Or (ByteValueAt("_nvDelFlg6") And &HF))
                    ByteValueAt("_nvDelFlg7") = CByte(s Or (ByteValueAt("_nvDelFlg7") And &HF))
                    ByteValueAt("_nvDelFlg8") = CByte(s Or (ByteValueAt("_nvDelFlg8") And &HF))
                    ByteValueAt("_nvDelFlg9") = CByte(s Or (ByteValueAt("_nvDelFlg9") And &HF))
                    ByteValueAt("_nvDelFlg10") = CByte(s Or (ByteValueAt("_nvDelFlg10") And &HF))
                    ByteValueAt("_nvDelFlg11") = CByte(s Or (ByteValueAt("_nvDelFlg11") And &HF))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = CByte(s Or (ByteValueAt("_nvDelFlg12") And &HF))
                        ByteValueAt("_nvDelFlg13") = CByte(s Or (ByteValueAt("_nvDelFlg13") And &HF))
                        ByteValueAt("_nvDelFlg14") = CByte(s Or (ByteValueAt("_nvDelFlg14") And &HF))
                        ByteValueAt("_nvDelFlg15") = CByte(s Or (ByteValueAt("_nvDelFlg15") And &HF))
                        ByteValueAt("_nvDelFlg16") = CByte(s Or (ByteValueAt("_nvDelFlg16") And &HF))
                        ByteValueAt("_nvDelFlg17") = CByte(s Or (ByteValueAt("_nvDelFlg17") And &HF))
                    End If
                Case Tap.T5
                    ' AC only; on DC, T4 has already written these slots.
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = CByte(s Or (ByteValueAt("_nvDelFlg12") And &HF))
                        ByteValueAt("_nvDelFlg13") = CByte(s Or (ByteValueAt("_nvDelFlg13") And &HF))
                        ByteValueAt("_nvDelFlg14") = CByte(s Or (ByteValueAt("_nvDelFlg14") And &HF))
                        ByteValueAt("_nvDelFlg15") = CByte(s Or (ByteValueAt("_nvDelFlg15") And &HF))
                        ByteValueAt("_nvDelFlg16") = CByte(s Or (ByteValueAt("_nvDelFlg16") And &HF))
                        ByteValueAt("_nvDelFlg17") = CByte(s Or (ByteValueAt("_nvDelFlg17") And &HF))
                    End If
            End Select
        End Set
    End Property
    Public Property LowSpeedLimitFlag() As Boolean
        Get
            ' Int truncates the constant to 34, so the flag reads True only when the byte is
            ' exactly 34; 51 and every other value read as False.
            If ByteValueAt("_nvLospdLim") = Int(34.30799220272905) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Setting True stores 34, the value the getter tests for.
                ByteValueAt("_nvLospdLim") = Int(34.30799220272905)
            Else
                ' Setting False stores 51, the truncated second constant.
                ByteValueAt("_nvLospdLim") = Int(51.461988304093566)
            End If
        End Set
    End Property
    Public ReadOnly Property RptDirOfRotation() As String
        Get
            'Determine the Direction of Rotation after getting from User Memory
            Select Case Rotation(Tap.T1)
                Case Rotation_Direction.CW
                    Return "CW"
                Case Rotation_Direction.CCW
                    Return "CCW"
                Case Else
                    ' Any direction other than CW or CCW gives Nothing instead of an empty string.
                    Return Nothing

            End Select
        End Get
    End Property
    Public Overloads ReadOnly Property RptOnDelay(ByVal tapNo As Tap) As String
        Get
            ' Only active taps get a time; output taps T4 and T5 get "Output" and "+12v", and
            ' every other tap gets an empty string.
            If TapActive(tapNo) = TapState.active Then
                Dim onDelayInMinutes As Double = 0.0
                ' Onset delay time in minutes = _nvDelay[i] * _nvDelayMax/256/8*60
                onDelayInMinutes = Convert.ToDouble(arrOnDelayScale(Me.OnDelay(tapNo))) * Me.MaxOffDelay * 60.0 / 256.0 / 8.0   'changed '/256 to '/256/8 per TechDoc
                ' MaxOffDelay picks one of four banding tables (205 and up, 50 and up, 29 and up,
                ' below 29); each band maps the computed minutes to a fixed label, so the report
                ' shows a nearby label rather than the exact time.
                If Me.MaxOffDelay >= 205 Then
                    If onDelayInMinutes > 150.0 Then
                        Return "200"
                    ElseIf onDelayInMinutes > 100.0 Then
                        Return "120"
                    ElseIf onDelayInMinutes > 75.0 Then
                        Return "90"
                    ElseIf onDelayInMinutes > 50.0 Then
                        Return "60"
                    ElseIf onDelayInMinutes > 35.0 Then
                        Return "45"
                    ElseIf onDelayInMinutes > 10.0 Then
                        Return "30"
                    Else
                        Return "0"
                    End If
                ElseIf Me.MaxOffDelay >= 50 Then
                    ' In this band the 52.73-minute example is above 50.0 and is shown as "60";
                    ' every test is strictly greater, so exactly 50.0 would fall through to "45".
                    If onDelayInMinutes > 100.0 Then
                        Return "120"
                    ElseIf onDelayInMinutes > 75.0 Then
                        Return "90"
                    ElseIf onDelayInMinutes > 50.0 Then
                        Return "60"
                    ElseIf onDelayInMinutes > 35.0 Then
                        Return "45"
                    ElseIf onDelayInMinutes > 20.0 Then
                        Return "30"
                    ElseIf onDelayInMinutes > 5.0 Then
                        Return "13"
                    Else
                        Return "0"
                    End If
                ElseIf Me.MaxOffDelay >= 29 Then
                    ' The limits in this band are checked from the top down, so the first limit
                    ' the value exceeds decides the label.
                    If onDelayInMinutes > 60.0 Then
                        Return "60"
                    ElseIf onDelayInMinutes > 45.0 Then
                        Return "52"
                    ElseIf onDelayInMinutes > 38.0 Then
                        Return "40"
                    ElseIf onDelayInMinutes > 20.0 Then
                        Return "25"
                    ElseIf onDelayInMinutes > 13.0 Then
                        Return "16"
                    ElseIf onDelayInMinutes > 5.0 Then
                        Return "8"
                    Else
                        Return "0"
                    End If
                Else
                    ' In the lowest band any value of 2.0 minutes or less, including a zero code,
                    ' is shown as "0".
                    If onDelayInMinutes > 26.0 Then
                        Return "27"
                    ElseIf onDelayInMinutes > 21.0 Then
                        Return "23"
                    ElseIf onDelayInMinutes > 13.0 Then
                        Return "15"
                    ElseIf onDelayInMinutes > 5.0 Then
                        Return "7"
                    ElseIf onDelayInMinutes > 2.0 Then
                        Return "3"
                    Else
                        Return "0"
                    End If
                End If
            Else    'Else if tap state is not INACTIVE, THEN a discrete Output tap
                ' TapActive is evaluated a second time here, so the state must not change between
                ' the two calls for the branches to stay consistent.
                If TapActive(tapNo) = TapState.output Then
                    If tapNo = Tap.T4 Then
                        Return "Output"
                    ElseIf tapNo = Tap.T5 Then
                        Return "+12v"
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            End If
        End Get
    End Property
    Public Overloads ReadOnly Property RptOffDelay(ByVal tapNo As Tap) As String
        Get
            ' Built the same way as RptOnDelay, with the 16-entry off-delay table and the
            ' high-nibble code.
            If TapActive(tapNo) = TapState.active Then
                Dim offDelayInMinutes As Double = 0.0
                ' Onset delay time in minutes = _nvDelay[i] * nvOffDelayMax/256/8*60
                offDelayInMinutes = Convert.ToDouble(arrOffDelayScale(Me.OffDelay(tapNo))) * Me.MaxOffDelay * 60.0 / 256.0 / 8.0        'changed off/256 to off/256/8 per TechDoc
                If Me.MaxOffDelay >= 205 Then
                    If offDelayInMinutes > 150.0 Then
                        Return "200"
                    ElseIf offDelayInMinutes > 100.0 Then
                        Return "120"
                    ElseIf offDelayInMinutes > 75.0 Then
                        Return "90"
                    ElseIf offDelayInMinutes > 50.0 Then
                        Return "60"
                    ElseIf offDelayInMinutes > 35.0 Then
                        Return "45"
                    ElseIf offDelayInMinutes > 10.0 Then
                        Return "30"
                    Else
                        Return "0"
                    End If
                ElseIf Me.MaxOffDelay >= 50 Then
                    ' In this band the 35.16-minute example is just above 35.0 and is shown as
                    ' "45".
                    If offDelayInMinutes > 100.0 Then
                        Return "120"
                    ElseIf offDelayInMinutes > 75.0 Then
                        Return "90"
                    ElseIf offDelayInMinutes > 50.0 Then
                        Return "60"
                    ElseIf offDelayInMinutes > 35.0 Then
                        Return "45"
                    ElseIf offDelayInMinutes > 20.0 Then
                        Return "30"
                    ElseIf offDelayInMinutes > 5.0 Then
                        Return "13"
                    Else
                        Return "0"
                    End If
                ElseIf Me.MaxOffDelay >= 29 Then
                    ' Limits in this band top out at "60", so any time above 60 minutes is shown
                    ' as 60.
                    If offDelayInMinutes > 60.0 Then
                        Return "60"
                    ElseIf offDelayInMinutes > 45.0 Then
                        Return "52"
                    ElseIf offDelayInMinutes > 38.0 Then
                        Return "40"
                    ElseIf offDelayInMinutes > 20.0 Then
                        Return "25"
                    ElseIf offDelayInMinutes > 13.0 Then
                        Return "16"
                    ElseIf offDelayInMinutes > 5.0 Then
                        Return "8"
                    Else
                        Return "0"
                    End If
                Else
                    ' The lowest band caps the label at "27" for anything above 26 minutes.
                    If offDelayInMinutes > 26.0 Then
                        Return "27"
                    ElseIf offDelayInMinutes > 21.0 Then
                        Return "23"
                    ElseIf offDelayInMinutes > 13.0 Then
                        Return "15"
                    ElseIf offDelayInMinutes > 5.0 Then
                        Return "7"
                    ElseIf offDelayInMinutes > 2.0 Then
                        Return "3"
                    Else
                        Return "0"
                    End If
                End If
            Else    'Else if tap state is not INACTIVE, THEN a discrete Output tap
                ' Non-active taps get the same "Output", "+12v" or empty text as in RptOnDelay.
                If TapActive(tapNo) = TapState.output Then
                    If tapNo = Tap.T4 Then
                        Return "Output"
                    ElseIf tapNo = Tap.T5 Then
                        Return "+12v"
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            End If
        End Get
    End Property
    Public Overloads ReadOnly Property RptPctFullOutput(ByVal tapNo As Tap) As String
        Get
            ' A zero demand gives an empty string even for an active tap, since Taps also treats
            ' zero demand as an unused tap.
            If TapActive(tapNo) = TapState.active Then
                If Convert.ToSingle(Demand(tapNo)) <> 0 Then
                    ' Demand is shown as a share of the byte maximum 255 with two decimals; for
                    ' example 128 gives 50.196, shown as "50.20".
                    Return Format(Demand(tapNo) / 255.0 * 100.0, "0.00")
                Else
                    Return ""
                End If
            Else    'Else if tap state is not INACTIVE, THEN a discrete Output tap
                ' Output taps reuse the "Output" and "+12v" labels so the report columns line up
                ' with the delay rows.
                If TapActive(tapNo) = TapState.output Then
                    If tapNo = Tap.T4 Then
                        Return "Output"
                    ElseIf tapNo = Tap.T5 Then
                        Return "+12v"
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            End If
        End Get
    End Property
    Private Function GetOutputMode() As UserMemory.Output_Mode
        ' Either of the two low bits of _nvFlg3 counts as on: &H01, &H02 and &H03 all give
        ' Output_ON.
        If (ByteValueAt("_nvFlg3") And &H3) = 0 Then
            Return Output_Mode.Output_OFF
        Else
            Return Output_Mode.Output_ON
        End If
    End Function
    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        Select Case mode
            Case Output_Mode.Output_ON
                ' Turning output on sets both low bits together, and turning it off clears both
                ' with &HFC; any other mode value leaves the byte unchanged.
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H3
            Case Output_Mode.Output_OFF
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") And &HFC
        End Select
    End Sub
End Class
