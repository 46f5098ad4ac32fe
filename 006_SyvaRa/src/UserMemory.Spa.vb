' Reads and writes a motor controller's user memory for the ECM_WD product type by turning
' tap-based settings and mode switches into named bytes accessed through ByteValueAt. The
' constructor builds the ECM_WD MemoryMap before defaults are loaded, so every later named access
' goes through that map. Each per-tap setter writes a group of consecutive slots, and
' ControlPowerSource decides whether T2 and T4 also fill the slots that T3 and T5 own otherwise.
' Constant properties give the byte ranges of the production copies and the user memory block.
' TapActive and the Rpt properties turn tap count and input and output type strings into report
' text, while the user-area members go through SecondaryUserMemory.
#Region " Imports "

#End Region

''' <summary>
''' ECM User Memory layout for the WD (Spa) product type.
''' </summary>
Public Class UserMemorySpa
    Inherits UserMemory

    ''' <summary>
    ''' Creates a New ECM User Memory Object.
    ''' <para>If Path is present, it will use values from ECM.Map file</para>
    ''' </summary>
    Public Sub New(Optional Path As String = "")
        ' The base constructor gets an empty string, and the caller's Path goes only to the
        ' MemoryMap built below, so the map file decides the offsets for this product.
        MyBase.New(String.Empty)

        ' GUID updates stay off for the whole constructor and are turned back on at its last step,
        ' so the setup steps cannot replace GUID_ee; only the explicit Guid.NewGuid after
        ' InitDefaults sets the starting identity.
        blnAllowGUIDUpdate = False

        ' Clear the productions copy E variables to zero.
        '----------------------------------------------------------------
        For nCnt As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(nCnt) = 0
        Next

        ' Load the map struct to determine offsets and load user default values.
        Map = New MemoryMap(UserMemory.ProductTypes.ECM_WD, Path)

        ' InitDefaults runs only after Map exists, because the default values are placed at
        ' offsets that the map resolves.
        InitDefaults()
        ' Assigned after InitDefaults, so a newly built object always starts with its own fresh
        ' GUID, whatever the defaults wrote.
        GUID_ee = Guid.NewGuid

        ' Set after InitDefaults, so this voltage string is what a new object holds.
        m_PgmVolts = "230v"

        '================================================================================
        'Default secondary user memory to v3.0
        '================================================================================
        m_secondaryUserMemory = Globals.NewSecondaryMemory(ProductTypes.ECM_WD, SecondaryUserMemory.ReadType.Full)

        '================================================================================
        'Ensure that m_profiles is initalized
        '================================================================================
        m_profiles = New ProfileCollectionSpa

        '================================================================================ 
        'Enable GUID property updates
        '================================================================================ 
        blnAllowGUIDUpdate = True
    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' The getter compares the base RegMode with CFM, and the setter edits bits 3 and 4 of _nvFlg1:
    ''' bit 3 selects this mode and bit 4 selects speed mode.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return Me.RegMode = RegulationMode.CFM
        End Get
        Set(ByVal Value As Boolean)
            If Constant_CFM_Mode_Allowed = True Then
                If Value = True Then
                    ' Not binds tighter than And, which binds tighter than Or, so this clears bits
                    ' 3 and 4 and then sets bit 3. Example: 0x13 And Not 0x18 gives 0x03, then Or
                    ' 0x08 gives 0x0B.
                    Me.ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And Not &H18 Or &H8)
                Else
                    Me.ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And &HF7)
                End If
            Else
                ' When the mode is not allowed, any assignment, True included, only clears bit 3
                ' and leaves bit 4 as it was.
                Me.ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors Constant_CFM_Mode on bit 4 of _nvFlg1. Turning this mode on clears bit 3, so the two
    ''' modes are never both set by these setters.
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return Me.RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal Value As Boolean)
            If Constant_Speed_Mode_Allowed = True Then
                If Value = True Then
                    ' Clears bits 3 and 4, then sets bit 4. Example: 0x0B And Not 0x18 gives 0x03,
                    ' then Or 0x10 gives 0x13.
                    Me.ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And Not &H18 Or &H10)
                Else
                    Me.ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And &HEF)
                End If
            Else
                Me.ByteValueAt("_nvFlg1") = CByte(ByteValueAt("_nvFlg1") And &HEF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the torque value for a given tap
    ''' </summary>
    ''' <param name="tapNo">Tap to read or write</param>
    ''' <value>Integer in range 0 to 255</value>
    ''' <returns>Integer in range 0 to 255</returns>
    Default Public Overrides Property Demand(ByVal tapNo As UserMemory.Tap) As Short
        Get
            ' Each tap is read from the first slot of its group: T3 from _nvSpd4, T4 from _nvSpd6
            ' and T5 from _nvSpd12. Under DC power those slots may hold values written through T2
            ' or T4.
            Select Case tapNo
                Case UserMemory.Tap.T0
                    Demand = CShort(ByteValueAt("_nvSpd0"))
                Case UserMemory.Tap.T1
                    Demand = CShort(ByteValueAt("_nvSpd1"))
                Case UserMemory.Tap.T2
                    Demand = CShort(ByteValueAt("_nvSpd2"))
                Case UserMemory.Tap.T3
                    Demand = CShort(ByteValueAt("_nvSpd4"))
                Case UserMemory.Tap.T4
                    Demand = CShort(ByteValueAt("_nvSpd6"))
                Case UserMemory.Tap.T5
                    Demand = CShort(ByteValueAt("_nvSpd12"))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As Short)
            ' The range check runs before any write, so a bad value leaves memory unchanged. A tap
            ' with no Case below passes the check and is then ignored without error.
            If value < 0 Or value > 255 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Torque value out of range.")
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ByteValueAt("_nvSpd0") = CByte(value)
                Case UserMemory.Tap.T1
                    ByteValueAt("_nvSpd1") = CByte(value)
                Case UserMemory.Tap.T2
                    ' T2 owns slots 2 and 3. With DC control power it also fills slots 4 and 5, so
                    ' after Demand(T2)=128 under DC a read of Demand(T3) returns 128.
                    ByteValueAt("_nvSpd2") = CByte(value)
                    ByteValueAt("_nvSpd3") = CByte(value)
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = CByte(value)
                        ByteValueAt("_nvSpd5") = CByte(value)
                    End If
                Case UserMemory.Tap.T3
                    ' Under DC control power, T3's slots belong to T2, so assigning T3 then
                    ' changes nothing.
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd4") = CByte(value)
                        ByteValueAt("_nvSpd5") = CByte(value)
                    End If
                Case UserMemory.Tap.T4
                    ' T4 owns slots 6 to 11. With DC control power it also fills slots 12 to 17,
                    ' which T5 owns otherwise.
                    ByteValueAt("_nvSpd6") = CByte(value)
                    ByteValueAt("_nvSpd7") = CByte(value)
                    ByteValueAt("_nvSpd8") = CByte(value)
                    ByteValueAt("_nvSpd9") = CByte(value)
                    ByteValueAt("_nvSpd10") = CByte(value)
                    ByteValueAt("_nvSpd11") = CByte(value)
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSpd12") = CByte(value)
                        ByteValueAt("_nvSpd13") = CByte(value)
                        ByteValueAt("_nvSpd14") = CByte(value)
                        ByteValueAt("_nvSpd15") = CByte(value)
                        ByteValueAt("_nvSpd16") = CByte(value)
                        ByteValueAt("_nvSpd17") = CByte(value)
                    End If
                Case UserMemory.Tap.T5
                    ' Like T3, T5 writes its six slots only when control power is not DC.
                    If ControlPowerSource <> Ctl_Voltage.DC Then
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
    ''' Gives a fixed full-output torque for each Horsepower value. A horsepower with no case here
    ''' returns 0, which callers dividing by this result must handle.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Horsepower
            Case HP.One
                Return 80
            Case UserMemory.HP.OneHalf
                Return 40
            Case UserMemory.HP.ThreeQuarter
                Return 60
            Case UserMemory.HP.OneThird
                Return 27
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Matches the product type passed to MemoryMap and to NewSecondaryMemory in the constructor.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        Get
            Return ProductTypes.ECM_WD
        End Get
    End Property

    ''' <summary>
    ''' Decided only by bits 0 to 3 of _nvFeatureSet2, checked from bit 0 upward; the
    ''' appInputVoltage argument does not affect the result.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short

        Dim taps1 As Boolean = ((ByteValueAt("_nvFeatureSet2") And &H1) > 0)
        Dim taps2 As Boolean = ((ByteValueAt("_nvFeatureSet2") And &H2) > 0)
        Dim taps3 As Boolean = ((ByteValueAt("_nvFeatureSet2") And &H4) > 0)
        Dim taps4 As Boolean = ((ByteValueAt("_nvFeatureSet2") And &H8) > 0)

        ' The lowest set bit wins. Example: a feature byte of 0x06 has bit 1 set before bit 2, so
        ' 2 taps are allowed. With none of bits 0 to 3 set, the result is 5.
        If taps1 = True Then
            NumTapsAllowed = 1
        ElseIf taps2 = True Then
            NumTapsAllowed = 2
        ElseIf taps3 = True Then
            NumTapsAllowed = 3
        ElseIf taps4 = True Then
            NumTapsAllowed = 4
        Else
            NumTapsAllowed = 5
        End If
    End Function

    ''' <summary>
    ''' The getter checks the flags in a fixed order, PWM first, then discrete, then serial. If no
    ''' flag is set it reports TSTAT, so TSTAT comes back both for the discrete flag and for no
    ''' flag.
    ''' </summary>
    Public Overrides Property OpMode() As UserMemory.OperatingMode
        Get
            If Me.PWM_Mode = True Then
                OpMode = OperatingMode.PWM
            ElseIf Me.Discrete_Mode = True Then
                OpMode = OperatingMode.TSTAT
            ElseIf Me.Serial_Input_Mode = True Then
                OpMode = OperatingMode.SERIAL
            Else
                OpMode = OperatingMode.TSTAT
            End If
        End Get

        Set(ByVal value As UserMemory.OperatingMode)
            ' The setter assigns True to the single flag property that matches. Reading back
            ' follows the getter's priority order, so what comes back depends on how those base
            ' properties handle the other flags.
            Select Case value
                Case UserMemory.OperatingMode.PWM
                    Me.PWM_Mode = True
                Case UserMemory.OperatingMode.TSTAT
                    Me.Discrete_Mode = True
                Case UserMemory.OperatingMode.SERIAL
                    Me.Serial_Input_Mode = True
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property 'OpMode

    ''' <summary>
    ''' Delegates to the private helpers, which use bits 0 and 1 of _nvFlg3.
    ''' </summary>
    Public Overrides Property OutputState() As UserMemory.Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(ByVal Value As UserMemory.Output_Mode)
            SetOutputMode(Value)
        End Set
    End Property

    ''' <summary>
    ''' The whole byte count must agree with the High and Low pair below, which split the same
    ''' 16-bit value: 13 is high byte 0 and low byte 13.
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

    ''' <summary>
    ''' With the high byte 0 above, the start of production copy A is 0 * 256 + 212 = 212.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return 212
        End Get
    End Property

    ''' <summary>
    ''' Production copy B covers 6 bytes, split as high byte 0 and low byte 6 below.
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

    ''' <summary>
    ''' With the high byte 1 above, the start of production copy B is 1 * 256 + 0 = 256. Copy A ends
    ''' at 212 + 13 = 225, so the two ranges do not overlap.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Direction bits live in the _nvDelFlg bytes, which they share with the off-delay nibble in
    ''' OffDelay. GetRotation and SetRotation from the base class pick out and merge those bits.
    ''' </summary>
    Public Overrides Property Rotation(ByVal tapNo As UserMemory.Tap) As UserMemory.Rotation_Direction
        Get
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ' As in Demand, each tap is read from the first slot of its group, so T3, T4
                    ' and T5 read slots 4, 6 and 12.
                    Rotation = GetRotation((ByteValueAt("_nvDelFlg0")))
                Case UserMemory.Tap.T1
                    Rotation = GetRotation((ByteValueAt("_nvDelFlg1")))
                Case UserMemory.Tap.T2
                    Rotation = GetRotation((ByteValueAt("_nvDelFlg2")))
                Case UserMemory.Tap.T3
                    Rotation = GetRotation((ByteValueAt("_nvDelFlg4")))
                Case UserMemory.Tap.T4
                    Rotation = GetRotation((ByteValueAt("_nvDelFlg6")))
                Case UserMemory.Tap.T5
                    Rotation = GetRotation((ByteValueAt("_nvDelFlg12")))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As UserMemory.Rotation_Direction)
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ' T0 and T1 each also rewrite _nvVspFlgs, so whichever of the two is set last
                    ' decides that byte's direction bits.
                    ByteValueAt("_nvDelFlg0") = SetRotation((ByteValueAt("_nvDelFlg0")), value)
                    ByteValueAt("_nvVspFlgs") = SetRotation((ByteValueAt("_nvVspFlgs")), value)
                Case UserMemory.Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation((ByteValueAt("_nvDelFlg1")), value)
                    ByteValueAt("_nvVspFlgs") = SetRotation((ByteValueAt("_nvVspFlgs")), value)
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvDelFlg2") = SetRotation((ByteValueAt("_nvDelFlg2")), value)
                    ByteValueAt("_nvDelFlg3") = SetRotation((ByteValueAt("_nvDelFlg3")), value)
                    ' Same DC rule as Demand: under DC control power, T2 also takes slots 4 and 5,
                    ' and T3 assignments are then ignored.
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = SetRotation((ByteValueAt("_nvDelFlg4")), value)
                        ByteValueAt("_nvDelFlg5") = SetRotation((ByteValueAt("_nvDelFlg5")), value)
                    End If
                Case UserMemory.Tap.T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg4") = SetRotation((ByteValueAt("_nvDelFlg4")), value)
                        ByteValueAt("_nvDelFlg5") = SetRotation((ByteValueAt("_nvDelFlg5")), value)
                    End If
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvDelFlg6") = SetRotation((ByteValueAt("_nvDelFlg6")), value)
                    ByteValueAt("_nvDelFlg7") = SetRotation((ByteValueAt("_nvDelFlg7")), value)
                    ByteValueAt("_nvDelFlg8") = SetRotation((ByteValueAt("_nvDelFlg8")), value)
                    ByteValueAt("_nvDelFlg9") = SetRotation((ByteValueAt("_nvDelFlg9")), value)
                    ByteValueAt("_nvDelFlg10") = SetRotation((ByteValueAt("_nvDelFlg10")), value)
                    ByteValueAt("_nvDelFlg11") = SetRotation((ByteValueAt("_nvDelFlg11")), value)
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = SetRotation((ByteValueAt("_nvDelFlg12")), value)
                        ByteValueAt("_nvDelFlg13") = SetRotation((ByteValueAt("_nvDelFlg13")), value)
                        ByteValueAt("_nvDelFlg14") = SetRotation((ByteValueAt("_nvDelFlg14")), value)
                        ByteValueAt("_nvDelFlg15") = SetRotation((ByteValueAt("_nvDelFlg15")), value)
                        ByteValueAt("_nvDelFlg16") = SetRotation((ByteValueAt("_nvDelFlg16")), value)
                        ByteValueAt("_nvDelFlg17") = SetRotation((ByteValueAt("_nvDelFlg17")), value)
                    End If
                Case UserMemory.Tap.T5
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvDelFlg12") = SetRotation((ByteValueAt("_nvDelFlg12")), value)
                        ByteValueAt("_nvDelFlg13") = SetRotation((ByteValueAt("_nvDelFlg13")), value)
                        ByteValueAt("_nvDelFlg14") = SetRotation((ByteValueAt("_nvDelFlg14")), value)
                        ByteValueAt("_nvDelFlg15") = SetRotation((ByteValueAt("_nvDelFlg15")), value)
                        ByteValueAt("_nvDelFlg16") = SetRotation((ByteValueAt("_nvDelFlg16")), value)
                        ByteValueAt("_nvDelFlg17") = SetRotation((ByteValueAt("_nvDelFlg17")), value)
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Report text for Horsepower. Any value without a case gives "???" rather than an exception.
    ''' </summary>
    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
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
    ''' The off slew rate is the low nibble of each _nvSr byte, and SlewOn keeps its value in the
    ''' high nibble of the same bytes.
    ''' </summary>
    Public Overrides Property SlewOff(ByVal TapNo As UserMemory.Tap) As UserMemory.Slew_Rate
        Get
            Select Case TapNo
                Case UserMemory.Tap.T1
                    ' The nibble is passed to the base GetSlewRate as its decimal string. T0 has
                    ' no case, so reading T0 throws InvalidEnumArgumentException.
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr1") And &HF))
                Case UserMemory.Tap.T2
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr2") And &HF))
                Case UserMemory.Tap.T3
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr4") And &HF))
                Case UserMemory.Tap.T4
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr6") And &HF))
                Case UserMemory.Tap.T5
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr12") And &HF))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As UserMemory.Slew_Rate)
            ' CByte of the enum throws OverflowException before the check for values outside 0 to
            ' 255; the check then rejects 16 to 255 with UserMemoryException.
            If CByte(value) < 0 Or CByte(value) > 15 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Down(Off) value out of range.")
            Dim byteTmp As Byte = CByte(CByte(value) And &HF)
            Select Case TapNo
                Case UserMemory.Tap.T1
                    ' Merges the new low nibble with the stored high nibble. Example: a stored
                    ' 0xA3 with value 5 gives 0x05 Or 0xA0 = 0xA5, so SlewOn's A stays. T0 and any
                    ' other tap without a case are ignored.
                    ByteValueAt("_nvSr1") = CByte(byteTmp Or (ByteValueAt("_nvSr1") And &HF0))
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvSr2") = CByte(byteTmp Or (ByteValueAt("_nvSr2") And &HF0))
                    ByteValueAt("_nvSr3") = CByte(byteTmp Or (ByteValueAt("_nvSr3") And &HF0))
                    ' The same DC fan-out as Demand applies, so under DC power T3 and T5
                    ' assignments leave their slots unchanged.
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = CByte(byteTmp Or (ByteValueAt("_nvSr4") And &HF0))
                        ByteValueAt("_nvSr5") = CByte(byteTmp Or (ByteValueAt("_nvSr5") And &HF0))
                    End If
                Case UserMemory.Tap.T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = CByte(byteTmp Or (ByteValueAt("_nvSr4") And &HF0))
                        ByteValueAt("_nvSr5") = CByte(byteTmp Or (ByteValueAt("_nvSr5") And &HF0))
                    End If
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvSr6") = CByte(byteTmp Or (ByteValueAt("_nvSr6") And &HF0))
                    ByteValueAt("_nvSr7") = CByte(byteTmp Or (ByteValueAt("_nvSr7") And &HF0))
                    ByteValueAt("_nvSr8") = CByte(byteTmp Or (ByteValueAt("_nvSr8") And &HF0))
                    ByteValueAt("_nvSr9") = CByte(byteTmp Or (ByteValueAt("_nvSr9") And &HF0))
                    ByteValueAt("_nvSr10") = CByte(byteTmp Or (ByteValueAt("_nvSr10") And &HF0))
                    ByteValueAt("_nvSr11") = CByte(byteTmp Or (ByteValueAt("_nvSr11") And &HF0))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = CByte(byteTmp Or (ByteValueAt("_nvSr12") And &HF0))
                        ByteValueAt("_nvSr13") = CByte(byteTmp Or (ByteValueAt("_nvSr13") And &HF0))
                        ByteValueAt("_nvSr14") = CByte(byteTmp Or (ByteValueAt("_nvSr14") And &HF0))
                        ByteValueAt("_nvSr15") = CByte(byteTmp Or (ByteValueAt("_nvSr15") And &HF0))
                        ByteValueAt("_nvSr16") = CByte(byteTmp Or (ByteValueAt("_nvSr16") And &HF0))
                        ByteValueAt("_nvSr17") = CByte(byteTmp Or (ByteValueAt("_nvSr17") And &HF0))
                    End If
                Case UserMemory.Tap.T5
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = CByte(byteTmp Or (ByteValueAt("_nvSr12") And &HF0))
                        ByteValueAt("_nvSr13") = CByte(byteTmp Or (ByteValueAt("_nvSr13") And &HF0))
                        ByteValueAt("_nvSr14") = CByte(byteTmp Or (ByteValueAt("_nvSr14") And &HF0))
                        ByteValueAt("_nvSr15") = CByte(byteTmp Or (ByteValueAt("_nvSr15") And &HF0))
                        ByteValueAt("_nvSr16") = CByte(byteTmp Or (ByteValueAt("_nvSr16") And &HF0))
                        ByteValueAt("_nvSr17") = CByte(byteTmp Or (ByteValueAt("_nvSr17") And &HF0))
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The on slew rate is the high nibble of the _nvSr bytes. The getter shifts right by 4 and
    ''' masks, and like SlewOff it throws for T0.
    ''' </summary>
    Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case UserMemory.Tap.T1
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr1") >> 4) And &HF))
                Case UserMemory.Tap.T2
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr2") >> 4) And &HF))
                Case UserMemory.Tap.T3
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr4") >> 4) And &HF))
                Case UserMemory.Tap.T4
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr6") >> 4) And &HF))
                Case UserMemory.Tap.T5
                    Return GetSlewRate(CStr((ByteValueAt("_nvSr12") >> 4) And &HF))
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As Slew_Rate)
            If CByte(value) < 0 Or CByte(value) > 15 Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Up(On) value out of range.")
            ' A value up to 15 shifted left by 4 fits in a byte, with 15 giving 240. Example:
            ' value 3 becomes 0x30.
            Dim byteTmp As Byte = CByte(value) << 4
            Select Case tapNo
                Case UserMemory.Tap.T1
                    ' Keeps the stored low nibble. Example: a stored 0xA5 with value 3 gives 0x30
                    ' Or 0x05 = 0x35, so SlewOff's 5 stays.
                    ByteValueAt("_nvSr1") = CByte(byteTmp Or (ByteValueAt("_nvSr1") And &HF))
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvSr2") = CByte(byteTmp Or (ByteValueAt("_nvSr2") And &HF))
                    ByteValueAt("_nvSr3") = CByte(byteTmp Or (ByteValueAt("_nvSr3") And &HF))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = CByte(byteTmp Or (ByteValueAt("_nvSr4") And &HF))
                        ByteValueAt("_nvSr5") = CByte(byteTmp Or (ByteValueAt("_nvSr5") And &HF))
                    End If
                Case UserMemory.Tap.T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr4") = CByte(byteTmp Or (ByteValueAt("_nvSr4") And &HF))
                        ByteValueAt("_nvSr5") = CByte(byteTmp Or (ByteValueAt("_nvSr5") And &HF))
                    End If
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvSr6") = CByte(byteTmp Or (ByteValueAt("_nvSr6") And &HF))
                    ByteValueAt("_nvSr7") = CByte(byteTmp Or (ByteValueAt("_nvSr7") And &HF))
                    ByteValueAt("_nvSr8") = CByte(byteTmp Or (ByteValueAt("_nvSr8") And &HF))
                    ByteValueAt("_nvSr9") = CByte(byteTmp Or (ByteValueAt("_nvSr9") And &HF))
                    ByteValueAt("_nvSr10") = CByte(byteTmp Or (ByteValueAt("_nvSr10") And &HF))
                    ByteValueAt("_nvSr11") = CByte(byteTmp Or (ByteValueAt("_nvSr11") And &HF))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = CByte(byteTmp Or (ByteValueAt("_nvSr12") And &HF))
                        ByteValueAt("_nvSr13") = CByte(byteTmp Or (ByteValueAt("_nvSr13") And &HF))
                        ByteValueAt("_nvSr14") = CByte(byteTmp Or (ByteValueAt("_nvSr14") And &HF))
                        ByteValueAt("_nvSr15") = CByte(byteTmp Or (ByteValueAt("_nvSr15") And &HF))
                        ByteValueAt("_nvSr16") = CByte(byteTmp Or (ByteValueAt("_nvSr16") And &HF))
                        ByteValueAt("_nvSr17") = CByte(byteTmp Or (ByteValueAt("_nvSr17") And &HF))
                    End If
                Case UserMemory.Tap.T5
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        ByteValueAt("_nvSr12") = CByte(byteTmp Or (ByteValueAt("_nvSr12") And &HF))
                        ByteValueAt("_nvSr13") = CByte(byteTmp Or (ByteValueAt("_nvSr13") And &HF))
                        ByteValueAt("_nvSr14") = CByte(byteTmp Or (ByteValueAt("_nvSr14") And &HF))
                        ByteValueAt("_nvSr15") = CByte(byteTmp Or (ByteValueAt("_nvSr15") And &HF))
                        ByteValueAt("_nvSr16") = CByte(byteTmp Or (ByteValueAt("_nvSr16") And &HF))
                        ByteValueAt("_nvSr17") = CByte(byteTmp Or (ByteValueAt("_nvSr17") And &HF))
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gives each tap's report state (active, output or inactive) from a tap count and the base
    ''' RptInputType and RptOutputType strings. The exact output string "T4 Out, T5 12v" is what
    ''' moves T4 and T5 into the output state.
    ''' </summary>
    Public Overrides Function TapActive(ByVal tapNo As UserMemory.Tap, Optional ByVal NumTaps As Integer = 0) As UserMemory.TapState

        ' Zero is the default, so a caller cannot ask for zero taps; it is replaced by Taps, which
        ' gives 1 or 2 or throws when both speed slots are zero.
        If NumTaps = 0 Then NumTaps = Taps

        ' Only a negative NumTaps reaches this branch. Every tap is inactive here except T4 and
        ' T5, which become output when the output type string matches.
        If NumTaps < 1 Then
            Select Case tapNo
                Case UserMemory.Tap.T1
                    TapActive = TapState.inactive
                Case UserMemory.Tap.T2
                    TapActive = TapState.inactive
                Case UserMemory.Tap.T3
                    TapActive = TapState.inactive
                Case UserMemory.Tap.T4
                    If RptOutputType <> "T4 Out, T5 12v" Then
                        TapActive = TapState.inactive
                    Else
                        TapActive = TapState.output
                    End If
                Case UserMemory.Tap.T5
                    If RptOutputType <> "T4 Out, T5 12v" Then
                        TapActive = TapState.inactive
                    Else
                        TapActive = TapState.output
                    End If
                Case Else
                    TapActive = TapState.inactive
            End Select
        ElseIf NumTaps < 1 Or NumTaps > 5 Then
            TapActive = UserMemory.TapState.inactive
        ElseIf NumTaps = 1 Then
            If tapNo = UserMemory.Tap.T1 Then
                TapActive = UserMemory.TapState.active
            Else
                TapActive = UserMemory.TapState.inactive
            End If
        ElseIf NumTaps = 2 Then
            ' The DC and non-DC branches give the same result here: T1 and T2 are active, and T4
            ' and T5 become output only with the matching output type.
            If RptInputType <> "DC" Then
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T4
                            TapActive = UserMemory.TapState.output
                        Case UserMemory.Tap.T5
                            TapActive = UserMemory.TapState.output
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                End If
            Else
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T4
                            TapActive = UserMemory.TapState.output
                        Case UserMemory.Tap.T5
                            TapActive = UserMemory.TapState.output
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                End If
            End If
        ElseIf NumTaps = 3 Then
            ' Outside DC input, T1 to T3 are active, and the matching output type also marks T4
            ' and T5 as output.
            If RptInputType <> "DC" Then
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T3
                            TapActive = UserMemory.TapState.active
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                Else
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T3
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T4
                            TapActive = UserMemory.TapState.output
                        Case UserMemory.Tap.T5
                            TapActive = UserMemory.TapState.output
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                End If
            Else
                ' With DC input and no matching output type, T1, T2 and T4 are active and T3 is
                ' inactive.
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T4
                            TapActive = UserMemory.TapState.active
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                Else
                    ' With DC input and the matching output type, every tap is reported inactive
                    ' for three taps.
                    TapActive = UserMemory.TapState.inactive
                End If
            End If

        ElseIf NumTaps = 4 Then
            ' Outside DC input with no matching output type, T1 to T4 are active; the matching
            ' output type makes every tap inactive.
            If RptInputType <> "DC" Then
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T3
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T4
                            TapActive = UserMemory.TapState.active
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                Else
                    TapActive = UserMemory.TapState.inactive
                End If
            Else
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                    End Select
                Else
                End If
                ' Every tap is inactive for four taps with DC input, whatever the output type.
                TapActive = UserMemory.TapState.inactive
            End If
        ElseIf NumTaps = 5 Then
            ' Five taps follow the four-tap pattern: outside DC input with no matching output type
            ' all five are active, and every other case makes every tap inactive.
            If RptInputType <> "DC" Then
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                        Case UserMemory.Tap.T1
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T2
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T3
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T4
                            TapActive = UserMemory.TapState.active
                        Case UserMemory.Tap.T5
                            TapActive = UserMemory.TapState.active
                        Case Else
                            TapActive = UserMemory.TapState.inactive
                    End Select
                Else
                    TapActive = UserMemory.TapState.inactive
                End If
            Else
                If RptOutputType <> "T4 Out, T5 12v" Then
                    Select Case tapNo
                    End Select
                Else
                End If
                TapActive = UserMemory.TapState.inactive
            End If
        Else
            TapActive = UserMemory.TapState.inactive
        End If
    End Function

    ''' <summary>
    ''' Counts taps from the speed slots, each treated as a Boolean where any nonzero byte is True.
    ''' A nonzero _nvSpd2 gives 2, or else a nonzero _nvSpd1 gives 1, or else it throws. For
    ''' example, _nvSpd2 = 0 with _nvSpd1 = 40 gives 1.
    ''' </summary>
    Public Overrides ReadOnly Property Taps() As Short
        Get
            If ByteValueAt("_nvSpd2") Then
                Return 2
            ElseIf ByteValueAt("_nvSpd1") Then
                Return 1
            Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
            End If
        End Get
    End Property

    ''' <summary>
    ''' The user memory block is 262 bytes long and starts at the High and Low offsets below.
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

    ''' <summary>
    ''' The pass-marks area is one byte long with high offset byte 40.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return 40
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return 40
        End Get
    End Property

    ''' <summary>
    ''' Together with the high byte 40 above, user memory starts at 40 * 256 + 0 = 10240.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides Function UserAreaByteParamName(ByVal PageNumber As Short, ByVal ByteNumber As Short) As String
        ' CType throws InvalidCastException unless SecondaryUserMemory is a
        ' SecondaryUserMemory3P0. The returned name is "eeUser_" joined with that object's answer
        ' for the page and byte.
        Return "eeUser_" & CType(SecondaryUserMemory, SecondaryUserMemory3P0).UserPageByte(PageNumber, ByteNumber)
    End Function

    Public Property UserAreaPageByte(ByVal PageNumber As Short, ByVal ByteNumber As Short) As Short
        Get
            ' Reads and writes go straight to the secondary memory object, not to this object's
            ' own bytes, with the same cast requirement as UserAreaByteParamName.
            Return CType(SecondaryUserMemory, SecondaryUserMemory3P0).PageByte(PageNumber, ByteNumber)
        End Get
        Set(ByVal Value As Short)
            CType(SecondaryUserMemory, SecondaryUserMemory3P0).PageByte(PageNumber, ByteNumber) = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets profiles collection
    ''' </summary>
    ''' <value>ProfileCollection objects</value>
    ''' <returns>Collection of Profile objects</returns>
    Public Property Profiles() As ProfileCollection
        Get
            Return m_profiles
        End Get
        Set(ByVal value As ProfileCollection)
            ' Replacing the collection gives the memory a new GUID_ee only after construction has
            ' finished. The constructor assigns m_profiles directly, so its own initialization
            ' never triggers this.
            If blnAllowGUIDUpdate = True Then GUID_ee = Guid.NewGuid
            m_profiles = value
        End Set
    End Property

    Public Property ProfileUserAreaFirstPageNumber() As Short
        Get
            ' The stored byte is the page number plus 0x10. Example: a stored 0x12 reads back as
            ' page 2.
            Return CShort(CShort(Me.ByteValueAt("_nvUserPage")) - &H10)
        End Get
        Set(ByVal value As Short)
            ' Stores value + 16, so CByte throws OverflowException for values below -16 or above
            ' 239.
            Me.ByteValueAt("_nvUserPage") = CByte(value + &H10)
        End Set
    End Property

    Public Property ProfileUserAreaLastPageNumber() As Short
        Get
            Return CShort(CShort(Me.ByteValueAt("_nvReservPage")) - &H10)
        End Get
        Set(ByVal value As Short)
            ' The explicit check rejects negative values. Because 16 is added before CByte, only 0
            ' to 239 are actually stored, and 240 to 255 raise OverflowException instead.
            If value < 0 Or value > &HFF Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            End If
            Me.ByteValueAt("_nvReservPage") = CByte(value + &H10)
        End Set
    End Property

    'New Properties 
    Public Property DSITimeoutState() As Timeout_Mode
        Get
            ' Uses bit 4 of _nvFlg3 through the private helpers, separate from the output-mode
            ' bits 0 and 1 of the same byte.
            Return GetDSITimeout()
        End Get
        Set(ByVal value As Timeout_Mode)
            SetDSITimeout(value)
        End Set
    End Property 'DSITimeoutState

    Public Property MaxOffDelay() As Short
        Get
            Return CShort(Me.ByteValueAt("_nvDelMax"))
        End Get
        Set(ByVal value As Short)
            ' No range check here: only the low 8 bits are kept. Example: 300 And 255 stores 44,
            ' and -1 stores 255.
            Me.ByteValueAt("_nvDelMax") = CByte(value And &HFF)
        End Set
    End Property

    Public Property DSIDemand() As Short
        Get
            Return CShort(Me.ByteValueAt("_nvDefDmnd"))
        End Get
        Set(ByVal value As Short)
            ' Unlike MaxOffDelay, values outside 0 to 255 are rejected with UserMemoryException
            ' rather than masked.
            If value < 0 Or value > &HFF Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            End If
            Me.ByteValueAt("_nvDefDmnd") = CByte(value)
        End Set
    End Property

    Public Property OffDelay(ByVal tapNo As UserMemory.Tap) As Short
        Get
            Select Case tapNo
                Case UserMemory.Tap.T1
                    ' The off delay is the high nibble of the tap's _nvDelFlg byte, and the low
                    ' nibble holds the bits that Rotation edits. T0 has no case, so reading T0
                    ' throws.
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg1")) >> 4) And &HF)
                Case UserMemory.Tap.T2
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg2")) >> 4) And &HF)
                Case UserMemory.Tap.T3
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg4")) >> 4) And &HF)
                Case UserMemory.Tap.T4
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg6")) >> 4) And &HF)
                Case UserMemory.Tap.T5
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg12")) >> 4) And &HF)
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As Short)
            ' Only 0 to 15 fit in the high nibble. Any other value throws before anything is
            ' written.
            If value < 0 Or value > &HF Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("OffDelay value out of range.")
            End If
            Dim bytTemp As Byte = CByte(value << 4)
            Select Case tapNo
                Case UserMemory.Tap.T1
                    ' Keeps the stored low nibble. Example: value 6 gives 0x60, and a stored 0x0B
                    ' becomes 0x6B. Other taps follow the same DC fan-out as Demand, and T0 is
                    ' ignored.
                    Me.ByteValueAt("_nvDelFlg1") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg1") And &HF))
                Case UserMemory.Tap.T2
                    Me.ByteValueAt("_nvDelFlg2") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg2") And &HF))
                    Me.ByteValueAt("_nvDelFlg3") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg3") And &HF))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        Me.ByteValueAt("_nvDelFlg4") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg4") And &HF))
                        Me.ByteValueAt("_nvDelFlg5") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg5") And &HF))
                    End If
                Case UserMemory.Tap.T3
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        Me.ByteValueAt("_nvDelFlg4") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg4") And &HF))
                        Me.ByteValueAt("_nvDelFlg5") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg5") And &HF))
                    End If
                Case UserMemory.Tap.T4
                    Me.ByteValueAt("_nvDelFlg6") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg6") And &HF))
                    Me.ByteValueAt("_nvDelFlg7") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg7") And &HF))
                    Me.ByteValueAt("_nvDelFlg8") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg8") And &HF))
                    Me.ByteValueAt("_nvDelFlg9") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg9") And &HF))
                    Me.ByteValueAt("_nvDelFlg10") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg10") And &HF))
                    Me.ByteValueAt("_nvDelFlg11") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg11") And &HF))
                    If ControlPowerSource = Ctl_Voltage.DC Then
                        Me.ByteValueAt("_nvDelFlg12") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg12") And &HF))
                        Me.ByteValueAt("_nvDelFlg13") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg13") And &HF))
                        Me.ByteValueAt("_nvDelFlg14") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg14") And &HF))
                        Me.ByteValueAt("_nvDelFlg15") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg15") And &HF))
                        Me.ByteValueAt("_nvDelFlg16") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg16") And &HF))
                        Me.ByteValueAt("_nvDelFlg17") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg17") And &HF))
                    End If
                Case UserMemory.Tap.T5
                    If ControlPowerSource <> Ctl_Voltage.DC Then
                        Me.ByteValueAt("_nvDelFlg12") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg12") And &HF))
                        Me.ByteValueAt("_nvDelFlg13") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg13") And &HF))
                        Me.ByteValueAt("_nvDelFlg14") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg14") And &HF))
                        Me.ByteValueAt("_nvDelFlg15") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg15") And &HF))
                        Me.ByteValueAt("_nvDelFlg16") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg16") And &HF))
                        Me.ByteValueAt("_nvDelFlg17") = CByte(bytTemp Or (Me.ByteValueAt("_nvDelFlg17") And &HF))
                    End If
            End Select
        End Set
    End Property

    Public ReadOnly Property RptDirOfRotation() As String
        Get
            ' Uses T1's direction as the motor's direction. If that value is neither CW nor CCW,
            ' the getter ends without a Return and yields Nothing.
            Select Case Me.Rotation(Tap.T1)
                Case Rotation_Direction.CW
                    Return "CW"
                Case Rotation_Direction.CCW
                    Return "CCW"
            End Select
        End Get
    End Property

    Public ReadOnly Property RptOffDelay(ByVal tapNo As UserMemory.Tap) As String
        Get
            If TapActive(tapNo) = TapState.active Then
                ' Turns the stored code into report text: 1, 2, 3, 5 and 6 map to 30, 45, 60, 90
                ' and 120, while 0, 4 and codes above 6 all report "0".
                Select Case CInt(Me.OffDelay(tapNo))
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
                If tapNo = UserMemory.Tap.T4 Then
                    Return "Output"
                ElseIf tapNo = UserMemory.Tap.T5 Then
                    Return "+12v"
                Else
                    Return ""
                End If

            Else
                Return ""
            End If

        End Get
    End Property

    Public ReadOnly Property RptPctFullOutput(ByVal tapNo As UserMemory.Tap) As String
        Get
            If TapActive(tapNo) = TapState.active Then
                ' CSng of the demand is used as a Boolean, so a zero demand on an active tap
                ' reports an empty string instead of 0.00.
                If CSng(Me.Demand(tapNo)) Then
                    ' Percentage of the 0 to 255 range with two decimals. Example: a demand of 128
                    ' gives 128 / 255 * 100 = 50.196, shown as "50.20".
                    Return Format(CDbl(Me.Demand(tapNo)) / 255 * 100, "0.00")
                Else
                    Return ""
                End If
            ElseIf TapActive(tapNo) = TapState.output Then
                If tapNo = UserMemory.Tap.T4 Then
                    Return "Output"
                ElseIf tapNo = UserMemory.Tap.T5 Then
                    Return "+12v"
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Get
    End Property

#End Region

#Region " Private Methods "

    Private Function GetOutputMode() As Output_Mode
        ' Reads bits 0 and 1 of _nvFlg3 as one switch: if either is set the output counts as ON,
        ' so a byte of 0x01 reads as ON.
        If ((Me.ByteValueAt("_nvFlg3") And &H3) = 0) Then
            Return UserMemory.Output_Mode.Output_OFF
        Else
            Return UserMemory.Output_Mode.Output_ON
        End If
    End Function
    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        Select Case mode
            Case UserMemory.Output_Mode.Output_ON
                ' Turning the output on sets both bits 0 and 1, and turning it off clears both.
                ' Other bits of _nvFlg3, such as the DSI timeout bit 4, stay as they were.
                Me.ByteValueAt("_nvFlg3") = CByte(Me.ByteValueAt("_nvFlg3") Or &H3)
            Case UserMemory.Output_Mode.Output_OFF
                Me.ByteValueAt("_nvFlg3") = CByte(Me.ByteValueAt("_nvFlg3") And Not &H3)
            ' Any other enum value leaves _nvFlg3 unchanged.
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' The timeout switch shares _nvFlg3 with the output mode. It uses bit 4 (0x10), which does not
    ''' overlap the 0x03 mask used by the output helpers.
    ''' </summary>
    Private Function GetDSITimeout() As Timeout_Mode
        ' Only bit 4 of _nvFlg3 decides the timeout state that is read back.
        If ((Me.ByteValueAt("_nvFlg3") And &H10) = 0) Then
            Return Timeout_Mode.Timeout_OFF
        Else
            Return Timeout_Mode.Timeout_ON
        End If
    End Function
    Private Sub SetDSITimeout(ByVal mode As Timeout_Mode)
        Select Case mode
            Case Timeout_Mode.Timeout_ON
                ' Sets or clears only bit 4. A mode other than ON or OFF leaves the byte
                ' unchanged.
                Me.ByteValueAt("_nvFlg3") = CByte(Me.ByteValueAt("_nvFlg3") Or &H10)
            Case Timeout_Mode.Timeout_OFF
                Me.ByteValueAt("_nvFlg3") = CByte(Me.ByteValueAt("_nvFlg3") And Not &H10)
        End Select
    End Sub

#End Region


End Class
