' Keeps a 2048-byte image of a controller's secondary memory in m_vEE and reads or writes it
' either by raw address or by parameter name, with Map (a SecondaryMemoryMap) turning names into
' offsets, sizes, defaults, reset and display rules and valid ranges. Multi-byte fields are
' little-endian, and the indexers raise UserMemoryException for out-of-range addresses. Conversion
' functions turn raw counts into volts, percentages, seconds, Celsius and text, and the Validate
' functions return the map's range text instead when a value falls outside its bounds. Subclasses
' supply area offsets and lengths, conversion factors and the properties left returning Nothing
' here, and Map must be set before any name-based call.
Option Strict On
Imports ECM_Toolbox_Exception_Lib

''' <summary>
''' Abstract: a concrete subclass decides where the user area and the two production copies sit and
''' how long they are, and the shared code below reads those through the MustOverride properties.
''' </summary>
Public MustInherit Class SecondaryUserMemory
    'have option compare of compiler settings set to BINARY

#Region "Public Enumerations"

    ''' <summary>
    ''' ControlMfrDate appends each member's number to "eeMfrDate", so Char0 through Char5 select
    ''' the parameters eeMfrDate0 through eeMfrDate5.
    ''' </summary>
    Public Enum IncktDateCodeChars As Integer
        Char0 = 0
        Char1 = 1
        Char2 = 2
        Char3 = 3
        Char4 = 4
        Char5 = 5
    End Enum

    ''' <summary>
    ''' Slot0 to Slot3 name the four stored data-point sets; ParameterName folds the negative
    ''' members onto the same suffixes, -1 to 3, -2 to 2 and -3 to 1, so a negative slot counts back
    ''' from position 4.
    ''' </summary>
    Public Enum DataPointSlots As Integer
        SlotN3 = -3
        SlotN2 = -2
        SlotN1 = -1
        Slot0 = 0
        Slot1 = 1
        Slot2 = 2
        Slot3 = 3
    End Enum

    ''' <summary>
    ''' Type returned by HorsePower; the numbers are not sequential, so every member must keep its
    ''' explicit value.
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

    ''' <summary>
    ''' Members after DiagnosticInfo take implicit consecutive values (Full is 1, ProfileArea is 5,
    ''' ControlInfoAndBlockB is 11), so inserting or reordering a member changes the number of every
    ''' member after it.
    ''' </summary>
    Public Enum ReadType As Integer
        'outdated:
        DiagnosticInfo = 0
        Full
        UserArea
        'outdated:
        SmallChip
        UserAreaSmallChip
        'new:
        ProfileArea
        ProfileAreaPreload
        ProfileAreaCustomer
        ProfileAreaSmallChip
        ProfileAreaPreloadSmallChip
        ProfileAreaCustomerSmallChip
        ControlInfoAndBlockB        'SmallChip
    End Enum

#End Region

#Region "Constants"


    ''' <summary>
    ''' Full equals szEE, and the 1792-byte user area starting at offset 256 ends exactly at byte
    ''' 2047, the last byte of m_vEE.
    ''' </summary>
    Protected Const BytesToReadWriteDiagnostic As Short = 256
    Protected Const BytesToReadWriteFull As Short = 2048
    Protected Const BytesToReadWriteFullShort As Short = 512
    Protected Const BytesToReadWriteUserArea As Short = 1792
    Protected Const BytesToReadWriteUserAreaShort As Short = 256

    ''' <summary>
    ''' Offsets are split into a high and a low byte, combined as high * 256 + low; the user-area
    ''' pair gives 0x0100, which is 256.
    ''' </summary>
    Protected Const AddressOffSetLowDiagnostic As Byte = &H0
    Protected Const AddressOffSetHighDiagnostic As Byte = &H0
    Protected Const AddressOffSetLowFull As Byte = &H0
    Protected Const AddressOffSetHighFull As Byte = &H0
    Protected Const AddressOffSetLowUserArea As Byte = &H0
    Protected Const AddressOffSetHighUserArea As Byte = &H1

    ''' <summary>
    ''' High 0x07 and low 0xFF combine to 2047, the final byte of the 2048-byte image.
    ''' </summary>
    Protected Const AddressOffSetLowTestByte As Byte = &HFF
    Protected Const AddressOffSetHighTestByte As Byte = &H7


    ''' <summary>
    ''' Default multiplier behind the overridable VoltageFactor; a raw reading of 1000 gives 401.2,
    ''' which Voltage rounds to 401.
    ''' </summary>
    Protected Const VOLTAGE_FACTOR As Double = 0.4012
    ''' <summary>
    ''' With a denominator of 1, the division in PowerInWatts leaves its value unchanged.
    ''' </summary>
    Private Const POWER_FACTOR_DENOMINATOR As Double = 1
    Private Const POWER_FACTOR As Short = 1
    ' Starting with 01/09 release of protocol spec different temperatures are returned.  This parameter needs to be global (changes with information in response)
    Protected TEMPERATURE_FACTOR_DENOMINATOR As Double = 353.08
    Protected Const TEMPERATURE_FACTOR As Short = 1070

    ''' <summary>
    ''' Sizes m_vEE: the array is declared with upper bound szEE - 1, so valid addresses run from 0
    ''' to 2047.
    ''' </summary>
    Protected Const szEE As Integer = 2048
    Protected Const PCT_FORMAT As String = "0.00"
    ''' <summary>
    ''' Two-digit zero-padded format used by ControlManufacturedDate, so a byte value of 7 shows as
    ''' 07.
    ''' </summary>
    Protected Const DT_FORMAT As String = "00"

    Public Const KeyPrefix As String = "eeUserKey_" ' ee% user is Int16, ee& is Int32
    Public Const BytePrefix As String = "eeUser_" ' ee% user is Int16, ee& is Int32
    Public Const ZALVOLORBytePrefix As String = "eePreload_" ' ee% user is Int16, ee& is Int32
    ''' <summary>
    ''' Alias: UserBytePrefix always holds the same text as BytePrefix.
    ''' </summary>
    Public Const UserBytePrefix As String = BytePrefix
#End Region

#Region "Protected Members"

    ''' <summary>
    ''' The whole memory image; every accessor reads and writes this one array, so anything written
    ''' here is seen at once by every property that reads the same offset.
    ''' </summary>
    Protected m_vEE(szEE - 1) As Byte
    ''' <summary>
    ''' Resolves parameter names for every name-based member; it is not assigned anywhere in this
    ''' class, and those members fail while it is Nothing.
    ''' </summary>
    Protected Map As SecondaryMemoryMap

    Protected m_firmware As String

    Protected m_userMemoryBytesToReadWrite As Short 'We do not specify the number of bytes we want to write...it comes from ECMParameters(ReadType).EEPromReadWrite...
    Protected m_userMemoryStartingOffsetHigh As Byte
    Protected m_userMemoryStartingOffsetLow As Byte

#End Region

#Region "Abstract Members"

    ''' <summary>
    ''' GetUsedMemoryBlocks uses the user-area count and both offset bytes; RawBytes and
    ''' MemoryContentsAreValid use only the byte count.
    ''' </summary>
    Public MustOverride Property UserMemoryBytesToReadWrite() As Short
    Public MustOverride Property UserMemoryStartingOffsetLow() As Byte
    Public MustOverride Property UserMemoryStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property TestByteStartingOffsetLow() As Byte
    Public MustOverride ReadOnly Property TestByteStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyABytesToReadWrite() As Short
    Public MustOverride ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
    Public MustOverride ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
    Public MustOverride ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
    Public MustOverride ReadOnly Property TotalTimeInCutbackTemperature() As String
    Public MustOverride ReadOnly Property HorsePower() As SecondaryUserMemory.HP

#End Region

    ''' <summary>
    ''' Protected, so only subclasses construct; the constructor neither sets Map nor fills m_vEE.
    ''' </summary>
    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Seconds represented by one count of a 24-bit time counter; TimeInSeconds multiplies by it,
    ''' and a subclass may override it for a different tick.
    ''' </summary>
    Protected Overridable ReadOnly Property TIME_FACTOR() As Double
        Get
            Return 29.82605
        End Get
    End Property

    ''' <summary>
    ''' Walks the user area in 16-byte blocks, growing a run while blocks hold any non-0xFF byte and
    ''' emitting it as one block when an unused block ends it. Example with the area at 256: blocks
    ''' at 256 and 272 used and 288 unused give a block (256, 32), and scanning resumes at 304,
    ''' skipping the unused block already tested.
    ''' </summary>
    Public Function GetUsedMemoryBlocks() As List(Of SecondaryMemoryBlock)
        ' Produce a list of blocks of secondary memory that have non-0xFF data.
        ' (Can be used to decide which areas to write when programming, for example.)
        GetUsedMemoryBlocks = New List(Of SecondaryMemoryBlock)

        Dim eeLength As Integer = UserMemoryBytesToReadWrite
        ' Example: high 0x01 and low 0x00 give 256 + 0 = 256.
        Dim eeOffset As Short = CShort((CShort(UserMemoryStartingOffsetHigh) << 8) + CShort(UserMemoryStartingOffsetLow))
        Dim offToTest As Short = eeOffset
        Dim candidateLength As Short = 0

        ' offToTest + candidateLength is the start of the block about to be tested, so the loop
        ' ends once that start reaches the end of the area.
        While offToTest + candidateLength < eeOffset + eeLength
            If IsBlockUsed(CShort(offToTest + candidateLength), 16) Then ' Known, probably incorrect, assumption:  In our secondary memory, all blocks are the same length, but there are blocks that are not used
                candidateLength += CShort(16)
            Else
                If candidateLength > 0 Then
                    ' Add this block and reset:
                    GetUsedMemoryBlocks.Add(New SecondaryMemoryBlock(offToTest, candidateLength))
                    '  a little suspicious: all blocks are the same number of bytes:
                    offToTest = CShort(offToTest + candidateLength + 16)
                    candidateLength = 0
                Else
                    ' Nothing to add, try next block:
                    offToTest = CShort(offToTest + 16)
                End If
            End If
        End While

        ' A run that reaches the end of the area has no unused block after it to trigger the add
        ' inside the loop, so it is added here.
        If candidateLength > 0 Then
            GetUsedMemoryBlocks.Add(New SecondaryMemoryBlock(offToTest, candidateLength))
        End If
    End Function

    ''' <summary>
    ''' Reads go through ByteValueAt, so a block reaching past byte 2047 throws UserMemoryException
    ''' rather than returning a result.
    ''' </summary>
    Private Function IsBlockUsed(ByVal offset As Short, ByVal length As Short) As Boolean
        ' See if any byte of data at a certain offset and length are NOT 0xff.
        ' Yes, return true (strings have at least one byte used); no, return false (the string is all 0xFF).
        For i As Short = 0 To CShort(length - 1)
            If ByteValueAt(offset + i) <> &HFF Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds six base-36 digits by splitting the value into four bytes and adding each byte times
    ''' the base-36 digits of its place value: 16777216 is 9,35,21,13,28 in base 36, 65536 is
    ''' 1,14,20,16 and 256 is 7,4, which are exactly the coefficients in T(4) down to T(0). Carries
    ''' then push any place above 35 into the next one.
    ''' </summary>
    Public Shared Function HextoBase36(ByVal Hexval As Long) As String
        'Converts 32 bit Hex value to base 36 number to display all EE Data
        Dim i, j As Short
        Dim T(5) As Integer
        Dim Q, B As Byte
        Dim C As Byte
        Dim A As Byte
        Dim D As Byte
        Dim S As Byte

        Try
            HextoBase36 = ""
            ' And &H7F000000 drops bit 31, so when bit 31 is set or the input is negative the sign
            ' bit is put back as 128 in the top byte.
            If Hexval < 0 OrElse (Hexval And &H80000000L) <> 0 Then
                S = CByte((Hexval And &H7F000000) / 16777216 + 128)
            Else
                S = CByte((Hexval And &H7F000000) / 16777216)
            End If
            ' C, Q and B are bits 16-23, 8-15 and 0-7; each division is exact because the masked
            ' value is a multiple of the divisor.
            C = CByte((Hexval And &HFF0000) / 65536)
            Q = CByte((Hexval And &HFF00) / 256)
            B = CByte(Hexval And &HFF)
            T(4) = S * 9
            T(3) = S * 35 + C * 1
            T(2) = S * 21 + C * 14
            T(1) = S * 13 + C * 20 + Q * 7
            T(0) = S * 28 + C * 16 + Q * 4 + B
            ' Carry pass from the least significant place upward; T(5) starts at 0, only collects
            ' the carry from T(4) and is never reduced mod 36 itself. Example: Hexval 36 gives
            ' T(0) = 36, which becomes 0 with a carry of 1, so the output is 000010.
            For i = 0 To 4
                D = CByte(Int(T(i) / 36))
                T(i) = T(i) Mod 36
                T(i + 1) = T(i + 1) + D
            Next
            ' Emits the most significant place first; 0-9 map to codes 48-57 and 10-35 skip the
            ' seven codes between '9' and 'A', so 35 becomes 48 + 35 + 7 = 90, which is 'Z'.
            For j = 5 To 0 Step -1
                A = CByte(T(j) + 48)
                If A > 57 Then A += CByte(7)
                HextoBase36 = HextoBase36 & Chr(A)
            Next
        Catch ex As Exception
            ' Any conversion error in the steps above, such as a CByte overflow while carrying,
            ' returns this fixed text instead of throwing.
            HextoBase36 = "000000"
        End Try
    End Function

    ''' <summary>
    ''' Produces an eight-character binary string, most significant bit first, after clamping the
    ''' argument to 0-255. Example: 5 gives 00000101, and 300 is clamped to 255, giving 11111111.
    ''' </summary>
    Public Shared Function DecToBin(ByVal Arg As Short) As String
        Dim Remainder As Integer
        Dim BitValue As Integer
        Dim m_String As String
        m_String = ""
        If (Arg > 255) Then Arg = 255
        If (Arg < 0) Then Arg = 0
        For BitValue = 7 To 0 Step -1
            ' After the earlier subtractions the quotient by 2^BitValue is always 0 or 1; the next
            ' line removes that bit's weight from Arg.
            Remainder = CShort(Math.Floor(Arg / 2 ^ BitValue))
            m_String &= Trim(Convert.ToString(Remainder))
            Arg = CShort(Arg - Remainder * (2 ^ BitValue))
        Next BitValue
        DecToBin = m_String
    End Function

    ''' <summary>
    ''' Yes/No text used by every pass-mark property below.
    ''' </summary>
    Public Shared Function BooleanToWord(ByVal BooleanValue As Boolean) As String
        BooleanToWord = "No"
        If BooleanValue = True Then BooleanToWord = "Yes"
    End Function

#Region "Conversion Functions"

    ''' <summary>
    ''' Adds TEMPERATURE_FACTOR, divides by the instance denominator and rounds with CInt, which
    ''' rounds halves to even. Example with the default 353.08: Temp 2460 gives 3530 / 353.08 =
    ''' 9.998, returned as 10.
    ''' </summary>
    Public Overridable Function TemperatureInCelsius(ByVal Temp As Long) As Integer
        'Short circuit event:  Temp   Temp In C
        '                       0      -1070
        '                      38         0
        '                     436         1
        '                    1577         4
        '                    2011         5
        '             Step=       373.2           this is defined by the xfer function, y=mx+b
        '         373.2C = 1 LSB                  for every 1 bit change in temp, it changes the resolution 0.95 degrees C

        Return CInt((Temp + TEMPERATURE_FACTOR) / Me.TEMPERATURE_FACTOR_DENOMINATOR)
    End Function

    ''' <summary>
    ''' Scales through VoltageFactor, so a subclass can change the multiplier without overriding
    ''' this method.
    ''' </summary>
    Public Overridable Function Voltage(ByVal Volts As Integer) As Integer
        Return CInt(Volts * VoltageFactor)
    End Function

    ''' <summary>
    ''' Reads the bytes named TimeParam_H, _M and _L through the default indexer and joins them into
    ''' a 24-bit count, high byte first. Example: H = 0, M = 1, L = 2 give 256 + 2 = 258. The result
    ''' is the raw count; only TimeInSeconds applies TIME_FACTOR.
    ''' </summary>
    Public Function TotalSeconds(ByVal TimeParam As String) As Integer
        Return (CInt(Me(TimeParam & "_H")) << 16) + (CInt(Me(TimeParam & "_M")) << 8) + CInt(Me(TimeParam & "_L"))
    End Function

    ''' <summary>
    ''' Converts a raw counter value to seconds; with the default factor 100 counts give 2982.605
    ''' seconds.
    ''' </summary>
    Public Function TimeInSeconds(ByVal Time As Integer) As Double
        Return Time * Me.TIME_FACTOR
    End Function

    ''' <summary>
    ''' Chains TotalSeconds, TimeInSeconds and a CInt rounding into MotorTime, so each time property
    ''' below needs only the parameter's base name.
    ''' </summary>
    Public Function Time(ByVal TimeParam As String) As String
        Return New MotorTime(CInt(TimeInSeconds(TotalSeconds(TimeParam)))).ToString()
    End Function

    ''' <summary>
    ''' Same 24-bit _H/_M/_L composition as TotalSeconds, returned as decimal text without any
    ''' scaling.
    ''' </summary>
    Public Function Count(ByVal CountParam As String) As String
        Return Convert.ToString((CInt(Me(CountParam & "_H")) << 16) + (CInt(Me(CountParam & "_M")) << 8) + CInt(Me(CountParam & "_L")))
    End Function

    ''' <summary>
    ''' Treats 65535 as full demand; 32768 gives 50.0008, rounded to 50.
    ''' </summary>
    Public Function DemandAsPercent(ByVal Torque As Integer) As Integer
        Return CInt(Math.Round((Torque / 65535.0) * 100.0))
    End Function

    ''' <summary>
    ''' With a denominator of 1 this yields the raw value plus one, so 99 gives 100.
    ''' </summary>
    Public Function PowerInWatts(ByVal Temp As Long) As Integer
        Return CInt((Temp + 1) / Me.POWER_FACTOR_DENOMINATOR)
    End Function

    ''' <summary>
    ''' Treats 23100 as 100 percent; 11550 gives 50, and inputs above 23100 give more than 100.
    ''' </summary>
    Public Function WattsAsPercent(ByVal Watts As Integer) As Integer
        Return CInt(Math.Round((Watts / 23100.0) * 100.0))
    End Function

    ''' <summary>
    ''' Returns 0 when either input is zero, which also keeps a zero Torque out of the divisor.
    ''' Example: Watts 11 and Torque 32768 give 11 * 65536 / 32768 = 22, and 22 / 22 = 1.
    ''' </summary>
    Public Function Speed(ByVal Watts As Integer, ByVal Torque As Integer) As Integer
        If Watts = 0 Or Torque = 0 Then Return 0
        Return CInt(Math.Round((Watts * 65536.0 / Torque) / 22.0))
    End Function
#End Region

    ''' <summary>
    ''' Both ID lookups pass straight through to Map, so they fail while Map is Nothing.
    ''' </summary>
    Public Function GetParameterForID(ByVal id As String) As String
        Return Map.GetParameterForID(id)
    End Function

    Public Function GetIDForParameter(ByVal strParameterName As String) As String
        Return Map.GetIDForParameter(strParameterName)
    End Function

    ''' <summary>
    ''' Loads GroupLookup.xml from fPath, or from the application startup folder when fPath is
    ''' empty, filters its first table by the three values and returns the Group column of the first
    ''' matching row. With no match it returns the three numbers run together, so 5, 12 and 1 give
    ''' 5121; any failure, such as a missing file or column, returns -----.
    ''' </summary>
    Public Function LookupGroup(ByVal fPath As String, ByVal ContRev As Short, ByVal ContType As Short, ByVal Volt As Short) As String
        Dim ds As DataSet = New DataSet()
        Dim xmlFile As Xml.XmlTextReader = Nothing
        Try
            'Get the data file path
            If fPath = "" Then fPath = Application.StartupPath
            fPath = IO.Path.Combine(fPath, "GroupLookup.xml")
            xmlFile = New Xml.XmlTextReader(fPath)
            ' With no resolver the reader does not fetch external resources referenced by the
            ' file.
            xmlFile.XmlResolver = Nothing
            ds.ReadXml(xmlFile)

            ' Each value is quoted, so the columns are compared as text; the inputs are Shorts, so
            ' only digits and a minus sign can reach the filter expression.
            Dim f As String = "CtrlRev = '" & ContRev & "' and "
            f = f & "CtrlType = '" & ContType & "' and "
            f = f & "Voltage = '" & Volt & "'"

            'Use the data view to filter the results
            Dim dv As DataView = New DataView()
            dv.Table = ds.Tables(0)
            dv.RowFilter = f
            If dv.Count > 0 Then
                LookupGroup = dv.Item(0).Item("Group").ToString
            Else
                LookupGroup = ContRev & ContType & Volt
            End If
            dv = Nothing
            ds.Dispose()
        Catch ex As Exception
            LookupGroup = "-----"
        Finally
            ' Runs on success and on failure, so the file handle is released even when ReadXml or
            ' the filter throws.
            If xmlFile IsNot Nothing Then xmlFile.Close()
            ds.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Derives a chip-size code from bits 7 and 6 of MFlg0 and passes it in the Volt position, so
    ''' the lookup's Voltage column is matched against 0, 1 or 2. Bit 7 is tested first, so a byte
    ''' with both bits set (0xC0) gives 2.
    ''' </summary>
    Public Function Group(Optional ByVal fPath As String = "") As String
        Dim CT As Integer = ControlType
        Dim ChipSize As Integer '0-old 1=1/4 chip 2=1/2 chip
        Dim CtrlRev As Integer
        If (MFlg0 And 128) = 128 Then
            ChipSize = 2
        ElseIf (MFlg0 And 64) = 64 Then
            ChipSize = 1
        Else
            ChipSize = 0
        End If
        '63 = Mtr Types 0-63, 208 = Mtr Types 64-95, 255 = Mtr Types 96-111
        CtrlRev = ControlRev
        Return (LookupGroup(fPath, CShort(CtrlRev), CShort(CT), CShort(ChipSize)))
    End Function
    'was used to display, now only used for data conversion
    Public Function RawBytes() As String
        ' Joins the decimal value of each byte from address 0 up to UserMemoryBytesToReadWrite -
        ' 1, each followed by a bar, so bytes 12 and 255 give 12|255|. It starts at address 0, not
        ' at the user-area offset.
        RawBytes = ""
        For intCount As Short = 0 To CShort(UserMemoryBytesToReadWrite - 1)
            RawBytes &= (Me.ByteValueAt(intCount)) & "|"
        Next
    End Function

    Public Function GetParameterHelp(ByVal strParameterName As String) As String
        Return Map.ParameterHelpText(strParameterName)
    End Function

    ''' <summary>
    ''' Writes each map row's default at its Offset_Dec address, sized by Parameter_Size: B one
    ''' byte, W two little-endian bytes, L four bytes, U or any other code one byte. Rows without a
    ''' size are skipped. A missing default becomes the empty string, which the Parse calls reject,
    ''' so the whole call fails with UserMemoryException while rows already processed keep their new
    ''' values.
    ''' </summary>
    Protected Sub InitDefaults()
        Dim t As DataTable = Map.EETable()
        Try
            For iRow As Integer = 0 To t.Rows.Count - 1
                Dim row As DataRow = t.Rows(iRow)
                Dim offset As Short = Short.Parse(row("Offset_Dec").ToString())

                'set the value of the default if it exists
                Dim strDefault As String
                If row.IsNull("Parameter_Default") = False Then
                    strDefault = row("Parameter_Default").ToString()
                Else
                    strDefault = ""
                End If

                If row.IsNull("Parameter_Size") = False Then
                    ' DirectCast needs the column to hold a String; any other type throws and ends
                    ' the loop through the Catch.
                    Select Case DirectCast(row("Parameter_Size"), String)           'Size in bytes (1 default)
                        Case "B"
                            ' Short.Parse accepts negatives and the mask keeps the low eight bits,
                            ' so a default of -1 stores 255.
                            Me.ByteValueAt(offset) = CByte(Short.Parse(strDefault) And &HFF)
                        Case "W"
                            ' Masked to 16 bits before writing, so a default of 65537 stores 1.
                            Me.WordValueAt(offset) = Integer.Parse(strDefault) And &HFFFF
                        Case "L"
                            ' Not masked here; the LongWordValueAt setter keeps only the low 32
                            ' bits.
                            Me.LongWordValueAt(offset) = Long.Parse(strDefault)
                        Case "U"
                            Me.ByteValueAt(offset) = CByte(Integer.Parse(strDefault) And &HFF)
                        Case Else
                            Me.ByteValueAt(offset) = CByte(Integer.Parse(strDefault) And &HFF)
                    End Select
                End If
            Next
        Catch ex As Exception
            Throw New UserMemoryException("Unable to initialize Secondary Memory from Defaults.", ex)
        End Try

    End Sub

#Region "ByteArrayLogic"

    ''' <summary>
    ''' Type code 0 unless a subclass overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property BlakBoxType() As Byte
        Get
            Return &H0
        End Get
    End Property

    Public ReadOnly Property EEMap() As SecondaryMemoryMap
        Get
            Return Map
        End Get
    End Property

#End Region

#Region "Indexers"

    ''' <summary>
    ''' Default indexer, so Me(address) in this class means this property; addresses outside 0 to
    ''' 2047 raise UserMemoryException instead of an array error.
    ''' </summary>
    Default Public Property ByteValueAt(ByVal m_addr As Short) As Byte
        Get
            If ((m_addr < 0) Or (m_addr > Me.m_vEE.GetUpperBound(0))) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            Return Me.m_vEE(m_addr)
        End Get
        Set(ByVal Value As Byte)
            If ((m_addr < 0) Or (m_addr > Me.m_vEE.GetUpperBound(0))) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            Me.m_vEE(m_addr) = Value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer by name, behind every Me("...") read in this class: the name goes through
    ''' Map.OffsetOfParameter and then through the address check above.
    ''' </summary>
    Default Public Property ByteValueAt(ByVal ParameterName As String) As Byte
        Get
            Return Me.ByteValueAt(Me.Map.OffsetOfParameter(ParameterName))
        End Get
        Set(ByVal Value As Byte)
            Me.ByteValueAt(Me.Map.OffsetOfParameter(ParameterName)) = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes the text after the last underscore as a bit number. Names containing eeUL_fault read
    ''' the 32-bit value and return the inverted bit, so a set bit reads as 0; other names read one
    ''' byte and use only the low three bits of the number, so _9 tests bit 1. Without a numeric
    ''' suffix the whole byte is returned. Map looks up the full name, suffix included. Example:
    ''' byte 0x08 with suffix _3 gives 1.
    ''' </summary>
    Public ReadOnly Property BitValueAt(ByVal ParameterName As String) As Byte
        Get
            Dim separatorIndex As Integer = ParameterName.LastIndexOf("_")
            Dim bit As Integer
            If separatorIndex <> -1 AndAlso Integer.TryParse(ParameterName.Substring(separatorIndex + 1, ParameterName.Length - separatorIndex - 1), bit) Then
                If ParameterName.Contains("eeUL_fault") Then
                    'Special case for code inversion of 0 = error condition
                    Return CByte((Me.LongWordValueAt(Me.Map.OffsetOfParameter(ParameterName)) >> bit And 1) Xor 1)
                Else
                    'for eeUser_Byte_bit
                    Return CByte((Me.ByteValueAt(Me.Map.OffsetOfParameter(ParameterName)) >> (bit And &H7)) And 1)
                End If
            Else
                Return Me.ByteValueAt(Me.Map.OffsetOfParameter(ParameterName))
            End If
        End Get
    End Property

    '' Index all accessible fields
    Public Property AsciiValueAt(ByVal m_addr As Short) As Char
        Get
            ' Byte values map one-to-one onto character codes 0 to 255.
            If ((m_addr < 0) Or (m_addr > Me.m_vEE.GetUpperBound(0))) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            Return Convert.ToChar(Me.m_vEE(m_addr))
        End Get
        Set(ByVal Value As Char)
            If ((m_addr < 0) Or (m_addr > Me.m_vEE.GetUpperBound(0))) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            ' Convert.ToByte throws OverflowException for a character above code 255, before
            ' anything is written.
            Me.ByteValueAt(m_addr) = Convert.ToByte(Value)
        End Set
    End Property
    Public Property AsciiValueAt(ByVal ParameterName As String) As Char
        Get
            Return Me.AsciiValueAt(Me.Map.OffsetOfParameter(ParameterName))
        End Get
        Set(ByVal Value As Char)
            Me.AsciiValueAt(Me.Map.OffsetOfParameter(ParameterName)) = Value
        End Set
    End Property
    ''' <summary>
    ''' Little-endian: the byte at m_addr is the low half, and the check stops at 2046 so m_addr + 1
    ''' stays in range. Example: 0x34 at 10 and 0x12 at 11 give 0x1234, which is 4660.
    ''' </summary>
    Public Property WordValueAt(ByVal m_addr As Short) As Integer
        Get
            If (m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            Return (Convert.ToInt32(Me.m_vEE(m_addr + 1)) << 8) + Convert.ToInt32(Me.m_vEE(m_addr))
        End Get
        Set(ByVal Value As Integer)
            If (m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            ' The high byte is written first; both bytes come from masked values, so negative or
            ' oversized inputs keep only their low 16 bits.
            Me.ByteValueAt(Convert.ToInt16(m_addr + 1)) = Convert.ToByte(Value >> 8 And &HFF)
            Me.ByteValueAt(Convert.ToInt16(m_addr)) = Convert.ToByte(Value And &HFF)
        End Set
    End Property
    Public Property WordValueAt(ByVal ParameterName As String) As Integer
        Get
            Return Me.WordValueAt(Me.Map.OffsetOfParameter(ParameterName))
        End Get
        Set(ByVal Value As Integer)
            Me.WordValueAt(Me.Map.OffsetOfParameter(ParameterName)) = Value
        End Set
    End Property
    ''' <summary>
    ''' Four-byte little-endian value held in a Long, so it is never negative: four bytes of 0xFF
    ''' give 4294967295.
    ''' </summary>
    Public Property LongWordValueAt(ByVal m_addr As Short) As Long
        Get
            If (m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            Return (Convert.ToInt64(Me.m_vEE(m_addr + 3)) << 24) + (Convert.ToInt64(Me.m_vEE(m_addr + 2)) << 16) + (Convert.ToInt64(Me.m_vEE(m_addr + 1)) << 8) + Convert.ToInt64(Me.m_vEE(m_addr))
        End Get
        Set(ByVal Value As Long)
            If (m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1) Then
                Throw New UserMemoryException(String.Format("Address {0} out of User Secondary Address Range", m_addr.ToString))
            End If
            ' The highest address is written first, so a range failure in ByteValueAt throws
            ' before any byte changes; the masks drop any bits above 32.
            Me.ByteValueAt(Convert.ToInt16(m_addr + 3)) = Convert.ToByte(Value >> 24 And &HFF)
            Me.ByteValueAt(Convert.ToInt16(m_addr + 2)) = Convert.ToByte(Value >> 16 And &HFF)
            Me.ByteValueAt(Convert.ToInt16(m_addr + 1)) = Convert.ToByte(Value >> 8 And &HFF)
            Me.ByteValueAt(Convert.ToInt16(m_addr)) = Convert.ToByte(Value And &HFF)
        End Set
    End Property
    Public Property LongWordValueAt(ByVal ParameterName As String) As Long
        Get
            Return Me.LongWordValueAt(Me.Map.OffsetOfParameter(ParameterName))
        End Get
        Set(ByVal Value As Long)
            Me.LongWordValueAt(Me.Map.OffsetOfParameter(ParameterName)) = Value
        End Set
    End Property
    ''' <summary>
    ''' Three-byte little-endian value: 0x01, 0x00 and 0x02 from m_addr upward give 0x020001, which
    ''' is 131073.
    ''' </summary>
    Public Property ThreeByteValueAt(ByVal m_addr As Short) As Long
        Get
            If (m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1) Then
                Throw New UserMemoryException(String.Format("Address {0} out of Secondary Memory Address Range", m_addr.ToString))
            End If
            ThreeByteValueAt = (CLng(Me.m_vEE(m_addr + 2)) << 16) + (CLng(Me.m_vEE(m_addr + 1)) << 8) + CLng(Me.m_vEE(m_addr))
        End Get
        Set(ByVal Value As Long)
            If (m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1) Then
                Throw New UserMemoryException(String.Format("Address {0} out of User Secondary Address Range", m_addr.ToString))
            End If
            ' Highest byte first, as in LongWordValueAt; only the low 24 bits of Value are kept.
            Me.ByteValueAt(Convert.ToInt16(m_addr + 2)) = CByte((Value >> 16) And &HFF)
            Me.ByteValueAt(Convert.ToInt16(m_addr + 1)) = CByte((Value >> 8) And &HFF)
            Me.ByteValueAt(Convert.ToInt16(m_addr)) = CByte(Value And &HFF)
        End Set
    End Property
    Public Property ThreeByteValueAt(ByVal ParameterName As String) As Long
        Get
            Return Me.ThreeByteValueAt(Me.Map.OffsetOfParameter(ParameterName))
        End Get
        Set(ByVal Value As Long)
            Me.ThreeByteValueAt(Me.Map.OffsetOfParameter(ParameterName)) = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the map row's raw size code, the same code InitDefaults and ResetDiagnostics switch
    ''' on.
    ''' </summary>
    Public ReadOnly Property GetParameterSize(ByVal ParameterName As String) As String
        Get
            Return CStr(Me.Map.GetRowForParameter(ParameterName)("Parameter_Size"))
        End Get
    End Property
    Public ReadOnly Property GetParameterID(ByVal ParameterName As String) As String
        Get
            Return CStr(Me.Map.GetRowForParameter(ParameterName)("ID"))
        End Get
    End Property

#End Region

    ''' <summary>
    ''' True when at least one map row may be reset by this kind of user; it stops at the first
    ''' match.
    ''' </summary>
    Public ReadOnly Property AllowReset(ByVal InternalUser As Boolean) As Boolean
        Get
            For Each row As DataRow In Map.EETable.Rows
                If AllowReset(row("ID").ToString(), InternalUser) Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Picks the map's lab rule for internal users and its customer rule otherwise;
    ''' ResetDiagnostics asks this for each row.
    ''' </summary>
    Public ReadOnly Property AllowReset(ByVal ParameterID As String, ByVal InternalUser As Boolean) As Boolean
        Get
            If InternalUser = True Then
                Return Map.AllowLabReset(ParameterID)
            Else
                Return Map.AllowCustomerReset(ParameterID)
            End If
        End Get
    End Property

    Public Property Firmware() As String
        Get
            Return Me.m_firmware
        End Get
        Set(ByVal Value As String)
            Me.m_firmware = Value
        End Set
    End Property

#Region "Middle-Level Logic"

    '   -- MIDDLE-LEVEL LOGIC --
    ''' <summary>
    ''' Need to see if the Memory data has been copied from the blakbox to 
    ''' the form buffer yet.
    ''' </summary>
    ''' <returns>True if we have loaded Memory data into the form's EE array.</returns>
    ''' <returns>False if we have NOT loaded the form's EE array.</returns>
    Protected ReadOnly Property MemoryContentsAreValid() As Boolean
        Get
            'Assume that until we read the data from the blakbox, we have NO data in memory
            MemoryContentsAreValid = False 'Assume the array does not have data from the blakbox
            ' Scans from address 0 over UserMemoryBytesToReadWrite bytes, not from the user-area
            ' offset; an image holding only 0x00 and 0xFF bytes, as it does after construction,
            ' counts as not loaded.
            For i As Integer = 0 To Me.UserMemoryBytesToReadWrite - 1
                'A blank or uninitialized array would look like all zeroes.
                '  This check is to see that we have read the data in.
                If (Me.m_vEE(i) <> &H0 And Me.m_vEE(i) <> &HFF) Then
                    'When we detect we have at least one byte with a non-zero value,
                    '  we know that we've already read in the data.
                    MemoryContentsAreValid = True
                    Exit For
                End If
            Next
        End Get
    End Property

    ''' <summary>
    ''' Default multiplier for Voltage; a subclass overrides this property to change it.
    ''' </summary>
    Protected Overridable ReadOnly Property VoltageFactor() As Double
        Get
            Return Me.VOLTAGE_FACTOR
        End Get
    End Property

    ''' <summary>
    ''' Same lab/customer split as AllowReset, using the map's display flags.
    ''' </summary>
    Public ReadOnly Property DisplayInDiagnosticGUI(ByVal ParameterID As String, ByVal InternalUser As Boolean) As Boolean
        Get
            If InternalUser = True Then
                Return Map.ShowInLabDiagnosticGUI(ParameterID)
            Else
                Return Map.ShowInCustomerDiagnosticGUI(ParameterID)
            End If
        End Get
    End Property

#End Region

#Region "Temperature"

    ''' <summary>
    ''' Each temperature property returns Nothing here and only has a value where a subclass
    ''' overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property TemperatureMaxRecorded() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property TemperatureMaxRecordedTime() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property TemperatureMinRecorded() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property TemperatureMinRecordedTime() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property TemperatureLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property TemperatureLastDataPoint() As String
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region "Last Data Points"

    ''' <summary>
    ''' Reads the word eeMax_busV and returns either the map's range text or the scaled voltage
    ''' through ValidateVoltage.
    ''' </summary>
    Public ReadOnly Property BusVoltageMaxRecorded() As String
        Get
            Return ValidateVoltage("eeMax_busV")
        End Get
    End Property

    ''' <summary>
    ''' Time reads the 24-bit counter eeTime_mxbusv_H, _M and _L.
    ''' </summary>
    Public ReadOnly Property BusVoltageMaxRecordedTime() As String
        Get
            Return Time("eeTime_mxbusv")
        End Get
    End Property

    ''' <summary>
    ''' ParameterName appends the slot digit, so Slot2 reads eeLast_busV_2 and SlotN1 reads
    ''' eeLast_busV_3.
    ''' </summary>
    Public ReadOnly Property BusVoltageLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Return ValidateVoltage(ParameterName("eeLast_busV_", Slot))
        End Get
    End Property

    ''' <summary>
    ''' Uses the slot named by eeLast_indx, so it throws InvalidDataException when that byte is
    ''' outside 0-3.
    ''' </summary>
    Public ReadOnly Property BusVoltageLastDataPoint() As String
        Get
            Return BusVoltageLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    Public ReadOnly Property TimestampLastDataPoint() As String
        Get
            Return TimestampLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    ''' <summary>
    ''' The base name has no trailing underscore, so Slot1 gives eeLast_time1, and Time then reads
    ''' eeLast_time1_H, _M and _L.
    ''' </summary>
    Public ReadOnly Property TimestampLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Return Time(ParameterName("eeLast_time", Slot))
        End Get
    End Property

    Public ReadOnly Property ShaftWattsLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Return ValidateWatts(ParameterName("eeLast_pout_", Slot))
        End Get
    End Property

    Public ReadOnly Property ShaftWattsLastDataPoint() As String
        Get
            Return ShaftWattsLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    Public ReadOnly Property DemandLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Return ValidateDemand(ParameterName("eeLast_torque_", Slot))
        End Get
    End Property

    Public ReadOnly Property DemandLastDataPoint() As String
        Get
            Return DemandLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    ''' <summary>
    ''' Reads the raw torque and power words of the same slot and passes them to Speed without the
    ''' range checks the other last-data-point properties apply; a zero in either gives 0.
    ''' </summary>
    Public ReadOnly Property SpeedLastDataPoint(ByVal Slot As DataPointSlots) As String
        Get
            Dim strTorqueParam As String = ParameterName("eeLast_torque_", Slot)
            Dim strPowerParam As String = ParameterName("eeLast_pout_", Slot)
            Dim intWatts As Integer
            Dim intTorque As Integer = WordValueAt(strTorqueParam)
            intWatts = WordValueAt(strPowerParam)
            Return Convert.ToString(Speed(intWatts, intTorque))
        End Get
    End Property

    Public ReadOnly Property SpeedLastDataPoint() As String
        Get
            Return SpeedLastDataPoint(LastDataPointSlot)
        End Get
    End Property

    ''' <summary>
    ''' Maps the eeLast_indx byte to Slot0-Slot3; any other value, including 255, throws
    ''' InvalidDataException naming the parameter's offset and value.
    ''' </summary>
    Public ReadOnly Property LastDataPointSlot() As DataPointSlots
        Get
            Select Case Convert.ToString(Me("eeLast_indx"))
                Case "0"
                    Return DataPointSlots.Slot0
                Case "1"
                    Return DataPointSlots.Slot1
                Case "2"
                    Return DataPointSlots.Slot2
                Case "3"
                    Return DataPointSlots.Slot3
                Case Else
                    Throw New IO.InvalidDataException("eeLast_indx (offset: " & Map.OffsetOfParameter("eeLast_indx") & ") has invalid value: " & Me("eeLast_indx"))
            End Select
        End Get
    End Property

#End Region

#Region "Event Counts And Times"

    Public Overridable ReadOnly Property TotalOutOfPositionEvents(Optional ByVal intBlakBoxType As Integer = 0) As String
        Get
            ' Reads eeOOP_count as a four-byte value.
            Return Convert.ToString(LongWordValueAt("eeOOP_count"))
        End Get
    End Property

    Public ReadOnly Property TotalULLockouts() As String
        Get
            ' Two-byte counter, unlike the three-byte Count-based totals below.
            Return Convert.ToString(WordValueAt("eeLockout_count"))
        End Get
    End Property

    Public ReadOnly Property ULFault() As String
        Get
            ' Returns the whole 32-bit fault word; BitValueAt reads single bits of the same word,
            ' inverted.
            Return Convert.ToString(LongWordValueAt("eeUL_fault"))
        End Get
    End Property

    Public Overridable ReadOnly Property TotalModuleTripEvents() As String
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TotalOscillatorStopEvents() As String
        Get
            Return Convert.ToString(WordValueAt("eeOsc_count"))
        End Get
    End Property

    Public ReadOnly Property TotalStallEvents() As String
        Get
            ' Count joins eeStall_count_H, _M and _L into one 24-bit number.
            Return Count("eeStall_count")
        End Get
    End Property

    Public ReadOnly Property TotalTimesThruInitialization() As String
        Get
            Return Count("eeReset_count")
        End Get
    End Property

    Public ReadOnly Property TotalGoodStarts() As String
        Get
            Return Count("eeRun_cycles")
        End Get
    End Property

    Public ReadOnly Property TotalBadSerialPackets() As String
        Get
            Return Count("eeNak_count")
        End Get
    End Property

    Public Overridable ReadOnly Property TotalWindowWatchdogShutdownEvents() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ThermalShockCount() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property OpenPhaseDetectCount() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ReverseStartAttemptCount() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Slot0DataPointTimestamp() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Slot1DataPointTimestamp() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Slot2DataPointTimestamp() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Slot3DataPointTimestamp() As String
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TotalTimePowered() As String
        Get
            ' Formatted through MotorTime after scaling by TIME_FACTOR.
            Return Time("eeTime_pwrd")
        End Get
    End Property

    Public ReadOnly Property TotalTimePoweredInSeconds() As Integer
        Get
            ' Returns the raw 24-bit count from TotalSeconds without TIME_FACTOR, unlike
            ' TotalTimePowered.
            Return TotalSeconds("eeTime_pwrd")
        End Get
    End Property

    Public ReadOnly Property TotalRunTime() As String
        Get
            Return Time("eeTime_run")
        End Get
    End Property

    Public ReadOnly Property TotalRunTimeInSeconds() As Integer
        Get
            ' Raw count again; only TotalRunTime applies TIME_FACTOR.
            Return TotalSeconds("eeTime_run")
        End Get
    End Property

    Public Overridable ReadOnly Property TotalTimeOver100PctPower() As String
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TotalTimeOver80PctPower() As String
        Get
            Return Time("eeTime_p80")
        End Get
    End Property

    Public ReadOnly Property TotalTimeOver80PctPowerInSeconds() As Integer
        Get
            ' Raw count of eeTime_p80, not scaled to seconds.
            Return TotalSeconds("eeTime_p80")
        End Get
    End Property

    Public Overridable ReadOnly Property TotalTimeOver60PctPower() As String
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TotalTimeInCutbackRegion() As String
        Get
            Return Time("eeTime_cutb")
        End Get
    End Property

    Public ReadOnly Property TotalTimeInCutbackRegionInSeconds() As Integer
        Get
            ' Raw count of eeTime_cutb, not scaled to seconds.
            Return TotalSeconds("eeTime_cutb")
        End Get
    End Property

    Public Overridable ReadOnly Property TotalTimeInCutbackTemperatureInSeconds() As Integer
        Get
            ' Returns 0 here; a subclass supplies the real value.
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property TotalTimeInCutbackInputPower() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ModuleTripLastRecordedTime() As String
        Get
            Return Nothing
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Same size switch as InitDefaults, applied only to rows AllowReset permits for this kind of
    ''' user and addressed by the row's Parameter name instead of Offset_Dec. A missing or
    ''' unparsable default aborts with UserMemoryException, leaving earlier rows already reset.
    ''' </summary>
    Public Sub ResetDiagnostics(ByVal InternalUser As Boolean)
        Try
            For Each row As DataRow In Map.EETable.Rows
                If AllowReset(row("ID").ToString(), InternalUser) Then
                    Dim strParameter As String = row("Parameter").ToString()

                    'set the value of the default if it exists
                    Dim strDefault As String
                    If row.IsNull("Parameter_Default") = False Then
                        strDefault = row("Parameter_Default").ToString()
                    Else
                        strDefault = ""
                    End If

                    If row.IsNull("Parameter_Size") = False Then
                        Select Case DirectCast(row("Parameter_Size"), String)           'Size in bytes (1 default)
                            Case "B"
                                Me.ByteValueAt(strParameter) = CByte(Short.Parse(strDefault) And &HFF)
                            Case "W"
                                Me.WordValueAt(strParameter) = Integer.Parse(strDefault) And &HFFFF
                            Case "L"
                                Me.LongWordValueAt(strParameter) = Long.Parse(strDefault)
                            Case "U"
                                Me.ByteValueAt(strParameter) = CByte(Integer.Parse(strDefault) And &HFF)
                            Case Else
                                Me.ByteValueAt(strParameter) = CByte(Integer.Parse(strDefault) And &HFF)
                        End Select
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New UserMemoryException("Unable to reset Diagnostic fields in Secondary Memory from Defaults.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the slot digit to a base name; negative slots fold onto 3, 2 and 1, and any value
    ''' outside the enumeration gives 0. Example: eeLast_pout_ with SlotN2 gives eeLast_pout_2.
    ''' </summary>
    Friend Shared Function ParameterName(ByVal PName As String, ByVal slot As DataPointSlots) As String
        Select Case slot
            Case DataPointSlots.Slot0
                PName &= "0"
            Case DataPointSlots.Slot1
                PName &= "1"
            Case DataPointSlots.SlotN3
                PName &= "1"
            Case DataPointSlots.Slot2
                PName &= "2"
            Case DataPointSlots.SlotN2
                PName &= "2"
            Case DataPointSlots.Slot3
                PName &= "3"
            Case DataPointSlots.SlotN1
                PName &= "3"
            Case Else
                PName &= "0"
        End Select
        Return PName
    End Function

#Region "Control Information"

    Public ReadOnly Property AddressCodeAirKomm() As String
        Get
            ' The control-information properties read single bytes by name through the default
            ' indexer and return them as decimal text or numbers.
            Return Convert.ToString(Me("eeAddr_AK"))
        End Get
    End Property

    Public ReadOnly Property AddressCodeClimateTalk() As String
        Get
            Return Convert.ToString(Me("eeAddr_CT"))
        End Get
    End Property

    Public ReadOnly Property DeviceCode() As String
        Get
            Return Convert.ToString(Me("eeDevice_code"))
        End Get
    End Property

    Public ReadOnly Property DeviceMisc() As String
        Get
            Return Convert.ToString(Me("eeDevice_misc"))
        End Get
    End Property

    Public ReadOnly Property OEM_ID() As String
        Get
            Return Convert.ToString(Me("eeOemId_CT"))
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As Long
        Get
            Return LongWordValueAt("eeSerNum")
        End Get
    End Property

    Public ReadOnly Property SerialNumberAsBase36() As String
        Get
            ' Formats the four-byte serial number as six base-36 characters.
            Return HextoBase36(SerialNumber)
        End Get
    End Property

    Public ReadOnly Property ControlRev() As Short
        Get
            Return CShort(Me("eeContRev"))
        End Get
    End Property

    Public ReadOnly Property ControlType() As Short
        Get
            Return CShort(Me("eeContType"))
        End Get
    End Property

    Public ReadOnly Property LZeroControl() As Short
        Get
            Return CShort(Me("eelzRec1"))
        End Get
    End Property

    Public ReadOnly Property LZeroMotor() As Short
        Get
            Return CShort(Me("eelzRec2"))
        End Get
    End Property

    Public ReadOnly Property LScaleControl() As Short
        Get
            Return CShort(Me("eelsRec1"))
        End Get
    End Property

    Public ReadOnly Property LScaleMotor() As Short
        Get
            Return CShort(Me("eelsRec2"))
        End Get
    End Property

    Public ReadOnly Property TestCellNumberControl() As String
        Get
            ' A fixture byte of 0 is reported as a failed final test; after CShort the byte can
            ' never be negative.
            Dim fixture As Short = CShort(Me("eeContFixt"))
            If fixture > 0 Then
                Return Convert.ToString(fixture)
            Else
                Return "Control did NOT pass Final Test!"
            End If
        End Get
    End Property

    Public ReadOnly Property TestCellNumberMotor() As String
        Get
            Dim fixture As Short = CShort(Me("eeMotrFixt"))
            If fixture > 0 Then
                Return Convert.ToString(fixture)
            Else
                Return "Motor did NOT pass Final Test!"
            End If
        End Get
    End Property

    Public ReadOnly Property TestCellNumberICT() As String
        Get
            Dim fixture As Short = CShort(Me("eeICT_Fixt"))
            ' Here 255, not 0, marks the failure, so a fixture number of 0 is shown as 0.
            If fixture <> 255 Then
                Return Convert.ToString(fixture)
            Else
                Return "Unit did NOT pass ICT!"
            End If
        End Get
    End Property

    Public ReadOnly Property TestCount() As String
        Get
            Return Convert.ToString(CShort(Me("eeTestCount")))
        End Get
    End Property

    Public ReadOnly Property TestCountMotor() As String
        Get
            ' Bits 0-2 of eeTestCount; a byte of 26 (binary 00011010) gives 2.
            Return Convert.ToString(CShort(Me("eeTestCount") And 7))
        End Get
    End Property

    Public ReadOnly Property TestCountControl() As String
        Get
            ' Bits 3-5 shifted down by dividing by 8; 26 gives 24 / 8 = 3, and the division is
            ' exact because the masked value is a multiple of 8.
            Return Convert.ToString(CShort((Me("eeTestCount") And 56) / 8))
        End Get
    End Property

    Public Overridable ReadOnly Property PassMarksOld() As Byte
        Get
            ' PassMarks ANDs this byte with PassMarksNew; a subclass can override where it comes
            ' from.
            Return Me("eePassmarks")
        End Get
    End Property

    Public ReadOnly Property ControlManufacturedDate() As String
        Get
            ' Each of the six bytes is printed as two digits and arranged as byte1-byte2-byte0
            ' byte3:byte4:byte5; the bytes are shown as stored, with no range checking.
            Dim strChar0 As String = Format(ControlMfrDate(IncktDateCodeChars.Char0), DT_FORMAT)
            Dim strChar1 As String = Format(ControlMfrDate(IncktDateCodeChars.Char1), DT_FORMAT)
            Dim strChar2 As String = Format(ControlMfrDate(IncktDateCodeChars.Char2), DT_FORMAT)
            Dim strChar3 As String = Format(ControlMfrDate(IncktDateCodeChars.Char3), DT_FORMAT)
            Dim strChar4 As String = Format(ControlMfrDate(IncktDateCodeChars.Char4), DT_FORMAT)
            Dim strChar5 As String = Format(ControlMfrDate(IncktDateCodeChars.Char5), DT_FORMAT)
            Return strChar1 & "-" & strChar2 & "-" & strChar0 & " " & strChar3 & ":" & strChar4 & ":" & strChar5
        End Get
    End Property

    Public ReadOnly Property ControlMfrDate(ByVal Character As IncktDateCodeChars) As Byte
        Get
            Return Me("eeMfrDate" & Convert.ToString(CInt(Character)))
        End Get
    End Property

    Public ReadOnly Property LastProgrammedBy() As String
        Get
            Dim strResult As String
            ' Maps eeProgBy 0-5 to a label and then appends the toolbox version text; other values
            ' leave only the version, or an empty string when no version is recorded.
            Select Case Me("eeProgBy")
                Case 0
                    strResult = "ICT"
                Case 1
                    strResult = "Ctrl Test"
                Case 2
                    strResult = "Mtr Test"
                Case 3
                    strResult = "ECM Toolbox"
                Case 4
                    strResult = "ECM Factory Programmer"
                Case 5
                    strResult = "ToolBox"
                Case Else
                    strResult = ""
            End Select
            strResult &= ECMToolboxVersionNumber
            Return strResult
        End Get
    End Property

    Public ReadOnly Property CalibrationCeiling() As Byte
        Get
            Return Me("eeCeiling")
        End Get
    End Property

    Public ReadOnly Property ToolRevLowerLimit() As Short
        Get
            Return CShort(Me("eeToolRevLim"))
        End Get
    End Property

    Public ReadOnly Property CalibrationThermistorAD() As Byte
        Get
            Return Me("eeVb2_ratio")
        End Get
    End Property

    Public ReadOnly Property FirmwareCalibrationRevisionCode() As Byte
        Get
            Return Me("eeICT_CalRev")
        End Get
    End Property

    Public ReadOnly Property FirmwareShortRevision() As Byte
        Get
            Return Me("eeFWRevShort")
        End Get
    End Property

    Public ReadOnly Property CheckSum2() As Integer
        Get
            Return WordValueAt("eeChecksum2")
        End Get
    End Property

#End Region

#Region "Pass Marks"

    Public ReadOnly Property PassMarks() As Byte
        Get
            ' A bit is set only when it is set in both the old and the new pass-mark bytes; 0xFF
            ' and 0xBF give 0xBF.
            Return PassMarksOld And PassMarksNew
        End Get
    End Property

    Protected ReadOnly Property PassMarksBits() As BitArray
        Get
            ' BitArray index 0 is the least significant bit of the byte, so PassMarksBits(6) is
            ' the 0x40 bit.
            Dim marks(0) As Byte
            marks(0) = PassMarks
            Return New BitArray(marks)
        End Get
    End Property

    Public ReadOnly Property BurnedIn() As String
        Get
            ' A cleared bit 6 means burned in; with marks 0xBF bit 6 is clear, so the answer is
            ' Yes.
            Return BooleanToWord(Not PassMarksBits(6))
        End Get
    End Property

    Public ReadOnly Property PassedBurnIn() As String
        Get
            ' Answered only once BurnedIn is Yes; then a cleared bit 0 means passed, so 0xBF (bit
            ' 0 set) gives No.
            Dim strResult As String = "N/A"
            If BurnedIn = "Yes" Then
                strResult = BooleanToWord(Not PassMarksBits(0))
            End If
            Return strResult
        End Get
    End Property

    Public ReadOnly Property PassedControlTestInitialRead() As String
        Get
            Return BooleanToWord(Not PassMarksBits(1))
        End Get
    End Property

    Public ReadOnly Property PassedControlTestHipot() As String
        Get
            ' Unlike most marks, the hipot bits 2 and 7 are read without inversion, so a set bit
            ' means Yes; the answer is given only when TestCellNumberControl is numeric, which is
            ' when its fixture byte is above 0.
            Dim strResult As String = "N/A"
            If IsNumeric(TestCellNumberControl) Then
                strResult = BooleanToWord(PassMarksBits(2))
            End If
            Return strResult
        End Get
    End Property

    Public Overridable ReadOnly Property PassedMotorTestInitialRead() As String
        Get
            Return BooleanToWord(Not PassMarksBits(3))
        End Get
    End Property

    Public ReadOnly Property PassedMotorTestAfterBurnIn() As String
        Get
            ' Needs both a burn-in and a numeric motor fixture; otherwise the answer is N/A.
            Dim strResult As String = "N/A"
            If BurnedIn = "Yes" AndAlso IsNumeric(TestCellNumberMotor) Then
                strResult = BooleanToWord(Not PassMarksBits(4))
            End If
            Return strResult
        End Get
    End Property

    Public ReadOnly Property PassedMotorTestHipot() As String
        Get
            Dim strResult As String = "N/A"
            If IsNumeric(TestCellNumberMotor) Then
                strResult = BooleanToWord(PassMarksBits(7))
            End If
            Return strResult
        End Get
    End Property

    Public ReadOnly Property PassedCustomerInitialRead() As String
        Get
            Return BooleanToWord(Not PassMarksBits(5))
        End Get
    End Property

    Public ReadOnly Property MFlg0() As Byte
        Get
            ' Flag byte whose bits 7 and 6 Group turns into the chip-size code.
            Return Me("eeMflg0")
        End Get
    End Property

    Public ReadOnly Property PassMarksNew() As Byte
        Get
            Return Me("eePassmarksNew")
        End Get
    End Property

#End Region

#Region "Toolbox Version And Burn In"

    Public ReadOnly Property ECMToolboxVersionMajor() As Short
        Get
            Return CShort(Me("eeTB_ver_major"))
        End Get
    End Property

    Public ReadOnly Property ECMToolboxVersionMinor() As Short
        Get
            Return CShort(Me("eeTB_ver_minor"))
        End Get
    End Property

    Public ReadOnly Property ECMToolboxVersionBuild() As Integer
        Get
            Return WordValueAt("eeTB_ver_build")
        End Get
    End Property

    Public ReadOnly Property ECMToolboxVersionRevision() As Integer
        Get
            Return WordValueAt("eeTB_ver_rev")
        End Get
    End Property

    Public ReadOnly Property ECMToolboxVersionNumber() As String
        Get
            ' A major version of 0 or 255 counts as no version and gives empty text; otherwise the
            ' result is a leading space and (major.minor.build.revision), so LastProgrammedBy can
            ' append it directly to its label.
            If ECMToolboxVersionMajor <> 0 And ECMToolboxVersionMajor <> 255 Then
                Return " (" & Convert.ToString(ECMToolboxVersionMajor) & "." & Convert.ToString(ECMToolboxVersionMinor) & "." & Convert.ToString(ECMToolboxVersionBuild) & "." & Convert.ToString(ECMToolboxVersionRevision) & ")"
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property BurnInFaultCode() As Short
        Get
            ' Burn-in results are read raw; BurnInFailValue is a two-byte word, the other two
            ' single bytes.
            Return CShort(Me("BI_Fault_Code"))
        End Get
    End Property

    Public ReadOnly Property BurnInFailValue() As Integer
        Get
            Return WordValueAt("BI_Fail_Value")
        End Get
    End Property

    Public ReadOnly Property BurnInCycles() As Short
        Get
            Return CShort(Me("BI_Num_Cycles"))
        End Get
    End Property

#End Region

#Region "Validation"

    ''' <summary>
    ''' Reads a word and compares it with the map's valid minimum, then its maximum; outside the
    ''' range it returns the map's text for that bound instead of a number. Within range the raw
    ''' word goes through Voltage, so with the default factor 1000 returns 401. The other Validate
    ''' functions follow the same pattern with a different conversion.
    ''' </summary>
    Protected Function ValidateVoltage(ByVal paramName As String) As String
        Dim intValue As Integer = WordValueAt(paramName)
        Dim intMin As Integer = EEMap.ParameterValidMinWord(paramName)
        Dim intMax As Integer = EEMap.ParameterValidMaxWord(paramName)
        If intValue < intMin Then
            Return EEMap.ParameterValidMinText(paramName)
        ElseIf intValue > intMax Then
            Return EEMap.ParameterValidMaxText(paramName)
        Else
            Return Convert.ToString(Voltage(intValue))
        End If
    End Function

    ''' <summary>
    ''' Within range the word becomes a percentage of 23100, so 11550 returns 50.
    ''' </summary>
    Protected Function ValidateWatts(ByVal paramName As String) As String
        Dim intValue As Integer = WordValueAt(paramName)
        Dim intMin As Integer = EEMap.ParameterValidMinWord(paramName)
        Dim intMax As Integer = EEMap.ParameterValidMaxWord(paramName)
        If intValue < intMin Then
            Return EEMap.ParameterValidMinText(paramName)
        ElseIf intValue > intMax Then
            Return EEMap.ParameterValidMaxText(paramName)
        Else
            Return Convert.ToString(WattsAsPercent(intValue))
        End If
    End Function

    ''' <summary>
    ''' Within range the word becomes a percentage of 65535, so 32768 returns 50.
    ''' </summary>
    Protected Function ValidateDemand(ByVal paramName As String) As String
        Dim intValue As Integer = WordValueAt(paramName)
        Dim intMin As Integer = EEMap.ParameterValidMinWord(paramName)
        Dim intMax As Integer = EEMap.ParameterValidMaxWord(paramName)
        If intValue < intMin Then
            Return EEMap.ParameterValidMinText(paramName)
        ElseIf intValue > intMax Then
            Return EEMap.ParameterValidMaxText(paramName)
        Else
            Return Convert.ToString(DemandAsPercent(intValue))
        End If
    End Function

    ''' <summary>
    ''' Within range the word goes through the overridable TemperatureInCelsius, so a subclass's
    ''' conversion applies.
    ''' </summary>
    Protected Function ValidateTemperature(ByVal paramName As String) As String
        Dim intValue As Integer = WordValueAt(paramName)
        Dim intMin As Integer = EEMap.ParameterValidMinWord(paramName)
        Dim intMax As Integer = EEMap.ParameterValidMaxWord(paramName)
        If intValue < intMin Then
            Return EEMap.ParameterValidMinText(paramName)
        ElseIf intValue > intMax Then
            Return EEMap.ParameterValidMaxText(paramName)
        Else
            Return Convert.ToString(TemperatureInCelsius(intValue))
        End If
    End Function

    ''' <summary>
    ''' Within range the result is the raw word plus one, as PowerInWatts computes it.
    ''' </summary>
    Protected Function ValidatePower(ByVal paramName As String) As String
        Dim intValue As Integer = WordValueAt(paramName)
        Dim intMin As Integer = EEMap.ParameterValidMinWord(paramName)
        Dim intMax As Integer = EEMap.ParameterValidMaxWord(paramName)
        If intValue < intMin Then
            Return EEMap.ParameterValidMinText(paramName)
        ElseIf intValue > intMax Then
            Return EEMap.ParameterValidMaxText(paramName)
        Else
            Return Convert.ToString(PowerInWatts(intValue))
        End If
    End Function

#End Region

End Class
