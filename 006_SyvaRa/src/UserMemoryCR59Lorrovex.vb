' Models the CR59 Lorrovex settings image as named bytes read and written through ByteValueAt,
' with the base UserMemory class supplying the image, map and shared helpers. The constructor
' builds the memory map and defaults while GUID updates are held off. Most properties then
' translate between typed values and bit fields of one byte. Where two fields share a byte
' (_nvFlg1 mode bits, _nvSr* slew nibbles, _nvDelFlg* delay and rotation), each setter masks the
' byte so the other field survives. Fixed offsets and byte counts describe the production and user
' memory blocks, and Group maps identifying bytes to a group code through an XML lookup table.
Imports ECM_Toolbox_Exception_Lib

''' <summary>
''' Settings memory for the CR59 Lorrovex. Several bytes pack two fields, and each setter rewrites
''' only its own bits of the shared byte.
''' </summary>
Public Class UserMemoryCR59Lorrovex
    Inherits UserMemory
    ' // allow all constructors to gen. a GUID after this init is complete
    Public Sub New(Optional ByVal Path As String = "")
        ' The base constructor always gets an empty path; the caller's Path is used only for the
        ' MemoryMap below.
        MyBase.New("")
        blnAllowGUIDUpdate = False                      ' don't create GUID until init complete

        ' // init m_vEE
        Dim m As Integer
        ' Every element of the image is zeroed first, so InitDefaults writes onto a cleared image
        ' and any byte it leaves alone reads as 0.
        For m = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(m) = 0
        Next

        ' The map is assigned before InitDefaults and the secondary memory are set up, so it is in
        ' place when they run.
        Map = New MemoryMap(ProductTypes.ECM_CR59_Lorrovex, Path)
        InitDefaults()
        GUID_ee = Guid.NewGuid                          ' // gen GUID 
        m_PgmVolts = "230v"
        ' // init alternate map
        m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.ECM_CR59_Lorrovex, SecondaryUserMemory.ReadType.Full)
        ' // allow GUID updates'
        blnAllowGUIDUpdate = True
    End Sub

    ''' <summary>
    ''' The getter reports the base RegMode rather than reading the bit directly.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.CFM
        End Get
        Set(ByVal value As Boolean)
            If Constant_CFM_Mode_Allowed Then
                If value Then
                    ' Bits 3 and 4 of _nvFlg1 act as a pair: &HE7 clears both, then bit 3 is set,
                    ' so CFM and speed mode never both end up set. Example: &H10 And &HE7 = &H00,
                    ' Or &H8 = &H08.
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HE7) Or &H8
                Else
                    ' Clearing only bit 3 leaves bit 4 untouched, so turning CFM off does not
                    ' switch speed mode on.
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And (Not &H8))
                End If
            Else
                ' When CFM mode is not allowed, any write, even True, clears the bit.
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And (Not &H8))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mirrors Constant_CFM_Mode, but uses bit 4 (&amp;H10) of _nvFlg1.
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            Return RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal value As Boolean)
            If Constant_Speed_Mode_Allowed Then
                If value Then
                    ' Example: &H08 And &HE7 = &H00, Or &H10 = &H10, which replaces CFM mode with
                    ' speed mode.
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HE7) Or &H10
                Else
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And (Not &H10))
                End If
            Else
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And (Not &H10))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Each tap's demand is one whole byte, so the usable range is 0 to 255. Any tap other than T0
    ''' to T2 throws.
    ''' </summary>
    Default Public Overrides Property Demand(ByVal tapNo As UserMemory.Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return CShort(ByteValueAt("_nvSpd0"))
                Case Tap.T1
                    Return CShort(ByteValueAt("_nvSpd1"))
                Case Tap.T2
                    Return CShort(ByteValueAt("_nvSpd2"))
                Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select

        End Get
        Set(ByVal value As Short)

            ' // ensure value is in range
            If value < 0 Or value > 255 Then
                Throw New UserMemoryException("Torque value out of range.")
            End If

            ' // set properties
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvSpd0") = CByte(value)
                Case Tap.T1
                    ByteValueAt("_nvSpd1") = CByte(value)
                Case Tap.T2
                    ByteValueAt("_nvSpd2") = CByte(value)
                Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException()
            End Select
        End Set
    End Property
    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        Get
            Return ProductTypes.ECM_CR59_Lorrovex
        End Get
    End Property
    ''' <summary>
    ''' The voltage argument is ignored and the result is always 2.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
        Return 2
    End Function
    ''' <summary>
    ''' The getter checks the flags in a fixed order: PWM first, then discrete, then serial. If
    ''' several are set, the first one wins, and if none is set the result is TSTAT.
    ''' </summary>
    Public Overrides Property OpMode() As OperatingMode
        Get
            If PWM_Mode Then Return OperatingMode.PWM
            If Discrete_Mode Then Return OperatingMode.TSTAT
            If Serial_Input_Mode Then Return OperatingMode.SERIAL
            ' // if no operating mode set in EEPROM image, default to TStat
            Return OperatingMode.TSTAT
        End Get

        Set(ByVal value As OperatingMode)
            ' Only the chosen mode flag is set to True here. Whether the other flags get cleared
            ' depends on those base properties.
            Select Case value
                Case OperatingMode.PWM
                    PWM_Mode = True
                Case OperatingMode.TSTAT
                    Discrete_Mode = True
                Case OperatingMode.SERIAL
                    Serial_Input_Mode = True
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property
    Public Overrides Property OutputState() As Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(ByVal value As Output_Mode)
            SetOutputMode(value)
        End Set
    End Property
    ''' <summary>
    ''' Copy A covers 13 bytes starting at offset &amp;H00D4. The Short count and the High/Low byte
    ''' pair (&amp;H00, &amp;H0D) encode the same value.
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
            Return &HD
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return &H0
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return &HD4
        End Get
    End Property
    ''' <summary>
    ''' Copy B covers 6 bytes starting at offset &amp;H0100 (High &amp;H01, Low &amp;H00).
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
            Return &H6
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Return &H1
        End Get
    End Property
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return &H0
        End Get
    End Property
    ''' <summary>
    ''' Rotation is read and written through the base GetRotation and SetRotation on the _nvDelFlg*
    ''' byte that also holds OffDelay in its upper nibble.
    ''' </summary>
    Public Overrides Property Rotation(ByVal tapNo As UserMemory.Tap) As UserMemory.Rotation_Direction
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetRotation(ByteValueAt("_nvDelFlg0"))
                Case Tap.T1
                    Return GetRotation(ByteValueAt("_nvDelFlg1"))
                Case Tap.T2
                    Return GetRotation(ByteValueAt("_nvDelFlg2"))
                Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As UserMemory.Rotation_Direction)
            ' A tap outside T0 to T2 matches no case and is silently ignored here, while the
            ' getter throws.
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), Value)
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), Value)
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), Value)
            End Select
        End Set
    End Property
    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            Select Case Horsepower
                Case HP.OneFifteenth : Return "1/15"
                Case HP.OneTenth : Return "1/10"
                Case Else : Return "???"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Slew down (off) lives in the low nibble of _nvSr*. The nibble is turned into a decimal
    ''' string before the base GetSlewRate converts it. Example: &amp;H52 gives "2".
    ''' </summary>
    Public Overrides Property SlewOff(ByVal tapNo As UserMemory.Tap) As UserMemory.Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate(CStr(CInt(ByteValueAt("_nvSr0")) And &HF))
                Case Tap.T1
                    Return GetSlewRate(CStr(CInt(ByteValueAt("_nvSr1")) And &HF))
                Case Tap.T2
                    Return GetSlewRate(CStr(CInt(ByteValueAt("_nvSr2")) And &HF))
                Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As UserMemory.Slew_Rate)

            If CByte(Value) < 0 Or CByte(Value) > 15 Then
                Throw New UserMemoryException("Slew Down(Off) value out of range.")
            End If

            Dim b As Byte

            ' // ensure value is not > 0xF
            b = CByte(CByte(Value) And &HF)

            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvSr0") = CByte(b Or (ByteValueAt("_nvSr0") And &HF0))
                Case Tap.T1
                    ByteValueAt("_nvSr1") = CByte(b Or (ByteValueAt("_nvSr1") And &HF0))
                Case Tap.T2
                    ByteValueAt("_nvSr2") = CByte(b Or (ByteValueAt("_nvSr2") And &HF0))
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Slew up (on) is the high nibble of _nvSr*. The shift binds tighter than And, so &amp;H57
    ''' &gt;&gt; 4 And &amp;HF gives 5.
    ''' </summary>
    Public Overrides Property SlewOn(ByVal tapNo As UserMemory.Tap) As UserMemory.Slew_Rate
        Get
            Select Case tapNo
                Case Tap.T0
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr0") >> 4 And &HF))
                Case Tap.T1
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr1") >> 4 And &HF))
                Case Tap.T2
                    Return GetSlewRate(CStr(ByteValueAt("_nvSr2") >> 4 And &HF))
                Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As UserMemory.Slew_Rate)
            Dim b As Byte

            If CByte(Value) < 0 Or CByte(Value) > 15 Then
                Throw New UserMemoryException("Slew Up(On) value out of range.")
            End If

            ' // convert value to bits for Slew Up(On) (Upper Nibble) and ensure value is not > 0xF
            b = CByte(Value) << 4

            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvSr0") = CByte(b Or (ByteValueAt("_nvSr0") And &HF))
                Case Tap.T1
                    ByteValueAt("_nvSr1") = CByte(b Or (ByteValueAt("_nvSr1") And &HF))
                Case Tap.T2
                    ByteValueAt("_nvSr2") = CByte(b Or (ByteValueAt("_nvSr2") And &HF))
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Tap state follows the tap count: count 0 leaves only T0 active, count 1 makes T0 and T1
    ''' active, and any other count makes every tap inactive.
    ''' </summary>
    Public Overrides Function TapActive(ByVal tapNo As UserMemory.Tap, Optional ByVal NumTaps As Integer = 0) As UserMemory.TapState

        ' // if memory value was not passed in, use current memory
        If 0 = NumTaps Then NumTaps = Taps

        Select Case NumTaps
            Case 0
                Select Case tapNo
                    Case Tap.T0
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            Case 1
                Select Case tapNo
                    Case Tap.T0
                        Return UserMemory.TapState.active
                    Case Tap.T1
                        Return UserMemory.TapState.active
                    Case Else
                        Return UserMemory.TapState.inactive
                End Select
            Case Else
                Return UserMemory.TapState.inactive
        End Select
    End Function
    ''' <summary>
    ''' The result is 1 when tap 1 has a nonzero demand and 0 otherwise, so it never exceeds 1. This
    ''' makes TapActive's count-0 branch the default.
    ''' </summary>
    Public Overrides ReadOnly Property Taps() As Short
        Get
            If ByteValueAt("_nvSpd1") <> 0 Then Return 1
            If ByteValueAt("_nvSpd0") <> 0 Then Return 0
            Return 0
        End Get

    End Property
    ''' <summary>
    ''' User memory covers 262 bytes starting at &amp;H2800. The pass marks block is 1 byte whose
    ''' high offset byte is also &amp;H28. Only that high byte is overridden in this class.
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
    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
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
            Return &H0
        End Get
    End Property
    ''' <summary>
    ''' Builds a lookup key from four image bytes and returns the matching Group column from
    ''' GroupLookup.xml. If no row matches, the key itself is returned. Any exception returns
    ''' "-----" and leaves blnGroupFoundInFile as the caller passed it.
    ''' </summary>
    Public Overrides Function Group(Optional ByRef blnGroupFoundInFile As Boolean = False, Optional ByVal Path As String = "") As String
        Dim ControllerType As Integer
        Dim MotorVoltage As Integer
        Dim ControllerRev As Integer
        Dim Machine As Integer
        Dim RowFilter As String
        Dim ds As New DataSet
        Dim xmlPath As String

        ' // default return value
        Group = "-----"

        Try

            ' // read controller type
            ControllerType = ByteValueAt("_nvContType")

            ' // get motor voltage
            If (ByteValueAt("_nvMflg0") And &H40) = &H40 Then MotorVoltage = 1 Else MotorVoltage = 0

            ' // get controller rev
            ControllerRev = ByteValueAt("_nvContRev")

            ' // get machine type
            Machine = ByteValueAt("_nvMechType")


            ' // generate group for ECM programmer
            xmlPath = Path

            ' With no path given, the table is read from the application's startup folder.
            If xmlPath = "" Then
                xmlPath = System.Windows.Forms.Application.StartupPath
            End If

            xmlPath = System.IO.Path.Combine(xmlPath, "GroupLookup.xml")
            Using xr As New System.Xml.XmlTextReader(xmlPath)
                ' With no resolver set, the reader fetches nothing that the XML file refers to
                ' outside itself.
                xr.XmlResolver = Nothing
                ds.ReadXml(xr)
            End Using

            ' All four values are compared as strings. Only the first table of the DataSet is
            ' searched.
            RowFilter = "CtrlRev = '" & ControllerRev & "' and "
            RowFilter = RowFilter & "CtrlType = '" & ControllerType & "' and "
            RowFilter = RowFilter & "Voltage = '" & MotorVoltage & "' and "
            RowFilter = RowFilter & "MechByte = '" & Machine & "'"

            Dim dv As New DataView
            dv.Table = ds.Tables(0)
            dv.RowFilter = RowFilter


            ' When several rows match, the first one in view order is used.
            If Not dv.Count <= 0 Then
                ' // row found, get group value
                Group = dv.Item(0)("Group")
                blnGroupFoundInFile = True
            Else
                ' // row not found, default to group composed of the above variables
                Group = ControllerRev & ControllerType & MotorVoltage & Machine
                blnGroupFoundInFile = False
            End If

            dv = Nothing
            ds.Dispose()

        Catch ex As Exception

            Return "-----"

        End Try
    End Function
    ''' <summary>
    ''' Only the exact string "230v" is widened to a range. Any other value is passed through
    ''' unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            Dim v As String
            v = Me.ProgramExpectedVoltage(True)

            ' // instead of '230 Volts'
            If v = "230v" Then Return "208-230v" Else Return ProgramExpectedVoltage(True)
        End Get
    End Property
#Region "CR59 Properties"

    ''' <summary>
    ''' Only the low byte of Value is stored. Example: 300 (&amp;H12C) is stored as &amp;H2C, which
    ''' reads back as 44.
    ''' </summary>
    Public Property MaxOffDelay() As Short
        Get
            Return CShort(ByteValueAt("_nvDelMax"))
        End Get
        Set(ByVal Value As Short)
            ' // mask off high byte
            ByteValueAt("_nvDelMax") = CByte(Value And &HFF)
        End Set
    End Property
    ''' <summary>
    ''' Off delay is the high nibble of _nvDelFlg*, so it reads back in the range 0 to 15. Example:
    ''' &amp;H93 gives 9.
    ''' </summary>
    Public Property OffDelay(ByVal tapNo As UserMemory.Tap) As Short
        Get
            Select Case tapNo
                Case Tap.T0
                    Return CShort(CShort(ByteValueAt("_nvDelFlg0")) >> 4) And &HF
                Case Tap.T1
                    Return CShort(CShort(ByteValueAt("_nvDelFlg1")) >> 4) And &HF
                Case Tap.T2
                    Return CShort(CShort(ByteValueAt("_nvDelFlg2")) >> 4) And &HF
                Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            Dim s As Short
            ' // ensure value is in range
            If Value < 0 Or Value > 15 Then
                Throw New UserMemoryException("OffDelay value out of range.")
            End If

            ' // convert value to bits for Off Delay and ensure value is not > 0xF
            s = CShort(Value << 4)

            ' // set properties
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvDelFlg0") = CByte(s Or (ByteValueAt("_nvDelFlg0") And &HF))
                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = CByte(s Or (ByteValueAt("_nvDelFlg1") And &HF))
                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = CByte(s Or (ByteValueAt("_nvDelFlg2") And &HF))
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Bits 0 and 1 of _nvFlg3 form the output switch. The output reads as ON if either bit is set.
    ''' </summary>
    Private Function GetOutputMode() As UserMemory.Output_Mode
        ' // map the output bits to output mode enumeration
        If 0 = (ByteValueAt("_nvFlg3") And &H3) Then
            Return Output_Mode.Output_OFF
        Else
            Return Output_Mode.Output_ON
        End If
    End Function
    ''' <summary>
    ''' ON sets both bits and OFF clears both, while every other bit of _nvFlg3 is kept. Any other
    ''' mode value leaves the byte unchanged.
    ''' </summary>
    Private Sub SetOutputMode(ByVal mode As UserMemory.Output_Mode)
        Select Case mode
            Case Output_Mode.Output_OFF : ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") And &HFC
            Case Output_Mode.Output_ON : ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H3
            Case Else
                ' // no action
        End Select
    End Sub

#End Region


End Class
