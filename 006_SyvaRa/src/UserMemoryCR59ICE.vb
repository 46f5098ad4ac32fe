Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib

Public Class UserMemoryCR59ICE
    Inherits UserMemory
#Region "Constructors"
    Sub New(Optional ByVal Path As String = "")
        ' Path goes to the MemoryMap below, not to the base constructor.
        MyBase.New("")
        ' This stays False while the buffer, defaults, GUID and secondary memory are being set up,
        ' and is switched to True only at the end.
        blnAllowGUIDUpdate = False

        'Clear m_vEE()
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            ' Zeroing the buffer first means any byte InitDefaults does not write starts at 0.
            m_vEE(i) = 0
        Next

        'Create new memory map
        Map = New MemoryMap(ProductTypes.ECM_CR59_ICE, Path)

        ' Defaults are written after the map exists because ByteValueAt looks bytes up by name.
        InitDefaults()

        GUID_ee = Guid.NewGuid()

        'CR051 Do not save a default voltage
        m_PgmVolts = "230v"

        m_secondaryUserMemory = Globals.NewSecondaryMemory(ProductTypes.ECM_CR59_ICE, SecondaryUserMemory.ReadType.Full)

        blnAllowGUIDUpdate = True
    End Sub

#End Region

#Region "Shared properties"
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.CFM
        End Get
        Set(ByVal value As Boolean)
            If Constant_CFM_Mode_Allowed Then
                If value Then
                    ' And binds tighter than Or, so this clears bits 3 and 4 (mask &HE7) and then
                    ' sets bit 3. CFM and speed mode therefore can never both be set. Example:
                    ' &H1F becomes &H07 Or &H08 = &H0F.
                    Me.ByteValueAt("_nvFlg1") = _
                        Me.ByteValueAt("_nvFlg1") And &HE7 Or &H8
                Else
                    ' Only bit 3 is cleared here. The speed bit is left as it was.
                    Me.ByteValueAt("_nvFlg1") = _
                        Me.ByteValueAt("_nvFlg1") And &HF7
                End If
            Else
                Me.ByteValueAt("_nvFlg1") = _
                    Me.ByteValueAt("_nvFlg1") And &HF7
            End If
        End Set
    End Property

    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal value As Boolean)
            If Constant_Speed_Mode_Allowed Then
                If value Then
                    ' This clears the CFM bit (3) and the speed bit (4), then sets bit 4. Turning
                    ' speed mode on always turns CFM mode off.
                    Me.ByteValueAt("_nvFlg1") = _
                        Me.ByteValueAt("_nvFlg1") And &HE7 Or &H10
                Else
                    Me.ByteValueAt("_nvFlg1") = _
                        Me.ByteValueAt("_nvFlg1") And &HEF
                End If
            Else
                Me.ByteValueAt("_nvFlg1") = _
                    Me.ByteValueAt("_nvFlg1") And &HEF
            End If
        End Set
    End Property

    Public Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return Me.ByteValueAt("_nvSpd0")

                Case Tap.T1
                    Return Me.ByteValueAt("_nvSpd1")

                Case Tap.T2
                    Return Me.ByteValueAt("_nvSpd2")

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Each tap demand is one byte, so only 0 to 255 is accepted.
            If Value < 0 Or Value > 255 Then
                Throw New UserMemoryException("Torque value out of range.")
            End If

            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt("_nvSpd0") = Value

                Case Tap.T1
                    Me.ByteValueAt("_nvSpd1") = Value

                Case Tap.T2
                    Me.ByteValueAt("_nvSpd2") = Value

                Case Else
                    Throw New InvalidEnumArgumentException()

            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        Get
            Return ProductTypes.ECM_CR59_ICE
        End Get
    End Property

    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short  'CR081
        ''' <summary>
        ''' Returns the number of taps allowed by the programming software.
        '''            2 Taps are allowed
        ''' Inputs:
        '''            None
        ''' Outputs:
        '''      None
        ''' </summary>
        ''' <remarks>
        ''' Refactor 7-20-11 CR990
        ''' </remarks>
        Return 2
    End Function

    Public Overrides Property OpMode() As OperatingMode  'CR679
        ''' <summary>
        ''' Reads control type flags and returns the operating mode
        ''' Only one flag should be active at a time.
        ''' </summary>
        ''' <remarks>Type must be documented in VB summary, not the CLS Contract</remarks>
        Get
            ' PWM takes precedence over discrete, and discrete over serial. With no flag set, the
            ' mode reads as TSTAT.
            If Me.PWM_Mode Then
                OpMode = OperatingMode.PWM
            ElseIf Me.Discrete_Mode Then
                OpMode = OperatingMode.TSTAT
            ElseIf Me.Serial_Input_Mode Then
                OpMode = OperatingMode.SERIAL
            Else
                OpMode = OperatingMode.TSTAT          'CR679
            End If
        End Get
        Set(ByVal value As OperatingMode)
            ' Only the chosen mode's flag is assigned here.
            Select Case value
                Case OperatingMode.PWM
                    PWM_Mode = True

                Case OperatingMode.TSTAT
                    Me.Discrete_Mode = True

                Case OperatingMode.SERIAL  'CR679
                    Me.Serial_Input_Mode = True                   'CR679

                Case Else
                    Throw New InvalidEnumArgumentException(value.ToString)

            End Select
        End Set
    End Property

    Public Overrides Property OutputState() As Output_Mode ' NEW2010
        Get
            Return GetOutputMode()
        End Get
        Set(ByVal Value As Output_Mode)
            SetOutputMode(Value)
        End Set
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short 'ORION
        'Number of bytes to copy from user memory to EE for 1st RW instruction.

        Get
            Return &HD
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte 'ORION
        'High byte of number of bytes to copy from user memory to EE for 1st RW instruction.

        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte 'ORION
        'Low byte of number of bytes to copy from user memory to EE for 1st RW instruction.

        Get
            Return &HD
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte 'ORION
        'High byte of starting offset in EE for 1st RW instruction.

        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte 'ORION
        'Low byte of starting offset in EE for 1st RW instruction.

        Get
            ' Copy A covers &HD bytes starting at EE offset &H00D4.
            Return &HD4
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short 'ORION
        'Number of bytes to copy from user memory to EE for 2nd RW instruction.

        Get
            Return &H6
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte 'ORION
        'High byte of number of bytes to copy from user memory to EE for 2nd RW instruction.

        Get
            Return &H0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte 'ORION
        'Low byte of number of bytes to copy from user memory to EE for 2nd RW instruction.

        Get
            Return &H6
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte 'ORION
        'High byte of starting offset in EE for 2nd RW instruction.

        Get
            ' Copy B starts at EE offset &H0100.
            Return &H1
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte 'ORION
        'Low byte of starting offset in EE for 2nd RW instruction.

        Get
            Return &H0
        End Get
    End Property

    Public Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetRotation(Me.ByteValueAt("_nvDelFlg0"))

                Case Tap.T1
                    Return GetRotation(Me.ByteValueAt("_nvDelFlg1"))

                Case Tap.T2
                    Return GetRotation(Me.ByteValueAt("_nvDelFlg2"))

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal Value As Rotation_Direction)

            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt("_nvDelFlg0") = SetRotation(Me.ByteValueAt("_nvDelFlg0"), Value)

                Case Tap.T1
                    Me.ByteValueAt("_nvDelFlg1") = SetRotation(Me.ByteValueAt("_nvDelFlg1"), Value)

                Case Tap.T2
                    Me.ByteValueAt("_nvDelFlg2") = SetRotation(Me.ByteValueAt("_nvDelFlg2"), Value)

                ' An unknown tap is ignored on write, though the getter throws for it.
                Case Else

            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property RptHorsepower() As String
        Get           'CR679
            'Fixed per CR215
            Select Case Horsepower
                ' Any other horsepower is reported as "???".
                Case HP.OneFifteenth
                    Return "1/15"

                Case HP.OneTenth
                    Return "1/10"

                Case Else
                    Return "???"
            End Select
        End Get
    End Property

    Public Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate(Me.ByteValueAt("_nvSr0") And &HF)

                Case Tap.T1
                    Return GetSlewRate(Me.ByteValueAt("_nvSr1") And &HF)

                Case Tap.T2
                    Return GetSlewRate(Me.ByteValueAt("_nvSr2") And &HF)

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal Value As Slew_Rate)
            ' An enum value above 255 makes CByte throw before this range check is reached.
            If CByte(Value) < 0 Or CByte(Value) > &HF Then
                Throw New UserMemoryException("Slew Down(Off) value out of range.")
            End If
            Dim sldn As Byte = CByte(Value) And &HF
            Select Case tapNo
                Case Tap.T0
                    ' This keeps the high nibble (the On rate) and replaces only the low nibble.
                    Me.ByteValueAt("_nvSr0") = sldn Or Me.ByteValueAt("_nvSr0") And &HF0

                Case Tap.T1
                    Me.ByteValueAt("_nvSr1") = sldn Or Me.ByteValueAt("_nvSr1") And &HF0

                Case Tap.T2
                    Me.ByteValueAt("_nvSr2") = sldn Or Me.ByteValueAt("_nvSr2") And &HF0

                ' An unknown tap is ignored on write, though the getter throws for it.
                Case Else

            End Select
        End Set
    End Property

    Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate((Me.ByteValueAt("_nvSr0") >> 4) And &HF)

                Case Tap.T1
                    Return GetSlewRate((Me.ByteValueAt("_nvSr1") >> 4) And &HF)

                Case Tap.T2
                    Return GetSlewRate((Me.ByteValueAt("_nvSr2") >> 4) And &HF)

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal Value As Slew_Rate)
            If CByte(Value) < 0 Or CByte(Value) > &HF Then
                Throw New UserMemoryException("Slew Up(On) value out of range.")
            End If
            ' The On rate goes in the high nibble of _nvSr and the Off rate in the low nibble.
            ' Example: rate 5 gives &H50.
            Dim slup As Byte = CByte(Value) << 4
            Select Case tapNo
                Case Tap.T0
                    ' This keeps the low nibble (the Off rate) and replaces only the high nibble.
                    Me.ByteValueAt("_nvSr0") = slup Or Me.ByteValueAt("_nvSr0") And &HF

                Case Tap.T1
                    Me.ByteValueAt("_nvSr1") = slup Or Me.ByteValueAt("_nvSr1") And &HF

                Case Tap.T2
                    Me.ByteValueAt("_nvSr2") = slup Or Me.ByteValueAt("_nvSr2") And &HF

                Case Else

            End Select
        End Set
    End Property

    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        ' RPM is turned into a byte as RPM / 3 * 22 / 256 * 4. Example: 1800 RPM gives 206.25,
        ' which rounds to 206. CInt rounds halves to even.
        Return CInt(SpeedInRPM / DemandScaleFactor * DemandSpeedFactor / 256 * (2 ^ DemandShiftFactor))
    End Function

    ''' <summary>
    ''' This is the inverse of SpeedInByte, and a round trip drifts slightly. Example: byte 206
    ''' gives 206 / 4 * 256 / 22 * 3 = 1797.8, which rounds to 1798 rather than 1800.
    ''' </summary>
    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        ' CR416
        Return CInt(Speed / (2 ^ DemandShiftFactor) * 256 / 22 * DemandScaleFactor)
    End Function


    Public Overrides Function TapActive(ByVal tapNo As Tap, _
        Optional ByVal NumTaps As Integer = 0) As TapState
        ''' <summary>Checks to see if requested tap is active</summary>
        ''' <param name="tapNo">Tap to test</param>
        ''' <param name="NumTaps">Number of active taps(specify 0 for automatic determination)</param>
        ''' <returns>Tap state of tapNo</returns>
        ''' <remarks>Documentation on TapState not processed by 
        ''' class-module builder - must be added by hand</remarks>
        Select Case NumTaps
            ' With NumTaps 0, the tap count is taken from the stored demands.
            Case 0  '''''' Get number of taps automatically
                If Taps > 0 Then Return TapActive(tapNo, Taps)
                Select Case tapNo
                    Case Tap.T0  'Tap 0 is always active on CR59
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select


            ' NumTaps counts taps beyond T0, so 1 means T0 and T1 are active.
            Case 1  '''''' 1-Tap motor
                Select Case tapNo
                    Case Tap.T0, Tap.T1
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select

            Case 2  '''''' 2-Tap motor
                Select Case tapNo
                    Case Tap.T0, Tap.T1, Tap.T2
                        Return TapState.active
                    Case Else
                        Return TapState.inactive
                End Select

            ' A NumTaps value above 2 reports every tap inactive.
            Case Else
                Return TapState.inactive
        End Select
    End Function

    Public Overrides ReadOnly Property Taps() As Short
        Get
            ' The highest tap with a nonzero demand decides the count, so a nonzero _nvSpd2 gives
            ' 2 even when _nvSpd1 is 0.
            If Me.ByteValueAt("_nvSpd2") <> 0 Then
                Return 2
            ElseIf Me.ByteValueAt("_nvSpd1") <> 0 Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            ' 0x106 = 262 bytes, read from EE offset 0x2800 (high byte &H28, low byte &H00).
            Return &H106S
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        'Return number of Pass Marks bytes to read or write.
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        'Return high byte of the starting offset in EE for read or write.
        Get
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        'Return high byte of the starting offset in EE for read or write.
        Get
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        'Return low byte of the starting offset in EE for read or write.
        Get
            Return &H0
        End Get
    End Property
