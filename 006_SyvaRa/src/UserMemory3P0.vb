' Maps the named fields of an ECM_3_0 memory image onto typed motor settings: demand, rotation,
' slew rates and off delays for each tap, regulation and operating modes, aux output, speed range,
' demand floor and airflow constants, plus report text built from them. Most settings are read and
' written by field name through ByteValueAt and WordValueAt, and the class keeps little state of
' its own beyond the expected-voltage text, two rpm limits and the rate tables. Unit conversions
' chain together: RegMode picks speed, airflow or torque; DemandMax and the speed range set
' DemandConvFactor and DemandSpeedFactor; and these turn user values into stored bytes and back.
' Five per-tap setters fan one value out to a group of consecutive slots, and whether T3 and T5
' get their own slots depends on ControlPowerSource being DC at the moment of the write.
Imports ECM_Toolbox_Exception_Lib
Imports System.Text
Imports EcmMath.EcmUnitConverter

Public Class UserMemory3P0
    Inherits UserMemory

    ''' <summary>
    ''' Path is handed only to the MemoryMap; the base constructor always gets an empty string.
    ''' Order matters here: the map must exist before InitDefaults and before the named-field reads
    ''' at the end. The GUID, the voltage text, the secondary memory and the archive info are all
    ''' assigned while blnAllowGUIDUpdate is False.
    ''' </summary>
    Public Sub New(Optional Path As String = "")
        MyBase.New("")
        Dim defaultFullOutput As Double = 0

        'Instantiate the internal usermemory object
        'Set blnAllowGUIDUpdate to False while initializing for a new memory dump file
        blnAllowGUIDUpdate = False
        ' Clears every element of the m_vEE array, from its lower to its upper bound, before the
        ' map is built and the defaults are applied.
        For iCount As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(iCount) = 0
        Next iCount
        ' The map is built for ECM_3_0, the same product type MotorProductType reports, and this
        ' is the only place the Path argument is used.
        Map = New MemoryMap(UserMemory.ProductTypes.ECM_3_0, Path)
        'Create the object
        InitDefaults()
        GUID_ee = System.Guid.NewGuid
        ' Stored straight into the field rather than through ProgramExpectedVoltage, so
        ' SetMotorVoltage is not called during construction.
        m_PgmVolts = "120v"
        m_secondaryUserMemory = NewSecondaryMemory(UserMemory.ProductTypes.ECM_3_0, SecondaryUserMemory.ReadType.Full)
        m_archiveInfo = New ECM_Archive_Info()
        ' Turned back on only after every member above has been assigned.
        blnAllowGUIDUpdate = True

        'Set various parameter data on the memory map
        defaultFullOutput = CDbl(GetFullOutputAirflow())
        SetParameterBounds("_nvMaxCFM", defaultFullOutput, defaultFullOutput)
        SetParameterBounds("_nvA3", 2.34E-10, 1.0E-03)
        ' A stored _nvMaxCFM that fails the bounds check is replaced by the parameter maximum,
        ' which is the full output airflow set just above.
        If Not BoundsCheck("_nvMaxCFM", WordValueAt("_nvMaxCFM")) Then
            WordValueAt("_nvMaxCFM") = CInt(ParameterMaximum("_nvMaxCFM"))
        End If
        ' A3 is checked in decoded form. A zero word decodes to 1/4^0 = 1, which is above the
        ' 1.0E-03 limit; when the check fails, the maximum is written back through the A3 encoder.
        If Not BoundsCheck("_nvA3", GetDemandConstant(ConstantLetter.A3)) Then
            SetDemandConstant(ConstantLetter.A3, ParameterMaximum("_nvA3"))
        End If
    End Sub

    ''' <summary>
    ''' The getter reports RegMode rather than reading the flag bit. The setter works on bits 3 and
    ''' 4 of _nvFlg1: mask 231 clears both before 8 sets bit 3, so turning CFM on also clears the
    ''' speed bit, and a flag byte of 18 becomes 10. When Constant_CFM_Mode_Allowed is False, bit 3
    ''' is cleared whatever value is passed.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.CFM
        End Get
        Set(Constant As Boolean)
            If Constant_CFM_Mode_Allowed() Then
                If Constant Then
                    ' Clear Bits 3 and 4 of _nvFlg1. Then set bit 3 for Constant CFM mode
                    ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And 231) Or 8)
                Else
                    ' Clear Bit 3 for Constant CFM mode
                    ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And 247)
                End If
            Else
                ' Clear Bit 3 for Constant CFM mode
                ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And 247)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirror of Constant_CFM_Mode on bit 4. Setting True clears bits 3 and 4 and then adds 16, so
    ''' a byte of 10 becomes 18. Setting False, or being disallowed, only clears bit 4 with mask 239
    ''' and leaves bit 3 as it was.
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.SPEED
        End Get
        Set(Constant As Boolean)
            If Constant_Speed_Mode_Allowed() Then
                If Constant Then
                    ' Clear Bits 3 and 4 of _nvFlg1. Then set bit 4 for Constant Speed mode
                    ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And 231) Or 16)
                Else
                    ' Clear Bit 4 for Constant Speed mode
                    ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And 239)
                End If
            Else
                ' Clear Bit 4 for Constant Speed mode
                ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And 239)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads return the first slot of each tap's group: T0 to T5 map to _nvSpd0, 1, 2, 4, 6 and 12.
    ''' Writes fan out over the whole group. With a DC control power source, T2 also fills slots 4-5
    ''' and T4 also fills slots 12-17, so writes to T3 and T5 are skipped and reads of them return
    ''' what T2 and T4 wrote.
    ''' </summary>
    Default Overloads Overrides Property Demand(tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return CShort(ByteValueAt("_nvSpd0"))
                Case Tap.T1
                    Return CShort(ByteValueAt("_nvSpd1"))
                Case Tap.T2
                    Return CShort(ByteValueAt("_nvSpd2"))
                Case Tap.T3
                    Return CShort(ByteValueAt("_nvSpd4"))
                Case Tap.T4
                    Return CShort(ByteValueAt("_nvSpd6"))
                Case Tap.T5
                    Return CShort(ByteValueAt("_nvSpd12"))
                Case Else
                    ' A Tap value outside T0-T5 throws here. The setter's Select has no Case Else,
                    ' so such a value writes nothing there.
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Short)
            ' Precondition:  value is between 0-255d inclusive
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Torque value out of range.")
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvSpd0") = CByte(value)
                Case Tap.T1
                    ByteValueAt("_nvSpd1") = CByte(value)
                Case Tap.T2
                    ByteValueAt("_nvSpd2") = CByte(value)
                    ByteValueAt("_nvSpd3") = CByte(value)
                    ' The DC test is made at write time, so changing ControlPowerSource later does
                    ' not move values already written.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = CByte(value)
                        ByteValueAt("_nvSpd5") = CByte(value)
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = CByte(value)
                        ByteValueAt("_nvSpd5") = CByte(value)
                    End If
                Case Tap.T4
                    ByteValueAt("_nvSpd6") = CByte(value)
                    ByteValueAt("_nvSpd7") = CByte(value)
                    ByteValueAt("_nvSpd8") = CByte(value)
                    ByteValueAt("_nvSpd9") = CByte(value)
                    ByteValueAt("_nvSpd10") = CByte(value)
                    ByteValueAt("_nvSpd11") = CByte(value)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd12") = CByte(value)
                        ByteValueAt("_nvSpd13") = CByte(value)
                        ByteValueAt("_nvSpd14") = CByte(value)
                        ByteValueAt("_nvSpd15") = CByte(value)
                        ByteValueAt("_nvSpd16") = CByte(value)
                        ByteValueAt("_nvSpd17") = CByte(value)
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd12") = CByte(value)
                        ByteValueAt("_nvSpd13") = CByte(value)
                        ByteValueAt("_nvSpd14") = CByte(value)
                        ByteValueAt("_nvSpd15") = CByte(value)
                        ByteValueAt("_nvSpd16") = CByte(value)
                        ByteValueAt("_nvSpd17") = CByte(value)
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' In torque regulation this value is DemandMax and so sets DemandConvFactor; for example, 1/3
    ''' HP gives 28 and a factor of 255/28. Horsepower values not listed, including both OneFifth
    ''' values, return 0.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Horsepower
            Case UserMemory.HP.One
                Return 80.0#
            Case UserMemory.HP.OneSpecial
                Return 47.0#
            Case UserMemory.HP.ThreeQuarter
                Return 66.0#
            Case UserMemory.HP.ThreeQuarterSpecial
                Return 66.0#
            Case UserMemory.HP.ThreeQuarterExtraSpecial
                Return 35.0#
            Case UserMemory.HP.OneHalf
                Return 42.0#
            Case UserMemory.HP.OneHalfSpecial
                Return 23.0#
            Case UserMemory.HP.OneThird
                Return 28.0#
            Case UserMemory.HP.OneThirdSpecial
                Return 28.0#
            Case UserMemory.HP.OneThirdExtraSpecial
                Return 16.0#
            Case Else
                Return 0.0#
        End Select
    End Function

    ''' <summary>
    ''' Upper rpm limits for the high and low speed ranges, chosen by GetMaxSpeed. They cap speed
    ''' demands in ProperDemandInByte and PWMDemand.
    ''' </summary>
    Private _spdDemandMaxHi As Short = 1800
    Private _spdDemandMaxLow As Short = 1200

    ' Current release is intended for 1/3 HP motors
    Public Function GetMaxSpeed() As Double
        ' The range comes from bit 5 of _nvMFlg1 through GetSpeedRange.
        If GetSpeedRange() = Speed_Range.High Then
            Return _spdDemandMaxHi
        Else
            Return _spdDemandMaxLow
        End If
    End Function

    ' Minimum Speed for 1/3 HP ECM motors is 600 rpm
    Public Function GetMinSpeed() As Double
        ' The same 600 rpm minimum applies in both speed ranges; DemandMin returns it in speed
        ' regulation.
        Return 600.0#
    End Function

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        ' WARNINGS:
        ' Do NOT change the return value of this function. This value lets us know the version of UserMemory needed to interpret the memory.
        Get
            Return UserMemory.ProductTypes.ECM_3_0
        End Get
    End Property

    ''' <summary>
    ''' The argument is not consulted. The count comes from the low four bits of _nvFeatureSet2, and
    ''' the lowest set bit wins: a value of 6 (bits 1 and 2) gives 2 taps, and a value with none of
    ''' those bits gives 5.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(appInputVoltage As UserMemory.Ctl_Voltage_Level) As Short
        Dim taps1 As Boolean = (ByteValueAt("_nvFeatureSet2") And 1) > 0
        Dim taps2 As Boolean = (ByteValueAt("_nvFeatureSet2") And 2) > 0
        Dim taps3 As Boolean = (ByteValueAt("_nvFeatureSet2") And 4) > 0
        Dim taps4 As Boolean = (ByteValueAt("_nvFeatureSet2") And 8) > 0

        If taps1 Then
            Return 1
        ElseIf taps2 Then
            Return 2
        ElseIf taps3 Then
            Return 3
        ElseIf taps4 Then
            Return 4
        Else
            Return 5  ' Always available
        End If
    End Function

    ''' <summary>
    ''' The getter tests PWM, then Discrete, then Serial, so PWM wins when more than one flag is
    ''' set, and TSTAT is returned when none is. The setter only assigns True to the matching flag
    ''' and throws for any other mode.
    ''' </summary>
    Public Overrides Property OpMode() As OperatingMode
        Get
            If PWM_Mode Then
                Return OperatingMode.PWM
            ElseIf Discrete_Mode Then
                Return OperatingMode.TSTAT
            ElseIf Serial_Input_Mode Then
                Return OperatingMode.SERIAL
            Else
                Return OperatingMode.TSTAT
            End If
        End Get
        Set(Mode As OperatingMode)
            Select Case Mode
                Case OperatingMode.PWM
                    PWM_Mode = True
                Case OperatingMode.TSTAT
                    Discrete_Mode = True
                Case OperatingMode.SERIAL
                    Serial_Input_Mode = True
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException(Mode.ToString)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the 3-bit output code in bits 0-2 of _nvFlg3, handled in the Output State
    ''' region.
    ''' </summary>
    Public Overrides Property OutputState() As Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(Mode As Output_Mode)
            SetOutputMode(Mode)
        End Set
    End Property

    ''' <summary>
    ''' Production copy A covers 13 bytes. The Short count agrees with its high/low byte pair, since
    ''' 0 * 256 + 13 = 13, and the copy starts at the high/low offset pair 0 and 212.
    ''' </summary>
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

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return 212
        End Get
    End Property

    ''' <summary>
    ''' Production copy B covers 6 bytes (high 0, low 6) and starts at the high/low offset pair 1
    ''' and 0.
    ''' </summary>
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
    ''' Expected-voltage text. The constructor seeds it with 120v, and afterwards only the
    ''' ProgramExpectedVoltage setter changes it.
    ''' </summary>
    Private m_PgmVolts As String
    ''' <summary>
    ''' ReInitialize and Path are not used by either accessor. The setter maps 115v to 120v and 230v
    ''' to 240v and keeps any other string unchanged. It calls SetMotorVoltage after the field is
    ''' updated, on every assignment.
    ''' </summary>
    Public Overrides Property ProgramExpectedVoltage(Optional ReInitialize As Boolean = True, Optional Path As String = "") As String
        Get
            Return m_PgmVolts
        End Get
        Set(value As String)
            Select Case value
                Case "115v"
                    ' We no longer want this option for this type of ECM
                    m_PgmVolts = "120v"
                Case "230v"
                    ' We no longer want this option for this type of ECM
                    m_PgmVolts = "240v"
                Case Else
                    ' All other options are fine
                    m_PgmVolts = value
            End Select
            SetMotorVoltage()
        End Set
    End Property

    ''' <summary>
    ''' Same slot groups and DC rule as Demand, applied to the _nvDelFlg bytes, with GetRotation and
    ''' SetRotation doing the per-byte work. Setting T0 or T1 also updates _nvVspFlgs, so whichever
    ''' of those two is written last decides that byte.
    ''' </summary>
    Public Overrides Property Rotation(tapNo As Tap) As Rotation_Direction
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetRotation(ByteValueAt("_nvDelFlg0"))
                Case Tap.T1
                    Return GetRotation(ByteValueAt("_nvDelFlg1"))
                Case Tap.T2
                    Return GetRotation(ByteValueAt("_nvDelFlg2"))
                Case Tap.T3
                    Return GetRotation(ByteValueAt("_nvDelFlg4"))
                Case Tap.T4
                    Return GetRotation(ByteValueAt("_nvDelFlg6"))
                Case Tap.T5
                    Return GetRotation(ByteValueAt("_nvDelFlg12"))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Rotation_Direction)
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), value)
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), value)
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), value)
                    ByteValueAt("_nvDelFlg3") = SetRotation(ByteValueAt("_nvDelFlg3"), value)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = SetRotation(ByteValueAt("_nvDelFlg4"), value)
                        ByteValueAt("_nvDelFlg5") = SetRotation(ByteValueAt("_nvDelFlg5"), value)
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = SetRotation(ByteValueAt("_nvDelFlg4"), value)
                        ByteValueAt("_nvDelFlg5") = SetRotation(ByteValueAt("_nvDelFlg5"), value)
                    End If
                Case Tap.T4
                    ByteValueAt("_nvDelFlg6") = SetRotation(ByteValueAt("_nvDelFlg6"), value)
                    ByteValueAt("_nvDelFlg7") = SetRotation(ByteValueAt("_nvDelFlg7"), value)
                    ByteValueAt("_nvDelFlg8") = SetRotation(ByteValueAt("_nvDelFlg8"), value)
                    ByteValueAt("_nvDelFlg9") = SetRotation(ByteValueAt("_nvDelFlg9"), value)
                    ByteValueAt("_nvDelFlg10") = SetRotation(ByteValueAt("_nvDelFlg10"), value)
                    ByteValueAt("_nvDelFlg11") = SetRotation(ByteValueAt("_nvDelFlg11"), value)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = SetRotation(ByteValueAt("_nvDelFlg12"), value)
                        ByteValueAt("_nvDelFlg13") = SetRotation(ByteValueAt("_nvDelFlg13"), value)
                        ByteValueAt("_nvDelFlg14") = SetRotation(ByteValueAt("_nvDelFlg14"), value)
                        ByteValueAt("_nvDelFlg15") = SetRotation(ByteValueAt("_nvDelFlg15"), value)
                        ByteValueAt("_nvDelFlg16") = SetRotation(ByteValueAt("_nvDelFlg16"), value)
                        ByteValueAt("_nvDelFlg17") = SetRotation(ByteValueAt("_nvDelFlg17"), value)
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = SetRotation(ByteValueAt("_nvDelFlg12"), value)
                        ByteValueAt("_nvDelFlg13") = SetRotation(ByteValueAt("_nvDelFlg13"), value)
                        ByteValueAt("_nvDelFlg14") = SetRotation(ByteValueAt("_nvDelFlg14"), value)
                        ByteValueAt("_nvDelFlg15") = SetRotation(ByteValueAt("_nvDelFlg15"), value)
                        ByteValueAt("_nvDelFlg16") = SetRotation(ByteValueAt("_nvDelFlg16"), value)
                        ByteValueAt("_nvDelFlg17") = SetRotation(ByteValueAt("_nvDelFlg17"), value)
                    End If
            End Select
        End Set
    End Property

    ' Limit the max ranges for Reports
    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            ' Report text for each horsepower. OneFifth and any other unlisted value give an empty
            ' string, although the two airflow tables do cover OneFifth.
            Select Case Horsepower
                Case UserMemory.HP.One
                    Return "1 (Up to 1200 RPM)"
                Case UserMemory.HP.OneSpecial
                    Return "1 (Up to 1800 RPM - CE only)"
                Case UserMemory.HP.ThreeQuarter
                    Return "3/4 (Up to 1200 RPM - Long Stack)"
                Case UserMemory.HP.ThreeQuarterSpecial
                    Return "3/4 (Up to 1200 RPM - Short Stack)"
                Case UserMemory.HP.ThreeQuarterExtraSpecial
                    Return "3/4 (Up to 1800 RPM)"
                Case UserMemory.HP.OneHalf
                    Return "1/2 (Up to 1200 RPM)"
                Case UserMemory.HP.OneHalfSpecial
                    Return "1/2 (Up to 1800 RPM)"
                Case UserMemory.HP.OneThird
                    Return "1/3 (Up to 1200 RPM)"
                Case UserMemory.HP.OneThirdExtraSpecial
                    Return "1/3 (Up to 1800 RPM - CE only)"
                Case UserMemory.HP.OneThirdSpecial
                    Return "1/3 (Up to 1800 RPM)"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Slew down is the low nibble of the _nvSr bytes and slew up is the high nibble, with the same
    ''' slot groups as Demand but no T0: the getters throw for T0 and the setters ignore it. The
    ''' nibble reaches GetSlewRate as text; for example, _nvSr1 = 90 gives an off nibble of 10 and
    ''' an on nibble of 5.
    ''' </summary>
    Public Overrides Property SlewOff(tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T1
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr1") And 15))
                Case Tap.T2
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr2") And 15))
                Case Tap.T3
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr4") And 15))
                Case Tap.T4
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr6") And 15))
                Case Tap.T5
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr12") And 15))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Slew_Rate)
            ' A value above 15 throws UserMemoryException, and an enum value outside the Byte
            ' range throws from Convert.ToByte first. The And 240 merge keeps each byte's upper
            ' nibble, so SlewOn settings survive.
            If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then Throw New UserMemoryException("Slew Down(Off) value out of range.")
            Dim b As Byte = Convert.ToByte(value) And 15
            Select Case tapNo
                Case Tap.T1
                    ByteValueAt("_nvSr1") = b Or (ByteValueAt("_nvSr1") And 240)
                Case Tap.T2
                    ByteValueAt("_nvSr2") = b Or (ByteValueAt("_nvSr2") And 240)
                    ByteValueAt("_nvSr3") = b Or (ByteValueAt("_nvSr3") And 240)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = b Or (ByteValueAt("_nvSr4") And 240)
                        ByteValueAt("_nvSr5") = b Or (ByteValueAt("_nvSr5") And 240)
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = b Or (ByteValueAt("_nvSr4") And 240)
                        ByteValueAt("_nvSr5") = b Or (ByteValueAt("_nvSr5") And 240)
                    End If
                Case Tap.T4
                    ByteValueAt("_nvSr6") = b Or (ByteValueAt("_nvSr6") And 240)
                    ByteValueAt("_nvSr7") = b Or (ByteValueAt("_nvSr7") And 240)
                    ByteValueAt("_nvSr8") = b Or (ByteValueAt("_nvSr8") And 240)
                    ByteValueAt("_nvSr9") = b Or (ByteValueAt("_nvSr9") And 240)
                    ByteValueAt("_nvSr10") = b Or (ByteValueAt("_nvSr10") And 240)
                    ByteValueAt("_nvSr11") = b Or (ByteValueAt("_nvSr11") And 240)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = b Or (ByteValueAt("_nvSr12") And 240)
                        ByteValueAt("_nvSr13") = b Or (ByteValueAt("_nvSr13") And 240)
                        ByteValueAt("_nvSr14") = b Or (ByteValueAt("_nvSr14") And 240)
                        ByteValueAt("_nvSr15") = b Or (ByteValueAt("_nvSr15") And 240)
                        ByteValueAt("_nvSr16") = b Or (ByteValueAt("_nvSr16") And 240)
                        ByteValueAt("_nvSr17") = b Or (ByteValueAt("_nvSr17") And 240)
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = b Or (ByteValueAt("_nvSr12") And 240)
                        ByteValueAt("_nvSr13") = b Or (ByteValueAt("_nvSr13") And 240)
                        ByteValueAt("_nvSr14") = b Or (ByteValueAt("_nvSr14") And 240)
                        ByteValueAt("_nvSr15") = b Or (ByteValueAt("_nvSr15") And 240)
                        ByteValueAt("_nvSr16") = b Or (ByteValueAt("_nvSr16") And 240)
                        ByteValueAt("_nvSr17") = b Or (ByteValueAt("_nvSr17") And 240)
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Reads shift right by 4 and mask with 15. Writes shift the value into bits 4-7 and merge with
    ''' And 15 to keep the slew-down nibble, so writing 3 into a byte of 90 gives 48 Or 10 = 58.
    ''' </summary>
    Public Overrides Property SlewOn(tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T1
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr1") >> 4) And 15))
                Case Tap.T2
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr2") >> 4) And 15))
                Case Tap.T3
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr4") >> 4) And 15))
                Case Tap.T4
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr6") >> 4) And 15))
                Case Tap.T5
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr12") >> 4) And 15))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Slew_Rate)
            If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then Throw New UserMemoryException("Slew Up(On) value out of range.")
            Dim b As Byte = Convert.ToByte(value) << 4
            Select Case tapNo
                Case Tap.T1
                    ByteValueAt("_nvSr1") = b Or (ByteValueAt("_nvSr1") And 15)
                Case Tap.T2
                    ByteValueAt("_nvSr2") = b Or (ByteValueAt("_nvSr2") And 15)
                    ByteValueAt("_nvSr3") = b Or (ByteValueAt("_nvSr3") And 15)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = b Or (ByteValueAt("_nvSr4") And 15)
                        ByteValueAt("_nvSr5") = b Or (ByteValueAt("_nvSr5") And 15)
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = b Or (ByteValueAt("_nvSr4") And 15)
                        ByteValueAt("_nvSr5") = b Or (ByteValueAt("_nvSr5") And 15)
                    End If
                Case Tap.T4
                    ByteValueAt("_nvSr6") = b Or (ByteValueAt("_nvSr6") And 15)
                    ByteValueAt("_nvSr7") = b Or (ByteValueAt("_nvSr7") And 15)
                    ByteValueAt("_nvSr8") = b Or (ByteValueAt("_nvSr8") And 15)
                    ByteValueAt("_nvSr9") = b Or (ByteValueAt("_nvSr9") And 15)
                    ByteValueAt("_nvSr10") = b Or (ByteValueAt("_nvSr10") And 15)
                    ByteValueAt("_nvSr11") = b Or (ByteValueAt("_nvSr11") And 15)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = b Or (ByteValueAt("_nvSr12") And 15)
                        ByteValueAt("_nvSr13") = b Or (ByteValueAt("_nvSr13") And 15)
                        ByteValueAt("_nvSr14") = b Or (ByteValueAt("_nvSr14") And 15)
                        ByteValueAt("_nvSr15") = b Or (ByteValueAt("_nvSr15") And 15)
                        ByteValueAt("_nvSr16") = b Or (ByteValueAt("_nvSr16") And 15)
                        ByteValueAt("_nvSr17") = b Or (ByteValueAt("_nvSr17") And 15)
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = b Or (ByteValueAt("_nvSr12") And 15)
                        ByteValueAt("_nvSr13") = b Or (ByteValueAt("_nvSr13") And 15)
                        ByteValueAt("_nvSr14") = b Or (ByteValueAt("_nvSr14") And 15)
                        ByteValueAt("_nvSr15") = b Or (ByteValueAt("_nvSr15") And 15)
                        ByteValueAt("_nvSr16") = b Or (ByteValueAt("_nvSr16") And 15)
                        ByteValueAt("_nvSr17") = b Or (ByteValueAt("_nvSr17") And 15)
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' With DemandScaleFactor 1 and DemandShiftFactor -8, this is rpm * DemandSpeedFactor / 256,
    ''' rounded by CInt. For example, 1200 rpm in the low range is 206.25 and gives 206, and 1800
    ''' rpm in the high range is 154.69 and gives 155. Results above 255 are returned as they are,
    ''' and callers that store them with CByte throw.
    ''' </summary>
    Public Overrides Function SpeedInByte(SpeedInRPM As Integer) As Short
        Return CInt(CDbl(SpeedInRPM) / DemandScaleFactor * DemandSpeedFactor * 2 ^ DemandShiftFactor)
    End Function

    Public Overrides Function SpeedInByte(SpeedInRPM As Integer, SpdFactor As Short) As Short
        Return CInt(CDbl(SpeedInRPM) / DemandScaleFactor * DemandSpeedFactor * 2 ^ DemandShiftFactor)
    End Function

    ''' <summary>
    ''' Uses the DemandSpeedFactor of the current speed range.
    ''' </summary>
    Public Overrides Function SpeedInRPM(Speed As Short) As Integer
        Return SpeedInRPM(Speed, DemandSpeedFactor)
    End Function

    ''' <summary>
    ''' Converts a stored byte to rpm as Speed * 256 / SpdFactor, converted to Integer on return:
    ''' byte 206 with factor 44 is 1198.5, giving 1199 rpm. Zero and negative values come back
    ''' unchanged, so an unset byte reads as 0 rpm.
    ''' </summary>
    Public Overrides Function SpeedInRPM(Speed As Short, SpdFactor As Short) As Integer
        If Speed > 0 Then
            Return CDbl(Speed * 256) / SpdFactor
        Else
            Return Speed
        End If
    End Function

    ''' <summary>
    ''' Classifies a tap as a demand input, an output or unused, based on the tap count,
    ''' RptInputType and RptOutputType. A NumTaps of 0 is replaced by Taps, which only yields 0, 1
    ''' or 2. The layout "T4 Out, T5 12v" marks T4 and T5 as outputs where the tap count leaves them
    ''' free. Any combination no branch matches falls through to the final inactive return.
    ''' </summary>
    Public Overrides Function TapActive(tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As UserMemory.TapState
        ' Precondition: If NumTaps specified, valid range is 0-5 (0 is taken same as blank, to imply automatic lookup)
        If NumTaps = 0 Then NumTaps = Me.Taps
        ' With no taps configured, T4 and T5 still report as outputs when that output layout is
        ' set. T0 and other values fall through to the next test, which returns inactive.
        If NumTaps < 1 Then
            ' Return Value for Taps is unknown. Calling function expects NumTaps value
            Select Case tapNo
                Case Tap.T1, Tap.T2, Tap.T3
                    Return TapState.inactive
                Case Tap.T4
                    If RptOutputType = "T4 Out, T5 12v" Then
                        Return TapState.output
                    Else
                        Return TapState.inactive
                    End If
                Case Tap.T5
                    If RptOutputType = "T4 Out, T5 12v" Then
                        Return TapState.output
                    Else
                        Return TapState.inactive
                    End If
            End Select
        End If
        ' Counts above 5 are also treated as no taps.
        If NumTaps < 1 Or NumTaps > 5 Then
            Return TapState.inactive
        ElseIf NumTaps = 1 Then
            Select Case tapNo
                Case Tap.T1
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select
        ElseIf NumTaps = 2 Then
            ' For two taps, the DC and AC branches give the same answer; only the output layout
            ' decides whether T4 and T5 are outputs.
            If RptInputType = "DC" Then
                If RptOutputType = "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1, Tap.T2
                            Return TapState.active
                        Case Tap.T4, Tap.T5
                            Return TapState.output
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case Tap.T1, Tap.T2
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            Else  ' RptInputType = "AC"
                If RptOutputType = "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1, Tap.T2
                            Return TapState.active
                        Case Tap.T4, Tap.T5
                            Return TapState.output
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case Tap.T1, Tap.T2
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            End If
        ElseIf NumTaps = 3 Then
            ' For three taps, DC uses T1, T2 and T4 as inputs and reports every tap inactive when
            ' the output layout is set. AC uses T1-T3 as inputs and adds T4 and T5 as outputs
            ' under that layout.
            If RptInputType = "DC" Then
                If RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                Else
                    Select Case tapNo
                        Case Tap.T1, Tap.T2, Tap.T4
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            Else  ' RptInputType = "AC"
                If RptOutputType = "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case Tap.T1, Tap.T2, Tap.T3
                            Return TapState.active
                        Case Tap.T4, Tap.T5
                            Return TapState.output
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case Tap.T1, Tap.T2, Tap.T3
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            End If
        ElseIf NumTaps = 4 Then
            ' For four and five taps, the output layout makes every tap inactive. Under AC without
            ' it, T1-T4 or T1-T5 are active.
            If RptInputType = "DC" Then
                If RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                End If
            Else  ' RptInputType = "AC"
                If RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                Else
                    Select Case tapNo
                        Case Tap.T1, Tap.T2, Tap.T3, Tap.T4
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            End If
        ElseIf NumTaps = 5 Then
            If RptInputType = "DC" Then
                If RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                End If
            Else  ' RptInputType = "AC"
                If RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                Else
                    Select Case tapNo
                        Case Tap.T1, Tap.T2, Tap.T3, Tap.T4, Tap.T5
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            End If
        End If
        Return TapState.inactive
    End Function

    ''' <summary>
    ''' The count depends on which demand slots hold a nonzero byte. A nonzero _nvSpd2 gives 2 even
    ''' when _nvSpd1 is 0, a nonzero _nvSpd1 alone gives 1, and both zero give 0.
    ''' </summary>
    Public Overrides ReadOnly Property Taps As Short
        Get
            If ByteValueAt("_nvSpd2") <> 0 Then
                Return 2
            ElseIf ByteValueAt("_nvSpd1") <> 0 Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' The main read/write block is 262 bytes starting at the high/low offset pair 40 and 0. The
    ''' pass-marks block is one byte with the same high offset.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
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
            Return 40
        End Get
    End Property

    ' Set the Memory Starting Offset for reads and write operations
    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return 40
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Appends the secondary memory's page number to eeUserKey_. The DirectCast throws
    ''' InvalidCastException if SecondaryUserMemory is not a SecondaryUserMemory3P0;
    ''' UserAreaByteParamName, UserAreaPageKey and UserAreaPageByte make the same cast.
    ''' </summary>
    Public Overrides Function UserAreaKeyParamName(PageNumber As Short) As String
        Return "eeUserKey_" & DirectCast(SecondaryUserMemory, SecondaryUserMemory3P0).UserPageNumber(PageNumber)
    End Function

    Public Overrides Function UserAreaByteParamName(PageNumber As Short, ByteNumber As Short) As String
        Return "eeUser_" & DirectCast(SecondaryUserMemory, SecondaryUserMemory3P0).UserPageByte(PageNumber, ByteNumber)
    End Function

    ''' <summary>
    ''' Flattens GetMotorInfoTable into text, one line per row in table order, with the caption and
    ''' value separated by two spaces.
    ''' </summary>
    Public Overrides Function GetMotorInfo() As String
        Dim sb As New StringBuilder

        Dim dt As DataTable = GetMotorInfoTable()

        For Each dr As DataRow In dt.Rows
            sb.AppendLine(String.Format("{0}  {1}", dr("Caption").ToString, dr("Value").ToString))
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds a two-column Caption/Value table. Horsepower and voltage are always listed, and Reg.
    ''' Mode is listed for the three handled modes. PWM operation adds duty-cycle, demand, limiter
    ''' and aux-output rows, serial operation adds only its mode line, and thermostat operation adds
    ''' nothing more.
    ''' </summary>
    Public Overrides Function GetMotorInfoTable() As System.Data.DataTable
        Dim dt As New DataTable("MotorInfo")
        dt.Columns.Add("Caption", GetType(String))
        dt.Columns.Add("Value", GetType(String))

        AddMotorInfoRow(dt, "Horsepower:", RptHorsepower)                                           'Horsepower
        AddMotorInfoRow(dt, "Voltage:", ProgramExpectedVoltage)                                    'Voltage
        Select Case RegMode                                                                         'Reg. Mode
            Case RegulationMode.TORQUE
                AddMotorInfoRow(dt, "Reg. Mode:", "Constant Torque")
            Case RegulationMode.CFM
                AddMotorInfoRow(dt, "Reg. Mode:", "Constant Airflow")
            Case RegulationMode.SPEED
                AddMotorInfoRow(dt, "Reg. Mode:", "Constant Speed")
        End Select
        If OpMode = OperatingMode.PWM Then                                                          'Op. Mode
            AddMotorInfoRow(dt, "Op. Mode:", "Variable Speed")

            AddMotorInfoRow(dt, "Rotation:", PWMRotation.ToString)                                  'Rotation    
            'DC Off, DC Min 
            Dim airflowUnitsText As String = "ft^3/min"
            ' Demand rows use oz-ft in torque regulation and ft^3/min otherwise.
            If RegMode = RegulationMode.TORQUE Then airflowUnitsText = "oz-ft"

            ' A Max-level PWM demand below the Min-level one marks an inverted curve, where a
            ' lower duty cycle means more demand. The duty-cycle rows are then measured from the
            ' other end.
            Dim isDCOffGreaterThanMin As Boolean = False
            If PWMDemand(PWMDemandLevel.Max) < PWMDemand(PWMDemandLevel.Min) Then
                isDCOffGreaterThanMin = True
            End If

            ' The turn-off point as a rounded-up percent of 255. For example, 25 gives 9.8 and so
            ' 10%; in the inverted case it gives (1 - 25/255) * 100 = 90.2 and so 91%.
            Dim DCOff As Double
            If isDCOffGreaterThanMin Then
                DCOff = Math.Ceiling((1 - PWMTurnOffPoint / 255) * 100)
            Else
                DCOff = Math.Ceiling((PWMTurnOffPoint / 255) * 100)
            End If

            ' The sign shows on which side of DCOff the motor is off. It becomes = at the end of
            ' the range: 100 for an inverted curve, 0 otherwise.
            If isDCOffGreaterThanMin Then
                Dim inequalitySign As String = ">"
                If DCOff = 100 Then inequalitySign = "="
                AddMotorInfoRow(dt, "DC Off:", String.Format("{0} {1:N0}%", inequalitySign, DCOff))
            Else
                Dim inequalitySign As String = "<"
                If DCOff = 0 Then inequalitySign = "="
                AddMotorInfoRow(dt, "DC Off:", String.Format("{0} {1:N0}%", inequalitySign, DCOff))
            End If
            ' DC Min shows the same percent as DC Off.
            AddMotorInfoRow(dt, "DC Min:", String.Format("{0:N0}%", DCOff))

            ' The turn-on point uses the same conversion and the same inversion as the turn-off
            ' point.
            Dim DCOn As Double
            If isDCOffGreaterThanMin Then
                DCOn = Math.Ceiling((1 - PWMTurnOnPoint / 255) * 100)
            Else
                DCOn = Math.Ceiling((PWMTurnOnPoint / 255) * 100)
            End If
            AddMotorInfoRow(dt, "DC On:", String.Format("{0:N0}%", DCOn))

            ' DC Max is the duty-cycle end with the highest demand: 0% for an inverted curve and
            ' 100% otherwise. The value is also reused as an interpolation end point below.
            Dim indexOfDCMaxValue As Double
            If isDCOffGreaterThanMin Then
                indexOfDCMaxValue = 0
            Else
                indexOfDCMaxValue = 100
            End If
            AddMotorInfoRow(dt, "DC Max:", String.Format("{0:N0}%", indexOfDCMaxValue))

            AddMotorInfoRow(dt, "Demand Off:", "0 " & airflowUnitsText)                             'Demand Off

            ' The highest demand is taken from whichever level holds the larger raw value, then
            ' converted by ProperDemand for the current RegMode.
            Dim demandMax As Double
            If isDCOffGreaterThanMin Then
                demandMax = ProperDemand(PWMDemand(PWMDemandLevel.Min))
            Else
                demandMax = ProperDemand(PWMDemand(PWMDemandLevel.Max))
            End If

            ' Demand Min is interpolated at DCOff between two duty-cycle end points. The inverted
            ' case passes demandMax at 0 and 0 at 100; the normal case passes the Min-level demand
            ' at 0 and demandMax at 100.
            Dim demandMinCalculated As Double
            If isDCOffGreaterThanMin Then
                demandMinCalculated = UserMemory.Interpolate(0, demandMax, 100, 0, DCOff)
            Else
                demandMinCalculated = UserMemory.Interpolate(0, ProperDemand(PWMDemand(PWMDemandLevel.Min)), indexOfDCMaxValue, demandMax, DCOff)
            End If
            AddMotorInfoRow(dt, "Demand Min:", String.Format("{0:N0} {1}", demandMinCalculated, airflowUnitsText))    'Demand Min

            AddMotorInfoRow(dt, "Demand Max:", String.Format("{0:N0} {1}", demandMax, airflowUnitsText))    'Demand Max

            ' Only inverted curves show whether the motor stops at 0% duty cycle.
            If isDCOffGreaterThanMin Then
                AddMotorInfoRow(dt, "Motor Off at 0%:", IIf(MotorOffAtZeroDC, "Yes", "No"))
            End If

            AddMotorInfoRow(dt, "Hi Lim. Speed:", MultHiLimitSpeed.ToString)                        'Hi Lim. Speed
            ' MultHiLimitRate is a raw slope byte. Its index in HiLimRateSlopes picks the display
            ' text from the horsepower's rate table, and a byte that matches no slope adds no row.
            For x As Integer = 0 To HiLimRateSlopes.Count - 1                                       'Hi Lim. Rate
                If MultHiLimitRate = HiLimRateSlopes(x) Then
                    AddMotorInfoRow(dt, "Hi Lim. Rate:", HiLimRates(x))
                    Exit For
                End If
            Next
            AddMotorInfoRow(dt, "Aux Output:", RptOutputState)                                      'Aux Output
            ' Any exception raised while reading MultAuxOutBlink is swallowed, and the Blinks row
            ' is left out.
            Try
                AddMotorInfoRow(dt, "Blinks:", MultAuxOutBlink.ToString)                            'Blinks
            Catch ex As Exception
            End Try
            ' In airflow regulation, the stored maximum and the four decoded demand constants are
            ' added, each constant shown with four decimals.
            If RegMode = RegulationMode.CFM Then
                AddMotorInfoRow(dt, "Max Airflow:", AirflowDemandMax)
                AddMotorInfoRow(dt, "Airflow Constants:", "")
                AddMotorInfoRow(dt, "   -A1", String.Format("{0:F4}", [DemandConstant_Airflow](ConstantLetter.A1)))
                AddMotorInfoRow(dt, "   -A2", String.Format("{0:F4}", [DemandConstant_Airflow](ConstantLetter.A2)))
                AddMotorInfoRow(dt, "   -A3", String.Format("{0:F4}", [DemandConstant_Airflow](ConstantLetter.A3)))
                AddMotorInfoRow(dt, "   -A4", String.Format("{0:F4}", [DemandConstant_Airflow](ConstantLetter.A4)))
            End If
        ElseIf OpMode = OperatingMode.SERIAL Then
            AddMotorInfoRow(dt, "Op. Mode:", "Digital Serial Interface")
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Lowest full-output airflow for each horsepower; DemandMin returns it in airflow regulation,
    ''' and unlisted values give 0.
    ''' </summary>
    Public Overrides Function GetMinFullOutputAirflow() As Short
        Select Case Horsepower
            Case UserMemory.HP.One
                Return 600
            Case UserMemory.HP.OneSpecial
                Return 600
            Case UserMemory.HP.ThreeQuarter
                Return 500
            Case UserMemory.HP.ThreeQuarterSpecial
                Return 500
            Case UserMemory.HP.ThreeQuarterExtraSpecial
                Return 500
            Case UserMemory.HP.OneHalf
                Return 500
            Case UserMemory.HP.OneHalfSpecial
                Return 500
            Case UserMemory.HP.OneThird
                Return 400
            Case UserMemory.HP.OneThirdSpecial
                Return 400
            Case UserMemory.HP.OneThirdExtraSpecial
                Return 400
            Case UserMemory.HP.OneFifth
                Return 400
            Case UserMemory.HP.OneFifthSpecial
                Return 400
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Full-output airflow for each horsepower. It serves as the fallback for a zero _nvMaxCFM in
    ''' AirflowDemandMax, as DemandMax in airflow regulation, and as the _nvMaxCFM bound set by the
    ''' constructor. Unlisted values give 0.
    ''' </summary>
    Public Overrides Function GetFullOutputAirflow() As Short
        Select Case Horsepower
            Case UserMemory.HP.One
                Return 3500
            Case UserMemory.HP.OneSpecial
                Return 3500
            Case UserMemory.HP.ThreeQuarter
                Return 3000
            Case UserMemory.HP.ThreeQuarterSpecial
                Return 3000
            Case UserMemory.HP.ThreeQuarterExtraSpecial
                Return 3000
            Case UserMemory.HP.OneHalf
                Return 2500
            Case UserMemory.HP.OneHalfSpecial
                Return 2500
            Case UserMemory.HP.OneThird
                Return 2200
            Case UserMemory.HP.OneThirdSpecial
                Return 2200
            Case UserMemory.HP.OneThirdExtraSpecial
                Return 2200
            Case UserMemory.HP.OneFifth
                Return 2000
            Case UserMemory.HP.OneFifthSpecial
                Return 2000
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Report text for OutputState; any mode not listed gives an empty string.
    ''' </summary>
    Public ReadOnly Property RptOutputState() As String
        Get
            Select Case OutputState
                Case Output_Mode.Output_Blink
                    Return "Blink"
                Case Output_Mode.Output_Hall
                    Return "Hall"
                Case Output_Mode.Output_Limit_Over_Speed
                    Return "Limit Over Speed"
                Case Output_Mode.Output_Limit_Over_Under_Speed
                    Return "Limit Over/Under Speet"
                Case Output_Mode.Output_Limit_Under_Speed
                    Return "Limit Under Speed"
                Case Output_Mode.Output_OFF
                    Return "Off"
                Case Output_Mode.Output_ON
                    Return "On"
                Case Output_Mode.Output_Tach
                    Return "Tach"
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Shows 120v/240v only when the stored text is exactly 115v; every other value is returned as
    ''' stored.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            If ProgramExpectedVoltage = "115v" Then
                Return "120v/240v"
            Else
                Return ProgramExpectedVoltage
            End If
        End Get
    End Property


    ' Gets or sets the UserAreaPageKey bytes.
    Public Property ArchiveInfo() As ECM_Archive_Info
        Get
            ' The ArchiveInfoField properties below all index into whatever object is assigned
            ' here.
            Return m_archiveInfo
        End Get
        Set(value As ECM_Archive_Info)
            m_archiveInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Keys, values and types are read and written directly on m_archiveInfo; if it has been set to
    ''' Nothing, these accessors throw NullReferenceException.
    ''' </summary>
    Public Property ArchiveInfoFieldKey(Index As Short) As String
        Get
            Return m_archiveInfo.FieldKey(Index)
        End Get
        Set(value As String)
            m_archiveInfo.FieldKey(Index) = value
        End Set
    End Property

    Public Property ArchiveInfoFieldValue(FieldIndex As Short, ValueIndex As Short) As String
        Get
            Return m_archiveInfo.FieldValue(FieldIndex, ValueIndex)
        End Get
        Set(value As String)
            m_archiveInfo.FieldValue(FieldIndex, ValueIndex) = value
        End Set
    End Property

    Public ReadOnly Property ArchiveInfoFieldType(Index As Short) As ECM_Archive_Field.ArchiveFieldValueTypes
        Get
            Return m_archiveInfo.FieldType(Index)
        End Get
    End Property

    ''' <summary>
    ''' Page keys and page bytes live in the secondary memory rather than in this image, reached
    ''' through a cast to SecondaryUserMemory3P0.
    ''' </summary>
    Public Overloads Property UserAreaPageKey(PageNumber As Short) As Short
        Get
            Return DirectCast(SecondaryUserMemory, SecondaryUserMemory3P0).PageKey(PageNumber)
        End Get
        Set(Value As Short)
            DirectCast(SecondaryUserMemory, SecondaryUserMemory3P0).PageKey(PageNumber) = Value
        End Set
    End Property

    ' Gets or sets the UserAreaPageByte bytes.
    Public Overloads Property UserAreaPageByte(PageNumber As Short, ByteNumber As Short) As Short
        Get
            Return DirectCast(SecondaryUserMemory, SecondaryUserMemory3P0).PageByte(PageNumber, ByteNumber)
        End Get
        Set(Value As Short)
            DirectCast(SecondaryUserMemory, SecondaryUserMemory3P0).PageByte(PageNumber, ByteNumber) = Value
        End Set
    End Property

    ' Sets or gets the motor DSI Timeout Mode to use when communicating with the motor.
    Public Property DSITimeoutState() As Timeout_Mode
        Get
            ' The DSI timeout is bit 4 (value 16) of _nvFlg3, handled in the DSI Timeout region.
            Return GetDSITimeout()
        End Get
        Set(Mode As Timeout_Mode)
            SetDSITimeout(Mode)
        End Set
    End Property

    ' Sets or gets the minimum Power-On delay to limit inrush current in milliseconds
    Public Property MaxOffDelay() As Short
        Get
            ' Raw byte from _nvDelMax. The setter keeps only the low 8 bits, so 300 is stored as
            ' 44 and -1 as 255.
            Return CShort(ByteValueAt("_nvDelMax"))
        End Get
        Set(Delay As Short)
            ByteValueAt("_nvDelMax") = CByte(Delay And 255)
        End Set
    End Property

    ' Sets or gets the Speed Range to use when communicating with the motor.
    Public Property SpeedRange() As Speed_Range
        Get
            ' Wraps bit 5 of _nvMFlg1. Changing it changes DemandSpeedFactor and GetMaxSpeed, and
            ' so the rpm meaning of every stored speed byte.
            Return GetSpeedRange()
        End Get
        Set(Range As Speed_Range)
            SetSpeedRange(Range)
        End Set
    End Property

    ''' <summary>
    ''' The floor is kept as a 4-bit step count in the low nibble of _nvFan1 and converted to and
    ''' from user units by GetDemandFloor and SetDemandFloor.
    ''' </summary>
    Public Property DemandFloor() As Short
        Get
            Return GetDemandFloor()
        End Get
        Set(value As Short)
            SetDemandFloor(value)
        End Set
    End Property

    ''' <summary>
    ''' Converts a stored demand byte to user units for the current RegMode: rpm, airflow or torque.
    ''' An unknown RegMode returns the byte unchanged.
    ''' </summary>
    Public Function ProperDemand(Dmnd As Short) As Short
        'converts the input Demand to the correct Demand setting depending on the RegMode
        Select Case RegMode
            Case RegulationMode.SPEED
                Return DemandInSpeedUnits(Dmnd)
            Case RegulationMode.CFM
                Return DemandInAirflowUnits(Dmnd)
            Case RegulationMode.TORQUE
                Return DemandInTorqueUnits(Dmnd)
            Case Else
                Return Dmnd
        End Select
    End Function

    ''' <summary>
    ''' Inverse of ProperDemand. In speed regulation, a demand above GetMaxSpeed is replaced by
    ''' GetMaxSpeed in either range before conversion, so 1500 rpm in the low range is stored as
    ''' SpeedInByte(1200) = 206.
    ''' </summary>
    Public Function ProperDemandInByte(Dmnd As Short) As Short
        'converts the input Demand to the correct byte to write into usermemory depending on the RegMode
        Select Case RegMode
            Case RegulationMode.SPEED
                If GetSpeedRange() = Speed_Range.High AndAlso Dmnd > GetMaxSpeed() Then
                    Return SpeedInByte(CInt(GetMaxSpeed()))
                ElseIf GetSpeedRange() = Speed_Range.Low AndAlso Dmnd > GetMaxSpeed() Then
                    Return SpeedInByte(CInt(GetMaxSpeed()))
                Else
                    Return SpeedInByte(CInt(Dmnd))
                End If
            Case RegulationMode.CFM
                Return AirflowInByte(Dmnd)
            Case RegulationMode.TORQUE
                Return TorqueInByte(Dmnd)
            Case Else
                Return Dmnd
        End Select
    End Function

    ''' <summary>
    ''' Scales a torque value to a byte, rounding half up and capping at 255. With a 1/3 HP
    ''' full-output torque of 28, a demand of 7 gives 7 * 255/28 + 0.5 = 64.25 and so 64, and
    ''' anything above 28 gives 255.
    ''' </summary>
    Public Function TorqueInByte(demand As Short) As Short
        Return System.Math.Min(Convert.ToInt16(Int((demand * DemandConvFactor) + 0.5F)), 255)
    End Function

    ''' <summary>
    ''' Same formula as TorqueInByte. In airflow regulation the factor is 255 / AirflowDemandMax, so
    ''' with 2200 a demand of 550 gives 63.75 + 0.5 and so 64.
    ''' </summary>
    Public Function AirflowInByte(demand As Short) As Short
        Return System.Math.Min(Convert.ToInt16(Int((demand * DemandConvFactor) + 0.5F)), 255)
    End Function

    ''' <summary>
    ''' Inverse of SpeedInByte: byte * 256 / DemandSpeedFactor, rounded by Convert.ToInt16. For
    ''' example, 206 in the low range reads as 1199 rpm.
    ''' </summary>
    Public Function DemandInSpeedUnits(demandInByte As Short) As Short
        Return Convert.ToInt16((demandInByte / DemandSpeedFactor) / 2 ^ DemandShiftFactor) * DemandScaleFactor
    End Function

    ''' <summary>
    ''' Divides by DemandConvFactor with Convert.ToInt16 rounding, so byte 64 with a 28 oz-ft full
    ''' output reads as 7.
    ''' </summary>
    Public Function DemandInTorqueUnits(demandInByte As Short) As Short
        If demandInByte > 0 Then
            Return Convert.ToInt16(demandInByte / DemandConvFactor)
        Else
            ' Undefined case -- demandInByte before motor is initialized will request this and nothing else should.
            Return demandInByte
        End If
    End Function

    ''' <summary>
    ''' Same division as torque; byte 64 with an AirflowDemandMax of 2200 reads as 552.
    ''' </summary>
    Public Function DemandInAirflowUnits(demandInByte As Short) As Short
        If demandInByte > 0 Then
            Return Convert.ToInt16(demandInByte / DemandConvFactor)
        Else
            ' Undefined case -- demandInByte before motor is initialized will request this and nothing else should.
            Return demandInByte
        End If
    End Function

    ''' <summary>
    ''' Bytes per user unit: 255 over the airflow maximum in airflow regulation, otherwise 255 over
    ''' DemandMax (max speed or full-output torque). A maximum of 0 gives an infinite Single rather
    ''' than an exception here.
    ''' </summary>
    Private ReadOnly Property DemandConvFactor() As Single
        Get
            If RegMode = RegulationMode.CFM Then
                Return 255.0F / AirflowDemandMax
            Else
                Return 255.0F / DemandMax
            End If
        End Get
    End Property

    ''' <summary>
    ''' Top of the demand range for the current RegMode; DemandConvFactor and the percent
    ''' conversions use it.
    ''' </summary>
    Public ReadOnly Property DemandMax() As Short
        Get
            If RegMode = RegulationMode.CFM Then
                Return GetFullOutputAirflow()
            ElseIf RegMode = RegulationMode.SPEED Then
                Return CShort(GetMaxSpeed())
            Else
                Return GetFullOutputTorque()
            End If
        End Get
    End Property

    ''' <summary>
    ''' Bottom of the demand range for the current RegMode; speed regulation gives 600 from
    ''' GetMinSpeed.
    ''' </summary>
    Public ReadOnly Property DemandMin() As Short
        Get
            If RegMode = RegulationMode.CFM Then
                Return GetMinFullOutputAirflow()
            ElseIf RegMode = RegulationMode.SPEED Then
                Return GetMinSpeed()
            Else
                Return GetMinFullOutputTorque()
            End If
        End Get
    End Property

    ' Sets or gets the AirflowDemandMax value.
    Public Property AirflowDemandMax() As Short
        Get
            ' A zero _nvMaxCFM word falls back to the horsepower's full output airflow, so an
            ' unset word still gives a nonzero maximum for listed horsepower values.
            Dim afDemand As Short = GetAirflowDemandMax()
            If afDemand = 0 Then
                afDemand = GetFullOutputAirflow()
            End If
            Return afDemand
        End Get
        Set(Offset As Short)
            SetAirflowDemandMax(Offset)
        End Set
    End Property

    ''' <summary>
    ''' If clearing bit 3 of _nvMFlg1 leaves the byte unchanged, the bit was off and the result is
    ''' False.
    ''' </summary>
    Private Function GetMotorOffAtZeroDC() As Boolean
        If ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 3) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub SetMotorOffAtZeroDC(isMotorOffAtZeroPercent As Boolean)
        If isMotorOffAtZeroPercent Then
            ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 3)
        Else
            ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 3)
        End If
    End Sub

    ''' <summary>
    ''' Picks the 16-entry rate text table for the horsepower family; unlisted horsepower values
    ''' return Nothing.
    ''' </summary>
    Public ReadOnly Property HiLimRates() As String()
        Get
            Select Case Horsepower
                Case UserMemory.HP.OneThird, UserMemory.HP.OneThirdSpecial, UserMemory.HP.OneThirdExtraSpecial
                    Return ThirdHPHiLimRates
                Case UserMemory.HP.OneHalf, UserMemory.HP.OneHalfSpecial
                    Return HalfHPHiLimRates
                Case UserMemory.HP.ThreeQuarter, UserMemory.HP.ThreeQuarterSpecial, UserMemory.HP.ThreeQuarterExtraSpecial
                    Return ThreeQuarterHPHiLimRates
                Case UserMemory.HP.One, UserMemory.HP.OneSpecial
                    Return OneHPHiLimRates
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Raw rate bytes the report recognises, in steps of 4. Index x here lines up with index x of
    ''' each HiLimRates table.
    ''' </summary>
    Public HiLimRateSlopes As Integer() = {0, 4, 8, 12, 16, 20, 24, 28, 32, 36, 40, 44, 48, 52, 56, 60}

    ''' <summary>
    ''' Display text for each slope. The first entry is None, and the last is a bare number equal to
    ''' that family's full-output torque (28, 42, 66 and 80 across the four tables).
    ''' </summary>
    Public ThirdHPHiLimRates As String() = {"None", "0.06", "0.11", "0.17", "0.22", "0.28", "0.34", "0.39", "0.45", "0.50", "0.56", "0.62", "0.67", "0.73", "0.78", "28"}

    Public HalfHPHiLimRates As String() = {"None", "0.08", "0.17", "0.25", "0.34", "0.42", "0.50", "0.59", "0.67", "0.76", "0.84", "0.92", "1.01", "1.09", "1.18", "42"}

    Public ThreeQuarterHPHiLimRates As String() = {"None", "0.13", "0.26", "0.40", "0.53", "0.66", "0.79", "0.92", "1.06", "1.19", "1.32", "1.45", "1.58", "1.72", "1.85", "66"}

    Public OneHPHiLimRates As String() = {"None", "0.16", "0.32", "0.48", "0.64", "0.80", "0.96", "1.12", "1.28", "1.44", "1.60", "1.76", "1.92", "2.08", "2.24", "80"}

    ''' <summary>
    ''' Converts through English units as the common base. A Percent input becomes value / 100 *
    ''' DemandMax, so 50% with a 2200 airflow maximum is 1100, which is then converted to the
    ''' target. Equal units return the input untouched, even in speed regulation, and the input is
    ''' narrowed to Single before the first step.
    ''' </summary>
    Public Function ConvertDemand(value As Double, fromUnits As UnitsType, toUnits As UnitsType) As Double
        If toUnits = fromUnits Then
            Return value
        Else
            Dim baseValue As Double = ConvertDemandToBaseUnits(CSng(value), fromUnits)
            Return ConvertDemandFromBaseUnits(baseValue, toUnits)
        End If
    End Function

    ''' <summary>
    ''' In speed regulation, a stored level whose rpm exceeds GetMaxSpeed is rewritten with
    ''' SpeedInByte(GetMaxSpeed) during the read, so a getter call can change memory. In the low
    ''' range, byte 210 is 1222 rpm, so 206 is written and returned.
    ''' </summary>
    Public Overrides Property PWMDemand(DemandLevel As PWMDemandLevel) As Short
        Get
            If RegMode = RegulationMode.SPEED AndAlso SpeedInRPM(GetPWMDemand(DemandLevel)) > GetMaxSpeed() Then
                SetPWMDemand(DemandLevel, SpeedInByte(CInt(GetMaxSpeed())))
                Return SpeedInByte(CInt(GetMaxSpeed()))
            Else
                Return GetPWMDemand(DemandLevel)
            End If
        End Get
        Set(value As Short)
            ' Writes accept only 0-255 and apply the same rpm cap before storing.
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Demand value out of range.")
            If RegMode = RegulationMode.SPEED AndAlso SpeedInRPM(value) > GetMaxSpeed() Then
                SetPWMDemand(DemandLevel, SpeedInByte(CInt(GetMaxSpeed())))
            Else
                SetPWMDemand(DemandLevel, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Metric input is divided by AF_FACTOR_CUBIC_METER_PER_HOUR for airflow and multiplied by
    ''' AF_FACTOR_NEWTON_METERS for torque. Speed regulation has no metric conversion and throws
    ''' NotSupportedException, as does any unit type other than Percent, English and Metric.
    ''' </summary>
    Private Function ConvertDemandToBaseUnits(value As Single, fromUnits As UnitsType) As Single
        Select Case fromUnits
            Case UnitsType.Percent
                Return value / 100.0F * DemandMax
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                If RegMode = RegulationMode.CFM Then
                    Return value / AF_FACTOR_CUBIC_METER_PER_HOUR
                ElseIf RegMode = RegulationMode.TORQUE Then
                    Return value * AF_FACTOR_NEWTON_METERS
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    ''' <summary>
    ''' Metric output multiplies airflow by 1.699 and divides torque by 11.801, so 1100 becomes
    ''' 1868.9 and 28 becomes 2.37. Percent output divides by DemandMax, so a DemandMax of 0 yields
    ''' infinity or NaN.
    ''' </summary>
    Private Function ConvertDemandFromBaseUnits(value As Double, toUnits As UnitsType) As Double
        Select Case toUnits
            Case UnitsType.Percent
                Return value / DemandMax * 100
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                If RegMode = RegulationMode.CFM Then
                    Return value * 1.699F
                ElseIf RegMode = RegulationMode.TORQUE Then
                    Return value / 11.801F
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    Public Property MotorOffAtZeroDC() As Boolean
        Get
            Return GetMotorOffAtZeroDC()
        End Get
        Set(value As Boolean)
            SetMotorOffAtZeroDC(value)
        End Set
    End Property

    ''' <summary>
    ''' The hi-limit speed is a speed byte in every regulation mode, so it always uses the rpm
    ''' conversion, never airflow or torque.
    ''' </summary>
    Private Function GetMultHiLimitSpeed() As Short
        Return DemandInSpeedUnits(ByteValueAt("_nvCutOff"))
    End Function

    ''' <summary>
    ''' CByte throws OverflowException when the converted value exceeds 255; for example, 1500 rpm
    ''' in the low range is 257.8 and rounds to 258.
    ''' </summary>
    Private Sub SetMultHiLimitSpeed(value As Short)
        ByteValueAt("_nvCutOff") = CByte(SpeedInByte(value))
    End Sub

    ''' <summary>
    ''' Raw byte, matched against HiLimRateSlopes by GetMotorInfoTable.
    ''' </summary>
    Private Function GetMultHiLimitRate() As Integer
        Return Convert.ToInt16(ByteValueAt("_nvCutNL"))
    End Function

    ''' <summary>
    ''' Only the low 8 bits are kept, so 260 is stored as 4.
    ''' </summary>
    Private Sub SetMultHiLimitRate(value As Integer)
        ByteValueAt("_nvCutNL") = CByte(value And 255)
    End Sub

    ''' <summary>
    ''' _nvMinSpd uses the same speed-byte conversion and the same 255 limit on writes as the
    ''' hi-limit speed.
    ''' </summary>
    Private Function GetMultAuxOutLoSpeed() As Short
        Return DemandInSpeedUnits(ByteValueAt("_nvMinSpd"))
    End Function

    Private Sub SetMultAuxOutLoSpeed(value As Short)
        ByteValueAt("_nvMinSpd") = CByte(SpeedInByte(value))
    End Sub

    ''' <summary>
    ''' A zero _nvCfmScl reads as 0 instead of being passed to the division in CalcMultAuxOutBlink.
    ''' </summary>
    Private Function GetMultAuxOutBlink() As Single
        If ByteValueAt("_nvCfmScl") = 0 Then
            Return 0
        Else
            Return CalcMultAuxOutBlink(ByteValueAt("_nvCfmScl"))
        End If
    End Function

    ''' <summary>
    ''' Convert.ToByte rounds the computed byte and throws OverflowException above 255. With a 2200
    ''' airflow maximum in airflow mode, a blink value of 5 would need 4417.
    ''' </summary>
    Private Sub SetMultAuxOutBlink(value As Single)
        If value = 0 Then
            ByteValueAt("_nvCfmScl") = CByte(0)
        Else
            ByteValueAt("_nvCfmScl") = Convert.ToByte(CalcMultAuxOutBlink(value))
        End If
    End Sub

    ''' <summary>
    ''' The formula 2560 / (value * DemandConvFactor) is its own inverse, which is why both the
    ''' getter and the setter use it. With a 2200 airflow maximum, byte 100 reads as about 220.9,
    ''' and 220.9 writes back as 100. Results are capped at Short.MaxValue.
    ''' </summary>
    Public Overloads Function CalcMultAuxOutBlink(ByVal value As Single) As Single
        Dim blink As Single

        blink = CSng(2560 / (value * DemandConvFactor))
        If blink > CSng(Short.MaxValue) Then
            Return Short.MaxValue
        Else
            Return blink
        End If
    End Function

#Region "DSI Demand Byte"

    ''' <summary>
    ''' Raw default demand byte from _nvDefDmnd; unlike PWMDemand, no unit conversion or rpm cap is
    ''' applied.
    ''' </summary>
    Property DSIDemand() As Short
        Get
            Return CShort(ByteValueAt("_nvDefDmnd"))
        End Get
        Set(value As Short)
            ' Precondition:  value is between 0-255d inclusive
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Demand value out of range.")
            ByteValueAt("_nvDefDmnd") = CByte(value)
        End Set
    End Property

#End Region

#Region "OffDelays"

    ''' <summary>
    ''' Off delay is the high nibble of the same _nvDelFlg bytes that Rotation passes to GetRotation
    ''' and SetRotation. Writes shift the code left by 4 and merge with And 15 to keep the low
    ''' nibble, so code 3 into a byte of 1 gives 49. T0 has no off delay: the getter throws and the
    ''' setter ignores it.
    ''' </summary>
    Overloads Property OffDelay(tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T1
                    Return (CShort(ByteValueAt("_nvDelFlg1")) >> 4) And 15
                Case Tap.T2
                    Return (CShort(ByteValueAt("_nvDelFlg2")) >> 4) And 15
                Case Tap.T3
                    Return (CShort(ByteValueAt("_nvDelFlg4")) >> 4) And 15
                Case Tap.T4
                    Return (CShort(ByteValueAt("_nvDelFlg6")) >> 4) And 15
                Case Tap.T5
                    Return (CShort(ByteValueAt("_nvDelFlg12")) >> 4) And 15
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Short)
            ' Precondition:  value is between 0-15 inclusive
            If value < 0 Or value > 15 Then Throw New UserMemoryException("OffDelay value out of range.")
            Dim b As Byte = CByte((value << 4))
            Select Case tapNo
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = b Or (ByteValueAt("_nvDelFlg1") And 15)
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = b Or (ByteValueAt("_nvDelFlg2") And 15)
                    ByteValueAt("_nvDelFlg3") = b Or (ByteValueAt("_nvDelFlg3") And 15)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = b Or (ByteValueAt("_nvDelFlg4") And 15)
                        ByteValueAt("_nvDelFlg5") = b Or (ByteValueAt("_nvDelFlg5") And 15)
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = b Or (ByteValueAt("_nvDelFlg4") And 15)
                        ByteValueAt("_nvDelFlg5") = b Or (ByteValueAt("_nvDelFlg5") And 15)
                    End If
                Case Tap.T4
                    ByteValueAt("_nvDelFlg6") = b Or (ByteValueAt("_nvDelFlg6") And 15)
                    ByteValueAt("_nvDelFlg7") = b Or (ByteValueAt("_nvDelFlg7") And 15)
                    ByteValueAt("_nvDelFlg8") = b Or (ByteValueAt("_nvDelFlg8") And 15)
                    ByteValueAt("_nvDelFlg9") = b Or (ByteValueAt("_nvDelFlg9") And 15)
                    ByteValueAt("_nvDelFlg10") = b Or (ByteValueAt("_nvDelFlg10") And 15)
                    ByteValueAt("_nvDelFlg11") = b Or (ByteValueAt("_nvDelFlg11") And 15)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = b Or (ByteValueAt("_nvDelFlg12") And 15)
                        ByteValueAt("_nvDelFlg13") = b Or (ByteValueAt("_nvDelFlg13") And 15)
                        ByteValueAt("_nvDelFlg14") = b Or (ByteValueAt("_nvDelFlg14") And 15)
                        ByteValueAt("_nvDelFlg15") = b Or (ByteValueAt("_nvDelFlg15") And 15)
                        ByteValueAt("_nvDelFlg16") = b Or (ByteValueAt("_nvDelFlg16") And 15)
                        ByteValueAt("_nvDelFlg17") = b Or (ByteValueAt("_nvDelFlg17") And 15)
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = b Or (ByteValueAt("_nvDelFlg12") And 15)
                        ByteValueAt("_nvDelFlg13") = b Or (ByteValueAt("_nvDelFlg13") And 15)
                        ByteValueAt("_nvDelFlg14") = b Or (ByteValueAt("_nvDelFlg14") And 15)
                        ByteValueAt("_nvDelFlg15") = b Or (ByteValueAt("_nvDelFlg15") And 15)
                        ByteValueAt("_nvDelFlg16") = b Or (ByteValueAt("_nvDelFlg16") And 15)
                        ByteValueAt("_nvDelFlg17") = b Or (ByteValueAt("_nvDelFlg17") And 15)
                    End If
            End Select
        End Set
    End Property

#End Region

#Region "Num Pulses"

    ''' <summary>
    ''' Raw pulse-count byte in _nvN_Pulses; writes outside 0-255 throw UserMemoryException.
    ''' </summary>
    Property NumPulses() As Short
        Get
            Return CShort(ByteValueAt("_nvN_Pulses"))
        End Get
        Set(value As Short)
            ' Precondition:  value is between 0-255d inclusive
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Number of Pulses value out of range.")
            ByteValueAt("_nvN_Pulses") = CByte(value)
        End Set
    End Property

