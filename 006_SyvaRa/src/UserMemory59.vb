' Exposes one motor type's EEPROM image as typed properties, reading and writing named bytes and
' words through ByteValueAt and WordValueAt and converting between stored byte counts and
' engineering units. Several settings share a byte (_nvFlg1, _nvFlg3, _nvMFlg1, _nvSr0/1,
' _nvDelFlg0/1), so each setter masks in only its own bits and keeps the rest. Unit conversions
' depend on RegMode, which selects between the airflow, torque and speed formulas and sets
' DemandConvFactor and DemandMax. GetMotorInfoTable combines these properties into a caption/value
' report, and GetMotorInfo flattens that report into text. The constructor zeroes the array before
' it builds the map and runs InitDefaults, so defaults start from zeros and not from 0xFF.
Imports System.ComponentModel

Public Class UserMemory59
    Inherits UserMemory

#Region "Declarations"

#Region "Member Variables"

#End Region

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds a blank image. The base is constructed with an empty path, and the Path argument is
    ''' used only to build the MemoryMap. The GUID-update flag stays False through every step,
    ''' including the GUID assignment, and is set to True only as the last statement.
    ''' </summary>
    Public Sub New(Optional ByVal Path As String = "")
        MyBase.New("")
        Me.blnAllowGUIDUpdate = False
        'when constructing a new blank UserMemory we should fill the EE array with zeros 
        'by default the EE array is filled with 0xFF, 
        'but normally we want to start with a 0x00 filled array
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            ' The bounds come from the array itself, so the loop covers the whole image whatever
            ' size the base allocated.
            m_vEE(i) = 0
        Next

        ' The map is assigned after the zero fill and before InitDefaults, so every tag access
        ' below runs against a mapped, all-zero image.
        Map = New MemoryMap(ProductTypes.ECM_59, Path)
        m_PgmVolts = "240v" 'Make sure its set to something other then ""
        InitDefaults()
        'Tag the UM with a GUID
        GUID_ee = Guid.NewGuid


        ' The secondary memory is created last and requests a Full read for the same product type.
        m_secondaryUserMemory = Globals.NewSecondaryMemory(UserMemory.ProductTypes.ECM_59, SyvaRa.SecondaryUserMemory.ReadType.Full)
        Me.blnAllowGUIDUpdate = True
    End Sub
#End Region

#Region "Base Class Properties"

    ''' <summary>
    ''' The getter asks the shared RegMode. The setter edits bits 3 and 4 of _nvFlg1, which these
    ''' two regulation-mode properties treat as the CFM and speed selectors.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode As Boolean
        Get
            Return RegMode = SyvaRa.UserMemory.RegulationMode.CFM
        End Get
        Set(ByVal value As Boolean)
            ' &HE7 clears bits 3 and 4 before &H8 sets bit 3, so the speed bit never stays on
            ' alongside CFM. Example: 0x1A becomes 0x02 and then 0x0A. Clearing uses &HF7, which
            ' drops only bit 3 and leaves bit 4 as it was.
            If value = True Then
                'SET CFM MODE
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HE7) Or &H8
            Else
                'CLEAR CFM MODE
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HF7)
            End If


        End Set
    End Property

    ''' <summary>
    ''' Selects speed regulation by setting bit 4 of _nvFlg1 and clearing bit 3. It then pulls the
    ''' PWM demand limits into the speed range, because the stored bytes are now read as RPM.
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode As Boolean
        Get
            Return RegMode = SyvaRa.UserMemory.RegulationMode.SPEED
        End Get
        Set(ByVal value As Boolean)
            ' The limits are checked after the flag write, so DemandMax is read under the new
            ' mode. In SPEED mode that is 1800, and the max byte is lowered to SpeedInByte(1800) =
            ' 206. The min byte is raised to SpeedInByte(500) = 57 when it reads below 500 RPM.
            If value = True Then
                'Setting has to go here because ammendments
                'For CFM need to be cleared before setting Speed mode
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HE7) Or &H10

                'Make sure Speed limits are within range before changing the regulation mode
                If DemandInSpeedUnits(Me.PWMDemand(UserMemory.PWMDemandLevel.Min)) < 500 Then
                    Me.PWMDemand(UserMemory.PWMDemandLevel.Min) = Me.SpeedInByte(500)
                End If
                If DemandInSpeedUnits(Me.PWMDemand(UserMemory.PWMDemandLevel.Max)) > Me.DemandMax Then
                    Me.PWMDemand(UserMemory.PWMDemandLevel.Max) = Me.SpeedInByte(CInt(Me.DemandMax))
                End If
            Else
                ' &HEF clears only bit 4, so turning speed mode off does not turn CFM on.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HEF)
            End If


        End Set
    End Property

    ''' <summary>
    ''' Each of taps T0 to T2 has its own demand byte, _nvSpd0 to _nvSpd2. The getter widens the
    ''' byte, so it always returns 0 to 255. The setter rejects anything outside 0 to 255 before
    ''' converting with CByte, and any other tap throws InvalidEnumArgumentException in both
    ''' directions.
    ''' </summary>
    Default Public Overrides Property Demand(ByVal tapNo As UserMemory.Tap) As Short
        Get
            Dim result As Short
            Select Case tapNo
                Case Tap.T0
                    result = CInt(Me.ByteValueAt("_nvSpd0"))
                Case Tap.T1
                    result = CInt(Me.ByteValueAt("_nvSpd1"))
                Case Tap.T2
                    result = CInt(Me.ByteValueAt("_nvSpd2"))
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select

            Return result
        End Get

        Set(ByVal Value As Short)
            'Valid value is within 0 - 255
            If Value < 0 Or Value > 255 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Torque value out of range.")
            End If

            'Set bits
            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt("_nvSpd0") = CByte(Value)
                Case Tap.T1
                    Me.ByteValueAt("_nvSpd1") = CByte(Value)
                Case Tap.T2
                    Me.ByteValueAt("_nvSpd2") = CByte(Value)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Comparing the byte with itself Or-ed with a mask tests whether that bit is set. This mode is
    ''' therefore True only when bit 1 is set and bit 0 is clear. Example: 0x02 gives True, 0x03
    ''' gives False because bit 0 is set, and 0x06 gives True even though bit 2 is also set.
    ''' </summary>
    Protected Overrides Property Discrete_Mode As Boolean
        Get
            Return If(Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2) AndAlso Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H1), _
                      True, False)
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Bits 0 to 2 are cleared first, so switching to discrete drops any serial or
                ' bit-0 setting. Example: 0x07 becomes 0x00 and then 0x02.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1")) And (Not &H7)
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1")) Or &H2
            Else
                ' Clearing touches only bit 1. Bits 0 and 2 keep whatever they held.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1")) And (Not &H2)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property MotorProductType As SyvaRa.UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_59
        End Get
    End Property

    ''' <summary>
    ''' Always returns 1, whatever input voltage level is passed.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As UserMemory.Ctl_Voltage_Level) As Short
        ' Return 1 because a ECM59 motor can go up to 1 speed taps depending on the 
        ' ECM Device used.
        Return 1
    End Function

    ''' <summary>
    ''' The checks run in a fixed order: autoswitch, PWM, discrete, serial, with TSTAT as the
    ''' fallback. When flag bits make more than one mode read True, the earlier check wins. Example:
    ''' with _nvFlg1 = 0x06, both Discrete_Mode and Serial_Input_Mode are True, and OpMode reports
    ''' TSTAT.
    ''' </summary>
    Public Overrides Property OpMode As SyvaRa.UserMemory.OperatingMode
        Get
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
        Set(ByVal value As SyvaRa.UserMemory.OperatingMode)
            ' Only the requested mode is set to True. The discrete and serial setters clear bits 0
            ' to 2 before they set their own bit, so switching between those two leaves just one
            ' bit on. Any unlisted enum value throws InvalidEnumArgumentException, with the
            ' value's name as the message.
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
                    Throw New InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Both directions go through the low three bits of _nvFlg3; see GetOutputMode and
    ''' SetOutputMode for the value table.
    ''' </summary>
    Public Overrides Property OutputState As SyvaRa.UserMemory.Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(ByVal value As SyvaRa.UserMemory.Output_Mode)
            SetOutputMode(value)
        End Set
    End Property

    ''' <summary>
    ''' The count is 0x0C + 1 = 13 bytes. The high and low byte properties below (0x00, 0x0D) encode
    ''' the same 13, and copy A starts at offset 0x00D4, so all of these must change together.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite As Short
        Get
            Return CShort(&HC) + 1S
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh As Byte
        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow As Byte
        Get
            Return &HD
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh As Byte
        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow As Byte
        Get
            Return &HD4
        End Get
    End Property

    ''' <summary>
    ''' The count is 0x05 + 1 = 6 bytes, matching the high/low pair 0x00/0x06. Copy B starts at
    ''' offset 0x0100.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite As Short
        Get
            Return CShort(&H5) + 1S
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh As Byte
        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow As Byte
        Get
            Return &H6
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh As Byte
        Get
            Return &H1
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow As Byte
        Get
            Return &H0
        End Get
    End Property

    ''' <summary>
    ''' Each tap T0 to T2 keeps its rotation in its _nvDelFlg byte. The setter passes the current
    ''' byte to SetRotation and writes back the byte it returns. OffDelay keeps its value in the
    ''' upper nibble of _nvDelFlg0 and _nvDelFlg1, so changes here must preserve those bits.
    ''' </summary>
    Public Overrides Property Rotation(ByVal tapNo As Tap) As UserMemory.Rotation_Direction
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetRotation(ByteValueAt("_nvDelFlg0"))
                Case Tap.T1
                    Return GetRotation(ByteValueAt("_nvDelFlg1"))
                Case Tap.T2
                    Return GetRotation(ByteValueAt("_nvDelFlg2"))
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Rotation_Direction)
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), Value)
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), Value)
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), Value)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Only the six horsepower values listed get a label. Every other value, including OneFifteenth
    ''' and OneTenth, which the output and high-limit tables handle, reports an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property RptHorsepower As String
        Get
            Dim RptHP As String
            Select Case Me.Horsepower
                Case HP.One
                    RptHP = "1"
                Case HP.ThreeQuarter
                    RptHP = "3/4 (Short Stack)"
                Case HP.ThreeQuarterSpecial
                    RptHP = "3/4 (Long Stack)"
                Case HP.OneHalf
                    RptHP = "1/2"
                Case HP.OneThird
                    RptHP = "1/3 (Up to 1200 RPM)"
                Case HP.OneThirdSpecial
                    RptHP = "1/3 (Up to 1800 RPM)"
                Case Else
                    RptHP = ""
            End Select

            Return RptHP
        End Get
    End Property

    ''' <summary>
    ''' The getter tests bit 2 alone and ignores bits 0 and 1. That is why a byte such as 0x06 reads
    ''' as both serial and discrete, and OpMode then resolves it as TSTAT.
    ''' </summary>
    Protected Overrides Property Serial_Input_Mode As Boolean
        Get
            Return If(Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H4), True, False)
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Bits 0 to 2 are cleared before bit 2 is set, so serial mode replaces any
                ' discrete setting. Example: 0x03 becomes 0x00 and then 0x04.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1")) And (Not &H7)
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1")) Or &H4
            Else
                ' &HFB clears bit 2 only.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1")) And (&HFB)
            End If
        End Set
    End Property

    'From the Hardware document:
    'Speed      Slew Down  Slew Up
    '0->Tap 0    bits 0-3   bits 4-7
    '10->Tap 1   bits 8-11   bits 12-15
    '20->Tap 2   N/A   N/A
    Public Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            ' Slew down is the low nibble of _nvSr0 for T0 and of _nvSr1 for T1. Tap T2 has no
            ' slew byte in the table above, so reading it throws.
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate((ByteValueAt("_nvSr0") And &HF))
                Case Tap.T1
                    Return GetSlewRate((ByteValueAt("_nvSr1") And &HF))
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select

        End Get

        Set(ByVal Value As Slew_Rate)
            ' This is Slew Down value (Slew Off)
            Dim mask As Byte
            ' The enum value is converted to a byte before the 0 to 15 check. Only values that
            ' pass are masked into the low nibble.
            If Convert.ToByte(Value) < 0 Or Convert.ToByte(Value) > 15 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Down(Off) value out of range.")
            Else
                'first 4 bits are for Slew Down
                mask = Convert.ToByte(Value) And &HF
            End If
            ' In VB, And binds tighter than Or, so this is mask Or (byte And &HF0): the slew-up
            ' nibble is kept. Example: _nvSr0 = 0x5A with value 3 gives 0x50 Or 0x03 = 0x53. Taps
            ' other than T0 and T1 match no case, and the write is skipped without an error.
            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt("_nvSr0") = mask Or Me.ByteValueAt("_nvSr0") And &HF0
                Case Tap.T1
                    Me.ByteValueAt("_nvSr1") = mask Or Me.ByteValueAt("_nvSr1") And &HF0
            End Select

        End Set

    End Property

    Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            ' Slew up is the high nibble, shifted down four places. Example: 0xA3 gives 0xA.
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate((ByteValueAt("_nvSr0") >> 4) And &HF)
                Case Tap.T1
                    Return GetSlewRate((ByteValueAt("_nvSr1") >> 4) And &HF)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get

        Set(ByVal Value As Slew_Rate)
            ' This is Slew Up value (Slew On)
            Dim mask As Byte
            If Convert.ToByte(Value) < 0 Or Convert.ToByte(Value) > 15 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Up(On) value out of range.")
            Else
                'last 4 bits are for Slew Up
                mask = Convert.ToByte(Value) << 4
            End If
            ' Here the slew-down nibble is kept with And &HF. Example: 0x53 with value 0xA gives
            ' 0xA0 Or 0x03 = 0xA3. As with SlewOff, T2 is skipped.
            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt("_nvSr0") = mask Or Me.ByteValueAt("_nvSr0") And &HF
                Case Tap.T1
                    Me.ByteValueAt("_nvSr1") = mask Or Me.ByteValueAt("_nvSr1") And &HF
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Converts RPM to a demand count as RPM / 3 * 22 / 256 * 2^2, about 0.1146 counts per RPM.
    ''' Example: 500 gives 166.67 * 22 / 256 * 4 = 57.29, which rounds to 57. CShort rounds to the
    ''' nearest value, with ties going to even.
    ''' </summary>
    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short

        Return CShort((SpeedInRPM / CDbl(Me.DemandScaleFactor)) * Me.DemandSpeedFactor / 256.0 * Math.Pow(2, CDbl(Me.DemandShiftFactor)))

    End Function

    ''' <summary>
    ''' Computes the same value as the one-argument overload above.
    ''' </summary>
    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short

        Return CShort((SpeedInRPM / CDbl(Me.DemandScaleFactor)) * Me.DemandSpeedFactor / 256.0 * Math.Pow(2, CDbl(Me.DemandShiftFactor)))

    End Function

    ''' <summary>
    ''' This is the inverse: count / 4 * 256 / 22 * 3, about 8.727 RPM per count. The literal 22.0
    ''' equals DemandSpeedFactor (&amp;H16). Example: 57 gives 497, and 255 gives 2225. A round trip
    ''' through SpeedInByte can therefore move the value by a few RPM.
    ''' </summary>
    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        Return CInt(Speed / Math.Pow(2, Convert.ToDouble(Me.DemandShiftFactor)) * 256.0 / 22.0 * Me.DemandScaleFactor)
    End Function

    ''' <summary>
    ''' Same formula as the overload above.
    ''' </summary>
    Public Overrides Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
        Return CInt(Speed / Math.Pow(2, Convert.ToDouble(Me.DemandShiftFactor)) * 256.0 / 22.0 * Me.DemandScaleFactor)
    End Function

    ''' <summary>
    ''' NumTaps = 0 means "use Taps", which returns 1 when _nvSpd1 is non-zero and 0 otherwise. With
    ''' the default argument, therefore, at most T0 is ever active.
    ''' </summary>
    Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState

        'Just return Tap 1 if numtaps isn't set
        If NumTaps = 0 Then NumTaps = Me.Taps

        'Taps number should be non-zero
        If NumTaps < 1 Then
            ' With no taps, T0 and T1 return inactive here. Any other tap falls through to the
            ' range check below, which also returns inactive.
            Select Case tapNo
                Case Tap.T0
                    'No speed taps are set for this motor -- both Taps are inactive
                    Return TapState.inactive
                Case Tap.T1
                    'No speed taps are set for this motor -- both Taps are inactive
                    Return TapState.inactive
            End Select
        End If

        ' Only counts of 1 and 2 can make a tap active. Example: NumTaps = 3 makes every tap
        ' inactive.
        If NumTaps < 1 Or NumTaps > 2 Then
            'No speed taps are set for this motor -- both Taps are inactive
            Return TapState.inactive

        ElseIf NumTaps = 1 Then
            '1 Tap set for this motor -- only Tap 1 is active
            Select Case tapNo
                ' With one tap, only T0 is active. With two, T0 and T1 are both active, and T2
                ' stays inactive either way.
                Case Tap.T0
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select

        ElseIf NumTaps = 2 Then
            '2 Taps set for this motor -- both Taps are active
            Select Case tapNo
                Case Tap.T0, Tap.T1
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select

        Else
            'error, so return inactive
            Return TapState.inactive
        End If

    End Function

    'ECM59
    ' Tap 0 for 10 speeds 0->90, there is another tap in Eeprom after that
    ' Tap 1 for 10 speeds 10->100, there is another tap in Eeprom after that 
    ' Tap 2 for 10 speeds 20->110, there is another tap in Eeprom after that
    ' Tap 3 for end of table
    Public Overrides ReadOnly Property Taps As Short
        Get
            ' In ECM59 UserMemory - Tap1 is on by default with spd0 of 0
            Return If(Me.ByteValueAt("_nvSpd1") <> 0, CShort(1), CShort(0))
        End Get
    End Property

    ''' <summary>
    ''' 0x105 + 1 = 262 bytes, starting at offset 0x2800, built from the high byte 0x28 and the low
    ''' byte 0x00 below.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite As Short
        Get
            Return CShort(&H105) + 1S   '262
        End Get
    End Property

    ''' <summary>
    ''' One pass-mark byte, whose high offset byte is 0x28, the same page as the user memory.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite As Short
        Get
            Return 1S
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh As Byte
        Get
            Return CByte(&H28)
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh As Byte
        Get
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow As Byte
        Get
            Return &H0
        End Get
    End Property

    ''' <summary>
    ''' Only OneFifteenth (44) and OneTenth (66) have torque figures. Every other horsepower returns
    ''' 0, which then becomes DemandMax in torque mode.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Me.Horsepower
            Case HP.OneFifteenth
                Return 44.0 'oz.-in. maximum torque
            Case HP.OneTenth
                Return 66.0 'oz.-in. maximum torque
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' CFM and TORQUE each map to their full-output figure. SPEED throws
    ''' InvalidEnumArgumentException here, while DemandMax handles SPEED with a fixed 1800.
    ''' </summary>
    Public Overrides Function GetFullOutput() As Short
        Select Case Me.RegMode
            Case RegulationMode.CFM
                Return Me.GetFullOutputAirflow()
            Case RegulationMode.TORQUE
                Return CShort(Me.GetFullOutputTorque())
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Every horsepower, matched or not, returns 1000, so the CFM DemandMax is always 1000.
    ''' </summary>
    Public Overrides Function GetFullOutputAirflow() As Short
        Select Case Me.Horsepower
            Case HP.OneTenth
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.OneFifteenth
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.One
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.ThreeQuarter
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.OneHalf
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.OneThird
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.OneThirdSpecial
                Return 1000 'CFM at 0 external static pressure estimated
            Case HP.ThreeQuarterSpecial
                Return 1000 'CFM at 0 external static pressure estimated
            Case Else
                Return 1000
        End Select
    End Function

    ''' <summary>
    ''' Renders each report row as its caption, two spaces and its value, one row per line, in table
    ''' order.
    ''' </summary>
    Public Overrides Function GetMotorInfo() As String

        Dim sb As New System.Text.StringBuilder

        Dim dt As DataTable = Me.GetMotorInfoTable

        For Each row As DataRow In dt.Rows
            sb.AppendLine(String.Format("{0}  {1}", row("Caption").ToString, row("Value").ToString))
        Next

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Expects a table that already has string columns named Caption and Value, as
    ''' GetMotorInfoTable creates. The new row is appended at the end.
    ''' </summary>
    Private Sub AddMotorInfoRow(ByVal dt As DataTable, ByVal caption As String, ByVal val As String)
        Dim row As DataRow

        row = dt.NewRow()
        row("Caption") = caption
        row("Value") = val
        dt.Rows.Add(row)

    End Sub

    ''' <summary>
    ''' Builds the report rows in a fixed order: horsepower, voltage and regulation mode first, then
    ''' either the PWM detail block or a single serial row. Other operating modes get no
    ''' mode-specific rows.
    ''' </summary>
    Public Overrides Function GetMotorInfoTable() As DataTable
        Dim dt As New DataTable("MotorInfo")
        dt.Columns.Add("Caption", GetType(String))
        dt.Columns.Add("Value", GetType(String))

        With Me
            AddMotorInfoRow(dt, "Horsepower:", Me.RptHorsepower)
            AddMotorInfoRow(dt, "Voltage:", Me.ProgramExpectedVoltage())

            ' A regulation mode outside the three listed adds no row.
            Select Case Me.RegMode
                Case RegulationMode.CFM
                    AddMotorInfoRow(dt, "Reg. Mode", "Constant Airflow")
                Case RegulationMode.SPEED
                    AddMotorInfoRow(dt, "Reg. Mode", "Constant Speed")
                Case RegulationMode.TORQUE
                    AddMotorInfoRow(dt, "Reg. Mode", "Constant Torque")
            End Select

            ' In PWM mode the duty-cycle rows are worked out from the turn-off and turn-on points
            ' (0 to 255), scaled to percent and rounded up.
            If Me.OpMode = UserMemory.OperatingMode.PWM Then
                AddMotorInfoRow(dt, "Op. Mode", "Variable Speed")
                AddMotorInfoRow(dt, "Rotation:", Me.PWMRotation.ToString())

                ' Only TORQUE switches the unit label; every other regulation mode keeps ft^3/min.
                Dim demandUnit As String = "ft^3/min"
                If Me.RegMode = RegulationMode.TORQUE Then demandUnit = "oz-ft"

                ' The polarity counts as reversed when the Max-level byte is below the Min-level
                ' byte. Percentages are then measured from the top, as 1 minus the fraction.
                Dim reverse As Boolean = False
                If Me.PWMDemand(PWMDemandLevel.Max) < Me.PWMDemand(PWMDemandLevel.Min) Then
                    reverse = True

                End If

                ' Example: a turn-off point of 26 gives 26 / 255 * 100 = 10.2, which rounds up to
                ' 11%. In reverse it gives (1 - 0.102) * 100 = 89.8, which rounds up to 90%.
                Dim DC_Off As Double
                If reverse Then
                    DC_Off = Math.Ceiling((1 - (Me.PWMTurnOffPoint / 255.0)) * 100)
                Else
                    DC_Off = Math.Ceiling(Me.PWMTurnOffPoint / 255.0 * 100)
                End If

                ' The prefix is ">" unless the off point sits at the end of the range (100% in
                ' reverse, 0% otherwise), in which case it is "=".
                Dim dcOffTxt As String
                If reverse Then
                    Dim s As String = ">"
                    If DC_Off = 100 Then s = "="

                    dcOffTxt = String.Format("{0} {1:N0}%", s, DC_Off)
                    AddMotorInfoRow(dt, "DC Off:", dcOffTxt)
                Else
                    Dim s As String = ">"
                    If DC_Off = 0 Then s = "="

                    dcOffTxt = String.Format("{0} {1:N0}%", s, DC_Off)
                    AddMotorInfoRow(dt, "DC Off:", dcOffTxt)
                End If

                ' DC Min reuses the DC_Off figure, not a separate stored value.
                AddMotorInfoRow(dt, "DC Min:", String.Format("{0:N0}%", DC_Off))
                ' Uses the same scaling and ceiling as DC_Off, applied to the turn-on point.
                Dim DC_On As Double
                If reverse Then
                    DC_On = Math.Ceiling((1 - (Me.PWMTurnOnPoint / 255.0)) * 100)
                Else
                    DC_On = Math.Ceiling(Me.PWMTurnOnPoint / 255.0 * 100)
                End If
                AddMotorInfoRow(dt, "DC On:", String.Format("{0:N0}%", DC_On))

                ' Full scale is 100% normally and 0% when reversed.
                Dim DC_Max As Double = 100
                If reverse Then DC_Max = 0
                AddMotorInfoRow(dt, "DC Max:", String.Format("{0:N0}%", DC_Max))
                AddMotorInfoRow(dt, "Demand Off:", "0 " + demandUnit)

                ' The larger byte is always taken as the maximum: the Min-level byte when
                ' reversed, the Max-level byte otherwise. It is converted to units with
                ' ProperDemand.
                Dim MaxDemand As Double
                If reverse Then
                    MaxDemand = Me.ProperDemand(Me.PWMDemand(UserMemory.PWMDemandLevel.Min))
                Else
                    MaxDemand = Me.ProperDemand(Me.PWMDemand(UserMemory.PWMDemandLevel.Max))
                End If
                Dim DemandMin As Double

                ' In reverse, Interpolate gets MaxDemand paired with 0 and 0 paired with 100, plus
                ' DC_Off. Otherwise it gets the Min-level demand paired with 0, MaxDemand paired
                ' with DC_Max, plus DC_Off.
                If reverse Then
                    DemandMin = Interpolate(0, MaxDemand, 100, 0, DC_Off)
                Else
                    DemandMin = Interpolate(0, .ProperDemand(.PWMDemand(UserMemory.PWMDemandLevel.Min)), DC_Max, MaxDemand, DC_Off)
                End If


                AddMotorInfoRow(dt, "Demand Min:", String.Format("{0:N0} {1}", DemandMin, demandUnit))

                AddMotorInfoRow(dt, "Demand Max:", String.Format("{0:N0} {1}", MaxDemand, demandUnit))
                If reverse Then
                    AddMotorInfoRow(dt, "Motor Off at 0%:", If(Me.MotorOffAtZeroDC, "Yes", "No"))
                End If

                ' Reported in RPM, converted from the stored count (about 8.727 RPM per count).
                AddMotorInfoRow(dt, "Hi Lim. Speed:", Me.MultHiLimitSpeed.ToString)

                ' HiLimRateSlopes and HiLimRates are parallel arrays, and the first slope equal to
                ' the stored rate picks the label. Example: a stored 8 is index 2, labelled
                ' "0.004". A stored 10 matches no slope, and no rate row is added.
                For i As Integer = 0 To HiLimRateSlopes.Count - 1
                    If Me.MultHiLimitRate = HiLimRateSlopes(i) Then
                        AddMotorInfoRow(dt, "Hi Lim Rate:", HiLimRates(i))
                        Exit For
                    End If
                Next
                AddMotorInfoRow(dt, "Aux Output:", RptOutputState)
                ' Reading MultAuxOutBlink writes 1 into _nvCfmScl when that byte is 0, so building
                ' this report can change the image. Any exception from the conversion is
                ' swallowed, and the Blinks row is simply left out.
                Try
                    AddMotorInfoRow(dt, "Blinks:", Me.MultAuxOutBlink.ToString())
                Catch ex As Exception
                    ' do nothing... a ToString error
                End Try

                ' Airflow regulation adds the maximum airflow and the four A constants, each
                ' formatted to four decimals.
                If Me.RegMode = RegulationMode.CFM Then
                    'Line #14 - Max Airflow
                    AddMotorInfoRow(dt, "Max Airflow:", CInt(Me.AirflowDemandMax))

                    'Line #15 - Airflow Constants
                    AddMotorInfoRow(dt, "AirflowConstants:", "")
                    AddMotorInfoRow(dt, "  -A1", String.Format("{0:F4}", Me.DemandConstant_Airflow(ConstantLetter.A1)))
                    AddMotorInfoRow(dt, "  -A2", String.Format("{0:F4}", Me.DemandConstant_Airflow(ConstantLetter.A2)))
                    AddMotorInfoRow(dt, "  -A3", String.Format("{0:F4}", Me.DemandConstant_Airflow(ConstantLetter.A3)))
                    AddMotorInfoRow(dt, "  -A4", String.Format("{0:F4}", Me.DemandConstant_Airflow(ConstantLetter.A4)))
                End If

            ElseIf Me.OpMode = UserMemory.OperatingMode.SERIAL Then
                ' The serial operating mode adds only this row.
                AddMotorInfoRow(dt, "Op. Mode:", "Digital Serial Interface")
            End If
        End With

        Return dt

    End Function

    ''' <summary>
    ''' Only the exact string "230v" is widened to "208-230v"; every other value is shown as stored.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            Select Case Me.ProgramExpectedVoltage
                Case "230v"
                    Return "208-230v"
                Case Else
                    Return Me.ProgramExpectedVoltage
            End Select
        End Get
    End Property


