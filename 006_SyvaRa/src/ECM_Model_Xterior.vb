''' <summary>
''' Holds one motor program's settings as named strings in the m_fields table and moves them between
''' an XML motorProgram element, the UserMemoryXterior memory object in m_EE, and string properties.
''' LoadProgramNode first sets defaults for settings that older schema versions lack, then copies
''' each recognised child element into a field. WriteToEE parses those strings into typed memory
''' values and raw override parameters. ReadFromEE turns memory values back into enum member names
''' and en-US number text, the forms WriteToEE accepts, and GetXML serialises the settings again.
''' Every key InitFields adds is lower-case, and the properties and GetXML's tap loop must use
''' exactly those keys.
''' </summary>
Public Class ECM_Model_Xterior

    Inherits ECM_Model

#Region "Constructors"

    ''' <summary>
    ''' Builds a memory object from the map path and passes it to the other constructor. That
    ''' constructor already calls LoadMPTsAndGroups with an empty path when both loaded flags are
    ''' clear, and it also calls InitFields.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemoryXterior(MapPath))

        ' Loading again with the real path happens only if the chained constructor's call left
        ' both flags false; once either flag is set, nothing is reloaded.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If

        ' Runs a second time after the chained constructor; because InitFields clears the table
        ' first, every field ends up empty again, not duplicated.
        InitFields()
    End Sub

    ''' <summary>
    ''' Takes an existing memory object. MPTs and groups are loaded here, with an empty path, only
    ''' when neither loaded flag is set yet.
    ''' </summary>
    Public Sub New(ByVal EE As UserMemoryXterior)
        MyBase.New()

        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If

        ' m_EE must be assigned before WriteToEE, ReadFromEE or GetXML run, since all of them read
        ' or write through it; InitFields does not touch it.
        Me.m_EE = EE
        InitFields()
    End Sub

#End Region 'Constructors

#Region "Private Methods"

    ''' <summary>
    ''' Clears the table and re-adds every key with an empty string, so a later call discards any
    ''' values already set. Keys are lower-case because GetXML looks tap fields up by lower-casing
    ''' names such as "t3OnSlew".
    ''' </summary>
    Private Sub InitFields()
        m_fields.Clear()

        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("braking", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("input", String.Empty)
        m_fields.Add("inputvoltage", String.Empty)
        m_fields.Add("output", String.Empty)

        ' Four keys per tap, t0 to t8, in the order on-slew, off-slew, demand, rotation. GetXML's
        ' 0 To 8 loop and WriteToEE's per-tap calls both depend on all nine sets being present.
        m_fields.Add("t0onslew", String.Empty)
        m_fields.Add("t0offslew", String.Empty)
        m_fields.Add("t0demand", String.Empty)
        m_fields.Add("t0rotdir", String.Empty)

        m_fields.Add("t1onslew", String.Empty)
        m_fields.Add("t1offslew", String.Empty)
        m_fields.Add("t1demand", String.Empty)
        m_fields.Add("t1rotdir", String.Empty)

        m_fields.Add("t2onslew", String.Empty)
        m_fields.Add("t2offslew", String.Empty)
        m_fields.Add("t2demand", String.Empty)
        m_fields.Add("t2rotdir", String.Empty)

        m_fields.Add("t3onslew", String.Empty)
        m_fields.Add("t3offslew", String.Empty)
        m_fields.Add("t3demand", String.Empty)
        m_fields.Add("t3rotdir", String.Empty)

        m_fields.Add("t4onslew", String.Empty)
        m_fields.Add("t4offslew", String.Empty)
        m_fields.Add("t4demand", String.Empty)
        m_fields.Add("t4rotdir", String.Empty)

        m_fields.Add("t5onslew", String.Empty)
        m_fields.Add("t5offslew", String.Empty)
        m_fields.Add("t5demand", String.Empty)
        m_fields.Add("t5rotdir", String.Empty)

        m_fields.Add("t6onslew", String.Empty)
        m_fields.Add("t6offslew", String.Empty)
        m_fields.Add("t6demand", String.Empty)
        m_fields.Add("t6rotdir", String.Empty)

        m_fields.Add("t7onslew", String.Empty)
        m_fields.Add("t7offslew", String.Empty)
        m_fields.Add("t7demand", String.Empty)
        m_fields.Add("t7rotdir", String.Empty)

        m_fields.Add("t8onslew", String.Empty)
        m_fields.Add("t8offslew", String.Empty)
        m_fields.Add("t8demand", String.Empty)
        m_fields.Add("t8rotdir", String.Empty)

        ' Variable-speed keys: min and max demand feed PWMDemand in WriteToEE, and the rotation is
        ' parsed with RotDir.
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)

        ' Stored as en-US integer text, the form ReadFromEE writes and WriteToEE parses into the
        ' PWM turn-on and turn-off points.
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("vspdoff", String.Empty)

        ' Holds "Low" or "High" in any case; WriteToEE compares it after lower-casing.
        m_fields.Add("pwmsignalrange", String.Empty)

        m_fields.Add("motoroffatdc", String.Empty)
        m_fields.Add("feedbackcoeffp", String.Empty)


        ' LoadProgramNode gives older files "False" and "500" here; WriteToEE reads both through
        ' TryParse.
        m_fields.Add("rescuemode", String.Empty)
        m_fields.Add("rescuemodespeed", String.Empty)

        m_fields.Add("demandunits", String.Empty)
        m_fields.Add("feedbackcoeffi", String.Empty)
        m_fields.Add("feedbackcoeffd", String.Empty)

    End Sub

    ''' <summary>
    ''' Parses a slew name case-insensitively into its Slew_Rate value as a Short. Enum.TryParse
    ''' also accepts numeric text, so "3" succeeds even when no member equals 3. Any other text,
    ''' including an empty string, throws InvalidEnumArgumentException, which escapes WriteToEE and
    ''' leaves every later step unwritten.
    ''' </summary>
    Private Function SlewRate(ByVal strSlew As String) As Short
        Dim value As UserMemory.Slew_Rate = Nothing
        If [Enum].TryParse(strSlew, True, value) = True Then
            SlewRate = CShort(value)
        Else
            Throw New ComponentModel.InvalidEnumArgumentException()
        End If
    End Function

    ''' <summary>
    ''' Same parse-or-throw rule as SlewRate, for Rotation_Direction. It serves every tap and
    ''' VSpdRotDir, so callers must skip empty text themselves.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Dim value As UserMemory.Rotation_Direction = Nothing
        If [Enum].TryParse(strRot, True, value) = True Then
            RotDir = CShort(value)
        Else
            Throw New ComponentModel.InvalidEnumArgumentException()
        End If
    End Function

    ''' <summary>
    ''' Same parse-or-throw rule for the HP enum. WriteToEE calls it only when HorsePower has text.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short
        Dim value As UserMemory.HP = Nothing
        If [Enum].TryParse(strHP, True, value) = True Then
            GetHorsePower = CShort(value)
        Else
            Throw New ComponentModel.InvalidEnumArgumentException()
        End If
    End Function

    ''' <summary>
    ''' Unlike the parsers above, this one never throws. Empty or unrecognised text falls back to
    ''' NORUN, so a bad operatingMode value reaches memory as NORUN.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Dim tmp As UserMemory.OperatingMode = UserMemory.OperatingMode.NORUN

        If [Enum].TryParse(strOpMode, True, tmp) = False Then
            tmp = UserMemory.OperatingMode.NORUN
        End If

        Return CShort(tmp)
    End Function

    ''' <summary>
    ''' Maps the control-mode name to the code WriteToEE switches on: 2 for speed, 0 for torque, 1
    ''' for CFM. Matching is case-sensitive, so "speed", an empty string or Nothing land in Case
    ''' Else and also give 2.
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Short
        Select Case strContMode
            Case "SPEED"
                Return 2
            Case "TORQUE"
                Return 0
            Case "CFM"
                Return 1
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Appends one element and a CRLF. For example, XMLLine(s, "demand", "50", 2) appends "
    ''' &lt;demand&gt;50&lt;/demand&gt;" and a line break. Below schema 7 the value goes in
    ''' XML-escaped; from 7 on it passes through UserMemory.Encode.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0, Optional ByVal schemaVersion As Integer = 1)
        'Helper function to write a single line to the XML data
        'Example: XMLLine(strXML, "blah", "foo") <blah>foo</blah>
        If (schemaVersion < 7) Then
            ' Below schema 7, SecurityElement.Escape replaces the five XML special characters. For
            ' example, "Fan & Motor" with IndentSpaces 4 becomes four spaces, then <x>Fan &amp;
            ' Motor</x>, then CRLF.
            strXML = strXML & String.Format("{0}<{1}>{2}</{1}>{3}", New String(CChar(" "), IndentSpaces), pName, System.Security.SecurityElement.Escape(pValue), vbCrLf)
        Else
            ' From schema 7 the raw value goes through UserMemory.Encode instead. LoadProgramNode
            ' passes True to DecodeText for that same schema range.
            strXML = strXML & String.Format("{0}<{1}>{2}</{1}>{3}", New String(CChar(" "), IndentSpaces), pName, UserMemory.Encode(pValue), vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Writes one tap's on-slew only when the field has text, so an empty field keeps whatever
    ''' memory already holds for that tap. Text that SlewRate rejects throws.
    ''' </summary>
    Private Sub setOnSlew(ByVal value As String, ByVal tap As UserMemory.Tap)
        If Not String.IsNullOrEmpty(value) Then
            m_EE.SlewOn(tap) = SlewRate(value)
        End If
    End Sub

    ''' <summary>
    ''' Off-slew counterpart of setOnSlew, with the same rules: empty text is skipped and
    ''' unparseable text throws.
    ''' </summary>
    Private Sub setOffSlew(ByVal value As String, ByVal tap As UserMemory.Tap)
        If Not String.IsNullOrEmpty(value) Then
            m_EE.SlewOff(tap) = SlewRate(value)
        End If
    End Sub

    ''' <summary>
    ''' Parses as Int16 with numberFormatEnUS and no thousands separators. "1,000" throws
    ''' FormatException and "40000" throws OverflowException; nothing is clamped. Empty text is
    ''' skipped.
    ''' </summary>
    Private Sub setDemand(ByVal value As String, ByVal tap As UserMemory.Tap)
        If Not String.IsNullOrEmpty(value) Then
            m_EE.Demand(tap) = Convert.ToInt16(value, numberFormatEnUS)
        End If
    End Sub

    ''' <summary>
    ''' Rotation counterpart of setOnSlew: empty text leaves the tap's direction alone, and a name
    ''' RotDir rejects throws.
    ''' </summary>
    Private Sub setRotation(ByVal value As String, ByVal tap As UserMemory.Tap)
        If Not String.IsNullOrEmpty(value) Then
            m_EE.Rotation(tap) = RotDir(value)
        End If
    End Sub

    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 0
        End Get
    End Property

