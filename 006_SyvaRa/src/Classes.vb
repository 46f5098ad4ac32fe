' Converts raw counts and EEPROM parameters into display values for two motor-control product
' variants, and converts airflow and torque values between units. MotorTime splits a count of
' seconds into years, days, hours, minutes and seconds and formats them. The two
' SecondaryUserMemory subclasses zero the inherited EE buffer, choose a read/write window (a byte
' count plus a start address split into high and low bytes) from the requested ReadType, build a
' SecondaryMemoryMap for their product type and then call InitDefaults. Their properties then read
' named parameters through the inherited default indexer and formatting helpers. UnitConverter
' keeps shared lookup tables filled once, stores its maximum in base units, and routes every
' conversion through the base unit of its measurement.
Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib
Public Class MotorTime

    Private Yrs As Integer, Dys As Integer, Hrs As Integer, Mnts As Integer, Scnds As Integer

    Sub New(ByVal TotalSeconds As Integer)
        ' A year is taken as 365.25 days (31557600 seconds); each later step works on the
        ' remainder of the one before. Example: 90061 seconds gives 0 years, 1 day, then 3661
        ' seconds left, so 1 hour, 1 minute and 1 second, shown by ToString as "00-001 01:01:01".
        Yrs = Math.Floor(TotalSeconds / 31557600)
        Dim intRemainder As Double = TotalSeconds Mod 31557600
        Dys = Math.Floor(intRemainder / 86400)
        intRemainder = intRemainder Mod 86400
        Hrs = Math.Floor(intRemainder / 3600)
        intRemainder = intRemainder Mod 3600
        Mnts = Math.Floor(intRemainder / 60)
        intRemainder = intRemainder Mod 60
        Scnds = Math.Floor(intRemainder + 0.5) 'round up
    End Sub

    Private ReadOnly Property Years() As Integer
        Get
            Return Yrs
        End Get
    End Property

    Private ReadOnly Property Days() As Integer
        Get
            Return Dys
        End Get
    End Property

    Private ReadOnly Property Hours() As Integer
        Get
            Return Hrs
        End Get
    End Property

    Private ReadOnly Property Minutes() As Integer
        Get
            Return Mnts
        End Get
    End Property

    Private ReadOnly Property Seconds() As Integer
        Get
            Return Scnds
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' PadLeft only widens a field and never cuts it, so years above 99 print with more than
        ' two digits. Days stay below 366 because of the year remainder, so three digits always
        ' suffice.
        Return Years.ToString.PadLeft(2, "0"c) & "-" & Days.ToString.PadLeft(3, "0"c) & " " & Hours.ToString.PadLeft(2, "0"c) & ":" & Minutes.ToString.PadLeft(2, "0"c) & ":" & Seconds.ToString.PadLeft(2, "0"c)

    End Function

End Class

