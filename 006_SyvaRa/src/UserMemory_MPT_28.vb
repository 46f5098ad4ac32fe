''' <summary>
''' Maps one motor product's user-settable memory image onto typed properties, reading and writing
''' bytes that are looked up by name through ByteValueAt in a memory map loaded from an XML
''' resource. Per-tap settings (demand, delays, slew rates, rotation) read one representative slot
''' per tap but write a whole group of slots, and under DC control power the T2 and T4 writes also
''' fill the slot groups that T3 and T5 would otherwise own. Taps works out a tap count from which
''' speed slots are nonzero. TapActive uses that count to classify each tap, and the Rpt* properties
''' and GetMotorInfo use TapActive to decide what to print. Operating-mode and regulation-mode
''' properties share the bits of _nvFlg1, so their setters clear sibling bits before setting their
''' own.
''' </summary>
Public Class UserMemory_MPT_28
    Inherits UserMemory
    ''' <summary>
    ''' Exponent of the power of two in SpeedInRPM's divisor; 2 gives a divisor factor of 4.
    ''' </summary>
    Private _spdShift As Integer = 2
    ''' <summary>
    ''' Multiplier in SpeedInRPM's numerator.
    ''' </summary>
    Private _spdScale As Integer = 3
    ''' <summary>
    ''' Sixteen entries indexed by a 4-bit delay nibble, so every value OnDelay or OffDelay can
    ''' return (0 to 15) is a valid index. RptOnDelay and RptOffDelay both scale by this same table.
    ''' </summary>
    Private arrOffDelayScale() As Byte = {0, 5, 7, 9, 12, 15, 20, 27, 36, 47, 63, 83, 110, 145, 193, 255}

    ''' <summary>
    ''' Same product type that the constructor passes to MemoryMap and NewSecondaryMemory, so the
    ''' map, the secondary memory and this identifier stay consistent.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return ProductTypes.MPT_28
        End Get
    End Property

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Path is handed only to MemoryMap; the base constructor always receives an empty path.
    ''' </summary>
    Public Sub New(Optional ByVal Path As String = "")
        ' Order matters after this call: the buffer is cleared, then Map is assigned, then
        ' InitDefaults runs and reads Me.Map.EETable, so moving InitDefaults above the Map
        ' assignment would leave it without a table. Any m_vEE byte that no map row writes keeps
        ' the zero from the clear.
        MyBase.New("")
        'clear array
        Array.Clear(Me.m_vEE, 0, Me.m_vEE.Length)
        'Load Memory Map from XML Resource
        Me.Map = New MemoryMap(ProductTypes.MPT_28, Path)

        'initialize memory with default values from memory map
        InitDefaults()
        ' Each new instance gets its own GUID. The 230v default below is stored straight into
        ' m_PgmVolts, so unlike the ProgramExpectedVoltage setter it does not call
        ' SetMotorVoltage.
        Me.GUID_ee = Guid.NewGuid()

        'setup default program expected voltage
        Me.m_PgmVolts = "230v"


        ' Secondary memory is built for the same product type with a full read type; the profile
        ' collection and MemoryMapType 5 are set after it, and GUID updates are enabled last.
        Me.m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.MPT_28, SecondaryUserMemory.ReadType.Full)

        'Initialize Read Capabilities
        Me.m_profiles = New ProfileCollection5P0()

        'setup which memory map is used in the program
        MemoryMapType = 5
        Me.blnAllowGUIDUpdate = True
    End Sub
#End Region

#Region " Functions "
    ''' <summary>
    ''' Getter defers to RegMode; setter touches only bits 3 (CFM) and 4 (speed) of _nvFlg1.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return Me.RegMode = RegulationMode.CFM
        End Get
        Set(ByVal value As Boolean)
            ' When CFM mode is not allowed, bit 3 is cleared whatever value was requested, so the
            ' property can only be switched off in that case.
            If Me.Constant_CFM_Mode_Allowed Then
                If value = True Then
                    ' And binds tighter than Or: &HE7 clears bits 3 and 4, then bit 3 is set, so
                    ' this setter never leaves CFM and speed regulation both set. Example: &H1D
                    ' And &HE7 = &H05, Or &H8 = &H0D.
                    Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HE7 Or &H8
                Else
                    ' Clears bit 3 only; bit 4 (speed regulation) is left as it was.
                    Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HF7
                End If
            Else
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HF7
            End If

        End Set
    End Property

    ''' <summary>
    ''' Mirror of Constant_CFM_Mode using bit 4 (&amp;H10) in the same byte, so setting one
    ''' regulation mode true clears the other.
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return Me.RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal value As Boolean)
            If Me.Constant_Speed_Mode_Allowed Then
                If value = True Then
                    ' Clears bits 3 and 4 then sets bit 4. Example: &H0D And &HE7 = &H05, Or &H10
                    ' = &H15.
                    Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HE7 Or &H10
                Else
                    Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HEF
                End If
            Else
                ' Not allowed: bit 4 is cleared regardless of the requested value.
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HEF
            End If
        End Set
    End Property

    'BEGIN MPT 28 SPECIFIC CODE SECTION
    '--------------------------------------

    ''' <summary>
    ''' Represents Tap specific Torque.
    ''' </summary>
    ''' <param name="tapNo">The motor tap (T0-T5) of interest.</param>
    ''' <value>0 to 255.  Does not affect motor speeds.</value>
    ''' <returns>An unsigned byte.</returns>
    Default Public Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get
            ' Reads the first slot of each group the setter fills: T3 reads _nvSpd4, T4 reads
            ' _nvSpd6 and T5 reads _nvSpd12. Under DC power those slots are written by the T2 and
            ' T4 setters.
            Select Case tapNo
                Case Tap.T0
                    Return ByteValueAt("_nvSpd0")
                Case Tap.T1
                    Return ByteValueAt("_nvSpd1")
                Case Tap.T2
                    Return ByteValueAt("_nvSpd2")
                Case Tap.T3
                    Return ByteValueAt("_nvSpd4")
                Case Tap.T4
                    Return ByteValueAt("_nvSpd6")
                Case Tap.T5
                    Return ByteValueAt("_nvSpd12")
                Case Else
                    ' Any tap outside T0 to T5 raises InvalidEnumArgumentException on read.
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As Short)
            ' The range check must come before the Byte conversion on the next line, since
            ' narrowing a Short above 255 or below 0 to Byte raises an overflow rather than this
            ' clearer exception.
            If value < 0 Or value > 255 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Torque value out of range.")
            Dim Val As Byte = value
            ' There is no Case Else, so an unlisted tap value is silently ignored on write.
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvSpd0") = Val
                Case Tap.T1
                    ByteValueAt("_nvSpd1") = Val
                ' T2 owns _nvSpd2 and _nvSpd3. Under DC it also fills _nvSpd4 and _nvSpd5.
                ' Example: under DC, Demand(T2) = 128 sets _nvSpd2 through _nvSpd5 to 128, and
                ' Demand(T3) then reads 128.
                Case Tap.T2
                    ByteValueAt("_nvSpd2") = Val
                    ByteValueAt("_nvSpd3") = Val
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = Val
                        ByteValueAt("_nvSpd5") = Val
                    End If
                Case Tap.T3
                    ' Under DC a T3 write changes nothing; T3's slots only move when T2 is
                    ' written.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T2 settings above.
                    Else
                        ByteValueAt("_nvSpd4") = Val
                        ByteValueAt("_nvSpd5") = Val
                    End If
                ' T4 owns _nvSpd6 through _nvSpd11 and, under DC, also _nvSpd12 through _nvSpd17
                ' (T5's group).
                Case Tap.T4
                    ByteValueAt("_nvSpd6") = Val
                    ByteValueAt("_nvSpd7") = Val
                    ByteValueAt("_nvSpd8") = Val
                    ByteValueAt("_nvSpd9") = Val
                    ByteValueAt("_nvSpd10") = Val
                    ByteValueAt("_nvSpd11") = Val
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd12") = Val
                        ByteValueAt("_nvSpd13") = Val
                        ByteValueAt("_nvSpd14") = Val
                        ByteValueAt("_nvSpd15") = Val
                        ByteValueAt("_nvSpd16") = Val
                        ByteValueAt("_nvSpd17") = Val
                    End If
                Case Tap.T5
                    ' Under DC, T5 writes are no-ops because T4 already covers _nvSpd12 through
                    ' _nvSpd17.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'The tap already handled by T4 above.
                    Else
                        ByteValueAt("_nvSpd12") = Val
                        ByteValueAt("_nvSpd13") = Val
                        ByteValueAt("_nvSpd14") = Val
                        ByteValueAt("_nvSpd15") = Val
                        ByteValueAt("_nvSpd16") = Val
                        ByteValueAt("_nvSpd17") = Val
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Enables or disables the motor for Discrete Speed Command operation.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>High Current Demand will cause voltage to lower.</remarks>
    Protected Overrides Property Discrete_Mode() As Boolean
        Get
            ' x = (x Or &H2) is true exactly when bit 1 is already set; the other bits do not
            ' affect the result.
            Return (Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2))
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Clearing bits 0 to 2 first makes discrete, PWM and serial mutually exclusive.
                ' Example: &H0D And &HF8 = &H08, then Or &H2 = &H0A.
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HF8
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") Or &H2
            Else
                ' Turning discrete off clears bit 1 only, leaving bits 0 and 2 untouched.
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HFD
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed full-output torque in lb-ft chosen by Horsepower. Any horsepower not listed
    ''' gives 0.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Dim TorqueInLBFT As Double

        Select Case Horsepower
            Case HP.One
                TorqueInLBFT = 80
            Case HP.OneHalf
                TorqueInLBFT = 40
            Case HP.ThreeQuarter
                TorqueInLBFT = 60
            Case HP.OneThird
                TorqueInLBFT = 27
            Case Else
                TorqueInLBFT = 0
        End Select

        Return TorqueInLBFT
    End Function

    ''' <summary>
    ''' The appInputVoltage argument does not affect the result. The lowest set bit among bits 0 to
    ''' 3 of _nvFeatureSet2 decides the count. Example: &amp;H0C has bit 2 as its lowest set bit,
    ''' giving 3; &amp;H00 gives 5.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
        Dim NumTaps As Short
        Dim bitZeroValue As Boolean
        Dim bitOneValue As Boolean
        Dim bitTwoValue As Boolean
        Dim bitThreeValue As Boolean

        ' Each masked value is converted to Boolean, so any nonzero result counts as the bit being
        ' set.
        bitZeroValue = ByteValueAt("_nvFeatureSet2") And &H1
        bitOneValue = ByteValueAt("_nvFeatureSet2") And &H2
        bitTwoValue = ByteValueAt("_nvFeatureSet2") And &H4
        bitThreeValue = ByteValueAt("_nvFeatureSet2") And &H8

        If bitZeroValue Then
            NumTaps = 1
        ElseIf bitOneValue Then
            NumTaps = 2
        ElseIf bitTwoValue Then
            NumTaps = 3
        ElseIf bitThreeValue Then
            NumTaps = 4
        Else
            NumTaps = 5
        End If

        Return NumTaps
    End Function

    ''' <summary>
    ''' Represents the operating mode chosen for the motor.
    ''' </summary>
    ''' <value>A UsermemoryOpMode_* constant.</value>
    ''' <returns>A UsermemoryOpMode_* constant</returns>
    ''' <remarks>High current demand and current limiting will affect voltage.</remarks>
    Public Overrides Property OpMode() As OperatingMode
        Get
            ' Checks run in the order PWM, discrete, serial. Because each mode setter clears bits
            ' 0 to 2 before setting its own bit, normally at most one is set. With none set, the
            ' getter reports NORUN.
            If PWM_Mode = True Then
                Return OperatingMode.PWM
            ElseIf Discrete_Mode = True Then
                Return OperatingMode.TSTAT
            ElseIf Serial_Input_Mode = True Then
                Return OperatingMode.SERIAL
            Else
                Return OperatingMode.NORUN
            End If
        End Get
        Set(ByVal value As OperatingMode)
            ' Each case turns the other two modes off before turning its own on. Any value other
            ' than PWM, TSTAT or SERIAL clears all three bits, and the getter then reads NORUN.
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

    ''' <summary>
    ''' Controls whether the output value changes when input changes.  Useful for certain
    ''' programming procedures.  Output will not change when input changes if Output_OFF.
    ''' </summary>
    ''' <value>An Output_Mode constant, either Output_OFF or Output_ON.</value>
    ''' <remarks>Does not affect expected voltage.</remarks>
    Public Overrides Property OutputState() As Output_Mode
        Get
            ' GetOutputMode and SetOutputMode work on the two low bits of _nvFlg3.
            Return Me.GetOutputMode()
        End Get
        Set(ByVal value As Output_Mode)
            SetOutputMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Copy A covers &amp;H24 = 36 bytes starting at &amp;H0176 = 374. This Short equals the
    ''' High/Low byte pair below (&amp;H00, &amp;H24).
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            Return &H24
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return &H24
        End Get
    End Property

    ''' <summary>
    ''' Together with the low byte &amp;H76, this gives copy A's start offset of &amp;H0176.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return &H1
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return &H76
        End Get
    End Property

    ''' <summary>
    ''' Copy B covers 6 bytes starting at &amp;H019A = 410, which is 374 + 36, so B begins on the
    ''' byte right after A ends.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
            Return &H6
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
            Return &H1
        End Get
    End Property

    ''' <summary>
    ''' Together with the high byte &amp;H1 above, this gives copy B's start offset of &amp;H019A.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return &H9A
        End Get
    End Property

    ''' <summary>
    ''' Enables or disables the motor for PWM Control mode by writing only the two
    ''' bits that are required to 1 in an otherwise unknown state.  If the device were
    ''' restricted to PWM and nothing else then you would want to write the whole byte.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>If the motor is PWM only the setting of this register cannot
    ''' be changed.  High tap current will cause voltage to drop.</remarks>
    Protected Overrides Property PWM_Mode() As Boolean
        Get
            ' PWM reads true only when bit 0 is set and bit 1 is clear. If both bits are set, this
            ' returns False while Discrete_Mode returns True.
            If (Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H1) AndAlso (Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H2))) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Same clear-then-set pattern as the other mode setters: bits 0 to 2 are cleared,
                ' then only bit 0 is set.
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HF8
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") Or &H1
            Else
                ' Turning PWM off clears bit 0 alone.
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HFE
            End If
        End Set
    End Property

    ''' <summary>
    ''' Direction is decoded by GetRotation from the same representative _nvDelFlg byte per tap that
    ''' OffDelay reads its high nibble from.
    ''' </summary>
    Public Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
        Get
            Select Case tapNo
                Case Tap.T0
                    Return Me.GetRotation(ByteValueAt("_nvDelFlg0"))
                Case Tap.T1
                    Return Me.GetRotation(ByteValueAt("_nvDelFlg1"))
                Case Tap.T2
                    Return Me.GetRotation(ByteValueAt("_nvDelFlg2"))
                Case Tap.T3
                    Return Me.GetRotation(ByteValueAt("_nvDelFlg4"))
                Case Tap.T4
                    Return Me.GetRotation(ByteValueAt("_nvDelFlg6"))
                Case Tap.T5
                    Return Me.GetRotation(ByteValueAt("_nvDelFlg12"))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Rotation_Direction)
            Select Case tapNo
                Case Tap.T0
                    ' T0 and T1 both also rewrite _nvVspFlgs, so whichever of the two was set last
                    ' decides that byte's direction.
                    ByteValueAt("_nvDelFlg0") = Me.SetRotation(ByteValueAt("_nvDelFlg0"), Value)
                    ByteValueAt("_nvVspFlgs") = Me.SetRotation(ByteValueAt("_nvVspFlgs"), Value)
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = Me.SetRotation(ByteValueAt("_nvDelFlg1"), Value)
                    ByteValueAt("_nvVspFlgs") = Me.SetRotation(ByteValueAt("_nvVspFlgs"), Value)
                Case Tap.T2
                    ' The fan-out matches Demand: T2 covers flags 2 and 3, plus 4 and 5 under DC.
                    ByteValueAt("_nvDelFlg2") = Me.SetRotation(ByteValueAt("_nvDelFlg2"), Value)
                    ByteValueAt("_nvDelFlg3") = Me.SetRotation(ByteValueAt("_nvDelFlg3"), Value)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = Me.SetRotation(ByteValueAt("_nvDelFlg4"), Value)
                        ByteValueAt("_nvDelFlg5") = Me.SetRotation(ByteValueAt("_nvDelFlg5"), Value)
                    End If
                Case Tap.T3
                    ' Under DC, a T3 write does nothing; T3's flags only follow T2.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T2 settings above.
                    Else
                        ByteValueAt("_nvDelFlg4") = Me.SetRotation(ByteValueAt("_nvDelFlg4"), Value)
                        ByteValueAt("_nvDelFlg5") = Me.SetRotation(ByteValueAt("_nvDelFlg5"), Value)
                    End If
                Case Tap.T4
                    ' T4 covers _nvDelFlg6 through _nvDelFlg11, and under DC also T5's _nvDelFlg12
                    ' through _nvDelFlg17.
                    ByteValueAt("_nvDelFlg6") = Me.SetRotation(ByteValueAt("_nvDelFlg6"), Value)
                    ByteValueAt("_nvDelFlg7") = Me.SetRotation(ByteValueAt("_nvDelFlg7"), Value)
                    ByteValueAt("_nvDelFlg8") = Me.SetRotation(ByteValueAt("_nvDelFlg8"), Value)
                    ByteValueAt("_nvDelFlg9") = Me.SetRotation(ByteValueAt("_nvDelFlg9"), Value)
                    ByteValueAt("_nvDelFlg10") = Me.SetRotation(ByteValueAt("_nvDelFlg10"), Value)
                    ByteValueAt("_nvDelFlg11") = Me.SetRotation(ByteValueAt("_nvDelFlg11"), Value)
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = Me.SetRotation(ByteValueAt("_nvDelFlg12"), Value)
                        ByteValueAt("_nvDelFlg13") = Me.SetRotation(ByteValueAt("_nvDelFlg13"), Value)
                        ByteValueAt("_nvDelFlg14") = Me.SetRotation(ByteValueAt("_nvDelFlg14"), Value)
                        ByteValueAt("_nvDelFlg15") = Me.SetRotation(ByteValueAt("_nvDelFlg15"), Value)
                        ByteValueAt("_nvDelFlg16") = Me.SetRotation(ByteValueAt("_nvDelFlg16"), Value)
                        ByteValueAt("_nvDelFlg17") = Me.SetRotation(ByteValueAt("_nvDelFlg17"), Value)
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'The tap already handled by T4 above.
                    Else
                        ByteValueAt("_nvDelFlg12") = Me.SetRotation(ByteValueAt("_nvDelFlg12"), Value)
                        ByteValueAt("_nvDelFlg13") = Me.SetRotation(ByteValueAt("_nvDelFlg13"), Value)
                        ByteValueAt("_nvDelFlg14") = Me.SetRotation(ByteValueAt("_nvDelFlg14"), Value)
                        ByteValueAt("_nvDelFlg15") = Me.SetRotation(ByteValueAt("_nvDelFlg15"), Value)
                        ByteValueAt("_nvDelFlg16") = Me.SetRotation(ByteValueAt("_nvDelFlg16"), Value)
                        ByteValueAt("_nvDelFlg17") = Me.SetRotation(ByteValueAt("_nvDelFlg17"), Value)
                    End If
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            ' Display label for Horsepower; an unrecognised value is shown as "???".
            Select Case Horsepower
                Case HP.One
                    Return "1"
                Case HP.ThreeQuarter
                    Return "3/4"
                Case HP.OneHalf
                    Return "1/2"
                Case HP.OneThird
                    Return "1/3"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Enables or disables the motor for Serial Speed Command operation.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>High Current demand will cause votlage to lower.</remarks>
    Protected Overrides Property Serial_Input_Mode() As Boolean
        Get
            ' True exactly when bit 2 of _nvFlg1 is set.
            Return (Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H4))
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Clears bits 0 to 2, then sets bit 2, which turns PWM and discrete off.
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HF8
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") Or &H4
            Else
                Me.ByteValueAt("_nvFlg1") = Me.ByteValueAt("_nvFlg1") And &HFB
            End If
        End Set
    End Property

    ''' <summary>
    ''' Represents Off slew rate, the rate at which a program is executed when Serial Speed
    ''' Command is off, an output is off, or a different program is initiated.
    ''' </summary>
    ''' <param name="tapNo">The motor tap (T1-T5) of interest.</param>
    ''' <value>A Slew_Rate constant.</value>
    ''' <returns>A Slew_Rate constant.</returns>
    ''' <remarks>Does not alter expected voltage.</remarks>
    Public Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            ' Off slew is the low nibble of each representative _nvSr byte, read from the same
            ' bytes whose high nibble holds SlewOn.
            Select Case tapNo
                Case Tap.T0
                    Return UserMemory.GetSlewRate(ByteValueAt("_nvSr0") And &HF)
                Case Tap.T1
                    Return UserMemory.GetSlewRate(ByteValueAt("_nvSr1") And &HF)
                Case Tap.T2
                    Return UserMemory.GetSlewRate(ByteValueAt("_nvSr2") And &HF)
                Case Tap.T3
                    Return UserMemory.GetSlewRate(ByteValueAt("_nvSr4") And &HF)
                Case Tap.T4
                    Return UserMemory.GetSlewRate(ByteValueAt("_nvSr6") And &HF)
                Case Tap.T5
                    Return UserMemory.GetSlewRate(ByteValueAt("_nvSr12") And &HF)
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Slew_Rate)
            ' Only enum values above 15 reach the exception, because Convert.ToByte never yields a
            ' negative number.
            If System.Convert.ToByte(Value) < 0 Or System.Convert.ToByte(Value) > 15 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Down(Off) value out of range.")

            ' Keeps just the low nibble, ready to merge into the low half of each byte.
            Dim val As Byte = (System.Convert.ToByte(Value) And &HF)
            ' There is no T0 case, so writes for T0 change nothing, although the getter still
            ' reads _nvSr0.
            Select Case tapNo
                Case Tap.T1
                    ' Parsed as val Or (byte And &HF0), which keeps the SlewOn nibble. Example:
                    ' existing &H5A with value 3 gives &H50 Or &H03 = &H53.
                    ByteValueAt("_nvSr1") = val Or ByteValueAt("_nvSr1") And &HF0
                Case Tap.T2
                    ByteValueAt("_nvSr2") = val Or ByteValueAt("_nvSr2") And &HF0
                    ByteValueAt("_nvSr3") = val Or ByteValueAt("_nvSr3") And &HF0
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = val Or ByteValueAt("_nvSr4") And &HF0
                        ByteValueAt("_nvSr5") = val Or ByteValueAt("_nvSr5") And &HF0
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T2 settings above.
                    Else
                        ByteValueAt("_nvSr4") = val Or ByteValueAt("_nvSr4") And &HF0
                        ByteValueAt("_nvSr5") = val Or ByteValueAt("_nvSr5") And &HF0
                    End If
                Case Tap.T4
                    ' T4 fills _nvSr6 through _nvSr11, and under DC also T5's _nvSr12 through
                    ' _nvSr17.
                    ByteValueAt("_nvSr6") = val Or ByteValueAt("_nvSr6") And &HF0
                    ByteValueAt("_nvSr7") = val Or ByteValueAt("_nvSr7") And &HF0
                    ByteValueAt("_nvSr8") = val Or ByteValueAt("_nvSr8") And &HF0
                    ByteValueAt("_nvSr9") = val Or ByteValueAt("_nvSr9") And &HF0
                    ByteValueAt("_nvSr10") = val Or ByteValueAt("_nvSr10") And &HF0
                    ByteValueAt("_nvSr11") = val Or ByteValueAt("_nvSr11") And &HF0
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = val Or ByteValueAt("_nvSr12") And &HF0
                        ByteValueAt("_nvSr13") = val Or ByteValueAt("_nvSr13") And &HF0
                        ByteValueAt("_nvSr14") = val Or ByteValueAt("_nvSr14") And &HF0
                        ByteValueAt("_nvSr15") = val Or ByteValueAt("_nvSr15") And &HF0
                        ByteValueAt("_nvSr16") = val Or ByteValueAt("_nvSr16") And &HF0
                        ByteValueAt("_nvSr17") = val Or ByteValueAt("_nvSr17") And &HF0
                    End If
                Case Tap.T5
                    ' Under DC, T5 writes are skipped because T4 has already written those bytes.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T4 settings above.
                    Else
                        ByteValueAt("_nvSr12") = val Or ByteValueAt("_nvSr12") And &HF0
                        ByteValueAt("_nvSr13") = val Or ByteValueAt("_nvSr13") And &HF0
                        ByteValueAt("_nvSr14") = val Or ByteValueAt("_nvSr14") And &HF0
                        ByteValueAt("_nvSr15") = val Or ByteValueAt("_nvSr15") And &HF0
                        ByteValueAt("_nvSr16") = val Or ByteValueAt("_nvSr16") And &HF0
                        ByteValueAt("_nvSr17") = val Or ByteValueAt("_nvSr17") And &HF0
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Represents On slew rate, the rate at which a program is executed when Serial Speed
    ''' Command is turned on.
    ''' </summary>
    ''' <param name="tapNo">The motor tap (T1-T5) of interest.</param>
    ''' <value>A Slew_Rate constant.</value>
    ''' <returns>A Slew_Rate constant.</returns>
    ''' <remarks>Does not alter expected voltage.</remarks>
    Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T0
                    ' The high nibble is shifted down before decoding. Example: &H5A >> 4 = 5.
                    Return UserMemory.GetSlewRate((ByteValueAt("_nvSr0") >> 4) And &HF)
                Case Tap.T1
                    Return UserMemory.GetSlewRate((ByteValueAt("_nvSr1") >> 4) And &HF)
                Case Tap.T2
                    Return UserMemory.GetSlewRate((ByteValueAt("_nvSr2") >> 4) And &HF)
                Case Tap.T3
                    Return UserMemory.GetSlewRate((ByteValueAt("_nvSr4") >> 4) And &HF)
                Case Tap.T4
                    Return UserMemory.GetSlewRate((ByteValueAt("_nvSr6") >> 4) And &HF)
                Case Tap.T5
                    Return UserMemory.GetSlewRate((ByteValueAt("_nvSr12") >> 4) And &HF)
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Slew_Rate)
            If System.Convert.ToByte(Value) < 0 Or System.Convert.ToByte(Value) > 15 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Up(On) value out of range.")
            ' Shifting the 0 to 15 value left by 4 moves it into the high nibble; the largest
            ' value, 15, becomes &HF0 and still fits a Byte.
            Dim val As Byte = (System.Convert.ToByte(Value) << 4)
            Select Case tapNo
                Case Tap.T1
                    ' Keeps the low nibble (SlewOff) and replaces the high one. Example: existing
                    ' &H5A with value 3 gives &H30 Or &H0A = &H3A.
                    ByteValueAt("_nvSr1") = val Or ByteValueAt("_nvSr1") And &HF
                Case Tap.T2
                    ByteValueAt("_nvSr2") = val Or ByteValueAt("_nvSr2") And &HF
                    ByteValueAt("_nvSr3") = val Or ByteValueAt("_nvSr3") And &HF
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = val Or ByteValueAt("_nvSr4") And &HF
                        ByteValueAt("_nvSr5") = val Or ByteValueAt("_nvSr5") And &HF
                    End If
                Case Tap.T3
                    ' Under DC, T3 writes do nothing; its _nvSr4 and _nvSr5 follow T2.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T2 settings above.
                    Else
                        ByteValueAt("_nvSr4") = val Or ByteValueAt("_nvSr4") And &HF
                        ByteValueAt("_nvSr5") = val Or ByteValueAt("_nvSr5") And &HF
                    End If
                Case Tap.T4
                    ' Same group layout as SlewOff: T4 covers _nvSr6 through _nvSr11, plus T5's
                    ' group under DC.
                    ByteValueAt("_nvSr6") = val Or ByteValueAt("_nvSr6") And &HF
                    ByteValueAt("_nvSr7") = val Or ByteValueAt("_nvSr7") And &HF
                    ByteValueAt("_nvSr8") = val Or ByteValueAt("_nvSr8") And &HF
                    ByteValueAt("_nvSr9") = val Or ByteValueAt("_nvSr9") And &HF
                    ByteValueAt("_nvSr10") = val Or ByteValueAt("_nvSr10") And &HF
                    ByteValueAt("_nvSr11") = val Or ByteValueAt("_nvSr11") And &HF
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = val Or ByteValueAt("_nvSr12") And &HF
                        ByteValueAt("_nvSr13") = val Or ByteValueAt("_nvSr13") And &HF
                        ByteValueAt("_nvSr14") = val Or ByteValueAt("_nvSr14") And &HF
                        ByteValueAt("_nvSr15") = val Or ByteValueAt("_nvSr15") And &HF
                        ByteValueAt("_nvSr16") = val Or ByteValueAt("_nvSr16") And &HF
                        ByteValueAt("_nvSr17") = val Or ByteValueAt("_nvSr17") And &HF
                    End If
                Case Tap.T5
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T4 settings above.
                    Else
                        ByteValueAt("_nvSr12") = val Or ByteValueAt("_nvSr12") And &HF
                        ByteValueAt("_nvSr13") = val Or ByteValueAt("_nvSr13") And &HF
                        ByteValueAt("_nvSr14") = val Or ByteValueAt("_nvSr14") And &HF
                        ByteValueAt("_nvSr15") = val Or ByteValueAt("_nvSr15") And &HF
                        ByteValueAt("_nvSr16") = val Or ByteValueAt("_nvSr16") And &HF
                        ByteValueAt("_nvSr17") = val Or ByteValueAt("_nvSr17") And &HF
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Computes Speed × 256 × _spdScale / (2^_spdShift × 22), which with the current fields is
    ''' Speed × 768 / 88.
    ''' </summary>
    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        Dim SpdRPM As Integer

        ' Both / and ^ produce Double, and the assignment to Integer rounds to the nearest value
        ' (ties to even). Example: Speed 100 gives 76800 / 88 = 872.73, returned as 873.
        SpdRPM = (Speed * 256 * Me._spdScale) / ((2 ^ (Me._spdShift)) * 22)

        Return SpdRPM
    End Function

    ''' <summary>
    ''' Classifies a tap as active, output or inactive from a tap count, the input type and the
    ''' output type. The count comes from the Taps property when it is not given.
    ''' </summary>
    Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState
        ' An explicit 0 is indistinguishable from omitting the argument; both use the stored tap
        ' count.
        If NumTaps = 0 Then
            NumTaps = Me.Taps
        End If

        ' With no taps programmed, T1 to T3 are inactive, and T4 and T5 become outputs only for
        ' the "T4 Out, T5 12v" output type. T0 has no case here, so it falls through to the range
        ' check below and is reported inactive.
        If NumTaps < 1 Then
            Select Case tapNo
                Case Tap.T1
                    Return TapState.inactive
                Case Tap.T2
                    Return TapState.inactive
                Case Tap.T3
                    Return TapState.inactive
                Case Tap.T4
                    If Me.RptOutputType = "T4 Out, T5 12v" Then
                        Return TapState.output
                    Else
                        Return TapState.inactive
                    End If
                Case Tap.T5
                    If Me.RptOutputType = "T4 Out, T5 12v" Then
                        Return TapState.output
                    Else
                        Return TapState.inactive
                    End If
            End Select
        End If

        ' Counts outside 1 to 5 report every tap inactive.
        If (NumTaps < 1 Or NumTaps > 5) Then
            Return TapState.inactive
        ElseIf NumTaps = 1 Then
            Select Case tapNo
                Case Tap.T1
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select
        ElseIf NumTaps = 2 Then
            ' For two taps, the DC and non-DC branches give the same answer: T1 and T2 are active,
            ' and T4 and T5 are outputs only with the "T4 Out, T5 12v" output type.
            If Me.RptInputType() <> "DC" Then
                If Me.RptOutputType = "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T4
                            Return TapState.output
                        Case UserMemory.Tap.T5
                            Return TapState.output
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            Else
                If Me.RptOutputType = "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T4
                            Return TapState.output
                        Case UserMemory.Tap.T5
                            Return TapState.output
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            End If
        ElseIf NumTaps = 3 Then
            ' Example: 3 taps, non-DC input, "T4 Out, T5 12v" gives T1 to T3 active and T4 and T5
            ' output. With any other output type, T4 and T5 are inactive.
            If Me.RptInputType() <> "DC" Then
                If Me.RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T3
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T3
                            Return TapState.active
                        Case UserMemory.Tap.T4
                            Return TapState.output
                        Case UserMemory.Tap.T5
                            Return TapState.output
                        Case Else
                            Return TapState.inactive
                    End Select
                End If
            Else
                ' With DC input and 3 taps, T1, T2 and T4 are active and T3 is inactive. With the
                ' "T4 Out, T5 12v" output type, every tap is inactive.
                If Me.RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T4
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Return TapState.inactive
                End If
            End If
        ElseIf NumTaps = 4 Then
            ' For 4 taps, only non-DC input with an output type other than "T4 Out, T5 12v" marks
            ' any tap (T1 to T4) active. Every other combination returns inactive for all taps.
            If Me.RptInputType() <> "DC" Then
                If Me.RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T3
                            Return TapState.active
                        Case UserMemory.Tap.T4
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Return TapState.inactive
                End If
            Else
                If Me.RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                Else
                    Return TapState.inactive
                End If
            End If
        ElseIf NumTaps = 5 Then
            ' For 5 taps, the rule follows 4 taps: only non-DC input without the "T4 Out, T5 12v"
            ' output type activates T1 to T5.
            If Me.RptInputType() <> "DC" Then
                If Me.RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            Return TapState.active
                        Case UserMemory.Tap.T2
                            Return TapState.active
                        Case UserMemory.Tap.T3
                            Return TapState.active
                        Case UserMemory.Tap.T4
                            Return TapState.active
                        Case UserMemory.Tap.T5
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select
                Else
                    Return TapState.inactive
                End If
            Else
                If Me.RptOutputType = "T4 Out, T5 12v" Then
                    Return TapState.inactive
                Else
                    Return TapState.inactive
                End If
            End If
        Else
            Return TapState.inactive
        End If
    End Function

    ''' <summary>
    ''' Derives the count from which demand slots are nonzero, testing the highest group first, so
    ''' the first nonzero slot found decides. Example: under DC with _nvSpd12 = 0 and _nvSpd6 = 90,
    ''' the result is 4.
    ''' </summary>
    Public Overrides ReadOnly Property Taps() As Short
        Get
            Dim NumTaps As Short

            ' A nonzero _nvSpd12 gives 5 under DC, but 3 under any other control power.
            If Me.ByteValueAt("_nvSpd12") <> 0 Then
                If Me.ControlPowerSource = Ctl_Voltage.DC Then
                    NumTaps = 5
                Else
                    NumTaps = 3
                End If
            ElseIf Me.ByteValueAt("_nvSpd6") <> 0 Then
                If Me.ControlPowerSource = Ctl_Voltage.DC Then
                    NumTaps = 4
                Else
                    NumTaps = 3
                End If
            ElseIf Me.ByteValueAt("_nvSpd4") <> 0 Then
                If Me.ControlPowerSource = Ctl_Voltage.DC Then
                    NumTaps = 3
                Else
                    NumTaps = 2
                End If
            ElseIf Me.ByteValueAt("_nvSpd2") <> 0 Then
                NumTaps = 2
            ElseIf Me.ByteValueAt("_nvSpd1") <> 0 Then
                NumTaps = 1
            Else
                ' All tested slots at zero gives 0, which TapActive treats as having no taps.
                NumTaps = 0
            End If

            Return NumTaps
        End Get
    End Property

    ''' <summary>
    ''' Pass marks span 2 bytes; only the high byte of their start offset is defined in this class.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return &H2
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return &H1
        End Get
    End Property

    ''' <summary>
    ''' The main user memory image starts at offset &amp;H0000.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return &H0
        End Get
    End Property

    ''' <summary>
    ''' Expected voltage for last program submitted.  Default is 230v.
    ''' </summary>
    ''' <param name="ReInitialize"></param>
    ''' <param name="Path"></param>
    ''' <value>A value specific to each user memory class.</value>
    ''' <returns>A string that contains "115v", "230v".</returns>
    ''' <remarks>See memory map for acceptible expected voltage specific to the
    ''' specific motor type.</remarks>
    Public Overrides Property ProgramExpectedVoltage(Optional ByVal ReInitialize As Boolean = True, Optional ByVal Path As String = "") As String
        Get
            ' The ReInitialize and Path arguments are not used by either accessor.
            Return Me.m_PgmVolts
        End Get
        Set(ByVal value As String)
            Dim volts As String

            volts = value
            ' The comparison only avoids a redundant store. SetMotorVoltage runs on every
            ' assignment, even when the value is unchanged.
            If volts <> Me.m_PgmVolts Then
                Me.m_PgmVolts = volts
            End If
            Me.SetMotorVoltage()
        End Set
    End Property

    ''' <summary>
    ''' Builds a plain-text summary: a mode line, input type and rotation, then a table with one
    ''' column per tap T1 to T5 (T0 is not shown) and rows for off delay, torque and torque percent.
    ''' </summary>
    Public Overrides Function GetMotorInfo() As String
        Dim MotorInfo As New System.Text.StringBuilder
        With MotorInfo
            ' Discrete is checked before PWM. Serial mode, or no mode at all, produces no mode
            ' line.
            If Me.Discrete_Mode Then
                .AppendLine("Op. Mode  : Discrete Speeds")
            ElseIf Me.PWM_Mode Then
                .AppendLine("Op. Mode  : Variable Speed")
            End If
            .AppendLine("Input Type: " & RptInputType)
            .AppendLine("Rotation  : " & Me.RptDirOfRotation)
            .AppendLine()
            ' Labels are padded to 12 characters and cells to 10. PadRight never truncates, so a
            ' longer value pushes the later columns to the right.
            .Append("Tap #".PadRight(12))
            .Append("1".PadRight(10))
            .Append("2".PadRight(10))
            .Append("3".PadRight(10))
            .Append("4".PadRight(10))
            .Append("5".PadRight(10))
            .AppendLine()
            .Append("Off Delay".PadRight(12))
            ' Each cell calls a Rpt* property, which calls TapActive and may read Taps again, so
            ' the table reflects memory exactly as it is at call time.
            .Append(Me.RptOffDelay(UserMemory.Tap.T1).PadRight(10))
            .Append(Me.RptOffDelay(UserMemory.Tap.T2).PadRight(10))
            .Append(Me.RptOffDelay(UserMemory.Tap.T3).PadRight(10))
            .Append(Me.RptOffDelay(UserMemory.Tap.T4).PadRight(10))
            .Append(Me.RptOffDelay(UserMemory.Tap.T5).PadRight(10))
            .AppendLine()
            .Append("Torque".PadRight(12))
            .Append(Me.RptTorque(UserMemory.Tap.T1).PadRight(10))
            .Append(Me.RptTorque(UserMemory.Tap.T2).PadRight(10))
            .Append(Me.RptTorque(UserMemory.Tap.T3).PadRight(10))
            .Append(Me.RptTorque(UserMemory.Tap.T4).PadRight(10))
            .Append(Me.RptTorque(UserMemory.Tap.T5).PadRight(10))
            .AppendLine()
            .Append("Torque(%)".PadRight(12))
            .Append(Me.RptPctFullOutput(UserMemory.Tap.T1).PadRight(10))
            .Append(Me.RptPctFullOutput(UserMemory.Tap.T2).PadRight(10))
            .Append(Me.RptPctFullOutput(UserMemory.Tap.T3).PadRight(10))
            .Append(Me.RptPctFullOutput(UserMemory.Tap.T4).PadRight(10))
            .Append(Me.RptPctFullOutput(UserMemory.Tap.T5).PadRight(10))
            .AppendLine()
        End With

        Return MotorInfo.ToString
    End Function

    ''' <summary>
    ''' Writes the map's default value for every row that has a size code into memory at that row's
    ''' decimal offset.
    ''' </summary>
    Private Sub InitDefaults()

        Dim dtable As DataTable = Me.Map.EETable

        Try
            'read each entry in the params table
            Dim drow As DataRow
            Dim I As Integer

            ' Rows are applied in table order, so if two rows share an offset, the later row's
            ' value wins.
            For I = 0 To dtable.Rows.Count - 1
                drow = dtable.Rows(I)
                ' An offset that does not parse as an unsigned 16-bit number throws, and that
                ' exception is wrapped by the Catch below.
                Dim Offset As UShort = UShort.Parse(CStr(drow("Offset_Dec")))
                Dim paramValue As String
                If Not (drow.IsNull("Parameter_Default")) Then
                    paramValue = CStr(drow("Parameter_Default"))
                Else
                    paramValue = ""
                End If
                ' Rows with no size code are skipped, so their bytes keep whatever is already
                ' there (zero after the constructor's clear).
                If Not (drow.IsNull("Parameter_Size")) Then
                    Dim paramSize As String
                    paramSize = DirectCast(drow("Parameter_Size"), String)
                    Select Case paramSize
                        Case "B"
                            ' Byte size: the value is parsed as Short, then masked to 8 bits.
                            ' Example: "300" gives 44 and "-1" gives 255.
                            ByteValueAt(Offset) = CType(Short.Parse(paramValue) And &HFF, Byte)
                        Case "W"
                            ' Word size: masked to 16 bits, so "-1" is stored as 65535.
                            WordValueAt(Offset) = (Integer.Parse(paramValue) And &HFFFF)
                        Case "L"
                            ' Long-word size is parsed as Long and written without masking.
                            LongWordValueAt(Offset) = Long.Parse(paramValue)
                        Case "U"
                            ' "U", and any other unrecognised code, is parsed as Integer and
                            ' masked to its low byte.
                            ByteValueAt(Offset) = CType(Integer.Parse(paramValue) And &HFF, Byte)
                        Case Else
                            ByteValueAt(Offset) = CType(Integer.Parse(paramValue) And &HFF, Byte)
                    End Select
                End If
            Next
        Catch ex As Exception
            ' Any failure ends the loop and is rethrown with the original as the inner exception.
            ' Rows processed before the failure stay written.
            Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Unable to initialize User Memory from Defaults.", ex)
        End Try


        'Set Firmware to empty
        Me.m_firmware = ""
    End Sub

    ''' <summary>
    ''' This single byte scales every delay report. The setter keeps only the low 8 bits, so 300 is
    ''' stored as 44.
    ''' </summary>
    Public Overloads Property MaxOffDelay() As Short
        Get
            Return Me.ByteValueAt("_nvDelMax")
        End Get
        Set(ByVal value As Short)
            Me.ByteValueAt("_nvDelMax") = value And &HFF
        End Set
    End Property

    ''' <summary>
    ''' T0 and T1 share _nvOnDel0 (T0 in the low nibble, T1 in the high). T2 to T5 read the low
    ''' nibble of _nvOnDel2, 4, 6 and 12.
    ''' </summary>
    Public Overloads Property OnDelay(ByVal tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return Me.ByteValueAt("_nvOnDel0") And &HF
                Case Tap.T1
                    Return (Me.ByteValueAt("_nvOnDel0") >> 4) And &HF
                Case Tap.T2
                    Return Me.ByteValueAt("_nvOnDel2") And &HF
                Case Tap.T3
                    Return Me.ByteValueAt("_nvOnDel4") And &HF
                Case Tap.T4
                    Return Me.ByteValueAt("_nvOnDel6") And &HF
                Case Tap.T5
                    Return Me.ByteValueAt("_nvOnDel12") And &HF
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Values must fit a nibble (0 to 15), because each one is packed into half a byte.
            If Value < 0 Or Value > 15 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("OnDelay value out of range.")

            Select Case tapNo
                Case Tap.T0
                    ' T0 replaces only the low nibble of _nvOnDel0 and T1 only the high nibble, so
                    ' the two taps never overwrite each other.
                    ByteValueAt("_nvOnDel0") = Value Or ByteValueAt("_nvOnDel0") And &HF0
                Case Tap.T1
                    ByteValueAt("_nvOnDel0") = (Value << 4) Or ByteValueAt("_nvOnDel0") And &HF
                Case Tap.T2
                    ' For T2 and above, the value is written into both nibbles of each byte in
                    ' turn. Example: 5 leaves &H55.
                    ByteValueAt("_nvOnDel2") = Value Or ByteValueAt("_nvOnDel2") And &HF0
                    ByteValueAt("_nvOnDel2") = (Value << 4) Or ByteValueAt("_nvOnDel2") And &HF
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvOnDel4") = Value Or ByteValueAt("_nvOnDel4") And &HF0
                        ByteValueAt("_nvOnDel4") = (Value << 4) Or ByteValueAt("_nvOnDel4") And &HF
                    End If
                Case Tap.T3
                    ' Under DC, T3 writes are skipped; _nvOnDel4 was already set by T2.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T2 settings above.
                    Else
                        ByteValueAt("_nvOnDel4") = Value Or ByteValueAt("_nvOnDel4") And &HF0
                        ByteValueAt("_nvOnDel4") = (Value << 4) Or ByteValueAt("_nvOnDel4") And &HF
                    End If
                Case Tap.T4
                    ' T4 writes only the even-named bytes _nvOnDel6, 8 and 10, with both nibbles
                    ' of each set, plus 12, 14 and 16 under DC.
                    ByteValueAt("_nvOnDel6") = Value Or ByteValueAt("_nvOnDel6") And &HF0
                    ByteValueAt("_nvOnDel6") = (Value << 4) Or ByteValueAt("_nvOnDel6") And &HF
                    ByteValueAt("_nvOnDel8") = Value Or ByteValueAt("_nvOnDel8") And &HF0
                    ByteValueAt("_nvOnDel8") = (Value << 4) Or ByteValueAt("_nvOnDel8") And &HF
                    ByteValueAt("_nvOnDel10") = Value Or ByteValueAt("_nvOnDel10") And &HF0
                    ByteValueAt("_nvOnDel10") = (Value << 4) Or ByteValueAt("_nvOnDel10") And &HF
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvOnDel12") = Value Or ByteValueAt("_nvOnDel13") And &HF0
                        ByteValueAt("_nvOnDel12") = (Value << 4) Or ByteValueAt("_nvOnDel12") And &HF
                        ByteValueAt("_nvOnDel14") = Value Or ByteValueAt("_nvOnDel15") And &HF0
                        ByteValueAt("_nvOnDel14") = (Value << 4) Or ByteValueAt("_nvOnDel14") And &HF
                        ByteValueAt("_nvOnDel16") = Value Or ByteValueAt("_nvOnDel17") And &HF0
                        ByteValueAt("_nvOnDel16") = (Value << 4) Or ByteValueAt("_nvOnDel16") And &HF
                    End If
                Case Tap.T5
                    ' Under DC, T5 writes are skipped because T4 has already set _nvOnDel12, 14
                    ' and 16.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'Tap already handled by T4 settings above.
                    Else
                        ByteValueAt("_nvOnDel12") = Value Or ByteValueAt("_nvOnDel12") And &HF0
                        ByteValueAt("_nvOnDel12") = (Value << 4) Or ByteValueAt("_nvOnDel12") And &HF
                        ByteValueAt("_nvOnDel14") = Value Or ByteValueAt("_nvOnDel14") And &HF0
                        ByteValueAt("_nvOnDel14") = (Value << 4) Or ByteValueAt("_nvOnDel14") And &HF
                        ByteValueAt("_nvOnDel16") = Value Or ByteValueAt("_nvOnDel16") And &HF0
                        ByteValueAt("_nvOnDel16") = (Value << 4) Or ByteValueAt("_nvOnDel16") And &HF
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The off delay is the high nibble of the same _nvDelFlg bytes that Rotation uses.
    ''' </summary>
    Public Overloads Property OffDelay(ByVal tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return ((ByteValueAt("_nvDelFlg0") >> 4) And &HF)
                Case Tap.T1
                    Return ((ByteValueAt("_nvDelFlg1") >> 4) And &HF)
                Case Tap.T2
                    Return ((ByteValueAt("_nvDelFlg2") >> 4) And &HF)
                Case Tap.T3
                    Return ((ByteValueAt("_nvDelFlg4") >> 4) And &HF)
                Case Tap.T4
                    Return ((ByteValueAt("_nvDelFlg6") >> 4) And &HF)
                Case Tap.T5
                    Return ((ByteValueAt("_nvDelFlg12") >> 4) And &HF)
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Must fit a nibble (0 to 15), since it is shifted into the high half of the byte.
            If Value < 0 Or Value > 15 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("OffDelay value out of range.")
            Dim val As Byte = (Value << 4)
            Select Case tapNo
                ' There is no T0 case, so a T0 write does nothing. The low nibble is kept on every
                ' write. Example: &H3C with 9 gives &H90 Or &H0C = &H9C.
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = val Or ByteValueAt("_nvDelFlg1") And &HF
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = val Or ByteValueAt("_nvDelFlg2") And &HF
                    ByteValueAt("_nvDelFlg3") = val Or ByteValueAt("_nvDelFlg3") And &HF
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = val Or ByteValueAt("_nvDelFlg4") And &HF
                        ByteValueAt("_nvDelFlg5") = val Or ByteValueAt("_nvDelFlg5") And &HF
                    End If
                Case Tap.T3
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'This tap already handled by T2 settings above.
                    Else
                        ByteValueAt("_nvDelFlg4") = val Or ByteValueAt("_nvDelFlg4") And &HF
                        ByteValueAt("_nvDelFlg5") = val Or ByteValueAt("_nvDelFlg5") And &HF
                    End If
                Case Tap.T4
                    ' T4 fills _nvDelFlg6 through _nvDelFlg11, plus T5's 12 through 17 under DC.
                    ByteValueAt("_nvDelFlg6") = val Or ByteValueAt("_nvDelFlg6") And &HF
                    ByteValueAt("_nvDelFlg7") = val Or ByteValueAt("_nvDelFlg7") And &HF
                    ByteValueAt("_nvDelFlg8") = val Or ByteValueAt("_nvDelFlg8") And &HF
                    ByteValueAt("_nvDelFlg9") = val Or ByteValueAt("_nvDelFlg9") And &HF
                    ByteValueAt("_nvDelFlg10") = val Or ByteValueAt("_nvDelFlg10") And &HF
                    ByteValueAt("_nvDelFlg11") = val Or ByteValueAt("_nvDelFlg11") And &HF
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = val Or ByteValueAt("_nvDelFlg12") And &HF
                        ByteValueAt("_nvDelFlg13") = val Or ByteValueAt("_nvDelFlg13") And &HF
                        ByteValueAt("_nvDelFlg14") = val Or ByteValueAt("_nvDelFlg14") And &HF
                        ByteValueAt("_nvDelFlg15") = val Or ByteValueAt("_nvDelFlg15") And &HF
                        ByteValueAt("_nvDelFlg16") = val Or ByteValueAt("_nvDelFlg16") And &HF
                        ByteValueAt("_nvDelFlg17") = val Or ByteValueAt("_nvDelFlg17") And &HF
                    End If
                Case Tap.T5
                    ' Under DC, T5 writes are skipped because T4 has already covered those bytes.
                    If Me.ControlPowerSource = Ctl_Voltage.DC Then
                        'Tap already handled by T4 settings above.
                    Else
                        ByteValueAt("_nvDelFlg12") = val Or ByteValueAt("_nvDelFlg12") And &HF
                        ByteValueAt("_nvDelFlg13") = val Or ByteValueAt("_nvDelFlg13") And &HF
                        ByteValueAt("_nvDelFlg14") = val Or ByteValueAt("_nvDelFlg14") And &HF
                        ByteValueAt("_nvDelFlg15") = val Or ByteValueAt("_nvDelFlg15") And &HF
                        ByteValueAt("_nvDelFlg16") = val Or ByteValueAt("_nvDelFlg16") And &HF
                        ByteValueAt("_nvDelFlg17") = val Or ByteValueAt("_nvDelFlg17") And &HF
                    End If
            End Select
        End Set
    End Property

    Public Property LowSpeedLimitFlag() As Boolean
        Get
            ' Int truncates the constant to 34, so the flag reads true only when the byte is
            ' exactly 34.
            If Me.ByteValueAt("_nvLospdLim") = Int(34.307992202729043#) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ByteValueAt("_nvLospdLim") = Int(34.307992202729043#)
            Else
                ' Clearing the flag stores Int(...) = 51. Any value other than 34, including 51,
                ' reads back as False.
                ByteValueAt("_nvLospdLim") = Int(51.461988304093566#)
            End If
        End Set
    End Property

    Public ReadOnly Property RptDirOfRotation() As String
        Get
            ' Only T1's direction is reported, even when other taps differ.
            Select Case Rotation(Tap.T1)
                Case Rotation_Direction.CW
                    Return "CW"
                Case Rotation_Direction.CCW
                    Return "CCW"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Scales the on-delay nibble through the same table as off delay: table entry × MaxOffDelay /
    ''' 4 × 0.1. Example: OnDelay 8 (entry 36) with MaxOffDelay 200 gives 180, which maps to "120".
    ''' </summary>
    Public ReadOnly Property RptOnDelay(ByVal tapNo As Tap) As String
        Get
            If Me.TapActive(tapNo) = TapState.active Then
                Dim Delay As Double = 0
                Delay = System.Convert.ToDouble(Me.arrOffDelayScale(OnDelay(tapNo))) * MaxOffDelay / 4 * 0.1
                ' At 205 and above, a table with a "200" top step and no "13" step is used.
                ' Example: entry 36 with MaxOffDelay 220 gives 198, which is over 150, so "200".
                If MaxOffDelay >= 205 Then
                    If Delay > 150 Then
                        Return "200"
                    ElseIf Delay > 100 Then
                        Return "120"
                    ElseIf Delay > 75 Then
                        Return "90"
                    ElseIf Delay > 50 Then
                        Return "60"
                    ElseIf Delay > 35 Then
                        Return "45"
                    ElseIf Delay > 10 Then
                        Return "30"
                    Else
                        Return "0"
                    End If
                Else
                    If Delay > 100 Then
                        Return "120"
                    ElseIf Delay > 75 Then
                        Return "90"
                    ElseIf Delay > 50 Then
                        Return "60"
                    ElseIf Delay > 35 Then
                        Return "45"
                    ElseIf Delay > 20 Then
                        Return "30"
                    ElseIf Delay > 5 Then
                        Return "13"
                    Else
                        Return "0"
                    End If
                End If
            ElseIf Me.TapActive(tapNo) = TapState.output Then
                Select Case tapNo
                    Case Tap.T4
                        Return "Output"
                    Case Tap.T5
                        Return "+12v"
                    Case Else
                        Return ""
                End Select
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same scaling as RptOnDelay, but with a single threshold table whatever MaxOffDelay is.
    ''' Example: OffDelay 5 (entry 15) with MaxOffDelay 100 gives 37.5, which maps to "45".
    ''' </summary>
    Public ReadOnly Property RptOffDelay(ByVal tapNo As Tap) As String
        Get
            If Me.TapActive(tapNo) = TapState.active Then
                Dim Delay As Double = 0
                Delay = System.Convert.ToDouble(Me.arrOffDelayScale(OffDelay(tapNo))) * MaxOffDelay / 4 * 0.1
                If Delay > 100 Then
                    Return "120"
                ElseIf Delay > 75 Then
                    Return "90"
                ElseIf Delay > 50 Then
                    Return "60"
                ElseIf Delay > 35 Then
                    Return "45"
                ElseIf Delay > 20 Then
                    Return "30"
                ElseIf Delay > 5 Then
                    Return "13"
                Else
                    Return "0"
                End If
            ElseIf Me.TapActive(tapNo) = TapState.output Then
                Select Case tapNo
                    Case Tap.T4
                        Return "Output"
                    Case Tap.T5
                        Return "+12v"
                    Case Else
                        Return ""
                End Select
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property RptPctFullOutput(ByVal tapNo As Tap) As String
        Get
            If Me.TapActive(tapNo) = TapState.active Then
                ' The Short demand converts to Boolean, so a zero demand prints an empty cell
                ' instead of "0.00".
                If Demand(tapNo) Then
                    ' Demand is shown as a share of 255. Example: 128 / 255 × 100 = 50.196,
                    ' formatted as "50.20", using the current culture's decimal separator.
                    Return Format((Me.Demand(tapNo) / 255 * 100), "0.00")
                Else
                    Return ""
                End If
            ElseIf Me.TapActive(tapNo) = TapState.output Then
                ' In this column T4 prints "Output" and T5 prints "+12v". RptOnDelay and
                ' RptOffDelay use the same labels.
                Select Case tapNo
                    Case Tap.T4
                        Return "Output"
                    Case Tap.T5
                        Return "+12v"
                    Case Else
                        Return ""
                End Select
            Else
                Return ""
            End If
        End Get
    End Property

    Private Function GetOutputMode() As Output_Mode

        ' Output counts as ON when either of the two low bits of _nvFlg3 is set; only both clear
        ' reads as OFF.
        If (Me.ByteValueAt("_nvFlg3") And &H3) = 0 Then
            Return Output_Mode.Output_OFF
        Else
            Return Output_Mode.Output_ON
        End If
    End Function

    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        ' ON sets both low bits and OFF clears both. Any other Output_Mode value leaves the byte
        ' unchanged.
        Select Case mode
            Case Output_Mode.Output_ON
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H3
            Case Output_Mode.Output_OFF
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") And &HFC
        End Select
    End Sub

    'END MPT 28 SPECIFIC CODE
    '--------------------------------------

#End Region

End Class
