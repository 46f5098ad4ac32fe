Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml
Imports ECM_Toolbox_Exception_Lib

''' <summary>
''' A motor's user (primary) memory image: the bytes read from or written to the motor's data
''' flash, reached by address or by the parameter names of the product's memory map. Each product
''' type derives its own class, which loads its map, fills the defaults and names the fields.
''' </summary>
Public MustInherit Class UserMemory

#Region "Enumerations"

    ''' <summary>
    ''' Motor product types. The numbers are the product codes the motors report (16 bits, read by
    ''' DetermineMPT) and that application files store; the MPT_0nn names are those codes by number.
    ''' </summary>
    Public Enum ProductTypes As Integer
        NONE = -1
        MPT_000 = 0
        MPT_001 = 1
        MPT_002 = 2
        MPT_004 = 4
        MPT_005 = 5
        MPT_007 = 7
        MPT_008 = 8
        MPT_009 = 9
        MPT_010 = 10
        MPT_011 = 11
        MPT_012 = 12
        MPT_013 = 13
        MPT_014 = 14
        MPT_015 = 15
        MPT_016 = 16
        MPT_017 = 17
        MPT_018 = 18
        MPT_019 = 19
        MPT_020 = 20
        MPT_021 = 21
        MPT_022 = 22
        MPT_023 = 23
        MPT_024 = 24
        MPT_026 = 26
        MPT_027 = 27
        MPT_028 = 28
        MPT_029 = 29
        ''' <summary>The exterior 142R uses the map named for product code 10.</summary>
        ECM_142R = 10
        ENDURA = 19
        ENDURA_PRO = 20
        DEC_Star_DSI = 21
        ''' <summary>Application files store X13 as product code 26.</summary>
        X13 = 26
        ''' <summary>A motor that reports no product code is read as an X13.</summary>
        Legacy = 26
        MPT_28 = 28
        MPT_29 = 29
        MPT_32 = 32
        MPT_35 = 35
        ILLEGAL_TYPE = 99
        NA = 100
        P = 101
        ECM_1_0 = 102
        ECM_2_0 = 103
        ECM_2_3 = 104
        ECM_2_5 = 105
        ECM_3_0 = 106
        ECM_5_0 = 107
        ECM_3_52_PSC = 108
        ECM_42fr = 109
        ECM_59 = 110
        ECM_CR59_ICE = 111
        ECM_CR59_Lorrovex = 112
        ECM_CR142_ICE = 113
        ECM_CR142_Lorrovex = 114
        ECM_WD = 115
        ECM_SMA = 116
        ECMPump = 117
        X13HV = 118
        X3_1 = 119
        SAMM = 120
        LEAPFROG = 121
        EnduraM_CR59 = 122
        DEC_Star = 123
        SYMAX_I56 = 124
        EON_C = 125
        EVERGREEN_IM = 126
        OUTDOOR_142 = 127
        LUMENA = 128
        MKV = 129
        CTDF101 = 130
        DRF101 = 131
        ZALVOLOR_ECM = 132
        ZALVOLOR_ECM_DFW_V2 = 133
        SpaPack = 134
        TechSpa = 135
        TM4 = 136
        ClimateTalkX13 = 137
        IonGCM = 138
        IonGCMPlus = 139
        SuperBee = 140
        SuperBeeEPA = 141
        KilbyBlueBee = 142
        KilbyBlueBeeEPA = 143
        GnatBee = 144
        SillBee = 145
        HoneyBee = 146
        BumbleBee = 147
        CarpenterBee = 148
        Braranex_Fan_Coil = 149
        Braranex_Fan_Coil_3P0 = 150
        Talvato_Denki_Fan_Coil = 151
        Talvato_Denki_Fan_Coil_3P0 = 152
        ''' <summary>B/T motors: the cable test forces the SAM 3-pin mode for them (007 TestCableConnections).</summary>
        BT = 153
    End Enum

    ''' <summary>
    ''' Memory map layout numbers, as the motor's boot loader and protocol version requests report
    ''' them and as the byte stream header carries them.
    ''' </summary>
    Public Enum MemoryMapTypes As Integer
        BIT_20 = 0
        ECM1 = 1
        ECM2 = 2
        MemoryMapType_59 = 2
        ECM2_5 = 3
        ptDECStarDSI = 5
    End Enum

    ''' <summary>
    ''' Taps T0 to T8, then TA to TD (9 to 12).
    ''' </summary>
    Public Enum Tap As Integer
        T0 = 0
        T1 = 1
        T2 = 2
        T3 = 3
        T4 = 4
        T5 = 5
        T6 = 6
        T7 = 7
        T8 = 8
        TA = 9
        TB = 10
        TC = 11
        TD = 12
    End Enum

    ''' <summary>
    ''' Same codes as SecondaryUserMemory.HP, which the control type byte holds: the base size, plus
    ''' 16 for Special and 64 for ExtraSpecial.
    ''' </summary>
    Public Enum HP As Integer
        OneFifth = 1
        OneFifthSpecial = 17
        OneQuarter = 2
        OneQuarterSpecial = 18
        OneThird = 3
        OneThirdSpecial = 19
        OneThirdExtraSpecial = 67
        OneHalf = 4
        OneHalfSpecial = 20
        ThreeQuarter = 5
        ThreeQuarterSpecial = 21
        ThreeQuarterExtraSpecial = 69
        One = 6
        OneSpecial = 22
        OneExtraSpecial = 70
        OnePointEight = 7
        OneTwentieth = 37
        OneFifteenth = 38
        OneTenth = 39
        OneSixth = 40
        OneEighth = 41
        OneEighthSpecial = 105
        ThreePointSeven = 15
    End Enum

    Public Enum RegulationMode As Integer
        TORQUE = 0
        CFM = 1
        SPEED = 2
        POSITION = 3
    End Enum

    ''' <summary>
    ''' The models' GetOpMode functions cast these numbers: PWM 0, TSTAT 1, SERIAL 2, AUTOSWITCH 3,
    ''' PWM_5P0 4 and 5 for no mode.
    ''' </summary>
    Public Enum OperatingMode As Integer
        PWM = 0
        TSTAT = 1
        SERIAL = 2
        AUTOSWITCH = 3
        PWM_5P0 = 4
        NORUN = 5
        PWM_3P0 = 6
        PWM_0_10V = 7
        PWM_4_20mA = 8
        AUTOSWITCH_PWM_DSI = 9
    End Enum

    ''' <summary>
    ''' The digit is the number of 8K steps per second; S0 takes 0.5.
    ''' </summary>
    Public Enum Slew_Rate As Integer
        S0 = 0
        S1 = 1
        S2 = 2
        S3 = 3
        S4 = 4
        S5 = 5
        S6 = 6
        S7 = 7
        S8 = 8
        S9 = 9
        S10 = 10
        S11 = 11
        S12 = 12
        S13 = 13
        S14 = 14
        S15 = 15
    End Enum

    Public Enum Output_Mode As Integer
        Output_OFF = 0
        Output_ON = 1
        Output_Tach = 2
        Output_Blink = 3
        Output_Blink_Special = 4
        Output_Hall = 5
        Output_AdjustMode = 6
        Output_Limit_Over_Speed = 7
        Output_Limit_Under_Speed = 8
        Output_Limit_Over_Under_Speed = 9
    End Enum

    Public Enum Speed_Range As Integer
        Low = 0
        High = 1
    End Enum

    Public Enum PWM_Frequency_Range As Integer
        Low = 0
        High = 1
    End Enum

    Public Enum UnitsType As Integer
        Percent = 0
        English = 1
        Metric = 2
    End Enum

    Public Enum Rotation_Direction As Integer
        CW = 0
        CCW = 1
        Forward = 2
    End Enum

    Public Enum TapState As Integer
        active = 0
        inactive = 1
        output = 2
    End Enum

    Public Enum Ctl_Voltage_Level As Integer
        Low = 0
        High = 1
        Both = 2
    End Enum

    Public Enum Ctl_Voltage As Integer
        AC = 0
        DC = 1
    End Enum

    Public Enum ConstantLetter As Integer
        A0 = 0
        A1 = 1
        A2 = 2
        A3 = 3
        A4 = 4
        A5 = 5
        A6 = 6
    End Enum

    Public Enum FeedbackConstantLetter As Integer
        Kp = 0
        Ki = 1
        Kd = 2
    End Enum

    Public Enum PWMDemandLevel As Integer
        Min = 0
        Max = 1
    End Enum

    Public Enum Timeout_Mode As Integer
        Timeout_OFF = 0
        Timeout_ON = 1
    End Enum

    Public Enum Function_Mode As Integer
        Cool = 0
        Heat = 1
    End Enum

    Public Enum Demand_Mode As Integer
        Min_AltK2SpdLo = 0
        Max_AltKEm = 1
        Cool = 2
        Heat_Pump = 3
        Back_Up = 4
    End Enum

    Public Enum Demand_Adjust_Factor As Integer
        Variable_Speed = 0
        Fan_Only = 1
        Humidity_Normal = 2
        Humidity_High = 3
        Heat_Pump = 4
        Back_Up_Heat = 5
    End Enum

    Public Enum Demand_Level As Integer
        Min = 0
        Max = 1
    End Enum

    Public Enum Test_Mode As Integer
        Un_Used = 0
        Freeze = 1
        Force_Blink = 2
        Torque_70pct = 3
    End Enum

    Public Enum Multiplier_K_Zone As Integer
        Cool = 0
        Heat = 1
        Heat_Pump = 2
        Emergency = 3
    End Enum

    Public Enum Multiplier_K_Factor As Integer
        Fan = 0
        De_Hum = 1
        Two_Spd_Hi = 2
        Two_Spd_Lo = 3
        Comb = 4
        Emergency = 5
    End Enum

    Public Enum Line_Master_Mode As Integer
        Master = 0
        Non_Master = 1
    End Enum

    Public Enum Field_Select_Tap As Integer
        ICM1 = 0
        ICM2 = 1
    End Enum

    Public Enum Alternate_W_Mode As Integer
        Normal = 0
        HP_Cool_Delay = 1
        Back = 2
    End Enum

    ''' <summary>
    ''' Line voltage of the motor, bits 7-6 of _nvMflg0.
    ''' </summary>
    Public Enum MotorVoltageType As Integer
        V115 = 0
        V230 = 1
        V277 = 2
        V460 = 3
    End Enum

    Public Enum TapLimit As Integer
        Lower = 0
        Upper = 1
    End Enum

    ''' <summary>
    ''' Bit positions of the pass marks byte.
    ''' </summary>
    Public Enum PassMarks As Integer
        Burnin = 0
        FinalCommTestInitial = 1
        FinalCommTestHipot = 2
        ProdMtrTestInitial = 3
        ProdMtrTestPostBI = 4
        CustomerTestInitial = 5
        CustomerTestPostBurnin = 6
        CustomerTestPostFinal = 7
    End Enum

#End Region

#Region "Constants"

    ''' <summary>
    ''' Size of the image array. The largest product image is 438 bytes.
    ''' </summary>
    Protected Const szEE As Integer = 512
    Public Const AF_FACTOR_CUBIC_METER_PER_HOUR As Double = 1.699
    Public Const AF_FACTOR_NEWTON_METERS As Double = 11.801
    Public Const mNm_to_OzIn_Factor As Double = 7.062
    Protected Const Cool As String = "Cool"
    Protected Const Heat As String = "Heat"
    Protected Const Delay As String = "Delay"
    ''' <summary>
    ''' Demand floor step: each count of the floor nibble is 1/32 of full scale.
    ''' </summary>
    Protected Const DemandFloorFactor As Single = 1.0F / 32.0F
    ''' <summary>
    ''' A K constant in [2^-12, 2^-11) is rounded to a Half in steps of 2^-Ks (exponent -12 less
    ''' the 10 fraction bits).
    ''' </summary>
    Protected Const Ks As Integer = 22

#End Region

#Region "Fields"

    Protected m_vEE(szEE - 1) As Byte
    Protected Map As MemoryMap
    ''' <summary>
    ''' Stays False until the subclass constructor has written the defaults and assigned GUID_ee;
    ''' afterwards a changed byte (or a replaced profile collection) stamps a new GUID.
    ''' </summary>
    Protected blnAllowGUIDUpdate As Boolean = False
    Protected m_firmware As String = ""
    Protected m_PgmVolts As String = "any"
    Protected m_secondaryUserMemory As SecondaryUserMemory
    Protected m_profiles As ProfileCollection
    Protected m_archiveInfo As ECM_Archive_Info
    Protected _spdShift As Short = 2
    Protected _spdScale As Short = 3
    Protected arrOnDelayScale() As Byte
    Protected arrOffDelayScale() As Byte

    Private m_GUID As Guid = Guid.Empty
    Private m_MemoryMapType As Integer
    Private m_ProgramExpectedInputVoltage As Ctl_Voltage_Level = Ctl_Voltage_Level.Both
    Private m_Label As New LabelInfo
    Private m_LabelDistributor As New LabelInfo(True)
    Private m_LabelReplacement As New LabelInfo
    Private ReadOnly m_Bounds As New Dictionary(Of String, Double())

#End Region

    ''' <summary>
    ''' The subclass constructor clears the image, loads its map and writes the defaults. Path is
    ''' the folder of the map files ("" for the program folder).
    ''' </summary>
    Protected Sub New(ByVal Path As String)
    End Sub

#Region "Abstract members"

    Public MustOverride ReadOnly Property MotorProductType() As ProductTypes
    Public MustOverride Property Demand(ByVal tapNo As Tap) As Short
    Public MustOverride Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
    Public MustOverride Property OpMode() As OperatingMode
    Public MustOverride Property OutputState() As Output_Mode
    Public MustOverride Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState
    Public MustOverride Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
    Public MustOverride ReadOnly Property Taps() As Short
    Public MustOverride ReadOnly Property RptHorsepower() As String
    Public MustOverride Property Constant_CFM_Mode() As Boolean
    Public MustOverride Property Constant_Speed_Mode() As Boolean
    Public MustOverride ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property UserMemoryStartingOffsetLow() As Byte
    Public MustOverride ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
    Public MustOverride ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyABytesToReadWrite() As Short
    Public MustOverride ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
    Public MustOverride ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte

#End Region

#Region "Overridable members"

    ''' <summary>
    ''' Bytes of the image read from or written to the motor, from index 0. The 5.0 family's
    ''' images are 438 bytes.
    ''' </summary>
    Public Overridable ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            Return 438
        End Get
    End Property

    Public Overridable Function GetFullOutputTorque() As Double
        Return 0
    End Function

    Protected Overridable Function GetMinFullOutputTorque() As Double
        Return 0
    End Function

    Public Overridable Function GetFullOutput() As Short
        Return CShort(GetFullOutputTorque())
    End Function

    Public Overridable Function GetFullOutputAirflow() As Short
        Return 0
    End Function

    Public Overridable Function GetMinFullOutputAirflow() As Short
        Return 0
    End Function

    ''' <summary>
    ''' Slew rate of a tap; the base image has none.
    ''' </summary>
    Public Overridable Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            Return Slew_Rate.S0
        End Get
        Set(ByVal value As Slew_Rate)
        End Set
    End Property

    Public Overridable Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            Return Slew_Rate.S0
        End Get
        Set(ByVal value As Slew_Rate)
        End Set
    End Property

    ''' <summary>
    ''' Speed bytes are rpm shifted right by _spdShift and divided by _spdScale (4 x 3 = 12 rpm per
    ''' count with the defaults).
    ''' </summary>
    Public Overridable Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        Return SpeedInByte(SpeedInRPM, _spdScale)
    End Function

    Public Overridable Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short
        Return CShort(Math.Min(255, Math.Max(0, Math.Round((SpeedInRPM >> _spdShift) / SpdFactor))))
    End Function

    Public Overridable Function SpeedInRPM(ByVal Speed As Short) As Integer
        Return SpeedInRPM(Speed, _spdScale)
    End Function

    Public Overridable Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
        Return (CInt(Speed) * SpdFactor) << _spdShift
    End Function

    Public Overridable Function TorqueInOzFt(ByVal Torque As Short) As Double
        Return Torque * GetFullOutputTorque() / 255.0
    End Function

    Public Overridable Function TorqueAsByte(ByVal Torque As Double) As Integer
        Dim full As Double = GetFullOutputTorque()
        If full = 0 Then Return 0
        Return CInt(Math.Min(255, Math.Max(0, Math.Round(Torque * 255.0 / full))))
    End Function

    ''' <summary>
    ''' Input mode flags of _nvFlg1: bit 0 PWM (variable speed), bit 1 discrete taps, bit 2
    ''' serial; setting one clears the others. Bits 0 and 1 together are autoswitch.
    ''' </summary>
    Protected Overridable Property Discrete_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H2
        End Get
        Set(ByVal value As Boolean)
            SetInputMode(&H2, value)
        End Set
    End Property

    Protected Overridable Property PWM_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H1
        End Get
        Set(ByVal value As Boolean)
            SetInputMode(&H1, value)
        End Set
    End Property

    Protected Overridable Property Serial_Input_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H4
        End Get
        Set(ByVal value As Boolean)
            SetInputMode(&H4, value)
        End Set
    End Property

    Protected Overridable Property Autoswitch_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H3
        End Get
        Set(ByVal value As Boolean)
            SetInputMode(&H3, value)
        End Set
    End Property

    Private Sub SetInputMode(ByVal bits As Byte, ByVal value As Boolean)
        If value Then
            ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HF8) Or bits)
        Else
            ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And Not bits And &HFF)
        End If
    End Sub

    ''' <summary>
    ''' No run: none of the input mode bits 0-2 of _nvFlg1 set.
    ''' </summary>
    Protected Overridable Property NoRun_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = 0
        End Get
        Set(ByVal value As Boolean)
            If value Then ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And &HF8)
        End Set
    End Property

    ''' <summary>
    ''' Analog PWM input: PWM bit of _nvFlg1 with _nvFlg5 bit 0 (active high) and bit 3 clear.
    ''' </summary>
    Protected Overridable Property PWM_0_10V_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H1 AndAlso (ByteValueAt("_nvFlg5") And &H9) = &H1
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetInputMode(&H1, True)
                ByteValueAt("_nvFlg5") = CByte((ByteValueAt("_nvFlg5") And &HF2) Or &H1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 4-20mA input: PWM bit of _nvFlg1 with _nvFlg5 bit 3 (PWM/4-20mA select) set.
    ''' </summary>
    Protected Overridable Property PWM_4_20mA_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H1 AndAlso (ByteValueAt("_nvFlg5") And &H8) = &H8
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetInputMode(&H1, True)
                ByteValueAt("_nvFlg5") = CByte((ByteValueAt("_nvFlg5") And &HF3) Or &H9)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 5.0 PWM: PWM bit of _nvFlg1 with the mode select bits 3-2 of _nvFlg3_23 at 01.
    ''' </summary>
    Protected Overridable Property PWM_5P0_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H3) = &H1 AndAlso (ByteValueAt("_nvFlg3_23") And &HC) = &H4
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetInputMode(&H1, True)
                ByteValueAt("_nvFlg3_23") = CByte((ByteValueAt("_nvFlg3_23") And &HF3) Or &H4)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Autoswitch between PWM and serial: bits 0 and 1 of _nvFlg1 both set.
    ''' </summary>
    Protected Overridable Property Autoswitch_PWM_DSI_Mode() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H7) = &H3
        End Get
        Set(ByVal value As Boolean)
            SetInputMode(&H3, value)
        End Set
    End Property

    Public Overridable ReadOnly Property DisplayExpectedVoltage() As String
        Get
            Return ProgramExpectedVoltage()
        End Get
    End Property

    ''' <summary>
    ''' The line voltage the program expects ("115v", "230v", "277v", "460v" or "any"). Setting it
    ''' writes the voltage bits of _nvMflg0; ReInitialize and Path serve the types whose map
    ''' changes with the voltage.
    ''' </summary>
    Public Overridable Property ProgramExpectedVoltage(Optional ByVal ReInitialize As Boolean = True, Optional ByVal Path As String = "") As String
        Get
            Return m_PgmVolts
        End Get
        Set(ByVal value As String)
            m_PgmVolts = value
            SetMotorVoltage()
        End Set
    End Property

    Public Overridable ReadOnly Property MotorInputsVoltage() As Ctl_Voltage_Level
        Get
            Return m_ProgramExpectedInputVoltage
        End Get
    End Property

    Public Overridable ReadOnly Property CustomerProgrammableFields() As IDictionary(Of String, Long)
        Get
            Return New Dictionary(Of String, Long)
        End Get
    End Property

    Public Overridable ReadOnly Property AllowStoreOnDemand() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Property OnDemandInterpolation() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overridable Property PWMDemand(ByVal DemandLevel As PWMDemandLevel) As Short
        Get
            Return GetPWMDemand(DemandLevel)
        End Get
        Set(ByVal value As Short)
            SetPWMDemand(DemandLevel, value)
        End Set
    End Property

    ''' <summary>
    ''' One line per tap with its demand and rotation.
    ''' </summary>
    Public Overridable Function GetMotorInfo() As String
        Dim sb As New StringBuilder
        sb.AppendLine("Motor Type: " & MotorProductType.ToString())
        sb.AppendLine("Horsepower: " & RptHorsepower)
        For t As Integer = 1 To Taps
            sb.AppendLine("Tap " & t.ToString() & "     : " & Demand(CType(t, Tap)).ToString())
        Next
        Return sb.ToString()
    End Function

    Public Overridable Function GetMotorInfoTable() As DataTable
        Dim dt As New DataTable("MotorInfo")
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Value", GetType(String))
        For Each line As String In GetMotorInfo().Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer = line.IndexOf(":"c)
            If i > 0 Then dt.Rows.Add(line.Substring(0, i).Trim(), line.Substring(i + 1).Trim())
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Looks up the motor's group in GroupLookup.xml (columns Group, CtrlRev, CtrlType, Voltage)
    ''' by _nvContRev, _nvContType and the voltage bits. Not found gives the three numbers run
    ''' together; a missing or bad file gives "-----".
    ''' </summary>
    Public Overridable Function Group(Optional ByRef blnGroupFoundInFile As Boolean = False, Optional ByVal Path As String = "") As String
        Dim ctrlRev As Integer = ByteValueAt("_nvContRev")
        Dim ctrlType As Integer = ByteValueAt("_nvContType")
        Dim voltage As Integer = CInt(MotorVoltage)
        Try
            Dim ds As New DataSet
            Using reader As New XmlTextReader(IO.Path.Combine(If(Path = "", Application.StartupPath, Path), "GroupLookup.xml"))
                reader.XmlResolver = Nothing
                ds.ReadXml(reader)
            End Using
            Dim dv As New DataView(ds.Tables(0))
            dv.RowFilter = "CtrlRev = '" & ctrlRev & "' and CtrlType = '" & ctrlType & "' and Voltage = '" & voltage & "'"
            If dv.Count > 0 Then
                blnGroupFoundInFile = True
                Return dv.Item(0)("Group").ToString()
            End If
            blnGroupFoundInFile = False
            Return CStr(ctrlRev) & CStr(ctrlType) & CStr(voltage)
        Catch ex As Exception
            Return "-----"
        End Try
    End Function

    Public Overridable Function UserAreaByteParamName(ByVal PageNumber As Short, ByVal ByteNumber As Short) As String
        Return SecondaryUserMemory.BytePrefix & PageNumber.ToString() & "_" & ByteNumber.ToString()
    End Function

    Public Overridable Function UserAreaKeyParamName(ByVal PageNumber As Short) As String
        Return SecondaryUserMemory.KeyPrefix & PageNumber.ToString()
    End Function

    ''' <summary>
    ''' Control voltage type is bit 7 of _nvFlg1: clear for AC, set for DC.
    ''' </summary>
    Protected Overridable Sub SetControlVoltage(ByVal voltage As Ctl_Voltage)
        Select Case voltage
            Case Ctl_Voltage.AC
                ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And &H7F)
            Case Ctl_Voltage.DC
                ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") Or &H80)
            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Sub

    ''' <summary>
    ''' Copies the image, the program voltage and the companion objects of another image of the
    ''' same layout. The GUID is copied with the bytes.
    ''' </summary>
    Public Overridable Sub CopyMemoryProperties(ByVal objSourceMemory As UserMemory)
        Dim allow As Boolean = blnAllowGUIDUpdate
        blnAllowGUIDUpdate = False
        Array.Copy(objSourceMemory.m_vEE, m_vEE, Math.Min(m_vEE.Length, objSourceMemory.m_vEE.Length))
        m_PgmVolts = objSourceMemory.m_PgmVolts
        m_GUID = objSourceMemory.m_GUID
        m_ProgramExpectedInputVoltage = objSourceMemory.m_ProgramExpectedInputVoltage
        m_firmware = objSourceMemory.m_firmware
        If objSourceMemory.m_profiles IsNot Nothing Then m_profiles = objSourceMemory.m_profiles
        If objSourceMemory.m_archiveInfo IsNot Nothing Then m_archiveInfo = objSourceMemory.m_archiveInfo
        For Each row As DataRow In objSourceMemory.Map.EETable.Rows
            If CBool(row("override")) AndAlso ParameterExist(CStr(row("Parameter"))) Then Map.Override(CStr(row("Parameter"))) = True
        Next
        blnAllowGUIDUpdate = allow
    End Sub

    ''' <summary>
    ''' Writes each map row's default at its Offset_Dec by its size code: "W" two bytes and "L"
    ''' four, little-endian; "A" a character; anything else one byte masked to 8 bits.
    ''' </summary>
    Protected Overridable Sub InitDefaults()
        Try
            For Each row As DataRow In Map.EETable.Rows
                If row.IsNull("Parameter_Size") Then Continue For
                Dim offset As Integer = Integer.Parse(row("Offset_Dec").ToString())
                Dim strDefault As String = If(row.IsNull("Parameter_Default"), "0", row("Parameter_Default").ToString())
                If strDefault = "" Then strDefault = "0"
                Select Case row("Parameter_Size").ToString()
                    Case "W"
                        WordValueAt(offset) = CInt(Long.Parse(strDefault) And &HFFFF)
                    Case "L"
                        LongWordValueAt(offset) = Long.Parse(strDefault) And &HFFFFFFFFL
                    Case "A"
                        m_vEE(offset) = If(strDefault.Length = 1 AndAlso Not Char.IsDigit(strDefault(0)), CByte(AscW(strDefault(0)) And &HFF), CByte(Integer.Parse(strDefault) And &HFF))
                    Case Else
                        ByteValueAt(offset) = CByte(Integer.Parse(strDefault) And &HFF)
                End Select
            Next
        Catch ex As Exception
            Throw New UserMemoryException("Unable to initialize User Memory from Defaults.", ex)
        End Try
    End Sub

    Public Overridable ReadOnly Property RptDirOfRotation(ByVal tapNo As Tap) As String
        Get
            Return Rotation(tapNo).ToString()
        End Get
    End Property

    Public Overridable ReadOnly Property RptPctFullOutput(ByVal tapNo As Tap) As String
        Get
            Return (Demand(tapNo) / 255.0 * 100).ToString("0")
        End Get
    End Property

    Public Overridable ReadOnly Property RptTorque(ByVal tapNo As Tap) As String
        Get
            Return TorqueInOzFt(Demand(tapNo)).ToString("0.0")
        End Get
    End Property

#End Region

#Region "Storage and indexers"

    Public ReadOnly Property vEE() As Byte()
        Get
            Return m_vEE
        End Get
    End Property

    Public ReadOnly Property EEMap() As MemoryMap
        Get
            Return Map
        End Get
    End Property

    ''' <summary>
    ''' Valid addresses are 0 to the image size - 1. A write that changes a byte stamps a new
    ''' GUID while GUID updates are allowed.
    ''' </summary>
    Default Public Property ByteValueAt(ByVal m_addr As Integer) As Byte
        Get
            CheckAddress(m_addr, 1)
            Return m_vEE(m_addr)
        End Get
        Set(ByVal Value As Byte)
            CheckAddress(m_addr, 1)
            If m_vEE(m_addr) <> Value Then
                m_vEE(m_addr) = Value
                If blnAllowGUIDUpdate Then GUID_ee = Guid.NewGuid
            End If
        End Set
    End Property

    Default Public Property ByteValueAt(ByVal ParameterName As String) As Byte
        Get
            Return ByteValueAt(OffsetOf(ParameterName))
        End Get
        Set(ByVal Value As Byte)
            ByteValueAt(OffsetOf(ParameterName)) = Value
        End Set
    End Property

    ''' <summary>
    ''' Little-endian: the byte at m_addr is the low byte.
    ''' </summary>
    Public Property WordValueAt(ByVal m_addr As Integer) As Integer
        Get
            CheckAddress(m_addr, 2)
            Return (CInt(m_vEE(m_addr + 1)) << 8) Or m_vEE(m_addr)
        End Get
        Set(ByVal Value As Integer)
            CheckAddress(m_addr, 2)
            ByteValueAt(m_addr + 1) = CByte((Value >> 8) And &HFF)
            ByteValueAt(m_addr) = CByte(Value And &HFF)
        End Set
    End Property

    Public Property WordValueAt(ByVal ParameterName As String) As Integer
        Get
            Return WordValueAt(OffsetOf(ParameterName))
        End Get
        Set(ByVal Value As Integer)
            WordValueAt(OffsetOf(ParameterName)) = Value
        End Set
    End Property

    Public Property LongWordValueAt(ByVal m_addr As Integer) As Long
        Get
            CheckAddress(m_addr, 4)
            Return (CLng(m_vEE(m_addr + 3)) << 24) Or (CLng(m_vEE(m_addr + 2)) << 16) Or (CLng(m_vEE(m_addr + 1)) << 8) Or m_vEE(m_addr)
        End Get
        Set(ByVal Value As Long)
            CheckAddress(m_addr, 4)
            ByteValueAt(m_addr + 3) = CByte((Value >> 24) And &HFF)
            ByteValueAt(m_addr + 2) = CByte((Value >> 16) And &HFF)
            ByteValueAt(m_addr + 1) = CByte((Value >> 8) And &HFF)
            ByteValueAt(m_addr) = CByte(Value And &HFF)
        End Set
    End Property

    Public Property LongWordValueAt(ByVal ParameterName As String) As Long
        Get
            Return LongWordValueAt(OffsetOf(ParameterName))
        End Get
        Set(ByVal Value As Long)
            LongWordValueAt(OffsetOf(ParameterName)) = Value
        End Set
    End Property

    Public Property AsciiValueAt(ByVal m_addr As Integer) As Char
        Get
            Return ChrW(ByteValueAt(m_addr))
        End Get
        Set(ByVal Value As Char)
            ByteValueAt(m_addr) = CByte(AscW(Value) And &HFF)
        End Set
    End Property

    Public Property AsciiValueAt(ByVal ParameterName As String) As Char
        Get
            Return AsciiValueAt(OffsetOf(ParameterName))
        End Get
        Set(ByVal Value As Char)
            AsciiValueAt(OffsetOf(ParameterName)) = Value
        End Set
    End Property

    ''' <summary>
    ''' An IEEE half-precision value stored little-endian in a word.
    ''' </summary>
    Public Property HalfValueAt(ByVal m_addr As Integer) As Half
        Get
            Return Half.FromBits(CUShort(WordValueAt(m_addr)))
        End Get
        Set(ByVal Value As Half)
            WordValueAt(m_addr) = Value.Bits
        End Set
    End Property

    Public Property HalfValueAt(ByVal ParameterName As String) As Half
        Get
            Return HalfValueAt(OffsetOf(ParameterName))
        End Get
        Set(ByVal Value As Half)
            HalfValueAt(OffsetOf(ParameterName)) = Value
        End Set
    End Property

    Private Sub CheckAddress(ByVal m_addr As Integer, ByVal size As Integer)
        If m_addr < 0 OrElse m_addr + size - 1 > m_vEE.GetUpperBound(0) Then
            Throw New UserMemoryException(String.Format("Address {0} out of User Memory Address Range", m_addr))
        End If
    End Sub

    ''' <summary>
    ''' Offset of a map parameter; an unknown name throws UserMemoryException.
    ''' </summary>
    Private Function OffsetOf(ByVal ParameterName As String) As Integer
        Dim offset As Integer = Map.OffsetOfParameter(ParameterName)
        If offset < 0 Then Throw New UserMemoryException("Parameter """ & ParameterName & """ is not in the memory map.")
        Return offset
    End Function

    Public Function ParameterExist(ByVal ParameterName As String) As Boolean
        Return Map.GetRowForParameter(ParameterName) IsNot Nothing
    End Function

    ''' <summary>
    ''' Size code of a parameter: B, W, L, A or U.
    ''' </summary>
    Public Function GetParameterSize(ByVal ParameterName As String) As String
        Dim row As DataRow = Map.GetRowForParameter(ParameterName)
        If row Is Nothing Then Throw New UserMemoryException("Parameter """ & ParameterName & """ is not in the memory map.")
        Return row("Parameter_Size").ToString()
    End Function

    ''' <summary>
    ''' Current value of a parameter by its size code.
    ''' </summary>
    Public Function ParameterValue(ByVal ParameterName As String) As Long
        Select Case GetParameterSize(ParameterName)
            Case "W"
                Return WordValueAt(ParameterName)
            Case "L"
                Return LongWordValueAt(ParameterName)
            Case Else
                Return ByteValueAt(ParameterName)
        End Select
    End Function

#End Region

#Region "Overrides (model-set parameters)"

    ''' <summary>
    ''' Marks a parameter as set by the model's overrides. An unknown name reads False and is
    ''' ignored on write, unless MustExist is set, when it throws.
    ''' </summary>
    Public Property Override(ByVal ParameterName As String, Optional ByVal MustExist As Boolean = False) As Boolean
        Get
            If Not MustExist AndAlso Not ParameterExist(ParameterName) Then Return False
            Return Map.Override(ParameterName)
        End Get
        Set(ByVal value As Boolean)
            If Not MustExist AndAlso Not ParameterExist(ParameterName) Then Return
            Map.Override(ParameterName) = value
        End Set
    End Property

    ''' <summary>
    ''' Name to current value of every overridden parameter.
    ''' </summary>
    Public ReadOnly Property ModelOverrides() As IDictionary
        Get
            Dim result As New Hashtable
            For Each row As DataRow In Map.EETable.Rows
                If Not row.IsNull("override") AndAlso CBool(row("override")) Then
                    Dim name As String = CStr(row("Parameter"))
                    result(name) = ParameterValue(name)
                End If
            Next
            Return result
        End Get
    End Property

#End Region

#Region "Identity"

    ''' <summary>
    ''' The program's GUID. Stored in the image at _nvGUID when the map has it.
    ''' </summary>
    Public Property GUID_ee() As Guid
        Get
            If Map IsNot Nothing AndAlso ParameterExist("_nvGUID") Then
                Dim b(15) As Byte
                Array.Copy(m_vEE, OffsetOf("_nvGUID"), b, 0, 16)
                Return New Guid(b)
            End If
            Return m_GUID
        End Get
        Set(ByVal value As Guid)
            m_GUID = value
            If Map IsNot Nothing AndAlso ParameterExist("_nvGUID") Then
                Array.Copy(value.ToByteArray(), 0, m_vEE, OffsetOf("_nvGUID"), 16)
            End If
        End Set
    End Property

    Public Property GUIDAutoUpdateAllowed() As Boolean
        Get
            Return blnAllowGUIDUpdate
        End Get
        Set(ByVal value As Boolean)
            blnAllowGUIDUpdate = value
        End Set
    End Property

    Public Property MemoryMapType() As Integer
        Get
            Return m_MemoryMapType
        End Get
        Set(ByVal value As Integer)
            m_MemoryMapType = value
        End Set
    End Property

    Public Property Firmware() As String
        Get
            Return m_firmware
        End Get
        Set(ByVal value As String)
            m_firmware = value
        End Set
    End Property

    Public Property SecondaryUserMemory() As SecondaryUserMemory
        Get
            Return m_secondaryUserMemory
        End Get
        Set(ByVal value As SecondaryUserMemory)
            m_secondaryUserMemory = value
        End Set
    End Property

    Public Property Label() As LabelInfo
        Get
            Return m_Label
        End Get
        Set(ByVal value As LabelInfo)
            m_Label = value
        End Set
    End Property

    Public Property LabelDistributor() As LabelInfo
        Get
            Return m_LabelDistributor
        End Get
        Set(ByVal value As LabelInfo)
            m_LabelDistributor = value
        End Set
    End Property

    Public Property LabelReplacement() As LabelInfo
        Get
            Return m_LabelReplacement
        End Get
        Set(ByVal value As LabelInfo)
            m_LabelReplacement = value
        End Set
    End Property

    ''' <summary>
    ''' The customer letters _nvLtr1, _nvLtr2, ... as text, null characters left out.
    ''' </summary>
    Public ReadOnly Property CustomerLetters() As String
        Get
            Dim sb As New StringBuilder
            Dim i As Integer = 1
            While ParameterExist("_nvLtr" & i.ToString())
                Dim c As Char = AsciiValueAt("_nvLtr" & i.ToString())
                If c <> ControlChars.NullChar Then sb.Append(c)
                i += 1
            End While
            Return sb.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The serial number _nvSerNum as six base-36 digits.
    ''' </summary>
    Public ReadOnly Property SerialNumberAsBase36() As String
        Get
            Return SyvaRa.SecondaryUserMemory.HextoBase36(LongWordValueAt("_nvSerNum"))
        End Get
    End Property

    Public ReadOnly Property MotorVoltage() As MotorVoltageType
        Get
            Return CType((ByteValueAt("_nvMflg0") >> 6) And 3, MotorVoltageType)
        End Get
    End Property

    ''' <summary>
    ''' Writes the program voltage into bits 7-6 of _nvMflg0; "any" and unknown text leave them.
    ''' </summary>
    Protected Sub SetMotorVoltage()
        Dim code As Integer
        Select Case If(ProgramExpectedVoltage(), "").ToLower()
            Case "115v", "120v"
                code = MotorVoltageType.V115
            Case "230v", "240v"
                code = MotorVoltageType.V230
            Case "277v"
                code = MotorVoltageType.V277
            Case "460v"
                code = MotorVoltageType.V460
            Case Else
                Return
        End Select
        If ParameterExist("_nvMflg0") Then ByteValueAt("_nvMflg0") = CByte((ByteValueAt("_nvMflg0") And &H3F) Or (code << 6))
    End Sub

#End Region

#Region "Settings shared by the product types"

    ''' <summary>
    ''' Bit 3 of _nvFlg1 is constant CFM, bit 4 constant speed; neither is constant torque.
    ''' </summary>
    Public ReadOnly Property RegMode() As RegulationMode
        Get
            Dim flg As Byte = ByteValueAt("_nvFlg1")
            If (flg And &H8) <> 0 Then Return RegulationMode.CFM
            If (flg And &H10) <> 0 Then Return RegulationMode.SPEED
            Return RegulationMode.TORQUE
        End Get
    End Property

    Public Property ControlPowerSource() As Ctl_Voltage
        Get
            Return If((ByteValueAt("_nvFlg1") And &H80) <> 0, Ctl_Voltage.DC, Ctl_Voltage.AC)
        End Get
        Set(ByVal value As Ctl_Voltage)
            SetControlVoltage(value)
        End Set
    End Property

    ''' <summary>
    ''' The horsepower code is the control type byte.
    ''' </summary>
    Public Property Horsepower() As HP
        Get
            Return CType(ByteValueAt("_nvContType"), HP)
        End Get
        Set(ByVal value As HP)
            ByteValueAt("_nvContType") = CByte(value)
        End Set
    End Property

    ''' <summary>
    ''' Units the demands are shown in, bits 5-6 of _nvFlg2.
    ''' </summary>
    Public Property DemandUnits() As UnitsType
        Get
            Return CType((ByteValueAt("_nvFlg2") >> 5) And 3, UnitsType)
        End Get
        Set(ByVal value As UnitsType)
            ByteValueAt("_nvFlg2") = CByte((ByteValueAt("_nvFlg2") And &H9F) Or (CInt(value) << 5))
        End Set
    End Property

    Public Property ProgramExpectedInputVoltage() As Ctl_Voltage_Level
        Get
            Return m_ProgramExpectedInputVoltage
        End Get
        Set(ByVal value As Ctl_Voltage_Level)
            m_ProgramExpectedInputVoltage = value
        End Set
    End Property

    ''' <summary>
    ''' Rotation in variable speed (PWM) mode, bit 0 of _nvVspFlgs (set is clockwise).
    ''' </summary>
    Public Property PWMRotation() As Rotation_Direction
        Get
            Return GetRotation(ByteValueAt("_nvVspFlgs"))
        End Get
        Set(ByVal value As Rotation_Direction)
            SetPWMRotation(value)
        End Set
    End Property

    Protected Sub SetPWMRotation(ByVal value As Rotation_Direction)
        ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), value)
    End Sub

    ''' <summary>
    ''' PWM duty (0-255) at which the motor turns on, _nvVspOn.
    ''' </summary>
    Public Property PWMTurnOnPoint() As Short
        Get
            Return ByteValueAt("_nvVspOn")
        End Get
        Set(ByVal value As Short)
            ByteValueAt("_nvVspOn") = CByte(value And &HFF)
        End Set
    End Property

    Public Property PWMTurnOffPoint() As Short
        Get
            Return ByteValueAt("_nvVspOff")
        End Get
        Set(ByVal value As Short)
            ByteValueAt("_nvVspOff") = CByte(value And &HFF)
        End Set
    End Property

    Protected Function GetPWMDemand(ByVal level As PWMDemandLevel) As Short
        Return ByteValueAt(If(level = PWMDemandLevel.Min, "_nvVspMin", "_nvVspMax"))
    End Function

    Protected Sub SetPWMDemand(ByVal level As PWMDemandLevel, ByVal value As Short)
        ByteValueAt(If(level = PWMDemandLevel.Min, "_nvVspMin", "_nvVspMax")) = CByte(value And &HFF)
    End Sub

    ''' <summary>
    ''' Dynamic braking, bit 5 of _nvFlg1.
    ''' </summary>
    Public Property BrakingOption() As Boolean
        Get
            Return (ByteValueAt("_nvFlg1") And &H20) <> 0
        End Get
        Set(ByVal value As Boolean)
            ByteValueAt("_nvFlg1") = If(value, SetBit(ByteValueAt("_nvFlg1"), 5), ClearBit(ByteValueAt("_nvFlg1"), 5))
        End Set
    End Property

    Public ReadOnly Property RptInputType() As String
        Get
            Return ControlPowerSource.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Bit 6 of _nvFlg1 sets tap 4 as an output and tap 5 as 12v.
    ''' </summary>
    Public ReadOnly Property RptOutputType() As String
        Get
            Return If((ByteValueAt("_nvFlg1") And &H40) <> 0, "T4 Out, T5 12v", "T4 In, T5 In")
        End Get
    End Property

    ''' <summary>
    ''' Modes the motor allows, bits of _nvFeatureSet: 0 PWM, 1 discrete, 2 serial, 3 constant
    ''' CFM, 4 constant speed, 5 field adjust.
    ''' </summary>
    Public ReadOnly Property PWM_Mode_Allowed() As Boolean
        Get
            Return GetBit(ByteValueAt("_nvFeatureSet"), 0)
        End Get
    End Property

    Public ReadOnly Property Discrete_Mode_Allowed() As Boolean
        Get
            Return GetBit(ByteValueAt("_nvFeatureSet"), 1)
        End Get
    End Property

    Public ReadOnly Property Serial_Input_Mode_Allowed() As Boolean
        Get
            Return GetBit(ByteValueAt("_nvFeatureSet"), 2)
        End Get
    End Property

    Public ReadOnly Property Constant_CFM_Mode_Allowed() As Boolean
        Get
            Return GetBit(ByteValueAt("_nvFeatureSet"), 3)
        End Get
    End Property

    Public ReadOnly Property Constant_Speed_Mode_Allowed() As Boolean
        Get
            Return GetBit(ByteValueAt("_nvFeatureSet"), 4)
        End Get
    End Property

    Public ReadOnly Property Field_Adjust_Mode_Allowed() As Boolean
        Get
            Return GetBit(ByteValueAt("_nvFeatureSet"), 5)
        End Get
    End Property

    ''' <summary>
    ''' Rotation is bit 0 of a tap's flag byte: set is clockwise.
    ''' </summary>
    Protected Function SetRotation(ByVal b As Byte, ByVal dir As Rotation_Direction) As Byte
        If dir = Rotation_Direction.CCW Then Return ClearBit(b, 0)
        Return SetBit(b, 0)
    End Function

    Protected Function GetRotation(ByVal b As Byte) As Rotation_Direction
        Return If(GetBit(b, 0), Rotation_Direction.CW, Rotation_Direction.CCW)
    End Function

    ''' <summary>
    ''' Keeps minimum and maximum for a parameter, checked by BoundsCheck.
    ''' </summary>
    Protected Sub SetParameterBounds(ByVal ParameterName As String, ByVal Minimum As Double, ByVal Maximum As Double)
        m_Bounds(ParameterName) = New Double() {Minimum, Maximum}
    End Sub

    Protected Function BoundsCheck(ByVal ParameterName As String, ByVal value As Double) As Boolean
        If Not m_Bounds.ContainsKey(ParameterName) Then Return True
        Return value >= m_Bounds(ParameterName)(0) AndAlso value <= m_Bounds(ParameterName)(1)
    End Function

    Protected Function ParameterMaximum(ByVal ParameterName As String) As Double
        Return m_Bounds(ParameterName)(1)
    End Function

#End Region

#Region "Checksums"

    ''' <summary>
    ''' One checksum per _nvChecksum0, _nvChecksum1, ... parameter of the map.
    ''' </summary>
    Public Function NumberOfChecksums() As Short
        Dim n As Short = 0
        While ParameterExist("_nvChecksum" & n.ToString())
            n += 1S
        End While
        Return n
    End Function

    ''' <summary>
    ''' Block 0 starts at the image start; each later block starts after the previous checksum
    ''' pair. A block runs up to its own checksum pair.
    ''' </summary>
    Public Function ChecksumBlockStartAddress(ByVal mapType As Integer, ByVal index As Integer) As Integer
        If index = 0 Then Return 0
        Return Map.OffsetOfParameter("_nvChecksum" & (index - 1).ToString()) + 2
    End Function

    ''' <summary>
    ''' Fletcher-16 style check bytes, sums mod 255, chosen so that the block followed by the
    ''' pair sums to zero (the motor's own check).
    ''' </summary>
    Private Function BlockChecksum(ByVal blockStart As Integer, ByVal blockEnd As Integer) As Integer
        Dim sum1 As Integer = 0
        Dim sum2 As Integer = 0
        For i As Integer = blockStart To blockEnd
            sum1 = (sum1 + m_vEE(i)) Mod 255
            sum2 = (sum2 + sum1) Mod 255
        Next
        Dim chkLow As Integer = 255 - (sum1 + sum2) Mod 255
        Dim chkHigh As Integer = 255 - (sum1 + chkLow) Mod 255
        Return (chkHigh << 8) Or chkLow
    End Function

    Public ReadOnly Property Checksums_OK() As Boolean
        Get
            For i As Integer = 0 To NumberOfChecksums() - 1
                Dim at As Integer = Map.OffsetOfParameter("_nvChecksum" & i.ToString())
                If WordValueAt(at) <> BlockChecksum(ChecksumBlockStartAddress(MemoryMapType, i), at - 1) Then Return False
            Next
            Return True
        End Get
    End Property

    Public Sub RecalculateStoredChecksums()
        Dim allow As Boolean = blnAllowGUIDUpdate
        blnAllowGUIDUpdate = False
        For i As Integer = 0 To NumberOfChecksums() - 1
            Dim at As Integer = Map.OffsetOfParameter("_nvChecksum" & i.ToString())
            WordValueAt(at) = BlockChecksum(ChecksumBlockStartAddress(MemoryMapType, i), at - 1)
        Next
        blnAllowGUIDUpdate = allow
    End Sub

#End Region

#Region "Motorola S-record files"

    ''' <summary>
    ''' Writes the image as S1 records at the motor addresses (UserMemoryStartingOffset onward),
    ''' 16 bytes a record, with an S0 header and an S9 end record.
    ''' </summary>
    Public Sub SaveToMotorolaHexFile(ByVal path As String)
        Dim start As Integer = (CInt(UserMemoryStartingOffsetHigh) << 8) Or UserMemoryStartingOffsetLow
        Using sw As New StreamWriter(path, False, Encoding.ASCII)
            sw.WriteLine(SRecord("0", 0, Encoding.ASCII.GetBytes(MotorProductType.ToString())))
            For i As Integer = 0 To UserMemoryBytesToReadWrite - 1 Step 16
                Dim n As Integer = Math.Min(16, UserMemoryBytesToReadWrite - i)
                Dim data(n - 1) As Byte
                Array.Copy(m_vEE, i, data, 0, n)
                sw.WriteLine(SRecord("1", start + i, data))
            Next
            sw.WriteLine(SRecord("9", 0, New Byte() {}))
        End Using
    End Sub

    Private Shared Function SRecord(ByVal type As String, ByVal address As Integer, ByVal data() As Byte) As String
        Dim count As Integer = data.Length + 3
        Dim sum As Integer = count + ((address >> 8) And &HFF) + (address And &HFF)
        Dim sb As New StringBuilder("S" & type & count.ToString("X2") & (address And &HFFFF).ToString("X4"))
        For Each b As Byte In data
            sb.Append(b.ToString("X2"))
            sum += b
        Next
        sb.Append((Not sum And &HFF).ToString("X2"))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Reads S1 records into the image at their address less UserMemoryStartingOffset. A record
    ''' with a bad checksum or form, or an address outside the image, refuses the whole file and
    ''' leaves the image unchanged.
    ''' </summary>
    Public Sub LoadFromMotorolaHexFile(ByVal path As String)
        Dim start As Integer = (CInt(UserMemoryStartingOffsetHigh) << 8) Or UserMemoryStartingOffsetLow
        Dim image() As Byte = CType(m_vEE.Clone(), Byte())
        Dim lineNo As Integer = 0
        For Each line As String In File.ReadAllLines(path)
            lineNo += 1
            line = line.Trim()
            If line = "" Then Continue For
            Dim bytes() As Byte
            Try
                If Not line.StartsWith("S") OrElse line.Length < 10 OrElse line.Length Mod 2 <> 0 Then Throw New FormatException()
                ReDim bytes((line.Length - 2) \ 2 - 1)
                For i As Integer = 0 To bytes.Length - 1
                    bytes(i) = Convert.ToByte(line.Substring(2 + i * 2, 2), 16)
                Next
            Catch ex As FormatException
                Throw New UserMemoryException(String.Format("Invalid Motorola hex record at line {0} of {1}", lineNo, path))
            End Try
            Dim sum As Integer = 0
            For Each b As Byte In bytes
                sum += b
            Next
            If bytes(0) <> bytes.Length - 1 OrElse (sum And &HFF) <> &HFF Then
                Throw New UserMemoryException(String.Format("Checksum error in Motorola hex record at line {0} of {1}", lineNo, path))
            End If
            If line(1) = "1"c Then
                Dim address As Integer = ((CInt(bytes(1)) << 8) Or bytes(2)) - start
                If address < 0 OrElse address + bytes.Length - 4 > image.Length Then
                    Throw New UserMemoryException(String.Format("Motorola hex record at line {0} of {1} is outside the user memory", lineNo, path))
                End If
                Array.Copy(bytes, 3, image, address, bytes.Length - 4)
            End If
        Next
        m_vEE = image
    End Sub

#End Region

#Region "Shared helpers"

    Public Shared Function SetBit(ByVal b As Byte, ByVal bit As Integer) As Byte
        Return CByte(b Or (1 << bit))
    End Function

    Public Shared Function ClearBit(ByVal b As Byte, ByVal bit As Integer) As Byte
        Return CByte(b And Not (1 << bit) And &HFF)
    End Function

    Public Shared Function GetBit(ByVal b As Byte, ByVal bit As Integer) As Boolean
        Return (b And (1 << bit)) <> 0
    End Function

    ''' <summary>
    ''' Slew rate from the text of its number ("0" to "15").
    ''' </summary>
    Public Shared Function GetSlewRate(ByVal value As String) As Slew_Rate
        Dim n As Integer
        If Integer.TryParse(value, n) AndAlso n >= 0 AndAlso n <= 15 Then Return CType(n, Slew_Rate)
        Throw New InvalidEnumArgumentException("Slew rate """ & value & """ is not valid.")
    End Function

    ''' <summary>
    ''' Y value at pointOnXAxis of the line through (x1, y1) and (x2, y2).
    ''' </summary>
    Public Shared Function Interpolate(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal pointOnXAxis As Double) As Double
        If x2 = x1 Then Return y1
        Return y1 + (y2 - y1) * (pointOnXAxis - x1) / (x2 - x1)
    End Function

    ''' <summary>
    ''' Converts a demand through English units: percent is of demandMax, metric airflow is m3/h
    ''' and metric torque N-m.
    ''' </summary>
    Public Shared Function ConvertDemand_Shared(ByVal value As Double, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType, ByVal demandMax As Short, ByVal mode As RegulationMode) As Double
        If fromUnits = toUnits Then Return value
        Dim english As Double
        Select Case fromUnits
            Case UnitsType.Percent
                english = value / 100 * demandMax
            Case UnitsType.Metric
                english = If(mode = RegulationMode.CFM, value / AF_FACTOR_CUBIC_METER_PER_HOUR, value * AF_FACTOR_NEWTON_METERS)
            Case Else
                english = value
        End Select
        Select Case toUnits
            Case UnitsType.Percent
                Return english / demandMax * 100
            Case UnitsType.Metric
                Return If(mode = RegulationMode.CFM, english * AF_FACTOR_CUBIC_METER_PER_HOUR, english / AF_FACTOR_NEWTON_METERS)
            Case Else
                Return english
        End Select
    End Function

    ''' <summary>
    ''' Values in files from schema 7 on are Base64 of their UTF-8 text.
    ''' </summary>
    Public Shared Function Encode(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(s))
    End Function

    ''' <summary>
    ''' Reverses Encode. Text that is not Base64 of UTF-8 text (as written below schema 7) comes
    ''' back unchanged.
    ''' </summary>
    Public Shared Function Decode(ByVal s As String) As String
        If String.IsNullOrEmpty(s) OrElse s.Length Mod 4 <> 0 Then Return If(s, "")
        Try
            Dim text As String = New UTF8Encoding(False, True).GetString(Convert.FromBase64String(s))
            For Each c As Char In text
                If Char.IsControl(c) AndAlso c <> ControlChars.Cr AndAlso c <> ControlChars.Lf AndAlso c <> ControlChars.Tab Then Return s
            Next
            Return text
        Catch ex As FormatException
            Return s
        Catch ex As ArgumentException
            Return s
        End Try
    End Function

    ''' <summary>
    ''' Appends one element line, preceded by IndentSpaces spaces.
    ''' </summary>
    Public Shared Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0)
        strXML &= Space(IndentSpaces) & "<" & pName & ">" & pValue & "</" & pName & ">" & vbCrLf
    End Sub

#End Region

End Class