#End Region 'Private Methods

#Region "Properties"


    ''' <summary>
    ''' Each property below passes straight through to one m_fields key and keeps the text exactly
    ''' as set. Nothing is checked until WriteToEE parses it, and the key in each getter and setter
    ''' must match the one InitFields adds.
    ''' </summary>
    Public Property DemandUnits() As String
        Get
            Return m_fields.Item("demandunits")
        End Get
        Set(ByVal value As String)
            m_fields.Item("demandunits") = value
        End Set
    End Property

    Public Property Input() As String
        Get
            Return m_fields.Item("input")
        End Get
        Set(ByVal value As String)
            m_fields.Item("input") = value
        End Set
    End Property

    Public Property InputVoltage() As String
        Get
            Return m_fields.Item("inputvoltage")
        End Get
        Set(ByVal value As String)
            m_fields.Item("inputvoltage") = value
        End Set
    End Property

    Public Property Output() As String
        Get
            Return m_fields.Item("output")
        End Get
        Set(ByVal value As String)
            m_fields.Item("output") = value
        End Set
    End Property

    ''' <summary>
    ''' The key is "braking" rather than the property name. GetXML writes the value under the same
    ''' element name, and WriteToEE turns it into a Boolean with ParseBoolean.
    ''' </summary>
    Public Property BrakingOption() As String
        Get
            Return m_fields.Item("braking")
        End Get
        Set(ByVal value As String)
            m_fields.Item("braking") = value
        End Set
    End Property

    ''' <summary>
    ''' Tap properties hold slews and rotations as enum member names and demands as decimal text,
    ''' the forms ReadFromEE produces.
    ''' </summary>
    Public Property t0OnSlew() As String
        Get
            Return m_fields.Item("t0onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t0onslew") = value
        End Set
    End Property

    Public Property t0OffSlew() As String
        Get
            Return m_fields.Item("t0offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t0offslew") = value
        End Set
    End Property

    Public Property t0Demand() As String
        Get
            Return m_fields.Item("t0demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t0demand") = value
        End Set
    End Property

    Public Property t0RotDir() As String
        Get
            Return m_fields.Item("t0rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t0rotdir") = value
        End Set
    End Property

    Public Property t1OnSlew() As String
        Get
            Return m_fields.Item("t1onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t1onslew") = value
        End Set
    End Property

    Public Property t1OffSlew() As String
        Get
            Return m_fields.Item("t1offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t1offslew") = value
        End Set
    End Property

    Public Property t1Demand() As String
        Get
            Return m_fields.Item("t1demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t1demand") = value
        End Set
    End Property

    Public Property t2OnSlew() As String
        Get
            Return m_fields.Item("t2onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t2onslew") = value
        End Set
    End Property

    Public Property t2OffSlew() As String
        Get
            Return m_fields.Item("t2offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t2offslew") = value
        End Set
    End Property

    Public Property t2Demand() As String
        Get
            Return m_fields.Item("t2demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t2demand") = value
        End Set
    End Property

    Public Property t2RotDir() As String
        Get
            Return m_fields.Item("t2rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t2rotdir") = value
        End Set
    End Property

    Public Property t3OnSlew() As String
        Get
            Return m_fields.Item("t3onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t3onslew") = value
        End Set
    End Property

    Public Property t3OffSlew() As String
        Get
            Return m_fields.Item("t3offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t3offslew") = value
        End Set
    End Property

    Public Property t3Demand() As String
        Get
            Return m_fields.Item("t3demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t3demand") = value
        End Set
    End Property

    Public Property t3RotDir() As String
        Get
            Return m_fields.Item("t3rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t3rotdir") = value
        End Set
    End Property

    Public Property t4OnSlew() As String
        Get
            Return m_fields.Item("t4onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t4onslew") = value
        End Set
    End Property

    Public Property t4OffSlew() As String
        Get
            Return m_fields.Item("t4offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t4offslew") = value
        End Set
    End Property

    Public Property t4Demand() As String
        Get
            Return m_fields.Item("t4demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t4demand") = value
        End Set
    End Property

    Public Property t4RotDir() As String
        Get
            Return m_fields.Item("t4rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t4rotdir") = value
        End Set
    End Property

    Public Property t5OnSlew() As String
        Get
            Return m_fields.Item("t5onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t5onslew") = value
        End Set
    End Property

    Public Property t5OffSlew() As String
        Get
            Return m_fields.Item("t5offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t5offslew") = value
        End Set
    End Property

    Public Property t5Demand() As String
        Get
            Return m_fields.Item("t5demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t5demand") = value
        End Set
    End Property

    Public Property t5RotDir() As String
        Get
            Return m_fields.Item("t5rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t5rotdir") = value
        End Set
    End Property

    Public Property t6OnSlew() As String
        Get
            Return m_fields.Item("t6onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t6onslew") = value
        End Set
    End Property

    Public Property t6OffSlew() As String
        Get
            Return m_fields.Item("t6offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t6offslew") = value
        End Set
    End Property

    Public Property t6Demand() As String
        Get
            Return m_fields.Item("t6demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t6demand") = value
        End Set
    End Property

    Public Property t6RotDir() As String
        Get
            Return m_fields.Item("t6rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t6rotdir") = value
        End Set
    End Property

    Public Property t7OnSlew() As String
        Get
            Return m_fields.Item("t7onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t7onslew") = value
        End Set
    End Property

    Public Property t7OffSlew() As String
        Get
            Return m_fields.Item("t7offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t7offslew") = value
        End Set
    End Property

    Public Property t7Demand() As String
        Get
            Return m_fields.Item("t7demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t7demand") = value
        End Set
    End Property

    Public Property t7RotDir() As String
        Get
            Return m_fields.Item("t7rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t7rotdir") = value
        End Set
    End Property

    Public Property t8OnSlew() As String
        Get
            Return m_fields.Item("t8onslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t8onslew") = value
        End Set
    End Property

    Public Property t8OffSlew() As String
        Get
            Return m_fields.Item("t8offslew")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t8offslew") = value
        End Set
    End Property

    Public Property t8Demand() As String
        Get
            Return m_fields.Item("t8demand")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t8demand") = value
        End Set
    End Property

    Public Property t8RotDir() As String
        Get
            Return m_fields.Item("t8rotdir")
        End Get
        Set(ByVal value As String)
            m_fields.Item("t8rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' Lower-cased in WriteToEE, so "LOW" and "low" both select Speed_Range.Low; any other text
    ''' leaves the memory value unchanged.
    ''' </summary>
    Public Property SpeedRange() As String
        Get
            Return m_fields.Item("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields.Item("speedrange") = value
        End Set
    End Property

    ''' <summary>
    ''' Lower-cased and matched against "low" and "high" in WriteToEE; any other value keeps the
    ''' memory's PWM frequency range.
    ''' </summary>
    Public Property PWMSignalRange() As String
        Get
            Return m_fields.Item("pwmsignalrange")
        End Get
        Set(ByVal value As String)
            m_fields.Item("pwmsignalrange") = value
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

    Public Property VSpdOff() As String
        Get
            Return m_fields.Item("vspdoff")
        End Get
        Set(ByVal value As String)
            m_fields.Item("vspdoff") = value
        End Set
    End Property

    ''' <summary>
    ''' Expected as "True" or "False". In WriteToEE, text that Boolean.TryParse rejects stores
    ''' False.
    ''' </summary>
    Public Property RescueMode() As String
        Get
            Return m_fields.Item("rescuemode")
        End Get
        Set(ByVal value As String)
            m_fields.Item("rescuemode") = value
        End Set

    End Property
    Public Property RescueModeSpeed() As String
        Get
            Return m_fields.Item("rescuemodespeed")
        End Get
        Set(ByVal value As String)
            m_fields.Item("rescuemodespeed") = value
        End Set
    End Property

    ''' <summary>
    ''' In WriteToEE only "true", in any case, sets the motor-off-at-zero-duty flag; any other text,
    ''' including an empty string, clears it.
    ''' </summary>
    Public Property MotorOffAtDC() As String
        Get
            Return m_fields.Item("motoroffatdc")
        End Get
        Set(ByVal value As String)
            m_fields.Item("motoroffatdc") = value
        End Set
    End Property

    ''' <summary>
    ''' The three feedback coefficients are Int16 text in en-US format. An empty string means the
    ''' memory value is left as it is.
    ''' </summary>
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


#End Region 'Properties

#Region "Overridden Methods"

    ''' <summary>
    ''' Builds the motorProgram element as one string, in this order: the name attribute,
    ''' publication and edit stamps, identity lines, every setting, two label designs, then an
    ''' overrides list. Header and identity lines always use schema 1 escaping, while settings use
    ''' SchemaVer, so only settings switch to UserMemory.Encode from schema 7 on. Each nested line
    ''' sits two spaces deeper than IndentSpaces.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String

        'Temps
        Dim Result As String = String.Empty
        Dim I As Short
        Dim User As String = String.Empty
        Dim X As Override
        Dim strPName As String
        ' Prefix for the lines written by hand here, which XMLLine does not format. It has the
        ' same width as the IndentSpaces value passed to XMLLine.
        Dim sPre As String = New String(CChar(" "), IndentSpaces)
        'Create the XML
        Result = String.Format("{0}<motorProgram id=""{1}"" name=""{2}"">{3}", sPre, ID, System.Security.SecurityElement.Escape(MdlName), vbCrLf)

        'Write the current PublicationState
        Select Case PublicationStatus
            ' Only these five states write a publicationStatus line. Any other value writes none,
            ' and LoadProgramNode then leaves PublicationStatus as it was.
            Case PubState.Undefined
                XMLLine(Result, "publicationStatus", "Undefined", CShort(IndentSpaces + 2), 1)
            Case PubState.Deleted
                XMLLine(Result, "publicationStatus", "Deleted", CShort(IndentSpaces + 2), 1)
            Case PubState.Published
                XMLLine(Result, "publicationStatus", "Published", CShort(IndentSpaces + 2), 1)
            Case PubState.Current
                XMLLine(Result, "publicationStatus", "Current", CShort(IndentSpaces + 2), 1)
            Case PubState.Archived
                XMLLine(Result, "publicationStatus", "Archived", CShort(IndentSpaces + 2), 1)
        End Select

        ' Environment.UserName is wrapped in case it throws. Whether it throws or returns an empty
        ' string, the Finally block sets "Unknown", so editedBy always has text.
        Try
            User = ""
            User = Environment.UserName
        Catch ex As Exception
            'Nothing to do here really, Finally sets it to "Unknown"
        Finally
            If User = "" Then User = "Unknown"
        End Try

        'Is the software asking for a new motorprogram, or just the latest data form an and existing program?
        If MotorProgramName <> "" And MdlName = MotorProgramName Then
            'The Motorprogram's name is the same as current Motoprogram, update the lastedited info
            XMLLine(Result, "editedBy", User, CShort(IndentSpaces + 2), 1)
            ' Saving the program that is currently loaded, meaning MotorProgramName is non-empty
            ' and equals MdlName, stamps the current user and the current time in
            ' invariant-culture text. Any other call reports the stored Editor and LastEdited
            ' unchanged.
            XMLLine(Result, "lastEdited", Now.ToString(cultureInvariant), CShort(IndentSpaces + 2), 1)
        Else
            'We are loading a differnt Motoprogram, report the savedby info, don't change anything
            XMLLine(Result, "editedBy", Editor, CShort(IndentSpaces + 2), 1)
            ' With no stored edit time, the current time is written instead, so lastEdited always
            ' has a value.
            If LastEdited <> Nothing Then
                XMLLine(Result, "lastEdited", LastEdited, CShort(IndentSpaces + 2), 1)
            Else
                XMLLine(Result, "lastEdited", Now.ToString(cultureInvariant), CShort(IndentSpaces + 2), 1)
            End If
        End If
        ' Notes and part numbers pass schema 1, so they are always XML-escaped and never Encoded,
        ' whatever SchemaVer is.
        XMLLine(Result, "notes", Notes, CShort(IndentSpaces + 2), 1)
        XMLLine(Result, "oemprtnbr", OEMPartNumber, CShort(IndentSpaces + 2), 1)
        XMLLine(Result, "rpnbr", RPartNumber, CShort(IndentSpaces + 2), 1)

        ' Checksum is always written as "0"; LoadProgramNode reads the element back into Checksum
        ' as plain text.
        XMLLine(Result, "checksum", "0", CShort(IndentSpaces + 2), 1)
        XMLLine(Result, "horsepower", HorsePower, CShort(IndentSpaces + 2), 1)
        ' From here the caller's schema decides the encoding. With SchemaVer 7, for example,
        ' OpMode goes through UserMemory.Encode.
        XMLLine(Result, "operatingMode", OpMode, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "controlMode", ContMode, CShort(IndentSpaces + 2), SchemaVer)
        ' GUID and pgmvolts come straight from the memory object, not from the field table.
        ' LoadProgramNode writes both back there directly.
        XMLLine(Result, "guid", m_EE.GUID_ee.ToString, CShort(IndentSpaces + 2), 1)
        XMLLine(Result, "pgmvolts", m_EE.ProgramExpectedVoltage, CShort(IndentsPaces + 2), 1)
        XMLLine(Result, "braking", BrakingOption, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "speedRange", SpeedRange, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "input", Input, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "inputVoltage", InputVoltage, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "output", Output, CShort(IndentSpaces + 2), SchemaVer)

        ' Builds each tap element name from the index and looks it up lower-cased. For ic = 3,
        ' "t3OnSlew" is written as the element name and read from the key "t3onslew".
        ' LoadProgramNode lower-cases names when reading, so the mixed case causes no mismatch.
        For ic As Integer = 0 To 8
            strPName = "t" & ic.ToString & "OnSlew"
            XMLLine(Result, strPName, m_fields.Item(strPName.ToLower), CShort(IndentSpaces + 2), SchemaVer)

            strPName = "t" & ic.ToString & "OffSlew"
            XMLLine(Result, strPName, m_fields.Item(strPName.ToLower), CShort(IndentSpaces + 2), SchemaVer)

            strPName = "t" & ic.ToString & "Demand"
            XMLLine(Result, strPName, m_fields.Item(strPName.ToLower), CShort(IndentSpaces + 2), SchemaVer)

            strPName = "t" & ic.ToString & "RotDir"
            XMLLine(Result, strPName, m_fields.Item(strPName.ToLower), CShort(IndentSpaces + 2), SchemaVer)
        Next

        ' Reading matches each child by name, so element order, such as FeedbackCoeffD coming
        ' after the rescue lines, does not affect loading.
        XMLLine(Result, "VSpdMinDemand", VSpdMinDemand, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "VSpdMaxDemand", VSpdMaxDemand, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "VSpdRotDir", VSpdRotDir, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "VspdOn", VSpdOn, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "VspdOff", VSpdOff, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "DemandUnits", DemandUnits, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "PWMSignalRange", PWMSignalRange, CShort(IndentSpaces + 2), SchemaVer)

        XMLLine(Result, "MotorOffAtDC", MotorOffAtDC, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "FeedbackCoeffP", FeedbackCoeffP, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "FeedbackCoeffI", FeedbackCoeffI, CShort(IndentSpaces + 2), SchemaVer)

        XMLLine(Result, "RescueMode", RescueMode, CShort(IndentSpaces + 2), SchemaVer)
        XMLLine(Result, "RescueModeSpeed", RescueModeSpeed, CShort(IndentSpaces + 2), SchemaVer)

        XMLLine(Result, "FeedbackCoeffD", FeedbackCoeffD, CShort(IndentSpaces + 2), SchemaVer)

        ' Label designs are written from EncodedReportDefinition with the default schema 1
        ' escaping, whatever SchemaVer is. LoadProgramNode stores them back through
        ' EncodedReportDefinition for schema 12 and later.
        XMLLine(Result, "labelDesign", m_EE.Label.EncodedReportDefinition, CShort(IndentsPaces + 2))
        XMLLine(Result, "labelDistDesign", m_EE.LabelDistributor.EncodedReportDefinition, CShort(IndentsPaces + 2))

        'Write our the overrides
        Result &= sPre & "  <overrides>" & vbCrLf 'Add our open and add 2 spcaces
        ' With no overrides the range is 0 To -1, so the body never runs and an empty overrides
        ' element is still written.
        For I = 0 To CShort(mOverrides.Count - 1)
            Result &= sPre & "    <override>" & vbCrLf 'Add our open and add 4 spcaces
            ' Each item is cast to Override. Its name and value go through the same
            ' schema-dependent encoding as the settings, and LoadProgramNode decodes them with the
            ' matching flag.
            X = CType(mOverrides.Item(CInt(I)), Override)

            XMLLine(Result, "attribName", X.AttribName, CShort(IndentSpaces + 4), SchemaVer)
            XMLLine(Result, "attribValue", X.AttribValue, CShort(IndentSpaces + 4), SchemaVer)

            Result &= sPre & "    </override>" & vbCrLf 'Add our close and add 4 spcaces
        Next
        Result &= sPre & "  </overrides>" & vbCrLf 'Add our close and add 2 spcaces
        Result &= sPre & "</motorProgram>" & vbCrLf

        Return Result
    End Function

    ''' <summary>
    ''' Reads one motorProgram element into this model. Defaults for settings older schemas lack are
    ''' set first, then the children are read, so any element that is present replaces its default.
    ''' Unknown names are ignored, and a repeated element overwrites the earlier one. Most values
    ''' land in string fields; the GUID, programmed voltage, label designs and the old-schema
    ''' braking flag are set directly on m_EE or EE.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As Xml.XmlElement, ByVal schemaVersion As Integer)

        ' True exactly when the file is schema 7 or later, the same threshold at which XMLLine
        ' switches from escaping to UserMemory.Encode. Every DecodeText call below receives it,
        ' except the pre-12 label design.
        Dim firstImportedEE As Boolean = False

        ' Each block applies to every schema below its threshold, so the blocks add up. A schema 0
        ' file receives all of them, while a schema 9 file gets only the <10, <11 and <12 blocks.
        If schemaVersion < 1 Then
            ' OpMode starts as the TSTAT member name unless an operatingMode element follows.
            OpMode = GetType(UserMemory.OperatingMode).GetEnumName(UserMemory.OperatingMode.TSTAT)
        End If
        If schemaVersion < 2 Then
            ' A freshly generated GUID stands unless a guid child later replaces it.
            m_EE.GUID_ee = Guid.NewGuid
        End If
        If schemaVersion < 3 Then
            ' pgmvolts defaults to "any", and the main label design starts empty.
            m_EE.ProgramExpectedVoltage(True, "") = "any"
            m_EE.Label.ReportDefinition = ""
        End If
        If schemaVersion < 4 Then
            EE.BrakingOption = True
        End If
        If schemaVersion < 5 Then
            ' VSpdMaxDemand defaults to "255". The other two default to empty text, which
            ' WriteToEE skips.
            VSpdMinDemand = ""
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If
        If schemaVersion < 7 Then
            firstImportedEE = False
        Else
            firstImportedEE = True
        End If
        ' Taps 5 to 8 get empty slews and demands, which WriteToEE skips, and "CCW" rotation,
        ' which RotDir must accept or WriteToEE throws. Speed and PWM ranges default to "Low", and
        ' input voltage to empty.
        If schemaVersion < 8 Then
            InputVoltage = ""
            PWMSignalRange = "Low"
            SpeedRange = "Low"

            t5OnSlew = ""
            t5OffSlew = ""
            t5Demand = ""
            t5RotDir = "CCW"
            t6OnSlew = ""
            t6OffSlew = ""
            t6Demand = ""
            t6RotDir = "CCW"
            t7OnSlew = ""
            t7OffSlew = ""
            t7Demand = ""
            t7RotDir = "CCW"
            t8OnSlew = ""
            t8OffSlew = ""
            t8Demand = ""
            t8RotDir = "CCW"

            ' Rescue mode defaults to off at speed "500", both parsed with TryParse in WriteToEE.
            RescueMode = "False"
            RescueModeSpeed = "500"

        End If
        If schemaVersion < 10 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If
        If schemaVersion < 11 Then
            OEMPartNumber = ""
        End If
        ' MotorOffAtDC defaults to "False", which WriteToEE turns into False. The other fields
        ' default to empty text, which leaves memory unchanged.
        If schemaVersion < 12 Then
            VSpdOn = ""
            VSpdOff = ""
            MotorOffAtDC = "False"
            FeedbackCoeffP = ""
            FeedbackCoeffI = ""
            FeedbackCoeffD = ""
        End If

        'Return the info from the application into the EE
        For Each iNode As Xml.XmlNode In element.ChildNodes
            ' Names are lower-cased before matching, so case in the file does not matter. Each
            ' tNtorque element fills the same demand field as tNdemand, and whichever appears
            ' later in the file wins.
            Select Case iNode.Name.ToLower()
                ' Header and identity elements are taken as plain InnerText without DecodeText.
                ' This matches GetXML, which always writes them with schema 1 escaping, and the
                ' XML parser has already undone those entities.
                Case "publicationstatus" : PublicationStatus = GetPublicationStatus(iNode.InnerText)
                Case "editedby" : Editor = iNode.InnerText
                Case "lastedited" : LastEdited = iNode.InnerText
                Case "notes" : Notes = iNode.InnerText
                Case "oemprtnbr" : OEMPartNumber = iNode.InnerText
                Case "rpnbr" : RPartNumber = iNode.InnerText
                Case "checksum" : Checksum = iNode.InnerText
                Case "horsepower" : HorsePower = iNode.InnerText
                ' Settings go through DecodeText with the schema flag, since GetXML may have
                ' written them with UserMemory.Encode.
                Case "operatingmode" : OpMode = DecodeText(iNode.InnerText, firstImportedEE)
                Case "controlmode" : ContMode = DecodeText(iNode.InnerText, firstImportedEE)
                ' New Guid throws FormatException for text that is not a GUID, which ends the load
                ' with the remaining children unread.
                Case "guid" : m_EE.GUID_ee = New Guid(iNode.InnerText)
                Case "pgmvolts" : m_EE.ProgramExpectedVoltage(True, "") = iNode.InnerText
                Case "braking" : BrakingOption = DecodeText(iNode.InnerText, firstImportedEE)
                Case "speedrange" : SpeedRange = DecodeText(iNode.InnerText, firstImportedEE)
                Case "input" : Input = DecodeText(iNode.InnerText, firstImportedEE)
                Case "inputvoltage" : InputVoltage = DecodeText(iNode.InnerText, firstImportedEE)
                Case "output" : Output = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t0onslew" : t0OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t0offslew" : t0OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t0demand" : t0Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t0torque" : t0Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t0rotdir" : t0RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t1onslew" : t1OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t1offslew" : t1OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t1demand" : t1Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t1torque" : t1Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t1rotdir" : t1RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t2onslew" : t2OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t2offslew" : t2OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t2demand" : t2Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t2torque" : t2Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t2rotdir" : t2RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t3onslew" : t3OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t3offslew" : t3OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t3demand" : t3Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t3torque" : t3Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t3rotdir" : t3RotDir = DecodeText(iNode.InnerText, firstImportedEE)


                Case "t4onslew" : t4OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t4offslew" : t4OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t4demand" : t4Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t4torque" : t4Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t4rotdir" : t4RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t5onslew" : t5OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t5offslew" : t5OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t5demand" : t5Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t5torque" : t5Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t5rotdir" : t5RotDir = DecodeText(iNode.InnerText, firstImportedEE)


                Case "t6onslew" : t6OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t6offslew" : t6OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t6demand" : t6Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t6torque" : t6Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t6rotdir" : t6RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t7onslew" : t7OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t7offslew" : t7OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t7demand" : t7Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t7torque" : t7Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t7rotdir" : t7RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "t8onslew" : t8OnSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t8offslew" : t8OffSlew = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t8demand" : t8Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t8torque" : t8Demand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "t8rotdir" : t8RotDir = DecodeText(iNode.InnerText, firstImportedEE)

                Case "vspdmindemand" : VSpdMinDemand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "vspdmaxdemand" : VSpdMaxDemand = DecodeText(iNode.InnerText, firstImportedEE)
                Case "vspdrotdir" : VSpdRotDir = DecodeText(iNode.InnerText, firstImportedEE)
                Case "vspdon" : VSpdOn = DecodeText(iNode.InnerText, firstImportedEE)
                Case "vspdoff" : VSpdOff = DecodeText(iNode.InnerText, firstImportedEE)
                Case "demandunits" : DemandUnits = DecodeText(iNode.InnerText, firstImportedEE)
                Case "pwmsignalrange" : PWMSignalRange = DecodeText(iNode.InnerText, firstImportedEE)
                Case "motoroffatdc" : MotorOffAtDC = DecodeText(iNode.InnerText, firstImportedEE)
                Case "feedbackcoeffp" : FeedbackCoeffP = DecodeText(iNode.InnerText, firstImportedEE)
                Case "rescuemode" : RescueMode = DecodeText(iNode.InnerText, firstImportedEE)
                Case "rescuemodespeed" : RescueModeSpeed = DecodeText(iNode.InnerText, firstImportedEE)
                Case "feedbackcoeffi" : FeedbackCoeffI = DecodeText(iNode.InnerText, firstImportedEE)
                Case "feedbackcoeffd" : FeedbackCoeffD = DecodeText(iNode.InnerText, firstImportedEE)
                Case "labeldesign"
                    'Added alternate code that is in the old EEParameter to old label code change because of the newly added supply bar field
                    'We send a #2 in the base class which tells the old import files "label does not need to be fixed" and vice versa
                    'This will check and see if label barcode fields are set to WIDTH and HEIGHT then do fixes, if not done fixes
                    'Any data set to #1 we fixed update to #2
                    'The re-read in the file and if it is already a #2 we will not change the data
                    If schemaVersion < 12 Then
                        ' Before schema 12 the design is decoded with True regardless of schema.
                        ' An empty result clears the design and moves on to the next child.
                        Dim _reportDef As String = DecodeText(iNode.InnerText, True)
                        If _reportDef = "" Then
                            EE.Label.EncodedReportDefinition = ""
                            Continue For
                        End If
                        ' XmlResolver is set to Nothing so that loading the design resolves no
                        ' external resources. LoadXml throws on malformed text, which ends the
                        ' whole load.
                        Dim _reportDefDoc As New Xml.XmlDocument
                        _reportDefDoc.XmlResolver = Nothing
                        _reportDefDoc.LoadXml(_reportDef)
                        ' Only the document's top-level nodes are examined. The padding is
                        ' therefore added only when the design's root element is DrawablePicture,
                        ' and only to its direct DrawableBarcode children.
                        For Each _oNode As Xml.XmlNode In _reportDefDoc.ChildNodes
                            If _oNode.Name.ToLower = "drawablepicture" Then
                                For Each _iNode As Xml.XmlNode In _oNode
                                    If _iNode.Name.ToLower = "drawablebarcode" Then
                                        'We have a barcode picture, 
                                        'DO NOT DO THIS TO QR or DATAMATRIX in old label designs, 
                                        'they only had this property when SLD or if they caused the code to resize wrong in EV
                                        'check DrawablePicture.cacheKey = qrcode, then  there will be no Drawablepicture.Drawablebarcode.PaddingLeft/PaddingRight node
                                        'SOMETIMES GAP WAS PUT IN PNGIMAGE too
                                        If _iNode.InnerText.ToLower.Contains("datamatrix") = False AndAlso
                                            _iNode.InnerText.ToLower.Contains("qrcode") = False Then

                                            'qrcode/datamatrix is only difference in codeleft and codeleft and have no right quiet zone

                                            Dim gapNode As Xml.XmlNode
                                            ' Each qualifying barcode gets PaddingLeft and
                                            ' PaddingRight elements with text 10 appended.
                                            ' Barcodes whose text contains datamatrix or qrcode,
                                            ' in any case, are left as they are.
                                            gapNode = _reportDefDoc.CreateElement("PaddingLeft")
                                            gapNode.InnerText = 10
                                            _iNode.AppendChild(gapNode)
                                            gapNode = _reportDefDoc.CreateElement("PaddingRight")
                                            gapNode.InnerText = 10
                                            _iNode.AppendChild(gapNode)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        ' The patched design is stored as plain XML through ReportDefinition. The
                        ' schema 12 path below instead stores the element text through
                        ' EncodedReportDefinition, unchanged.
                        EE.Label.ReportDefinition = _reportDefDoc.OuterXml
                        Continue For
                    Else
                        EE.Label.EncodedReportDefinition = iNode.InnerText
                    End If
                ' The distributor design is taken as-is for every schema, with no DecodeText and
                ' no padding step.
                Case "labeldistdesign" : EE.LabelDistributor.EncodedReportDefinition = iNode.InnerText
                Case "overrides"
                    ' Each override child adds a new Override to mOverrides and existing entries
                    ' are kept, so loading twice into one model appends both sets. Children other
                    ' than override are ignored.
                    For Each oNode As Xml.XmlNode In iNode.ChildNodes
                        Select Case oNode.Name.ToLower()
                            Case "override"
                                'If we have an override child, create one for our self (from base class)
                                Dim O As New Override
                                'Now fill our new child with the kids data
                                For Each pNode As Xml.XmlNode In oNode.ChildNodes
                                    ' A missing attribName or attribValue child leaves that
                                    ' property as a new Override starts.
                                    Select Case pNode.Name.ToLower()
                                        Case "attribname" : O.AttribName = DecodeText(pNode.InnerText, firstImportedEE)
                                        Case "attribvalue" : O.AttribValue = DecodeText(pNode.InnerText, firstImportedEE)
                                    End Select
                                Next
                                'Add our new child (parameter)
                                mOverrides.Add(O)
                        End Select
                    Next
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Always reports ECM_142R for this model.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_142R
        End Get
    End Property
    ''' <summary>
    ''' Refreshes the string fields from the memory object. Enums become member names through
    ''' GetEnumName, numbers become en-US text and Booleans their ToString form, which are the forms
    ''' WriteToEE parses. GetEnumName returns Nothing for a value that matches no member; for slews,
    ''' rotations and horsepower WriteToEE then skips the setting.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        ' The cast requires m_EE to be a UserMemoryXterior, which both constructors supply.
        ' SpeedRange, PWM frequency range, feedback coefficients and the rescue settings are read
        ' through it.
        Dim m_EEX As UserMemoryXterior = CType(m_EE, UserMemoryXterior)

        'Read the EEs data into our fields
        OpMode = GetType(UserMemory.OperatingMode).GetEnumName(m_EE.OpMode)
        ContMode = GetType(UserMemory.RegulationMode).GetEnumName(m_EE.RegMode)
        HorsePower = GetType(UserMemory.HP).GetEnumName(m_EE.Horsepower)


        SpeedRange = GetType(UserMemory.Speed_Range).GetEnumName(m_EEX.SpeedRange)
        Input = GetType(UserMemory.Ctl_Voltage).GetEnumName(m_EE.ControlPowerSource)
        InputVoltage = GetType(UserMemory.Ctl_Voltage_Level).GetEnumName(m_EE.ProgramExpectedInputVoltage)
        Output = GetType(UserMemory.Output_Mode).GetEnumName(m_EE.OutputState)
        ' Gives "True" or "False", which WriteToEE turns back into a Boolean with ParseBoolean.
        BrakingOption = m_EE.BrakingOption.ToString()
        ' T holds Slew_Rate for both slew groups and is later switched to Rotation_Direction for
        ' the direction names.
        Dim T As Type = GetType(UserMemory.Slew_Rate)

        t0OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T0))
        t0OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T0))
        t1OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T1))
        t2OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T2))
        t3OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T3))
        t4OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T4))
        t5OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T5))
        t6OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T6))
        t7OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T7))
        t8OnSlew = T.GetEnumName(m_EE.SlewOn(UserMemory.Tap.T8))

        t0OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T0))
        t1OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T1))
        t2OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T2))
        t3OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T3))
        t4OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T4))
        t5OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T5))
        t6OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T6))
        t7OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T7))
        t8OffSlew = T.GetEnumName(m_EE.SlewOff(UserMemory.Tap.T8))


        ' Demands become plain decimal text; for example, 120 gives "120", which setDemand parses
        ' back with Convert.ToInt16.
        t0Demand = CStr(m_EE.Demand(UserMemory.Tap.T0))
        t1Demand = CStr(m_EE.Demand(UserMemory.Tap.T1))
        t2Demand = CStr(m_EE.Demand(UserMemory.Tap.T2))
        t3Demand = CStr(m_EE.Demand(UserMemory.Tap.T3))
        t4Demand = CStr(m_EE.Demand(UserMemory.Tap.T4))
        t5Demand = CStr(m_EE.Demand(UserMemory.Tap.T5))
        t6Demand = CStr(m_EE.Demand(UserMemory.Tap.T6))
        t7Demand = CStr(m_EE.Demand(UserMemory.Tap.T7))
        t8Demand = CStr(m_EE.Demand(UserMemory.Tap.T8))

        ' PWM minimum and maximum demand come back as text in the vspd fields, which WriteToEE
        ' hands to PWMDemand again.
        VSpdMinDemand = CStr(m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min))
        VSpdMaxDemand = CStr(m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max))

        ' Turn-on and turn-off points use numberFormatEnUS, the format WriteToEE parses them with.
        VSpdOn = m_EE.PWMTurnOnPoint.ToString(numberFormatEnUS)
        VSpdOff = m_EE.PWMTurnOffPoint.ToString(numberFormatEnUS)

        T = GetType(UserMemory.Rotation_Direction)

        t0RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T0))
        t1RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T1))
        t2RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T2))
        t3RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T3))
        t4RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T4))
        t5RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T5))
        t6RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T6))
        t7RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T7))
        t8RotDir = T.GetEnumName(m_EE.Rotation(UserMemory.Tap.T8))

        ' PWM rotation uses the same Rotation_Direction names as the taps, so RotDir can parse it
        ' back.
        VSpdRotDir = T.GetEnumName(m_EE.PWMRotation)
        PWMSignalRange = GetType(UserMemory.PWM_Frequency_Range).GetEnumName(m_EEX.PWMFrequencyRange)


        ' ToString gives "True" or "False", and WriteToEE's lower-cased comparison with "true"
        ' accepts either.
        MotorOffAtDC = m_EEX.MotorOffAtZeroDC.ToString()
        FeedbackCoeffP = m_EEX.FeedbackCoeffP.ToString(numberFormatEnUS)
        FeedbackCoeffI = m_EEX.FeedbackCoeffI.ToString(numberFormatEnUS)
        FeedbackCoeffD = m_EEX.FeedbackCoeffD.ToString(numberFormatEnUS)

        ' Writes the UnitsType member name, which WriteDemandUnitsToEE matches exactly.
        DemandUnits = EE.DemandUnits.ToString()

        RescueMode = m_EEX.RescueMode.ToString
        RescueModeSpeed = m_EEX.RescueModeSpeed.ToString(numberFormatEnUS)


        'Read the EEs Overrides to the local list
        Dim O As Override
        ' Cleared first, so afterwards the list holds exactly one Override per ModelOverrides
        ' entry.
        m_Overrides.Clear()
        Dim iDE As IDictionaryEnumerator
        iDE = m_EE.ModelOverrides.GetEnumerator
        Do While iDE.MoveNext
            O = New Override
            ' Keys that carry MemoryMap.ParameterPrefix have it removed; for example,
            ' ParameterPrefix followed by "Gain" becomes "Gain". WriteToEE adds the prefix back
            ' when a parameter with the prefixed name exists.
            If iDE.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) = True Then
                O.AttribName = Right(iDE.Key.ToString, Len(iDE.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                O.AttribName = iDE.Key.ToString
            End If
            O.AttribValue = CStr(iDE.Value)
            m_Overrides.Add(O)
        Loop

    End Sub

    ''' <summary>
    ''' Matches the field exactly against the three UnitsType names. Anything else, including
    ''' lower-case "percent" or empty text, leaves EE.DemandUnits unchanged.
    ''' </summary>
    Private Sub WriteDemandUnitsToEE()
        Select Case Me.DemandUnits
            Case UserMemory.UnitsType.Percent.ToString
                EE.DemandUnits = UserMemory.UnitsType.Percent
            Case UserMemory.UnitsType.English.ToString
                EE.DemandUnits = UserMemory.UnitsType.English
            Case UserMemory.UnitsType.Metric.ToString
                EE.DemandUnits = UserMemory.UnitsType.Metric
        End Select
    End Sub

    ''' <summary>
    ''' Pushes the string fields into the memory object, each parsed to its typed form, and then
    ''' writes every override as a raw parameter value. Empty text usually leaves the memory value
    ''' alone. Unrecognised text is either ignored, where a Select Case finds no match, or throws,
    ''' where an enum or Int16 parser rejects it; after a throw, every later step is skipped.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        Dim strTemp As String
        ' OpMode has already gone through GetOpMode, which never throws; from here on a bad value
        ' can stop the method.
        Dim m_EEX As UserMemoryXterior = CType(m_EE, UserMemoryXterior)


        'Write our data from the fields to the EE class

        m_EE.OpMode = GetOpMode(OpMode)

        ' Code 2 sets constant speed. Code 1 asks for constant CFM but falls back to constant
        ' speed when the memory says CFM is not allowed. Code 0 sets constant torque through the
        ' Xterior cast.
        Select Case GetContMode(ContMode)
            Case 2 : m_EE.Constant_Speed_Mode = True
            Case 1
                'If we are 150, set to speed mode if the device does not allow cfm mode
                If m_EE.Constant_CFM_Mode_Allowed = True Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_Speed_Mode = True
                End If
            Case 0 : m_EEX.Constant_Torque_Mode = True
        End Select

        ' Horsepower is written only when the field has text, and it throws if GetHorsePower
        ' cannot parse it.
        strTemp = HorsePower
        If Not String.IsNullOrEmpty(strTemp) Then m_EE.Horsepower = GetHorsePower(strTemp)


        ' LCase makes the match case-insensitive; any text other than low or high leaves the
        ' memory's speed range unchanged.
        strTemp = LCase(SpeedRange)
        Select Case strTemp
            Case "low" : m_EEX.SpeedRange = UserMemory.Speed_Range.Low
            Case "high" : m_EEX.SpeedRange = UserMemory.Speed_Range.High
        End Select

        ' Compared case-sensitively with "AC" and "DC"; any other text leaves the control power
        ' source as it was.
        strTemp = Input
        Select Case strTemp
            Case "AC" : m_EE.ControlPowerSource = UserMemory.Ctl_Voltage.AC
            Case "DC" : m_EE.ControlPowerSource = UserMemory.Ctl_Voltage.DC
        End Select

        ' Case-insensitive like SpeedRange; unmatched text keeps the current expected input
        ' voltage.
        strTemp = LCase(InputVoltage)
        Select Case strTemp
            Case "low" : m_EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.Low
            Case "high" : m_EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.High
        End Select

        ' "Output_ON" and "Output_Tach" both select the tach output. Matching is case-sensitive,
        ' and any other name keeps the current state.
        Select Case Output
            Case "Output_OFF" : m_EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "Output_ON" : m_EE.OutputState = UserMemory.Output_Mode.Output_Tach
            Case "Output_Tach" : m_EE.OutputState = UserMemory.Output_Mode.Output_Tach
        End Select

        ' Each coefficient is written only when non-empty. The text must fit Int16 in en-US format
        ' or Convert throws.
        If FeedbackCoeffP <> "" Then m_EEX.FeedbackCoeffP = Convert.ToInt16(FeedbackCoeffP, numberFormatEnUS)
        If FeedbackCoeffI <> "" Then m_EEX.FeedbackCoeffI = Convert.ToInt16(FeedbackCoeffI, numberFormatEnUS)
        If FeedbackCoeffD <> "" Then m_EEX.FeedbackCoeffD = Convert.ToInt16(FeedbackCoeffD, numberFormatEnUS)

        ' Braking is always written, whatever BrakingOption holds; ParseBoolean decides the
        ' Boolean.
        m_EE.BrakingOption = ECM_Model.ParseBoolean(BrakingOption)
        ' Slews, demands and rotations are written tap by tap in that order. A bad value in one
        ' tap throws and leaves everything after it unwritten.
        setOnSlew(t0OnSlew, UserMemory.Tap.T0)
        setOnSlew(t1OnSlew, UserMemory.Tap.T1)
        setOnSlew(t2OnSlew, UserMemory.Tap.T2)
        setOnSlew(t3OnSlew, UserMemory.Tap.T3)
        setOnSlew(t4OnSlew, UserMemory.Tap.T4)
        setOnSlew(t5OnSlew, UserMemory.Tap.T5)
        setOnSlew(t6OnSlew, UserMemory.Tap.T6)
        setOnSlew(t7OnSlew, UserMemory.Tap.T7)
        setOnSlew(t8OnSlew, UserMemory.Tap.T8)

        setOffSlew(t0OffSlew, UserMemory.Tap.T0)
        setOffSlew(t1OffSlew, UserMemory.Tap.T1)
        setOffSlew(t2OffSlew, UserMemory.Tap.T2)
        setOffSlew(t3OffSlew, UserMemory.Tap.T3)
        setOffSlew(t4OffSlew, UserMemory.Tap.T4)
        setOffSlew(t5OffSlew, UserMemory.Tap.T5)
        setOffSlew(t6OffSlew, UserMemory.Tap.T6)
        setOffSlew(t7OffSlew, UserMemory.Tap.T7)
        setOffSlew(t8OffSlew, UserMemory.Tap.T8)

        setDemand(t0Demand, UserMemory.Tap.T0)
        setDemand(t1Demand, UserMemory.Tap.T1)
        setDemand(t2Demand, UserMemory.Tap.T2)
        setDemand(t3Demand, UserMemory.Tap.T3)
        setDemand(t4Demand, UserMemory.Tap.T4)
        setDemand(t5Demand, UserMemory.Tap.T5)
        setDemand(t6Demand, UserMemory.Tap.T6)
        setDemand(t7Demand, UserMemory.Tap.T7)
        setDemand(t8Demand, UserMemory.Tap.T8)

        strTemp = VSpdMinDemand
        ' Non-empty min and max demand text is assigned to PWMDemand as a string.
        If strTemp <> "" Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = strTemp

        strTemp = VSpdMaxDemand
        If strTemp <> "" Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = strTemp

        strTemp = VSpdOn
        ' Turn-on and turn-off points parse as Int16 in en-US format; empty text keeps the memory
        ' values.
        If strTemp <> "" Then m_EE.PWMTurnOnPoint = Convert.ToInt16(strTemp, numberFormatEnUS)

        strTemp = VSpdOff
        If strTemp <> "" Then m_EE.PWMTurnOffPoint = Convert.ToInt16(strTemp, numberFormatEnUS)

        setRotation(t0RotDir, UserMemory.Tap.T0)
        setRotation(t1RotDir, UserMemory.Tap.T1)
        setRotation(t2RotDir, UserMemory.Tap.T2)
        setRotation(t3RotDir, UserMemory.Tap.T3)
        setRotation(t4RotDir, UserMemory.Tap.T4)
        setRotation(t5RotDir, UserMemory.Tap.T5)
        setRotation(t6RotDir, UserMemory.Tap.T6)
        setRotation(t7RotDir, UserMemory.Tap.T7)
        setRotation(t8RotDir, UserMemory.Tap.T8)

        strTemp = VSpdRotDir
        ' Empty text keeps the PWM rotation; any other text must be a Rotation_Direction name or
        ' number, or RotDir throws.
        If strTemp <> "" Then m_EE.PWMRotation = RotDir(strTemp)

        WriteDemandUnitsToEE()

        ' Lower-cased and matched against low and high; unmatched text keeps the memory's PWM
        ' frequency range.
        Select Case LCase(PWMSignalRange)
            Case "low" : m_EEX.PWMFrequencyRange = UserMemory.PWM_Frequency_Range.Low
            Case "high" : m_EEX.PWMFrequencyRange = UserMemory.PWM_Frequency_Range.High
        End Select

        Select Case MotorOffAtDC.ToLower()
            Case "true" : m_EEX.MotorOffAtZeroDC = True
            Case Else : m_EEX.MotorOffAtZeroDC = False
        End Select

        ' The property is passed ByRef, so VB copies it in and writes it back after the call. Text
        ' that TryParse rejects therefore stores False rather than keeping the old setting.
        Boolean.TryParse(RescueMode, m_EEX.RescueMode)
        ' The same copy-back applies here: unparseable or out-of-range text, such as "40000",
        ' stores 0.
        Int16.TryParse(RescueModeSpeed, 511, numberFormatEnUS, m_EEX.RescueModeSpeed)

        ' DemandUnits is then rewritten from memory. A value WriteDemandUnitsToEE did not match,
        ' such as "percent", is replaced by the name m_EEX reports.
        DemandUnits = System.Enum.GetName(GetType(UserMemory.UnitsType), m_EEX.DemandUnits)

        ' Each override is flagged and then written raw by the parameter's size code. Nothing
        ' entries are skipped.
        For Each O As Override In m_Overrides
            If O Is Nothing Then Continue For
            Dim parameterName As String = O.AttribName
            Dim parameterValue As String = O.AttribValue

            ' The prefix is added only when a parameter with the prefixed name exists; otherwise
            ' the bare attribute name is used as the parameter name.
            If EE.ParameterExist(MemoryMap.ParameterPrefix & parameterName) Then
                parameterName = MemoryMap.ParameterPrefix & parameterName
            End If
            m_EE.Override(parameterName) = True

            ' For "B", text is parsed as Int16 and masked to one byte, so "300" stores 44 and "-1"
            ' stores 255. Text outside -32768 to 32767 throws before the mask is applied.
            Select Case m_EE.GetParameterSize(parameterName)
                Case "B" : m_EE.ByteValueAt(parameterName) = CByte(Int16.Parse(parameterValue, numberFormatEnUS) And _
                                                                               &HFF&)
                ' For "W", text is parsed as Integer and masked to 16 bits, so "70000" stores 4464
                ' and "-1" stores 65535. For "L", the Int64 value goes in unmasked.
                Case "W" : m_EE.WordValueAt(parameterName) = Integer.Parse(parameterValue, numberFormatEnUS) And _
                                                                               &HFFFF&
        'XML parses the value to string, it does not fit to a signed integer 
                Case "L" : m_EE.LongWordValueAt(parameterName) = Int64.Parse(parameterValue, numberFormatEnUS)
                ' Any other size code is written as a byte, parsed as Integer and masked to 8
                ' bits, so "256" stores 0.
                Case Else : m_EE.ByteValueAt(parameterName) = CByte(Integer.Parse(parameterValue, numberFormatEnUS) And _
                                                                                   &HFF&)
            End Select
        Next
    End Sub
#End Region 'Overridden Methods

End Class