#End Region

#Region "Current Limiter"

    ''' <summary>
    ''' Public face of the _nvCutOff speed byte; writes carry the 255-byte limit of
    ''' SetMultHiLimitSpeed.
    ''' </summary>
    Public Property MultHiLimitSpeed() As Short
        Get
            Return GetMultHiLimitSpeed()
        End Get
        Set(value As Short)
            SetMultHiLimitSpeed(value)
        End Set
    End Property

    Public Property MultHiLimitRate() As Integer
        Get
            Return GetMultHiLimitRate()
        End Get
        Set(value As Integer)
            SetMultHiLimitRate(value)
        End Set
    End Property

#End Region

#Region "Aux Output"

    Public Property MultAuxOutLoSpeed() As Short
        Get
            Return GetMultAuxOutLoSpeed()
        End Get
        Set(value As Short)
            SetMultAuxOutLoSpeed(value)
        End Set
    End Property

    ''' <summary>
    ''' Blink value in user units over _nvCfmScl; a change to AirflowDemandMax re-encodes the stored
    ''' byte so this value is kept.
    ''' </summary>
    Public Property MultAuxOutBlink() As Single
        Get
            Return GetMultAuxOutBlink()
        End Get
        Set(value As Single)
            SetMultAuxOutBlink(value)
        End Set
    End Property