#End Region

#Region "Added Properties to ECM59UserUnits"

    ''' <summary>
    ''' This property returns the available High Limit rates in an array of useful chart information
    ''' </summary>
    Public ReadOnly Property HiLimRates() As String()
        Get
            'Switch the available HiLimit rates based on HP
            Select Case Me.Horsepower
                ' The label set depends on horsepower, and any horsepower other than OneTenth
                ' falls back to the OneFifteenth set. Both sets currently hold the same sixteen
                ' labels.
                Case HP.OneFifteenth
                    Return OneFifteenthHiLimRates
                Case HP.OneTenth
                    Return OneTenthHiLimRates
                Case Else 'preventing crashes
                    Return OneFifteenthHiLimRates
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Stored high-limit rate values, in steps of 4, that line up index by index with the sixteen
    ''' labels in HiLimRates.
    ''' </summary>
    Private HiLimRateSlopes() As Int16 = {0, 4, 8, 12, 16, 20, 24, 28, 32, 36, 40, 44, 48, 52, 56, 60}

    ''' <summary>
    ''' Convert user demand to baseunits for the provided DemandInByte word
    ''' </summary>
    ''' <param name="DmndInByte">Demand value in byte units</param>
    ''' <returns>Demand value in base units determined by RegMode</returns>
    ''' <remarks>
    ''' If <c>Me.RegMode</c> is <c>RegulationMode.CFM</c>, the demand is CFM,
    ''' <br/>If <c>Me.RegMode</c> is <c>RegulationMode.Speed</c>, the demand is in RPM,
    ''' <br/>If <c>Me.RegMode</c> is <c>RegulationMode.Torque</c>, the demand is in oz.-ft.
    ''' </remarks>
    Public Function ProperDemand(ByVal DmndInByte As Short) As Double
        ' Picks the byte-to-units conversion for the current RegMode. Any other mode returns the
        ' raw count unchanged.
        Select Case Me.RegMode
            Case RegulationMode.CFM
                Return Me.DemandInAirflowUnits(DmndInByte)
            Case RegulationMode.TORQUE
                Return Me.DemandInTorqueUnits(DmndInByte)
            Case RegulationMode.SPEED
                Return Me.DemandInSpeedUnits(DmndInByte)
            Case Else
                Return DmndInByte 'default to bytes
        End Select
    End Function

    ''' <summary>
    ''' Convert user demand to byte units for the provided demand value
    ''' </summary>
    ''' <param name="Dmnd">Demand value in base units</param>
    ''' <returns>Demand value in byte units</returns>
    ''' <remarks>
    ''' If <c>Me.RegMode</c> is <c>RegulationMode.CFM</c>, the demand is CFM,
    ''' <br/>If <c>Me.RegMode</c> is <c>RegulationMode.Speed</c>, the demand is in RPM,
    ''' <br/>If <c>Me.RegMode</c> is <c>RegulationMode.Torque</c>, the demand is in oz.-ft.
    ''' </remarks>
    Public Function ProperDemandInByte(ByVal Dmnd As Double) As Short
        ' The mirror of ProperDemand. In SPEED mode the value is first rounded to an Integer RPM,
        ' and any other mode rounds straight to a Short count.
        Select Case Me.RegMode
            Case RegulationMode.CFM
                Return Me.AirflowInByte(Dmnd)
            Case RegulationMode.TORQUE
                Return Me.TorqueInByte(Dmnd)
            Case RegulationMode.SPEED
                Return Me.SpeedInByte(CInt(Dmnd))
            Case Else
                Return CShort(Dmnd) 'default to bytes
        End Select
    End Function

    ''' <summary>
    ''' Same formula as SpeedInRPM but returns Short. Example: 255 gives 255 / 4 * 256 / 22 * 3 =
    ''' 2225.
    ''' </summary>
    Public Function DemandInSpeedUnits(ByVal demandInByte As Short) As Short
        Return CShort(demandInByte / Math.Pow(2, CDbl(Me.DemandShiftFactor)) * 256.0 / 22.0 * Me.DemandScaleFactor)
    End Function

#Region "Torque Specific"

    ''' <summary>
    ''' Positive counts are divided by DemandConvFactor; zero or negative counts are returned as
    ''' they are. Example: for OneTenth in torque mode the factor is 255 / 66 = 3.864, so 128 gives
    ''' 33.1.
    ''' </summary>
    Public Function DemandInTorqueUnits(ByVal demandInByte As Short) As Double
        Return If(demandInByte > 0, demandInByte / Me.DemandConvFactor, demandInByte)
    End Function

    ''' <summary>
    ''' Adding 0.5 before Int rounds halves upward, and the result is capped at 255. Example: 33
    ''' gives 127.5 + 0.5 = 128.
    ''' </summary>
    Public Function TorqueInByte(ByVal demand As Double) As Short
        Return CShort(Math.Min(Int(demand * Me.DemandConvFactor + 0.5), 255))
    End Function

