' Maps the settings of one motor controller's user memory image onto typed properties, as the ECM
' 5.0 subclass of UserMemory. Nearly every accessor reads or writes named bytes and words through
' ByteValueAt, WordValueAt and HalfValueAt, and many settings share one flag byte, so each setter
' must clear only its own bits or nibble before OR-ing in the new value. Demand values move
' between stored bytes and engineering units (RPM, airflow, torque, percent, metric) through
' paired conversions. Their scale depends on the regulation mode, the horsepower rating, the speed
' exponent and the stored airflow maximum. Profile settings move in bulk between the image and a
' ProfileCollection through CopyEEToProfiles and CopyProfilesToEE. Construction zeroes the image,
' builds the 5.0 memory map and applies defaults, after which every accessor works on that image.
Imports System.ComponentModel
Imports System.IO
Imports ECM_Toolbox_Exception_Lib
Imports ECM_Logger
Imports SyvaRa.UserMemory_Common
Imports System.Text

Public Class UserMemory5P0
    Inherits UserMemory

    ''' <summary>
    ''' Held only in this object, never in the memory image. When True, SpeedInRPM and
    ''' DemandInSpeedUnits floor the byte-to-RPM result instead of rounding it.
    ''' </summary>
    Private _importedFrom2P3 As Boolean = False
    ''' <summary>
    ''' Four slots filled only through OriginalAirflowConstant, indexed by a constant letter's value
    ''' minus one; nothing here writes them to the image.
    ''' </summary>
    Private _origAFConstants(3) As Double
    ''' <summary>
    ''' Lookup table for the fan K multiplier. GetMultK uses the high nibble of _nvKfan (0 to 15) as
    ''' an index, and SetMultK stores the index of the first entry not below the requested value.
    ''' That first-match search relies on the entries ascending.
    ''' </summary>
    Private KFanValues() As Single = {0.06F, 0.13F, 0.19F, 0.25F, 0.31F, 0.38F, 0.44F, 0.5F, 0.56F, 0.63F, 0.69F, 0.75F, 0.81F, 0.88F, 0.94F, 1.0F}
    Private HiLimRateSlopes() As Short = {0, 4, 8, 12, 16, 20, 24, 28, 32, 36, 40, 44, 48, 52, 56, 60}
    ''' <summary>
    ''' Sixteen display strings returned by ZoneControl, rising in steps of 0.125 and rounded to two
    ''' decimals; an index outside 0 to 15 throws IndexOutOfRangeException.
    ''' </summary>
    Private ZoneControls() As String = {"0.13", "0.25", "0.38", "0.50", "0.63", "0.75", "0.88", "1.00", "1.13", "1.25", "1.38", "1.50", "1.63", "1.75", "1.88", "2.00"}

    ''' <summary>
    ''' Path goes only to the MemoryMap; the base is built with an empty path.
    ''' </summary>
    Public Sub New(Optional Path As String = "")
        MyBase.New("")
        ' Zeroing every byte before the map and defaults are set up means any byte that no later
        ' step writes reads as zero.
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next

        Map = New MemoryMap(ProductTypes.ECM_5_0, Path)
        InitDefaults()
        ' A fresh GUID marks this image. The Profiles setter replaces it again whenever
        ' blnAllowGUIDUpdate is True, which the constructor turns on.
        GUID_ee = Guid.NewGuid()
        m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.ECM_5_0, SecondaryUserMemory.ReadType.Full)
        blnAllowGUIDUpdate = True

        ' The 5.0 profile collection supplies the A to F profiles that CopyEEToProfiles and
        ' CopyProfilesToEE fill and read.
        m_profiles = New ProfileCollection5P0()
        MemoryMapType = 5

    End Sub


    ''' <summary>
    ''' Bits 3 and 4 of _nvFlg1 (&amp;H8 and &amp;H10) hold the regulation mode. The getter reports
    ''' through RegMode rather than testing the bit itself.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return (RegulationMode.CFM = RegMode)
        End Get
        Set(value As Boolean)
            ' Turning CFM on clears both regulation bits and then sets &H8, so it also turns speed
            ' mode off; turning it off clears only &H8. Example: _nvFlg1 = &H15 becomes &H05 after
            ' the clear and &H0D after the set.
            If value Then
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And Not &H18) Or &H8
            Else
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And Not &H8)
            End If
        End Set
    End Property

    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return (RegulationMode.SPEED = RegMode)
        End Get
        Set(value As Boolean)
            ' Mirror of the CFM setter: sets &H10 after clearing &H18, so enabling speed drops
            ' CFM. Disabling clears &H10 only, which leaves neither bit set.
            If value Then
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And Not &H18) Or &H10
            Else
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And Not &H10)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Per-tap demand for this product goes through the two-key indexer. This single-key form
    ''' always reads 0 and discards any value written.
    ''' </summary>
    Default Public Overloads Overrides Property Demand(tapNo As Tap) As Short
        Get
            Return 0
        End Get
        Set(value As Short)
            Exit Property
        End Set
    End Property

    Protected Overrides Property Discrete_Mode() As Boolean
        Get
            ' A test of the form x = (x Or m) is true when every bit of m is already set in x, and
            ' x <> (x Or m) is true when at least one is clear. Discrete needs _nvFlg1 bit 1 set,
            ' bit 0 clear, and &H8 of _nvFlg3_23 set. The same _nvFlg1 pattern with both
            ' _nvFlg3_23 mode bits clear reads as Autoswitch, so &H8 is what tells the two modes
            ' apart.
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2) AndAlso _
               Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H1) AndAlso _
               Me.ByteValueAt("_nvFlg3_23") = (Me.ByteValueAt("_nvFlg3_23") Or &H8) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            ' Clearing all mode bits in both bytes first makes the setter exclusive: whatever mode
            ' was set before is removed before the discrete pattern (&H2 and &H8) is written.
            If value Then
                'set the three bits that represent mode select
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H7

                'set the two bits that represent mode select
                ByteValueAt("_nvFlg3_23") = ByteValueAt("_nvFlg3_23") And Not &HC

                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or &H2
                ByteValueAt("_nvFlg3_23") = ByteValueAt("_nvFlg3_23") Or &H8

            Else
                'set the bit that represents mode select
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H2

                'set the bit that represents mode select
                ByteValueAt("_nvFlg3_23") = ByteValueAt("_nvFlg3_23") And Not &H8
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property MotorProductType As SyvaRa.UserMemory.ProductTypes
        Get
            Return ProductTypes.ECM_5_0
        End Get
    End Property

    Public Overrides Function NumTapsAllowed(appInputVoltage As SyvaRa.UserMemory.Ctl_Voltage_Level) As Short
        Return 0
    End Function

    ''' <summary>
    ''' Modes are tested in a fixed order and the first match wins: NoRun, Autoswitch, PWM, PWM_5P0,
    ''' Discrete, Serial. Serial needs only bit 2 of _nvFlg1, so a byte with bit 2 and another mode
    ''' pattern set reports the earlier mode. When nothing matches, the result falls back to TSTAT.
    ''' </summary>
    Public Overrides Property OpMode As SyvaRa.UserMemory.OperatingMode
        Get
            If NoRun_Mode Then
                Return OperatingMode.NORUN
            ElseIf Autoswitch_Mode Then
                Return OperatingMode.AUTOSWITCH
            ElseIf PWM_Mode Then
                Return OperatingMode.PWM
            ElseIf PWM_5P0_Mode Then
                Return OperatingMode.PWM_5P0
            ElseIf Discrete_Mode Then
                Return OperatingMode.TSTAT
            ElseIf Serial_Input_Mode Then
                Return OperatingMode.SERIAL
            End If

            'Discrete is the default if no other mode is enabled.
            Return OperatingMode.TSTAT
        End Get
        Set(value As OperatingMode)
            ' Each case only sets its own mode flag True. The mode setters shown here clear the
            ' other mode bits themselves, which is why one assignment replaces the previous mode.
            ' Values outside the listed modes throw InvalidEnumArgumentException.
            Select Case value
                Case OperatingMode.NORUN
                    NoRun_Mode = True
                Case OperatingMode.PWM
                    PWM_Mode = True
                Case OperatingMode.AUTOSWITCH
                    Autoswitch_Mode = True
                Case OperatingMode.PWM_5P0
                    PWM_5P0_Mode = True
                Case OperatingMode.TSTAT
                    Discrete_Mode = True
                Case OperatingMode.SERIAL
                    Serial_Input_Mode = True
                Case Else
                    Throw New InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property

    Public Overrides Property OutputState As SyvaRa.UserMemory.Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(value As Output_Mode)
            SetOutputMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Production copy A covers 36 bytes starting at offset 374. The High and Low properties below
    ''' split these numbers as value \ 256 and value Mod 256 (374 = 1 * 256 + &amp;H76), so all
    ''' three must be changed together.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            Return 36
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return &H0 '36\256
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return &H24 '36 Mod 256
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return &H1 '374\256
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return &H76 '374 Mod 256
        End Get
    End Property

    ''' <summary>
    ''' Copy B covers 6 bytes from offset 410 (&amp;H19A). Since 374 + 36 = 410, B begins exactly
    ''' where A ends.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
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
            Return &H6 '6 Mod 256
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Return &H1 '410\256
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return &H9A '410 Mod 256
        End Get
    End Property

    ''' <summary>
    ''' Rotation is one motor-wide bit, so every tap reads and writes the same value. The setter
    ''' also updates the PWM rotation so the two settings stay in step.
    ''' </summary>
    Public Overloads Overrides Property Rotation(tapNo As Tap) As Rotation_Direction
        Get
            Return GetRotation()
        End Get
        Set(value As Rotation_Direction)
            SetRotation(value)
            'update PWM setting
            SetPWMRotation(value)
        End Set
    End Property

    ''' <summary>
    ''' Ratings without a case, such as OneFifth, show "???".
    ''' </summary>
    Public Overrides ReadOnly Property RptHorsepower As String
        Get
            Select Case Horsepower
                Case HP.OneThird
                    Return "1/3"
                Case HP.OneThirdSpecial
                    Return "1/3 Up to 2700 RPM (15 Oz-Ft)"
                Case HP.OneHalf
                    Return "1/2"
                Case HP.ThreeQuarter
                    Return "3/4"
                Case HP.ThreeQuarterSpecial
                    Return "3/4 Up to 1050 RPM (64 Oz-Ft)"
                Case HP.One
                    Return "1"
                Case HP.OneSpecial
                    Return "1 Up to 1200 RPM (75 Oz-Ft)"
                Case HP.OneExtraSpecial
                    Return "1 Up to 2000 RPM (41 Oz-Ft)"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Serial reads True whenever bit 2 of _nvFlg1 is set, whatever the other mode bits hold.
    ''' OpMode tests it last, so any other matching mode takes precedence.
    ''' </summary>
    Protected Overrides Property Serial_Input_Mode() As Boolean
        Get
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H4) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            ' Enabling clears bits 0 to 2 so that only &H4 remains. Unlike the discrete and PWM
            ' setters, it leaves the &HC mode bits of _nvFlg3_23 as they were.
            If value Then
                'set the bit that represents mode select
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H7
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or &H4
            Else
                'set the bit that represents mode select
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H4
            End If
        End Set
    End Property

    ''' <summary>
    ''' Delegates with rounding, since truncate defaults to False.
    ''' </summary>
    Public Overrides Function SpeedInByte(SpeedInRPM As Integer) As Short
        Return SpeedInByte_Truncate(SpeedInRPM)
    End Function

    ''' <summary>
    ''' byte = RPM / DemandScaleFactor * DemandSpeedFactor * 2^DemandShiftFactor. With scale 1,
    ''' speed factor 22 and exponent 9 (shift -9), 1000 RPM gives 22000 / 512 = 42.97, which is
    ''' stored as 43, or as 42 with truncate. A result beyond the Short range throws when it is
    ''' narrowed on return.
    ''' </summary>
    Public Function SpeedInByte_Truncate(SpeedInRPM As Integer, Optional truncate As Boolean = False) As Short
        If truncate Then
            Return CInt(Int(SpeedInRPM / DemandScaleFactor * DemandSpeedFactor * 2.0 ^ DemandShiftFactor))
        End If
        Return CInt(SpeedInRPM / DemandScaleFactor * DemandSpeedFactor * 2.0 ^ DemandShiftFactor)
    End Function

    ''' <summary>
    ''' Gives the same rounded byte as the single-argument overload.
    ''' </summary>
    Public Overrides Function SpeedInByte(SpeedInRPM As Integer, SpdFactor As Short) As Short
        Return SpeedInByte_Truncate(SpeedInRPM)
    End Function

    ''' <summary>
    ''' Inverse of SpeedInByte: RPM = byte / 22 / 2^shift * scale. With exponent 9, byte 43 gives 43
    ''' * 512 / 22 = 1000.73, which rounds to 1001, or floors to 1000 when ImportedFrom2P3 is set. A
    ''' round trip can therefore drift by one RPM. Convert.ToInt16 throws OverflowException above
    ''' 32767.
    ''' </summary>
    Public Overrides Function SpeedInRPM(Speed As Short) As Integer
        If ImportedFrom2P3 Then
            Return Convert.ToInt16(Int(Speed / DemandSpeedFactor / 2.0 ^ DemandShiftFactor) * DemandScaleFactor)
        End If
        Return Convert.ToInt16(Math.Round(Speed / DemandSpeedFactor / 2.0 ^ DemandShiftFactor) * DemandScaleFactor)
    End Function

    ''' <summary>
    ''' Same result as SpeedInRPM(Speed).
    ''' </summary>
    Public Overrides Function SpeedInRPM(Speed As Short, SpdFactor As Short) As Integer
        Return SpeedInRPM(Speed)
    End Function

    ''' <summary>
    ''' NumTaps sets how many taps count as active, starting from T0: 1 activates T0, 2 adds T1, 3
    ''' adds T2. With the default 0, or anything outside 1 to 3, every tap is inactive. Example:
    ''' TapActive(Tap.T1, 2) is active but TapActive(Tap.T2, 2) is not.
    ''' </summary>
    Public Overrides Function TapActive(tapNo As Tap, Optional NumTaps As Integer = 0) As TapState
        If NumTaps < 0 Then
            Return TapState.inactive
        ElseIf NumTaps < 1 Or NumTaps > 3 Then
            Return TapState.inactive
        ElseIf NumTaps = 1 Then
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
        End If
        Return TapState.inactive
    End Function

    Public Overrides ReadOnly Property Taps As Short
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return &H1  '256\256
        End Get
    End Property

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
    ''' Feature flag in bit 6 (value 64) of _nvFeatureSet2.
    ''' </summary>
    Public Overrides ReadOnly Property AllowStoreOnDemand() As Boolean
        Get
            Return (Me.ByteValueAt("_nvFeatureSet2") And 64) > 0
        End Get
    End Property

    ''' <summary>
    ''' Widens the programmed voltage label: a 115v program shows as 120v/240v and a 277v program as
    ''' all three voltages. Any other label passes through unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            Select Case Me.ProgramExpectedVoltage
                Case "115v"
                    Return "120v/240v"
                Case "277v"
                    Return "120v/240v/277v"
                Case Else
                    Return Me.ProgramExpectedVoltage
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Full-scale torque for each rating. It feeds DemandMax outside CFM mode, and through it
    ''' DemandConvFactor, the torque conversions and HiLimRates. An unlisted rating gives 0.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Horsepower
            Case SyvaRa.UserMemory.HP.One
                Return 80
            Case SyvaRa.UserMemory.HP.ThreeQuarter
                Return 66
            Case SyvaRa.UserMemory.HP.OneHalf
                Return 42
            Case SyvaRa.UserMemory.HP.OneThird
                Return 28
            Case SyvaRa.UserMemory.HP.OneThirdSpecial
                Return 15
            Case SyvaRa.UserMemory.HP.ThreeQuarterSpecial
                Return 64
            Case SyvaRa.UserMemory.HP.OneSpecial
                Return 75
            Case SyvaRa.UserMemory.HP.OneExtraSpecial
                Return 41
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Full-scale output in the current regulation mode's units. The torque value (Double) and the
    ''' speed value (Single) are narrowed to Short on return. Regulation modes other than CFM, speed
    ''' and torque throw.
    ''' </summary>
    Public Overrides Function GetFullOutput() As Short
        Select Case RegMode
            Case RegulationMode.CFM
                Return GetFullOutputAirflow()
            Case RegulationMode.SPEED
                Return GetFullOutputSpd()
            Case RegulationMode.TORQUE
                Return GetFullOutputTorque()
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Minimum airflow by rating in three tiers (400, 500, 600); 0 for a rating without a case.
    ''' </summary>
    Public Function GetMinimumOutputAirflow() As Short
        Select Case Horsepower
            Case UserMemory.HP.OneFifth, UserMemory.HP.OneThird
                Return 400
            Case UserMemory.HP.OneThirdSpecial
                Return 400
            Case UserMemory.HP.OneHalf, UserMemory.HP.ThreeQuarter
                Return 500
            Case UserMemory.HP.ThreeQuarterSpecial
                Return 500
            Case UserMemory.HP.One
                Return 600
            Case UserMemory.HP.OneSpecial
                Return 600
            Case UserMemory.HP.OneExtraSpecial
                Return 600
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Full-scale airflow by rating; 0 for a rating without a case.
    ''' </summary>
    Public Overrides Function GetFullOutputAirflow() As Short
        Select Case Horsepower
            Case UserMemory.HP.One
                Return 3500
            Case UserMemory.HP.OneSpecial
                Return 3500
            Case UserMemory.HP.OneExtraSpecial
                Return 3500

            Case UserMemory.HP.ThreeQuarter
                Return 3000
            Case UserMemory.HP.ThreeQuarterSpecial
                Return 3000
            Case UserMemory.HP.OneHalf
                Return 2500
            Case UserMemory.HP.OneThird
                Return 2200
            Case UserMemory.HP.OneThirdSpecial
                Return 2200
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Fallback used by AirflowDemandMax when the stored _nvMaxCFM word is 0. Example: a 1 HP motor
    ''' with nothing stored reports 2400, which gives DemandConvFactor 255 / 2400 = 0.10625 in CFM
    ''' mode.
    ''' </summary>
    Public Function GetDefaultMaxAirflow() As Short
        Select Case Horsepower
            Case UserMemory.HP.One
                Return 2400
            Case UserMemory.HP.OneSpecial
                Return 2400
            Case UserMemory.HP.OneExtraSpecial
                Return 2400

            Case UserMemory.HP.ThreeQuarter
                Return 2200
            Case UserMemory.HP.ThreeQuarterSpecial
                Return 2200
            Case UserMemory.HP.OneHalf
                Return 1400
            Case UserMemory.HP.OneThird
                Return 1200
            Case UserMemory.HP.OneThirdSpecial
                Return 1200

            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Builds a mode line, a rotation line and a blank line. An operating mode without a case adds
    ''' no mode line. The rotation comes from the parameterless Rotation property.
    ''' </summary>
    Public Overrides Function GetMotorInfo() As String
        Dim strBuilder As New StringBuilder

        Select Case Me.OpMode
            Case OperatingMode.TSTAT
                strBuilder.AppendLine("Op. Mode  : Discrete Speeds")
            Case OperatingMode.PWM
                strBuilder.AppendLine("Op. Mode  : Variable Speed w/o Enable")
            Case OperatingMode.PWM_5P0
                strBuilder.AppendLine("Op. Mode  : Variable Speed w/ Enable")
            Case OperatingMode.AUTOSWITCH
                strBuilder.AppendLine("Op. Mode  : Autoswitch")
            Case OperatingMode.AUTOSWITCH_PWM_DSI
                strBuilder.AppendLine("Op. Mode  : Autoswitch (PWM/DSI)")
            Case OperatingMode.SERIAL
                strBuilder.AppendLine("Op. Mode  : DSI")
            Case OperatingMode.NORUN
                strBuilder.AppendLine("Op. Mode  : No Run")
        End Select
        strBuilder.AppendLine("Rotation  : " & Rotation.ToString)
        strBuilder.AppendLine()

        Return strBuilder.ToString
    End Function