#End Region

#Region "Feedback Constants"

    ''' <summary>
    ''' Only 0-255 is accepted. The letter maps to _nvFbkKp, _nvFbkKd or _nvFbkKi, and any other
    ''' letter throws InvalidDataException.
    ''' </summary>
    Property FeedbackConstant(Constant As FeedbackConstantLetter) As Short
        Get
            Return GetFeedbackConstant(Constant)
        End Get
        Set(Value As Short)
            If Value < 0 Or Value > 255 Then Throw New UserMemoryException("Demand value out of range.")
            SetFeedbackConstant(Constant, Value)
        End Set
    End Property

#End Region

#Region "Demand Constants Airflow"
    ''' <summary>
    ''' Airflow demand constants in decoded form. Each letter has its own byte or word encoding, and
    ''' writes are clamped rather than rejected.
    ''' </summary>
    Property [DemandConstant_Airflow](Constant As ConstantLetter) As Double
        Get
            Return GetDemandConstant(Constant)
        End Get
        Set(Value As Double)
            SetDemandConstant(Constant, Value)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Report text from T1's rotation only; any other direction gives Nothing.
    ''' </summary>
    Public ReadOnly Property RptDirOfRotation() As String
        Get
            Select Case Rotation(Tap.T1)
                Case Rotation_Direction.CW
                    Return "CW"
                Case Rotation_Direction.CCW
                    Return "CCW"
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Active taps show the off-delay code as text, for example code 1 as 30 and code 6 as 120, and
    ''' codes without a case show 0. Output taps show Output for T4 and +12v for T5, and inactive
    ''' taps show an empty string.
    ''' </summary>
    Public ReadOnly Property RptOffDelay(tapNo As Tap) As String
        Get

            If TapActive(tapNo) = TapState.active Then
                Select Case OffDelay(tapNo)
                    Case 0
                        Return "0"
                    Case 1
                        Return "30"
                    Case 2
                        Return "45"
                    Case 3
                        Return "60"
                    Case 5
                        Return "90"
                    Case 6
                        Return "120"
                    Case Else
                        Return "0"
                End Select
            ElseIf TapActive(tapNo) = TapState.output Then
                If tapNo = Tap.T4 Then
                    Return "Output"
                ElseIf tapNo = Tap.T5 Then
                    Return "+12v"
                Else
                    Return ""
                End If
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Active taps show the stored demand byte as a percent of 255 with two decimals, so 128 gives
    ''' 50.20; a zero byte shows an empty string.
    ''' </summary>
    Public Overloads ReadOnly Property RptPctFullOutput(tapNo As Tap) As String
        Get
            If TapActive(tapNo) = TapState.active Then
                If CSng(Demand(tapNo)) <> 0 Then
                    Return Format(Demand(tapNo) / 255 * 100, "0.00")
                Else
                    Return ""
                End If
            ElseIf TapActive(tapNo) = TapState.output Then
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

        End Get
    End Property

    ''' <summary>
    ''' Together with DemandShiftFactor (2 ^ -8 = 1/256) and DemandSpeedFactor, this sets the speed
    ''' scale: byte = rpm / DemandScaleFactor * DemandSpeedFactor / 256.
    ''' </summary>
    Public ReadOnly Property DemandScaleFactor() As Short
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property DemandShiftFactor() As Short
        Get
            Return -8
        End Get
    End Property

    ''' <summary>
    ''' The high range's factor of 22 is half the low range's 44, so the same byte means twice the
    ''' rpm: byte 100 is about 582 rpm in the low range and 1164 rpm in the high range.
    ''' </summary>
    Public ReadOnly Property DemandSpeedFactor() As Short
        Get
            If SpeedRange = Speed_Range.Low Then
                ' For 1/3 HP 3.0 motor, Low Speed Range = 44
                Return 44
            ElseIf SpeedRange = Speed_Range.High Then
                ' For 1/3 HP 3.0 motor, High Speed Range = 22
                Return 22
            Else
                Return 44
            End If
        End Get
    End Property

