''' <summary>
''' Holds one motor product type's parameter memory and converts its stored demand bytes into
''' display units and back. RegMode picks the path: airflow and torque bytes scale by
''' DemandConvFactor, which is 255 divided by a maximum drawn from the stored _nvMaxCFM word or a
''' horsepower table, while speed bytes scale by a stored exponent. The _nvCfmScl byte is shared
''' state: SetAirflowDemandMax rewrites it so the multiplier read through MultAuxOutBlink stays
''' about the same across a change of maximum. Percent and metric conversions pass through English
''' units, and horsepower tables supply fallback maxima when stored values are zero.
''' </summary>
Public Class UserMemoryEnduraPro
    Inherits UserMemoryX13

    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            Return ProductTypes.ENDURA_PRO
        End Get
    End Property

    Public Sub New(Optional Path As String = "")
        ' Path is not passed to the base; it goes only to the MemoryMap below. blnAllowGUIDUpdate
        ' stays False from zeroing the buffer through assigning GUID_ee and creating the secondary
        ' memory, and is set True only after all of these.
        MyBase.New("")
        blnAllowGUIDUpdate = False

        ' Zeroes the whole buffer before the map and defaults are applied, so any byte
        ' InitDefaults leaves alone reads as 0.
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next
        Me.Map = New MemoryMap(ProductTypes.ENDURA_PRO, Path)
        InitDefaults()

        Me.GUID_ee = Guid.NewGuid

        m_PgmVolts = "230v"
        m_secondaryUserMemory = SyvaRa.NewSecondaryMemory(ProductTypes.ENDURA_PRO, SyvaRa.SecondaryUserMemory.ReadType.Full)
        blnAllowGUIDUpdate = True
        MemoryMapType = MemoryMapTypes.BIT_20
    End Sub

    Public Sub New(objUserMemoryX13 As UserMemoryX13)
        ' Runs the full default construction with an empty path before copying, so fields the
        ' source does not supply keep this class's defaults.
        Me.New()
        CopyMemoryProperties(objUserMemoryX13)
    End Sub

    ''' <summary>
    ''' The CFM and TORQUE branches return a value scaled by DemandConvFactor, and SPEED uses the
    ''' stored exponent. Any other mode returns the raw byte unchanged.
    ''' </summary>
    Public Function ProperDemand(ByVal Dmnd As Short) As Double
        Select Case RegMode
            Case RegulationMode.CFM
                ProperDemand = DemandInAirflowUnits(Dmnd)
            Case RegulationMode.TORQUE
                ProperDemand = DemandInTorqueUnits(Dmnd)
            Case RegulationMode.SPEED
                ProperDemand = DemandInSpeedUnits(Dmnd)
            Case Else
                Return Dmnd
        End Select
    End Function

    ''' <summary>
    ''' Dividing by 2 ^ DemandShiftFactor multiplies by 2 ^ exponent. With exponent 9 and byte 3: 3
    ''' / 22 * 512 = 69.82, which the imported path truncates to 69 and the other path rounds to 70.
    ''' Results above 32767 make Convert.ToInt16 throw OverflowException.
    ''' </summary>
    Public Function DemandInSpeedUnits(demandInByte As Short) As Short
        If ImportedFrom2P3 Then
            Return Convert.ToInt16(Int(demandInByte / DemandSpeedFactor / (2 ^ DemandShiftFactor)) * DemandScaleFactor)
        Else
            Return Convert.ToInt16(Math.Round(demandInByte / DemandSpeedFactor / (2 ^ DemandShiftFactor)) * DemandScaleFactor)
        End If
    End Function

    Public ReadOnly Property DemandScaleFactor As Short
        Get
            'ENDURAPRO does not have a scale factor
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored _nvSpdExp byte, except on the OneThirdSpecial rating, where a fixed 9 is
    ''' used unless that byte is overridden.
    ''' </summary>
    Public ReadOnly Property DemandSpeedExponent As Short
        Get
            Return GetDemandSpeedExponent()
        End Get
    End Property

    Private Function GetDemandSpeedExponent() As Short
        If Horsepower = HP.OneThirdSpecial AndAlso Not [Override]("_nvSpdExp") Then
            Return Convert.ToInt16(9)
        Else
            Return Convert.ToInt16(ByteValueAt("_nvSpdExp"))
        End If
    End Function

    ''' <summary>
    ''' Negated so that the divide in DemandInSpeedUnits becomes a multiply by 2 ^ exponent.
    ''' </summary>
    Public ReadOnly Property DemandShiftFactor As Short
        Get
            Return -DemandSpeedExponent
        End Get
    End Property

    Public ReadOnly Property DemandSpeedFactor As Short
        Get
            Return 22
        End Get
    End Property

    Private _importedFrom2P3 As Boolean = False
    Private _spdShift As Short = 2
    Private _spdScale As Short = 3

    ''' <summary>
    ''' Chooses truncation (True) or rounding (False) in DemandInSpeedUnits. Defaults to False.
    ''' </summary>
    Public Property ImportedFrom2P3() As Boolean
        Get
            Return _importedFrom2P3
        End Get
        Set(ByVal value As Boolean)
            _importedFrom2P3 = value
        End Set
    End Property

    ''' <summary>
    ''' Divides by 255 / maximum, so the byte is scaled by maximum / 255 and truncated. With a
    ''' maximum of 2400, byte 128 gives 128 * 2400 / 255 = 1204.7, and the result is 1204. Zero and
    ''' negative bytes are returned unchanged.
    ''' </summary>
    Public Function DemandInAirflowUnits(ByVal demandInByte As Short) As Short
        If demandInByte > 0 Then
            DemandInAirflowUnits = Convert.ToInt16(Int(demandInByte / DemandConvFactor))
        Else
            DemandInAirflowUnits = demandInByte
        End If
    End Function

    ''' <summary>
    ''' Same scaling as airflow but kept as a Double with no truncation. With a full-output torque
    ''' of 80, byte 51 gives 51 / 3.1875 = 16.0.
    ''' </summary>
    Public Function DemandInTorqueUnits(ByVal demandInByte As Short) As Double
        If demandInByte > 0 Then
            DemandInTorqueUnits = demandInByte / DemandConvFactor
        Else
            DemandInTorqueUnits = demandInByte
        End If
    End Function

    Private Function GetAirflowDemandMax() As Short
        Return WordValueAt("_nvMaxCFM")
    End Function

    ''' <summary>
    ''' Fallback used when the stored _nvMaxCFM word is 0. Ratings not listed return Nothing, which
    ''' is 0 for Short.
    ''' </summary>
    Public Function GetDefaultMaxAirflow() As Short
        Select Case Horsepower
            Case HP.One
                Return 2400
            Case HP.OneSpecial
                Return 2400
            Case HP.OneExtraSpecial
                Return 2400
            Case HP.ThreeQuarter
                Return 2200
            Case HP.ThreeQuarterSpecial
                Return 2200
            Case HP.OneHalf
                Return 1400
            Case HP.OneThird
                Return 1200
            Case HP.OneThirdSpecial
                Return 1200
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' A stored word of 0 falls back to the horsepower table. If both are 0, DemandConvFactor
    ''' computes 255 / 0 as a Double, which is Infinity.
    ''' </summary>
    Public Property AirflowDemandMax() As Short
        Get
            AirflowDemandMax = GetAirflowDemandMax()
            If AirflowDemandMax = Nothing Then
                AirflowDemandMax = GetDefaultMaxAirflow()
            End If
        End Get
        Set(ByVal value As Short)
            SetAirflowDemandMax(value)
        End Set
    End Property

    ''' <summary>
    ''' The multiplier is read before the new maximum is written, so it still reflects the old
    ''' conversion factor. The scale byte is then recomputed with the new factor. Example: a maximum
    ''' of 2400 and scale 100 give a multiplier of 240.94, passed as the Short 241; a new maximum of
    ''' 1200 gives 2560 / (241 * 0.2125) = 49.99, stored as 50.
    ''' </summary>
    Private Sub SetAirflowDemandMax(ByVal value As Short)
        Dim tmpMultAuxOutBlink As Single
        tmpMultAuxOutBlink = MultAuxOutBlink(False)

        WordValueAt("_nvMaxCFM") = value

        ' Convert.ToByte throws for values above 255 or below 0, and any exception here stores 255
        ' instead.
        Try
            ByteValueAt("_nvCfmScl") = Convert.ToByte(Math.Round(CalcMultAuxOutBlink(tmpMultAuxOutBlink)))
        Catch ex As Exception
            ByteValueAt("_nvCfmScl") = 255 'cap at 255
        End Try

    End Sub

    ''' <summary>
    ''' Ratio of a full byte to the current maximum. CFM mode uses AirflowDemandMax; the other modes
    ''' use DemandMax, which is the full-output torque.
    ''' </summary>
    Private ReadOnly Property DemandConvFactor() As Double
        Get
            If RegMode = RegulationMode.CFM Then
                DemandConvFactor = 255 / AirflowDemandMax
            Else
                DemandConvFactor = 255 / DemandMax
            End If
        End Get
    End Property

    ''' <summary>
    ''' The same formula works in both directions, because s = 2560 / (m * f) and m = 2560 / (s *
    ''' f). The Short parameter narrows any Single or Double argument before the division. With a
    ''' maximum of 2400, scale 100 gives 2560 / (100 * 0.10625) = 240.94.
    ''' </summary>
    Public Function CalcMultAuxOutBlink(ByVal value As Short) As Double
        Return 2560 / (value * DemandConvFactor)
    End Function

    ''' <summary>
    ''' The truncate argument affects only the setter. The getter ignores it.
    ''' </summary>
    Public Property MultAuxOutBlink(Optional ByVal truncate As Boolean = False) As Double
        Get
            Return GetMultAuxOutBlink()
        End Get
        Set(ByVal value As Double)
            SetMultAuxOutBlink(value, truncate)
        End Set
    End Property

    ''' <summary>
    ''' A stored 0 is replaced with 1 and written back before the calculation, so this getter can
    ''' change memory. Without it the division would give Infinity.
    ''' </summary>
    Private Function GetMultAuxOutBlink() As Double
        If ByteValueAt("_nvCfmScl") = Nothing Then
            ByteValueAt("_nvCfmScl") = 1
        End If
        GetMultAuxOutBlink = CalcMultAuxOutBlink(ByteValueAt("_nvCfmScl"))
    End Function

    ''' <summary>
    ''' A value of 0 clears the scale byte. A computed scale above 255 leaves the byte unchanged
    ''' without raising an error. Conversion failures are rethrown with a CFM Scale prefix on the
    ''' message.
    ''' </summary>
    Private Sub SetMultAuxOutBlink(ByVal value As Double, Optional truncate As Boolean = False)
        If value = 0 Then
            ByteValueAt("_nvCfmScl") = Nothing
        Else

            Dim tmpScale As Double = CalcMultAuxOutBlink(value)

            If tmpScale <= 255 Then
                Try
                    If truncate Then
                        ByteValueAt("_nvCfmScl") = Convert.ToByte(Int(tmpScale))
                    Else
                        ByteValueAt("_nvCfmScl") = Convert.ToByte(Math.Round(tmpScale))
                    End If
                Catch ex As Exception
                    Throw New Exception("Problem setting CFM Scale:" & vbCr & ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Torque comes from the horsepower table as a Double and is narrowed to Short here.
    ''' </summary>
    Public ReadOnly Property DemandMax() As Short
        Get
            If RegMode = RegulationMode.CFM Then
                DemandMax = AirflowDemandMax
            Else
                DemandMax = GetFullOutputTorque()
            End If
        End Get
    End Property

    ''' <summary>
    ''' Percent is taken against DemandMax, so 50 percent with a maximum of 2400 gives 1200. The
    ''' metric branches invert each other's factor, and in SPEED mode they throw. The Single return
    ''' limits precision for every conversion that passes through here.
    ''' </summary>
    Private Function ConvertDemandToBaseUnits(ByVal value As Single, ByVal fromUnits As UnitsType) As Single
        Select Case fromUnits
            Case UnitsType.Percent
                Return value / 100 * DemandMax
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
    ''' Returns the input when the units match; otherwise it converts to English units and then to
    ''' the target.
    ''' </summary>
    Public Function ConvertDemand(ByVal value As Double, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType) As Double
        If toUnits = fromUnits Then Return value
        Dim basevalue As Single = ConvertDemandToBaseUnits(value, fromUnits)
        Return ConvertDemandFromBaseUnits(basevalue, toUnits)
    End Function

    ''' <summary>
    ''' Same two-step path as ConvertDemand, but Percent uses DemandMaxPWM. For the One rating in
    ''' CFM mode, 50 percent becomes 1750 here instead of 1200.
    ''' </summary>
    Public Function ConvertDemandPWM(ByVal value As Double, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType) As Double
        If toUnits = fromUnits Then Return value
        Dim basevalue As Single = ConvertDemandToBaseUnitsPWM(value, fromUnits)
        Return ConvertDemandFromBaseUnitsPWM(basevalue, toUnits)
    End Function

    'Convert Base Units to DemandUnits
    Private Function ConvertDemandFromBaseUnits(ByVal value As Double, ByVal toUnits As UnitsType) As Double
        Select Case toUnits
            Case UnitsType.English
                Return value 'same as demand units, nothing to convert
            Case UnitsType.Percent
                Return value / DemandMax * 100
            Case UnitsType.Metric
                If RegMode = RegulationMode.CFM Then
                    Return value * AF_FACTOR_CUBIC_METER_PER_HOUR
                ElseIf RegMode = RegulationMode.TORQUE Then
                    Return value / AF_FACTOR_NEWTON_METERS
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    'Convert Demand based on PWM type to Desired Units
    Private Function ConvertDemandFromBaseUnitsPWM(ByVal value As Double, ByVal toUnits As UnitsType) As Double
        Select Case toUnits
            Case UnitsType.English
                Return value 'same as demand units, nothing to convert
            Case UnitsType.Percent
                Return value / DemandMaxPWM * 100
            Case UnitsType.Metric
                If RegMode = RegulationMode.CFM Then
                    Return value * AF_FACTOR_CUBIC_METER_PER_HOUR
                ElseIf RegMode = RegulationMode.TORQUE Then
                    Return value / AF_FACTOR_NEWTON_METERS
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    ''' <summary>
    ''' Reads the raw byte for the level, converts it to English units through ProperDemand, rounds
    ''' it, then converts it to the configured DemandUnits and narrows the result to Short.
    ''' </summary>
    Public ReadOnly Property DemandInDisplay(level As PWMDemandLevel) As Short
        Get
            Dim demand As Short = Math.Round(ProperDemand(PWMDemand(level)))
            Return Convert.ToInt16(CSng(ConvertDemand(demand, UnitsType.English, DemandUnits)))
        End Get
    End Property

    Public Property MotorOffAtZeroDC() As Boolean
        Get
            Return GetMotorOffAtZeroDC()
        End Get
        Set(ByVal value As Boolean)
            SetMotorOffAtZeroDC(value)
        End Set
    End Property

    ''' <summary>
    ''' When interpolation is off, the turn-off percent is paired with MinDemand and the max
    ''' duty-cycle string with MaxDemand, and the turn-on percent is passed last.
    ''' </summary>
    Public ReadOnly Property OnDemand() As Short
        Get
            If OnDemandInterpolation Then
                Return MinDemand
            Else
                Return Interpolate(TurnOffPointAsPercent, MinDemand, MaxDutyCycle, MaxDemand, TurnOnPointAsPercent)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Swaps levels when inverted, so MaxDemand always reads the level with the larger raw byte.
    ''' </summary>
    Public ReadOnly Property MaxDemand() As Short
        Get
            Return DemandInDisplay(If(isInverted, PWMDemandLevel.Min, PWMDemandLevel.Max))
        End Get
    End Property

    ''' <summary>
    ''' Example: a turn-off byte of 51 gives 20 percent, shown as "&lt;20.00" normally or
    ''' "&gt;80.00" when inverted. Format uses the current culture's decimal separator.
    ''' </summary>
    Public ReadOnly Property OffDutyCycle() As String
        Get
            Dim temp As Double = TurnOffPointAsPercent
            If isInverted Then
                If temp = 100 Then
                    Return "=100"
                Else
                    Return ">" & Format(temp, "0.00")
                End If
            Else
                If temp = 0 Then
                    Return "=0"
                Else
                    Return "<" & Format(temp, "0.00")
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Chosen when the demand is a Double. CFM narrows Dmnd to Short, because both AirflowInByte
    ''' overloads take Short, while TORQUE keeps the Double.
    ''' </summary>
    Public Function ProperDemandInByte(ByVal Dmnd As Double, Optional truncate As Boolean = False) As Short
        Select Case RegMode
            Case RegulationMode.CFM
                ProperDemandInByte = AirflowInByte(Dmnd, truncate)
            Case RegulationMode.TORQUE
                ProperDemandInByte = TorqueInByte(Dmnd, truncate)
            Case RegulationMode.SPEED
                ProperDemandInByte = SpeedInByte(Dmnd, CShort(truncate)) '-1 == true ..0 == false
            Case Else
                ProperDemandInByte = Dmnd
        End Select
    End Function

    ''' <summary>
    ''' Capped at 255, with no floor at 0. With a factor of 3.1875, demand 40 gives 127.5, which
    ''' rounds to the even 128, or truncates to 127.
    ''' </summary>
    Public Function TorqueInByte(demand As Double, Optional truncate As Boolean = False) As Short
        If truncate Then
            Return Math.Min(Int(demand * DemandConvFactor), 255)
        Else
            Return Math.Min(Convert.ToInt16(demand * DemandConvFactor), 255)
        End If
    End Function

    ''' <summary>
    ''' Rounds halves up through Int(x + 0.5) unless truncating. With a maximum of 2400, demand 1200
    ''' gives 127.5, stored as 128 (127 truncated). Demand 3000 gives 318.75, capped at 255.
    ''' </summary>
    Public Function AirflowInByte(demand As Short, Optional truncate As Boolean = False) As Short
        If truncate Then
            Return Math.Min(Convert.ToInt16(Int(demand * DemandConvFactor)), 255)
        Else
            Return Math.Min(Convert.ToInt16(Int(demand * DemandConvFactor + 0.5)), 255)
        End If
    End Function

    ''' <summary>
    ''' Maps a byte from 0 to 255 onto 0 to 100. A byte of 204 gives 80, or 20 when inverted.
    ''' </summary>
    Public ReadOnly Property TurnOnPointAsPercent As Double
        Get
            If isInverted Then
                Return 100 - (PWMTurnOnPoint / &HFF * 100)
            Else
                Return PWMTurnOnPoint / &HFF * 100
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a string, "0" when inverted and "100" otherwise, which OnDemand passes to
    ''' Interpolate.
    ''' </summary>
    Public ReadOnly Property MaxDutyCycle As String
        Get
            Return If(isInverted, "0", "100")
        End Get
    End Property

    ''' <summary>
    ''' SetBit or ClearBit with index 3 changes only that flag in _nvMFlg1 and writes the whole byte
    ''' back.
    ''' </summary>
    Private Sub SetMotorOffAtZeroDC(ByVal isMotorOffAtZeroPercent As Boolean)
        If isMotorOffAtZeroPercent Then
            ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 3)
        Else
            ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 3)
        End If
    End Sub

    Private Function GetMotorOffAtZeroDC() As Boolean
        ' The byte equals its copy with bit 3 cleared only when that bit is already clear.
        If ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 3) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirrors MaxDemand, reading the level with the smaller raw byte.
    ''' </summary>
    Public ReadOnly Property MinDemand() As Short
        Get
            Return DemandInDisplay(If(isInverted, PWMDemandLevel.Max, PWMDemandLevel.Min))
        End Get
    End Property

    ''' <summary>
    ''' Equal Max and Min bytes count as not inverted.
    ''' </summary>
    Public ReadOnly Property isInverted As Boolean
        Get
            Return PWMDemand(PWMDemandLevel.Max) < PWMDemand(PWMDemandLevel.Min)
        End Get
    End Property

    Private m_PgmVolts As String
    ''' <summary>
    ''' SetMotorVoltage runs on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Overrides Property ProgramExpectedVoltage(Optional ByVal ReInitialize As Boolean = True, Optional Path As String = "") As String
        Get
            Return m_PgmVolts
        End Get
        Set(ByVal Value As String)
            If Value <> m_PgmVolts Then
                m_PgmVolts = Value
            End If
            SetMotorVoltage()
        End Set
    End Property

    ''' <summary>
    ''' Same byte-to-percent mapping as TurnOnPointAsPercent, applied to the turn-off point.
    ''' </summary>
    Public ReadOnly Property TurnOffPointAsPercent As Double
        Get
            If isInverted Then
                Return 100 - (PWMTurnOffPoint / &HFF * 100)
            Else
                Return PWMTurnOffPoint / &HFF * 100
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also serves as DemandMax outside CFM mode. Ratings not listed return 0, which makes
    ''' DemandConvFactor Infinity in those modes.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Horsepower
            Case HP.One
                Return 80
            Case HP.OneSpecial
                Return 47
            Case HP.ThreeQuarter
                Return 66
            Case HP.ThreeQuarterSpecial
                Return 66
            Case HP.ThreeQuarterExtraSpecial
                Return 35
            Case HP.OneHalf
                Return 42
            Case HP.OneHalfSpecial
                Return 23
            Case HP.OneThird
                Return 28
            Case HP.OneThirdSpecial
                Return 28
            Case HP.OneThirdExtraSpecial
                Return 16
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Ratings not listed return an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property RptHorsepower As String
        Get
            Select Case Horsepower
                Case HP.One
                    Return "1 (Up to 1200 RPM)"
                Case HP.OneSpecial  'Endura Pro Only!
                    Return "1 (Up to 1800 RPM - CE only)"
                Case HP.ThreeQuarter
                    Return "3/4 (Up to 1200 RPM - Long Stack)"
                Case HP.ThreeQuarterSpecial
                    Return "3/4 (Up to 1200 RPM - Short Stack)"
                Case HP.ThreeQuarterExtraSpecial   'Endura Pro Only!
                    Return "3/4 (Up to 1800 RPM)"
                Case HP.OneHalf
                    Return "1/2 (Up to 1200 RPM)"
                Case HP.OneHalfSpecial 'Endura Pro Only!
                    Return "1/2 (Up to 1800 RPM)"
                Case HP.OneThird
                    Return "1/3 (Up to 1200 RPM)"
                Case HP.OneThirdExtraSpecial
                    Return "1/3 (Up to 1800 RPM - CE only)"
                Case HP.OneThirdSpecial 'Endura Pro Only!
                    Return "1/3 (Up to 1800 RPM)"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' CType throws InvalidCastException unless SecondaryUserMemory is a SecondaryUserMemory3P0.
    ''' The page number is mapped through UserPageNumber before it is appended.
    ''' </summary>
    Public Overrides Function UserAreaKeyParamName(ByVal PageNumber As Short) As String
        Return "eeUserKey_" & CType(SecondaryUserMemory, SecondaryUserMemory3P0).UserPageNumber(PageNumber)
    End Function

    Public Overrides Function UserAreaByteParamName(ByVal PageNumber As Short, ByVal ByteNumber As Short) As String
        Return "eeUser_" & CType(SecondaryUserMemory, SecondaryUserMemory3P0).UserPageByte(PageNumber, ByteNumber)
    End Function

    ''' <summary>
    ''' Ratings not listed return Nothing, which is 0.
    ''' </summary>
    Public Overrides Function GetMinFullOutputAirflow() As Short
        Select Case Horsepower
            Case HP.One
                Return 600
            Case HP.OneSpecial
                Return 600
            Case HP.ThreeQuarter
                Return 500
            Case HP.ThreeQuarterSpecial
                Return 500
            Case HP.ThreeQuarterExtraSpecial
                Return 500
            Case HP.OneHalf
                Return 500
            Case HP.OneHalfSpecial
                Return 500
            Case HP.OneThird
                Return 400
            Case HP.OneThirdSpecial
                Return 400
            Case HP.OneThirdExtraSpecial
                Return 400
            Case HP.OneFifth
                Return 400
            Case HP.OneFifthSpecial
                Return 400
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Source of DemandMaxPWM in CFM mode, so percent values in PWM conversions are taken against
    ''' these figures, not AirflowDemandMax.
    ''' </summary>
    Public Overrides Function GetFullOutputAirflow() As Short
        Select Case Horsepower
            Case HP.One
                Return 3500
            Case HP.OneSpecial
                Return 3500
            Case HP.ThreeQuarter
                Return 3000
            Case HP.ThreeQuarterSpecial
                Return 3000
            Case HP.ThreeQuarterExtraSpecial
                Return 3000
            Case HP.OneHalf
                Return 2500
            Case HP.OneHalfSpecial
                Return 2500
            Case HP.OneThird
                Return 2200
            Case HP.OneThirdSpecial
                Return 2200
            Case HP.OneThirdExtraSpecial
                Return 2200
            Case HP.OneFifth
                Return 2000
            Case HP.OneFifthSpecial
                Return 2000
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Output modes not listed return an empty string.
    ''' </summary>
    Public ReadOnly Property RptOutputState As String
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
    ''' Chosen for Short arguments. Airflow and torque round halves up, and speed uses the
    ''' one-argument SpeedInByte.
    ''' </summary>
    Public Function ProperDemandInByte(ByVal Dmnd As Short) As Short

        Select Case RegMode
            Case RegulationMode.CFM
                ProperDemandInByte = AirflowInByte(Dmnd)
            Case RegulationMode.TORQUE
                ProperDemandInByte = TorqueInByte(Dmnd)
            Case RegulationMode.SPEED
                ProperDemandInByte = SpeedInByte(Dmnd)
            Case Else
                ProperDemandInByte = Dmnd
        End Select
    End Function

    ''' <summary>
    ''' Same formula as AirflowInByte(Short): the demand is scaled by the factor, rounded half up,
    ''' and capped at 255.
    ''' </summary>
    Public Function TorqueInByte(demand As Short) As Short
        Return Math.Min(Convert.ToInt16(Int(demand * DemandConvFactor + 0.5)), 255)
    End Function

    Public Function AirflowInByte(demand As Short) As Short
        Return Math.Min(Convert.ToInt16(Int(demand * DemandConvFactor + 0.5)), 255)
    End Function

    ''' <summary>
    ''' Torque is narrowed from Double to Short. A rating missing from the table gives 0.
    ''' </summary>
    Public ReadOnly Property DemandMaxPWM() As Short
        Get
            If RegMode = RegulationMode.CFM Then
                DemandMaxPWM = GetFullOutputAirflow()
            Else
                DemandMaxPWM = GetFullOutputTorque()
            End If
        End Get
    End Property

    Private Function ConvertDemandToBaseUnitsPWM(ByVal value As Single, ByVal fromUnits As UnitsType) As Single
        Select Case fromUnits
            Case UnitsType.Percent
                Return value / 100 * DemandMaxPWM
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
    ''' The table needs columns named Caption and Value; DataRow raises ArgumentException for a
    ''' missing column.
    ''' </summary>
    Private Sub AddMotorInfoRow(ByVal dt As DataTable, ByVal caption As String, ByVal val As String)
        Dim dr As DataRow = dt.NewRow()
        dr("Caption") = caption
        dr("Value") = val
        dt.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Fixed shift, unlike DemandShiftFactor, which is derived from the stored exponent.
    ''' </summary>
    Public ReadOnly Property DemandShiftFactorPWM As Short
        Get
            Return -8
        End Get
    End Property

End Class