Public Class SecondaryUserMemory3P0
    Inherits SecondaryUserMemory

    ''' <summary>
    ''' 0x100 is 256 bytes, read from start address 0x0000 for the diagnostic mode.
    ''' </summary>
    Private BytesToReadWriteDiagnostic As Int16 = &H100S 'Read EE from addresses 0000-01FF
    Private BytesToReadWriteFull As Int16 = szEE         'Read half of EE from addresses 0000-07FF
    Private BytesToReadWriteFullShort As Int16 = 512     'Read all of EE from addresses 0000-03FF
    ''' <summary>
    ''' 1792 is 0x700 bytes. Starting at 0x0100 (high byte 1, low byte 0), the window ends at
    ''' 0x07FF.
    ''' </summary>
    Private BytesToReadWriteUserArea As Int16 = 1792     'Read user area from addresses 0100-07FF
    ''' <summary>
    ''' 0x100 bytes from 0x0100 end at 0x01FF.
    ''' </summary>
    Private BytesToReadWriteUserAreaShort As Int16 = &H100S '0100-01FF

    ''' <summary>
    ''' 90 bytes from 0x00A0 end at 0x00F9.
    ''' </summary>
    Public Const BytesToReadWriteControlAndBlockB As Int16 = 90S 'Read control info and bock B for Training
    'Read EE from address 00A0 -00F9 no need to change this

    ' Bytes to read/write from/to EE for Parameter Setting/Resetting (PSR)
    'Copy A: addresses B4-C0
    'Copy B: addresses C6-CB
    Private Const BytesToReadWriteProductionCopyA As Int16 = 13S 'B4-C0
    ''' <summary>
    ''' Both counts match their inclusive ranges: 0xC0 - 0xB4 + 1 = 13 and 0xCB - 0xC6 + 1 = 6.
    ''' </summary>
    Private Const BytesToReadWriteProductionCopyB As Int16 = 6S 'C6-CB
    ''' <summary>
    ''' The count is split into two bytes: high is value \ 256 and low is value And 0xFF. For 13
    ''' this gives high 0 and low 13; for 6 it gives 0 and 6.
    ''' </summary>
    Private Const BytesToReadWriteProductionCopyAHigh As Byte = CByte((BytesToReadWriteProductionCopyA \ &H100S) And &HFFS)
    Private Const BytesToReadWriteProductionCopyBHigh As Byte = CByte((BytesToReadWriteProductionCopyB \ &H100S) And &HFFS)
    Private Const BytesToReadWriteProductionCopyBLow As Byte = CByte(BytesToReadWriteProductionCopyB And &HFFS)

    ' First address to read/write
    Private AddressOffSetLowDiagnostic As Byte = &H0S
    Private AddressOffSetHighDiagnostic As Byte = &H0S
    Private AddressOffSetLowFull As Byte = &H0S
    Private AddressOffSetHighFull As Byte = &H0S
    Private AddressOffSetLowUserArea As Byte = &H0S
    ''' <summary>
    ''' Each start address is high * 256 + low. Here that is 1 * 256 + 0, which is 0x0100, the start
    ''' of the user area.
    ''' </summary>
    Private AddressOffSetHighUserArea As Byte = &H1S
    Private AddressOffSetLowTestByte As Byte = &HFFS
    ''' <summary>
    ''' The test byte sits at 0x07FF, the last address of the full window.
    ''' </summary>
    Private AddressOffSetHighTestByte As Byte = &H7S

    ' Offsets for EE Parameter Setting/Resetting (PSR)
    Private Const AddressOffSetLowProductionCopyA As Byte = &HB4S
    Private Const AddressOffSetHighProductionCopyA As Byte = &H0S
    Private Const AddressOffSetLowProductionCopyB As Byte = &HC6S
    Private Const AddressOffSetHighProductionCopyB As Byte = &H0S

    'Offsets for EE Control and Block B
    Public Const AddressOffSetLowControlAndBlckB As Byte = &HA0S
    Public Const AddressOffSetHighControlAndBlckB As Byte = &H0S

    ''' <summary>
    ''' UserPageByte adds PageNumber once more to BYTES_PER_PAGE * PageNumber, so consecutive pages
    ''' are 16 offsets apart, not 15.
    ''' </summary>
    Private Const BYTES_PER_PAGE As Int16 = 15S

    ''' <summary>
    ''' Product-specific factor handed to the base class through this override; the 5P0 variant
    ''' returns a different value.
    ''' </summary>
    Protected Overrides ReadOnly Property TIME_FACTOR As Double
        Get
            Return 29.82605
        End Get
    End Property

#Region "Constructor"

    Public Sub New()

        ' The no-argument form reads the full window and uses the default empty path.
        Me.New(ReadType.Full)

    End Sub 'no-args constructor

    Public Sub New(ByVal ReadMode As ReadType, Optional ByVal Path As String = "")
        Dim i As Integer
        ' Every element of the inherited EE buffer is cleared before the window is chosen, so
        ' nothing from earlier use remains.
        For i = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next i

        ' Only the three window values depend on ReadMode; the map and the defaults are set up the
        ' same way for every mode.
        Select Case ReadMode
            Case ReadType.DiagnosticInfo
                UserMemoryBytesToReadWrite = BytesToReadWriteDiagnostic
                UserMemoryStartingOffsetLow = AddressOffSetLowDiagnostic
                UserMemoryStartingOffsetHigh = AddressOffSetHighDiagnostic
            Case ReadType.Full
                UserMemoryBytesToReadWrite = BytesToReadWriteFull
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserArea
                UserMemoryBytesToReadWrite = BytesToReadWriteUserArea
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
            Case ReadType.SmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteFullShort
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserAreaSmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteUserAreaShort
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
            Case ReadType.ControlInfoAndBlockB
                ' These literals equal the public BytesToReadWriteControlAndBlockB and
                ' AddressOffSetLowControlAndBlckB constants, so a change to one must also be made
                ' to the other.
                UserMemoryBytesToReadWrite = 90
                UserMemoryStartingOffsetLow = &HA0
                UserMemoryStartingOffsetHigh = &H0
        End Select

        ' The map is built for the ECM_3_0 product with the caller's path before InitDefaults
        ' runs.
        Map = New SecondaryMemoryMap(UserMemory.ProductTypes.ECM_3_0, Path)

        InitDefaults()

    End Sub 'constructor

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property TemperatureMaxRecorded() As String
        Get
            ' The value is looked up by the parameter name "eeMax_temp" and passed through the
            ' inherited temperature validation before it is returned as text.
            Return ValidateTemperature("eeMax_temp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureMaxRecordedTime() As String
        Get
            Return Time("eeTime_mxtmp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureMinRecorded() As String
        Get
            Return ValidateTemperature("eeMin_temp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureMinRecordedTime() As String
        Get

            Return Time("eeTime_mntmp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureLastDataPoint(Slot As DataPointSlots) As String
        Get
            ' ParameterName combines the "eeLast_temp_" prefix with the requested slot to build
            ' the parameter name.
            Return ValidateTemperature(ParameterName("eeLast_temp_", Slot))

        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureLastDataPoint() As String
        Get
            ' With no slot given, the slot reported by LastDataPointSlot is used.
            Return Me.TemperatureLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    Public Overrides ReadOnly Property TotalTimeInCutbackTemperatureInSeconds() As Integer

        Get
            ' Returns the raw seconds for the same parameter that TotalTimeInCutbackTemperature
            ' formats as text.
            Return TotalSeconds("eeTime_tcutb")
        End Get

    End Property

    Public Overrides ReadOnly Property TotalTimeInCutbackTemperature() As String

        Get
            Return Time("eeTime_tcutb")
        End Get

    End Property

    Public ReadOnly Property InputWattsMaxRecorded() As String

        Get

            Return ValidatePower("eeMax_temp")
        End Get

    End Property

    Public ReadOnly Property InputWattsMaxRecordedTime() As String

        Get

            Return Time("eeTime_mxtmp")

        End Get

    End Property

    Public ReadOnly Property InputWattsLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Return ValidatePower(ParameterName("eeLast_temp_", Slot))
        End Get

    End Property

    Public ReadOnly Property InputWattsLastDataPoint() As String
        Get
            Return Me.InputWattsLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    Public ReadOnly Property FlagsLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            ' Converting an enum to String in VB gives its numeric value, so slot 2 reads
            ' "eeLast_time2_L".
            Return Me("eeLast_time" & CType(Slot, String) & "_L")
        End Get

    End Property

    Public ReadOnly Property FlagsLastDataPoint() As String
        Get
            Return Me.FlagsLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    Public ReadOnly Property LastProgrammedByValue() As Byte

        Get
            Return Me("eeProgBy")
        End Get

    End Property

#End Region

#Region "Subroutines"

#Region "Page Key And Page Byte"

    'Page Key
    Public Property PageKey(ByVal PageNumber As Int16) As Int16

        Get
            ' The key name is KeyPrefix followed by a two-digit page number, so page 3 reads
            ' KeyPrefix & "03".
            Return CInt(Me(KeyPrefix & UserPageNumber(PageNumber)))

        End Get

        Set(ByVal Value As Int16)
            ' The EE cell holds one byte, so anything outside 0 to 255 is refused before CByte
            ' could overflow.
            If (Value < &H0S) Or (Value > &HFFS) Then
                Throw New UserMemoryException("PageKey value out of range.")
            End If

            Me(KeyPrefix & UserPageNumber(PageNumber)) = CByte(Value)
        End Set

    End Property


    'Page Byte
    Public Property PageByte(ByVal PageNumber As Int16, ByVal ByteNumber As Int16) As Int16

        Get
            ' PageByte(2, 5) reads "eeUser_37", because 15 * 2 + 2 + 5 = 37.
            Return CInt(Me("eeUser_" & UserPageByte(PageNumber, ByteNumber)))

        End Get

        Set(ByVal Value As Int16)

            If (Value < &H0S) Or (Value > &HFFS) Then
                Throw New UserMemoryException("PageByte value out of range.")
            End If

            Me("eeUser_" & UserPageByte(PageNumber, ByteNumber)) = CByte(Value)
        End Set

    End Property

    Public Function UserPageNumber(ByVal PageNumber As Int16) As String

        ' Numbers below 10 get a leading zero, so page 7 becomes "07" and page 12 stays "12".
        If PageNumber < 10 Then
            Return "0" & Convert.ToString(PageNumber)
        Else
            Return Convert.ToString(PageNumber)
        End If

    End Function

    Public Function UserPageByte(ByVal PageNumber As Int16, ByVal PageByte As Int16) As String

        Dim strOffset As String
        ' This works out to 16 * PageNumber + PageByte. Page 0, byte 3 gives 3, which is padded to
        ' "03".
        Dim intOffset As Int16 = BYTES_PER_PAGE * PageNumber + PageNumber + PageByte

        If intOffset < 10 Then
            strOffset = "0" & Convert.ToString(intOffset)
        Else
            strOffset = Convert.ToString(intOffset)
        End If

        Return strOffset

    End Function

#End Region

    Public Overrides ReadOnly Property HorsePower() As SecondaryUserMemory.HP
        Get
            ' The control type code is cast straight to the HP enum, with no range check here.
            Return CType(ControlType(), SecondaryUserMemory.HP)

        End Get
    End Property

#Region "Production Copy A: PSR Variables Properties"
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Int16
        Get
            Return BytesToReadWriteProductionCopyA
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return BytesToReadWriteProductionCopyAHigh
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            ' Computed at run time with the same split as the high-byte constant: 13 And 0xFF is
            ' 13.
            Return CByte(BytesToReadWriteProductionCopyA And &HFFS)
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return AddressOffSetHighProductionCopyA
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return AddressOffSetLowProductionCopyA
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Int16
        Get
            Return BytesToReadWriteProductionCopyB
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return BytesToReadWriteProductionCopyBHigh
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return BytesToReadWriteProductionCopyBLow
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Return AddressOffSetHighProductionCopyB
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return AddressOffSetLowProductionCopyB
        End Get
    End Property

#End Region

#Region "Control and Block-B "
    Public Overrides ReadOnly Property TestByteStartingOffsetHigh() As Byte
        Get
            Return AddressOffSetHighTestByte
        End Get
    End Property

    Public Overrides ReadOnly Property TestByteStartingOffsetLow() As Byte
        Get
            Return AddressOffSetLowTestByte
        End Get
    End Property

    ''' <summary>
    ''' Backing store for the value chosen by the constructor's Select; setting it afterwards
    ''' changes the window size in place.
    ''' </summary>
    Public Overrides Property UserMemoryBytesToReadWrite() As Short

        Get
            Return m_userMemoryBytesToReadWrite
        End Get

        Set(ByVal value As Short)
            m_userMemoryBytesToReadWrite = value
        End Set

    End Property

    ''' <summary>
    ''' Together with UserMemoryStartingOffsetLow this forms the start address high * 256 + low.
    ''' </summary>
    Public Overrides Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return m_userMemoryStartingOffsetHigh
        End Get
        Set(ByVal value As Byte)
            m_userMemoryStartingOffsetHigh = value
        End Set

    End Property

    Public Overrides Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return m_userMemoryStartingOffsetLow
        End Get
        Set(ByVal value As Byte)
            m_userMemoryStartingOffsetLow = value
        End Set

    End Property