#End Region

#Region "CFM Specific"

    ''' <summary>
    ''' Bytes per unit of demand: 255 divided by the airflow maximum in CFM mode, and by DemandMax
    ''' otherwise. Example: AirflowDemandMax = 1000 gives 0.255.
    ''' </summary>
    Private ReadOnly Property DemandConvFactor() As Double
        Get
            Return If(Me.RegMode = RegulationMode.CFM, 255.0F / Me.AirflowDemandMax, 255.0F / Me.DemandMax)
        End Get
    End Property

    ''' <summary>
    ''' Example with a factor of 0.255: 128 gives 501.96, which rounds to 502. Zero and negative
    ''' counts pass through unchanged.
    ''' </summary>
    Public Function DemandInAirflowUnits(ByVal demandInByte As Short) As Short
        Return If(demandInByte > 0, CShort(demandInByte / Me.DemandConvFactor), demandInByte)
    End Function

    ''' <summary>
    ''' Rounds half up and caps at 255. Example: 502 * 0.255 = 128.01, plus 0.5, gives 128.
    ''' </summary>
    Public Function AirflowInByte(ByVal demand As Double) As Short
        Return CShort(Math.Min(CShort(Int(demand * Me.DemandConvFactor + 0.5)), 255))
    End Function

#End Region

    ''' <summary>
    ''' Bit 4 of _nvFlg3. It shares that byte with the output-mode bits 0 to 2, and each setter
    ''' preserves the other's bits.
    ''' </summary>
    Public Property DSITimeoutState() As Timeout_Mode
        Get
            Return GetDSITimeout()
        End Get
        Set(ByVal value As Timeout_Mode)
            SetDSITimeout(value)
        End Set
    End Property


    ''' <summary>
    ''' Only the low 8 bits are kept, so 300 is stored as 44 and -1 as 255. The getter therefore
    ''' always returns 0 to 255.
    ''' </summary>
    Public Property MaxOffDelay() As Short
        Get
            Return CShort(Me.ByteValueAt("_nvDelMax"))
        End Get
        Set(ByVal value As Short)
            Me.ByteValueAt("_nvDelMax") = CByte(value And &HFF)
        End Set
    End Property


    ''' <summary>
    ''' Bit 5 of _nvMFlg1. It shares that byte with the motor-off-at-zero flag in bit 3.
    ''' </summary>
    Public Property SpeedRange() As Speed_Range
        Get
            Return Me.GetSpeedRange()
        End Get
        Set(ByVal Value As Speed_Range)
            Me.SetSpeedRange(Value)
        End Set
    End Property

    ''' <summary>
    ''' Full-scale demand for each regulation mode: 1000 in CFM, a fixed 1800 RPM in SPEED, and 44,
    ''' 66 or 0 in torque depending on horsepower.
    ''' </summary>
    Public ReadOnly Property DemandMax() As Short
        Get
            If Me.RegMode = RegulationMode.CFM Then
                Return Me.GetFullOutputAirflow()
            ElseIf Me.RegMode = RegulationMode.SPEED Then
                Return 1800
            Else
                Return CShort(Me.GetFullOutputTorque())
            End If
        End Get
    End Property


    ''' <summary>
    ''' When both unit types are the same, the value is returned untouched, with no validation.
    ''' Otherwise it is converted to English units and then to the target.
    ''' </summary>
    Public Function ConvertDemand(ByVal value As Double, fromUnits As UnitsType, toUnits As UnitsType) As Double

        If toUnits = fromUnits Then
            Return value
        Else

            Dim val As Double = ConvertDemandToBaseUnits(value, fromUnits)

            Return ConvertDemandFromBaseUnits(val, toUnits)
        End If

    End Function

    ''' <summary>
    ''' Example in CFM: 50 percent is 50 / 100 * 1000 = 500. Metric airflow is divided by 1.699 and
    ''' metric torque multiplied by 7.062. SPEED mode has no metric conversion and throws
    ''' NotSupportedException.
    ''' </summary>
    Private Function ConvertDemandToBaseUnits(ByVal value As Double, fromUnits As UnitsType) As Double
        Select Case fromUnits
            Case UnitsType.Percent
                Return value / 100.0 * Me.DemandMax

            Case UnitsType.English
                Return value

            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    Return value / 1.699F

                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    Return value * 7.062F

                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select


    End Function

    ''' <summary>
    ''' The parameter is Single, so the Double from ConvertDemandToBaseUnits is narrowed to single
    ''' precision here. Percent divides by DemandMax, which is 0 in torque mode for unlisted
    ''' horsepower.
    ''' </summary>
    Private Function ConvertDemandFromBaseUnits(ByVal value As Single, toUnits As UnitsType) As Single
        Select Case toUnits
            Case UnitsType.Percent
                Return value / Me.DemandMax * 100
            Case UnitsType.English
                Return value

            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    Return value * AF_FACTOR_CUBIC_METER_PER_HOUR

                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    Return value / mNm_to_OzIn_Factor

                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    ''' <summary>
    ''' Reads the word at _nvMaxCFM.
    ''' </summary>
    Public Property AirflowDemandMax() As Short
        Get
            Dim result = Me.GetAirflowDemandMax()
            ' For a Short, Nothing is 0, so a stored 0 reads as the full-output 1000. Writing 0
            ' through the setter therefore makes the getter report 1000.
            If result = Nothing Then
                result = Me.GetFullOutputAirflow()
            End If
            Return result
        End Get
        Set(ByVal value As Short)
            Me.SetAirflowDemandMax(value)
        End Set
    End Property

    ''' <summary>
    ''' This function reports whether the motor turns off at zero duty cycle or if it turns off in the lower band
    ''' </summary>
    ''' <remarks>
    ''' False: the motor transitions to minimum speed from zero duty cycle
    ''' True: the motor turns off at zero duty cycle
    ''' </remarks>
    Public Property MotorOffAtZeroDC() As Boolean
        Get
            ' Bit 3 of _nvMFlg1. False means the motor moves to minimum speed at zero duty cycle,
            ' as described above.
            Return Me.GetMotorOffAtZeroDC()
        End Get
        Set(ByVal value As Boolean)
            SetMotorOffAtZeroDC(value)
        End Set
    End Property

    ''' <summary>
    ''' The default serial demand is stored raw in _nvDefDmnd. The setter rejects values outside 0
    ''' to 255 before converting with CByte.
    ''' </summary>
    Public Property DSIDemand() As Short
        Get
            Return CShort(Me.ByteValueAt("_nvDefDmnd"))
        End Get
        Set(ByVal value As Short)
            'Valid value is within 0 - 255
            If value < 0 Or value > 255 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            End If
            Me.ByteValueAt("_nvDefDmnd") = CByte(value)
        End Set
    End Property

    ' From the Hardware document:
    ' SPD_Tap     Off Delay
    ' 70->Tap 0   bits 4-7
    ' 80->Tap 1   bits 4-7
    Public Overloads Property OffDelay(ByVal tapNo As Tap) As Short
        Get
            ' Off delay is the upper nibble of the tap's _nvDelFlg byte. Example: 0x3C gives 3.
            ' Tap T2 throws in the getter.
            Select Case tapNo
                Case Tap.T0
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg0")) >> 4) And &HF)
                Case Tap.T1
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg1")) >> 4) And &HF)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal value As Short)
            'Valid value is within 0 - 15
            If value < 0 Or value > 15 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("OffDelay value out of range.")
            End If
            ' Move the value into the top four bits of the byte
            Dim delayBits As Byte = CByte(value << 4)
            ' The low nibble is kept. Example: setting 7 on 0x3C gives 0x70 Or 0x0C = 0x7C. Taps
            ' other than T0 and T1 match no case, and the write is skipped.
            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt(("_nvDelFlg0")) = (delayBits Or Me.ByteValueAt(("_nvDelFlg0")) And &HF)
                Case Tap.T1
                    Me.ByteValueAt(("_nvDelFlg1")) = (delayBits Or Me.ByteValueAt(("_nvDelFlg1")) And &HF)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Raw byte in _nvN_Pulses. The range check runs before CByte, so out-of-range input raises the
    ''' library exception, not an overflow.
    ''' </summary>
    Public Property NumPulses() As Short
        Get
            Return CShort(Me.ByteValueAt("_nvN_Pulses"))
        End Get
        Set(ByVal value As Short)
            'Valid value is within 0 - 255
            If value < 0 Or value > 255 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Number of Pulses value out of range.")
            End If
            Me.ByteValueAt("_nvN_Pulses") = CByte(value)
        End Set
    End Property


    ''' <summary>
    ''' Stored as a speed count in _nvCutOff and read back in RPM. Example: 1800 is stored as 206
    ''' and reads back as 1798.
    ''' </summary>
    Public Property MultHiLimitSpeed() As Short
        Get
            Return Me.GetMultHiLimitSpeed()
        End Get
        Set(ByVal value As Short)
            Me.SetMultHiLimitSpeed(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw byte in _nvCutNL. The report matches it against HiLimRateSlopes.
    ''' </summary>
    Public Property MultHiLimitRate() As Short
        Get
            Return Me.GetMultHiLimitRate()
        End Get
        Set(ByVal value As Short)
            Me.SetMultHiLimitRate(value)
        End Set
    End Property

    ''' <summary>
    ''' Stored in _nvCfmScl through CalcMultAuxOutBlink, which maps values in both directions.
    ''' </summary>
    Public Property MultAuxOutBlink() As Short
        Get
            Return Me.GetMultAuxOutBlink()
        End Get
        Set(ByVal value As Short)
            Me.SetMultAuxOutBlink(value)
        End Set
    End Property


    ''' <summary>
    ''' Kp, Kd and Ki each have their own byte. The 0 to 255 check here protects the CByte
    ''' conversion in SetFeedbackConstant.
    ''' </summary>
    Public Property FeedbackConstant(ByVal Constant As FeedbackConstantLetter) As Short
        Get
            Return Me.GetFeedbackConstant(Constant)
        End Get
        Set(ByVal value As Short)
            'Valid value is within 0 - 255
            If value < 0 Or value > 255 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            End If
            Me.SetFeedbackConstant(Constant, value)
        End Set
    End Property


    ''' <summary>
    ''' Each letter has its own encoding and clamping; see GetDemandConstant and SetDemandConstant.
    ''' </summary>
    Public Property DemandConstant_Airflow(ByVal Constant As ConstantLetter) As Double
        Get
            Return Me.GetDemandConstant(Constant)
        End Get
        Set(ByVal value As Double)
            Me.SetDemandConstant(Constant, value)

        End Set
    End Property

    ''' <summary>
    ''' Output_ON and Output_Hall have labels, but GetOutputMode never returns either, so the report
    ''' only shows them if OutputState is overridden.
    ''' </summary>
    ReadOnly Property RptOutputState() As String
        Get
            Select Case Me.OutputState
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
    ''' Uses only bits 0 to 2 of _nvFlg3. The patterns 1 and 5 have no mode and throw
    ''' InvalidEnumArgumentException.
    ''' </summary>
    Private Function GetOutputMode() As Output_Mode
        Select Case Me.ByteValueAt("_nvFlg3") And &H7
            Case &H0
                Return Output_Mode.Output_OFF
            Case &H2
                Return Output_Mode.Output_Blink
            Case &H3
                Return Output_Mode.Output_Tach
            Case &H4
                Return Output_Mode.Output_Limit_Under_Speed
            Case &H6
                Return Output_Mode.Output_Limit_Over_Under_Speed
            Case &H7
                Return Output_Mode.Output_Limit_Over_Speed
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Bits 0 to 2 are always cleared first, which keeps the DSI timeout bit and the other high
    ''' bits. Output_ON, Output_OFF and Output_Hall all leave the pattern at 0, which reads back as
    ''' Output_OFF.
    ''' </summary>
    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        'Clears the three bits that control output
        Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") And (Not &H7)
        'Sets appropriate bits
        Select Case mode
            Case Output_Mode.Output_Blink
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H2
            Case Output_Mode.Output_Tach
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H3
            Case Output_Mode.Output_Limit_Under_Speed
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H4
            Case Output_Mode.Output_Limit_Over_Under_Speed
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H6
            Case Output_Mode.Output_Limit_Over_Speed
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H7
            Case Output_Mode.Output_Hall
                'This can be set but can not be read. Therefore there is no corresponding waveform "get" for it.
            Case Else
                'Do nothing
        End Select
    End Sub

    ''' <summary>
    ''' If clearing bit 3 leaves the byte unchanged, the bit was already clear, so the result is
    ''' False.
    ''' </summary>
    Private Function GetMotorOffAtZeroDC() As Boolean
        If Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 3) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sets or clears only bit 3 of _nvMFlg1, leaving the speed-range bit 5 alone.
    ''' </summary>
    Private Sub SetMotorOffAtZeroDC(ByVal isMotorOffAtZeroPercent As Boolean)
        If isMotorOffAtZeroPercent Then
            Me.ByteValueAt("_nvMFlg1") = SetBit(Me.ByteValueAt("_nvMFlg1"), 3)
        Else
            Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 3)
        End If
    End Sub

    ''' <summary>
    ''' These three constants drive every RPM-to-count formula in this class: scale 3, shift 2 (a
    ''' factor of 4) and speed factor 22.
    ''' </summary>
    Public ReadOnly Property DemandScaleFactor() As Short
        Get
            Return 3S
        End Get
    End Property

    Public ReadOnly Property DemandShiftFactor() As Short
        Get
            Return 2S
        End Get
    End Property

    Public ReadOnly Property DemandSpeedFactor() As Short
        Get
            Return &H16S
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw _nvSpdExp byte; the speed formulas here use DemandShiftFactor instead.
    ''' </summary>
    Public ReadOnly Property DemandSpeedExponent() As Short
        Get
            Return CShort(Me.ByteValueAt("_nvSpdExp"))
        End Get
    End Property

#Region "Private"
    ''' <summary>
    ''' Maps each feedback letter to its tag. Any other value throws InvalidDataException before any
    ''' memory is touched.
    ''' </summary>
    Private Shared Function LookupFeedbackConstantTag(ByVal constant As FeedbackConstantLetter) As String
        Select Case constant
            Case FeedbackConstantLetter.Kp
                Return "_nvFbkKp"
            Case FeedbackConstantLetter.Kd
                Return "_nvFbkKd"
            Case FeedbackConstantLetter.Ki
                Return "_nvFbkKi"
            Case Else
                Throw New System.IO.InvalidDataException("Invalid feedback constant letter value")
        End Select
    End Function


    Private Function GetFeedbackConstant(ByVal Constant As FeedbackConstantLetter) As Short
        Return CShort(Me.ByteValueAt(LookupFeedbackConstantTag(Constant)))
    End Function


    ''' <summary>
    ''' Writes with CByte, so a direct call with a value above 255 would overflow. The public
    ''' FeedbackConstant setter range-checks first.
    ''' </summary>
    Private Sub SetFeedbackConstant(ByVal Constant As FeedbackConstantLetter, ByVal value As Short)
        Me.ByteValueAt(LookupFeedbackConstantTag(Constant)) = CByte(value)
    End Sub


    ''' <summary>
    ''' Maps A1 to A4 to their tags. An unknown letter throws InvalidDataException.
    ''' </summary>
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
                Throw New System.IO.InvalidDataException("Invalid demand constant letter value")
        End Select
    End Function


    ''' <summary>
    ''' Returns if DSI Timeout is on or off.
    ''' </summary>
    ''' <returns>Timeout_Mode</returns>
    Private Function GetDSITimeout() As Timeout_Mode

        ' The timeout is on whenever bit 4 of _nvFlg3 is set, whatever the output bits hold.
        If (Me.ByteValueAt("_nvFlg3") And &H10) = 0 Then
            Return Timeout_Mode.Timeout_OFF
        Else
            Return Timeout_Mode.Timeout_ON
        End If

    End Function

    ''' <summary>
    ''' This turns the DSI time out active bit on or off
    ''' </summary>
    ''' <param name="mode"></param>
    Private Sub SetDSITimeout(ByVal mode As Timeout_Mode)

        ' An unlisted mode leaves the byte unchanged.
        Select Case mode
            Case Timeout_Mode.Timeout_ON
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H10

            Case Timeout_Mode.Timeout_OFF
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") And &HEF
        End Select

    End Sub

    ''' <summary>
    ''' Decodes each constant from its stored form. A1, A2 and A4 are linear byte scalings, while A3
    ''' is a 16-bit exponent.
    ''' </summary>
    Private Function GetDemandConstant(ByVal constant As ConstantLetter) As Double
        Dim Exp_Decode, Exp_Nibble1 As Short
        Select Case constant
            Case ConstantLetter.A1
                ' A1 ranges from 1.0 (byte 0) to 2.0 (byte 255).
                Return CShort(Me.ByteValueAt(LookupDemandConstantTag(constant))) / 255.0 + 1.0

            Case ConstantLetter.A2
                ' A2 ranges from 0.0 to 1.0.
                Return CShort(Me.ByteValueAt(LookupDemandConstantTag(constant))) / 255.0

            Case ConstantLetter.A3
                ' A3 is contained in the lower 12-bits of a 16-bit value where X represents the 4 Most Significant bits
                ' and Y represents the LS 12-bits.
                ' A3 Equation, A3 = (1/2^(N1+N2)) where N1 = X/16, N2 = Y/2^12
                ' UM;  84 43
                ' Addr 0x54 Addr 0x53
                ' _nvA3    High Byte    Low Byte
                '  0001   0000   0100   0011
                ' X Nibble Y Nibble  Y Nibble

                Dim wordValue As Integer = Me.WordValueAt(LookupDemandConstantTag(constant))

                ' Splitting the word into bytes and computing hi / 16 + lo / 4096 equals word /
                ' 4096. The decoded value is therefore 2^(-2 * word / 4096), the exact inverse of
                ' the encoding in SetDemandConstant.
                Exp_Nibble1 = wordValue And &HFF                        'Lower byte of mem location
                Exp_Decode = (&HFF00 And wordValue) >> 8                'Upper byte of mem location

                ' Note: This conversion seems to be wrong, but is necessary to have UM values match the BP magic files
                Dim origValue As Double = Math.Exp(((Exp_Decode / 16) + (Exp_Nibble1 / (2 ^ 12))) * 2 * Math.Log(2))
                ' Math.Exp of a finite number is always positive, so in practice the result is 1 /
                ' origValue.
                If origValue = 0 Then
                    Return 1
                Else
                    Return 1 / origValue
                End If

            Case ConstantLetter.A4
                ' A4 ranges from 0.0 to 2.0. Byte 128 reads as about 1.004.
                Return CShort(Me.ByteValueAt(LookupDemandConstantTag(constant))) * 2.0 / 255.0

            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Function


    ''' <summary>
    ''' Clamps each constant to its range before encoding, so out-of-range input is stored at the
    ''' nearest limit and no exception is thrown.
    ''' </summary>
    Private Sub SetDemandConstant(ByVal constant As ConstantLetter, ByVal value As Double)
        Dim encoded As Short
        Dim encodedWord As Integer
        Select Case constant
            Case ConstantLetter.A1

                'verify the value is within limits
                If value > 2 Then
                    value = 2
                ElseIf value < 1 Then
                    value = 1
                End If
                ' Example: 1.5 gives 0.5 * 255 = 127.5. Math.Round rounds ties to even, giving
                ' 128, which reads back as 1.502.
                encoded = CShort(Math.Round((value - 1) * 255))
                Me.ByteValueAt(LookupDemandConstantTag(constant)) = CByte(encoded And &HFF)
            Case ConstantLetter.A2

                'verify the value is within limits
                If value > 1 Then
                    value = 1
                ElseIf value < 0 Then
                    value = 0
                End If
                ' Example: 0.5 gives 127.5, which rounds to 128 and reads back as 0.502.
                encoded = CShort(Math.Round(value * 255))
                Me.ByteValueAt(LookupDemandConstantTag(constant)) = CByte(encoded And &HFF)

            Case ConstantLetter.A3

                ' first verify the input value is within bounds:
                If value > 0.001 Then   ' 0.001 was determined for 1/2 hp manually   (60 was also found manualy, but 0.01 was chosen)
                    ' The clamp keeps the encoded word between about 20410 (at 0.001) and about
                    ' 65521 (at the lower bound), so it always fits in 16 bits.
                    value = 0.001
                ElseIf value < 0.000000000234 Then   ' 0.000000000234 was determined for 1/2 hp manually
                    value = 0.000000000234
                End If

                ' 2^x = 1/value
                ' log2(2^x) = log2(1/value)     
                ' x = log2(1/value)     
                ' x = ln(1/valu) / ln(2)

                ' one nibble contains the higher 4-bits, the remaining 12-bits go into the other byte

                encodedWord = CInt(Math.Round(Math.Log(1.0 / value) / Math.Log(2.0) / 2.0 * 4096.0))
                ' Example: 0.001 gives log2(1000) / 2 * 4096 = 20410 (0x4FBA), which decodes as
                ' 2^(-2 * 20410 / 4096), or about 0.001.
                Me.WordValueAt(LookupDemandConstantTag(constant)) = encodedWord And &HFFFF

            Case ConstantLetter.A4
                ' NOTE: A4 is not a continous variable, it must be represented as a discreet value.
                '(0,1,2)

                'verify the value is within limits
                If value > 2 Then
                    value = 2
                ElseIf value < 0 Then
                    value = 0
                End If
                ' Example: 1 gives 127.5, which rounds to 128 and reads back as about 1.004.
                encoded = CShort(Math.Round(value * 255 / 2))
                Me.ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = CByte(encoded And &HFF)

            Case Else
                ' An unknown letter returns without writing.
                Return
        End Select

    End Sub

    ''' <summary>
    ''' The maximum airflow is kept as a full word, so it can exceed 255, unlike the byte-sized
    ''' demand fields.
    ''' </summary>
    Private Function GetAirflowDemandMax() As Short

        Return CShort(Me.WordValueAt("_nvMaxCFM"))

    End Function

    Private Sub SetAirflowDemandMax(ByVal value As Short)
        Me.WordValueAt("_nvMaxCFM") = value
    End Sub

    ''' <summary>
    ''' If clearing bit 5 leaves the byte unchanged, the bit was clear, and the range is Low.
    ''' </summary>
    Private Function GetSpeedRange() As Speed_Range

        If Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 5) Then
            Return Speed_Range.Low
        Else
            Return Speed_Range.High
        End If

    End Function


    ''' <summary>
    ''' Only Low and High change bit 5; any other value leaves the byte alone.
    ''' </summary>
    Private Sub SetSpeedRange(ByVal Range As Speed_Range)

        Select Case Range
            Case Speed_Range.Low
                Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 5)
            Case Speed_Range.High
                Me.ByteValueAt("_nvMFlg1") = SetBit(Me.ByteValueAt("_nvMFlg1"), 5)
        End Select

    End Sub

    ''' <summary>
    ''' Converts the stored count back to RPM with the same formula as SpeedInRPM.
    ''' </summary>
    Private Function GetMultHiLimitSpeed() As Short
        Return DemandInSpeedUnits(Me.ByteValueAt("_nvCutOff"))
    End Function

    ''' <summary>
    ''' CByte throws OverflowException when the count exceeds 255, which happens from about 2226 RPM
    ''' upward (for example, 2230 gives 256).
    ''' </summary>
    Private Sub SetMultHiLimitSpeed(ByVal value As Short)
        'HL Speed should convert the user input in RPM to multiples of 22_rpm.
        Me.ByteValueAt("_nvCutOff") = CByte(Me.SpeedInByte(value))
    End Sub

    ''' <summary>
    ''' Raw byte; no unit conversion is applied.
    ''' </summary>
    Private Function GetMultHiLimitRate() As Short
        Return CShort(Me.ByteValueAt("_nvCutNL"))
    End Function

    ''' <summary>
    ''' Only the low 8 bits are kept, so 260 is stored as 4.
    ''' </summary>
    Private Sub SetMultHiLimitRate(ByVal value As Short)
        Me.ByteValueAt("_nvCutNL") = CByte(value And &HFF)
    End Sub

    ''' <summary>
    ''' A stored 0 is replaced by 1 before conversion, so this getter can write to the image.
    ''' Example with a factor of 0.255: 201 gives 2560 / 51.255, which rounds to 50.
    ''' </summary>
    Private Function GetMultAuxOutBlink() As Short
        'If the Value is missing set it to defualt
        If ByteValueAt("_nvCfmScl") = 0 Then
            ByteValueAt("_nvCfmScl") = 1
        End If

        Return CShort(Me.CalcMultAuxOutBlink(ByteValueAt("_nvCfmScl")))
    End Function

    ''' <summary>
    ''' A value of 0 is stored as 0 directly, skipping the division, and the getter later turns that
    ''' into 1.
    ''' </summary>
    Private Sub SetMultAuxOutBlink(ByVal value As Short)
        'if the set value is 0 set the var to minimum possible prevent errors
        If value = 0 Then
            ByteValueAt("_nvCfmScl") = 0
            Exit Sub
        End If

        ByteValueAt("_nvCfmScl") = CByte(Me.CalcMultAuxOutBlink(value))
    End Sub

    ''' <summary>
    ''' The mapping f(v) = 2560 / (v * DemandConvFactor) is its own inverse, so the same function
    ''' both encodes and decodes. Example with a factor of 0.255: 50 gives 200.8, stored as 201, and
    ''' 201 maps back to 50.
    ''' </summary>
    Public Function CalcMultAuxOutBlink(ByVal value As Short) As Single
        'ammendment factor is 2.56 
        'The value in the hardware is a mulitple based on demand units so that 0 = min
        'This differs from the software value for the BP file whitch is an absolute of demand units
        'Thus, this value tells after how many blinks the Aux output light will blink
        'Reset needed after # of blinks is reached.
        'AS value = UM value * demand convertion factor /ammendement factor
        'This is because the UM value = AS value * ammnedment factor / demand convertion factor

        Return CSng(2560.0 / (value * Me.DemandConvFactor))

    End Function

#End Region

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Sixteen labels each, lined up by index with HiLimRateSlopes; HiLimRates chooses between
    ''' these two arrays by horsepower.
    ''' </summary>
    Private OneFifteenthHiLimRates() As String = {"None", "0.002", "0.004", "0.006", "0.008", "0.010", "0.012", "0.014", "0.016", "0.018", "0.020", "0.022", "0.024", "0.026", "0.028", "100"}
    Private OneTenthHiLimRates() As String = {"None", "0.002", "0.004", "0.006", "0.008", "0.010", "0.012", "0.014", "0.016", "0.018", "0.020", "0.022", "0.024", "0.026", "0.028", "100"}


#End Region

End Class
