' Converts a SyMAX i56 motor program between three forms: text fields held in m_fields, a
' UserMemorySyMAXi56 memory object, and a motorProgram XML element. LoadProgramNode parses the
' XML. It keeps most settings as text, but writes taps, GUID, voltage, analog inversion and labels
' straight into the memory object. WriteToEE then turns the text fields into memory values through
' the mapping functions, and ReadFromEE copies memory values back into text. GetMotorProgramXML
' builds the XML from both the fields and the memory object, encoding the elements that
' LoadProgramNode or WriteOverridesToEE later decode.
Imports System.ComponentModel
Imports SyvaRa.UserMemory
Imports SyvaRa.XMLBuilder
Imports System.Xml.Linq

Public Class ECM_Model_SyMAX_i56
    Inherits ECM_Model

#Region "Construction"
    ''' <summary>
    ''' Chains to the memory-based constructor, which may already load the maps with an empty path.
    ''' The load here runs only if both flags are still false after that. InitFields then runs a
    ''' second time and resets the fields again.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemorySyMAXi56(MapPath))
        If m_mptsLoaded = False And m_groupsLoaded = False Then LoadMPTsAndGroups(MapPath)
        InitFields()
    End Sub

    ''' <summary>
    ''' Loads the maps with an empty path only when neither the MPT flag nor the group flag is set;
    ''' if either is set, nothing is loaded here.
    ''' </summary>
    Public Sub New(ByVal EE As UserMemorySyMAXi56)
        If m_mptsLoaded = False And m_groupsLoaded = False Then LoadMPTsAndGroups("")
        m_EE = EE
        InitFields()
    End Sub

    ''' <summary>
    ''' Clearing first means a repeated call starts from the same keys with empty text. Most write
    ''' steps treat empty text as "leave the memory unchanged". OpMode is the exception, because
    ''' empty text maps to code 0 and is still written.
    ''' </summary>
    Protected Sub InitFields()
        m_fields.Clear()

        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("controlmode", String.Empty)
        m_fields.Add("outputstate", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdoff", String.Empty)
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("motoroffatdc", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("maxtorque", String.Empty)
        m_fields.Add("feedbackcoeffp", String.Empty)
        m_fields.Add("feedbackcoeffi", String.Empty)
        m_fields.Add("feedbackcoeffd", String.Empty)
        m_fields.Add("airflowdemandmax", String.Empty)
        m_fields.Add("a1", String.Empty)
        m_fields.Add("a2", String.Empty)
        m_fields.Add("a3", String.Empty)
        m_fields.Add("a4", String.Empty)
    End Sub
#End Region


#Region "Properties"

    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 1 'i56
        End Get
    End Property

    Public Property OutputState() As String
        Get
            Return m_fields.Item("outputstate")
        End Get
        Set(ByVal value As String)
            m_fields.Item("outputstate") = value
        End Set
    End Property

    Public Property Pulses() As String
        Get
            Return m_fields.Item("pulses")
        End Get
        Set(ByVal value As String)
            m_fields.Item("pulses") = value
        End Set
    End Property

    Public Property VSpdOff() As String
        Get
            Return m_fields.Item("vspdoff")
        End Get
        Set(ByVal value As String)
            m_fields.Item("vspdoff") = value
        End Set
    End Property

    Public Property VSpdOn() As String
        Get
            Return m_fields.Item("vspdon")
        End Get
        Set(ByVal value As String)
            m_fields.Item("vspdon") = value
        End Set
    End Property

    Public Property MotorOffAtDC() As String
        Get
            Return m_fields.Item("motoroffatdc")
        End Get
        Set(ByVal value As String)
            m_fields.Item("motoroffatdc") = value
        End Set
    End Property

    Public Property SpeedRange() As String
        Get
            Return m_fields.Item("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields.Item("speedrange") = value
        End Set
    End Property

    Public Property MaxTorque() As String
        Get
            Return m_fields.Item("maxtorque")
        End Get
        Set(ByVal value As String)
            m_fields.Item("maxtorque") = value
        End Set
    End Property

    Public Property FeedbackCoeffP() As String
        Get
            Return m_fields.Item("feedbackcoeffp")
        End Get
        Set(ByVal value As String)
            m_fields.Item("feedbackcoeffp") = value
        End Set
    End Property

    Public Property FeedbackCoeffI() As String
        Get
            Return m_fields.Item("feedbackcoeffi")
        End Get
        Set(ByVal value As String)
            m_fields.Item("feedbackcoeffi") = value
        End Set
    End Property

    Public Property FeedbackCoeffD() As String
        Get
            Return m_fields.Item("feedbackcoeffd")
        End Get
        Set(ByVal value As String)
            m_fields.Item("feedbackcoeffd") = value
        End Set
    End Property

    'Additional constant airflow constants
    Public Property AirflowDemandMax() As String
        Get
            Return m_fields.Item("airflowdemandmax")
        End Get
        Set(ByVal value As String)
            m_fields.Item("airflowdemandmax") = value
        End Set
    End Property

    Public Property A1() As String
        Get
            Return m_fields.Item("a1")
        End Get
        Set(ByVal value As String)
            m_fields.Item("a1") = value
        End Set
    End Property

    Public Property A2() As String
        Get
            Return m_fields.Item("a2")
        End Get
        Set(ByVal value As String)
            m_fields.Item("a2") = value
        End Set
    End Property

    Public Property A3() As String
        Get
            Return m_fields.Item("a3")
        End Get
        Set(ByVal value As String)
            m_fields.Item("a3") = value
        End Set
    End Property

    Public Property A4() As String
        Get
            Return m_fields.Item("a4")
        End Get
        Set(ByVal value As String)
            m_fields.Item("a4") = value
        End Set
    End Property

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.SYMAX_I56
        End Get
    End Property

    Public Property Poles() As String
        Get
            Return m_fields.Item("poles")
        End Get
        Set(ByVal value As String)
            m_fields.Item("poles") = value
        End Set
    End Property

#End Region


#Region "ee read/write"

    ''' <summary>
    ''' Memory values reach the text fields through ToString, replacing whatever LoadProgramNode or
    ''' a caller had put there; the overrides list is rebuilt last.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        Dim o As UserMemorySyMAXi56 = CType(EE, UserMemorySyMAXi56)

        HorsePower = o.Horsepower.ToString

        MaxTorque = o.GetFullOutputTorque.ToString

        OpMode = o.OpMode.ToString
        ContMode = o.RegMode.ToString
        OutputState = o.OutputState.ToString

        SpeedRange = o.SpeedRange.ToString

        VSpdRotDir = o.PWMRotation.ToString
        VSpdMinDemand = o.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString
        VSpdMaxDemand = o.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString
        VSpdOff = o.PWMTurnOffPoint.ToString
        VSpdOn = o.PWMTurnOnPoint.ToString
        MotorOffAtDC = o.MotorOffAtZeroDC.ToString

        FeedbackCoeffP = o.FeedbackCoeffP.ToString
        FeedbackCoeffI = o.FeedbackCoeffI.ToString
        FeedbackCoeffD = o.FeedbackCoeffD.ToString

        'Get overrides(just deviations for now)
        ReadOverridesFromEE()
    End Sub

    ''' <summary>
    ''' Rebuilds m_Overrides from the memory's ModelOverrides entries, dropping the first three
    ''' characters of each key, so a key such as "abcSPD" gives the name "SPD". A key shorter than
    ''' three characters makes Right throw an ArgumentException.
    ''' </summary>
    Private Shadows Sub ReadOverridesFromEE()

        m_Overrides.Clear()

        Dim oen As IDictionaryEnumerator = EE.ModelOverrides.GetEnumerator

        While oen.MoveNext

            Dim o As New Override
            o.AttribName = Right(oen.Key.ToString, Len(oen.Key) - 3)
            o.AttribValue = oen.Value.ToString
            m_Overrides.Add(o)

        End While

    End Sub


#Region "ee write methods"
    Private Sub WriteContModeToEE()
        Dim cm As RegulationMode = GetContMode(ContMode)
        ' CFM sets the flag only when the memory allows it. Clearing Constant_CFM_Mode does
        ' nothing in this memory, so SPEED sets Constant_Speed_Mode instead. GetContMode maps any
        ' other text, TORQUE included, to the SPEED code, so SPEED is matched by its text here and
        ' any other mode leaves the memory's regulation mode unchanged.
        If (cm = RegulationMode.CFM) Then
            If m_EE.Constant_CFM_Mode_Allowed Then
                m_EE.Constant_CFM_Mode = True
            Else
                m_EE.Constant_CFM_Mode = False
            End If
        ElseIf ContMode = "SPEED" Then
            m_EE.Constant_Speed_Mode = True
        End If
    End Sub

    ''' <summary>
    ''' Empty or unrecognised text becomes 0, the same code as PWM, so this step writes a mode on
    ''' every call.
    ''' </summary>
    Private Sub WriteOpModeToEE()
        m_EE.OpMode = GetOpMode(OpMode)
    End Sub

    ''' <summary>
    ''' Only the names of Output_OFF and Output_Hall are matched; any other text, empty included,
    ''' leaves the memory's output state as it was.
    ''' </summary>
    Private Sub WriteOutputStateToEE()
        Select Case OutputState
            Case Output_Mode.Output_OFF.ToString
                EE.OutputState = Output_Mode.Output_OFF
            Case Output_Mode.Output_Hall.ToString
                EE.OutputState = Output_Mode.Output_Hall
        End Select
    End Sub

    ''' <summary>
    ''' Applies each stored override: the name and value are decoded, the parameter is flagged as
    ''' overridden, and its size code decides how the value is parsed and stored. If the fallback in
    ''' the Catch also throws, the exception leaves this method and stops WriteToEE before the PWM
    ''' and feedback steps.
    ''' </summary>
    Private Shadows Sub WriteOverridesToEE()
        Dim o As Override
        Dim val As String
        Dim parms As String
        Dim parmSize As String

        For Each o In m_Overrides
            If Not o Is Nothing Then

                parms = o.AttribName
                ' Both value and name are decoded with the same flag LoadProgramNode uses, undoing
                ' the Encode that GetMotorProgramXML applied to them.
                val = DecodeText(o.AttribValue, True)
                parms = MemoryMap.ParameterPrefix & DecodeText(parms, True)

                ' The name is tried with the "_nv" prefix first; if setting the flag or reading
                ' the size throws, the decoded name as stored is used for the flag, the size and
                ' the value instead.
                Try
                    EE.Override(parms) = True
                    parmSize = EE.GetParameterSize(parms)
                Catch ex As Exception
                    parms = DecodeText(o.AttribName, True)
                    EE.Override(parms) = True
                    parmSize = EE.GetParameterSize(parms)
                End Try


                ' B and the default case both keep the low 8 bits, so "300" gives 44 and "-1"
                ' gives 255. B parses as Short, so text outside -32768 to 32767 throws, while the
                ' default case accepts the wider Integer range.
                Select Case parmSize

                    Case "B"
                        EE.ByteValueAt(parms) = Convert.ToByte(Short.Parse(val) And 255)

                    Case "W"
                        ' W keeps the low 16 bits, so "70000" is stored as 4464.
                        EE.WordValueAt(parms) = Integer.Parse(val) And 65535

                    Case "L"
                        ' L stores the parsed Long without masking.
                        EE.LongWordValueAt(parms) = Long.Parse(val)

                    Case Else
                        'default to byte
                        EE.ByteValueAt(parms) = Convert.ToByte(Integer.Parse(val) And 255)

                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each airflow value is written only when its field has text, so empty fields keep the
    ''' memory's current values; non-numeric text makes CShort or CDbl throw an
    ''' InvalidCastException.
    ''' </summary>
    Private Sub WriteConstantAirflowToEE()
        Dim eesyma As UserMemorySyMAXi56 = CType(EE, UserMemorySyMAXi56)

        If Not String.IsNullOrEmpty(AirflowDemandMax) Then
            eesyma.AirflowDemandMax = CShort(AirflowDemandMax)
        End If

        If Not String.IsNullOrEmpty(A1) Then
            ' This setter needs a value in airflow units, not QMS.
            eesyma.DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False) = CDbl(A1)
        End If
        If Not String.IsNullOrEmpty(A2) Then
            eesyma.DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False) = CDbl(A2)
        End If
        If Not String.IsNullOrEmpty(A3) Then
            eesyma.DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False) = CDbl(A3)
        End If
        If Not String.IsNullOrEmpty(A4) Then
            eesyma.DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False) = CDbl(A4)
        End If

    End Sub

    ''' <summary>
    ''' Order matters when something fails. A horsepower other than THREEPOINTSEVEN throws before
    ''' anything is written. An exception from a later step leaves the values of the earlier steps
    ''' already in memory.
    ''' </summary>
    Public Overrides Sub WriteToEE()

        Dim eesyma As UserMemorySyMAXi56 = CType(EE, UserMemorySyMAXi56)

        'first just handle string values

        Select Case HorsePower
            ' An empty or Nothing HorsePower lands here, because VB compares Nothing as equal to
            ' "", so horsepower is left as it is.
            Case ""
            Case Else
                m_EE.Horsepower = GetHorsePower(HorsePower)
        End Select

        If Not String.IsNullOrEmpty(MaxTorque) Then
            eesyma.SetFullOutputTq(Single.Parse(MaxTorque))
        End If

        If Not String.IsNullOrEmpty(SpeedRange) Then
            ' Enum.Parse accepts a member name or its number as text; a name that is not in
            ' Speed_Range throws an ArgumentException.
            eesyma.SpeedRange = CType(System.Enum.Parse(GetType(UserMemory.Speed_Range), SpeedRange), Integer)
        End If

        'Then make our calls
        WriteOpModeToEE()
        WriteContModeToEE()
        WriteOutputStateToEE()

        WriteConstantAirflowToEE()

        ' Overrides are written before the PWM and feedback values, so if any of those later steps
        ' writes the same memory setting, the later value is the one that remains.
        WriteOverridesToEE()

        If Not String.IsNullOrEmpty(VSpdRotDir) Then EE.PWMRotation = RotDir(VSpdRotDir)
        If Not String.IsNullOrEmpty(VSpdMinDemand) Then EE.PWMDemand(PWMDemandLevel.Min) = VSpdMinDemand
        If Not String.IsNullOrEmpty(VSpdMaxDemand) Then EE.PWMDemand(PWMDemandLevel.Max) = VSpdMaxDemand
        If Not String.IsNullOrEmpty(VSpdOff) Then EE.PWMTurnOffPoint = VSpdOff
        If Not String.IsNullOrEmpty(VSpdOn) Then EE.PWMTurnOnPoint = VSpdOn

        ' TryParse leaves a coefficient unchanged for empty, non-numeric or out-of-range text;
        ' "40000" exceeds the Short maximum of 32767 and is skipped rather than throwing.
        Dim C As Short
        If Short.TryParse(FeedbackCoeffP, C) Then eesyma.FeedbackCoeffP = C
        If Short.TryParse(FeedbackCoeffI, C) Then eesyma.FeedbackCoeffI = C
        If Short.TryParse(FeedbackCoeffD, C) Then eesyma.FeedbackCoeffD = C
    End Sub
#End Region
#End Region

#Region "value mapping"

    ''' <summary>
    ''' Maps control-mode text to a regulation code: CFM gives 1, and SPEED or any other text gives
    ''' 2.
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Short
        Dim ip As Short
        Select Case strContMode
            Case "SPEED" 'RPM
                ip = Convert.ToInt16(2)
            Case "CFM"
                ip = Convert.ToInt16(1)
            Case Else
                ip = Convert.ToInt16(2)
        End Select

        Return ip
    End Function

    ''' <summary>
    ''' Only THREEPOINTSEVEN is accepted, compared after ToUpper so "ThreePointSeven" also gives 15;
    ''' any other text throws InvalidEnumArgumentException.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short
        Dim op As Short

        Select Case strHP.ToUpper
            Case "THREEPOINTSEVEN"
                op = Convert.ToInt16(15)

            Case Else
                'it's not a standard value, so throw an exception
                Throw New InvalidEnumArgumentException()

        End Select

        Return op
    End Function

    ''' <summary>
    ''' Codes are TSTAT 1, PWM 0, PWM_0_10V 6 and PWM_4_20mA 7; any other text falls back to 0.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Dim ip As Short

        Select Case strOpMode
            Case "TSTAT"
                ip = Convert.ToInt16(1)
            Case "PWM"
                ip = Convert.ToInt16(0)
            Case "PWM_0_10V"
                ip = Convert.ToInt16(6)
            Case "PWM_4_20mA"
                ip = Convert.ToInt16(7)
            Case Else
                ip = Convert.ToInt16(0)
        End Select

        Return ip
    End Function

    ''' <summary>
    ''' CW gives 0 and CCW gives 1. WriteToEE calls this only for non-empty text, so any other text
    ''' there aborts the write with InvalidEnumArgumentException.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Dim ip As Short

        Select Case strRot
            Case "CW"
                ip = Convert.ToInt16(0)
            Case "CCW"
                ip = Convert.ToInt16(1)
            Case Else
                'it's not a standard value, so throw an exception
                Throw New InvalidEnumArgumentException()

        End Select

        Return ip

    End Function