#Region "Output State"

    ''' <summary>
    ''' Output mode is the 3-bit code in bits 0-2 of _nvFlg3. Codes 1 and 5 have no mode and throw
    ''' InvalidEnumArgumentException.
    ''' </summary>
    Private Function GetOutputMode() As Output_Mode
        Select Case ByteValueAt("_nvFlg3") And 7
            Case 0  ' OFF
                Return Output_Mode.Output_OFF
            Case 2  ' BLINK
                Return Output_Mode.Output_Blink
            Case 3  ' TACH
                Return Output_Mode.Output_Tach
            Case 4  ' LIM-
                Return Output_Mode.Output_Limit_Under_Speed
            Case 6  ' LIM+/-
                Return Output_Mode.Output_Limit_Over_Under_Speed
            Case 7  ' LIM+
                Return Output_Mode.Output_Limit_Over_Speed
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function

    Private Sub SetOutputMode(mode As Output_Mode)
        ' Clearing first lets the Or below set the exact code. Output_OFF and Output_Hall both
        ' leave the code at 0, which reads back as Output_OFF, and the other bits of _nvFlg3, such
        ' as the DSI timeout bit, are kept.
        ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") And 248) ' Clear bit 0-2 (Output Options)
        Select Case mode
            Case Output_Mode.Output_OFF
            Case Output_Mode.Output_Blink
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or 2)
            Case Output_Mode.Output_Tach
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or 3)
            Case Output_Mode.Output_Limit_Under_Speed
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or 4)
            Case Output_Mode.Output_Limit_Over_Under_Speed
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or 6)
            Case Output_Mode.Output_Limit_Over_Speed
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or 7)
            Case Output_Mode.Output_Hall
                ' No Code Here
        End Select
    End Sub