#End Region

#Region "Shared methods"
    Public Overrides Function Group(Optional ByRef blnGroupFoundInFile As Boolean = False, Optional ByVal Path As String = "") As String
        ''' <summary>Creates the group number from the contents of the user memory</summary>
        ''' <returns>Motor Group String</returns>

        Dim sGroup As String = "-----"


        Try
            Dim ctrlType As Integer
            Dim voltage As Integer
            Dim ctrlRev As Integer
            Dim mechType As Integer
            Dim ds As New DataSet()
            Dim DirectoryPath As String

            ctrlType = Me.ByteValueAt("_nvContType")
            ' Bit &H40 of _nvMflg0 selects the voltage key used in the lookup, 1 when set and 0
            ' when clear.
            If (Me.ByteValueAt("_nvMflg0") And &H40) = &H40 Then
                voltage = 1
            Else
                voltage = 0
            End If
            ctrlRev = Me.ByteValueAt("_nvContRev")
            mechType = Me.ByteValueAt("_nvMechType")


            ' Read Group Info from XML 
            If Path = "" Then
                ' An empty Path means GroupLookup.xml is read from the application startup folder.
                DirectoryPath = System.Windows.Forms.Application.StartupPath
            Else
                DirectoryPath = Path
            End If

            DirectoryPath = System.IO.Path.Combine(DirectoryPath, "GroupLookup.xml")

            Using xr As New System.Xml.XmlTextReader(DirectoryPath)
                ' This keeps the reader from resolving external references named inside
                ' GroupLookup.xml.
                xr.XmlResolver = Nothing
                ds.ReadXml(xr)
            End Using

            ' Set up the filter
            Dim filter As String
            filter = "CtrlRev = '" & ctrlRev & "' and "
            filter &= "CtrlType = '" & ctrlType & "' and "
            filter &= "Voltage = '" & voltage & "' and "
            filter &= "MechByte = '" & mechType & "'"

            ' Create the dataview and assign your datatable to it
            ' then use the rowfilter to filter the data
            Dim dv As DataView
            dv = New DataView()
            ' Only the first table of the file is searched, and only the first matching row is
            ' used.
            dv.Table = ds.Tables(0)
            dv.RowFilter = filter

            If dv.Count > 0 Then
                sGroup = dv.Item(0)("Group").ToString
                blnGroupFoundInFile = True
            Else
                ' With no matching row, the group is the four numbers joined without separators.
                ' Example: rev 3, type 12, voltage 1, mech 5 gives "31215".
                sGroup = CStr(ctrlRev) & CStr(ctrlType) & CStr(voltage) & CStr(mechType)
                blnGroupFoundInFile = False
            End If
            dv = Nothing
            ds.Dispose()

        Catch ex As Exception
            ' Any failure, such as a missing file or no tables, gives "-----". In that case
            ' blnGroupFoundInFile is left as the caller passed it.
            sGroup = "-----"
        End Try

        Return sGroup
    End Function

    Public Overrides Function GetFullOutputTorque() As Double  'CR042F
        Select Case Horsepower
            Case HP.OneFifteenth
                ' These are full-scale torques in oz-in. Any other horsepower gives 0, which also
                ' makes DemandMax 0 in torque mode.
                Return 44

            Case HP.OneTenth
                Return 66

            Case Else
                Return 0
        End Select
    End Function


    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            ' A stored "230v" is displayed as a range, and other voltages are shown as stored.
            If Me.ProgramExpectedVoltage(True) = "230v" Then
                Return "208-230v"
            Else
                Return Me.ProgramExpectedVoltage(True)
            End If
        End Get
    End Property