#End Region

#Region "xml"

    ''' <summary>
    ''' Values are kept as they appear in the XML, still encoded, and WriteOverridesToEE decodes
    ''' them when writing. If the overrides element is absent, or an override lacks attribName or
    ''' attribValue, the access on Nothing throws a NullReferenceException after the list has been
    ''' cleared.
    ''' </summary>
    Private Sub LoadOverridesFromXML(ByVal xelOverrides As XElement)

        Me.mOverrides.Clear()

        For Each xeloverride As XElement In xelOverrides.Elements
            Dim o As New Override
            o.AttribName = xeloverride.Element("attribName").Value.Trim
            o.AttribValue = xeloverride.Element("attribValue").Value.Trim
            Me.mOverrides.Add(o)
        Next

    End Sub

    ''' <summary>
    ''' Most elements are optional and become empty text when missing. Element names are matched
    ''' case-sensitively and must match what GetMotorProgramXML writes, for example MaxTorque but
    ''' vspdrotdir.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)

        Dim UseXMLEncoding As Boolean = True

        ' Parsing OuterXml turns the DOM node into an XElement so the LINQ to XML lookups below
        ' can be used.
        Dim xel As XElement = XElement.Parse(element.OuterXml)

        PublicationStatus = GetPublicationStatus(If(xel.Element("publicationStatus") Is Nothing, String.Empty, xel.Element("publicationStatus").Value.Trim))
        Editor = If(xel.Element("editedBy") Is Nothing, String.Empty, xel.Element("editedBy").Value.Trim)
        LastEdited = If(xel.Element("lastEdited") Is Nothing, String.Empty, xel.Element("lastEdited").Value.Trim)

        Notes = If(xel.Element("notes") Is Nothing, String.Empty, xel.Element("notes").Value.Trim)

        OEMPartNumber = If(xel.Element("oemprtnbr") Is Nothing, String.Empty, xel.Element("oemprtnbr").Value.Trim)
        RPartNumber = If(xel.Element("rpnbr") Is Nothing, String.Empty, xel.Element("rpnbr").Value.Trim)
        HorsePower = If(xel.Element("horsepower") Is Nothing, String.Empty, xel.Element("horsepower").Value.Trim)

        OpMode = If(xel.Element("operatingMode") Is Nothing, String.Empty, DecodeText(xel.Element("operatingMode").Value.Trim, UseXMLEncoding))
        ContMode = If(xel.Element("controlMode") Is Nothing, String.Empty, DecodeText(xel.Element("controlMode").Value.Trim, UseXMLEncoding))

        ' Written straight into the memory object, unlike most settings; Boolean.Parse accepts the
        ' True or False text that CStr produces in GetMotorProgramXML.
        CType(EE, UserMemorySyMAXi56).AnalogInverted = If(xel.Element("invert0_10VdcSignal") Is Nothing, False, Boolean.Parse(DecodeText(xel.Element("invert0_10VdcSignal").Value.Trim, UseXMLEncoding)))

        ' A missing guid element yields empty text, which the Guid constructor rejects with a
        ' FormatException, so this element is needed for a load to complete.
        EE.GUID_ee = New Guid(If(xel.Element("guid") Is Nothing, String.Empty, xel.Element("guid").Value.Trim))

        EE.ProgramExpectedVoltage(True, "") = If(xel.Element("pgmvolts") Is Nothing, String.Empty, xel.Element("pgmvolts").Value.Trim)

        'Output State
        OutputState = If(xel.Element("outputState") Is Nothing, String.Empty, DecodeText(xel.Element("outputState").Value.Trim, UseXMLEncoding))

        'Speed range
        SpeedRange = If(xel.Element("SpeedRange") Is Nothing, String.Empty, DecodeText(xel.Element("SpeedRange").Value.Trim, UseXMLEncoding))

        'max torque
        MaxTorque = If(xel.Element("MaxTorque") Is Nothing, String.Empty, DecodeText(xel.Element("MaxTorque").Value.Trim, UseXMLEncoding))

        'vspd pwm function
        VSpdRotDir = If(xel.Element("vspdrotdir") Is Nothing, String.Empty, DecodeText(xel.Element("vspdrotdir").Value.Trim, UseXMLEncoding))
        VSpdMinDemand = If(xel.Element("VSpdMinDemand") Is Nothing, String.Empty, DecodeText(xel.Element("VSpdMinDemand").Value.Trim, UseXMLEncoding))
        VSpdMaxDemand = If(xel.Element("VSpdMaxDemand") Is Nothing, String.Empty, DecodeText(xel.Element("VSpdMaxDemand").Value.Trim, UseXMLEncoding))
        VSpdOn = If(xel.Element("VSpdOn") Is Nothing, String.Empty, DecodeText(xel.Element("VSpdOn").Value.Trim, UseXMLEncoding))
        VSpdOff = If(xel.Element("VSpdOff") Is Nothing, String.Empty, DecodeText(xel.Element("VSpdOff").Value.Trim, UseXMLEncoding))
        MotorOffAtDC = If(xel.Element("MotorOffAtDC") Is Nothing, String.Empty, DecodeText(xel.Element("MotorOffAtDC").Value.Trim, UseXMLEncoding))
        FeedbackCoeffP = If(xel.Element("FeedbackCoeffP") Is Nothing, String.Empty, DecodeText(xel.Element("FeedbackCoeffP").Value.Trim, UseXMLEncoding))
        FeedbackCoeffI = If(xel.Element("FeedbackCoeffI") Is Nothing, String.Empty, DecodeText(xel.Element("FeedbackCoeffI").Value.Trim, UseXMLEncoding))
        FeedbackCoeffD = If(xel.Element("FeedbackCoeffD") Is Nothing, String.Empty, DecodeText(xel.Element("FeedbackCoeffD").Value.Trim, UseXMLEncoding))

        ' Tap T0 is always loaded; a missing speed or off delay becomes 0, and a missing slew rate
        ' becomes S0.
        EE.Demand(Tap.T0) = If(xel.Element("t0Speed") IsNot Nothing,
                               Short.Parse(DecodeText(xel.Element("t0Speed").Value.Trim, UseXMLEncoding)), 0)
        CType(EE, UserMemorySyMAXi56).SlewRate(Tap.T0) = If(xel.Element("t0SlewRate") Is Nothing, Slew_Rate.S0, [Enum].Parse(GetType(Slew_Rate), DecodeText(xel.Element("t0SlewRate").Value.Trim, UseXMLEncoding)))
        CType(EE, UserMemorySyMAXi56).OffDelay(Tap.T0) = If(xel.Element("t0OffDelay") IsNot Nothing,
                                                                Short.Parse(DecodeText(xel.Element("t0OffDelay").Value.Trim, UseXMLEncoding)), 0)

        ' For TN = 3, the text "T3" parses to Tap.T3. Taps whose state is inactive keep their
        ' current memory values, and their XML elements are ignored.
        For TN As Short = 1 To 8
            Dim T As Tap = [Enum].Parse(GetType(Tap), "T" & TN.ToString)

            If EE.TapActive(T, 0) <> TapState.inactive Then
                EE.Demand(T) = If(xel.Element("t" & TN.ToString & "Speed") IsNot Nothing,
                                  Short.Parse(DecodeText(xel.Element("t" & TN.ToString & "Speed").Value.Trim, UseXMLEncoding)), 0)
                CType(EE, UserMemorySyMAXi56).SlewRate(T) = If(xel.Element("t" & TN.ToString & "SlewRate") Is Nothing, Slew_Rate.S0, [Enum].Parse(GetType(Slew_Rate), DecodeText(xel.Element("t" & TN.ToString & "SlewRate").Value.Trim, UseXMLEncoding)))
                CType(EE, UserMemorySyMAXi56).OffDelay(T) = If(xel.Element("t" & TN.ToString & "OffDelay") IsNot Nothing,
                                                                   Short.Parse(DecodeText(xel.Element("t" & TN.ToString & "OffDelay").Value.Trim, UseXMLEncoding)), 0)
            End If

        Next

        ' These stay as text and only reach the memory when WriteToEE runs
        ' WriteConstantAirflowToEE.
        AirflowDemandMax = If(xel.Element("AirflowDemandMax") Is Nothing, String.Empty, DecodeText(xel.Element("AirflowDemandMax").Value.Trim, UseXMLEncoding))
        A1 = If(xel.Element("A1") Is Nothing, String.Empty, DecodeText(xel.Element("A1").Value.Trim, UseXMLEncoding))
        A2 = If(xel.Element("A2") Is Nothing, String.Empty, DecodeText(xel.Element("A2").Value.Trim, UseXMLEncoding))
        A3 = If(xel.Element("A3") Is Nothing, String.Empty, DecodeText(xel.Element("A3").Value.Trim, UseXMLEncoding))
        A4 = If(xel.Element("A4") Is Nothing, String.Empty, DecodeText(xel.Element("A4").Value.Trim, UseXMLEncoding))

        'Load overrides
        LoadOverridesFromXML(xel.Element("overrides"))

        ' Label designs are copied as stored, with no decoding, matching the plain text
        ' GetMotorProgramXML writes for them.
        EE.Label.EncodedReportDefinition = If(xel.Element("labelDesign") Is Nothing, String.Empty, xel.Element("labelDesign").Value.Trim)
        EE.LabelDistributor.EncodedReportDefinition = If(xel.Element("labelDistDesign") Is Nothing, String.Empty, xel.Element("labelDistDesign").Value.Trim)

    End Sub

    ''' <summary>
    ''' Returns the string form of the element that GetMotorProgramXML builds, so both outputs carry
    ''' the same content.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Return GetMotorProgramXML(ID, SchemaVer, MotorProgramName, IndentSpaces).ToString
    End Function

    ''' <summary>
    ''' The mode, PWM and feedback elements come from the text fields, while taps, airflow values,
    ''' GUID and labels are read from the memory object. Airflow text set on the fields therefore
    ''' appears in the XML only after WriteToEE has run.
    ''' </summary>
    Public Overrides Function GetMotorProgramXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As XElement

        ' Values above 2 are reduced by two, so 6 becomes 4; 2 or less stays as given.
        If IndentSpaces > 2 Then IndentSpaces -= 2S

        Dim strEditor As String = String.Empty
        ' A failure reading the user name, or an empty name, ends as "Unknown", because the
        ' Finally check also runs after the Catch.
        Try
            strEditor = System.Environment.UserName
        Catch ex As Exception
            strEditor = "Unknown"
        Finally
            If strEditor = String.Empty Then
                strEditor = "Unknown"
            End If
        End Try

        ' Elements that LoadProgramNode decodes go through UserMemory.Encode. Plain ones such as
        ' horsepower, notes, guid and pgmvolts are written as-is and read back without decoding.
        Dim xelMotorProgram As XElement = New XElement(New XElement("motorProgram",
                              New XAttribute("id", ID.ToString),
                              New XAttribute("name", MdlName),
                              New XElement("publicationStatus", PublicationStatus.ToString),
                              New XElement("editedBy", strEditor),
                              New XElement("lastEdited", Now.ToString(ECM_Model.cultureInvariant)),
                              New XElement("notes", Notes),
                              New XElement("oemprtnbr", OEMPartNumber),
                              New XElement("rpnbr", RPartNumber),
                              New XElement("horsepower", HorsePower),
                              New XElement("MaxTorque", UserMemory.Encode(MaxTorque)),
                              New XElement("operatingMode", UserMemory.Encode(OpMode)),
                              New XElement("controlMode", UserMemory.Encode(ContMode)),
                              New XElement("invert0_10VdcSignal", UserMemory.Encode(CStr(CType(EE, UserMemorySyMAXi56).AnalogInverted))),
                              New XElement("guid", EE.GUID_ee.ToString),
                              New XElement("pgmvolts", EE.ProgramExpectedVoltage(True, "")),
                              New XElement("outputState", UserMemory.Encode(OutputState)),
                              New XElement("SpeedRange", UserMemory.Encode(SpeedRange)),
                              New XElement("vspdrotdir", UserMemory.Encode(VSpdRotDir)),
                              New XElement("VSpdMinDemand", UserMemory.Encode(VSpdMinDemand)),
                              New XElement("VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand)),
                              New XElement("VSpdOn", UserMemory.Encode(VSpdOn)),
                              New XElement("VSpdOff", UserMemory.Encode(VSpdOff)),
                              New XElement("MotorOffAtDC", UserMemory.Encode(MotorOffAtDC)),
                              New XElement("FeedbackCoeffP", UserMemory.Encode(FeedbackCoeffP)),
                              New XElement("FeedbackCoeffI", UserMemory.Encode(FeedbackCoeffI)),
                              New XElement("FeedbackCoeffD", UserMemory.Encode(FeedbackCoeffD))
            ))

        xelMotorProgram.Add({
                New XElement("t0Speed", UserMemory.Encode(EE.Demand(Tap.T0))),
                New XElement("t0SlewRate", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).SlewRate(Tap.T0))),
                New XElement("t0OffDelay", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).OffDelay(Tap.T0)))
                                })

        ' T1 to T8 are written only when TapActive(T, 0) compares equal to False; other taps
        ' produce no elements.
        For TN As Short = 1 To 8
            Dim T As Tap = [Enum].Parse(GetType(Tap), "T" & TN.ToString)

            If EE.TapActive(T, 0) = False Then
                xelMotorProgram.Add({
                        New XElement("t" & TN.ToString & "Speed", UserMemory.Encode(EE.Demand(T))),
                        New XElement("t" & TN.ToString & "SlewRate", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).SlewRate(T))),
                        New XElement("t" & TN.ToString & "OffDelay", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).OffDelay(T)))
                                })
            End If

        Next

        xelMotorProgram.Add({
                                New XElement("AirflowDemandMax", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).AirflowDemandMax)),
                                New XElement("A1", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False))),
                                New XElement("A2", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False))),
                                New XElement("A3", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False))),
                                New XElement("A4", UserMemory.Encode(CType(EE, UserMemorySyMAXi56).DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False)))
                            })

        ' The overrides element is added empty and filled below, so it is present for
        ' LoadOverridesFromXML even when there are no overrides.
        xelMotorProgram.Add(
                            {
                                New XElement("overrides"),
                                New XElement("labelDesign", EE.Label.EncodedReportDefinition),
                                New XElement("labelDistDesign", EE.LabelDistributor.EncodedReportDefinition)
                            }
                           )

        'Get overrides(just deviations for now)
        For Each o As Override In Me.mOverrides
            ' Names and values are encoded here and stay encoded when loaded; they are decoded
            ' only in WriteOverridesToEE.
            Dim oxel As New XElement("override",
                                       New XElement("attribName", UserMemory.Encode(o.AttribName)),
                                       New XElement("attribValue", UserMemory.Encode(o.AttribValue))
                                      )
            xelMotorProgram.Element("overrides").Add(oxel)
        Next

        Return xelMotorProgram

    End Function
#End Region

End Class