#End Region

#Region "Motor Info"

    ''' <summary>
    ''' Appends one Caption/Value row to a table built by GetMotorInfoTable.
    ''' </summary>
    Private Sub AddMotorInfoRow(dt As DataTable, caption As String, val As String)
        Dim dr As DataRow = dt.NewRow
        dr("Caption") = caption
        dr("Value") = val
        dt.Rows.Add(dr)
    End Sub

#End Region

#Region "DSI Timeout _nvFlg3"

    Private Function GetDSITimeout() As Timeout_Mode
        ' Bit 4 of _nvFlg3 set means timeout on. The setter ORs in 16 or ANDs with 239, leaving
        ' the output-mode bits alone.
        If (ByteValueAt("_nvFlg3") And 16) = 0 Then Return Timeout_Mode.Timeout_OFF Else Return Timeout_Mode.Timeout_ON
    End Function

    Private Sub SetDSITimeout(mode As Timeout_Mode)
        Select Case mode
            Case Timeout_Mode.Timeout_ON
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or 16)
            Case Timeout_Mode.Timeout_OFF
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") And 239)
        End Select
    End Sub

#End Region

#Region "Speed Range _nvMFlg1"

    ''' <summary>
    ''' Bit 5 of _nvMFlg1 clear means Low and set means High. The result picks GetMaxSpeed's limit
    ''' and DemandSpeedFactor.
    ''' </summary>
    Public Function GetSpeedRange() As Speed_Range
        If ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 5) Then
            Return Speed_Range.Low
        Else
            Return Speed_Range.High
        End If
    End Function

    ''' <summary>
    ''' A Speed_Range value other than Low or High leaves the flag unchanged.
    ''' </summary>
    Public Sub SetSpeedRange(Range As Speed_Range)
        Select Case Range
            Case Speed_Range.Low
                ' Clear bit 5 of _nvMFlg1
                ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 5)
            Case Speed_Range.High
                ' Set bit 5 of _nvMFlg1
                ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 5)
        End Select
    End Sub