#Region "FD378"
    ''' <summary>
    ''' Bit 6 (&amp;H40) of _nvflg3_23. When it is set, OnDemand returns MinDemand instead of
    ''' interpolating.
    ''' </summary>
    Public Overrides Property OnDemandInterpolation() As Boolean
        Get
            Return ((ByteValueAt("_nvflg3_23") And &H40) > 0)
        End Get
        Set(ByVal isOnDemandInterpolationEnabled As Boolean)
            If isOnDemandInterpolationEnabled Then
                'set bit 6
                ByteValueAt("_nvflg3_23") = ByteValueAt("_nvflg3_23") Or &H40
            Else
                'reset bit 6
                ByteValueAt("_nvflg3_23") = ByteValueAt("_nvflg3_23") And &HBF
            End If
        End Set
    End Property
#End Region

#Region "Methods for converting demand to and from user preference"

    ''' <summary>
    ''' Bytes per engineering unit, with 255 spread over the full scale. CFM mode uses
    ''' AirflowDemandMax and every other mode uses DemandMax, which outside CFM is the full-output
    ''' torque. Example: 1 HP in torque mode gives 255 / 80 = 3.1875 bytes per unit.
    ''' </summary>
    Private ReadOnly Property DemandConvFactor As Double
        Get
            If Me.RegMode = RegulationMode.CFM Then
                Return (255 / AirflowDemandMax)
            Else
                Return (255 / DemandMax)
            End If
        End Get
    End Property

#Region "Speed Regulation"

    ''' <summary>
    ''' For correct conversion between bytes and Airflow units the program
    ''' needs to know which version of CCFM is expected.  The default is
    ''' version 1.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CCFM_Version() As Integer
        Get
            ' If SetBit returns the byte unchanged, bit 1 was already set, which reads as version
            ' 2; otherwise the version is 1.
            If Me.ByteValueAt("_nvFlg6") = SetBit(Me.ByteValueAt("_nvFlg6"), 1) Then
                Return 2
            Else
                Return 1
            End If
        End Get
        Set(ByVal value As Integer)
            ' Only 2 sets the bit. Any other value, including 0 or 3, clears it and so reads back
            ' as 1.
            If value = 2 Then
                Me.ByteValueAt("_nvFlg6") = UserMemory.SetBit(Me.ByteValueAt("_nvFlg6"), 1)
            Else
                Me.ByteValueAt("_nvFlg6") = UserMemory.ClearBit(Me.ByteValueAt("_nvFlg6"), 1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fixed full-scale speed of 8000 RPM for every rating.
    ''' </summary>
    Public Function GetFullOutputSpd() As Single
        Return 8000
    End Function

    Public Function ZoneControl(ByVal index As Integer) As String
        Return ZoneControls(index)
    End Function

    ''' <summary>
    ''' Recomputed by CalcHiLimRates from the rating's full-output torque on every read.
    ''' </summary>
    Public ReadOnly Property HiLimRates As String()
        Get
            Return CalcHiLimRates(Me.GetFullOutputTorque())
        End Get
    End Property

    ''' <summary>
    ''' Turns a stored demand byte into English engineering units for the current regulation mode. A
    ''' mode without a case returns the byte unchanged.
    ''' </summary>
    Public Function ProperDemand(ByVal Dmnd As Short) As Double
        Select Case Me.RegMode
            Case RegulationMode.CFM
                Return DemandInAirflowUnits(Dmnd)
            Case RegulationMode.TORQUE
                Return DemandInTorqueUnits(Dmnd)
            Case RegulationMode.SPEED
                Return DemandInSpeedUnits(Dmnd)
            Case Else
                Return Dmnd
        End Select
    End Function

    ''' <summary>
    ''' Reverse of ProperDemand. In CFM mode the demand is cut to Short before scaling, and in speed
    ''' mode to Integer, so fractional inputs are rounded first; torque keeps the fraction. The
    ''' truncate flag reaches the CFM and torque paths, while the speed path always rounds.
    ''' </summary>
    Public Function ProperDemandInByte(ByVal Dmnd As Double, Optional truncate As Boolean = False) As Short

        Select Case Me.RegMode
            Case RegulationMode.CFM
                Return AirflowInByte(CType(Dmnd, Short), truncate)
            Case RegulationMode.TORQUE
                Return TorqueInByte(Dmnd, truncate)
            Case RegulationMode.SPEED
                Return SpeedInByte(CInt(Dmnd), CType(truncate, Short))
            Case Else
                Return CType(Dmnd, Short)
        End Select
    End Function

    ''' <summary>
    ''' Returns the demand value in RPM
    ''' Note, there is a degradation in accuracy.
    ''' </summary>
    ''' <param name="demandInByte">demand in byte</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function DemandInSpeedUnits(ByVal demandInByte As Short) As Short
        ' Same arithmetic as SpeedInRPM: floor when ImportedFrom2P3 is set, otherwise round. The
        ' high-limit and low speed bytes are read through this function, so both follow that flag
        ' and the speed exponent.
        If ImportedFrom2P3 Then
            Return Convert.ToInt16(Int(demandInByte / DemandSpeedFactor / 2.0 ^ DemandShiftFactor) * DemandScaleFactor)
        End If
        Return Convert.ToInt16(Math.Round(demandInByte / DemandSpeedFactor / 2.0 ^ DemandShiftFactor) * DemandScaleFactor)
    End Function

    ''' <summary>
    ''' Divides by DemandConvFactor, while zero and negative bytes pass through unscaled. Example:
    ''' for 1 HP in torque mode, byte 128 gives 128 / 3.1875 = 40.16.
    ''' </summary>
    Public Function DemandInTorqueUnits(ByVal demandInByte As Short) As Double
        Dim _value As Double

        If demandInByte > 0 Then
            _value = demandInByte / DemandConvFactor
        Else
            _value = demandInByte
        End If

        Return _value
    End Function

    ''' <summary>
    ''' Scales by DemandConvFactor and caps the result at 255, with no lower bound. Without
    ''' truncate, CType rounds half to even: 40 units at 3.1875 is 127.5, which becomes 128; with
    ''' truncate it becomes 127.
    ''' </summary>
    Public Function TorqueInByte(ByVal demand As Double, Optional truncate As Boolean = False) As Short
        Select Case truncate
            Case True
                Return Math.Min(Int(demand * DemandConvFactor), 255)
            Case Else
                Return Math.Min(CType(demand * DemandConvFactor, Short), 255)
        End Select
    End Function

    ''' <summary>
    ''' Int floors the quotient, so a round trip can lose a little. Example: with a 2400 maximum,
    ''' byte 128 gives Int(128 / 0.10625) = Int(1204.7) = 1204.
    ''' </summary>
    Public Function DemandInAirflowUnits(ByVal demandInByte As Short) As Short
        Dim _value As Short

        If demandInByte > 0 Then
            _value = Int(demandInByte / DemandConvFactor)
        Else
            _value = demandInByte
        End If

        Return _value
    End Function

    ''' <summary>
    ''' Adding 0.5 before Int rounds halves upward, unlike the CType rounding in TorqueInByte.
    ''' Example: 1200 CFM at 0.10625 is 127.5, giving 128, or 127 with truncate. Results above 255
    ''' are capped.
    ''' </summary>
    Public Function AirflowInByte(ByVal demand As Short, Optional truncate As Boolean = False) As Short
        Select Case truncate
            Case True
                Return Math.Min(CType(Int(demand * DemandConvFactor), Short), 255)
            Case Else
                Return Math.Min(CType(Int(demand * DemandConvFactor + 0.5), Short), 255)
        End Select
    End Function

    ''' <summary>
    ''' Shared, so it works without an instance. It rescales a base amount through
    ''' ConvertDemand_Shared into DemandUnits and returns 255 divided by that amount, rounded to a
    ''' whole number by CType. Percent units always give 3. Only four ratings set a torque base; any
    ''' other rating keeps 1. Regulation modes other than CFM and torque throw.
    ''' </summary>
    Public Shared ReadOnly Property Floscl(Optional ByVal AirflowDemandMax As Single = 1, Optional ByVal horsepower As SyvaRa.UserMemory.HP = UserMemory.HP.One, _
                                           Optional ByVal RegMode As SyvaRa.UserMemory.RegulationMode = UserMemory.RegulationMode.TORQUE, Optional ByVal Demand As Single = 1, _
                                           Optional ByVal DemandUnits As SyvaRa.UserMemory.UnitsType = UserMemory.UnitsType.English) As Integer
        Get
            Dim _defaultMaxAirflow As Integer = CType(ConvertDemand_Shared(AirflowDemandMax, UnitsType.English, DemandUnits, CType(Demand, Short), RegMode), Integer)
            Dim _fullOutputTorque As Integer = 1
            Select Case horsepower
                Case SyvaRa.UserMemory.HP.OneThird
                    _fullOutputTorque = CType(ConvertDemand_Shared(28, UnitsType.English, DemandUnits, CType(Demand, Short), RegMode), Integer)
                Case SyvaRa.UserMemory.HP.OneHalf
                    _fullOutputTorque = CType(ConvertDemand_Shared(42, UnitsType.English, DemandUnits, CType(Demand, Short), RegMode), Integer)
                Case SyvaRa.UserMemory.HP.ThreeQuarter
                    _fullOutputTorque = CType(ConvertDemand_Shared(60, UnitsType.English, DemandUnits, CType(Demand, Short), RegMode), Integer)
                Case SyvaRa.UserMemory.HP.One
                    _fullOutputTorque = CType(ConvertDemand_Shared(80, UnitsType.English, DemandUnits, CType(Demand, Short), RegMode), Integer)
            End Select

            Select Case RegMode
                Case RegulationMode.CFM
                    Select Case DemandUnits
                        Case UnitsType.Percent
                            Return 3
                        Case Else
                            Return CType(255 / _defaultMaxAirflow, Integer)
                    End Select
                Case RegulationMode.TORQUE
                    Select Case DemandUnits
                        Case UnitsType.Percent
                            Return 3
                        Case Else
                            Return CType(255 / _fullOutputTorque, Integer)
                    End Select
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
    End Property
#End Region

#End Region

    ''' <summary>
    ''' Replacing the collection also issues a new GUID_ee while blnAllowGUIDUpdate is True. Nothing
    ''' in the collection reaches the memory image until CopyProfilesToEE runs.
    ''' </summary>
    Public Overloads Property Profiles() As ProfileCollection
        Set(value As ProfileCollection)
            If blnAllowGUIDUpdate = True Then
                GUID_ee = Guid.NewGuid
            End If
            m_profiles = value
        End Set
        Get
            Return m_profiles
        End Get
    End Property

    ''' <summary>
    ''' Fills every profile A to F from the image, then the three heat pump run modes, the profile
    ''' select mode and the five slew rates. The loop relies on A to F being consecutive enum
    ''' values.
    ''' </summary>
    Public Overloads Sub CopyEEToProfiles()

        For x As Profile.Profile_Type = Profile.Profile_Type.A To Profile.Profile_Type.F
            CopyEEToProfiles(x.ToString)
        Next

        Profiles.HeatPumpRunMode(Profile.Profile_Run.PreRun) = ProfileHeatPumpRunMode(Profile.Profile_Run.PreRun)
        Profiles.HeatPumpRunMode(Profile.Profile_Run.ShortRun) = ProfileHeatPumpRunMode(Profile.Profile_Run.ShortRun)
        Profiles.HeatPumpRunMode(Profile.Profile_Run.OffDelay) = ProfileHeatPumpRunMode(Profile.Profile_Run.OffDelay)


        Profiles.ProfileSelectFieldMode = Me.ProfileSelectFieldMode

        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Cool) = SlewRate(Profile.Profile_Slew_Rate_Mode.Cool)
        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Emergency) = SlewRate(Profile.Profile_Slew_Rate_Mode.Emergency)
        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat) = SlewRate(Profile.Profile_Slew_Rate_Mode.Heat)
        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat_Pump) = SlewRate(Profile.Profile_Slew_Rate_Mode.Heat_Pump)
        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off) = SlewRate(Profile.Profile_Slew_Rate_Mode.Off)
    End Sub

    ''' <summary>
    ''' A name that is not a Profile_Type member is ignored. Each run's byte holds demand in its
    ''' high nibble and time in its low nibble, so both parts come from the same tagged byte.
    ''' </summary>
    Public Overloads Sub CopyEEToProfiles(profileName As String)
        If [Enum].IsDefined(GetType(Profile.Profile_Type), profileName) Then
            Dim pType As Profile.Profile_Type = CType([Enum].Parse(GetType(Profile.Profile_Type), profileName), Profile.Profile_Type)
            Dim p As Profile = Profiles(pType)
            p(Profile.Profile_Run.PreRun).Time = ProfileTime(pType, Profile.Profile_Run.PreRun)
            p(Profile.Profile_Run.PreRun).Demand = CType(ProfileDemand(pType, Profile.Profile_Run.PreRun), Byte)
            p(Profile.Profile_Run.ShortRun).Time = ProfileTime(pType, Profile.Profile_Run.ShortRun)
            p(Profile.Profile_Run.ShortRun).Demand = CType(ProfileDemand(pType, Profile.Profile_Run.ShortRun), Byte)
            p(Profile.Profile_Run.OffDelay).Time = ProfileTime(pType, Profile.Profile_Run.OffDelay)
            p(Profile.Profile_Run.OffDelay).Demand = CType(ProfileDemand(pType, Profile.Profile_Run.OffDelay), Byte)
        End If
    End Sub

    ''' <summary>
    ''' Demand nibble (0 to 15) of the profile byte for this run.
    ''' </summary>
    Public Overloads Property ProfileDemand(profileType As Profile.Profile_Type, run As Profile.Profile_Run) As Short
        Get
            Return GetProfileDemand(profileType, run)
        End Get
        Set(value As Short)
            SetProfileDemand(profileType, run, value)
        End Set
    End Property

    ''' <summary>
    ''' Time nibble (0 to 15) of the same byte that ProfileDemand uses.
    ''' </summary>
    Public Overloads Property ProfileTime(profileType As Profile.Profile_Type, run As Profile.Profile_Run) As Short
        Get
            Return GetProfileTime(profileType, run)
        End Get
        Set(value As Short)
            SetProfileTime(profileType, run, value)
        End Set
    End Property

    ''' <summary>
    ''' Mirror of CopyEEToProfiles, writing the collection back in the same order. A profile demand
    ''' or time above 15 keeps only its low four bits when stored.
    ''' </summary>
    Public Overloads Sub CopyProfilesToEE()
        For x As Profile.Profile_Type = Profile.Profile_Type.A To Profile.Profile_Type.F
            CopyProfilesToEE(x.ToString)
        Next

        Me.ProfileHeatPumpRunMode(Profile.Profile_Run.PreRun) = Profiles.HeatPumpRunMode(Profile.Profile_Run.PreRun)
        Me.ProfileHeatPumpRunMode(Profile.Profile_Run.ShortRun) = Profiles.HeatPumpRunMode(Profile.Profile_Run.ShortRun)
        Me.ProfileHeatPumpRunMode(Profile.Profile_Run.OffDelay) = Profiles.HeatPumpRunMode(Profile.Profile_Run.OffDelay)

        Me.ProfileSelectFieldMode = Profiles.ProfileSelectFieldMode

        Me.SlewRate(Profile.Profile_Slew_Rate_Mode.Cool) = Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Cool)
        Me.SlewRate(Profile.Profile_Slew_Rate_Mode.Emergency) = Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Emergency)
        Me.SlewRate(Profile.Profile_Slew_Rate_Mode.Heat) = Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat)
        Me.SlewRate(Profile.Profile_Slew_Rate_Mode.Heat_Pump) = Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat_Pump)
        Me.SlewRate(Profile.Profile_Slew_Rate_Mode.Off) = Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off)
    End Sub

    Public Overloads Property ProfileSelectFieldMode() As Function_Mode
        Get
            Return GetProfileSelectFieldMode()
        End Get
        Set(ByVal value As Function_Mode)
            SetProfileSelectFieldMode(value)
        End Set
    End Property

    Public Overloads Property SlewRate(mode As Profile.Profile_Slew_Rate_Mode) As Slew_Rate
        Get
            Return GetProfileSlewRate(mode)
        End Get
        Set(value As Slew_Rate)
            SetSlewRate(mode, value)
        End Set
    End Property

    Public Overloads Property ProfileHeatPumpRunMode(run As Profile.Profile_Run) As Profile.Profile_Heat_Pump_Run_Mode
        Get
            Return GetProfileHeatPumpRunMode(run)
        End Get
        Set(value As Profile.Profile_Heat_Pump_Run_Mode)
            SetProfileHeatPumpRunMode(run, value)
        End Set
    End Property

    ''' <summary>
    ''' Time is narrowed with CShort before SetProfileTime masks it to four bits. Setting p to
    ''' Nothing only drops the local reference; the profile stays in the collection.
    ''' </summary>
    Public Overloads Sub CopyProfilesToEE(profileName As String)
        If [Enum].IsDefined(GetType(Profile.Profile_Type), profileName) Then
            Dim pType As Profile.Profile_Type = CType([Enum].Parse(GetType(Profile.Profile_Type), profileName), Profile.Profile_Type)
            Dim p As Profile = Profiles(pType)
            ProfileTime(pType, Profile.Profile_Run.PreRun) = CShort(p(Profile.Profile_Run.PreRun).Time)
            ProfileDemand(pType, Profile.Profile_Run.PreRun) = p(Profile.Profile_Run.PreRun).Demand
            ProfileTime(pType, Profile.Profile_Run.ShortRun) = CShort(p(Profile.Profile_Run.ShortRun).Time)
            ProfileDemand(pType, Profile.Profile_Run.ShortRun) = p(Profile.Profile_Run.ShortRun).Demand
            ProfileTime(pType, Profile.Profile_Run.OffDelay) = CShort(p(Profile.Profile_Run.OffDelay).Time)
            ProfileDemand(pType, Profile.Profile_Run.OffDelay) = p(Profile.Profile_Run.OffDelay).Demand
            p = Nothing
        End If
    End Sub