#End Region

    Public Property DSITimeoutState() As UserMemory.Timeout_Mode
        Get
            Return GetDSITimeout()
        End Get
        Set(ByVal value As UserMemory.Timeout_Mode)
            SetDSITimeout(value)
        End Set
    End Property

    Public Property MaxOffDelay() As Short
        Get
            Return Me.ByteValueAt("_nvDelMax")
        End Get
        Set(ByVal Value As Short)
            ' Only the low 8 bits are stored. Example: 300 stores 44, and -1 stores 255.
            Me.ByteValueAt("_nvDelMax") = Value And &HFF
        End Set
    End Property

    Public Property DSIDemand() As Short  'CR059
        Get
            ' DSIDemand and RescueModeSpeed share the _nvDefDmnd byte, so writing one changes the
            ' other.
            Return Me.ByteValueAt("_nvDefDmnd")
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Or Value > 255 Then
                Throw New UserMemoryException("Demand value out of range.")
            End If
            Me.ByteValueAt("_nvDefDmnd") = Value
        End Set
    End Property


    Public Property OffDelay(ByVal tapNo As Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg0")) >> 4) And &HF)

                Case Tap.T1
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg1")) >> 4) And &HF)

                Case Tap.T2
                    Return CShort((CShort(Me.ByteValueAt("_nvDelFlg2")) >> 4) And &HF)

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Or Value > &HF Then
                Throw New UserMemoryException("OffDelay value out of range.")
            End If
            ' The off delay goes in the high nibble of _nvDelFlg. Example: 15 gives &HF0, and
            ' values above &HF are rejected first so the result fits a byte.
            Dim delay As Byte = Value << 4

            Select Case tapNo
                Case Tap.T0
                    ' The low nibble of _nvDelFlg is kept, and Rotation also reads and writes
                    ' these bytes. Only the top four bits belong to the off delay.
                    Me.ByteValueAt("_nvDelFlg0") = delay Or Me.ByteValueAt("_nvDelFlg0") And &HF

                Case Tap.T1
                    Me.ByteValueAt("_nvDelFlg1") = delay Or Me.ByteValueAt("_nvDelFlg1") And &HF

                Case Tap.T2
                    Me.ByteValueAt("_nvDelFlg2") = delay Or Me.ByteValueAt("_nvDelFlg2") And &HF

                Case Else

            End Select
        End Set
    End Property

#Region "Rescue Mode properties and methods"
    '####################
    Public Property RescueMode() As Boolean
        Get
            ' The flag counts as clear exactly when clearing bit 1 would leave the byte unchanged.
            If Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 1) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.ByteValueAt("_nvMFlg1") = SetBit(Me.ByteValueAt("_nvMFlg1"), 1)
            Else
                Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMFlg1"), 1)
            End If
        End Set
    End Property


    Public Property RescueModeSpeed() As Short 'CR059
        Get
            ' This is the same byte as DSIDemand.
            Return Me.ByteValueAt("_nvDefDmnd")
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Or Value > 255 Then
                Throw New UserMemoryException("Demand value out of range.")
            End If
            Me.ByteValueAt("_nvDefDmnd") = Value
        End Set
    End Property


    '####################
