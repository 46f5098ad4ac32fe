' Models the programmable memory image of one motor control as typed properties over named bytes
' that are read and written through ByteValueAt, with fixed offsets and byte counts that tell
' callers which regions to transfer. Per-tap settings such as demand, rotation and slew rates map
' taps T0–T2 onto slots 0–2 and T3–T8 onto slots 6–11. Which taps count as active depends on
' whether the expected-voltage text starts with "460". Demand bytes encode rpm through a speed
' factor chosen by a speed-range bit, so UpdateSpeedRange flips that bit and then re-encodes every
' stored demand from the old factor to the new one. The constructor zeroes the raw array, builds
' the map and defaults, and issues a new GUID while GUID updating is switched off.
Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib

Public Class UserMemoryCR142Lorrovex
    Inherits UserMemory
    ''' <summary>
    ''' Passes an empty path to the base constructor and uses Path only for this product's
    ''' MemoryMap; GUID updating is off for the whole body and is switched back on only as the last
    ''' step.
    ''' </summary>
    Public Sub New(Optional ByVal Path As String = "")
        MyBase.New("")
        'Do NOT generate GUID in Copy Properties()
        blnAllowGUIDUpdate = False
        'Clear Copy Properties() erasing GUID
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next
        ' The map is built with this product type and the caller's Path, and InitDefaults runs
        ' only after the map is in place.
        Map = New MemoryMap(UserMemory.ProductTypes.ECM_CR142_Lorrovex, Path)
        InitDefaults()
        ' Assigned after InitDefaults, so the new object ends with a freshly generated GUID
        ' whatever the defaults wrote.
        GUID_ee = Guid.NewGuid
        '--
        m_PgmVolts = "230v"
        'Instantiate a secondary memory object
        m_secondaryUserMemory = NewSecondaryMemory(UserMemory.ProductTypes.ECM_CR142_Lorrovex, SecondaryUserMemory.ReadType.Full)
        m_archiveInfo = New ECM_Archive_Info
        ' Low is the starting expectation; with Low, NumTapsAllowed gives 1 to 3 taps, and with
        ' any other level it gives 5.
        ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.Low
        'Allow GUID updating to happen in Copy Properties()
        blnAllowGUIDUpdate = True
    End Sub

    ''' <summary>
    ''' Copy specific data from a memory object to this memory table
    ''' </summary>
    ''' <remarks>This method must be called immediately after the memory object is created and before
    ''' program override values are defined, otherwise they will revert to their defaults.
    ''' </remarks>
    Public Overrides Sub CopyMemoryProperties(ByVal objSourceMemory As UserMemory)
        'copy base class properties
        MyBase.CopyMemoryProperties(objSourceMemory)
        ' Runs after the base copy, so the whole vEE array from the source replaces what is here.
        ' The length used is this object's vEE length, so a shorter source array makes Array.Copy
        ' throw ArgumentException.
        Array.Copy(objSourceMemory.vEE, vEE, vEE.Length)
    End Sub

    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return RegMode = UserMemory.RegulationMode.CFM
        End Get
        Set(ByVal value As Boolean)
            ' Reads through the base RegMode but writes bit 3 of _nvFlg1 directly. Turning the
            ' mode on clears bits 3 and 4 with &HE7 and then sets bit 3, which also drops speed
            ' mode: &H15 And &HE7 = &H05, Or &H8 = &H0D. Turning it off, or any write while
            ' Constant_CFM_Mode_Allowed is false, clears only bit 3.
            If Constant_CFM_Mode_Allowed Then
                If value = True Then
                    ByteValueAt("_nvFlg1") = Convert.ToByte((ByteValueAt("_nvFlg1") And &HE7) Or &H8) '%'00001000
                Else
                    ByteValueAt("_nvFlg1") = Convert.ToByte(ByteValueAt("_nvFlg1") And &HF7)
                End If
            Else
                ByteValueAt("_nvFlg1") = Convert.ToByte(ByteValueAt("_nvFlg1") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>Sets or Gets the Mode to Speed</summary>
    ''' <value>Set true to set mode to Speed</value>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return RegMode = UserMemory.RegulationMode.SPEED
        End Get
        Set(ByVal value As Boolean)
            ' Mirrors Constant_CFM_Mode on bit 4: enabling clears bits 3 and 4 and then sets &H10,
            ' so these two setters never leave both modes set. Disabling, or any write while the
            ' mode is not allowed, clears only bit 4.
            If Constant_Speed_Mode_Allowed Then
                If value = True Then
                    ByteValueAt("_nvFlg1") = Convert.ToByte((ByteValueAt("_nvFlg1") And &HE7) Or &H10) '%'00010000
                Else
                    ByteValueAt("_nvFlg1") = Convert.ToByte(ByteValueAt("_nvFlg1") And &HEF)
                End If
            Else
                ByteValueAt("_nvFlg1") = Convert.ToByte(ByteValueAt("_nvFlg1") And &HEF)
            End If
        End Set
    End Property

    'This function is used to set the Demand value for a particular Tap
    '-Introduced in revision 2.20
    Default Public Overrides Property Demand(ByVal tapNo As UserMemory.Tap) As Short
        Get
            ' T3 to T8 skip slots 3 to 5 and read _nvSpd6 to _nvSpd11; Rotation, SlewOff and
            ' SlewOn use the same tap-to-slot mapping. The byte widens to Short, so results lie in
            ' 0–255, and an unknown tap throws InvalidEnumArgumentException.
            Select Case tapNo
                Case UserMemory.Tap.T0
                    Return Convert.ToInt16(ByteValueAt("_nvSpd0"))
                Case UserMemory.Tap.T1
                    Return Convert.ToInt16(ByteValueAt("_nvSpd1"))
                Case UserMemory.Tap.T2
                    Return Convert.ToInt16(ByteValueAt("_nvSpd2"))
                Case UserMemory.Tap.T3
                    Return Convert.ToInt16(ByteValueAt("_nvSpd6"))
                Case UserMemory.Tap.T4
                    Return Convert.ToInt16(ByteValueAt("_nvSpd7"))
                Case UserMemory.Tap.T5
                    Return Convert.ToInt16(ByteValueAt("_nvSpd8"))
                Case UserMemory.Tap.T6
                    Return Convert.ToInt16(ByteValueAt("_nvSpd9"))
                Case UserMemory.Tap.T7
                    Return Convert.ToInt16(ByteValueAt("_nvSpd10"))
                Case UserMemory.Tap.T8
                    Return Convert.ToInt16(ByteValueAt("_nvSpd11"))
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal value As Short)
            'Range Check: valid range is 8 bits 0 to 255
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Demand value out of range.")
            ' Reached only after the 0–255 check, so Convert.ToByte cannot overflow here. A tap
            ' outside T0–T8 matches no case and nothing is written, whereas the getter throws for
            ' the same tap.
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ByteValueAt("_nvSpd0") = Convert.ToByte(value)
                Case UserMemory.Tap.T1
                    ByteValueAt("_nvSpd1") = Convert.ToByte(value)
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvSpd2") = Convert.ToByte(value)
                Case UserMemory.Tap.T3
                    ByteValueAt("_nvSpd6") = Convert.ToByte(value)
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvSpd7") = Convert.ToByte(value)
                Case UserMemory.Tap.T5
                    ByteValueAt("_nvSpd8") = Convert.ToByte(value)
                Case UserMemory.Tap.T6
                    ByteValueAt("_nvSpd9") = Convert.ToByte(value)
                Case UserMemory.Tap.T7
                    ByteValueAt("_nvSpd10") = Convert.ToByte(value)
                Case UserMemory.Tap.T8
                    ByteValueAt("_nvSpd11") = Convert.ToByte(value)
            End Select
        End Set
    End Property

    'This function returns the full torque output of the motor
    '-Depending on the motor controls under test, this value will be different
    '-This value is defined as the torque output of the motor when operating at 100% duty cycle
    '-Introduced in version 2.21
    Public Overrides Function GetFullOutputTorque() As Double
        ' Any horsepower not listed returns 0, including OneFifth, which RptHorsepower does
        ' recognise.
        Select Case Horsepower
            Case UserMemory.HP.One : Return 80
            Case UserMemory.HP.OneHalf : Return 40
            Case UserMemory.HP.ThreeQuarter : Return 60
            Case UserMemory.HP.OneThird : Return 27
            Case Else : Return 0
        End Select
    End Function

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_CR142_Lorrovex
        End Get
    End Property

    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As UserMemory.Ctl_Voltage_Level) As Short
        ' The feature byte is consulted only for Low control voltage. Bit 2 (&H4) limits the count
        ' to 1 tap, otherwise bit 3 (&H8) limits it to 2, otherwise it is 3. Bit 2 wins when both
        ' are set, so &H0C gives 1.
        If appInputVoltage = UserMemory.Ctl_Voltage_Level.Low Then
            Dim blnIs1TapOnly As Boolean = (ByteValueAt("_nvFeatureSet2") And &H4) > 0
            Dim blnIs2TapsOnly As Boolean = (ByteValueAt("_nvFeatureSet2") And &H8) > 0
            If blnIs1TapOnly Then
                Return 1
            ElseIf blnIs2TapsOnly Then
                Return 2
            Else
                Return 3
            End If
        Else
            Return 5 'always 5 taps if input voltage is high
        End If
    End Function

    Public Overrides Property OpMode() As UserMemory.OperatingMode
        Get
            ' Flags are tested in a fixed priority, so when several are true Autoswitch wins, then
            ' PWM, then Discrete, then Serial. With none set the result is still TSTAT, the same
            ' as Discrete.
            If Autoswitch_Mode Then
                Return UserMemory.OperatingMode.AUTOSWITCH
            ElseIf PWM_Mode Then
                Return UserMemory.OperatingMode.PWM
            ElseIf Discrete_Mode Then
                Return UserMemory.OperatingMode.TSTAT
            ElseIf Serial_Input_Mode Then
                Return UserMemory.OperatingMode.SERIAL
            Else
                Return UserMemory.OperatingMode.TSTAT
            End If
        End Get
        Set(ByVal value As UserMemory.OperatingMode)
            ' Only the chosen flag is set to True; this class touches no other flag, so if another
            ' flag stays set, the getter's priority order decides which mode is reported.
            Select Case value
                Case UserMemory.OperatingMode.PWM
                    PWM_Mode = True
                Case UserMemory.OperatingMode.TSTAT
                    Discrete_Mode = True
                Case UserMemory.OperatingMode.AUTOSWITCH
                    Autoswitch_Mode = True
                Case UserMemory.OperatingMode.SERIAL
                    Serial_Input_Mode = True
                Case Else
                    Throw New InvalidEnumArgumentException(value.ToString())
            End Select
        End Set
    End Property

    Public Overrides Property OutputState() As UserMemory.Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(ByVal value As UserMemory.Output_Mode)
            SetOutputMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Copy A spans 13 bytes starting at offset 212. Each High/Low pair gives the 16-bit value as
    ''' High*256+Low: 0*256+13 = 13 bytes and 0*256+212 = 212, so the block covers offsets 212 to
    ''' 224.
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
    ''' Copy B spans 6 bytes starting at 1*256+0 = 256, so it covers 256 to 261; 256+6 = 262, the
    ''' same figure as UserMemoryBytesToReadWrite.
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

    Public Overrides Property Rotation(ByVal tapNo As UserMemory.Tap) As UserMemory.Rotation_Direction
        Get
            ' Each tap's direction is decoded by GetRotation from that tap's own _nvDelFlg byte,
            ' using the same slot mapping as Demand; an unknown tap throws.
            Select Case tapNo
                Case UserMemory.Tap.T0
                    Return GetRotation(ByteValueAt("_nvDelFlg0"))
                Case UserMemory.Tap.T1
                    Return GetRotation(ByteValueAt("_nvDelFlg1"))
                Case UserMemory.Tap.T2
                    Return GetRotation(ByteValueAt("_nvDelFlg2"))
                Case UserMemory.Tap.T3
                    Return GetRotation(ByteValueAt("_nvDelFlg6"))
                Case UserMemory.Tap.T4
                    Return GetRotation(ByteValueAt("_nvDelFlg7"))
                Case UserMemory.Tap.T5
                    Return GetRotation(ByteValueAt("_nvDelFlg8"))
                Case UserMemory.Tap.T6
                    Return GetRotation(ByteValueAt("_nvDelFlg9"))
                Case UserMemory.Tap.T7
                    Return GetRotation(ByteValueAt("_nvDelFlg10"))
                Case UserMemory.Tap.T8
                    Return GetRotation(ByteValueAt("_nvDelFlg11"))
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal Value As UserMemory.Rotation_Direction)
            ' A tap outside T0–T8 matches no case and nothing is written.
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ' T0 and T1 also copy the direction into _nvVspFlgs, so that byte follows
                    ' whichever of the two was written last. The getter never reads _nvVspFlgs
                    ' back, and T2 to T8 leave it alone.
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), Value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), Value)
                Case UserMemory.Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), Value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), Value)
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), Value)
                Case UserMemory.Tap.T3
                    ByteValueAt("_nvDelFlg6") = SetRotation(ByteValueAt("_nvDelFlg6"), Value)
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvDelFlg7") = SetRotation(ByteValueAt("_nvDelFlg7"), Value)
                Case UserMemory.Tap.T5
                    ByteValueAt("_nvDelFlg8") = SetRotation(ByteValueAt("_nvDelFlg8"), Value)
                Case UserMemory.Tap.T6
                    ByteValueAt("_nvDelFlg9") = SetRotation(ByteValueAt("_nvDelFlg9"), Value)
                Case UserMemory.Tap.T7
                    ByteValueAt("_nvDelFlg10") = SetRotation(ByteValueAt("_nvDelFlg10"), Value)
                Case UserMemory.Tap.T8
                    ByteValueAt("_nvDelFlg11") = SetRotation(ByteValueAt("_nvDelFlg11"), Value)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            ' Unknown horsepower values report "???" rather than throwing.
            Select Case Horsepower
                Case Is = UserMemory.HP.One : Return "1"
                Case Is = UserMemory.HP.ThreeQuarter : Return "3/4"
                Case Is = UserMemory.HP.OneHalf : Return "1/2"
                Case Is = UserMemory.HP.OneThird : Return "1/3"
                Case Is = UserMemory.HP.OneFifth : Return "1/5"
                Case Else : Return "???"
            End Select
        End Get
    End Property

    Public Overrides Property SlewOff(ByVal tapNo As UserMemory.Tap) As UserMemory.Slew_Rate
        Get
            'Bit 0-3: Slew Down rate StopDel
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ' Only the low nibble is kept, and it is passed to GetSlewRate as its decimal
                    ' text; for example, _nvSr0 = &H35 gives "5".
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr0") And &HF))
                Case UserMemory.Tap.T1
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr1") And &HF))
                Case UserMemory.Tap.T2
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr2") And &HF))
                Case UserMemory.Tap.T3
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr6") And &HF))
                Case UserMemory.Tap.T4
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr7") And &HF))
                Case UserMemory.Tap.T5
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr8") And &HF))
                Case UserMemory.Tap.T6
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr9") And &HF))
                Case UserMemory.Tap.T7
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr10") And &HF))
                Case UserMemory.Tap.T8
                    Return GetSlewRate(Convert.ToString(ByteValueAt("_nvSr11") And &HF))
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal value As UserMemory.Slew_Rate)
            'Range Check: valid range is 4 bits 0 to 15
            If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then
                ' Convert.ToByte on the enum throws OverflowException for values outside 0–255
                ' before this message can be raised, so only 16 to 255 reach UserMemoryException.
                Throw New UserMemoryException("Slew Down(Off) value out of range.")
            End If

            ' And binds tighter than Or, so each write below is b Or (old And &HF0), and the upper
            ' nibble holding SlewOn survives. For example, _nvSr0 = &H37 with SlewOff 5 gives &H30
            ' Or &H05 = &H35.
            Dim b As Byte = Convert.ToByte(Convert.ToByte(value) And &HF)
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ByteValueAt("_nvSr0") = Convert.ToByte(b Or ByteValueAt("_nvSr0") And &HF0)
                Case UserMemory.Tap.T1
                    ByteValueAt("_nvSr1") = Convert.ToByte(b Or ByteValueAt("_nvSr1") And &HF0)
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvSr2") = Convert.ToByte(b Or ByteValueAt("_nvSr2") And &HF0)
                Case UserMemory.Tap.T3
                    ByteValueAt("_nvSr6") = Convert.ToByte(b Or ByteValueAt("_nvSr6") And &HF0)
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvSr7") = Convert.ToByte(b Or ByteValueAt("_nvSr7") And &HF0)
                Case UserMemory.Tap.T5
                    ByteValueAt("_nvSr8") = Convert.ToByte(b Or ByteValueAt("_nvSr8") And &HF0)
                Case UserMemory.Tap.T6
                    ByteValueAt("_nvSr9") = Convert.ToByte(b Or ByteValueAt("_nvSr9") And &HF0)
                Case UserMemory.Tap.T7
                    ByteValueAt("_nvSr10") = Convert.ToByte(b Or ByteValueAt("_nvSr10") And &HF0)
                Case UserMemory.Tap.T8
                    ByteValueAt("_nvSr11") = Convert.ToByte(b Or ByteValueAt("_nvSr11") And &HF0)
            End Select
        End Set
    End Property

    Public Overrides Property SlewOn(ByVal tapNo As UserMemory.Tap) As UserMemory.Slew_Rate
        Get
            'Bit 4-7: Slew Up Rate
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ' Shifting right by 4 brings the upper nibble down, so &H95 gives "9".
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr0") >> 4) And &HF))
                Case UserMemory.Tap.T1
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr1") >> 4) And &HF))
                Case UserMemory.Tap.T2
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr2") >> 4) And &HF))
                Case UserMemory.Tap.T3
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr6") >> 4) And &HF))
                Case UserMemory.Tap.T4
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr7") >> 4) And &HF))
                Case UserMemory.Tap.T5
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr8") >> 4) And &HF))
                Case UserMemory.Tap.T6
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr9") >> 4) And &HF))
                Case UserMemory.Tap.T7
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr10") >> 4) And &HF))
                Case UserMemory.Tap.T8
                    Return GetSlewRate(Convert.ToString((ByteValueAt("_nvSr11") >> 4) And &HF))
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get

        Set(ByVal value As UserMemory.Slew_Rate)
            'Range Check: valid range is 4 bits 0 to 15
            If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then
                Throw New UserMemoryException("Slew Up(On) value out of range.")
            End If

            ' The value is at most 15 after the check, so shifting it left by 4 fits in a byte.
            ' Each write keeps the lower nibble, which holds SlewOff, through And &HF. For
            ' example, &H35 with SlewOn 9 gives &H90 Or &H05 = &H95.
            Dim b As Byte = (Convert.ToByte(value) << 4)
            Select Case tapNo
                Case UserMemory.Tap.T0
                    ByteValueAt("_nvSr0") = Convert.ToByte(b Or ByteValueAt("_nvSr0") And &HF)
                Case UserMemory.Tap.T1
                    ByteValueAt("_nvSr1") = Convert.ToByte(b Or ByteValueAt("_nvSr1") And &HF)
                Case UserMemory.Tap.T2
                    ByteValueAt("_nvSr2") = Convert.ToByte(b Or ByteValueAt("_nvSr2") And &HF)
                Case UserMemory.Tap.T3
                    ByteValueAt("_nvSr6") = Convert.ToByte(b Or ByteValueAt("_nvSr6") And &HF)
                Case UserMemory.Tap.T4
                    ByteValueAt("_nvSr7") = Convert.ToByte(b Or ByteValueAt("_nvSr7") And &HF)
                Case UserMemory.Tap.T5
                    ByteValueAt("_nvSr8") = Convert.ToByte(b Or ByteValueAt("_nvSr8") And &HF)
                Case UserMemory.Tap.T6
                    ByteValueAt("_nvSr9") = Convert.ToByte(b Or ByteValueAt("_nvSr9") And &HF)
                Case UserMemory.Tap.T7
                    ByteValueAt("_nvSr10") = Convert.ToByte(b Or ByteValueAt("_nvSr10") And &HF)
                Case UserMemory.Tap.T8
                    ByteValueAt("_nvSr11") = Convert.ToByte(b Or ByteValueAt("_nvSr11") And &HF)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns the 8 bit value of Speed with specified speed factor
    ''' </summary>
    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        ' Uses the factor of the current speed range (44 for Low, 22 for High), so the same rpm
        ' gives a different byte after SpeedRange is switched.
        Return SpeedInByte(SpeedInRPM, SpeedFactor)
    End Function

    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short
        ' Multiplies rpm by the factor and divides by 256, rounds through Convert.ToInt16, then
        ' caps only the upper end at 255. For example, 1000 rpm at factor 44 gives 171.875, stored
        ' as 172; 1489 rpm at 44 gives 255.9, capped to 255.
        Return Math.Min(Convert.ToInt16(SpeedInRPM * SpdFactor / 256.0), 255)
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        Return SpeedInRPM(Speed, SpeedFactor)
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
        ' Inverse of SpeedInByte: the byte times 256 over the factor, rounded with Math.Round. For
        ' example, 172 at 44 gives 1000.73, so 1001 rpm. The maximum byte 255 decodes to 1484 rpm
        ' at 44 and to 2967 rpm at 22. A factor of 0 divides to infinity, and Convert.ToInt32 then
        ' throws OverflowException.
        Return Convert.ToInt32(Math.Round(Speed * 256 / SpdFactor))
    End Function

    Public Overrides Function TapActive(ByVal tapNo As UserMemory.Tap, _
        Optional ByVal NumTaps As Integer = 0) As UserMemory.TapState
        ' Only 0 means "use the stored Taps count"; a negative count passed in is kept and every
        ' tap reports inactive.
        If NumTaps = 0 Then
            NumTaps = Me.Taps
        End If

        ' When ProgramExpectedVoltage(True, "") starts with "460", the active taps are T1, T3 and T4 as the count
        ' rises; otherwise they are T0, T6 and T7. A count outside 1 to 3 makes every tap
        ' inactive.
        If ProgramExpectedVoltage(True, "").StartsWith("460") Then
            If NumTaps < 0 Then
                Return UserMemory.TapState.inactive
            ElseIf NumTaps < 0 Then
                Return UserMemory.TapState.inactive
            ElseIf NumTaps < 1 Or NumTaps > 3 Then
                Return UserMemory.TapState.inactive
            ElseIf NumTaps = 1 Then
                Select Case tapNo
                    Case UserMemory.Tap.T1
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            ElseIf NumTaps = 2 Then
                ' For example, with the "460" text and a count of 2, T1 and T3 report active and
                ' T4 reports inactive.
                Select Case tapNo
                    Case UserMemory.Tap.T1
                        Return UserMemory.TapState.active
                    Case UserMemory.Tap.T3
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            ElseIf NumTaps = 3 Then
                Select Case tapNo
                    Case UserMemory.Tap.T1
                        Return UserMemory.TapState.active
                    Case UserMemory.Tap.T3
                        Return UserMemory.TapState.active
                    Case UserMemory.Tap.T4
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            End If
            Return UserMemory.TapState.inactive
        Else
            If NumTaps < 1 Then
                Select Case tapNo
                    Case UserMemory.Tap.T0
                        Return UserMemory.TapState.inactive
                    Case UserMemory.Tap.T6
                        Return UserMemory.TapState.inactive
                    Case UserMemory.Tap.T7
                        Return UserMemory.TapState.inactive
                End Select
            End If
            If NumTaps < 1 Or NumTaps > 3 Then
                Return UserMemory.TapState.inactive
            ElseIf NumTaps = 1 Then
                Select Case tapNo
                    Case UserMemory.Tap.T0
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            ElseIf NumTaps = 2 Then
                Select Case tapNo
                    Case UserMemory.Tap.T0
                        Return UserMemory.TapState.active
                    Case UserMemory.Tap.T6
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            ElseIf NumTaps = 3 Then
                Select Case tapNo
                    Case UserMemory.Tap.T0
                        Return UserMemory.TapState.active
                    Case UserMemory.Tap.T6
                        Return UserMemory.TapState.active
                    Case UserMemory.Tap.T7
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            End If
            Return UserMemory.TapState.inactive
        End If
    End Function

    Public Overrides ReadOnly Property Taps() As Short
        Get
            ' Counts from the highest slot down. In the "460" case a non-zero _nvSpd7 (T4) gives 3
            ' even when _nvSpd6 is 0; otherwise a non-zero _nvSpd6 (T3) gives 2; otherwise the
            ' count is 1, so it is never below 1. Comparing a Byte with Nothing compares it with
            ' 0.
            If ProgramExpectedVoltage(True, "").StartsWith("460") Then
                If ByteValueAt("_nvSpd7") <> Nothing Then
                    Return 3
                ElseIf ByteValueAt("_nvSpd6") <> Nothing Then
                    Return 2
                Else
                    Return 1
                End If
            Else
                ' Other voltages check _nvSpd10 (T7) and then _nvSpd9 (T6), matching the T0, T6,
                ' T7 order that TapActive uses.
                If ByteValueAt("_nvSpd10") <> Nothing Then
                    Return 3
                ElseIf ByteValueAt("_nvSpd9") <> Nothing Then
                    Return 2
                Else
                    Return 1
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            ' The block is 262 bytes long and starts at &H28*256+0 = &H2800, or 10240.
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
            ' The single pass-mark byte shares the high offset &H28 with the main user-memory
            ' block.
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property MotorInputsVoltage() As UserMemory.Ctl_Voltage_Level
        Get
            ' Uses the Demand default indexer. Any non-zero demand on T1, T3 or T4, the "460" tap
            ' set, means Low. Otherwise a non-zero T0 means High, and all-zero demands fall back
            ' to Low.
            If Me(UserMemory.Tap.T1) > 0 OrElse _
               Me(UserMemory.Tap.T3) > 0 OrElse _
               Me(UserMemory.Tap.T4) > 0 Then
                Return UserMemory.Ctl_Voltage_Level.Low
            Else
                If Me(UserMemory.Tap.T0) > 0 Then
                    Return UserMemory.Ctl_Voltage_Level.High
                Else
                    Return UserMemory.Ctl_Voltage_Level.Low
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            ' Only the exact text "230v" is widened for display; every other value passes through
            ' unchanged.
            Select Case ProgramExpectedVoltage(True, "")
                Case "230v" : Return "208-230v"
                Case Else : Return ProgramExpectedVoltage(True, "")
            End Select
        End Get
    End Property

    Public Property SpeedRange() As UserMemory.Speed_Range
        Get
            ' Backed by _nvMFlg1 through GetSpeedRange and SetSpeedRange. Setting this property
            ' directly does not re-encode stored demands; UpdateSpeedRange does that.
            Return GetSpeedRange()
        End Get
        Set(ByVal value As UserMemory.Speed_Range)
            SetSpeedRange(value)
        End Set
    End Property

    Public ReadOnly Property SpeedFactor() As Short
        Get
            Return GetSpeedFactor(SpeedRange)
        End Get
    End Property

    Public Function GetSpeedFactor(ByVal SpdRng As UserMemory.Speed_Range) As Short
        ' Low uses factor 44 and High uses 22, so one demand step is 256/44 ≈ 5.8 rpm in Low and
        ' 256/22 ≈ 11.6 rpm in High; any other range throws.
        Select Case SpdRng
            Case UserMemory.Speed_Range.Low : Return 44
            Case UserMemory.Speed_Range.High : Return 22
            Case Else : Throw New InvalidEnumArgumentException()
        End Select
    End Function

    Public Sub UpdateSpeedRange(ByVal NewSpeedValue As Double, ByVal OldSpeedValue As Double)
        Dim NewSpeedRange As UserMemory.Speed_Range = UserMemory.Speed_Range.Low
        Dim OldSpeedRange As UserMemory.Speed_Range = SpeedRange
        ' A value above 1489 rpm asks for High, and anything else asks for Low. A move to High
        ' happens whenever the range is not already High. A move down to Low happens only if
        ' ProperSpeedRange, evaluated under the old factor, finds no other demand above 1489.
        If NewSpeedValue > 1489.0 Then NewSpeedRange = UserMemory.Speed_Range.High
        If SpeedRange <> NewSpeedRange AndAlso (NewSpeedRange = UserMemory.Speed_Range.High Or
           NewSpeedRange = ProperSpeedRange(OldSpeedValue)) Then
            ' SpeedRange is switched before UpdateDemands because UpdateDemands decodes with the
            ' old factor it is given but re-encodes through SpeedInByte(Integer), which reads the
            ' current range; the reverse order would re-encode with the old factor. For example,
            ' byte 172 in Low is 1001 rpm and becomes 1001*22/256 = 86.0, stored as 86 in High.
            SpeedRange = NewSpeedRange
            UpdateDemands(OldSpeedRange, OldSpeedValue)
        End If
    End Sub

    ''' <summary>
    ''' Returns the proper speed range if the demands can be represented in both
    ''' high and low speed range otherwise returns the speed range that can contain all demands.
    ''' </summary>
    Private Function ProperSpeedRange(ByVal OldSpeedValue As Double) As UserMemory.Speed_Range
        ' Decodes with the current SpeedFactor, so it must run before SpeedRange changes. Indices
        ' 0 to 8 are passed to the Demand indexer as taps, and PWM Min and Max are checked too.
        ' Values equal to OldSpeedValue are ignored, and any other value above 1489 rpm forces
        ' High.
        Dim SpdValue As Double
        Dim itap As Short
        Dim SpdRange As UserMemory.Speed_Range = UserMemory.Speed_Range.Low
        'First check all regular taps
        For itap = 0 To 8
            SpdValue = SpeedInRPM(Me(itap))
            If SpdValue <> OldSpeedValue AndAlso SpdValue > 1489 Then 'MaxLowSpeedRange = 1489
                SpdRange = UserMemory.Speed_Range.High
            End If
        Next
        'Secondly, check PWM Demand Min and Max
        SpdValue = SpeedInRPM(PWMDemand(UserMemory.PWMDemandLevel.Min))
        If SpdValue <> OldSpeedValue AndAlso SpdValue > 1489 Then 'MaxLowSpeedRange = 1489
            SpdRange = UserMemory.Speed_Range.High
        End If
        SpdValue = SpeedInRPM(PWMDemand(UserMemory.PWMDemandLevel.Max))
        If SpdValue <> OldSpeedValue AndAlso SpdValue > 1489 Then 'MaxLowSpeedRange = 1489
            SpdRange = UserMemory.Speed_Range.High
        End If
        Return SpdRange
    End Function

    Private Sub UpdateDemands(ByVal OldSpeedRange As UserMemory.Speed_Range, ByVal OldSpeedValue As Double)
        Dim SpdValue As Double
        Dim itap As Short
        'First check all regular taps
        For itap = 0 To 8
            ' Each stored demand is decoded with the old range's factor and re-encoded with the
            ' current one. Values equal to OldSpeedValue are skipped and keep their old byte, and
            ' SpeedInByte caps any result above 255.
            SpdValue = SpeedInRPM(Me(itap), GetSpeedFactor(OldSpeedRange))
            If SpdValue <> OldSpeedValue Then
                Me(itap) = SpeedInByte(Convert.ToInt32(SpdValue))
            End If
        Next
        'Secondly, check PWM Demand Min and Max
        SpdValue = SpeedInRPM(PWMDemand(UserMemory.PWMDemandLevel.Min), GetSpeedFactor(OldSpeedRange))
        If SpdValue <> OldSpeedValue Then
            ' PWM demands are held to 0–255 before being written back.
            Dim newDemand As Short = SpeedInByte(Convert.ToInt32(SpdValue))
            If newDemand > 255 Then
                newDemand = 255
            ElseIf newDemand < 0 Then
                newDemand = 0
            End If
            PWMDemand(UserMemory.PWMDemandLevel.Min) = newDemand
        End If
        SpdValue = SpeedInRPM(PWMDemand(UserMemory.PWMDemandLevel.Max), GetSpeedFactor(OldSpeedRange))
        If SpdValue <> OldSpeedValue Then
            Dim newDemand As Short = SpeedInByte(Convert.ToInt32(SpdValue))
            If newDemand > 255 Then
                newDemand = 255
            ElseIf newDemand < 0 Then
                newDemand = 0
            End If
            PWMDemand(UserMemory.PWMDemandLevel.Max) = newDemand
        End If
    End Sub

    Private Function GetOutputMode() As UserMemory.Output_Mode
        ' Bits 0 and 1 of _nvFlg3 together hold the output state, and either bit set reads as ON,
        ' so &H01 and &H03 both give Output_ON.
        Dim b As Byte = ByteValueAt("_nvFlg3") And &H3
        If b = 0 Then
            Return UserMemory.Output_Mode.Output_OFF
        Else
            Return UserMemory.Output_Mode.Output_ON
        End If
    End Function

    Private Sub SetOutputMode(ByVal mode As UserMemory.Output_Mode)
        ' Writes both bits together, setting them with Or &H3 or clearing them with And &HFC, and
        ' leaves bits 2 to 7 unchanged; a mode other than ON or OFF writes nothing.
        Select Case mode
            Case UserMemory.Output_Mode.Output_ON
                ByteValueAt("_nvFlg3") = Convert.ToByte(ByteValueAt("_nvFlg3") Or &H3)
            Case UserMemory.Output_Mode.Output_OFF
                ByteValueAt("_nvFlg3") = Convert.ToByte(ByteValueAt("_nvFlg3") And &HFC)
        End Select
    End Sub

    Private Function GetSpeedRange() As UserMemory.Speed_Range
        ' The range is Low when the flag byte equals its UserMemory.ClearBit result at index 5,
        ' and High otherwise; SetSpeedRange writes through the same index 5.
        If ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 5) Then
            Return UserMemory.Speed_Range.Low
        Else
            Return UserMemory.Speed_Range.High
        End If
    End Function

    Private Sub SetSpeedRange(ByVal Range As UserMemory.Speed_Range)
        ' Only Low and High write to _nvMFlg1; any other range leaves the byte as it is.
        Select Case Range
            Case UserMemory.Speed_Range.Low
                ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 5)
            Case UserMemory.Speed_Range.High
                ByteValueAt("_nvMFlg1") = UserMemory.SetBit(ByteValueAt("_nvMFlg1"), 5)
        End Select
    End Sub

End Class