#Region "Cool and Heat"

#Region "CT91"

    ''' <summary>
    ''' Bit 5 (&amp;H20) of _nvFlg2_23: set means ICM1 and clear means ICM2. It also chooses several
    ''' of the tap labels near the end of the class.
    ''' </summary>
    Public Property FieldSelectTaps() As Field_Select_Tap
        Get
            Return GetFieldSelectTaps()
        End Get
        Set(ByVal value As Field_Select_Tap)
            SetFieldSelectTaps(value)
        End Set
    End Property

    ''' <summary>
    ''' Stored in bit 0 of _nvFlg4. Changing it rewrites the four demand constants through their own
    ''' setters.
    ''' </summary>
    Public Overloads Property Emulate2P3Airflow() As Boolean
        Get
            Return GetEmulate2P3Airflow()
        End Get
        Set(ByVal value As Boolean)
            SetEmulate2P3Airflow(value)
        End Set
    End Property

    Public Property ImportedFrom2P3() As Boolean
        Get
            Return _importedFrom2P3
        End Get
        Set(value As Boolean)
            _importedFrom2P3 = value
        End Set
    End Property

#End Region

#End Region

#Region "APPLICATION LOGIC"

#Region "Global Tab Fields"

    Public Overloads Property TestMode() As Test_Mode
        Get
            Return GetTestMode()
        End Get
        Set(ByVal value As Test_Mode)
            SetTestMode(value)
        End Set
    End Property

    Public Overloads Property PWMFrequencyRange() As PWM_Frequency_Range
        Get
            Return GetPWMFrequencyRange()
        End Get
        Set(value As PWM_Frequency_Range)
            SetPWMFrequencyRange(value)
        End Set
    End Property

    ''' <summary>
    ''' Each tap and mode pair names one byte. Values outside 0 to 255 are rejected before SetDemand
    ''' narrows the value to Byte. Taps other than TA to TD throw InvalidDataException from the tag
    ''' lookup.
    ''' </summary>
    Default Public Overloads Property Demand(tapNo As Tap, mode As Demand_Mode) As Short
        Get
            Return GetDemand(tapNo, mode)
        End Get
        Set(ByVal value As Short)
            If value < 0 Or value > 255 Then
                Throw New UserMemoryException("Demand value out of range.")
            Else
                SetDemand(tapNo, mode, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Demand floor in the low nibble of _nvKfan. Callers should pass 0 to 15, because the setter
    ''' keeps the high nibble and ORs the value in unmasked; DemandFloorInByte masks to four bits
    ''' instead.
    ''' </summary>
    Public Overloads Property DemandFloor() As Int32
        Get
            Return GetDemandFloor()
        End Get
        Set(ByVal value As Int32)
            SetDemandFloor(value)
        End Set
    End Property
    Public Overloads Property DemandFloorInByte() As Short
        Get
            Return GetDemandFloorInByte()
        End Get
        Set(ByVal value As Short)
            SetDemandFloorInByte(value)
        End Set
    End Property

    ''' <summary>
    ''' Full scale in English units: airflow in CFM mode, otherwise the rating's full-output torque
    ''' narrowed to Short. It is the divisor for percent conversions and for DemandConvFactor.
    ''' </summary>
    Public Overloads ReadOnly Property DemandMax() As Short
        Get
            If Me.RegMode = RegulationMode.CFM Then
                Return Me.AirflowDemandMax
            Else
                Return Me.GetFullOutputTorque()
            End If
        End Get
    End Property

    ''' <summary>
    ''' Converts through English base units, first from fromUnits to English and then from English
    ''' to toUnits. Example in CFM mode with a 2400 maximum: 50 percent becomes 1200 CFM, then 1200
    ''' * 1.699 = 2038.8 in metric. When both units are equal, the value is returned untouched.
    ''' </summary>
    Public Overloads Function ConvertDemand(ByVal value As Double, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType) As Double
        Dim _value As Double = 0.0

        Select Case toUnits
            Case fromUnits
                Return value
            Case Else
                _value = ConvertDemandToBaseUnits(CType(value, Single), fromUnits)
                _value = ConvertDemandFromBaseUnits(_value, toUnits)

                Return _value
        End Select
    End Function

    ''' <summary>
    ''' Percent is a share of DemandMax. Metric divides by AF_FACTOR_CUBIC_METER_PER_HOUR for
    ''' airflow and multiplies by AF_FACTOR_NEWTON_METERS for torque. Speed regulation has no metric
    ''' form and throws NotSupportedException, as does any other unit. The input arrives as Single,
    ''' so precision beyond about seven digits is lost first.
    ''' </summary>
    Private Function ConvertDemandToBaseUnits(ByVal value As Single, ByVal fromUnits As UnitsType) As Single
        Select Case fromUnits
            Case UnitsType.Percent
                Return value / 100 * DemandMax
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    Return value / AF_FACTOR_CUBIC_METER_PER_HOUR
                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    Return value * AF_FACTOR_NEWTON_METERS
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    ''' <summary>
    ''' Bit 3 of _nvMFlg1; when set, the motor turns off at 0% demand.
    ''' </summary>
    Public Overloads Property MotorOffAtZeroDC() As Boolean
        Get
            Return GetMotorOffAtZeroDC()
        End Get
        Set(value As Boolean)
            SetMotorOffAtZeroDC(value)
        End Set
    End Property

    ''' <summary>
    ''' Reverse scaling into the target unit. Metric uses fixed factors: times 1.699 for airflow and
    ''' divided by 11.801 for torque.
    ''' </summary>
    Private Function ConvertDemandFromBaseUnits(ByVal value As Double, ByVal toUnits As UnitsType) As Double
        Select Case toUnits
            Case UnitsType.Percent
                Return value / DemandMax * 100
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    Return value * 1.699F
                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    Return value / 11.801F
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function
#End Region

#End Region

#Region "PWM"
    ''' <summary>
    ''' A stored 0 means no maximum has been set and is replaced on read by the rating default, so
    ''' writing 0 reverts to that default.
    ''' </summary>
    Public Overloads Property AirflowDemandMax() As Short
        Get
            Dim _currentValue As Short = GetAirflowDemandMax()

            'Default maximum airflow value
            If _currentValue = 0 Then
                _currentValue = GetDefaultMaxAirflow()
            End If

            Return _currentValue
        End Get
        Set(ByVal value As Short)
            SetAirflowDemandMax(value)
        End Set
    End Property

#Region "Constant Speed Screen"

    ''' <summary>
    ''' Bit 4 (&amp;H10) of _nvFlg2_23; set means Non_Master.
    ''' </summary>
    Public Overloads Property LineG() As Line_Master_Mode
        Get
            Return GetLineMasterMode()
        End Get
        Set(ByVal value As Line_Master_Mode)
            SetLineMasterMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Bit 4 (&amp;H10) of _nvFlg1_23; set means Heat.
    ''' </summary>
    Public Overloads Property LineO() As Function_Mode
        Get
            Return GetLineFunctionMode()
        End Get
        Set(ByVal value As Function_Mode)
            SetLineFunctionMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Bit 6 (&amp;H40) of _nvFlg2_23.
    ''' </summary>
    Public Overloads Property ForcedEMMode() As Boolean
        Get
            Return GetForcedEMMode()
        End Get
        Set(ByVal value As Boolean)
            SetForcedEMMode(value)
        End Set
    End Property

#End Region

#Region "Variable Speed Screen"

    ''' <summary>
    ''' Bit 0 of _nvFlg4_23. It also decides whether MinTstatTap and MaxTstatTap return a label.
    ''' </summary>
    Public Overloads Property AltKMultipliers() As Boolean
        Get
            Return GetAltKMultipliers()
        End Get
        Set(ByVal value As Boolean)
            SetAltKMultipliers(value)
        End Set
    End Property

    ''' <summary>
    ''' Bit 3 of _nvFlg4_23.
    ''' </summary>
    Public Overloads Property VSpdSlewRateOn() As Boolean
        Get
            Return GetVSpdSlewRateOn()
        End Get
        Set(ByVal Value As Boolean)
            SetVSpdSlewRateOn(Value)
        End Set
    End Property

    ''' <summary>
    ''' Bit 0 of _nvFlg1_23.
    ''' </summary>
    Public Overloads Property VSpdInstantOff() As Boolean
        Get
            Return GetVSpdInstantOff()
        End Get
        Set(ByVal Value As Boolean)
            SetVSpdInstantOff(Value)
        End Set
    End Property

    ''' <summary>
    ''' Two bits in different bytes combine into three modes; GetVSpdAlternateW shows how.
    ''' </summary>
    Public Overloads Property VSpdAlternateW() As Alternate_W_Mode
        Get
            Return GetVSpdAlternateW()
        End Get
        Set(ByVal value As Alternate_W_Mode)
            SetVSpdAlternateW(value)
        End Set
    End Property

    ''' <summary>
    ''' Bit 1 of _nvFlg1_23.
    ''' </summary>
    Public Overloads Property HeatPumpAuxiliaryHeat() As Boolean
        Get
            Return GetAuxiliaryHeat()
        End Get
        Set(ByVal Value As Boolean)
            SetAuxiliaryHeat(Value)
        End Set
    End Property

#End Region

