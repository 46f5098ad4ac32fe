Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports ECM_Toolbox_Exception_Lib
Imports SyvaRa.UserMemory

Public Class UserMemorySyMAXi56
    Inherits UserMemory

    ''' <summary>
    ''' This holds only the last result of Taps, which recomputes it on every read.
    ''' </summary>
    Private _Taps As Short = -1

    ''' <summary>
    ''' Each entry is a field a customer may program, paired with its upper limit: 255 for byte
    ''' fields and 65535 for the word entries.
    ''' </summary>
    Private dicCustomerProgrammableFields As New Dictionary(Of String, Long) From {
        {"_nvFlg1", 255}, {"_nvFlg3", 255}, {"_nvFlg5", 255}, {"_nvDelMax", 255}, {"_nvVspFlgs", 255},
        {"_nvDf_off", 255}, {"_nvDf_on", 255}, {"_nvVspdMax", 255}, {"_nvVspdMin", 255},
        {"_nvSpd0", 255}, {"_nvDelFlg0", 255}, {"_nvSr0", 255},
        {"_nvSpd1", 255}, {"_nvDelFlg1", 255}, {"_nvSr1", 255},
        {"_nvSpd2", 255}, {"_nvDelFlg2", 255}, {"_nvSr2", 255},
        {"_nvSpd3", 255}, {"_nvDelFlg3", 255}, {"_nvSr3", 255},
        {"_nvSpd4", 255}, {"_nvDelFlg4", 255}, {"_nvSr4", 255},
        {"_nvSpd5", 255}, {"_nvDelFlg5", 255}, {"_nvSr5", 255},
        {"_nvSpd6", 255}, {"_nvDelFlg6", 255}, {"_nvSr6", 255},
        {"_nvSpd7", 255}, {"_nvDelFlg7", 255}, {"_nvSr7", 255},
        {"_nvSpd8", 255}, {"_nvDelFlg8", 255}, {"_nvSr8", 255},
        {"_nvFbkKp", 255}, {"_nvFbkKi", 255}, {"_nvFbkKd", 255},
        {"_nvMaxCFM", 65535}, {"_nvA1", 65535}, {"_nvA2", 65535}, {"_nvA3", 65535}, {"_nvA4", 65535}}

    ''' <summary>
    ''' i56 Constructor
    ''' </summary>
    ''' <param name="Path">Specifies the path to the file name which holds the hex
    ''' file information that gives the memory data. The path can be passed as
    ''' blank, thereby the program default path will be used.</param>
    ''' <remarks></remarks>

    Public Sub New(Optional ByVal Path As String = "")
        ' The base is built with a blank path. This class builds its own map from Path just below.
        MyBase.New("")

        ' GUID updates stay off for every write in this constructor and are enabled again only
        ' after the voltage default.
        blnAllowGUIDUpdate = False

        Dim i As Integer
        ' The whole image is zeroed first, so any byte that InitDefaults does not touch reads as
        ' 0.
        For i = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next

        Map = New MemoryMap(ProductTypes.SYMAX_I56, Path)
        InitDefaults()

        ' Every new instance gets its own GUID.
        GUID_ee = Guid.NewGuid()

        m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.SYMAX_I56, SecondaryUserMemory.ReadType.Full)
        ' The voltage default is written while GUID updates are still disabled.
        ProgramExpectedVoltage(True, "") = "460v"
        blnAllowGUIDUpdate = True
    End Sub

    ''' <summary>
    ''' This property creates a Group Code based on three factors:
    '''   Voltage
    '''   CtrlType
    '''   CtrlRev
    '''This property returns 3 digits. The first character is the 
    '''Voltage. The next digit is the CtrlType. The last letter is the
    '''CtrlRev. Three factors produce a lookup key. These three factors provide
    '''the Group Code after the lookup is performed successfully.
    '''If the lookup in the Group file includes the blanket character *, there is
    '''NO match. Therefore, a different Group Code would be set
    ''' </summary>
    ''' <param name="blnGroupFoundInFile">Boolean to specify whether or not the
    ''' group was found in the GroupLookup.xml file</param>
    ''' <param name="Path">Path of folder containing GroupLookup.xml
    ''' Program default path will be used if string is blank</param>
    Public Overrides Function Group(Optional ByRef blnGroupFoundInFile As Boolean = False, Optional ByVal Path As String = "") As String
        Dim strGroup As String = "-----"  'initialize group to ---- when catching error

        Try
            Dim ctrlType As Integer = Me.ByteValueAt("_nvContType")

            Dim ctrlRev As Integer = Me.ByteValueAt("_nvContRev")
            Dim Voltage As Integer

            Dim dsGroup As New DataSet
            Dim dvGroup As New DataView
            Dim rowFilter As String

            Dim VoltageByte As Byte
            ' Only bits 7-5 of _nvMflg0 are kept. Values with bit 5 set (&H20, &H60, &HA0, &HE0)
            ' reach Case Else and map to 0, the same as &H00.
            VoltageByte = CByte(Me.ByteValueAt("_nvMflg0") And &HE0)


            Select Case VoltageByte
                Case &H0
                    Voltage = 0
                Case &H40
                    Voltage = 1
                Case &H80
                    Voltage = 2
                Case &HC0
                    Voltage = 3
                Case Else
                    Voltage = 0
            End Select

            'Read the Group Code from the GroupLookup.xml file
            Dim pathName As String
            If Path = "" Then
                pathName = Application.StartupPath
            Else
                pathName = Path
            End If
            pathName = System.IO.Path.Combine(pathName, "GroupLookup.xml")

            Using xmlFile As New XmlTextReader(pathName)
                ' No external resources named in the file are fetched while it is read.
                xmlFile.XmlResolver = Nothing

                ' ReadXml infers the schema, so every column is text. That is why every value in the
                ' filter is quoted and must match the file's text exactly.
                dsGroup.ReadXml(xmlFile)
            End Using
            ' Example: CtrlRev 3, CtrlType 12 and Voltage 1 give "CtrlRev = '3' and CtrlType =
            ' '12' and Voltage = '1'".
            rowFilter = "CtrlRev = '" & ctrlRev & "' and "
            rowFilter &= "CtrlType = '" & ctrlType & "' and "
            rowFilter &= "Voltage = '" & Voltage.ToString & "'"

            dvGroup.Table = dsGroup.Tables(0)

            'Note: when CtrlRev is stored as a string "0", row filter does not recognize it as an integer.
            dvGroup.RowFilter = rowFilter

            ' When several rows match, the first one in file order wins.
            If dvGroup.Count > 0 Then
                strGroup = CStr(dvGroup.Item(0)("Group").ToString)
                blnGroupFoundInFile = True
            Else
                ' The fallback key is CtrlRev, then CtrlType, then Voltage, with no separators.
                ' Example: 3, 12 and 1 give "3121", so the length varies with the number of
                ' digits.
                strGroup = CStr(ctrlRev) & CStr(ctrlType) & CStr(Voltage)
                blnGroupFoundInFile = False
            End If

            dvGroup = Nothing
            dsGroup.Dispose()
        Catch ex As Exception
            ' Any failure (missing file, bad XML, missing table or column) returns "-----" and
            ' leaves blnGroupFoundInFile as the caller passed it.
            Return "-----"

        End Try
        Return strGroup
    End Function




    ''' <summary>
    ''' Takes speed byte and returns speed in RPM (Override)
    ''' </summary>
    ''' <param name="SpeedInByte">Integer representing the speed in byte </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function SpeedInRPM(ByVal SpeedInByte As Short) As Integer
        ' RPM = byte * 2^exponent / factor, rounded to even and then narrowed to Short. In PWM
        ' modes with bit 5 of _nvMflg2 clear, 200 gives 200 * 256 / 44 = 1164. In other modes, 200
        ' gives 200 * 32 / 22 = 291.
        Return CType(Math.Round((SpeedInByte * (2.0 ^ GetSpeedExponent())) / CDbl(GetSpeedFactor())), Short)
    End Function

    ''' <summary>
    ''' bolOverride applies the PWM exponent and factor whatever OpMode reports.
    ''' </summary>
    Overloads Function SpeedInRPM(ByVal SpeedInByte As Short, ByVal bolOverride As Boolean) As Integer
        Return CType(Math.Round((SpeedInByte * (2.0 ^ GetSpeedExponent(bolOverride))) / CDbl(GetSpeedFactor(bolOverride))), Short)
    End Function
    ''' <summary>
    ''' Takes speed byte and converts to speed in RPM using the given speed factor (Override)
    ''' </summary>
    ''' <param name="SpeedInByte">Integer representing the speed in byte </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function SpeedInRPM(ByVal SpeedInByte As Short, ByVal SpdFactor As Short) As Integer
        ' The caller's factor replaces GetSpeedFactor, but the exponent still follows OpMode. A
        ' factor of 0 leaves no finite result.
        Return CType(Math.Round((SpeedInByte * (2.0 ^ GetSpeedExponent())) / SpdFactor), Short)
    End Function

    Overloads Function SpeedInRPM(ByVal SpeedInByte As Short, ByVal SpdFactor As Short, ByVal bolOverride As Boolean) As Integer
        Return CType(Math.Round((SpeedInByte * (2.0 ^ GetSpeedExponent(bolOverride))) / SpdFactor), Short)
    End Function
    Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        ' This is the inverse of SpeedInRPM: 1164 RPM with factor 44 and exponent 8 gives 1164 *
        ' 44 / 256 = 200. The result is not limited to 0-255.
        Return CType(Math.Round((SpeedInRPM * CDbl(GetSpeedFactor())) / (2.0 ^ GetSpeedExponent())), Short)
    End Function
    Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short
        Return CType(Math.Round((SpeedInRPM * SpdFactor) / (2.0 ^ GetSpeedExponent())), Short)
    End Function

    '************************************************************************* 
    'Returns the determinant of _nvPassmarksNew
    '----------------------------------------
    '1 = Feedback Burn-in passed
    '2 = Initial Pulse Count Passed
    '4 = Initial Hi-Pot Test Passed
    '8 = Initial Minimum Torque Test Passed
    '16 = Post Burn-in Minimum Torque Test Passed
    '32 = Customer Pulse Count Test Passed
    '64 = Customer burn-in 
    '*************************************************************************
    Sub DeterminePassMarks()
        Try
            ' The byte is cleared first, so the result depends only on bit 0 of the eight words
            ' below, and each word sets the bit weight shown on its line. _NFMTHipot supplies 128.
            ' Example: _NFBurnin = 1 and _NPMTinitial = 3 give 1 Or 8 = 9.
            Me.ByteValueAt("_nvPassmarksNew") = 0
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NFBurnin") And 1) * 1), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPCTInitial") And 1) * 2), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NFCTHipot") And 1) * 4), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPMTinitial") And 1) * 8), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPMTPostBI") And 1) * 16), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPCustInitial") And 1) * 32), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPBurnin") And 1) * 64), Byte)
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NFMTHipot") And 1) * 128), Byte)
        Catch ex As Exception
            ' Earlier writes are not undone, so after a failure the byte holds only the bits set
            ' before the failing step.
            Throw New UserMemoryException("Unable to determine new PassMarks.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Determine actual slew rate values based on slew rate exponent and mantissa
    ''' </summary>
    ''' <returns>String (40 Character) Same order as _nvSrx in User Memory.
    '''  in Ohm Meter format. Single Digit of Precision Displayed</returns>
    ''' <remarks></remarks>
    Public Function GetSlewRates() As String
        Dim values As String = String.Empty
        Dim ms As Double = 0.1                              'Mili seconds of which slew rates are programmed.
        Dim factor(15) As Integer                           'Slew factor constants (based on logarithmic graph of slew rates and mantissa and exponent values
        factor(0) = 255
        factor(1) = 74
        factor(2) = 37
        factor(3) = 27
        factor(4) = 21
        factor(5) = 18
        factor(6) = 16
        factor(7) = 14
        factor(8) = 12
        factor(9) = 11
        factor(10) = 10
        factor(11) = 9
        factor(12) = 8
        factor(13) = 7
        factor(14) = 6
        factor(15) = 5


        'Check which memory value.
        '(Raw Value * Number of steps) * Time value (ms) / Slew Factor
        For i = 0 To 15
            ' No memory is read, so the string is the same for every instance. Example: factor 255
            ' gives 0.1 * 65535 / 2040 = 3.2125, shown as "3.2". Factor 5 gives "163.8". The
            ' decimal separator follows the current culture.
            values &= String.Format("{0:F1}", CType((ms * 65535) / (factor(i) * 8), Double)) & "|"
        Next
        ' This drops the trailing "|" after the 16th value.
        Return values.Remove(values.Length - 1, 1)
    End Function

    ''' <summary>
    ''' Determine Off Delay Value
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>String (40 Character) Same order as _nvDfx in User MEmory.
    ''' in Ohm Meter format. Single Digit of Precision Displayed</remarks>
    Public Function GetOffDelays() As String
        'Per CCR210296.
        Dim values As String = String.Empty
        Dim bMax As Byte = Me.ByteValueAt("_nvDelMax")
        Dim bValue As Integer          'Temporary values
        Dim ms As Double = 0.1
        Dim multiple() As Integer = {0, 5, 7, 9, 12, 15, 20, 27, 36, 47, 63, 83, 110, 145, 193, 255}    'multiple constants (based on logarithmic graph of Mantissa and exponent values.

        'Check which memory value.
        'See page 71 of eCM121109 - Q project
        For i As Integer = 0 To &HF
            bValue = multiple(i)            'Memory value
            ' Only _nvDelMax is read. Example: _nvDelMax 100 and multiple 5 give 12.5, rounded to
            ' even as 12. The largest value is 255 * 255 * 0.1 / 4 = 1625.6, which becomes 1626.
            values &= (CType(bMax * bValue * ms / 4, Short).ToString) & "|"
        Next
        Return values.Remove(values.Length - 1, 1)

    End Function

    ''' <summary>
    ''' The user window is offsets 0-437. Both production copies fall inside it.
    ''' </summary>
    Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            Return 438
        End Get
    End Property

    Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 2
        End Get
    End Property

    Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Dim StartingOffset As Short = 0
            Return CByte(StartingOffset And &HFF)
        End Get
    End Property

    Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Dim StartingOffset As Short = 0
            Return CByte((StartingOffset >> 8) And &HFF)
        End Get
    End Property

    Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return 1
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            Return 36
        End Get
    End Property

    ''' <summary>
    ''' This must stay equal to ProductionCopyABytesToReadWrite, since both describe copy A.
    ''' </summary>
    Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return 36
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' This must stay equal to ProductionCopyBBytesToReadWrite.
    ''' </summary>
    Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return 6
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            ' &H176 is 374, so copy A covers 374-409 with 36 bytes. The low byte is &H76 and the
            ' high byte is &H01.
            Dim StartingOffset As Short = &H176
            Return CByte(StartingOffset And &HFF)
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Dim StartingOffset As Short = &H176
            Return CByte((StartingOffset >> 8) And &HFF)
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
            Return 6
        End Get
    End Property


    Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            ' &H19A is 410, so copy B covers 410-415 with 6 bytes, directly after copy A. The low
            ' byte is &H9A and the high byte is &H01.
            Dim StartingOffset As Short = &H19A
            Return CByte(StartingOffset And &HFF)
        End Get
    End Property

    Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Dim StartingOffset As Short = &H19A
            Return CByte((StartingOffset >> 8) And &HFF)
        End Get
    End Property


    '*************************************************************************
    ' OBJECT:       Public Get MotorProductType
    '
    ' DESCRIPTION:  Get  motor Type
    '
    '
    Overrides ReadOnly Property MotorProductType() As ProductTypes

        Get
            Return ProductTypes.SYMAX_I56
        End Get
    End Property

    Public Overrides ReadOnly Property CustomerProgrammableFields() As IDictionary(Of String, Long)
        Get
            ' This returns the instance's own dictionary, so a caller's changes affect every later
            ' read.
            Return dicCustomerProgrammableFields
        End Get
    End Property

    Property NumPoles() As Short
        Get
            Return Me.ByteValueAt("_nvPoles")
        End Get
        Set(ByVal value As Short)
            If (value < &H0) Or (value > &HFF) Then
                Throw New UserMemoryException("Number of Poles value out of range.")
            End If
            Me.ByteValueAt("_nvPoles") = CType(value, Byte)
        End Set
    End Property
    Property NumPulses() As Short
        Get
            Return Me.ByteValueAt("_nvN_Pulses")
        End Get
        Set(ByVal value As Short)
            If (value < &H0) Or (value > &HFF) Then
                Throw New UserMemoryException("Number of Pulses value out of range.")
            End If
            Me.ByteValueAt("_nvN_Pulses") = CType(value, Byte)
        End Set
    End Property

    Public Property AnalogInverted() As Boolean
        Get
            Dim nvFlg5 As Byte
            nvFlg5 = Me.ByteValueAt("_nvFlg5")

            ' x = (x Or mask) holds exactly when bit 4 (&H10) is set. The setter changes only that
            ' bit.
            If nvFlg5 = (nvFlg5 Or &H10) Then
                Return True
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.ByteValueAt("_nvFlg5") = CType(Me.ByteValueAt("_nvFlg5") Or &H10, Byte)
            Else
                Me.ByteValueAt("_nvFlg5") = CType(Me.ByteValueAt("_nvFlg5") And &HEF, Byte)
            End If
        End Set
    End Property

    Overrides Property OutputState() As Output_Mode
        Get
            Dim bValue As Byte = Me.ByteValueAt("_nvFlg3")

            ' This reads as Hall only when bits 0 and 2 (&H05) are both set. &H01 alone reads as
            ' off.
            If bValue = (bValue Or &H5) Then 'Hall speed output
                Return Output_Mode.Output_Hall
            End If
            Return Output_Mode.Output_OFF
        End Get
        Set(ByVal value As Output_Mode)
            If value = Output_Mode.Output_Hall Then
                ' Both branches clear the whole low nibble, so any other bits in 3-0 are lost.
                ' Bits 7-4 are kept.
                Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") And &HF0, Byte) '_nvFlg3 b7-b4 not used
                Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") Or &H5, Byte)  'speed sensed based on electrical spin not pulse input
            Else
                Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") And &HF0, Byte) '_nvFlg3 b7-b4 not used

            End If

        End Set
    End Property

    ''' <summary>
    ''' This property determines the of taps in use
    ''' </summary>
    ''' <returns>Level of in use Taps (1-8). A return of zero represents zero taps configured and is therefore,
    ''' invalid if more than one voltage is found. A return of -1 represents an inderminate tap configuration
    ''' and is invalid configuration as well</returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Taps() As Short
        Get
            Dim TAP_Selected As Tap = Tap.T0

            _Taps = -1
            ' The scan runs from T8 down and stops at the highest tap whose value is nonzero, so
            ' zero taps below it still count. If only T3 is set, the result is 3. Enum.Parse
            ' relies on the Tap names T1-T8.
            For i As Short = 8 To &H1 Step -1
                TAP_Selected = DirectCast([Enum].Parse(GetType(Tap), "T" & (i).ToString), Tap)

                If Me(TAP_Selected) <> 0 Then
                    _Taps = i
                    Exit For
                End If
            Next
            ' -1 is never returned: with no nonzero tap the result is 0.
            If _Taps = -1 Then
                _Taps = 0
            End If

            Return _Taps
        End Get

    End Property
    ''' <summary>
    ''' This property demand is represented in the following illustration where
    '''         1. The upper 8 bits from _nvSpdx define bits MSB to LSB
    '''         2. The lower 2 bits in _nvDelFlgx are defined by x and y
    '''          [  msb   ][       lsb       ]
    ''' _nvSpdx  (I) (I) (I) (I) (I) (I) (I) (I)
    ''' _nvDelFlgx (R)(R)(R)(R)(x)(x)(y)(R)
    '''----------------------------------------
    ''' vSpdx[7] = demand bit 12 (MSB)
    ''' vSpdx[6] = demand bit 11
    ''' vSpdx[5] = demand bit 10
    ''' vSpdx[4] = demand bit 9
    ''' vSpdx[3] = demand bit 8
    ''' vSpdx[2] = demand bit 7
    ''' vSpdx[1] = demand bit 6
    ''' vSpdx[0] = demand bit 5
    '''  (_nvDelFlgx)[2][1] = demand bit 2 and demand bit 1 (LSB)
    '''----------------------------------------
    ''' <summary>
    '''  Determines the demand value which changes the motor to that tap
    ''' </summary>
    ''' <param name="tapNo">Specifies the value which represents the tap number.
    ''' It can take any value from T1-T8</param>
    ''' <returns>Integer Value representing the demand value</returns>
    ''' <remarks></remarks>
    Overloads Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get

            Dim Tap_Selected As String = tapNo.ToString
            Tap_Selected = Tap_Selected.Remove(0, 1)

            '_nvSpd Contains the MSB 8 bits of demand
            Dim Demand_MSBits As Short
            ' The tap number comes from the enum name with its leading "T" removed, so T3 reads
            ' "_nvSpd3" and "_nvDelFlg3". _nvSpd fills demand bits 10-3, and bits 2-1 of _nvDelFlg
            ' stay where they are. Example: _nvSpd3 = &H80 and _nvDelFlg3 = &H06 gives 1024 + 6 =
            ' 1030. Bit 0 is always 0, so the largest value is 2046.
            Demand_MSBits = CType(Me.ByteValueAt("_nvSpd" & Tap_Selected), Short) << 3
            Dim nvDelFlg As Byte

            Dim Demand_LSBits As Short

            nvDelFlg = Me.ByteValueAt("_nvDelFlg" & Tap_Selected)

            Demand_LSBits = CType(nvDelFlg And &H6, Short)

            Return CType(Demand_MSBits + Demand_LSBits, Short)
        End Get
        Set(ByVal value As Short)
            'i3   Define 5: 0 .... 31   - _nvSpd[7:3]:_nvDelFlg[1:0]
            '                          ------------------  ------------
            '                              bits 12-5            1:0

            If (value < &H0) Or (value > &H7FF) Then
                Throw New UserMemoryException("Demand value out of range.")
            End If

            Dim Tap_Selected As String = tapNo.ToString

            Tap_Selected = Tap_Selected.Remove(0, 1)

            Me.ByteValueAt("_nvSpd" & Tap_Selected) = CType(((value >> 3) And &HFF), Byte)
            ' The &HF8 mask keeps bits 7-3 of _nvDelFlg, including the off-delay nibble, replaces
            ' bits 2-1 with demand bits 2-1, and clears bit 0 on every write.
            Me.ByteValueAt("_nvDelFlg" & Tap_Selected) = _
                               CType((Me.ByteValueAt("_nvDelFlg" & Tap_Selected) And &HF8) Or (value And &H6), Byte)
        End Set
    End Property
    ''' <summary>
    ''' Property which describes the motor direction for a certain tap
    ''' For the i56, because all reversals are done in software, all taps are forced to be clockwise.
    ''' This is also enforced by attempting to write a vlue to this property.
    ''' </summary>
    ''' <param name="tapNo">Enumeration Tap. Valid inputs range from T1-T8</param>
    ''' <value>Enumeration Rotation_Direction, Valid inputs include the following:
    ''' cw - Motor turns clockwise
    ''' ccw - Mtoor turns counter clockwise
    ''' na - Works as a daafult valuefor case when illegal value specified</value>
    ''' <returns>Enumeration Rotation_Direction representing direction</returns>
    ''' <remarks></remarks>
    Overloads Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
        Get
            ' Get and set both throw, so nothing may touch Rotation for this product.
            Throw New NotImplementedException("Rotation")
        End Get
        Set(ByVal value As Rotation_Direction)
            Throw New NotImplementedException("Rotation")
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the off delay for tap specified
    ''' </summary>
    ''' <param name="tapNo">Enumeration Tap. Values range from T1-T8</param>
    ''' <value>String value which stores a number of seconds from 0-25.5</value>
    ''' <returns>String value which stores a number of seconds from 0-25.5</returns>
    ''' <remarks>Off Delay times are rounded down to the nearest 100ms
    ''' when then stored in the class as bytes.</remarks>
    'Used new formula
    Overloads Property OffDelay(ByVal tapNo As Tap) As Short
        Get
            'user input is the Tap
            Dim Max_Tap_Value As Byte = Me.ByteValueAt("_nvDelMax")
            ' _nvDelFlg1/2/3/4/5/6/7/8 b4-b7 = time on tap  This facilitates the off delay toggling.
            Dim nvDelFlg As Byte = Me.ByteValueAt("_nvDelFlg" & tapNo.ToString.Remove(0, 1))
            ' Bits 7-4 of _nvDelFlg pick one of the 16 multiples, and bits 3-0 are left to demand
            ' and the other flags.
            Dim time_on_Tap As Byte = (nvDelFlg >> 4) And &HF
            Dim stepMS As Double = 0.1
            Dim multiple() As Integer = {0, 5, 7, 9, 12, 15, 20, 27, 36, 47, 63, 83, 110, 145, 193, 255}
            ' The result is _nvDelMax * multiple * 0.1 / 4, rounded to even. Example: _nvDelMax 40
            ' and nibble 3 (multiple 9) give 40 * 9 * 0.1 / 4 = 9.
            Return CType(Max_Tap_Value * CType(multiple(time_on_Tap), Short) * stepMS / 4, Short)
        End Get

        Set(ByVal value As Short)
            Dim MaxTapValue As Byte = Me.ByteValueAt("_nvDelMax")
            Dim oldDelayFlags As Byte = Me.ByteValueAt("_nvDelFlg" & tapNo.ToString.Remove(0, 1))
            Dim newTimeOnTap As Byte = 0
            Dim stepMS As Double = 0.1
            Dim factor(15) As Integer

            ' This table must stay identical to the getter's multiple() array and to the one in
            ' GetOffDelays, or stored nibbles will decode to different delays.
            factor(0) = 0
            factor(1) = 5
            factor(2) = 7
            factor(3) = 9
            factor(4) = 12
            factor(5) = 15
            factor(6) = 20
            factor(7) = 27
            factor(8) = 36
            factor(9) = 47
            factor(10) = 63
            factor(11) = 83
            factor(12) = 110
            factor(13) = 145
            factor(14) = 193
            factor(15) = 255

            ' This inverts the getter: the table entry nearest to value * 4 / (_nvDelMax * 0.1) is
            ' taken. Example: _nvDelMax 40 and value 9 give 9 * 4 / 4 = 9, which is index 3. An
            ' _nvDelMax of 0 makes the divisor zero, and index 0 is taken.
            newTimeOnTap = CType(Array.IndexOf(factor, factor.OrderBy(Function(f) Math.Abs(f - value * 4 / (MaxTapValue * stepMS))).First()), Byte)
            '_nvDelFlg1/2/3/4/5/6/7/8 b4-b7 = time on tap  This facilitates the off delay toggling.
            Me.ByteValueAt("_nvDelFlg" & tapNo.ToString.Remove(0, 1)) = CType((newTimeOnTap << 4) + (oldDelayFlags And &HF) And &HFF, Byte)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets slew rate for tap specified
    ''' </summary>
    ''' <param name="tapNo">Enumeration Tap. Values range from T1-T8</param>
    ''' <returns>Enumeration Slew_Rate (S0 - S15)</returns>
    ''' <remarks>The number after the S in the Slew_Rate tells how many 8K steps to take per
    ''' second. (S0 actually takes 0.5) </remarks>
    Overloads Property SlewRate(ByVal tapNo As Tap) As Slew_Rate
        Get
            Dim nvSrTap As Byte = Me.ByteValueAt("_nvSr" & tapNo.ToString.Remove(0, 1))
            ' Only the upper nibble is read. The value reaches GetSlewRate as text, for example
            ' "5".
            Dim UpperNibble As Byte = CByte((nvSrTap >> 4) And &HF)    'mask b7-b4 (cw) 
            Return GetSlewRate(UpperNibble.ToString)
        End Get
        Set(ByVal value As Slew_Rate)
            Dim bValue As Byte = 0
            Dim Memory_Location As String
            Memory_Location = "_nvSr" & tapNo.ToString.Remove(0, 1)

            If (CType(value, Byte)) < &H0 Or (CType(value, Byte)) > &HF Then
                Throw New UserMemoryException("Slew Rate value out of range.")
            End If

            ' The same nibble goes into both halves: S5 is stored as &H55.
            bValue = CType(value, Byte)
            bValue = CType(bValue And &HF, Byte)
            bValue += (bValue << 4) And &HF0
            Me.ByteValueAt(Memory_Location) = bValue
        End Set
    End Property

    ''' <summary>
    ''' Unavailable for i56
    ''' </summary>
    ''' <param name="tapNo">Enumeration Tap. Values range from T1-T8</param>
    ''' <returns>Always Slew_Rate.S0</returns>
    ''' <remarks>DEFAULT</remarks>
    Overloads Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            ' Always S0. The setter ignores its value.
            Return Slew_Rate.S0
        End Get
        Set(ByVal value As Slew_Rate)

        End Set
    End Property
    ''' <summary>
    ''' Unavailable for i56
    ''' </summary>
    ''' <param name="tapNo">Enumeration Tap. Values range from T1-T8</param>
    ''' <returns>Always Slew_Rate.S0</returns>
    ''' <remarks>DEFAULT</remarks>
    Overloads Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            Return Slew_Rate.S0
        End Get
        Set(ByVal value As Slew_Rate)

        End Set
    End Property

    Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
        ' 8 whatever the voltage.
        Return 8
    End Function
    ''' <summary>
    ''' Used for programming operating mode for the motor.
    ''' </summary>
    ''' <value>Returns True = ConstantFlow Mode</value>
    ''' <returns>Returns True = ConstantFlow Mode</returns>
    ''' <remarks></remarks>
    Overrides Property Constant_CFM_Mode() As Boolean
        Get
            ' A BitArray built from one byte puts the least significant bit at index 0. Bits 3 and
            ' 4 give 10 for CFM, 00 for torque and 01 for speed. With 11, none of the three reads
            ' True.
            Dim newByte As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character
            If newByte(3) = True And newByte(4) = False Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Setting False does nothing. Only setting another mode True moves away from this one.
            If value = True Then
                Dim newByte As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character
                Dim newByteArray(0) As Byte
                newByte(3) = True 'b3- 1 = Torque Regulation Mode(CFM)  0 = Closed loop Speed regulation
                newByte(4) = False 'b4- 1 = Closed loop speed regulation (T-stat)  0 = Torque regulationMode
                newByte.CopyTo(newByteArray, 0)
                Me.ByteValueAt("_nvFlg1") = newByteArray(0)
            End If
        End Set
    End Property

    Public Property Constant_Torque_Mode() As Boolean
        Get
            Dim newByte As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character

            If newByte(3) = False And newByte(4) = False Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Dim newByte As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character
                Dim newByteArray(0) As Byte
                ' This also forces bit 0, which OpMode reads as part of the b1-b0 mode code.
                newByte(0) = True 'Mode selection 2-bit code b1-b0
                newByte(3) = False 'Set Torque Mode
                newByte(4) = False
                newByte.CopyTo(newByteArray, 0)
                Me.ByteValueAt("_nvFlg1") = newByteArray(0)
            End If
        End Set
    End Property

    Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Dim newByte As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character


            If newByte(3) = False And newByte(4) = True Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Dim newByte As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character
                Dim newByteArray(0) As Byte
                newByte(3) = False
                newByte(4) = True
                newByte.CopyTo(newByteArray, 0)
                Me.ByteValueAt("_nvFlg1") = newByteArray(0)
            End If

        End Set


    End Property


    Public Overrides Property OpMode() As OperatingMode
        Get
            ' The order matters. PWM and 0-10V both need _nvFlg1 b1-b0 = 01 and _nvFlg5 bit 0 set
            ' with bit 2 clear, and they differ only in _nvFlg5 bit 3. If nothing matches, for
            ' example b1-b0 = 11, NORUN is returned.
            If Me.NoRun_Mode Then
                Return OperatingMode.NORUN
            End If

            If Me.PWM_Mode Then
                Return OperatingMode.PWM
            End If

            If Me.PWM_0_10V_Mode Then
                Return OperatingMode.PWM_0_10V
            End If
            If Me.PWM_4_20mA_Mode Then
                Return OperatingMode.PWM_4_20mA
            End If
            If Me.Discrete_Mode Then
                Return OperatingMode.TSTAT
            End If

            Return OperatingMode.NORUN
        End Get
        Set(ByVal value As OperatingMode)
            Select Case value
                Case OperatingMode.NORUN
                    Me.NoRun_Mode = True
                Case OperatingMode.PWM
                    Me.PWM_Mode = True
                Case OperatingMode.PWM_0_10V
                    Me.PWM_0_10V_Mode = True
                Case OperatingMode.PWM_4_20mA
                    Me.PWM_4_20mA_Mode = True
                Case OperatingMode.TSTAT
                    Me.Discrete_Mode = True
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property
    Protected Overrides Property NoRun_Mode() As Boolean
        Get
            Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character
            Dim newByteFlg5 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg5")}) 'byte.ToString converts to ascii character
            'No Run Mode ("_nvFlg1" >> &H0) 'mask bits b1-b0 as expected for No run
            If newByteFlg1(0) = False And newByteFlg1(1) = False Then
                If newByteFlg5(0) = False And newByteFlg5(2) = False And newByteFlg5(3) = False Then
                    Return True ' setting no run to true
                End If
            End If
            Return False

        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character

                Dim newByteFlg5 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg5")}) 'byte.ToString converts to ascii character

                ' Index 0 receives _nvFlg1 and index 1 receives _nvFlg5. Each 8-bit BitArray
                ' copies into exactly one byte.
                Dim newByteArray(1) As Byte

                newByteFlg1(0) = False ' Default mode 0 b1-b0
                newByteFlg1(1) = False

                newByteFlg1.CopyTo(newByteArray, 0)

                newByteFlg5(0) = False  ' Analog mode b2 - 0: No Run 1: Run
                newByteFlg5(2) = False
                newByteFlg5(3) = False

                newByteFlg5.CopyTo(newByteArray, 1)

                Me.ByteValueAt("_nvFlg1") = newByteArray(0) 'store result
                Me.ByteValueAt("_nvFlg5") = newByteArray(1)


            End If
        End Set
    End Property

    Protected Overrides Property PWM_Mode() As Boolean
        Get

            Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character

            Dim newByteFlg5 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg5")}) 'byte.ToString converts to ascii character

            If newByteFlg1(0) = True And newByteFlg1(1) = False Then
                If newByteFlg5(0) = True And newByteFlg5(2) = False And newByteFlg5(3) = True Then
                    Return True
                End If
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)

            ' If PWM is not allowed, the request is dropped without error, so setting OpMode to a
            ' PWM mode can leave memory unchanged.
            If Me.PWM_Mode_Allowed = False Then
                Return
            End If

            If value = True Then
                Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character

                Dim newByteFlg5 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg5")}) 'byte.ToString converts to ascii character

                Dim newPwmFlgArray(1) As Byte
                newByteFlg1(1) = False 'Clear the pwm mode bit
                newByteFlg1(0) = True
                newByteFlg1.CopyTo(newPwmFlgArray, 0)

                newByteFlg5(2) = False ' Analog mode b2 - 0: PWM Mode 1: Analog Mode
                newByteFlg5(0) = True   ' Active high/low analog/PWM input state
                newByteFlg5(3) = True 'Set pwm vs 4-20mA bit
                newByteFlg5.CopyTo(newPwmFlgArray, 1)

                Me.ByteValueAt("_nvFlg1") = newPwmFlgArray(0)
                Me.ByteValueAt("_nvFlg5") = newPwmFlgArray(1)


            End If
        End Set
    End Property
    Protected Overrides Property PWM_0_10V_Mode() As Boolean
        Get

            Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character

            Dim newByteFlg5 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg5")}) 'byte.ToString converts to ascii character

            If newByteFlg1(0) = True And newByteFlg1(1) = False Then
                If newByteFlg5(0) = True And newByteFlg5(2) = False Then
                    If newByteFlg5(3) = False Then
                        Return True
                    End If
                End If
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)

            If Me.PWM_Mode_Allowed = False Then
                Return
            End If
            If value = True Then
                Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")}) 'byte.ToString converts to ascii character

                Dim newByteFlg5 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg5")}) 'byte.ToString converts to ascii character
                Dim newPwmFlgArray(1) As Byte
                newByteFlg1(1) = False 'Clear the pwm mode bit
                newByteFlg1(0) = True
                newByteFlg1.CopyTo(newPwmFlgArray, 0)

                newByteFlg5(2) = False ' Analog mode b2 - 0: PWM Mode 1: Analog Mode
                newByteFlg5(3) = False ' PWM/4-20mA select b3 - 0 PWM, 1 - 4-20
                newByteFlg5(0) = True   ' Active high/low analog/PWM input state

                newByteFlg5.CopyTo(newPwmFlgArray, 1)

                Me.ByteValueAt("_nvFlg1") = newPwmFlgArray(0)
                Me.ByteValueAt("_nvFlg5") = newPwmFlgArray(1)


            End If
        End Set
    End Property

    Protected Overrides Property Discrete_Mode() As Boolean

        Get
            Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")})
            If newByteFlg1(0) = False And newByteFlg1(1) = True Then

                Return True
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then

                Dim newByteFlg1 As New BitArray(New Byte() {Me.ByteValueAt("_nvFlg1")})
                Dim newPwmFlgArray(0) As Byte
                ' _nvFlg5 is not touched, so the analog and PWM bits keep their previous values.
                newByteFlg1(0) = False
                newByteFlg1(1) = True
                newByteFlg1.CopyTo(newPwmFlgArray, 0)

                Me.ByteValueAt("_nvFlg1") = newPwmFlgArray(0)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Method for converting values from one unit type to another.
    ''' </summary>
    ''' <param name="Value">Original value in original unit type</param>
    ''' <param name="fromUnits">Type of unit of original value</param>
    ''' <param name="toUnits">Type of unit to convert to</param>
    ''' <returns></returns>
    ''' <remarks>This function calls one function that converts any value to base units and then
    ''' calls a second function that converts a value in base units to a specific type of unit.
    ''' 
    ''' The base unit is English.
    ''' </remarks>
    Function ConvertDemand(ByVal value As Single, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType) As Double
        ' Matching units return the input unchanged, even for Percent. Otherwise the value passes
        ' through Single, which limits precision.
        If toUnits = fromUnits Then
            Return value
        End If

        Dim DemandInEnglish As Single = ConvertDemandToBaseUnits(value, fromUnits)
        Return ConvertDemandFromBaseUnits(DemandInEnglish, toUnits)
    End Function
    ''' <summary>
    ''' Function to convert from user specified units to English units.
    ''' </summary>
    ''' <param name="Value">Demand value</param>
    ''' <param name="fromUnits">Original units</param>
    ''' <returns>Value in English Units</returns>
    ''' <remarks></remarks>
    Private Function ConvertDemandToBaseUnits(ByVal value As Double, ByVal fromUnits As UnitsType) As Double
        'unit conversion factors are based on CCR204353
        Dim answer As Double
        Select Case fromUnits
            Case UnitsType.Percent
                ' GetFullOutput throws outside torque and speed modes, so Percent conversions work
                ' only there. Example: 50 % at the high speed range gives 0.5 * 1900 = 950.
                answer = CType(value / 100, Double) * Me.GetFullOutput()
            Case UnitsType.English
                answer = value
            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    ' Example: 1699 metric gives 1000 English in CFM mode. Torque multiplies by
                    ' 11.801, and speed passes through unchanged.
                    answer = CType(value / 1.699F, Double)
                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    answer = CType(value * 11.801F, Double)
                ElseIf Me.RegMode = RegulationMode.SPEED Then
                    answer = value
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
        Return answer
    End Function
    ''' <summary>
    ''' Function to convert from English units to user specified units
    ''' </summary>
    ''' <param name="Value">Demand value</param>
    ''' <param name="toUnits">Desired units</param>
    ''' <returns>Value in desired units</returns>
    ''' <remarks></remarks>
    Private Function ConvertDemandFromBaseUnits(ByVal value As Single, ByVal toUnits As UnitsType) As Single
        Dim answer As Single

        Select Case toUnits
            Case UnitsType.Percent
                ' A full output of 0 reports 100 % instead of dividing by zero.
                If Me.GetFullOutput() > 0 Then
                    answer = value / Me.GetFullOutput() * 100
                Else
                    answer = 100
                End If
            Case UnitsType.English
                answer = value
            Case UnitsType.Metric
                If Me.RegMode = RegulationMode.CFM Then
                    answer = value * AF_FACTOR_CUBIC_METER_PER_HOUR
                ElseIf Me.RegMode = RegulationMode.TORQUE Then
                    answer = value / AF_FACTOR_NEWTON_METERS
                ElseIf Me.RegMode = RegulationMode.SPEED Then
                    answer = value
                Else
                    Throw New NotSupportedException("Regulation Mode is not supported")
                End If
            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select
        Return answer
    End Function
    Function DemandFromByteValueByRegMode(Dmnd As Short) As Double


        'if the original mode is specified as % and the Regmode is speed, we will still show demand in % as a ByteValue.
        If DemandUnits = UnitsType.Percent Then
            ' Percent takes priority over every regulation mode. Example: 128 / 255 * 100 = 50.2.
            Return (Dmnd * 100) / CType(&HFF, Double)
        End If

        Select Case RegMode
            Case RegulationMode.TORQUE
                Return ConvertDemand(CType(CalcDemandByteValueToTorque(Dmnd), Single), UnitsType.English, DemandUnits)
            Case RegulationMode.SPEED
                Return SpeedInRPM(Dmnd)
            Case RegulationMode.CFM
                ' Example: 128 * 2400 / 255 = 1204.7 when AirflowDemandMax falls back to 2400.
                Return CDbl(Dmnd) * CDbl(AirflowDemandMax) / 255
            Case Else
                Return CType(Dmnd, Double)
        End Select
    End Function

    Public Function CalcDemandByteValueToTorque(ByVal demandByteValue As Short) As Double
        ' Zero and negative values are returned unchanged without computing the conversion factor,
        ' which divides by GetFullOutput.
        If demandByteValue > 0 Then
            Return CType(demandByteValue / GetDemandConversionFactor(), Double)
        End If
        Return demandByteValue
    End Function

    Overrides ReadOnly Property RptHorsepower As String
        Get
            ' The larger of the Min and Max PWM demands is used, with PWM speed scaling forced.
            ' Example: 1164 RPM at 40 lb-ft gives 1164 * 40 / 84.5 / 746 = 0.74, shown as 0.7.
            If Me.PWMDemand(PWMDemandLevel.Min) > Me.PWMDemand(PWMDemandLevel.Max) Then
                Return Math.Round(CType(Me.SpeedInRPM(Me.PWMDemand(PWMDemandLevel.Min), True) * Me.GetFullOutputTorque() / 84.5 / 746, Double), 1)
            Else
                Return Math.Round(CType(Me.SpeedInRPM(Me.PWMDemand(PWMDemandLevel.Max), True) * Me.GetFullOutputTorque() / 84.5 / 746, Double), 1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Method to return the max allowable output for the selected regulation mode
    ''' </summary>
    ''' <returns>Max allowable boom in selected regulation mode</returns>
    ''' <remarks></remarks>
    Overrides Function GetFullOutput() As Short

        ' The MIN_OUTPUT(%) can be computed using the following algorithm.

        ' OutputOffset is 2% for x3 and i-drive     

        ' The output % is computed as ((TqTapx * HPrpmFullOutput/HPrpmTapX) * (PWMDemandx - DemandOffset))/(PWMDemandFullOutput - DemandOffset)

        ' PWMDemandFullOutput = PWM demand for full output.
        ' PWMDemandx = PWM demand for which output % is desired.
        ' The demand offset is described above.
        ' HPrpmFullOutput and HPrpmx simply provide the HP and full output RPM desired.

        '        1 HP                       2400                 13.4                1046               255         2
        'MIN 15*(((          * (DemandX -          ))/(DemandFullOutput - DemandOffset)) /  (HPrpmFullOutput / HPrpmX)
        '     100 (HPrpmX/HPrpmFullOutput)            84.5 (73.6 ft lb/746)(746)         (13.4*84.5 J/746)   ((FullOutput - DemandOffset?
        Select Case Me.RegMode
            ' Torque mode returns the rounded full-output torque, for example 40. Any other mode,
            ' CFM included, throws.
            Case RegulationMode.TORQUE
                Return CType(Math.Round(Me.GetFullOutputTorque()), Short)
            Case RegulationMode.SPEED
                Return CType(Me.GetFullOutputSpd(), Short)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    ''' <summary>
    ''' Method used to return the max torque (Lb/ft) SyMax is capable of
    ''' </summary>
    ''' <returns>Max Torque</returns>
    ''' <remarks></remarks>
    Overrides Function GetFullOutputTorque() As Double
        ' The byte holds half the torque, so only even values from 0 to 510 are possible.
        Return CType(Me.ByteValueAt("_nvMaxTq_Hp"), Single) * 2.0
    End Function

    ''' <summary>
    ''' Method used to set the Max Torque setting for the SyMax product
    ''' </summary>
    ''' <param name="TorqueInLb"></param>
    ''' <remarks>Is the inverse of the GetFullOutput()</remarks>
    Sub SetFullOutputTq(ByVal TorqueInLb As Single)
        ' Halving rounds to even, so 41 becomes 20.5, stored as 20 and read back as 40. Inputs
        ' above 511 do not fit in a byte.
        Me.ByteValueAt("_nvMaxTq_Hp") = CType(TorqueInLb / 2.0, Byte)
    End Sub

    ''' <summary>
    ''' Method for getting the full-output Speed for the motor's speed tap in RPM
    ''' </summary>
    ''' <returns>Motor's known full-output speed for it's speed tap (Changes with high/low speed range)</returns>
    ''' <remarks>SyMax product has a full output speed of 1300/1900 for low/high speed range when 
    ''' a speed of 46 is obtained</remarks>
    Function GetFullOutputSpd() As Single
        ' This depends only on the speed range bit.
        If SpeedRange = Speed_Range.High Then
            Return 1900
        Else
            Return 1300
        End If
    End Function
    ''' <summary>
    ''' Method to determine if a certain tap on the motor is active
    ''' </summary>
    ''' <param name="tapNo">The Tap to measure</param>
    ''' <returns>TapState.active signifies the Tap is active, while
    ''' TapState.inactive signifies that the Tap is not active</returns>
    ''' <remarks></remarks>
    Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState
        ' NumTaps = 0 means "ask Taps", so an explicit 0 cannot mean zero taps. With nothing
        ' configured, Taps gives 0 and only T0 is active.
        If NumTaps = 0 Then
            NumTaps = Me.Taps

        End If

        ' Counts outside 0-8 make every tap inactive, including T0.
        If NumTaps < 0 Or NumTaps > 8 Then
            Return TapState.inactive
        End If

        Select Case tapNo

            Case Tap.T0
                If NumTaps >= 0 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T1
                If NumTaps >= 1 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T2
                If NumTaps >= 2 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T3
                If NumTaps >= 3 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T4
                If NumTaps >= 4 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T5
                If NumTaps >= 5 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T6
                If NumTaps >= 6 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T7
                If NumTaps >= 7 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Tap.T8
                If NumTaps = 8 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If
            Case Else
                Return TapState.inactive
        End Select
    End Function

    ''' <summary>
    ''' Gets the current speed factor based on the mode of the motor
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSpeedFactor(Optional ByVal bolOverride As Boolean = False) As Double

        If bolOverride Then
            ' With bit 5 of _nvMflg2 clear the factor is 44 / 1 = 44, and with it set it is 44 / 2
            ' = 22.
            Return CDbl(44 / (2 ^ CType((Me.ByteValueAt("_nvMflg2") And &H20) >> 5, Int16)))
        Else
            ' OpMode is read on every call, so conversions follow whatever mode flags are in
            ' memory at that moment.
            Select Case Me.OpMode
                Case OperatingMode.PWM, OperatingMode.PWM_0_10V, OperatingMode.PWM_4_20mA
                    Return CDbl(44 / (2 ^ CType((Me.ByteValueAt("_nvMflg2") And &H20) >> 5, Int16)))
                Case OperatingMode.TSTAT
                    Return 22
                Case Else
                    Return 22
            End Select
        End If
    End Function

    ''' <summary>
    ''' Gets the current speed exponent based on the mode of the motor
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSpeedExponent(Optional ByVal bolOverride As Boolean = False) As Short

        If bolOverride Then
            Return 8
        Else
            Select Case Me.OpMode
                Case OperatingMode.PWM, OperatingMode.PWM_0_10V, OperatingMode.PWM_4_20mA
                    Return 8
                Case OperatingMode.TSTAT
                    Return 5
                Case Else
                    Return 5
            End Select
        End If
    End Function
    ''' <summary>
    ''' Property which allows the user to read or set the max CFM for 
    ''' the variable speed drive
    ''' </summary>
    ''' <value>Short containing the max CFM for the VSD</value>
    ''' <returns>Short containing the max CFM for the VSD</returns>
    ''' <remarks></remarks>
    Property AirflowDemandMax() As Short
        Get
            Dim MaxCFM As Short = CType(Me.WordValueAt("_nvMaxCFM"), Short)

            ' A stored 0 means "use the horsepower default", so writing 0 reads back as the
            ' default. The setter stores 0 as it is.
            If MaxCFM = 0 Then
                MaxCFM = GetDefaultMaxAirflow()
            End If

            Return MaxCFM
        End Get
        Set(ByVal Value As Short)
            Me.WordValueAt("_nvMaxCFM") = Value
        End Set

    End Property

    ''' <summary>
    ''' Gets the default max airflow for the motor based on HP rating
    ''' </summary>
    ''' <returns>Short containing the default max airflow</returns>
    ''' <remarks></remarks>
    Function GetDefaultMaxAirflow() As Short
        Select Case Me.Horsepower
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
                ' An unlisted rating gets 2400.
                Return 2400
        End Select
    End Function

    Property DemandConstant_Airflow(ByVal Constant As ConstantLetter, Optional ByVal Emulate2P3 As Boolean = False) As Double
        Get
            Return GetDemandConstant(Constant)
        End Get
        Set(ByVal Value As Double)
            SetDemandConstant(Constant, Value, Emulate2P3)
        End Set
    End Property

    'Return the Constant value for the specified parameter
    Private Function GetDemandConstant(ByVal constant As ConstantLetter) As Double
        Select Case constant
            Case ConstantLetter.A1
                ' A1 spans 1-2, A2 spans 0-1 and A4 spans 0-2, all in steps of 1/255 (A4 in steps
                ' of 2/255).
                Return CType(Me.ByteValueAt(LookupDemandConstantTag(constant)), Double) / 255 + 1
            Case ConstantLetter.A2
                Return CType(Me.ByteValueAt(LookupDemandConstantTag(constant)), Double) / 255
            Case ConstantLetter.A3
                ' The high byte is divided by 16 and the low byte by 4096. That equals the whole
                ' word / 4096, so the result is 2 ^ -(word / 2048). Example: word &H0100 gives 2 ^
                ' -0.125 = 0.917.
                Dim TempVal As Integer = Me.WordValueAt(LookupDemandConstantTag(constant))
                Dim A3Mantissa As Short = CType((TempVal And &HFF00) >> 8, Short)
                Dim A3Exponent As Short = CType(TempVal And &HFF, Short)
                Dim result As Double = Math.Exp((A3Mantissa / 2 ^ 4 + A3Exponent / 2 ^ 12) * 2 * Math.Log(2))
                If result = 0 Then
                    Return 1
                End If
                Return CType(1 / result, Double)
            Case ConstantLetter.A4
                Return CType(Me.ByteValueAt(LookupDemandConstantTag(constant)), Double) * 2 / 255
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function

    'Resolve the constant lookup tag
    Private Shared Function LookupDemandConstantTag(ByVal constant As ConstantLetter) As String
        Select Case constant
            Case ConstantLetter.A1  'a1 is a combo byte (0-255) slope constant
                Return "_nvA1"
            Case ConstantLetter.A2  'a2 is a combo byte (0-255) offset constant
                Return "_nvA2"
            Case ConstantLetter.A3  'a3 is a combo word (0-65535) offset constant
                Return "_nvA3"
            Case ConstantLetter.A4  'a4 is a combo byte (0-255) cross-constant constant
                Return "_nvA4"
            Case Else
                Throw New InvalidDataException("Invalid demand constant letter value")
        End Select
    End Function

    'Set the Constant value for the specified parameter
    Private Sub SetDemandConstant(ByVal constant As ConstantLetter, ByVal value As Double, Optional ByVal Emulate2P3 As Boolean = False)
        Dim floatResult As Single
        Dim nvA1 As Short
        Dim nvA2 As Short
        Dim nvA3 As Integer
        Dim nvA4 As Short

        ' Both branches use the same encodings and clamps. Emulate2P3 only narrows the value to
        ' Single first, so the rounding is done at Single precision.
        If Emulate2P3 Then
            floatResult = CType(value, Single)
            ' There is no Case Else, so an unknown constant letter writes nothing here, while
            ' GetDemandConstant throws for it.
            Select Case constant
                Case ConstantLetter.A1
                    If floatResult > 2 Then floatResult = 2
                    If floatResult < 1 Then floatResult = 1
                    ' Out-of-range inputs are clamped without error. Math.Round rounds halves to
                    ' even: 1.5 gives (0.5 * 255) = 127.5, stored as 128.
                    nvA1 = CType(Math.Round((floatResult - 1) * 255), Short)
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CType(nvA1 And &HFF, Byte)
                Case ConstantLetter.A2
                    If floatResult > 1 Then floatResult = 1
                    If floatResult < 0 Then floatResult = 0
                    nvA2 = CType(Math.Round(floatResult * 255), Short)
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CType(nvA2 And &HFF, Byte)
                Case ConstantLetter.A3
                    If floatResult > 0.001F Then floatResult = 0.001F
                    If floatResult < 0.000000000234F Then floatResult = 0.000000000234F 'demand = 1 / (e ^ (((_nvA3 >> 9) / (2 ^ 4) + (_nvA3 And -256) / (2 ^ 12)) * 2 * 0.693))
                    nvA3 = CType(Math.Round(Math.Log(1 / floatResult) / Math.Log(2) / 2 * (2 ^ 12)), Integer)
                    Me.WordValueAt(LookupDemandConstantTag(constant)) = nvA3 And &HFFFF
                Case ConstantLetter.A4
                    If floatResult > 2 Then floatResult = 2
                    If floatResult < 0 Then floatResult = 0
                    ' The range 0-2 maps onto 0-255. Example: 1.0 gives 127.5, stored as 128. The
                    ' getter reads 128 * 2 / 255 = 1.004.
                    nvA4 = CType(Math.Round(floatResult * 255 / 2), Short)
                    Me.ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = CType(nvA4 And &HFF, Byte)
            End Select
        Else
            Select Case constant
                Case ConstantLetter.A1
                    If value > 2 Then value = 2
                    If value < 1 Then value = 1
                    nvA1 = CType(Math.Round((value - 1) * 255), Short)
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CType(nvA1 And &HFF, Byte)
                Case ConstantLetter.A2
                    If value > 1 Then value = 1
                    If value < 0 Then value = 0
                    nvA2 = CType(Math.Round(value * 255), Short)
                    Me.ByteValueAt(LookupDemandConstantTag(constant)) = CType(nvA2 And &HFF, Byte)
                Case ConstantLetter.A3
                    If value > 1 / 1000 Then value = 1 / 1000
                    If value < 2.34 * (10 ^ -10) Then value = 2.34 * (10 ^ -10)
                    ' This encodes word = round(log2(1 / value) / 2 * 4096). The clamps keep it
                    ' inside 16 bits: 0.001 gives 20410, and 2.34e-10 gives about 65521.
                    nvA3 = CType(Math.Round(Math.Log(1 / value) / Math.Log(2) / 2 * (2 ^ 12)), Integer)
                    Me.WordValueAt(LookupDemandConstantTag(constant)) = nvA3 And &HFFFF
                Case ConstantLetter.A4
                    If value > 2 Then value = 2
                    If value < 0 Then value = 0
                    nvA4 = CType(Math.Round(value * 255 / 2), Short)
                    Me.ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = CType(nvA4 And &HFF, Byte)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Property which gets or sets the present Speed Range of the motor
    ''' </summary>
    ''' <value>Speed_Range.High for high speed range, Speed_range.low for low
    ''' speed range</value>
    ''' <returns>Speed_Range.High for high speed range, Speed_range.low for low
    ''' speed range</returns>
    ''' <remarks></remarks>
    Public Property SpeedRange() As Speed_Range
        Get
            ' Clearing bit 5 changes nothing exactly when it is already clear, which means Low.
            If Me.ByteValueAt("_nvMFlg2") = ClearBit(Me.ByteValueAt("_nvMFlg2"), 5) Then 'mask bits b7-b5
                Return Speed_Range.Low
            Else
                Return Speed_Range.High
            End If
        End Get
        Set(ByVal value As Speed_Range)
            Select Case value
                Case Speed_Range.Low
                    Me.ByteValueAt("_nvMFlg2") = ClearBit(Me.ByteValueAt("_nvMFlg2"), 5)
                Case Speed_Range.High
                    Me.ByteValueAt("_nvMFlg2") = SetBit(Me.ByteValueAt("_nvMFlg2"), 5)
                ' Any other value leaves the byte as it is.
                Case Else

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Method which is used in the process of determining how much torque to apply
    ''' to a value
    ''' </summary>
    ''' <returns>Double </returns>
    ''' <remarks></remarks>
    Private Function GetDemandConversionFactor() As Double
        'The full output for TorqueMode can be represented as follows
        '       Full Output = (FullOutputTorque *HPrpmfullOutput)/(HPrpmTest * MagicL) - Demand_Flat_Area_End 
        '       Flat_Area_start can be zero for 1-hp application 
        ' Taking inverse to calculate Torque from full output ( and PwmDemand)
        '       Torque Based on PWMDemand = FullOutputTorque/PwmDemandFullOutput *(PWMDemand - PwmDemand's Offset) 

        Return CType(255.0F / Me.GetFullOutput(), Single)  'GetFullOutput Determines the slope based on the original computing of the slope according to i3 Z360 and i2 software. 
    End Function

    ''' <summary>
    ''' Property which determines whether to pull the motor off of tap during a zero-drive condition
    ''' </summary>
    ''' <value>True if motor to turn off tap in zero-drive condition</value>
    ''' <returns>True if motor to turn off tap in zero-drive condition</returns>
    ''' <remarks></remarks>
    Public Property MotorOffAtZeroDC() As Boolean
        Get
            ' Bit 3 of _nvMflg1.
            Return GetBit(Me.ByteValueAt("_nvMflg1"), 3)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                'motor pulls off tap during zero drive cycle
                Me.ByteValueAt("_nvMFlg1") = SetBit(Me.ByteValueAt("_nvMflg1"), 3)

            Else
                'motor does not pull off tap during zero drive cycle
                Me.ByteValueAt("_nvMFlg1") = ClearBit(Me.ByteValueAt("_nvMflg1"), 3)
            End If
        End Set
    End Property
    ''' <summary>
    ''' This method converts proper torque, speed (RPM), or demand values into
    ''' byte vslues which can be understood by the SyMax motor
    ''' </summary>
    ''' <param name="Dmnd">Demand value of its current type.</param>
    ''' <returns>A value of 0-255 representing demand, speed, or torque</returns>
    ''' <remarks></remarks>
    Function ProperDemandInByte(ByVal Dmnd As Double) As Short
        Select Case Me.DemandUnits
            Case UnitsType.Percent
                ' Example: 50 % gives 127.5, which rounds to even as 128.
                Return CType((Dmnd * 255) / 100, Short)
        End Select
        Select Case RegMode
            Case RegulationMode.TORQUE
                Return CType(TorqueAsByte(Dmnd), Short)
            Case RegulationMode.SPEED
                ' Dmnd is rounded to an Integer before the speed conversion.
                Return CType(SpeedInByte(CType(Dmnd, Integer)), Short)
            Case Else
                ' CFM and any other mode return Dmnd as a Short without scaling.
                Return CType(Dmnd, Short)
        End Select
    End Function

    Property FeedbackCoeffP As Short
        Get
            Return Me.ByteValueAt("_nvFbkKp")
        End Get
        Set(value As Short)
            ' Values above 255 are clamped. Negative values are not clamped and do not fit the
            ' Byte conversion.
            Me.ByteValueAt("_nvFbkKp") = CByte(Math.Min(CShort(255), value))
        End Set
    End Property

    Property FeedbackCoeffI As Short
        Get
            Return Me.ByteValueAt("_nvFbkKi")
        End Get
        Set(value As Short)
            Me.ByteValueAt("_nvFbkKi") = CByte(Math.Min(CShort(255), value))
        End Set
    End Property

    Property FeedbackCoeffD As Short
        Get
            Return Me.ByteValueAt("_nvFbkKd")
        End Get
        Set(value As Short)
            Me.ByteValueAt("_nvFbkKd") = CByte(Math.Min(CShort(255), value))
        End Set
    End Property

End Class