#End Region

#Region "Demand Floor Value _nvFan1"

    ''' <summary>
    ''' The low nibble of _nvFan1 counts steps of DemandFloorFactor. The product times 255 is
    ''' treated as a demand byte and passed to ProperDemand to get user units.
    ''' </summary>
    Private Function GetDemandFloor() As Short
        Dim df As Single = CSng((ByteValueAt("_nvFan1") And 15)) * DemandFloorFactor
        Return ProperDemand(CShort(df * 255))
    End Function

    Private Sub SetDemandFloor(value As Short)
        'Max Facor is 1/15. Magic number 15 is the lower nibble set for _nvFan1
        Dim df As Short = CShort(Math.Min((ProperDemandInByte(value) / 255.0F) / DemandFloorFactor, 15))
        ' The step count is the floor's byte fraction divided by DemandFloorFactor, capped at 15
        ' and rounded by CShort. The low nibble is cleared before the count is ORed in, and the
        ' upper nibble of _nvFan1 is kept.
        ByteValueAt("_nvFan1") = CByte((((ByteValueAt("_nvFan1")) And 240)))
        ByteValueAt("_nvFan1") = CByte(((ByteValueAt("_nvFan1")) Or df))
    End Sub

#End Region

#Region "FeedbackConstant _nvFbk*"

    Private Function GetFeedbackConstant(Constant As FeedbackConstantLetter) As Short
        Return Convert.ToInt16(ByteValueAt(LookupFeedbackConstantTag(Constant)))
    End Function

    Private Sub SetFeedbackConstant(Constant As FeedbackConstantLetter, value As Short)
        ByteValueAt(LookupFeedbackConstantTag(Constant)) = CByte(value)
    End Sub

    ''' <summary>
    ''' Shared, so it needs no instance; letters other than Kp, Kd and Ki throw
    ''' InvalidDataException.
    ''' </summary>
    Private Shared Function LookupFeedbackConstantTag(constant As UserMemory.FeedbackConstantLetter) As String
        Select Case constant
            Case FeedbackConstantLetter.Kp : Return "_nvFbkKp"
            Case FeedbackConstantLetter.Kd : Return "_nvFbkKd"
            Case FeedbackConstantLetter.Ki : Return "_nvFbkKi"
            Case Else
                Throw New IO.InvalidDataException("Invalid feedback constant letter value")
        End Select
    End Function