#Region "Special Functions Tab"

    ''' <summary>
    ''' Same bit and the same PWM update as the tap-indexed Rotation.
    ''' </summary>
    Public Overloads Property Rotation() As Rotation_Direction
        Get
            Return GetRotation()
        End Get
        Set(ByVal Value As Rotation_Direction)
            SetRotation(Value)
            'update PWM setting
            SetPWMRotation(Value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as one byte; a value outside 0 to 255 throws before anything is written.
    ''' </summary>
    Public Overloads Property NumPoles() As Short
        Get
            Return [Convert].ToInt16(Me.ByteValueAt("_nvPoles"))
        End Get
        Set(ByVal value As Short)
            If value < 0 Or value > 255 Then
                Throw New UserMemoryException("Number of Poles value out of range.")
            End If
            Me.ByteValueAt("_nvPoles") = CType(value, Byte)
        End Set
    End Property

    ''' <summary>
    ''' Stored as one byte with the same 0 to 255 check as NumPoles.
    ''' </summary>
    Public Overloads Property NumPulses() As Short
        Get
            Return [Convert].ToInt16(Me.ByteValueAt("_nvN_Pulses"))
        End Get
        Set(ByVal value As Short)
            If value < 0 Or value > 255 Then
                Throw New UserMemoryException("Number of Pulses value out of range.")
            End If
            Me.ByteValueAt("_nvN_Pulses") = CType(value, Byte)
        End Set
    End Property


#Region "Multiplier Regulation"

    ''' <summary>
    ''' Speed in RPM, held as a speed byte in _nvCutOff and converted with the current speed
    ''' exponent.
    ''' </summary>
    Public Overloads Property MultHiLimitSpeed(Optional truncate As Boolean = False) As Short
        Get
            Return Me.GetMultHiLimitSpeed()
        End Get
        Set(ByVal value As Short)
            Me.SetMultHiLimitSpeed(value, truncate)
        End Set
    End Property

    Public Overloads Property MultHiLimitRate() As Short
        Get
            Return Me.GetMultHiLimitRate()
        End Get
        Set(ByVal value As Short)
            Me.SetMultHiLimitRate(value)
        End Set
    End Property

    Public Overloads Property MultHiLimitOsc() As Boolean
        Get
            Return Me.GetMultHiLimitOsc()
        End Get
        Set(ByVal value As Boolean)
            Me.SetMultHiLimitOsc(value)
        End Set
    End Property

    Public Overloads Property MultAuxOutLoSpeed() As Short
        Get
            Return Me.GetMultAuxOutLoSpeed()
        End Get
        Set(ByVal value As Short)
            Me.SetMultAuxOutLoSpeed(value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as the _nvCfmScl byte through CalcMultAuxOutBlink, so its meaning shifts with
    ''' DemandConvFactor.
    ''' </summary>
    Public Overloads Property MultAuxOutBlink(Optional truncate As Boolean = False) As Double
        Get
            Return Me.GetMultAuxOutBlink()
        End Get
        Set(ByVal value As Double)
            Me.SetMultAuxOutBlink(value, truncate)
        End Set
    End Property

    ''' <summary>
    ''' Fan uses the 16-entry table in the high nibble of _nvKfan; all other factors are bytes in
    ''' units of 1/128.
    ''' </summary>
    Public Overloads Property MultK(ByVal factor As Multiplier_K_Factor, Optional truncate As Boolean = False) As Single
        Get
            Return Me.GetMultK(factor)
        End Get
        Set(ByVal value As Single)
            Me.SetMultK(factor, value, truncate)
        End Set
    End Property

    ''' <summary>
    ''' A four-bit zone code, with two zones sharing each byte.
    ''' </summary>
    Public Overloads Property MultKZone(ByVal zone As Multiplier_K_Zone) As Integer
        Get
            Return Me.GetMultKZone(zone)
        End Get
        Set(ByVal value As Integer)
            Me.SetMultKZone(zone, CType(value, Short))
        End Set
    End Property

#End Region

#End Region

#Region "CT91 VARS"

    ''' <summary>
    ''' A two-bit code (0 to 3). Three bytes each hold two factors, and each factor has a min slot
    ''' and a max slot.
    ''' </summary>
    Public Overloads Property AdjFactor(ByVal factor As Demand_Adjust_Factor, ByVal adjLevel As Demand_Level) As Byte
        Get
            Return Me.GetAdjFactor(factor, adjLevel)
        End Get
        Set(ByVal Value As Byte)
            Me.SetAdjFactor(factor, adjLevel, Value)
        End Set
    End Property

#End Region


#Region "Communicating Constant Airflow Regulation Mode"

    ''' <summary>
    ''' Gains stored as single bytes; a value outside 0 to 255 throws.
    ''' </summary>
    Public Overloads Property FeedbackConstant(ByVal Constant As FeedbackConstantLetter) As Short
        Get
            Return Me.GetFeedbackConstant(Constant)
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Or Value > 255 Then
                Throw New UserMemoryException("Demand value out of range.")
            Else
                Me.SetFeedbackConstant(Constant, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Emulate2P3 only switches the setter to Single arithmetic. The getter decodes the same bytes
    ''' either way.
    ''' </summary>
    Public Overloads Property DemandConstant_Airflow(ByVal Constant As ConstantLetter, Optional Emulate2P3 As Boolean = False) As Double
        Get
            Return Me.GetDemandConstant(Constant)
        End Get
        Set(ByVal Value As Double)
            Me.SetDemandConstant(Constant, Value, Emulate2P3)
        End Set
    End Property

    ''' <summary>
    ''' Each constant A0 to A6 is a half-precision value scaled by 2^15. The getter multiplies the
    ''' stored half by 32768, and the setter divides by 32768 and snaps to the half grid before
    ''' storing. Example: 700.3 becomes 0.0213715, which lies on a 2^-16 grid, so it reads back as
    ''' 700.5; values from 512 to 1024 land on half steps.
    ''' </summary>
    Public Overloads Property AirflowConstant_CCFM2(airflowConstant As ConstantLetter) As Double
        Get
            Select Case airflowConstant
                Case ConstantLetter.A0
                    Return CType(Me.HalfValueAt("_nvK0"), Double) * 2 ^ 15
                Case ConstantLetter.A1
                    Return CType(Me.HalfValueAt("_nvK1"), Double) * 2 ^ 15
                Case ConstantLetter.A2
                    Return CType(Me.HalfValueAt("_nvK2"), Double) * 2 ^ 15
                Case ConstantLetter.A3
                    Return CType(Me.HalfValueAt("_nvK3"), Double) * 2 ^ 15
                Case ConstantLetter.A4
                    Return CType(Me.HalfValueAt("_nvK4"), Double) * 2 ^ 15
                Case ConstantLetter.A5
                    Return CType(Me.HalfValueAt("_nvK5"), Double) * 2 ^ 15
                Case ConstantLetter.A6
                    Return CType(Me.HalfValueAt("_nvK6"), Double) * 2 ^ 15
                Case Else
                    ' Letters outside A0 to A6 throw ArgumentException, in the getter and in the
                    ' setter.
                    Throw New ArgumentException
            End Select
        End Get
        Set(Value As Double)
            Select Case airflowConstant
                Case ConstantLetter.A0
                    Me.HalfValueAt("_nvK0") = RoundToNearestHalf(Value * 2 ^ -15)
                Case ConstantLetter.A1
                    Me.HalfValueAt("_nvK1") = RoundToNearestHalf(Value * 2 ^ -15)
                Case ConstantLetter.A2
                    Me.HalfValueAt("_nvK2") = RoundToNearestHalf(Value * 2 ^ -15)
                Case ConstantLetter.A3
                    Me.HalfValueAt("_nvK3") = RoundToNearestHalf(Value * 2 ^ -15)
                Case ConstantLetter.A4
                    Me.HalfValueAt("_nvK4") = RoundToNearestHalf(Value * 2 ^ -15)
                Case ConstantLetter.A5
                    Me.HalfValueAt("_nvK5") = RoundToNearestHalf(Value * 2 ^ -15)
                Case ConstantLetter.A6
                    Me.HalfValueAt("_nvK6") = RoundToNearestHalf(Value * 2 ^ -15)
                Case Else
                    Throw New ArgumentException
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Snaps a value to the spacing a half-precision number has within its power-of-two band, one
    ''' band at a time, so each result already lies on the half grid before the cast. Math.Round
    ''' rounds ties to even here. Magnitudes below 2^-24 become 0.
    ''' </summary>
    Private Function RoundToNearestHalf(value As Double) As Half
        Dim ret As Half
        Dim _value As Double = Math.Abs(value) 'Pull absolute value for comparison

        ' Half rounds magnitudes of 65520 or more to infinity, so this check comes before every
        ' band and throws OverflowException instead.
        If _value >= 65520.0 Then
            Throw New OverflowException
        ElseIf _value >= 32768.0 Then
            'Round to nearest 32
            ret = CType(Math.Round(value / 32) * 32, Half)
        ElseIf _value >= 16384.0 Then
            'Round to nearest 16
            ret = CType(Math.Round(value / 16) * 16, Half)
        ElseIf _value >= 8192.0 Then
            'Round to nearest 8
            ret = CType(Math.Round(value / 8) * 8, Half)
        ElseIf _value >= 4096.0 Then
            'Round to nearest 4
            ret = CType(Math.Round(value / 4) * 4, Half)
        ElseIf _value >= 2048.0 Then
            'Round to nearest 2
            ret = CType(Math.Round(value / 2) * 2, Half)
        ElseIf _value >= 1024.0 Then
            'Round to nearest 1
            ret = CType(Math.Round(value), Half)
        ElseIf _value >= 512.0 Then
            'Round to nearest 0.5
            ret = CType(Math.Round(value * 2) / 2, Half)
        ElseIf _value >= 256.0 Then
            'Round to nearest 0.25
            ret = CType(Math.Round(value * 4) / 4, Half)
        ElseIf _value >= 128.0 Then
            'Round to nearest 0.125
            ret = CType(Math.Round(value * 8) / 8, Half)
        ElseIf _value >= 64.0 Then
            'Round to nearest 0.0625
            ret = CType(Math.Round(value * 16) / 16, Half)
        ElseIf _value >= 32.0 Then
            'Round to nearest 0.03125
            ret = CType(Math.Round(value * 32) / 32, Half)
        ElseIf _value >= 16.0 Then
            'Round to nearest 0.015625
            ret = CType(Math.Round(value * 64) / 64, Half)
        ElseIf _value >= 8.0 Then
            'Round to nearest 0.0078125
            ret = CType(Math.Round(value * 128) / 128, Half)
        ElseIf _value >= 4.0 Then
            'Round to nearest 0.00390625
            ret = CType(Math.Round(value * 256) / 256, Half)
        ElseIf _value >= 2.0 Then
            'Round to nearest 0.001953125
            ret = CType(Math.Round(value * 512) / 512, Half)
        ElseIf _value >= 1.0 Then
            'Round to nearest 0.0009765625
            ret = CType(Math.Round(value * 1024) / 1024, Half)
        ElseIf _value >= 2.0 ^ -1 Then
            'Round to nearest 0.00048828125 (2.0 ^ -11)
            ret = CType(Math.Round(value * 2.0 ^ 11) / 2.0 ^ 11, Half)
        ElseIf _value >= 2.0 ^ -2 Then
            'Round to nearest 0.000244140625 (2.0 ^ -12)
            ret = CType(Math.Round(value * 2.0 ^ 12) / 2.0 ^ 12, Half)
        ElseIf _value >= 2.0 ^ -3 Then
            'Round to nearest 0.0001220703125 (2.0 ^ -13)
            ret = CType(Math.Round(value * 2.0 ^ 13) / 2.0 ^ 13, Half)
        ElseIf _value >= 2.0 ^ -4 Then
            'Round to nearest  6.103515625x10^-5 (2.0 ^ -14)
            ret = CType(Math.Round(value * 2.0 ^ 14) / 2.0 ^ 14, Half)
        ElseIf _value >= 2.0 ^ -5 Then
            'Round to nearest  3.0517578125x10^-5 (2.0 ^ -15)
            ret = CType(Math.Round(value * 2.0 ^ 15) / 2.0 ^ 15, Half)
        ElseIf _value >= 2.0 ^ -6 Then
            'Round to nearest  1.52587890625x10^-5 (2.0 ^ -16)
            ret = CType(Math.Round(value * 2.0 ^ 16) / 2.0 ^ 16, Half)
        ElseIf _value >= 2.0 ^ -7 Then
            'Round to nearest  7.62939453125x10^-6 (2.0 ^ -17)
            ret = CType(Math.Round(value * 2.0 ^ 17) / 2.0 ^ 17, Half)
        ElseIf _value >= 2.0 ^ -8 Then
            'Round to nearest  3.814697265625x10^-6 (2.0 ^ -18)
            ret = CType(Math.Round(value * 2.0 ^ 18) / 2.0 ^ 18, Half)
        ElseIf _value >= 2.0 ^ -9 Then
            'Round to nearest  1.9073486328125x10^-6 (2.0 ^ -19)
            ret = CType(Math.Round(value * 2.0 ^ 19) / 2.0 ^ 19, Half)
        ElseIf _value >= 2.0 ^ -10 Then
            'Round to nearest  9.5367431640625x10^-7 (2.0 ^ -20)
            ret = CType(Math.Round(value * 2.0 ^ 20) / 2.0 ^ 20, Half)
        ElseIf _value >= 2.0 ^ -11 Then
            'Round to nearest  4.76837158203125x10^-7 (2.0 ^ -21)
            ret = CType(Math.Round(value * 2.0 ^ 21) / 2.0 ^ 21, Half)
        ElseIf _value >= 2.0 ^ -12 Then
            'Round to nearest  2.384185791015625x10^-7 (2.0 ^ -22)
            ret = CType(Math.Round(value * 2.0 ^ Ks) / 2.0 ^ Ks, Half)
        ElseIf _value >= 2.0 ^ -13 Then
            'Round to nearest  1.1920928955078125x10^-7 (2.0 ^ -23)
            ret = CType(Math.Round(value * 2.0 ^ 23) / 2.0 ^ 23, Half)
        ElseIf _value >= 2.0 ^ -24 Then
            'Round to nearest  5.9604644775390625x10^-8 (2.0 ^ -24)
            ret = CType(Math.Round(value * 2.0 ^ 24) / 2.0 ^ 24, Half)
        Else
            'Return 0 for any value that exists but is too small for the half to represent
            ret = 0
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Joins two bytes little-endian: byteArray(0) is the low byte and byteArray(1) the high byte.
    ''' An array shorter than two throws.
    ''' </summary>
    Private Function ByteArrayToWord(byteArray As Byte()) As UInt16
        Return (CType(byteArray(1), UInt16) << 8) Or byteArray(0)
    End Function

    ''' <summary>
    ''' Packs a constant into a 16-bit word. The value is scaled by 8 and doubled repeatedly while
    ''' it stays within Int16; the upper 13 bits keep the last in-range value and the low three bits
    ''' keep the loop counter. Zero maps straight to 0, and a scaled value outside Int16 throws
    ''' OverflowException.
    ''' </summary>
    Private Function ConvertConstantToMapValue(value As Double) As UInt16
        Dim _temp As Short
        Dim _value As Double = value * (2 ^ 3) 'Adjust for the fact that internally, it's 11 significant bits for W0-W2 with the ability to store up to 4096
        Dim _remainder As Byte = 0

        If value = 0.0 Then
            Return 0
        End If

        If _value > Int16.MaxValue OrElse value < Int16.MinValue Then
            'Cannot overflow
            Throw New System.OverflowException("Airflow constant out of range: " & value)
        End If

        For _remainder = 0 To 6
            'Round if we try an operation that will cause overflow
            _value = _value * 2
            If _value > Int16.MaxValue OrElse _value < Int16.MinValue Then
                Exit For
            End If

            _temp = CType(_value, Int16)
        Next

        'Confirm that the offset value has exactly 1 bit available
        Dim result As UInt16 = (_temp And &HFFF8) Or _remainder
        ConvertMapValueToConstant(result)
        Return result
    End Function

    ''' <summary>
    ''' Reads the low three bits as an exponent, then divides the signed word by 8 and by 2 to that
    ''' exponent.
    ''' </summary>
    Private Function ConvertMapValueToConstant(value As UInt16) As Double
        Dim _exponent As Byte = CByte(value And CUShort(7))
        Dim _temp As Short = BitConverter.ToInt16(BitConverter.GetBytes(value), 0) / (2 ^ 3)

        Return _temp / (2 ^ _exponent)
    End Function

    ''' <summary>
    ''' Indexes a four-slot array by the letter's numeric value minus one, so a letter whose value
    ''' falls outside 1 to 4 throws IndexOutOfRangeException.
    ''' </summary>
    Public Overloads Property OriginalAirflowConstant(constant As ConstantLetter) As Double
        Get
            Return _origAFConstants(constant - 1)
        End Get
        Set(value As Double)
            _origAFConstants(constant - 1) = value
        End Set
    End Property
#End Region

#Region "PWM APPLICATION"

#Region "GLOBAL SCREEN"

#End Region

#Region "CONSTANT SPEED SCREEN"

#End Region

#Region "VARIABLE SPEED FIELDS"

#End Region

#End Region

#End Region