#End Region

    Public Function ProperDemand(ByVal DmndInByte As Short) As Double
        'Description:   Gets the demand value in proper units
        'Inputs:        DmndInByte
        'Outputs:       Demand in proper units.
        'ECMPRG-386 - converted to user memory 
        Select Case RegMode
            Case UserMemory.RegulationMode.CFM
                Return DemandInAirflowUnits(DmndInByte)

            Case UserMemory.RegulationMode.TORQUE
                Return DemandInTorqueUnits(DmndInByte)

            Case UserMemory.RegulationMode.SPEED
                Return DemandInSpeedUnits(DmndInByte)

            ' Outside CFM, torque and speed modes, the raw byte is returned unconverted.
            Case Else
                Return DmndInByte

        End Select
    End Function

    Public Function ProperDemandInByte(ByVal Dmnd As Short) As Short 'CR306
        'Description:   Gets the demand byte value
        'Inputs:        Demand value in proper units
        'Outputs:       Dmnd Byte value
        Select Case RegMode
            Case UserMemory.RegulationMode.CFM
                Return AirflowInByte(Dmnd)

            Case UserMemory.RegulationMode.TORQUE
                Return TorqueInByte(Dmnd)

            Case UserMemory.RegulationMode.SPEED
                ' Dmnd is taken as RPM, and the byte comes from SpeedInByte.
                Return SpeedInByte(Dmnd)

            ' Outside CFM, torque and speed modes, the value is returned unconverted.
            Case Else
                Return Dmnd

        End Select
    End Function

    Public Function DemandInSpeedUnits(ByVal demandInByte As Short) As Double
        'Description:   This function converts the speed demand into RPM units.
        'Inputs:        Speed Demand in Byte
        'Possible Values:   [0-255]
        'Outputs:       Speed Demand in RPM
        Return ((demandInByte / (2 ^ DemandShiftFactor)) * 256 / DemandSpeedFactor * DemandScaleFactor)
    End Function

    Public Function DemandInTorqueUnits(ByVal demandInByte As Short) As Double   'CR679
        ' A zero or negative byte is returned unchanged instead of being divided by the factor.
        If demandInByte > 0 Then
            Return demandInByte / DemandConvFactor
        Else
            Return demandInByte
        End If
    End Function

    Function TorqueInByte(ByVal demand As Short) As Short
        ' The + 0.5 rounds to the nearest byte, and Math.Min caps the result at 255. Example: 33
        ' oz-in at 1/10 HP gives 33 * 3.864 + 0.5 = 128.
        Return Math.Min(CShort(Int((demand * DemandConvFactor) + 0.5F)), &HFFS)
    End Function

    Private ReadOnly Property DemandConvFactor() As Single
        Get
            ' Full scale DemandMax maps to byte 255. Example: 1/10 HP in torque mode has DemandMax
            ' 66, giving a factor of about 3.864, so byte 255 reads back as 66 oz-in.
            Return 255.0F / DemandMax
        End Get
    End Property


    Public Function DemandInAirflowUnits(ByVal demandInByte As Short) As Double  'CR679
        If demandInByte > 0 Then
            Return demandInByte / DemandConvFactor
        Else
            Return demandInByte
        End If
    End Function

    Function AirflowInByte(ByVal demand As Short) As Short      'CR215
        Return Math.Min(CShort(Int((demand * DemandConvFactor) + 0.5F)), &HFFS)
    End Function

    ''' <summary>
    ''' DemandMax is the 100% reference for percent conversion and for DemandConvFactor. In torque
    ''' mode it is 0 for any horsepower other than 1/15 and 1/10.
    ''' </summary>
    Public ReadOnly Property DemandMax() As Short
        Get
            If RegMode = RegulationMode.CFM Then
                Return GetFullOutputAirflow()
            ElseIf RegMode = RegulationMode.SPEED Then 'Speed
                Return 1800
            Else
                Return GetFullOutputTorque()
            End If
        End Get
    End Property

    Public Function ConvertDemand(ByVal value As Single, ByVal fromUnits As UserMemory.UnitsType, ByVal toUnits As UserMemory.UnitsType) As Double
        ' Matching units return here before any RegMode check, so even combinations that would
        ' otherwise throw come back unchanged.
        If toUnits = fromUnits Then Return value

        ' Every conversion passes through English units (CFM or oz-in). Example: 50% torque at
        ' 1/10 HP becomes 33 oz-in, then metric divides that by mNm_to_OzIn_Factor.
        Dim result As Single = ConvertDemandToBaseUnits(value, fromUnits)
        Return ConvertDemandFromBaseUnits(result, toUnits)
    End Function

    Private Function ConvertDemandToBaseUnits(ByVal value As Single, ByVal fromUnits As UserMemory.UnitsType) As Single
        Select Case fromUnits
            Case UnitsType.Percent
                Return (value / 100.0F) * DemandMax
            Case UnitsType.English
                Return value
            ' Metric input is handled only in CFM and torque modes. In speed mode it throws
            ' NotSupportedException.
            Case UnitsType.Metric

                Select Case RegMode
                    Case RegulationMode.CFM
                        'Convert CMH back to CFM
                        Return value / AF_FACTOR_CUBIC_METER_PER_HOUR

                    Case RegulationMode.TORQUE
                        'Convert the Nm demand to OzIn
                        Return value * mNm_to_OzIn_Factor

                    Case Else
                        'Convertion is not supported.
                        Throw New NotSupportedException("Regulation Mode is not supported")
                End Select

            Case Else
                'Convertion is not supported.
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    Private Function ConvertDemandFromBaseUnits(ByVal value As Single, ByVal toUnits As UserMemory.UnitsType) As Single
        Select Case toUnits
            Case UnitsType.Percent
                Return (value / DemandMax) * 100.0F
            Case UnitsType.English
                Return value
            Case UnitsType.Metric
                Select Case RegMode
                    Case RegulationMode.CFM
                        'Convert to CMH
                        Return value * AF_FACTOR_CUBIC_METER_PER_HOUR

                    Case RegulationMode.TORQUE
                        'Convert the demand OzIn to Nm
                        Return value / mNm_to_OzIn_Factor

                    Case Else
                        'Convertion is not supported.
                        Throw New NotSupportedException("Regulation Mode is not supported")
                End Select
            Case Else
                'Convertion is not supported.
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
    End Function

    'CR481MOD
    Private Function GetAirflowDemandMax() As Short
        'Description:   Get maximum demand in airflow units (CFM, CMH),
        '               0 to 65535.  From 100% airflow word.
        'Inputs:        None.
        'Outputs:       GetAirflowDemandMax = demand (16-bit)
        Return CShort(Me.WordValueAt("_nvMaxCFM"))
    End Function

    Private Sub SetAirflowDemandMax(ByVal value As Short)
        'Description:   Set maximum value of demand in airflow units (CFM, CMH).
        '               0 to 65535.  Sets 100% airflow word.
        'Inputs:        value = demand (16-bit)
        'Outputs:       None.
        Me.WordValueAt("_nvMaxCFM") = value
    End Sub
    Private Function GetOutputMode() As Output_Mode
        '(OutputMode)
        'Description:   Return whether output is on or off
        'Inputs:        None
        'Outputs:       GetOutputMode = output status
        'History:       10-23-2002

        If (Me.ByteValueAt("_nvFlg3") And &H3) = 0 Then
            Return Output_Mode.Output_OFF
        Else
            Return Output_Mode.Output_ON
        End If
    End Function
    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        '(OutputMode)
        'Description:   Set output to active(on) or inactive(off)
        'Inputs:        mode = Selected output state
        'Outputs:       None.
        'History:       04-22-2003, 10-23-2002

        Select Case mode
            Case Output_Mode.Output_ON
                ' Output counts as on if either bit 0 or bit 1 of _nvFlg3 is set. Off clears both
                ' bits.
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H3

            Case Output_Mode.Output_OFF  'CR045
                Me.ByteValueAt("_nvFlg3") = _
                    Me.ByteValueAt("_nvFlg3") And Not &H3

        End Select
    End Sub
    Private Function GetDSITimeout() As UserMemory.Timeout_Mode
        'Date:          09-08-08
        'Description:   Return whether DSI timeout is on or off
        'Inputs:        None
        'Outputs:       GetDSITimeout = DSI Timeout status

        If (Me.ByteValueAt("_nvFlg3") And &H10) = 0 Then
            Return Timeout_Mode.Timeout_OFF
        Else
            Return Timeout_Mode.Timeout_ON
        End If
    End Function
    Private Sub SetDSITimeout(ByVal mode As Timeout_Mode)
        'Date:          09-08-08
        'Description:   Set DSI timeout to active(on) or inactive(off)
        'Inputs:        mode = Timeout_Mode
        'Outputs:       None.

        Select Case mode
            Case Timeout_Mode.Timeout_ON
                Me.ByteValueAt("_nvFlg3") = Me.ByteValueAt("_nvFlg3") Or &H10
                ' '(Which bit determines the Timeout State ???)

            Case Timeout_Mode.Timeout_OFF  'CR045
                Me.ByteValueAt("_nvFlg3") = _
                    Me.ByteValueAt("_nvFlg3") And Not &H10

        End Select
    End Sub
    'CR 182 2010
    Public ReadOnly Property DemandSpeedFactor() As Short
        Get
            Return 22          ' Demand Speed Factor
        End Get
    End Property

    Public ReadOnly Property DemandScaleFactor() As Short
        Get
            Return 3          ' Demand Scale Factor
        End Get
    End Property

    Public ReadOnly Property DemandShiftFactor() As Short
        Get
            Return 2          ' number of bits to shift demand by
        End Get
    End Property

End Class