#End Region

#Region "[Demand Constant] _nvA1,2,3,4"

    ''' <summary>
    ''' Decodes each constant from its stored form: A1 = byte / 255 + 1 (range 1 to 2), A2 = byte /
    ''' 255 (range 0 to 1), and A4 = byte * 2 / 255 (range 0 to 2).
    ''' </summary>
    Private Function GetDemandConstant(constant As UserMemory.ConstantLetter) As Double
        Select Case constant
            Case ConstantLetter.A1 : Return (ByteValueAt(LookupDemandConstantTag(constant)) / CDbl(255)) + 1
            Case ConstantLetter.A2 : Return ByteValueAt(LookupDemandConstantTag(constant)) / CDbl(255)
            Case ConstantLetter.A3
                ' A3 is a 16-bit word split into upper and lower bytes. Since upper / 16 + lower /
                ' 4096 equals word / 4096, the exponential is 4 ^ (word / 4096), so A3 = 4 ^
                ' -(word / 4096). A word of 8192 gives 1/16 = 0.0625, and a word of 0 gives 1.
                Dim word As Integer = WordValueAt(LookupDemandConstantTag(constant))
                Dim a3Lower As Short = CShort((word And 255))
                Dim a3Upper As Short = CShort(((word And 65280) >> 8))
                Dim denom As Double = Math.Exp((a3Upper / CDbl(16) + a3Lower / CDbl(4096)) * 2 * Math.Log(2))
                If denom = 0 Then
                    Return 1
                Else
                    Return 1 / denom
                End If
            Case ConstantLetter.A4
                Return (ByteValueAt(LookupDemandConstantTag(constant)) * CDbl(2)) / CDbl(255)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select

    End Function

    ''' <summary>
    ''' Each constant is clamped into its encodable range instead of rejected, then encoded with
    ''' CShort rounding. A1 is clamped to 1-2 and stored as (value - 1) * 255, so 1.5 gives 128 and
    ''' reads back as 1.502.
    ''' </summary>
    Private Sub SetDemandConstant(constant As UserMemory.ConstantLetter, value As Double)
        'Pre:  0 < A1 < 2
        '      0 < A2 < 1
        '      0 > A3 > .001
        '      0 < A4 < 2

        Select Case constant
            Case ConstantLetter.A1
                If value > 2 Then
                    value = 2
                ElseIf value < 1 Then
                    value = 1
                End If
                Dim encoded As Short = CShort((value - 1) * 255)
                ByteValueAt(LookupDemandConstantTag(constant)) = CByte(((encoded) And 255))
            Case ConstantLetter.A2
                If value > 1 Then
                    value = 1
                ElseIf value < 0 Then
                    value = 0
                End If
                Dim encoded As Short = CShort(value * 255)
                ByteValueAt(LookupDemandConstantTag(constant)) = CByte(((encoded) And 255))
            ' A3 is clamped to the constructor's bounds and stored as 4096 * log4(1 / value).
            ' 1.0E-03 gives 20410 and 2.34E-10 gives 65521, so the lower clamp keeps the word
            ' within 16 bits.
            Case ConstantLetter.A3
                If value > 1.0E-03 Then
                    value = 1.0E-03
                ElseIf value < 2.34E-10 Then
                    value = 2.34E-10
                End If
                Dim encodedWord As Integer = CInt(Math.Log(1 / value) / Math.Log(2) / 2 * 4096)
                WordValueAt(LookupDemandConstantTag(constant)) = encodedWord And &HFFFF
            ' A4 is clamped to 0-2 and stored as value * 255 / 2, so 1.0 gives 127.5, rounded to
            ' 128, which reads back as 1.004.
            Case ConstantLetter.A4
                If value > 2 Then
                    value = 2
                ElseIf value < 0 Then
                    value = 0
                End If
                Dim encoded As Short = CShort(value * 255 / 2)
                ByteValueAt(LookupDemandConstantTag(UserMemory.ConstantLetter.A4)) = CByte(((encoded) And 255))
        End Select
    End Sub

    ''' <summary>
    ''' Letters other than A1-A4 throw InvalidDataException. GetDemandConstant calls it only after
    ''' matching one of the four letters.
    ''' </summary>
    Private Shared Function LookupDemandConstantTag(constant As UserMemory.ConstantLetter) As String
        Select Case constant
            Case ConstantLetter.A1 : Return "_nvA1"
            Case ConstantLetter.A2 : Return "_nvA2"
            Case ConstantLetter.A3 : Return "_nvA3"
            Case ConstantLetter.A4 : Return "_nvA4"
            Case Else : Throw New IO.InvalidDataException("Invalid demand constant letter value")
        End Select
    End Function


#End Region

#Region "MAX AIRFLOW [_nvMaxCFM _nvCfmScl]"

    ''' <summary>
    ''' Raw word; the zero fallback is applied by AirflowDemandMax, not here.
    ''' </summary>
    Private Function GetAirflowDemandMax() As Short
        Return WordValueAt("_nvMaxCFM")
    End Function

    ''' <summary>
    ''' The blink value is read before _nvMaxCFM changes because, in airflow regulation,
    ''' DemandConvFactor depends on the maximum. It is then re-encoded with the new factor so the
    ''' blink setting is kept: halving the maximum from 2200 to 1100 turns byte 100 (about 220.9
    ''' blinks) into 50. Results over 255 store 255 and a zero blink stores 0. A failure in the byte
    ''' write is shown in a message box after the new maximum is already written.
    ''' </summary>
    Private Sub SetAirflowDemandMax(value As Short)
        Dim currentBlink As Single = MultAuxOutBlink
        Dim desiredBlink As Single = 0
        WordValueAt("_nvMaxCFM") = value
        If currentBlink <> 0 Then
            desiredBlink = CalcMultAuxOutBlink(currentBlink)
        End If

        Try

            If desiredBlink > 255 Then
                ByteValueAt("_nvCfmScl") = 255
            Else
                ByteValueAt("_nvCfmScl") = CByte(desiredBlink)
            End If
        Catch ex As Exception
            MsgBox("There was a problem setting Airflow Demand Max. Updating will continue after clicking OK." & vbCr & "Message: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