#Region "PWM APPLICATION"

    ''' <summary>
    ''' PWM needs _nvFlg1 bit 0 set and bit 1 clear, with both _nvFlg3_23 mode bits (&amp;HC) clear.
    ''' OpMode tests Autoswitch before PWM.
    ''' </summary>
    Protected Overrides Property PWM_Mode() As Boolean
        Get
            'If the Constant Speed, Variable Speed and Autoswitch bits are clear, and the PWM and Tstat flgs are set
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H1) AndAlso _
               Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H2) AndAlso _
               Me.ByteValueAt("_nvFlg3_23") = (Me.ByteValueAt("_nvFlg3_23") And Not &HC) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            ' Enabling clears every mode bit in both bytes, sets bit 0 of _nvFlg1 and also sets
            ' bit 2 of _nvFlg2. Disabling clears only bit 0, so that _nvFlg2 bit stays set.
            If value Then
                'set the three bits that represent mode select
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H7

                'set the two bits that represent mode selectNvFlg3And2
                ByteValueAt("_nvFlg3_23") = ByteValueAt("_nvFlg3_23") And Not &HC

                'Set the Mode Selector Bit
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or &H1

                'Set the DSI input
                ByteValueAt("_nvFlg2") = ByteValueAt("_nvFlg2") Or &H4
            Else
                'Unset the Mode Selector Bit
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Autoswitch shares _nvFlg1 bit 1 with Discrete and differs only in requiring both _nvFlg3_23
    ''' mode bits to be clear.
    ''' </summary>
    Protected Overrides Property Autoswitch_Mode() As Boolean
        Get
            'If the Constant Speed, PWM and Variable Speed bits are clear, and the Tstat flg is set
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2) AndAlso _
               Me.ByteValueAt("_nvFlg3_23") = (Me.ByteValueAt("_nvFlg3_23") And Not &HC) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            ' Enabling clears every mode bit in both bytes and then sets only &H2; disabling
            ' clears &H2 alone.
            If value Then
                'set the three bits that represent mode select
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H7

                'set the two bits that represent mode select
                ByteValueAt("_nvFlg3_23") = ByteValueAt("_nvFlg3_23") And Not &HC

                'Set the Mode Selector Bit
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or &H2
            Else
                'Unset the Mode Selector Bit
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And Not &H2
            End If
        End Set
    End Property

#Region "GLOBAL SCREEN"

    ''' <summary>
    ''' Minimum airflow = AirflowDemandMax * DemandFloor / 32, converted from the given units into
    ''' DemandUnits. Example: a 2400 maximum with floor 8 gives 2400 * 8 / 32 = 600.
    ''' </summary>
    Public Overloads ReadOnly Property MinAirFlowValue(units As UnitsType) As Short
        Get
            Return CType(ConvertDemand(Me.AirflowDemandMax * (Me.DemandFloor / 32.0), units, Me.DemandUnits), Short)
        End Get
    End Property

#Region "SPEED MODE SCREEN"

#End Region

#End Region

#Region "DEMAND SCREEN"

#Region "PWM DRIVE"

    ''' <summary>
    ''' The PWM demand curve counts as inverted when the byte at maximum duty is below the byte at
    ''' minimum duty. MinDemand, MaxDemand, MaxDutyCycle and the percent points all swap on this.
    ''' </summary>
    Public ReadOnly Property isInverted() As Boolean
        Get
            Return Me.PWMDemand(PWMDemandLevel.Max) < Me.PWMDemand(PWMDemandLevel.Min)
        End Get
    End Property

    ''' <summary>
    ''' Turns the stored PWM demand byte into English units with ProperDemand, cuts it to Short,
    ''' then converts it to DemandUnits. Fractions are lost at both narrowings.
    ''' </summary>
    Public Overloads ReadOnly Property DemandInDisplay(ByVal level As PWMDemandLevel) As Short
        Get
            Dim _tempValue As Short = CType(ProperDemand(Me.PWMDemand(level)), Short)

            Return CType(ConvertDemand(_tempValue, UnitsType.English, Me.DemandUnits), Single)
        End Get
    End Property

    ''' <summary>
    ''' Always the end whose stored byte is lower, whichever PWM level holds it.
    ''' </summary>
    Public ReadOnly Property MinDemand() As Short
        Get
            If isInverted Then
                Return DemandInDisplay(PWMDemandLevel.Max)
            End If
            Return DemandInDisplay(PWMDemandLevel.Min)
        End Get
    End Property

    ''' <summary>
    ''' Always the end whose stored byte is higher.
    ''' </summary>
    Public ReadOnly Property MaxDemand() As Short
        Get
            If isInverted Then
                Return DemandInDisplay(PWMDemandLevel.Min)
            End If
            Return DemandInDisplay(PWMDemandLevel.Max)
        End Get
    End Property

    ''' <summary>
    ''' With interpolation on, the value is pinned to MinDemand. Otherwise Interpolate receives the
    ''' turn-off percentage with MinDemand, MaxDutyCycle with MaxDemand, and the turn-on percentage,
    ''' and its result is cut to Short.
    ''' </summary>
    Public ReadOnly Property OnDemand() As Short
        Get
            If OnDemandInterpolation() Then
                'User is not going to be allowed to view it in this state
                Return MinDemand
            End If

            Return CType(Interpolate(TurnOffPointAsPercent, MinDemand, MaxDutyCycle, MaxDemand, TurnOnPointAsPercent), Short)
        End Get
    End Property

    ''' <summary>
    ''' Returned as text: 0 when inverted and 100 otherwise, which become "0" or "100" on return.
    ''' </summary>
    Public ReadOnly Property MaxDutyCycle() As String
        Get
            If isInverted Then
                Return 0
            End If
            Return 100
        End Get
    End Property

    ''' <summary>
    ''' PWMTurnOnPoint on a 0 to 255 scale, expressed as a percent and mirrored when inverted.
    ''' Example: 64 gives 25.1 percent, or 74.9 when inverted.
    ''' </summary>
    Public ReadOnly Property TurnOnPointAsPercent() As Double
        Get
            If isInverted Then
                Return 100 - (PWMTurnOnPoint / 255) * 100
            End If

            Return (PWMTurnOnPoint / 255) * 100
        End Get
    End Property

    ''' <summary>
    ''' Same scaling and mirroring for the turn-off point.
    ''' </summary>
    Public ReadOnly Property TurnOffPointAsPercent() As Double
        Get
            If isInverted Then
                Return 100 - (PWMTurnOffPoint / 255) * 100
            End If

            Return (PWMTurnOffPoint / 255) * 100
        End Get
    End Property

    ''' <summary>
    ''' Metric torque keeps two decimals; every other case is rounded to a whole number and returned
    ''' as text.
    ''' </summary>
    Public ReadOnly Property DisplayOnDemand() As String
        Get
            If Me.DemandUnits = UnitsType.Metric AndAlso Me.RegMode = RegulationMode.TORQUE Then
                Return FormatNumber(Me.OnDemand, 2)
            Else
                Return Math.Round(CDec(Me.OnDemand))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Text such as "&lt;12.55" for turn-off byte 32 (32 / 255 * 100 = 12.549). Exactly 0 shows
    ''' "=0". When inverted, the sign flips to "&gt;" and exactly 100 shows "=100".
    ''' </summary>
    Public ReadOnly Property OffDutyCycle() As String
        Get
            Dim _value As Double = Me.TurnOffPointAsPercent

            If Me.isInverted() Then
                Select Case _value
                    Case 100
                        Return "=100"
                    Case Else
                        Return ">"c & Format(_value, "0.00")
                End Select
            Else
                Select Case _value
                    Case 0
                        Return "=0"
                    Case Else
                        Return "<"c & Format(_value, "0.00")
                End Select
            End If
        End Get
    End Property
#End Region

#End Region

#End Region

#Region "Output Type"
    ''' <summary>
    ''' This will read the current configuration of the output mode and will return
    ''' a clean output mode value.
    ''' </summary>
    ''' <returns>Output mode</returns>
    Private Function GetOutputMode() As Output_Mode
        ' The low three bits of _nvFlg3 carry the output code: 0 off, 2 blink, 3 tach, 4 under
        ' speed, 6 over and under speed, 7 over speed. Bit 1 of _nvFlg2 refines code 2, and codes
        ' 1 and 5 throw.
        Select Case ByteValueAt("_nvFlg3") And &H7
            Case 0 : Return Output_Mode.Output_OFF
            Case 2
                If (ByteValueAt("_nvFlg2") And &H2) = &H2 Then
                    Return Output_Mode.Output_Blink_Special
                Else
                    Return Output_Mode.Output_Blink
                End If
            Case 3 : Return Output_Mode.Output_Tach
            Case 4 : Return Output_Mode.Output_Limit_Under_Speed
            Case 6 : Return Output_Mode.Output_Limit_Over_Under_Speed
            Case 7 : Return Output_Mode.Output_Limit_Over_Speed
            Case Else
                Throw New InvalidEnumArgumentException 'If you don't need this then the output is most likely PWM.
        End Select
    End Function

    ''' <summary>
    ''' This will set the output type based on the enumerated values
    ''' </summary>
    ''' <param name="mode">Output Type</param>
    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        'Clear the output mode in the _nvFlg3 byte
        ByteValueAt("_nvFlg3") = (ByteValueAt("_nvFlg3") And Not CByte(&HF))
        ' The clear above removes four bits (&HF) though only three are read, so bit 3 of _nvFlg3
        ' is reset by every call. Output_OFF and modes without a case leave the code at 0. Only
        ' the two blink cases touch _nvFlg2.
        Select Case mode
            Case Output_Mode.Output_Blink
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H2
                ByteValueAt("_nvFlg2") = ByteValueAt("_nvFlg2") And Not &H2
            Case Output_Mode.Output_Blink_Special
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H2
                ByteValueAt("_nvFlg2") = ByteValueAt("_nvFlg2") Or &H2
            Case Output_Mode.Output_Tach
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H3
            Case Output_Mode.Output_Limit_Under_Speed
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H4
            Case Output_Mode.Output_Limit_Over_Under_Speed
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H6
            Case Output_Mode.Output_Limit_Over_Speed
                ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H7
        End Select
    End Sub

#End Region