#End Region

    Public Overrides ReadOnly Property BlakBoxType() As Byte
        Get
            ' Returns 0 for this product; the 5P0 variant returns 1.
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleTripLastRecordedTime() As String
        Get

            ' Reads the same "eeTime_mntmp" parameter as TemperatureMinRecordedTime.
            Return Time("eeTime_mntmp")
        End Get
    End Property

#End Region

End Class

Public Class SecondaryUserMemory5P0
    Inherits SecondaryUserMemory

    'Note: the conversion facto for voltage is in the voltagefactor property

    Private VOLTAGE_FACTOR As Double = 0.0625

    ' Bytes to read/write from/to EE for diagnostic info

    Private BytesToReadWriteDiagnostic As Int16 = &H100S      'Read EE from address 00 - 01FF  
    ''' <summary>
    ''' The remaining windows match the 3P0 variant: 0x200 bytes from 0x0000 end at 0x03FF, and
    ''' 0x700 bytes from 0x0100 end at 0x07FF.
    ''' </summary>
    Private BytesToReadWriteFull As Int16 = szEE             'Read half of EE from address 00 - 7FF
    Private BytesToReadWriteFullShort As Int16 = &H200S       'Read EE from address 00 - 3FF  
    Private BytesToReadWriteUserArea As Int16 = &H700S        'Use EE from address 100 - 7FF
    Private BytesToReadWriteUserAreaShort As Int16 = &H100S   'Use EE from address 100 - 1FF

    ' Bytes to read/write from/to EE for Parameter Setting/Resetting (PSR)
    ' Copy A: addresses A0-C3
    ' Copy B: addresses C6-CB
    Private Const BytesToReadWriteProductionCopyA As Int16 = 36S 'A0-C3
    ''' <summary>
    ''' 0xC3 - 0xA0 + 1 = 36 and 0xCB - 0xC6 + 1 = 6.
    ''' </summary>
    Private Const BytesToReadWriteProductionCopyB As Int16 = 6S  'C6-CB
    ''' <summary>
    ''' Here the high and low bytes are written out as literals. They must match the counts above:
    ''' 36 gives high 0 and low 36, and 6 gives high 0 and low 6.
    ''' </summary>
    Private Const BytesToReadWriteProductionCopyAHigh As Byte = 0S
    Private Const BytesToReadWriteProductionCopyALow As Byte = 36S
    Private Const BytesToReadWriteProductionCopyBHigh As Byte = 0S
    Private Const BytesToReadWriteProductionCopyBLow As Byte = 6S

    ' First address to read/write
    Private AddressOffSetLowDiagnostic As Byte = &H0S
    Private AddressOffSetHighDiagnostic As Byte = &H0S
    Private AddressOffSetLowFull As Byte = &H0S
    Private AddressOffSetHighFull As Byte = &H0S
    Private AddressOffSetLowUserArea As Byte = &H0S
    Private AddressOffSetHighUserArea As Byte = &H1S
    Private AddressOffSetLowTestByte As Byte = &HFFS
    Private AddressOffSetHighTestByte As Byte = &H7S

    ' Offsets for EE Parameter Setting/Resetting (PSR)
    Private Const AddressOffSetLowProductionCopyA As Byte = &HA0S
    Private Const AddressOffSetHighProductionCopyA As Byte = &H0S
    Private Const AddressOffSetLowProductionCopyB As Byte = &HC6S
    Private Const AddressOffSetHighProductionCopyB As Byte = &H0S

    Private Const BYTES_PER_PAGE As Int16 = 15S

    Protected Overrides ReadOnly Property TIME_FACTOR As Double
        Get
            ' This product's factor, returned to the base class in place of the 3P0 value.
            Return 25.6
        End Get
    End Property

#Region "Constructors"
    Public Sub New()
        Me.New(ReadType.Full)
    End Sub 'no-args constructor

    Public Sub New(ByVal ReadMode As ReadType, Optional ByVal Path As String = "")
        Dim i As Integer
        For i = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next i

        ' No case here handles ControlInfoAndBlockB, so for that mode and any other unlisted mode
        ' the three window values are left as they were.
        Select Case ReadMode
            Case ReadType.DiagnosticInfo
                UserMemoryBytesToReadWrite = BytesToReadWriteDiagnostic
                UserMemoryStartingOffsetLow = AddressOffSetLowDiagnostic
                UserMemoryStartingOffsetHigh = AddressOffSetHighDiagnostic
            Case ReadType.Full
                UserMemoryBytesToReadWrite = BytesToReadWriteFull
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserArea
                UserMemoryBytesToReadWrite = BytesToReadWriteUserArea
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
            Case ReadType.SmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteFullShort
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserAreaSmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteUserAreaShort
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
        End Select

        ' Same order of setup as the 3P0 constructor, but the map is built for the ECM_5_0
        ' product.
        Map = New SecondaryMemoryMap(UserMemory.ProductTypes.ECM_5_0, Path)

        InitDefaults()

    End Sub 'constructor

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property TemperatureMaxRecorded() As String
        Get
            Return ValidateTemperature("eeMax_temp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureMaxRecordedTime() As String
        Get
            Return Time("eeTime_mxtmp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureMinRecorded() As String
        Get
            Return ValidateTemperature("eeMin_temp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureMinRecordedTime() As String
        Get
            Return Time("eeTime_mntmp")
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureLastDataPoint(Slot As DataPointSlots) As String
        Get
            Return ValidateTemperature(ParameterName("eeLast_temp_", Slot))
        End Get
    End Property

    Public Overrides ReadOnly Property TemperatureLastDataPoint() As String
        Get
            Return Me.TemperatureLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    Public Overrides ReadOnly Property TotalTimeOver100PctPower() As String
        Get
            ' Band 1 and band 2 are read as times through the same formatter used for the
            ' temperature timestamps.
            Return Time("eeTiminband1")
        End Get
    End Property

    Public Overrides ReadOnly Property TotalTimeOver60PctPower() As String
        Get
            Return Time("eeTiminband2")
        End Get
    End Property

    Public Overrides ReadOnly Property TotalWindowWatchdogShutdownEvents() As String
        Get
            ' Event counts come from the inherited Count helper; the open-phase and reverse-start
            ' counts below use WordValueAt.
            Return Count("eeWwdg_count")
        End Get
    End Property

    Public Overrides ReadOnly Property ThermalShockCount() As String
        Get
            Return Count("eeThm_shock")
        End Get
    End Property

    Public Overrides ReadOnly Property OpenPhaseDetectCount() As String
        Get
            Return WordValueAt("eeOpenP_count")
        End Get
    End Property

    Public Overrides ReadOnly Property ReverseStartAttemptCount() As String
        Get
            Return WordValueAt("eeRev_count")
        End Get
    End Property

    ''' <summary>
    ''' Each slot has its own fixed parameter name; unlike the slot-indexed properties, no name is
    ''' built here.
    ''' </summary>
    Public Overrides ReadOnly Property Slot0DataPointTimestamp() As String
        Get
            Return Me.Time("eeLast_time0")
        End Get
    End Property

    Public Overrides ReadOnly Property Slot1DataPointTimestamp() As String
        Get
            Return Me.Time("eeLast_time1")
        End Get
    End Property

    Public Overrides ReadOnly Property Slot2DataPointTimestamp() As String
        Get
            Return Me.Time("eeLast_time2")
        End Get
    End Property

    Public Overrides ReadOnly Property Slot3DataPointTimestamp() As String
        Get
            Return Me.Time("eeLast_time3")
        End Get
    End Property

    Public Overrides ReadOnly Property TotalTimeInCutbackTemperature() As String

        Get
            Return Time("eeTime_tcutb")
        End Get

    End Property

    Public Overrides ReadOnly Property TotalTimeInCutbackTemperatureInSeconds() As Integer

        Get
            Return TotalSeconds("eeTime_tcutb")
        End Get

    End Property

#End Region

#Region "Subroutines"
#Region "Page Key And Page Byte"

    'Page Key

    Public Property PageKey(ByVal PageNumber As Int16) As Int16

        Get
            ' The name rules and the 0 to 255 check are the same as in the 3P0 variant: key names
            ' use a two-digit page, and user bytes sit at 16 * page + byte.
            Return CInt(Me(KeyPrefix & UserPageNumber(PageNumber)))

        End Get

        Set(ByVal Value As Int16)

            If (Value < &H0S) Or (Value > &HFFS) Then
                Throw New UserMemoryException("PageKey value out of range.")
            End If

            Me(KeyPrefix & UserPageNumber(PageNumber)) = CByte(Value)

        End Set

    End Property

    'Page Byte
    Public Property PageByte(ByVal PageNumber As Int16, ByVal ByteNumber As Int16) As Int16

        Get
            Return CInt(Me("eeUser_" & UserPageByte(PageNumber, ByteNumber)))
        End Get

        Set(ByVal Value As Int16)

            If (Value < &H0S) Or (Value > &HFFS) Then
                Throw New UserMemoryException("PageByte value out of range.")
            End If

            Me("eeUser_" & UserPageByte(PageNumber, ByteNumber)) = CByte(Value)

        End Set

    End Property

    Public Function UserPageNumber(ByVal PageNumber As Int16) As String

        If PageNumber < 10 Then
            Return "0" & Convert.ToString(PageNumber)
        Else
            Return Convert.ToString(PageNumber)
        End If
    End Function

    Public Function UserPageByte(ByVal PageNumber As Int16, ByVal PageByte As Int16) As String

        Dim strOffset As String
        Dim intOffset As Int16 = BYTES_PER_PAGE * PageNumber + PageNumber + PageByte

        If intOffset < 10 Then
            strOffset = "0" & Convert.ToString(intOffset)
        Else
            strOffset = Convert.ToString(intOffset)
        End If

        Return strOffset

    End Function
#End Region

    Public Overrides ReadOnly Property HorsePower() As SecondaryUserMemory.HP
        Get
            ' Only control codes 3 to 6 map to a horsepower. Any other code throws
            ' InvalidEnumArgumentException, whereas the 3P0 variant casts the code without
            ' checking.
            Select Case ControlType()
                Case 3
                    Return SecondaryUserMemory.HP.OneThird
                Case 4
                    Return SecondaryUserMemory.HP.OneHalf
                Case 5
                    Return SecondaryUserMemory.HP.ThreeQuarter
                Case 6
                    Return SecondaryUserMemory.HP.One
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
    End Property

#Region "Production Copy A: PSR Variables Properties"
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Int16
        Get
            Return BytesToReadWriteProductionCopyA
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return BytesToReadWriteProductionCopyAHigh
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return BytesToReadWriteProductionCopyALow
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return AddressOffSetHighProductionCopyA
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return AddressOffSetLowProductionCopyA
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Int16
        Get
            Return BytesToReadWriteProductionCopyB
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return BytesToReadWriteProductionCopyBHigh
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return BytesToReadWriteProductionCopyBLow
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Return AddressOffSetHighProductionCopyB

        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return AddressOffSetLowProductionCopyB
        End Get
    End Property

#End Region

#Region "Control and Block-B "
    Public Overrides ReadOnly Property TestByteStartingOffsetHigh() As Byte
        Get
            Return AddressOffSetHighTestByte
        End Get
    End Property

    Public Overrides ReadOnly Property TestByteStartingOffsetLow() As Byte
        Get
            Return AddressOffSetLowTestByte
        End Get
    End Property

    Public Overrides Property UserMemoryBytesToReadWrite() As Short

        Get
            Return m_userMemoryBytesToReadWrite
        End Get

        Set(ByVal value As Short)
            m_userMemoryBytesToReadWrite = value
        End Set

    End Property

    Public Overrides Property UserMemoryStartingOffsetHigh() As Byte

        Get
            Return m_userMemoryStartingOffsetHigh
        End Get

        Set(ByVal value As Byte)
            m_userMemoryStartingOffsetHigh = value
        End Set

    End Property

    Public Overrides Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return m_userMemoryStartingOffsetLow
        End Get
        Set(ByVal value As Byte)

            m_userMemoryStartingOffsetLow = value

        End Set
    End Property
#End Region

    Public Overrides Function Voltage(Volts As Integer) As Integer
        ' CInt rounds half to even, so 200 * 0.0625 = 12.5 becomes 12 and 216 * 0.0625 = 13.5
        ' becomes 14.
        Return CInt(Volts * VOLTAGE_FACTOR)
    End Function

    Public Overrides ReadOnly Property BlakBoxType() As Byte
        Get
            Return 1
        End Get
    End Property

    Protected Overrides ReadOnly Property VoltageFactor() As Double
        Get
            Return VOLTAGE_FACTOR
        End Get
    End Property

    Public Overrides ReadOnly Property TotalOutOfPositionEvents(Optional intBlakBoxType As Integer = 0) As String

        Get

            ' The count is read through ThreeByteValueAt, starting from the parameter named
            ' "eeOOP_count_L".
            Return ThreeByteValueAt("eeOOP_count_L")

        End Get

    End Property

    Public Overrides ReadOnly Property PassMarksOld As Byte
        Get
            ' A constant 255 for this product rather than a value read from memory.
            Return 255
        End Get
    End Property
#End Region

End Class

Public Class UnitConverter

    ''' <summary>
    ''' The shared tables are filled once by the shared constructor and read by every instance: base
    ''' unit per measurement, factor per unit relative to its base, measurement per unit, and
    ''' display text per unit.
    ''' </summary>
    Private Shared _baseUnits As New Hashtable()
    Private Shared _unitToMeasurement As New Hashtable()
    Private Shared _factors As New Hashtable()
    Private Shared _unitStrings As New Hashtable()

    Shared Sub New()
        _baseUnits.Add(MeasurementType.Airflow, UnitOfMeasure.CubicFeetPerMin)
        _baseUnits.Add(MeasurementType.Torque, UnitOfMeasure.OunceFeet)
        _factors.Add(UnitOfMeasure.CubicFeetPerMin, 1)
        ' Factors are given as base units per one unit, so 10 m^3/hr * 0.5885815 gives about 5.886
        ' ft^3/min, and 2 Nm * 11.801 gives 23.602 oz-ft.
        _factors.Add(UnitOfMeasure.CubicMetersPerHour, 0.5885815185403178)
        _factors.Add(UnitOfMeasure.OunceFeet, 1)
        _factors.Add(UnitOfMeasure.NewtonMeters, 11.801)
        _unitToMeasurement.Add(UnitOfMeasure.CubicFeetPerMin, MeasurementType.Airflow)
        _unitToMeasurement.Add(UnitOfMeasure.CubicMetersPerHour, MeasurementType.Airflow)
        _unitToMeasurement.Add(UnitOfMeasure.OunceFeet, MeasurementType.Torque)
        _unitToMeasurement.Add(UnitOfMeasure.NewtonMeters, MeasurementType.Torque)
        _unitStrings.Add(UnitOfMeasure.CubicFeetPerMin, "ft^3/min")
        _unitStrings.Add(UnitOfMeasure.CubicMetersPerHour, "m^3/hr")
        _unitStrings.Add(UnitOfMeasure.OunceFeet, "oz-ft")
        _unitStrings.Add(UnitOfMeasure.NewtonMeters, "Nm")
        ' PercentOfMax and RPM have display strings but no factor and no measurement entry.
        _unitStrings.Add(UnitOfMeasure.PercentOfMax, "%")
        _unitStrings.Add(UnitOfMeasure.RPM, "RPM")

    End Sub

    Public Enum MeasurementType
        NotSpecified
        Torque
        Airflow
    End Enum

    Public Enum UnitOfMeasure
        DefaultUnit
        PercentOfMax
        CubicFeetPerMin
        CubicMetersPerHour
        OunceFeet
        NewtonMeters
        RPM
    End Enum

    ''' <summary>
    ''' Holds DefaultUnit until resolved; the RefUnits getter swaps DefaultUnit for the
    ''' measurement's base unit.
    ''' </summary>
    Private _measurementType As MeasurementType = MeasurementType.NotSpecified
    Private _refUnits As UnitOfMeasure = UnitOfMeasure.DefaultUnit
    ''' <summary>
    ''' Always held in base units, whatever RefUnits is, and meaningful only after _maxIsSet becomes
    ''' True.
    ''' </summary>
    Private _maxValue As Double = 0
    Private _maxIsSet As Boolean = False


    Public Sub New(measurement As MeasurementType, Optional refUnits As UnitOfMeasure = UnitOfMeasure.DefaultUnit)

        _measurementType = measurement

        ' DefaultUnit and PercentOfMax are kept as given. Any other unit must belong to the
        ' measurement, or it falls back to DefaultUnit. For example, Torque with
        ' CubicMetersPerHour ends up reporting OunceFeet.
        If refUnits = UnitOfMeasure.DefaultUnit OrElse refUnits = UnitOfMeasure.PercentOfMax Then
            _refUnits = refUnits
        ElseIf _unitToMeasurement.Item(refUnits) <> measurement Then
            _refUnits = UnitOfMeasure.DefaultUnit
        Else
            _refUnits = refUnits
        End If

    End Sub

    Public Property Measurement As MeasurementType
        Get
            Measurement = _measurementType
        End Get
        Set(ByVal value As MeasurementType)
            ' Changing the measurement does not re-check _refUnits, which is validated only in the
            ' constructor.
            _measurementType = value
        End Set
    End Property

    Public Property RefUnits As UnitOfMeasure
        Get
            If _refUnits = UnitOfMeasure.DefaultUnit Then
                ' Assigning to the property name sets its return value; the base unit is looked up
                ' from the current measurement.
                RefUnits = CInt(_baseUnits.Item(Measurement))
            Else
                RefUnits = _refUnits
            End If
        End Get
        Set(ByVal value As UnitOfMeasure)
            _refUnits = value
        End Set
    End Property

    Public Property MaxValue As Double
        Get
            ' Reading before any set throws, so callers must assign MaxValue before reading it or
            ' converting to or from PercentOfMax.
            If Not _maxIsSet Then
                Throw New InvalidOperationException("MaxValue must be set before trying to read it")
            Else
                ' The stored base-unit maximum is converted back into RefUnits on every read. A
                ' maximum set as 10 Nm is stored as 118.01 oz-ft and read back as 10 Nm.
                Return Convert(_maxValue, CInt(_baseUnits(Measurement)), RefUnits)
            End If
        End Get
        Set(value As Double)
            ' The incoming value is in RefUnits and is converted to base units for storage;
            ' _maxIsSet is raised only after that conversion succeeds.
            _maxValue = Convert(value, RefUnits, CInt(_baseUnits(Measurement)))
            _maxIsSet = True
        End Set
    End Property

    Public Shared ReadOnly Property UnitString(units As UnitOfMeasure) As String
        Get
            ' Units with no entry, such as DefaultUnit, give an empty string instead of an error.
            If _unitStrings.Contains(units) Then
                Return CStr(_unitStrings.Item(units))
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public Function Convert(inValue As Double, inUnits As UnitOfMeasure, outUnits As UnitOfMeasure) As Double

        ' DefaultUnit on either side is first resolved to the measurement's base unit, so the
        ' checks below never see it.
        If inUnits = UnitOfMeasure.DefaultUnit Then
            inUnits = CInt(_baseUnits(Measurement))
        End If

        If outUnits = UnitOfMeasure.DefaultUnit Then
            outUnits = CInt(_baseUnits(Measurement))
        End If

        ' PercentOfMax needs a maximum but skips the measurement check. Every other unit must map
        ' to the converter's measurement, or ArgumentException is thrown.
        If inUnits = UnitOfMeasure.PercentOfMax Then
            If Not _maxIsSet Then
                Throw New ArgumentException("The MaxValue property must be set before converting to/from PercentOfMax units")
            End If
        ElseIf _unitToMeasurement(inUnits) <> Measurement Then
            Throw New ArgumentException("Input units to conversion do not match the converter measurement category")
        End If

        If outUnits = UnitOfMeasure.PercentOfMax Then
            If Not _maxIsSet Then
                Throw New ArgumentException("The MaxValue property must be set before converting to/from PercentOfMax units")
            End If
        ElseIf _unitToMeasurement(outUnits) <> Measurement Then
            Throw New ArgumentException("Output units to conversion are not compatible with the converter measurement category")
        End If

        Dim factoredValue As Double
        Dim adjustedValue As Double

        ' Step one brings the input to base units. Percent is scaled against the base-unit
        ' maximum, so 50 percent of a 236.02 oz-ft maximum gives 118.01 oz-ft.
        If inUnits = UnitOfMeasure.PercentOfMax Then
            adjustedValue = inValue / 100 * _maxValue
        Else
            adjustedValue = inValue * _factors(inUnits)
        End If

        If outUnits = UnitOfMeasure.PercentOfMax Then
            ' Step two leaves base units. Continuing the example, 118.01 / 11.801 gives 10 Nm. If
            ' the maximum is zero, the Double division gives infinity or NaN instead of throwing.
            factoredValue = adjustedValue / _maxValue * 100
        Else
            factoredValue = adjustedValue / _factors(outUnits)
        End If

        Return factoredValue

    End Function

End Class