#Region "Clockwise/Counterclockwise"

    Private Function GetRotation() As Rotation_Direction
        If ((ByteValueAt("_nvFlg4_23") And &H40) <> 0) Then 'clockwise is being captured as counter clockwise
            Return Rotation_Direction.CW
        End If

        Return Rotation_Direction.CCW
    End Function

    ''' <summary>
    ''' CW sets bit 6 of _nvFlg4_23 and CCW clears it; any other direction leaves the bit as it was.
    ''' </summary>
    Private Sub SetRotation(ByVal direction As Rotation_Direction)
        Select Case direction
            Case Rotation_Direction.CW
                'set bit 6 (clockwise)
                ByteValueAt("_nvFlg4_23") = ByteValueAt("_nvFlg4_23") Or &H40
            Case Rotation_Direction.CCW
                'reset bit 6 (counterclockwise)
                ByteValueAt("_nvFlg4_23") = ByteValueAt("_nvFlg4_23") And &HBF
        End Select
    End Sub

#End Region

#Region "DEMAND"

    ''' <summary>
    ''' These factors define SpeedInByte and SpeedInRPM: scale 1, speed factor 22, and a shift equal
    ''' to minus the speed exponent.
    ''' </summary>
    Public ReadOnly Property DemandScaleFactor() As Short
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Negative of DemandSpeedExponent, so a larger exponent means more RPM per byte. Example:
    ''' exponent 9 gives 512 / 22 = 23.3 RPM per count.
    ''' </summary>
    Public ReadOnly Property DemandShiftFactor() As Short
        Get
            Return -DemandSpeedExponent
        End Get
    End Property

    Public ReadOnly Property DemandSpeedFactor() As Short
        Get
            Return 22
        End Get
    End Property

    Public ReadOnly Property DemandSpeedExponent() As Short
        Get
            Return Me.GetDemandSpeedExponent()
        End Get
    End Property


    ''' <summary>
    ''' Builds the tag from a mode prefix and a tap digit. Example: Cool on TB gives "_nvCool1". Any
    ''' other mode or tap throws InvalidDataException.
    ''' </summary>
    Private Shared Function LookupDemandTag(tapNo As Tap, mode As Demand_Mode) As String
        Dim tagName As String

        Select Case mode
            Case Demand_Mode.Min_AltK2SpdLo
                tagName = "_nvVspmin"
            Case Demand_Mode.Max_AltKEm
                tagName = "_nvVspmax"
            Case Demand_Mode.Cool
                tagName = "_nvCool"
            Case Demand_Mode.Heat_Pump
                tagName = "_nvHP"
            Case Demand_Mode.Back_Up
                tagName = "_nvBack"
            Case Else
                Throw New InvalidDataException("Invalid demand mode")
        End Select

        Select Case tapNo
            Case Tap.TA
                tagName &= "0"
            Case Tap.TB
                tagName &= "1"
            Case Tap.TC
                tagName &= "2"
            Case Tap.TD
                tagName &= "3"
            Case Else
                Throw New InvalidDataException("Invalid tap number")
        End Select

        Return tagName
    End Function

    Private Function GetDemand(tapNo As Tap, mode As Demand_Mode) As Short
        Return ByteValueAt(LookupDemandTag(tapNo, mode))
    End Function

    ''' <summary>
    ''' Narrows to Byte; the indexer has already checked 0 to 255.
    ''' </summary>
    Private Sub SetDemand(tapNo As Tap, mode As Demand_Mode, value As Short)
        ByteValueAt(LookupDemandTag(tapNo, mode)) = CType(value, Byte)
    End Sub

    Private Function GetDemandFloor() As Int32
        Return ByteValueAt("_nvKfan") And &HF
    End Function

    ''' <summary>
    ''' Keeps the K fan index in the high nibble before OR-ing the floor in.
    ''' </summary>
    Private Sub SetDemandFloor(ByVal value As Int32)
        ByteValueAt("_nvKfan") = ByteValueAt("_nvKfan") And &HF0
        ByteValueAt("_nvKfan") = ByteValueAt("_nvKfan") Or value
    End Sub

    Private Function GetAirflowDemandMax() As Short  'Get the value of full output CFM scale in voltage units
        Return CType(WordValueAt("_nvMaxCFM"), Short)
    End Function
    ''' <summary>
    ''' Order matters here. The blink value is read under the old maximum, the new maximum is
    ''' written, and _nvCfmScl is recomputed under the new DemandConvFactor, so the blink setting
    ''' keeps its engineering value. Example: blink 100 at 2400 is stored as 241; at 3000 it needs
    ''' 301.2, which fails Convert.ToByte and stores 255. Reading MultAuxOutBlink first can also
    ''' turn a stored 0 into 1.
    ''' </summary>
    Private Sub SetAirflowDemandMax(ByVal value As Short)  'Set the value of full output CFM scale in voltage units
        Dim _multAuxOutBlink As Single = CType(Me.MultAuxOutBlink(False), Single)
        WordValueAt("_nvMaxCFM") = value

        Try
            'Set the value used to scale CFM Airflow
            ByteValueAt("_nvCfmScl") = System.Convert.ToByte(CalcMultAuxOutBlink(CType(_multAuxOutBlink, Short)))
        Catch ex As Exception
            ByteValueAt("_nvCfmScl") = &HFF
        End Try
    End Sub

    Private Function GetDemandFloorInByte() As Short
        Return CType(ByteValueAt("_nvKfan") And &HF, Short)
    End Function

    ''' <summary>
    ''' Same nibble as DemandFloor, but masked to four bits on write.
    ''' </summary>
    Private Sub SetDemandFloorInByte(ByVal value As Short)
        ByteValueAt("_nvKfan") = ByteValueAt("_nvKfan") And &HF0
        ByteValueAt("_nvKfan") = ByteValueAt("_nvKfan") Or (value And &HF)
    End Sub

#Region "FEEDBACK CONSTANT"

    Private Shared Function LookupFeedbackConstantTag(constant As FeedbackConstantLetter) As String
        Dim tag As String

        Select Case constant
            Case FeedbackConstantLetter.Kp
                tag = "_nvFbkKp"
            Case FeedbackConstantLetter.Kd
                tag = "_nvFbkKd"
            Case FeedbackConstantLetter.Ki
                tag = "_nvFbkKi"
            Case Else
                Throw New InvalidDataException("Invalid feedback constant letter value")
        End Select

        Return tag
    End Function

    Private Function GetFeedbackConstant(Constant As FeedbackConstantLetter) As Short
        Return [Convert].ToInt16(ByteValueAt(LookupFeedbackConstantTag(Constant)))
    End Function

    Private Sub SetFeedbackConstant(Constant As FeedbackConstantLetter, value As Short)
        ByteValueAt(LookupFeedbackConstantTag(Constant)) = CType(value, Byte)
    End Sub
#End Region

#Region "DEMAND CONSTANT"

    ''' <summary>
    ''' Only A1 to A4 have tags; any other letter throws InvalidDataException.
    ''' </summary>
    Private Shared Function LookupDemandConstantTag(constant As ConstantLetter) As String
        Dim tag As String

        Select Case constant
            Case ConstantLetter.A1
                tag = "_nvA1"
            Case ConstantLetter.A2
                tag = "_nvA2"
            Case ConstantLetter.A3
                tag = "_nvA3"
            Case ConstantLetter.A4
                tag = "_nvA4"
            Case Else
                Throw New InvalidDataException("Invalid demand constant letter value")
        End Select

        Return tag
    End Function

    ''' <summary>
    ''' Each letter has its own encoding: A1 = byte / 255 + 1 (1 to 2), A2 = byte / 255 (0 to 1), A4
    ''' = byte * 2 / 255 (0 to 2). A3 is a 16-bit word w whose exponent is w / 4096 (high byte / 16
    ''' plus low byte / 4096), and the value is 1 / 2^(2 * exponent).
    ''' </summary>
    Private Function GetDemandConstant(constant As ConstantLetter) As Double
        Select Case constant
            Case ConstantLetter.A1
                Return (ByteValueAt(LookupDemandConstantTag(constant)) / 255) + 1
            Case ConstantLetter.A2
                Return ByteValueAt(LookupDemandConstantTag(constant)) / 255
            Case ConstantLetter.A3
                Dim value As Integer = WordValueAt(LookupDemandConstantTag(constant))

                Dim _temp As Short = value And &HFF
                Dim exponent As Double = CType((value And &HFF00) >> 8, Short) / 16 + _temp / 4096

                ' exp(x * 2 * ln 2) equals 2^(2x). Example: word 20410 gives exponent 4.98291 and
                ' 2^9.96582 = 1000.01, so A3 reads about 0.001.
                Dim reciprocal As Double = Math.Exp((exponent) * 2 * Math.Log(2))
                If reciprocal = 0 Then
                    Return 1
                Else
                    Return 1.0 / reciprocal
                End If
            Case ConstantLetter.A4
                Return (ByteValueAt(LookupDemandConstantTag(constant))) * 2 / 255
            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' Clamps each letter to its range and writes the inverse of GetDemandConstant. Emulate2P3 only
    ''' decides whether the arithmetic runs in Single or Double. Letters other than A1 to A4 fall
    ''' through both Select blocks and write nothing.
    ''' </summary>
    Private Sub SetDemandConstant(constant As ConstantLetter, value As Double, Optional Emulate2P3 As Boolean = False)
        If Emulate2P3 Then
            Dim _value As Single = CSng(value)

            Select Case constant
                Case ConstantLetter.A1
                    'Range limit
                    If _value > 2 Then
                        _value = 2
                    ElseIf _value < 1 Then
                        _value = 1
                    End If

                    ' Example: 1.5 gives 127.5, which CType rounds to even as 128; that reads back
                    ' as 128 / 255 + 1 = 1.502.
                    Dim _temp As Short = CType((_value - 1) * 255, Short)
                    ByteValueAt(LookupDemandConstantTag(constant)) = CType(_temp And &HFF, Byte)
                Case ConstantLetter.A2
                    'Range limit
                    If _value > 1 Then
                        _value = 1
                    ElseIf _value < 0 Then
                        _value = 0
                    End If

                    Dim _temp As Short = CType(_value * 255, Short)
                    ByteValueAt(LookupDemandConstantTag(constant)) = CType(_temp And &HFF, Byte)
                Case ConstantLetter.A3
                    'Range limit
                    If _value > 0.001F Then
                        _value = 0.001F
                    ElseIf _value < 2.34E-10F Then
                        _value = 2.34E-10F
                    End If

                    ' Stores log2(1 / value) / 2 in units of 1/4096. The clamps keep the word
                    ' within 16 bits: 0.001 gives about 20410, and 2.34E-10 gives about 65522,
                    ' just under 65535.
                    Dim _temp2 As Integer = CType(Math.Log(1 / _value) / Math.Log(2) / 2 * (2 ^ 12), Integer)

                    WordValueAt(LookupDemandConstantTag(constant)) = CType(_temp2 And &HFFFF, Integer)
                Case ConstantLetter.A4
                    'Range limit
                    If _value > 2 Then
                        _value = 2
                    ElseIf _value < 0 Then
                        _value = 0
                    End If

                    Dim _temp As Short = CType(_value * 255 / 2, Short)
                    ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = CType(_temp And &HFF, Byte)
            End Select
        Else
            Select Case constant
                Case ConstantLetter.A1
                    'Range Limit
                    If value > 2 Then
                        value = 2
                    ElseIf value < 1 Then
                        value = 1
                    End If

                    Dim _temp As Short = CType((value - 1) * 255, Short)
                    ByteValueAt(LookupDemandConstantTag(constant)) = CType(_temp And &HFF, Byte)
                Case ConstantLetter.A2
                    'Range Limit
                    If value > 1 Then
                        value = 1
                    ElseIf value < 0 Then
                        value = 0
                    End If

                    Dim _temp As Short = CType(value * 255, Short)
                    ByteValueAt(LookupDemandConstantTag(constant)) = CType(_temp And &HFF, Byte)
                Case ConstantLetter.A3
                    'Range Limit
                    If value > 0.001 Then
                        value = 0.001
                    ElseIf value < 2.34E-10 Then
                        value = 2.34E-10
                    End If

                    ' Double-precision twin of the Single path, with the same range and word
                    ' layout.
                    Dim _temp As Integer = CType(Math.Log(1 / value) / Math.Log(2) / 2 * (2 ^ 12), Integer)
                    WordValueAt(LookupDemandConstantTag(constant)) = CType(_temp And &HFFFF, Integer)
                Case ConstantLetter.A4
                    'Range Limit
                    If value > 2 Then
                        value = 2
                    ElseIf value < 0 Then
                        value = 0
                    End If

                    ' 255D makes the product Decimal before the division, and CType rounds the
                    ' result to even, so 1.0 gives 127.5 and stores 128.
                    Dim _temp As Short = CType(value * 255D / 2, Short)
                    ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = CType(_temp And &HFF, Byte)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The result is the exponent behind DemandShiftFactor, so it changes every speed byte
    ''' conversion. A 1/3 Special rating without an override uses 9; every other case reads
    ''' _nvSpdExp.
    ''' </summary>
    Private Function GetDemandSpeedExponent() As Short
        If (Horsepower = HP.OneThirdSpecial AndAlso Not Override("_nvSpdExp") = True) Then
            Return Convert.ToInt16(9) 'Overrides ByteValueAt(_nvSpdExp) = 0 If HP = 1/3 Special. NvSpdExp will have to be 9 or the speed will be 0
        End If
        Return Convert.ToInt16(Me.ByteValueAt("_nvSpdExp"))
    End Function

#End Region

#End Region

#Region "PROFILES"

#Region "DEMAND"
    ''' <summary>
    ''' Maps profile A to F and a run to one byte: A to D use numbered delay tags, and E and F use
    ''' their own tags. The tag stays Nothing only for a run or profile without a case, which throws
    ''' InvalidDataException. The demand and time accessors share this lookup because they are two
    ''' nibbles of the same byte.
    ''' </summary>
    Private Shared Function LookupProfileDemandTag(profileType As Profile.Profile_Type, run As Profile.Profile_Run) As String
        Dim tag As String = Nothing

        Select Case profileType
            Case Profile.Profile_Type.A
                Select Case run
                    Case Profile.Profile_Run.PreRun
                        tag = "_nvPrDel0"
                    Case Profile.Profile_Run.ShortRun
                        tag = "_nvPSrDel0"
                    Case Profile.Profile_Run.OffDelay
                        tag = "_nvOfDel0"
                End Select
            Case Profile.Profile_Type.B
                Select Case run
                    Case Profile.Profile_Run.PreRun
                        tag = "_nvPrDel1"
                    Case Profile.Profile_Run.ShortRun
                        tag = "_nvPSrDel1"
                    Case Profile.Profile_Run.OffDelay
                        tag = "_nvOfDel1"
                End Select
            Case Profile.Profile_Type.C
                Select Case run
                    Case Profile.Profile_Run.PreRun
                        tag = "_nvPrDel2"
                    Case Profile.Profile_Run.ShortRun
                        tag = "_nvPSrDel2"
                    Case Profile.Profile_Run.OffDelay
                        tag = "_nvOfDel2"
                End Select
            Case Profile.Profile_Type.D
                Select Case run
                    Case Profile.Profile_Run.PreRun
                        tag = "_nvPrDel3"
                    Case Profile.Profile_Run.ShortRun
                        tag = "_nvPSrDel3"
                    Case Profile.Profile_Run.OffDelay
                        tag = "_nvOfDel3"
                End Select
            Case Profile.Profile_Type.E
                Select Case run
                    Case Profile.Profile_Run.PreRun
                        tag = "_nvHtPR"
                    Case Profile.Profile_Run.ShortRun
                        tag = "_nvHtSR"
                    Case Profile.Profile_Run.OffDelay
                        tag = "_nvHtOF"
                End Select
            Case Profile.Profile_Type.F
                Select Case run
                    Case Profile.Profile_Run.PreRun
                        tag = "_nvEMPR"
                    Case Profile.Profile_Run.ShortRun
                        tag = "_nvEMSR"
                    Case Profile.Profile_Run.OffDelay
                        tag = "_nvEMOF"
                End Select
        End Select

        If tag Is Nothing Then
            Throw New InvalidDataException("Invalid combination of Tap and Run values")
        End If

        Return tag
    End Function

    ''' <summary>
    ''' Shifts the high nibble down. Example: byte &amp;H53 reads demand 5, while its low nibble is
    ''' time 3.
    ''' </summary>
    Private Function GetProfileDemand(profileType As Profile.Profile_Type, run As Profile.Profile_Run) As Short
        Return CType((Me.ByteValueAt(LookupProfileDemandTag(profileType, run)) And &HF0) >> 4, Short)
    End Function

    ''' <summary>
    ''' Keeps the time nibble and writes the low four bits of demand into the high nibble, so 18 is
    ''' stored as 2.
    ''' </summary>
    Private Sub SetProfileDemand(profileType As Profile.Profile_Type, run As Profile.Profile_Run, demand As Short)
        Dim tag As String = LookupProfileDemandTag(profileType, run)
        Me.ByteValueAt(tag) = CType((Me.ByteValueAt(tag) And &HF) Or ((demand << 4) And &HF0), Byte)
    End Sub
#End Region


#Region "TIME"

    Private Function GetProfileTime(profileType As Profile.Profile_Type, run As Profile.Profile_Run) As Short
        Return CType(Me.ByteValueAt(LookupProfileDemandTag(profileType, run)) And &HF, Short)
    End Function

    ''' <summary>
    ''' Keeps the demand nibble and masks time to 0 to 15.
    ''' </summary>
    Private Sub SetProfileTime(profileType As Profile.Profile_Type, run As Profile.Profile_Run, time As Short)
        Dim tag As String = LookupProfileDemandTag(profileType, run)
        Me.ByteValueAt(tag) = CType((Me.ByteValueAt(tag) And &HF0) Or (time And &HF), Byte)
    End Sub
#End Region

#Region "HEAT PUMP RUN MODE"

    ''' <summary>
    ''' Bits 3, 2 and 1 of _nvFlg2_23 belong to PreRun, ShortRun and OffDelay, and a set bit means
    ''' Skip. A run without a case leaves the whole byte to test, so any set bit then reads as Skip.
    ''' </summary>
    Private Function GetProfileHeatPumpRunMode(run As Profile.Profile_Run) As Profile.Profile_Heat_Pump_Run_Mode
        Dim runModeBits As Byte = Me.ByteValueAt("_nvFlg2_23")

        Select Case run
            Case Profile.Profile_Run.PreRun
                runModeBits = runModeBits And &H8
            Case Profile.Profile_Run.ShortRun
                runModeBits = runModeBits And &H4
            Case Profile.Profile_Run.OffDelay
                runModeBits = runModeBits And &H2
        End Select

        If runModeBits <> 0 Then
            Return Profile.Profile_Heat_Pump_Run_Mode.Skip
        Else
            Return Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool
        End If
    End Function

    ''' <summary>
    ''' Each run has one bit; a run without a case changes nothing. _nvFlg2_23 also holds AltW (bit
    ''' 0), master mode (bit 4), field select (bit 5), forced EM (bit 6) and the Off slew rate (bit
    ''' 7), so each write here touches a single bit.
    ''' </summary>
    Private Sub SetProfileHeatPumpRunMode(run As Profile.Profile_Run, value As Profile.Profile_Heat_Pump_Run_Mode)
        Select Case run
            Case Profile.Profile_Run.PreRun
                If value = Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool Then
                    Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") And &HF7
                Else
                    Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") Or &H8
                End If
            Case Profile.Profile_Run.ShortRun
                If value = Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool Then
                    Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") And &HFB
                Else
                    Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") Or &H4
                End If
            Case Profile.Profile_Run.OffDelay
                If value = Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool Then
                    Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") And &HFD
                Else
                    Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") Or &H2
                End If
        End Select
    End Sub
#End Region

#Region "PROFILE SELECT"


    ''' <summary>
    ''' Bit 1 of _nvFlg4_23: set reads Cool and clear reads Heat.
    ''' </summary>
    Private Function GetProfileSelectFieldMode() As Function_Mode
        If (Me.ByteValueAt("_nvFlg4_23") And &H2) <> 0 Then
            Return Function_Mode.Cool
        Else
            Return Function_Mode.Heat
        End If
    End Function

    ''' <summary>
    ''' Any other value leaves the bit unchanged.
    ''' </summary>
    Private Sub SetProfileSelectFieldMode(ByVal value As Function_Mode)
        Select Case value
            Case Function_Mode.Heat
                'reset bit 1
                Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") And &HFD
            Case Function_Mode.Cool
                'set bit 1
                Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") Or &H2
        End Select
    End Sub

    Private Function GetFieldSelectTaps() As Field_Select_Tap
        If (Me.ByteValueAt("_nvFlg2_23") And &H20) <> 0 Then
            Return Field_Select_Tap.ICM1
        Else
            Return Field_Select_Tap.ICM2
        End If
    End Function

    ''' <summary>
    ''' Any other value leaves bit 5 unchanged.
    ''' </summary>
    Private Sub SetFieldSelectTaps(ByVal tap As Field_Select_Tap)
        Select Case tap
            Case Field_Select_Tap.ICM2
                'reset bit 5
                Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") And &HDF
            Case Field_Select_Tap.ICM1
                'set bit 5
                Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") Or &H20
        End Select
    End Sub
#End Region

#Region "SLEW RATE"

    ''' <summary>
    ''' Four modes share the _nvRates byte with two bits each; Off uses the single top bit of
    ''' _nvFlg2_23.
    ''' </summary>
    Private Shared Function LookupSlewRateTag(mode As Profile.Profile_Slew_Rate_Mode) As String
        Dim tag As String

        Select Case mode
            Case Profile.Profile_Slew_Rate_Mode.Cool, Profile.Profile_Slew_Rate_Mode.Emergency, Profile.Profile_Slew_Rate_Mode.Heat, Profile.Profile_Slew_Rate_Mode.Heat_Pump
                tag = "_nvRates"
            Case Profile.Profile_Slew_Rate_Mode.Off
                tag = "_nvFlg2_23"
            Case Else
                Throw New InvalidDataException("Invalid Slew Rate Mode")
        End Select

        Return tag
    End Function

    ''' <summary>
    ''' Layout of _nvRates: Cool in bits 7-6, Heat_Pump in 5-4, Heat in 3-2, Emergency in 1-0.
    ''' Example: &amp;HB4 reads Cool 2, Heat_Pump 3, Heat 1, Emergency 0.
    ''' </summary>
    Private Function GetProfileSlewRate(mode As Profile.Profile_Slew_Rate_Mode) As Slew_Rate
        Dim tag As String = LookupSlewRateTag(mode)

        Select Case mode
            Case Profile.Profile_Slew_Rate_Mode.Off
                Return CType((Me.ByteValueAt(tag) And &H80) >> 7, Slew_Rate)
            Case Profile.Profile_Slew_Rate_Mode.Cool
                Return CType((Me.ByteValueAt(tag) And &HC0) >> 6, Slew_Rate)
            Case Profile.Profile_Slew_Rate_Mode.Heat_Pump
                Return CType((Me.ByteValueAt(tag) And &H30) >> 4, Slew_Rate)
            Case Profile.Profile_Slew_Rate_Mode.Heat
                Return CType((Me.ByteValueAt(tag) And &HC) >> 2, Slew_Rate)
            Case Profile.Profile_Slew_Rate_Mode.Emergency
                Return CType(Me.ByteValueAt(tag) And &H3, Slew_Rate)
            Case Else
                Throw New InvalidDataException("Unexpected Slew Rate Mode value in EE")
        End Select
    End Function

    ''' <summary>
    ''' Validation runs before any write: codes above 3 are rejected for every mode, and codes above
    ''' 1 for Off, which has only one bit. Each case clears its own field and ORs in the shifted
    ''' code, leaving the neighbouring fields intact.
    ''' </summary>
    Private Sub SetSlewRate(mode As Profile.Profile_Slew_Rate_Mode, slewRate As Slew_Rate)
        If slewRate > 3 Or (mode = Profile.Profile_Slew_Rate_Mode.Off And slewRate > 1) Then
            Throw New InvalidDataException("Slew Rate value is invalid for the mode")
        End If

        Dim value As Byte = CByte(slewRate)
        Dim tag As String = LookupSlewRateTag(mode)

        Select Case mode
            Case Profile.Profile_Slew_Rate_Mode.Off
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) And Not CByte(&H80)
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) Or Convert.ToByte((value And &H1) << 7)
            Case Profile.Profile_Slew_Rate_Mode.Cool
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) And Not CByte(&HC0)
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) Or Convert.ToByte((value And &H3) << 6)
            Case Profile.Profile_Slew_Rate_Mode.Heat_Pump
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) And Not CByte(&H30)
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) Or Convert.ToByte((value And &H3) << 4)
            Case Profile.Profile_Slew_Rate_Mode.Heat
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) And Not CByte(&HC)
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) Or Convert.ToByte((value And &H3) << 2)
            Case Profile.Profile_Slew_Rate_Mode.Emergency
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) And Not CByte(&H3)
                Me.ByteValueAt(tag) = Me.ByteValueAt(tag) Or (value And &H3)
            Case Else
                Throw New InvalidDataException("Unexpected Slew Rate Mode value in EE")
        End Select
    End Sub

#End Region

#End Region
#Region "EEPROM Block D Functions - 5.0 specific"

#Region "CT91 VARS"

    ''' <summary>
    ''' Bit 0 of _nvFlg4.
    ''' </summary>
    Private Function GetEmulate2P3Airflow() As Boolean
        Return (Me.ByteValueAt("_nvFlg4") And &H1) = 1
    End Function

    ''' <summary>
    ''' Acts only when the state changes, so setting the same value twice does not rerun the
    ''' constant rewrite.
    ''' </summary>
    Private Sub SetEmulate2P3Airflow(value As Boolean)
        Dim _temp As Byte = Me.ByteValueAt("_nvFlg4")

        If value Then
            If (_temp And &H1) <> 1 Then
                Me.ByteValueAt("_nvFlg4") = _temp Or &H1
                'Adjust for 2.3 constants
                ConvertConstants()
            End If
        Else
            If (_temp And &H1) = 1 Then
                Me.ByteValueAt("_nvFlg4") = _temp And &HFE
                'Adjust constants to 2.3
                ResetConstants()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts general airflow constants from 2.3 magnitude to 5.0 magnitude
    ''' </summary>
    Private Sub ConvertConstants()
        ' Each constant is read and written back through DemandConstant_Airflow, so it passes
        ' again through the clamps and byte encoding of SetDemandConstant.
        Me.DemandConstant_Airflow(ConstantLetter.A1, False) = Me.DemandConstant_Airflow(ConstantLetter.A1, False) * 1.0
        Me.DemandConstant_Airflow(ConstantLetter.A2, False) = Me.DemandConstant_Airflow(ConstantLetter.A2, False) * 1.0
        Me.DemandConstant_Airflow(ConstantLetter.A3, False) = Me.DemandConstant_Airflow(ConstantLetter.A3, False) * 1.0
        Me.DemandConstant_Airflow(ConstantLetter.A4, False) = Me.DemandConstant_Airflow(ConstantLetter.A4, False) * 1.0
    End Sub

    ''' <summary>
    ''' Converts general airflow constants from 5.0 magnitude to 2.3 magnitude
    ''' </summary>
    Private Sub ResetConstants()
        ' The same round trip as ConvertConstants, in the same A1 to A4 order.
        Me.DemandConstant_Airflow(ConstantLetter.A1, False) = Me.DemandConstant_Airflow(ConstantLetter.A1, False) / 1.0
        Me.DemandConstant_Airflow(ConstantLetter.A2, False) = Me.DemandConstant_Airflow(ConstantLetter.A2, False) / 1.0
        Me.DemandConstant_Airflow(ConstantLetter.A3, False) = Me.DemandConstant_Airflow(ConstantLetter.A3, False) / 1.0
        Me.DemandConstant_Airflow(ConstantLetter.A4, False) = Me.DemandConstant_Airflow(ConstantLetter.A4, False) / 1.0
    End Sub

#End Region

#End Region

#Region "GLOBAL SCREEN"

#Region "TEST MODE"

    Private Function GetTestMode() As Test_Mode
        ' Bits 0 and 1 of _nvFlg3_23 hold the test mode; the &HC mode bits and the bit 6
        ' interpolation flag share this byte.
        Select Case Me.ByteValueAt("_nvFlg3_23") And &H3
            Case 0
                Return Test_Mode.Torque_70pct
            Case 1
                Return Test_Mode.Force_Blink
            Case 2
                Return Test_Mode.Freeze
            Case 3
                Return Test_Mode.Un_Used
            Case Else
                Throw New InvalidDataException("Unexpected Test Mode value in EE")
        End Select
    End Function

    Private Sub SetTestMode(mode As Test_Mode)
        'reset both test mode bits
        Me.ByteValueAt("_nvFlg3_23") = Me.ByteValueAt("_nvFlg3_23") And Not CByte(&H3)

        ' Both bits are already cleared, so Torque_70pct is simply the cleared state.
        Select Case mode
            Case Test_Mode.Un_Used
                'set bit 0 and 1
                Me.ByteValueAt("_nvFlg3_23") = Me.ByteValueAt("_nvFlg3_23") Or &H3
            Case Test_Mode.Force_Blink
                'set bit 0
                Me.ByteValueAt("_nvFlg3_23") = Me.ByteValueAt("_nvFlg3_23") Or &H1
            Case Test_Mode.Freeze
                'set bit 1
                Me.ByteValueAt("_nvFlg3_23") = Me.ByteValueAt("_nvFlg3_23") Or &H2
            Case Test_Mode.Torque_70pct
                'Do not set either test mode bit
        End Select
    End Sub

#End Region

#Region "PWM FREQUENCY RANGE"

    ''' <summary>
    ''' Retrieves the PWM Frequency range currently being used by the controler.
    ''' </summary>
    Private Function GetPWMFrequencyRange() As PWM_Frequency_Range
        ' Bit 4 of _nvFlg4_23, tested by comparing against ClearBit: an unchanged byte means the
        ' bit is clear, which reads as Low.
        If Me.ByteValueAt("_nvFlg4_23") = ClearBit(Me.ByteValueAt("_nvFlg4_23"), 4) Then
            Return PWM_Frequency_Range.Low
        Else
            Return PWM_Frequency_Range.High
        End If
    End Function

    ''' <summary>
    ''' Configure the PWM Frequency Range Value within the ECM.
    ''' </summary>
    ''' <param name="Range">PWM Frequency Range</param>
    Private Sub SetPWMFrequencyRange(ByVal Range As PWM_Frequency_Range)
        Select Case Range
            Case PWM_Frequency_Range.Low 'Sets the PMW to a low range and will only contain up to 2050 RPM of speed data.
                Me.ByteValueAt("_nvFlg4_23") = ClearBit(Me.ByteValueAt("_nvFlg4_23"), 4)
            Case PWM_Frequency_Range.High 'Sets the Pwm to a high range and will contain upto 4100 RPM of Speed information.
                Me.ByteValueAt("_nvFlg4_23") = SetBit(Me.ByteValueAt("_nvFlg4_23"), 4)
        End Select
    End Sub

#End Region

#End Region

#Region "CONSTANT SPEED SCREEN"

#Region "MASTER/SLAVE"

    ''' <summary>
    ''' Bit 4 (&amp;H10) of _nvFlg2_23: set is Non_Master and clear is Master.
    ''' </summary>
    Private Function GetLineMasterMode() As Line_Master_Mode
        If (ByteValueAt("_nvFlg2_23") And &H10) <> 0 Then
            Return Line_Master_Mode.Non_Master
        End If
        Return Line_Master_Mode.Master
    End Function

    ''' <summary>
    ''' Any value other than Non_Master clears the bit.
    ''' </summary>
    Private Sub SetLineMasterMode(ByVal mode As Line_Master_Mode)
        Select Case mode
            Case Line_Master_Mode.Non_Master
                ByteValueAt("_nvFlg2_23") = ByteValueAt("_nvFlg2_23") Or &H10
            Case Else
                ByteValueAt("_nvFlg2_23") = ByteValueAt("_nvFlg2_23") And &HEF
        End Select
    End Sub
#End Region

#Region "HEAT/COOL"

    Private Function GetLineFunctionMode() As Function_Mode
        If (ByteValueAt("_nvFlg1_23") And &H10) <> 0 Then
            Return Function_Mode.Heat
        End If
        Return Function_Mode.Cool
    End Function

    ''' <summary>
    ''' Any value other than Heat clears bit 4 of _nvFlg1_23.
    ''' </summary>
    Private Sub SetLineFunctionMode(ByVal mode As Function_Mode)
        Select Case mode
            Case Function_Mode.Heat
                ByteValueAt("_nvFlg1_23") = ByteValueAt("_nvFlg1_23") Or &H10
            Case Else
                ByteValueAt("_nvFlg1_23") = ByteValueAt("_nvFlg1_23") And &HEF
        End Select
    End Sub
#End Region

#Region "ENABLE EM INPUT"

    Private Function GetForcedEMMode() As Boolean
        Return (ByteValueAt("_nvFlg2_23") And &H40) <> 0
    End Function

    Private Sub SetForcedEMMode(ByVal mode As Boolean)
        If mode Then
            ByteValueAt("_nvFlg2_23") = ByteValueAt("_nvFlg2_23") Or &H40
        Else
            ByteValueAt("_nvFlg2_23") = ByteValueAt("_nvFlg2_23") And &HBF
        End If
    End Sub

#End Region

#End Region

#Region "VARIABLE SPEED SCREEN"

#Region "Use Alt K Mults"

    Private Function GetAltKMultipliers() As Boolean
        Return (Me.ByteValueAt("_nvFlg4_23") And &H1) <> 0
    End Function

    Private Sub SetAltKMultipliers(ByVal value As Boolean)
        If value Then
            'set bit 0
            Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") Or &H1
        Else
            'reset bit 0
            Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") And &HFE
        End If
    End Sub
#End Region

#Region "SLEW RATE ON"

    Private Function GetVSpdSlewRateOn() As Boolean
        Return ((Me.ByteValueAt("_nvFlg4_23") And &H8) <> 0)
    End Function

    Private Sub SetVSpdSlewRateOn(ByVal useCool As Boolean)
        If useCool Then
            'set bit 3
            Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") Or &H8
        Else
            'reset bit 3
            Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") And &HF7
        End If
    End Sub
#End Region

#Region "Instant off/Slew off"

    Private Function GetVSpdInstantOff() As Boolean
        Return (Me.ByteValueAt("_nvFlg1_23") And &H1) <> 0
    End Function
    Private Sub SetVSpdInstantOff(ByVal state As Boolean)
        If state Then
            'set bit 0
            Me.ByteValueAt("_nvFlg1_23") = Me.ByteValueAt("_nvFlg1_23") Or &H1
        Else
            'reset bit 0
            Me.ByteValueAt("_nvFlg1_23") = Me.ByteValueAt("_nvFlg1_23") And &HFE
        End If
    End Sub
#End Region

#Region "ALTERNATE W"

    ''' <summary>
    ''' Two bits decide the mode. With bit 2 of _nvFlg4_23 clear, the result is Back whatever bit 0
    ''' of _nvFlg2_23 holds; with it set, bit 0 of _nvFlg2_23 picks HP_Cool_Delay over Normal.
    ''' </summary>
    Private Function GetVSpdAlternateW() As Alternate_W_Mode
        Dim containsAdditionalMode As Boolean = (Me.ByteValueAt("_nvFlg2_23") And &H1) = 1

        If (Me.ByteValueAt("_nvFlg4_23") And &H4) <> 4 Then
            'Dedicated W terminal
            Return Alternate_W_Mode.Back
        ElseIf Not containsAdditionalMode Then
            'Dual purpose W terminals
            Return Alternate_W_Mode.Normal
        Else
            'W2/E terminal is currently assigned to control HP_Cool_Delay
            Return Alternate_W_Mode.HP_Cool_Delay
        End If
    End Function

    Private Sub SetVSpdAlternateW(ByVal mode As Alternate_W_Mode)
        'Set the AltW Bit 0 as cleared.
        Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") And &HFE
        'Set the Dual Purpose W Bit as cleared.
        Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") And &HFB
        ' Both bits are already cleared, so Back, or any mode without a case, is simply the
        ' cleared state.
        Select Case mode
            Case Alternate_W_Mode.Normal
                'Set the Dual  Purpose W Bit as set.
                Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") Or &H4
            Case Alternate_W_Mode.HP_Cool_Delay
                'Set the AltW Bit 0 as set.
                Me.ByteValueAt("_nvFlg2_23") = Me.ByteValueAt("_nvFlg2_23") Or &H1
                'Set the Dual Purpose W Bit as set.
                Me.ByteValueAt("_nvFlg4_23") = Me.ByteValueAt("_nvFlg4_23") Or &H4
        End Select
    End Sub

#End Region

#Region "Aux Heat Function"
    Private Function GetAuxiliaryHeat() As Boolean
        Return (Me.ByteValueAt("_nvFlg1_23") And &H2) <> 0
    End Function

    Private Sub SetAuxiliaryHeat(ByVal mode As Boolean)
        If mode Then
            'set bit 1
            Me.ByteValueAt("_nvFlg1_23") = Me.ByteValueAt("_nvFlg1_23") Or &H2
        Else
            'reset bit 1
            Me.ByteValueAt("_nvFlg1_23") = Me.ByteValueAt("_nvFlg1_23") And &HFD
        End If
    End Sub
#End Region

#End Region

#Region "CURVE SHAPING TAB"

#Region "Ruggedness"
#End Region
#End Region

#Region "SPECIAL FUNCTIONS TAB"

#Region "DEMAND IN %"

    ''' <summary>
    ''' Bit 3 of _nvMFlg1, tested the same way as the PWM range: a byte unchanged by ClearBit means
    ''' the bit is clear.
    ''' </summary>
    Private Function GetMotorOffAtZeroDC() As Boolean
        If Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 3) Then
            Return False 'Turn off motor at 0% Demand disabled (Demand line at Byte 0)
        End If
        Return True
    End Function

    Private Sub SetMotorOffAtZeroDC(isMotorOffAtZeroPercent As Boolean)
        If isMotorOffAtZeroPercent Then
            Me.ByteValueAt("_nvMFlg1") = SetBit(Me.ByteValueAt("_nvMFlg1"), 3)
        Else
            Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 3)
        End If
    End Sub
#End Region

#Region "MULTIPLIER REGULATION"

    ''' <summary>
    ''' _nvCutOff is decoded with the same speed formula, so it follows ImportedFrom2P3 and the
    ''' speed exponent.
    ''' </summary>
    Private Function GetMultHiLimitSpeed() As Short
        Return DemandInSpeedUnits(Me.ByteValueAt("_nvCutOff"))
    End Function

    ''' <summary>
    ''' A failure while converting or storing shows a message box and does not reach the caller.
    ''' </summary>
    Private Sub SetMultHiLimitSpeed(value As Short, Optional truncate As Boolean = False)
        Try
            Me.ByteValueAt("_nvCutOff") = SpeedInByte(value, CType(truncate, Short))
        Catch ex As Exception
            MsgBox("Error converting to byte")
        End Try
    End Sub

    Private Function GetMultHiLimitRate() As Short
        Return [Convert].ToInt16(Me.ByteValueAt("_nvCutNL"))
    End Function

    Private Sub SetMultHiLimitRate(ByVal value As Short)
        ' Only the low eight bits are kept, so 300 is stored as 44.
        Me.ByteValueAt("_nvCutNL") = CByte(value And &HFF)
    End Sub

    ''' <summary>
    ''' Oscillation reads as on exactly when _nvCutSR is 0. The setter writes 0 or 75, and any other
    ''' nonzero byte also reads as off.
    ''' </summary>
    Private Function GetMultHiLimitOsc() As Boolean
        If Me.ByteValueAt("_nvCutSR") = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub SetMultHiLimitOsc(ByVal value As Boolean)
        If value Then
            Me.ByteValueAt("_nvCutSR") = 0
        Else
            Me.ByteValueAt("_nvCutSR") = 75
        End If
    End Sub

    Private Function GetMultAuxOutLoSpeed() As Short
        Return DemandInSpeedUnits(Me.ByteValueAt("_nvMinSpd"))
    End Function

    ''' <summary>
    ''' Stored rounded through SpeedInByte, so it shares the speed exponent with the high limit.
    ''' </summary>
    Private Sub SetMultAuxOutLoSpeed(ByVal value As Short)
        Me.ByteValueAt("_nvMinSpd") = SpeedInByte(value)
    End Sub

    ''' <summary>
    ''' A stored 0 would make CalcMultAuxOutBlink divide by zero, so the getter first rewrites it as
    ''' 1 in the image; a read can therefore change memory.
    ''' </summary>
    Private Function GetMultAuxOutBlink() As Double
        If Me.ByteValueAt("_nvCfmScl") = 0 Then
            Me.ByteValueAt("_nvCfmScl") = 1
        End If

        Return CalcMultAuxOutBlink(Me.ByteValueAt("_nvCfmScl"))
    End Function

    ''' <summary>
    ''' Zero is written as 0 directly. Other values are turned into a scale byte, which is written
    ''' only when it is at most 255; a larger scale leaves the byte as it was. Convert.ToByte rounds
    ''' to even unless truncate floors first, and a conversion failure is rethrown with a prefixed
    ''' message.
    ''' </summary>
    Private Sub SetMultAuxOutBlink(ByVal value As Double, Optional truncate As Boolean = False)
        If value = 0 Then
            Me.ByteValueAt("_nvCfmScl") = 0
        Else
            Dim _cfmScale As Double = CalcMultAuxOutBlink(CType(value, Short))
            If _cfmScale <= &HFF Then
                Try
                    If truncate Then
                        Me.ByteValueAt("_nvCfmScl") = System.Convert.ToByte(Int(_cfmScale))
                    Else
                        Me.ByteValueAt("_nvCfmScl") = System.Convert.ToByte(_cfmScale)
                    End If
                Catch ex As Exception
                    Throw New Exception("Problem setting CFM Scale:" & vbCr & ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scale = 2560 / (value * DemandConvFactor). The formula is its own inverse, so the same
    ''' function encodes and decodes. Example with a 2400 maximum in CFM mode: 100 gives 2560 /
    ''' 10.625 = 240.9, stored as 241, and 241 gives back 99.97.
    ''' </summary>
    Public Function CalcMultAuxOutBlink(ByVal value As Short) As Double
        Return (2560 / (value * Me.DemandConvFactor))
    End Function


    ''' <summary>
    ''' Fan shares _nvKfan with the demand floor, which sits in the low nibble.
    ''' </summary>
    Private Shared Function LookupMultKTag(factor As Multiplier_K_Factor) As String
        Dim tag As String

        Select Case factor
            Case Multiplier_K_Factor.Two_Spd_Lo
                tag = "_nvK2spdLo"
            Case Multiplier_K_Factor.Two_Spd_Hi
                tag = "_nvK2spdHi"
            Case Multiplier_K_Factor.Fan
                tag = "_nvKfan"
            Case Multiplier_K_Factor.De_Hum
                tag = "_nvKdehum"
            Case Multiplier_K_Factor.Comb
                tag = "_nvKcomb"
            Case Multiplier_K_Factor.Emergency
                tag = "_nvKem"
            Case Else
                Throw New InvalidDataException("Invalid Multiplier K Factor")
        End Select

        Return tag
    End Function

    ''' <summary>
    ''' Fan reads its table index from the high nibble of _nvKfan. The other factors are bytes in
    ''' units of 1/128, so 128 reads 1.0 and 255 reads 1.99.
    ''' </summary>
    Private Function GetMultK(factor As Multiplier_K_Factor) As Single
        Dim _temp As Byte = Me.ByteValueAt(LookupMultKTag(factor))

        If factor = Multiplier_K_Factor.Fan Then
            _temp = CType((_temp And &HF0) >> 4, Byte)
            Return KFanValues(_temp)
        Else
            Return [Convert].ToSingle(_temp) / 128
        End If
    End Function

    ''' <summary>
    ''' For Fan, the scan picks the first table entry not below value and stores its index in the
    ''' high nibble, keeping the demand floor in the low nibble. Example: 0.30 picks 0.31 at index
    ''' 4. A value above the largest entry (1.0) stores nothing.
    ''' </summary>
    Private Sub SetMultK(factor As Multiplier_K_Factor, value As Single, Optional truncate As Boolean = False)
        If factor = Multiplier_K_Factor.Fan Then
            'Look up value in the fan value table
            Dim _left As Integer = 0
            Dim _right As Integer = Me.KFanValues.Count - 1
            While _left <= _right
                If value <= KFanValues(_left) Then
                    Me.ByteValueAt(LookupMultKTag(factor)) = Me.ByteValueAt(LookupMultKTag(factor)) And &HF
                    Me.ByteValueAt(LookupMultKTag(factor)) = CType(Me.ByteValueAt(LookupMultKTag(factor)) Or _left << 4, Byte)
                    Exit Sub
                End If
                _left += 1
            End While
            Exit Sub
        End If

        ' Other factors store value * 128, capped at 255. Rounding is half to even unless truncate
        ' is set, so 0.9 gives 115.2 and stores 115. A negative value throws OverflowException in
        ' the Byte conversion.
        Dim _temp As Byte
        If truncate Then
            _temp = CType(Math.Truncate(Math.Min(value * 128, 255)), Byte)
        Else
            _temp = CType(Math.Min(value * 128, 255), Byte)
        End If

        Me.ByteValueAt(LookupMultKTag(factor)) = _temp
    End Sub

    ''' <summary>
    ''' Two zones per byte: _nvFac1 holds Cool in the high nibble and Heat_Pump in the low nibble;
    ''' _nvFac2 holds Emergency high and Heat low.
    ''' </summary>
    Private Function LookupMultKZoneTag(zone As Multiplier_K_Zone) As String
        Select Case zone
            Case Multiplier_K_Zone.Cool, Multiplier_K_Zone.Heat_Pump
                Return "_nvFac1"
            Case Multiplier_K_Zone.Heat, Multiplier_K_Zone.Emergency
                Return "_nvFac2"
            Case Else
                Throw New ArgumentOutOfRangeException("zone")
        End Select
    End Function

    Private Function GetMultKZone(zone As Multiplier_K_Zone) As Integer
        Dim tagName As String = LookupMultKZoneTag(zone)
        Dim _value As Integer = 0

        Select Case zone
            Case Multiplier_K_Zone.Heat, Multiplier_K_Zone.Heat_Pump
                _value = Me.ByteValueAt(tagName) And &HF
            Case Multiplier_K_Zone.Cool, Multiplier_K_Zone.Emergency
                _value = (Me.ByteValueAt(tagName) And &HF0) >> 4
        End Select

        Return _value
    End Function

    ''' <summary>
    ''' The value is masked to four bits, and only the zone's own nibble is replaced.
    ''' </summary>
    Private Sub SetMultKZone(zone As Multiplier_K_Zone, value As Short)
        Dim tagName As String = LookupMultKZoneTag(zone)
        Dim _value As Byte = value And &HF

        Select Case zone
            Case Multiplier_K_Zone.Heat, Multiplier_K_Zone.Heat_Pump
                Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) And Not &HF
                Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) Or _value
            Case Multiplier_K_Zone.Cool, Multiplier_K_Zone.Emergency
                Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) And Not &HF0
                Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) Or (_value << 4)
        End Select
    End Sub
#End Region

#Region "CT91 SPECIFIC"
    ''' <summary>
    ''' Three bytes with two factors each: _nvAdjByt1 holds Humidity_Normal and Fan_Only, _nvAdjByt2
    ''' holds Heat_Pump and Humidity_High, and _nvAdjByt3 holds Back_Up_Heat and Variable_Speed.
    ''' </summary>
    Private Shared Function LookupAdjustFactorTag(factor As Demand_Adjust_Factor) As String
        Select Case factor
            Case Demand_Adjust_Factor.Humidity_Normal, Demand_Adjust_Factor.Fan_Only
                Return "_nvAdjByt1"
            Case Demand_Adjust_Factor.Humidity_High, Demand_Adjust_Factor.Heat_Pump
                Return "_nvAdjByt2"
            Case Demand_Adjust_Factor.Back_Up_Heat, Demand_Adjust_Factor.Variable_Speed
                Return "_nvAdjByt3"
            Case Else
                Throw New InvalidDataException("Invalid Demand Adjust Factor")
        End Select
    End Function


    ''' <summary>
    ''' In each byte, the first factor of the pair uses bits 1-0 for min and 5-4 for max, and the
    ''' second uses bits 3-2 for min and 7-6 for max. Example: _nvAdjByt1 = &amp;H9E gives
    ''' Humidity_Normal min 2 and max 1, and Fan_Only min 3 and max 2.
    ''' </summary>
    Private Function GetAdjFactor(factor As Demand_Adjust_Factor, adjLevel As Demand_Level) As Byte
        Dim tagName As String = LookupAdjustFactorTag(factor)
        Dim _value As Byte = 0

        Select Case factor
            Case Demand_Adjust_Factor.Heat_Pump, Demand_Adjust_Factor.Back_Up_Heat, Demand_Adjust_Factor.Humidity_Normal
                'Get the min and max adjust factor
                If adjLevel = Demand_Level.Min Then
                    _value = Me.ByteValueAt(tagName) And &H3
                Else
                    _value = (Me.ByteValueAt(tagName) And &H30) >> 4
                End If
            Case Demand_Adjust_Factor.Fan_Only, Demand_Adjust_Factor.Humidity_High, Demand_Adjust_Factor.Variable_Speed
                'Get the min and max adjust factor
                If adjLevel = Demand_Level.Min Then
                    _value = (Me.ByteValueAt(tagName) And &HC) >> 2
                Else
                    _value = (Me.ByteValueAt(tagName) And &HC0) >> 6
                End If
        End Select
        Return _value
    End Function

    ''' <summary>
    ''' The value is masked to two bits, and only its own slot is cleared and rewritten.
    ''' </summary>
    Private Sub SetAdjFactor(factor As Demand_Adjust_Factor, adjLevel As Demand_Level, value As Byte)
        Dim tagName As String = LookupAdjustFactorTag(factor)
        Dim _value As Byte = value And &H3

        Select Case factor
            Case Demand_Adjust_Factor.Heat_Pump, Demand_Adjust_Factor.Back_Up_Heat, Demand_Adjust_Factor.Humidity_Normal
                'Set the min and max adjust factor
                If adjLevel = Demand_Level.Min Then
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) And Not &H3
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) Or _value
                Else
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) And Not &H30
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) Or (_value << 4)
                End If
            Case Demand_Adjust_Factor.Fan_Only, Demand_Adjust_Factor.Humidity_High, Demand_Adjust_Factor.Variable_Speed
                'Set the min and max adjust factor
                If adjLevel = Demand_Level.Min Then
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) And Not &HC
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) Or (_value << 2)
                Else
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) And Not &HC0
                    Me.ByteValueAt(tagName) = Me.ByteValueAt(tagName) Or (_value << 6)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Code 0 always shows 1.00. Codes 1 to 3 show a growing step above 1 for Max and below 1 for
    ''' Min; for example, code 2 shows 1.13 or 0.88.
    ''' </summary>
    Public Function GetAdjFactorString(factor As Demand_Adjust_Factor, level As Demand_Level) As String
        Select Case Me.AdjFactor(factor, level)
            Case 0
                Return "1.00"
            Case 1
                If level = Demand_Level.Max Then
                    Return "1.10"
                Else
                    Return "0.90"
                End If
            Case 2
                If level = Demand_Level.Max Then
                    Return "1.13"
                Else
                    Return "0.88"
                End If
            Case 3
                If level = Demand_Level.Max Then
                    Return "1.15"
                Else
                    Return "0.85"
                End If
            Case Else
                Throw New ArgumentOutOfRangeException("Unexpected Adjustment Factor byte value")
        End Select
    End Function


#End Region

#End Region

    ''' <summary>
    ''' Rebuilds _nvPassmarksNew from bit 0 of eight stored words, taking bit 0 from _NFBurnin up to
    ''' bit 7 from _NFMTHipot. Zeroing first stops stale bits from surviving. Example: if only
    ''' _NFBurnin and _NPBurnin are odd, the result is &amp;H41. Any failure is rethrown as
    ''' UserMemoryException with the cause attached.
    ''' </summary>
    Public Sub DeterminePassMarks()
        Try
            ByteValueAt("_nvPassmarksNew") = 0
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NFBurnin") And 1) * 2 ^ 0)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPCTInitial") And 1) * 2 ^ 1)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NFCTHipot") And 1) * 2 ^ 2)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPMTinitial") And 1) * 2 ^ 3)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPMTPostBI") And 1) * 2 ^ 4)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPCustInitial") And 1) * 2 ^ 5)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPBurnin") And 1) * 2 ^ 6)
            ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NFMTHipot") And 1) * 2 ^ 7)
        Catch ex As Exception
            Throw New UserMemoryException("Unable to determine new PassMarks.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Empty unless AltKMultipliers is on; MaxTstatTap follows the same rule.
    ''' </summary>
    Public ReadOnly Property MinTstatTap() As String
        Get
            If AltKMultipliers Then
                Return Cool
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property MaxTstatTap() As String
        Get
            If AltKMultipliers Then
                Return Heat
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Delay only when ICM2 field selection and the HP_Cool_Delay alternate W mode hold together;
    ''' otherwise Cool.
    ''' </summary>
    Public ReadOnly Property CoolTstatTap() As String
        Get
            If FieldSelectTaps = Field_Select_Tap.ICM2 AndAlso VSpdAlternateW = Alternate_W_Mode.HP_Cool_Delay Then
                Return Delay
            Else
                Return Cool
            End If
        End Get
    End Property

    ''' <summary>
    ''' Delay when either ICM1 field selection or HP_Cool_Delay holds, unlike CoolTstatTap, which
    ''' needs ICM2 and HP_Cool_Delay together.
    ''' </summary>
    Public ReadOnly Property HeatPumpTstatTap() As String
        Get
            If FieldSelectTaps = Field_Select_Tap.ICM1 OrElse VSpdAlternateW = Alternate_W_Mode.HP_Cool_Delay Then
                Return Delay
            Else
                Return Cool
            End If
        End Get
    End Property

    Public ReadOnly Property BackupTstatTap() As String
        Get
            Return Heat
        End Get
    End Property

    Public ReadOnly Property MinVSpdTap() As String
        Get
            Return Cool
        End Get
    End Property

    ''' <summary>
    ''' Field selection swaps the maximum and cooling variable speed labels: ICM2 gives Cool for the
    ''' maximum and Delay for cooling, and ICM1 gives the reverse.
    ''' </summary>
    Public ReadOnly Property MaxVSpdTap() As String
        Get
            If FieldSelectTaps = Field_Select_Tap.ICM2 Then
                Return Cool
            Else
                Return Delay
            End If
        End Get
    End Property

    Public ReadOnly Property CoolVSpdTap() As String
        Get
            If FieldSelectTaps = Field_Select_Tap.ICM2 Then
                Return Delay
            Else
                Return Cool
            End If
        End Get
    End Property

    Public ReadOnly Property HeatPumpVSpdTap() As String
        Get
            Return Delay
        End Get
    End Property

    Public ReadOnly Property BackupVSpdTap() As String
        Get
            Return Heat
        End Get
    End Property

End Class
