''' <summary>
''' Holds one 42fr motor program as a table of string settings in m_fields and moves it between
''' three forms: XML text, the device user memory held in EE, and the string properties an editor
''' binds to. LoadProgramNode fills the strings from an XML element after applying defaults for
''' older schema versions, and GetXML writes them back out, passing values through UserMemory.Encode
''' from schema 7 on. ReadFromEE turns EE's enum and numeric values into member names and en-US
''' number text. WriteToEE parses those strings back into EE with the private converters and then
''' applies the override list. Until one of the two loaders runs, every seeded setting is an empty
''' string, so WriteToEE leaves most EE values untouched or writes zero.
''' </summary>
Public Class ECM_Model_42fr
	Inherits ECM_Model

#Region " Constructors "

    ''' <summary>
    ''' Constructor. Must be followed by LoadXML() or ReadFromEE()
    ''' </summary>
    ''' <remarks>EX: _model = New ECM_Model_42fr(discoveredGrp.Path)</remarks>
    Public Sub New(ByVal MapPath As String)
        ' Delegating constructor: it builds a UserMemory42fr for the path, runs the shared load
        ' check with an empty path, stores the memory object and seeds the fields.
        Me.New(New UserMemory42fr(MapPath))
        ' Repeats the load check with the real path, so it only has an effect if the delegated
        ' constructor left both loaded flags unset.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
        ' Runs a second time after the delegated constructor. InitFields clears the table first,
        ' so the second call starts from empty rather than adding the same keys again.
        InitFields()
    End Sub

    ''' <summary>
    ''' Constructor for models. Must first be loaded from an XML or from ReadFromEE().
    ''' </summary>
    ''' <remarks>Derived custom classes may not want to pass a memory map name (like "42FR")
    ''' because this could create collisions. In this case they should use the default memory 
    ''' map. Or the derived class could define a static variable to store a uniq memory map name.
    ''' EX: m_EE = New ECM_Model_42fr("")</remarks>
    Public Sub New(ByVal EE As UserMemory42fr)
        ' Loads the shared MPT and group data with an empty path only when neither flag shows it
        ' is already loaded. This check runs before EE is assigned.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        ' Every EE access in this class works on this object. ReadFromEE and WriteToEE cast it to
        ' UserMemory42fr and fail if it is any other type.
        m_EE = EE
        InitFields()
    End Sub
    ''' <summary>
    ''' Seeds m_fields with every per-model key, each set to an empty string, so the property
    ''' getters below find their key before any XML or EE data is loaded.
    ''' </summary>
    Private Sub InitFields()
        ' Makes the method safe to call more than once. The path constructor calls it twice.
        m_fields.Clear()
        ' Keys are lowercase and mostly match the lowercase XML element names that LoadProgramNode
        ' switches on. The demand table keys built by LoadDemandTableFromXML are not seeded here.
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("braking", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("input", String.Empty)
        m_fields.Add("inputvoltage", String.Empty)
        m_fields.Add("output", String.Empty)
        ' Each of the taps t0 to t8 gets four settings: on slew, off slew, demand and rotation
        ' direction.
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
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("pwmsignalrange", String.Empty)
        m_fields.Add("hilimitspeed", String.Empty)
        m_fields.Add("hilimitrate", String.Empty)
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("vspdoff", String.Empty)
        m_fields.Add("auxoutblink", String.Empty)
        m_fields.Add("airflowdemandmax", String.Empty)
        m_fields.Add("demandunits", String.Empty)
        m_fields.Add("demandfloor", String.Empty)
        m_fields.Add("a1", String.Empty)
        m_fields.Add("a2", String.Empty)
        m_fields.Add("a3", String.Empty)
        m_fields.Add("a4", String.Empty)
        ' The three feedback coefficients are stored as integer text and converted with
        ' Convert.ToInt16 in WriteToEE.
        m_fields.Add("feedbackcoeffi", String.Empty)
		m_fields.Add("feedbackcoeffd", String.Empty)
		m_fields.Add("feedbackcoeffp", String.Empty)
	End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Each property here is a string view of one m_fields entry with the same lowercase key.
    ''' Values stay as text until WriteToEE parses them, so a setter accepts any string, and bad
    ''' text only fails at write time.
    ''' </summary>
    Public Property Input() As String
        Get
            Return m_fields("input")
        End Get
        Set(ByVal value As String)
            m_fields("input") = value
        End Set
    End Property
    Public Property InputVoltage() As String
        Get
            Return m_fields("inputvoltage")
        End Get
        Set(ByVal value As String)
            m_fields("inputvoltage") = value
        End Set
    End Property
    Public Property Output() As String
        Get
            Return m_fields("output")
        End Get
        Set(ByVal value As String)
            m_fields("output") = value
        End Set
    End Property
    ''' <summary>
    ''' This is backed by the "braking" key, not a key matching the property name. WriteToEE turns
    ''' it into a Boolean with ParseBoolean.
    ''' </summary>
    Public Property BrakingOption() As String
        Get
            Return m_fields("braking")
        End Get
        Set(ByVal value As String)
            m_fields("braking") = value
        End Set
    End Property
    ''' <summary>
    ''' The slew strings must be exact names such as "S0" to "S15", because SlewRate compares them
    ''' case-sensitively and throws on anything else that is not empty.
    ''' </summary>
    Public Property t0OnSlew() As String
        Get
            Return m_fields("t0onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t0onslew") = value
        End Set
    End Property
    Public Property t0OffSlew() As String
        Get
            Return m_fields("t0offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t0offslew") = value
        End Set
    End Property
    ''' <summary>
    ''' Demand text is converted with Convert.ToInt16 using the en-US format. An empty string leaves
    ''' the tap's EE demand unchanged, and text outside the Int16 range throws.
    ''' </summary>
    Public Property t0Demand() As String
        Get
            Return m_fields("t0demand")
        End Get
        Set(ByVal value As String)
            m_fields("t0demand") = value
        End Set
    End Property
    ''' <summary>
    ''' Rotation text must be exactly "CW" or "CCW" for RotDir. Empty text is skipped by WriteToEE.
    ''' </summary>
    Public Property t0RotDir() As String
        Get
            Return m_fields("t0rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t0rotdir") = value
        End Set
    End Property
    Public Property t1OnSlew() As String
        Get
            Return m_fields("t1onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t1onslew") = value
        End Set
    End Property
    Public Property t1OffSlew() As String
        Get
            Return m_fields("t1offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t1offslew") = value
        End Set
    End Property
    Public Property t1Demand() As String
        Get
            Return m_fields("t1demand")
        End Get
        Set(ByVal value As String)
            m_fields("t1demand") = value
        End Set
    End Property
    Public Property t2OnSlew() As String
        Get
            Return m_fields("t2onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t2onslew") = value
        End Set
    End Property
    Public Property t2OffSlew() As String
        Get
            Return m_fields("t2offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t2offslew") = value
        End Set
    End Property
    Public Property t2Demand() As String
        Get
            Return m_fields("t2demand")
        End Get
        Set(ByVal value As String)
            m_fields("t2demand") = value
        End Set
    End Property
    Public Property t2RotDir() As String
        Get
            Return m_fields("t2rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t2rotdir") = value
        End Set
    End Property
    Public Property t3OnSlew() As String
        Get
            Return m_fields("t3onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t3onslew") = value
        End Set
    End Property
    Public Property t3OffSlew() As String
        Get
            Return m_fields("t3offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t3offslew") = value
        End Set
    End Property
    Public Property t3Demand() As String
        Get
            Return m_fields("t3demand")
        End Get
        Set(ByVal value As String)
            m_fields("t3demand") = value
        End Set
    End Property
    Public Property t3RotDir() As String
        Get
            Return m_fields("t3rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t3rotdir") = value
        End Set
    End Property
    Public Property t4OnSlew() As String
        Get
            Return m_fields("t4onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t4onslew") = value
        End Set
    End Property
    Public Property t4OffSlew() As String
        Get
            Return m_fields("t4offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t4offslew") = value
        End Set
    End Property
    Public Property t4Demand() As String
        Get
            Return m_fields("t4demand")
        End Get
        Set(ByVal value As String)
            m_fields("t4demand") = value
        End Set
    End Property
    Public Property t4RotDir() As String
        Get
            Return m_fields("t4rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t4rotdir") = value
        End Set
    End Property
    Public Property t5OnSlew() As String
        Get
            Return m_fields("t5onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t5onslew") = value
        End Set
    End Property
    Public Property t5OffSlew() As String
        Get
            Return m_fields("t5offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t5offslew") = value
        End Set
    End Property
    Public Property t5Demand() As String
        Get
            Return m_fields("t5demand")
        End Get
        Set(ByVal value As String)
            m_fields("t5demand") = value
        End Set
    End Property
    Public Property t5RotDir() As String
        Get
            Return m_fields("t5rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t5rotdir") = value
        End Set
    End Property
    Public Property t6OnSlew() As String
        Get
            Return m_fields("t6onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t6onslew") = value
        End Set
    End Property
    Public Property t6OffSlew() As String
        Get
            Return m_fields("t6offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t6offslew") = value
        End Set
    End Property
    Public Property t6Demand() As String
        Get
            Return m_fields("t6demand")
        End Get
        Set(ByVal value As String)
            m_fields("t6demand") = value
        End Set
    End Property
    Public Property t6RotDir() As String
        Get
            Return m_fields("t6rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t6rotdir") = value
        End Set
    End Property
    Public Property t7OnSlew() As String
        Get
            Return m_fields("t7onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t7onslew") = value
        End Set
    End Property
    Public Property t7OffSlew() As String
        Get
            Return m_fields("t7offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t7offslew") = value
        End Set
    End Property
    Public Property t7Demand() As String
        Get
            Return m_fields("t7demand")
        End Get
        Set(ByVal value As String)
            m_fields("t7demand") = value
        End Set
    End Property
    Public Property t7RotDir() As String
        Get
            Return m_fields("t7rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t7rotdir") = value
        End Set
    End Property
    Public Property t8OnSlew() As String
        Get
            Return m_fields("t8onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t8onslew") = value
        End Set
    End Property
    Public Property t8OffSlew() As String
        Get
            Return m_fields("t8offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t8offslew") = value
        End Set
    End Property
    Public Property t8Demand() As String
        Get
            Return m_fields("t8demand")
        End Get
        Set(ByVal value As String)
            m_fields("t8demand") = value
        End Set
    End Property
    Public Property t8RotDir() As String
        Get
            Return m_fields("t8rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t8rotdir") = value
        End Set
    End Property
    ''' <summary>
    ''' WriteToEE lowercases this value and only acts on "low" or "high", so "Low", "LOW" and "low"
    ''' behave the same. Any other text leaves EE's speed range unchanged.
    ''' </summary>
    Public Property SpeedRange() As String
        Get
            Return m_fields("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields("speedrange") = value
        End Set
    End Property
    ''' <summary>
    ''' Matched the same way as SpeedRange, case-insensitively against "low" and "high".
    ''' LoadProgramNode defaults it to "Low" for schema versions before 8.
    ''' </summary>
    Public Property PWMSignalRange() As String
        Get
            Return m_fields("pwmsignalrange")
        End Get
        Set(ByVal value As String)
            m_fields("pwmsignalrange") = value
        End Set
    End Property
    ''' <summary>
    ''' Parsed as Int16 with NumberStyles.Any, so text such as "1,200" is accepted as 1200. Empty
    ''' text writes 0 to EE.
    ''' </summary>
    Public Property HiLimitSpeed() As String
        Get
            Return m_fields("hilimitspeed")
        End Get
        Set(ByVal value As String)
            m_fields("hilimitspeed") = value
        End Set
    End Property
    Public Property HiLimitRate() As String
        Get
            Return m_fields("hilimitrate")
        End Get
        Set(ByVal value As String)
            m_fields("hilimitrate") = value
        End Set
    End Property
    ''' <summary>
    ''' The PWM turn-on and turn-off points are parsed like HiLimitSpeed. Empty text means 0, not
    ''' "leave unchanged".
    ''' </summary>
    Public Property VSpdOn() As String
        Get
            Return m_fields("vspdon")
        End Get
        Set(ByVal value As String)
            m_fields("vspdon") = value
        End Set
    End Property
    Public Property VSpdOff() As String
        Get
            Return m_fields("vspdoff")
        End Get
        Set(ByVal value As String)
            m_fields("vspdoff") = value
        End Set
    End Property
    Public Property AuxOutBlink() As String
        Get
            Return m_fields("auxoutblink")
        End Get
        Set(ByVal value As String)
            m_fields("auxoutblink") = value
        End Set
    End Property
    ''' <summary>
    ''' Parsed as Int16 with NumberStyles.Any. Empty text writes 0.
    ''' </summary>
    Public Property AirflowDemandMax() As String
        Get
            Return m_fields("airflowdemandmax")
        End Get
        Set(ByVal value As String)
            m_fields("airflowdemandmax") = value
        End Set
    End Property
    ''' <summary>
    ''' Must equal a UnitsType member name exactly (case-sensitive) for WriteDemandUnitsToEE to
    ''' change EE. ReadFromEE fills it with such a name.
    ''' </summary>
    Public Property DemandUnits() As String
        Get
            Return m_fields("demandunits")
        End Get
        Set(ByVal value As String)
            m_fields("demandunits") = value
        End Set
    End Property
    Public Property DemandFloor() As String
        Get
            Return m_fields("demandfloor")
        End Get
        Set(ByVal value As String)
            m_fields("demandfloor") = value
        End Set
    End Property
    ''' <summary>
    ''' A1 to A4 are parsed as Double, not Int16. They are read and written with the second argument
    ''' False on DemandConstant_Airflow.
    ''' </summary>
    Public Property A1() As String
        Get
            Return m_fields("a1")
        End Get
        Set(ByVal value As String)
            m_fields("a1") = value
        End Set
    End Property
    Public Property A2() As String
        Get
            Return m_fields("a2")
        End Get
        Set(ByVal value As String)
            m_fields("a2") = value
        End Set
    End Property
    Public Property A3() As String
        Get
            Return m_fields("a3")
        End Get
        Set(ByVal value As String)
            m_fields("a3") = value
        End Set
    End Property
    Public Property A4() As String
        Get
            Return m_fields("a4")
        End Get
        Set(ByVal value As String)
            m_fields("a4") = value
        End Set
	End Property
    ''' <summary>
    ''' Empty text leaves the EE coefficient unchanged. Any other text must convert with
    ''' Convert.ToInt16 or WriteToEE throws.
    ''' </summary>
    Public Property FeedbackCoeffP() As String
        Get
            Return m_fields("feedbackcoeffp")
        End Get
        Set(ByVal value As String)
            m_fields("feedbackcoeffp") = value
        End Set
    End Property
    Public Property FeedbackCoeffI() As String
        Get
            Return m_fields("feedbackcoeffi")
        End Get
        Set(ByVal value As String)
            m_fields("feedbackcoeffi") = value
        End Set
    End Property
    Public Property FeedbackCoeffD() As String
        Get
            Return m_fields("feedbackcoeffd")
        End Get
        Set(ByVal value As String)
            m_fields("feedbackcoeffd") = value
        End Set
    End Property

#End Region

#Region " Private Methods "

    'Convert the slew rate's string value to the slew rate's short value.
    Private Function SlewRate(ByVal strSlew As String) As Int16
        ' Maps "S0" to "S15" to 0 to 15. For example, "S7" gives 7. The match is case-sensitive,
        ' so "s7" throws InvalidEnumArgumentException like any other text. Callers pass only
        ' non-empty strings.
        Select Case strSlew
            Case "S0" : Return Convert.ToInt16(0)
            Case "S1" : Return Convert.ToInt16(1)
            Case "S2" : Return Convert.ToInt16(2)
            Case "S3" : Return Convert.ToInt16(3)
            Case "S4" : Return Convert.ToInt16(4)
            Case "S5" : Return Convert.ToInt16(5)
            Case "S6" : Return Convert.ToInt16(6)
            Case "S7" : Return Convert.ToInt16(7)
            Case "S8" : Return Convert.ToInt16(8)
            Case "S9" : Return Convert.ToInt16(9)
            Case "S10" : Return Convert.ToInt16(10)
            Case "S11" : Return Convert.ToInt16(11)
            Case "S12" : Return Convert.ToInt16(12)
            Case "S13" : Return Convert.ToInt16(13)
            Case "S14" : Return Convert.ToInt16(14)
            Case "S15" : Return Convert.ToInt16(15)
            Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function

    'Convert the rotation direction's string value to the rotation direction's short value.
    Private Function RotDir(ByVal strRot As String) As Int16
        ' "CW" gives 0 and "CCW" gives 1. Matching is case-sensitive and any other text throws,
        ' which stops WriteToEE part way through with earlier settings already written.
        Select Case strRot
            Case "CW" : Return Convert.ToInt16(0)
            Case "CCW" : Return Convert.ToInt16(1)
            Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function


    'Convert the horsepower's string value to the horsepower's short value.
    Private Function GetHorsePower(ByVal strHP As String) As Int16
        ' Input is upper-cased first, so "OneHalf" becomes "ONEHALF" and returns 4. The codes do
        ' not run in order of size, so add entries by exact code rather than by position. Unknown
        ' text throws InvalidEnumArgumentException.
        Select Case strHP.ToUpper
            Case "ONEFIFTEENTH" : Return Convert.ToInt16(38)
            Case "ONEEIGHTH" : Return Convert.ToInt16(41)
            Case "ONEEIGHTHSPECIAL" : Return Convert.ToInt16(105)
            Case "ONEQUARTER" : Return Convert.ToInt16(2)
            Case "ONEQUARTERSPECIAL" : Return Convert.ToInt16(18)
            Case "ONEFIFTH" : Return Convert.ToInt16(1)
            Case "ONEFIFTHSPECIAL" : Return Convert.ToInt16(17)
            Case "ONETHIRD" : Return Convert.ToInt16(3)
            Case "ONETHIRDSPECIAL" : Return Convert.ToInt16(19)
            Case "ONEHALF" : Return Convert.ToInt16(4)
            Case "ONEHALFSPECIAL" : Return Convert.ToInt16(20)
            Case "THREEQUARTER" : Return Convert.ToInt16(5)
            Case "THREEQUARTERSPECIAL" : Return Convert.ToInt16(21)
            Case "ONE" : Return Convert.ToInt16(6)
            Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function

    'Convert the Operating Mode's string value to the Operating Mode's short value.
    Private Function GetOpMode(ByVal strOpMode As String) As Int16
        ' Exact, case-sensitive match. Any unrecognised or empty text returns 5, which is not one
        ' of the four listed codes.
        Select Case strOpMode
            Case "AUTOSWITCH" : Return Convert.ToInt16(3)
            Case "TSTAT" : Return Convert.ToInt16(1)
            Case "PWM" : Return Convert.ToInt16(0)
            Case "SERIAL" : Return Convert.ToInt16(2)
            Case Else : Return Convert.ToInt16(5)
        End Select
    End Function

    'Convert the Control Mode's string value to the Control Mode's short value.
    Private Function GetContMode(ByVal strContMode As String) As Int16
        ' WriteToEE compares the result against RegulationMode members. Unrecognised text returns
        ' the same number as "SPEED", so it takes the speed branch there.
        Select Case strContMode
            Case "SPEED" : Return Convert.ToInt16(2)
            Case "CFM" : Return Convert.ToInt16(1)
            Case "TORQUE" : Return Convert.ToInt16(0)
            Case Else : Return Convert.ToInt16(2)
        End Select
    End Function

  
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' The memory map type indicates the memory map generics used by this model
    ''' </summary>
    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            ' A constant for this class, the same for every instance, whatever memory map path was
            ' given.
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' This function gets the XML that represents this revision of this model. It can be overridden
    ''' in a derived class to change or elaborate in a particular manner. 
    ''' EX: <see cref="SyvaRa.ECM_Model.GetXML(System.Int16, System.Int32)" /> so that the XML
    ''' returned always represents the current schema version no matter what version of the schema
    ''' is stored in the ECM_Object.dll.
    ''' </summary>
    ''' <param name="ID">an integer to uniquely identify this particular model in a motor program</param>
    ''' <param name="SchemaVer">the version of the ECMConfig XML schema to use to represent this model</param>
    ''' <returns>the XML representing this model</returns>
    ''' <remarks>Note that elements representing the page numbers and the checksum values are optionally contained ini the XML
    ''' these elements are useful in the ECMP for determining if a motor contains the latest motor program.
    ''' However, for XML that represents models for editing that come from the ECMP a checksum and page 
    ''' numbers are not contained in the XML. EX: The Schema version is 3. So this function only gets a version 3 xml.
    ''' Because versions 1 and 2 of the schema were prior to the creation of the ECMP and therefore do not 
    ''' contain self identifying info (such as page locations or checksums). The reason for this is that 3 
    ''' is the only version that can be used to describe a 42fr model.</remarks>
    Public Overrides Function GetXML(ByVal ID As Int16, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Int16 = 0) As String
        ' Builds the <motorProgram> element by string concatenation, one child element per line,
        ' with children indented two spaces deeper than the root. Schema 7 and later wrap most
        ' setting values in UserMemory.Encode, and LoadProgramNode reverses this with DecodeText
        ' when it reads a version 7 or later file.
        Dim _xml As String = String.Empty
        Dim cnt As Int16
        Dim user As String = String.Empty
        Dim Spaces As String = String.Empty
        Dim x As Override

        ' Builds the root prefix. With IndentSpaces 0 the loop runs no times and the root starts
        ' at column 0. With 4, the root gets 4 spaces and XMLLine indents children to 6.
        For cnt = 0 To IndentSpaces - 1
            Spaces &= " "
        Next

        ' Chr(34) supplies the double quotes around the attributes. MdlName is escaped so quotes
        ' and angle brackets in the name cannot break the attribute.
        _xml = Spaces & "<motorProgram id=" & Chr(34) & ID.ToString & Chr(34) & " name=" & Chr(34) & System.Security.SecurityElement.Escape(MdlName) & Chr(34) & ">" & vbNewLine
        ' A status outside these five members writes no publicationStatus element at all.
        Select Case Me.PublicationStatus
            Case PubState.Undefined : XMLLine(_xml, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case PubState.Deleted : XMLLine(_xml, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case PubState.Published : XMLLine(_xml, "publicationStatus", "Published", IndentSpaces + 2)
            Case PubState.Current : XMLLine(_xml, "publicationStatus", "Current", IndentSpaces + 2)
            Case PubState.Archived : XMLLine(_xml, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select


        ' Local.Exception: Access denied
        ' Arises when TAG is chosen as a password.
        Try
            ' Reset before reading so that a failed read leaves an empty string, which the Finally
            ' block replaces with "Unknown".
            user = ""
            user = System.Environment.UserName
        Catch ex As System.Exception
            ' NOP
        Finally
            If user = "" Then
                user = "Unknown"
            End If
        End Try

        ' Only when the caller names this model's own program does the output get stamped with the
        ' current user and time. Other models keep their stored editor and edit time. VB's And
        ' evaluates both comparisons.
        If MotorProgramName <> "" And _
                MdlName = MotorProgramName Then
            XMLLine(_xml, "editedBy", user, IndentSpaces + 2)  'If this motor program is lost who is the most likely culprit
            XMLLine(_xml, "lastEdited", DateAndTime.Now.ToString(cultureInvariant), IndentSpaces + 2)

        Else
            XMLLine(_xml, "editedBy", Me.Editor, IndentSpaces + 2)  'The most recent editor (as referenced by motor or file)
            ' VB string comparison treats an empty value as equal to Nothing, so both cases fall
            ' back to the current time in invariant format.
            If Me.LastEdited <> Nothing Then
                XMLLine(_xml, "lastEdited", Me.LastEdited, IndentSpaces + 2)  'This must represent last time this model was edited
            Else
                XMLLine(_xml, "lastEdited", DateAndTime.Now.ToString(cultureInvariant), IndentSpaces + 2)  'No last time so say right now.
            End If
        End If
        ' These free-text fields are written through XMLLine's escaping but never through
        ' UserMemory.Encode, whatever the schema.
        XMLLine(_xml, "notes", Me.Notes, IndentSpaces + 2)
        XMLLine(_xml, "oemprtnbr", Me.OEMPartNumber, IndentSpaces + 2)
        XMLLine(_xml, "rpnbr", Me.RPartNumber, IndentSpaces + 2)
        ' Always written as "0", whatever checksum LoadProgramNode may have read.
        XMLLine(_xml, "checksum", "0", IndentSpaces + 2)
        XMLLine(_xml, "horsepower", Me.HorsePower, IndentSpaces + 2)

        ' Before schema 7 the mode names are written as plain text. From 7 they go through
        ' UserMemory.Encode, matching the b64Enc flag LoadProgramNode sets for version 7 and
        ' later.
        If SchemaVer < 7 Then
            XMLLine(_xml, "operatingMode", Me.OpMode, IndentSpaces + 2)
            XMLLine(_xml, "controlMode", Me.ContMode, IndentSpaces + 2)
        Else
            XMLLine(_xml, "operatingMode", UserMemory.Encode(Me.OpMode), IndentSpaces + 2)
            XMLLine(_xml, "controlMode", UserMemory.Encode(Me.ContMode), IndentSpaces + 2)
        End If

        ' The GUID and expected program voltage come straight from EE and are never encoded, in
        ' either schema branch.
        XMLLine(_xml, "guid", Me.EE.GUID_ee.ToString, IndentSpaces + 2)
        XMLLine(_xml, "pgmvolts", Me.EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)

        ' Both branches write the same elements in the same order. They differ only in whether
        ' each value goes through UserMemory.Encode.
        If SchemaVer < 7 Then
            XMLLine(_xml, "braking", Me.BrakingOption, IndentSpaces + 2)
            XMLLine(_xml, "speedRange", Me.SpeedRange, IndentSpaces + 2)
            XMLLine(_xml, "input", Me.Input, IndentSpaces + 2)
            XMLLine(_xml, "inputVoltage", Me.InputVoltage, IndentSpaces + 2)
            XMLLine(_xml, "output", Me.Output, IndentSpaces + 2)
            XMLLine(_xml, "t0OnSlew", Me.t0OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t0OffSlew", Me.t0OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t0Demand", Me.t0Demand, IndentSpaces + 2)
            XMLLine(_xml, "t0RotDir", Me.t0RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t1OnSlew", Me.t1OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t1OffSlew", Me.t1OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t1Demand", Me.t1Demand, IndentSpaces + 2)
            XMLLine(_xml, "t1RotDir", Me.t1RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t2OnSlew", Me.t2OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t2OffSlew", Me.t2OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t2Demand", Me.t2Demand, IndentSpaces + 2)
            XMLLine(_xml, "t2RotDir", Me.t2RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t3OnSlew", Me.t3OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t3OffSlew", Me.t3OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t3Demand", Me.t3Demand, IndentSpaces + 2)
            XMLLine(_xml, "t3RotDir", Me.t3RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t4OnSlew", Me.t4OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t4OffSlew", Me.t4OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t4Demand", Me.t4Demand, IndentSpaces + 2)
            XMLLine(_xml, "t4RotDir", Me.t4RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t5OnSlew", Me.t5OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t5OffSlew", Me.t5OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t5Demand", Me.t5Demand, IndentSpaces + 2)
            XMLLine(_xml, "t5RotDir", Me.t5RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t6OnSlew", Me.t6OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t6OffSlew", Me.t6OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t6Demand", Me.t6Demand, IndentSpaces + 2)
            XMLLine(_xml, "t6RotDir", Me.t6RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t7OnSlew", Me.t7OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t7OffSlew", Me.t7OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t7Demand", Me.t7Demand, IndentSpaces + 2)
            XMLLine(_xml, "t7RotDir", Me.t7RotDir, IndentSpaces + 2)
            XMLLine(_xml, "t8OnSlew", Me.t8OnSlew, IndentSpaces + 2)
            XMLLine(_xml, "t8OffSlew", Me.t8OffSlew, IndentSpaces + 2)
            XMLLine(_xml, "t8Demand", Me.t8Demand, IndentSpaces + 2)
            XMLLine(_xml, "t8RotDir", Me.t8RotDir, IndentSpaces + 2)
            XMLLine(_xml, "VSpdMinDemand", Me.VSpdMinDemand, IndentSpaces + 2)
            XMLLine(_xml, "VSpdMaxDemand", Me.VSpdMaxDemand, IndentSpaces + 2)
            XMLLine(_xml, "VSpdRotDir", Me.VSpdRotDir, IndentSpaces + 2)
            XMLLine(_xml, "PWMSignalRange", Me.PWMSignalRange, IndentSpaces + 2)
            XMLLine(_xml, "VSpdOn", Me.VSpdOn, IndentSpaces + 2)
            XMLLine(_xml, "VSpdOff", Me.VSpdOff, IndentSpaces + 2)
            XMLLine(_xml, "HiLimitSpeed", Me.HiLimitSpeed, IndentSpaces + 2)
            XMLLine(_xml, "HiLimitRate", Me.HiLimitRate, IndentSpaces + 2)
            XMLLine(_xml, "AuxOutBlink", Me.AuxOutBlink, IndentSpaces + 2)
            XMLLine(_xml, "A1", Me.A1, IndentSpaces + 2)
            XMLLine(_xml, "A2", Me.A2, IndentSpaces + 2)
            XMLLine(_xml, "A3", Me.A3, IndentSpaces + 2)
            XMLLine(_xml, "A4", Me.A4, IndentSpaces + 2)
            XMLLine(_xml, "AirflowDemandMax", Me.AirflowDemandMax, IndentSpaces + 2)
            XMLLine(_xml, "DemandUnits", Me.DemandUnits, IndentSpaces + 2)
            ' The three feedback coefficients pass through UserMemory.Encode in this branch as
            ' well, so they take the same form for any schema version.
            XMLLine(_xml, "FeedbackCoeffP", UserMemory.Encode(Me.FeedbackCoeffP), IndentSpaces + 2)
            XMLLine(_xml, "FeedbackCoeffI", UserMemory.Encode(Me.FeedbackCoeffI), IndentSpaces + 2)
            XMLLine(_xml, "FeedbackCoeffD", UserMemory.Encode(Me.FeedbackCoeffD), IndentSpaces + 2)
        Else
            ' Schema 7 and later: every setting value is encoded. Element names keep the same
            ' mixed case, which LoadProgramNode matches after lowercasing.
            XMLLine(_xml, "braking", UserMemory.Encode(Me.BrakingOption), IndentSpaces + 2)
            XMLLine(_xml, "speedRange", UserMemory.Encode(Me.SpeedRange), IndentSpaces + 2)
            XMLLine(_xml, "input", UserMemory.Encode(Me.Input), IndentSpaces + 2)
            XMLLine(_xml, "inputVoltage", UserMemory.Encode(Me.InputVoltage), IndentSpaces + 2)
            XMLLine(_xml, "output", UserMemory.Encode(Me.Output), IndentSpaces + 2)
            XMLLine(_xml, "t0OnSlew", UserMemory.Encode(Me.t0OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t0OffSlew", UserMemory.Encode(Me.t0OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t0Demand", UserMemory.Encode(Me.t0Demand), IndentSpaces + 2)
            XMLLine(_xml, "t0RotDir", UserMemory.Encode(Me.t0RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t1OnSlew", UserMemory.Encode(Me.t1OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t1OffSlew", UserMemory.Encode(Me.t1OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t1Demand", UserMemory.Encode(Me.t1Demand), IndentSpaces + 2)
            XMLLine(_xml, "t1RotDir", UserMemory.Encode(Me.t1RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t2OnSlew", UserMemory.Encode(Me.t2OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t2OffSlew", UserMemory.Encode(Me.t2OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t2Demand", UserMemory.Encode(Me.t2Demand), IndentSpaces + 2)
            XMLLine(_xml, "t2RotDir", UserMemory.Encode(Me.t2RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t3OnSlew", UserMemory.Encode(Me.t3OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t3OffSlew", UserMemory.Encode(Me.t3OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t3Demand", UserMemory.Encode(Me.t3Demand), IndentSpaces + 2)
            XMLLine(_xml, "t3RotDir", UserMemory.Encode(Me.t3RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t4OnSlew", UserMemory.Encode(Me.t4OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t4OffSlew", UserMemory.Encode(Me.t4OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t4Demand", UserMemory.Encode(Me.t4Demand), IndentSpaces + 2)
            XMLLine(_xml, "t4RotDir", UserMemory.Encode(Me.t4RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t5OnSlew", UserMemory.Encode(Me.t5OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t5OffSlew", UserMemory.Encode(Me.t5OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t5Demand", UserMemory.Encode(Me.t5Demand), IndentSpaces + 2)
            XMLLine(_xml, "t5RotDir", UserMemory.Encode(Me.t5RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t6OnSlew", UserMemory.Encode(Me.t6OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t6OffSlew", UserMemory.Encode(Me.t6OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t6Demand", UserMemory.Encode(Me.t6Demand), IndentSpaces + 2)
            XMLLine(_xml, "t6RotDir", UserMemory.Encode(Me.t6RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t7OnSlew", UserMemory.Encode(Me.t7OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t7OffSlew", UserMemory.Encode(Me.t7OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t7Demand", UserMemory.Encode(Me.t7Demand), IndentSpaces + 2)
            XMLLine(_xml, "t7RotDir", UserMemory.Encode(Me.t7RotDir), IndentSpaces + 2)
            XMLLine(_xml, "t8OnSlew", UserMemory.Encode(Me.t8OnSlew), IndentSpaces + 2)
            XMLLine(_xml, "t8OffSlew", UserMemory.Encode(Me.t8OffSlew), IndentSpaces + 2)
            XMLLine(_xml, "t8Demand", UserMemory.Encode(Me.t8Demand), IndentSpaces + 2)
            XMLLine(_xml, "t8RotDir", UserMemory.Encode(Me.t8RotDir), IndentSpaces + 2)
            XMLLine(_xml, "VSpdMinDemand", UserMemory.Encode(Me.VSpdMinDemand), IndentSpaces + 2)
            XMLLine(_xml, "VSpdMaxDemand", UserMemory.Encode(Me.VSpdMaxDemand), IndentSpaces + 2)
            XMLLine(_xml, "VSpdRotDir", UserMemory.Encode(Me.VSpdRotDir), IndentSpaces + 2)
            XMLLine(_xml, "PWMSignalRange", UserMemory.Encode(Me.PWMSignalRange), IndentSpaces + 2)
            XMLLine(_xml, "VSpdOn", UserMemory.Encode(Me.VSpdOn), IndentSpaces + 2)
            XMLLine(_xml, "VSpdOff", UserMemory.Encode(Me.VSpdOff), IndentSpaces + 2)
            XMLLine(_xml, "HiLimitSpeed", UserMemory.Encode(Me.HiLimitSpeed), IndentSpaces + 2)
            XMLLine(_xml, "HiLimitRate", UserMemory.Encode(Me.HiLimitRate), IndentSpaces + 2)
            XMLLine(_xml, "AuxOutBlink", UserMemory.Encode(Me.AuxOutBlink), IndentSpaces + 2)
            XMLLine(_xml, "A1", UserMemory.Encode(Me.A1), IndentSpaces + 2)
            XMLLine(_xml, "A2", UserMemory.Encode(Me.A2), IndentSpaces + 2)
            XMLLine(_xml, "A3", UserMemory.Encode(Me.A3), IndentSpaces + 2)
            XMLLine(_xml, "A4", UserMemory.Encode(Me.A4), IndentSpaces + 2)
            XMLLine(_xml, "AirflowDemandMax", UserMemory.Encode(Me.AirflowDemandMax), IndentSpaces + 2)
            XMLLine(_xml, "DemandUnits", UserMemory.Encode(Me.DemandUnits), IndentSpaces + 2)
            XMLLine(_xml, "FeedbackCoeffP", UserMemory.Encode(Me.FeedbackCoeffP), IndentSpaces + 2)
            XMLLine(_xml, "FeedbackCoeffI", UserMemory.Encode(Me.FeedbackCoeffI), IndentSpaces + 2)
            XMLLine(_xml, "FeedbackCoeffD", UserMemory.Encode(Me.FeedbackCoeffD), IndentSpaces + 2)
        End If

        ' Label designs are written in the form EE's label objects return from
        ' EncodedReportDefinition, in every schema version.
        XMLLine(_xml, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(_xml, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)

        ' The overrides wrapper is indented by the root's prefix, while <override> gets four more
        ' spaces and its children IndentSpaces + 4. For example, with IndentSpaces 2: <overrides>
        ' at 2, <override> at 6, attribName at 6.
        _xml &= Spaces & "<overrides>" & vbNewLine
        ' Walks mOverrides by index. Convert.ToInt16 on the count limits this to Int16 range.
        For cnt = 0 To Convert.ToInt16(mOverrides.Count) - 1
            _xml &= Spaces & "    <override>" & vbNewLine
            x = mOverrides.Item(cnt)
            ' Override names and values follow the same schema rule as the settings: plain before
            ' 7, encoded from 7.
            If SchemaVer < 7 Then
                XMLLine(_xml, "attribName", x.AttribName, IndentSpaces + 4)
                XMLLine(_xml, "attribValue", x.AttribValue, IndentSpaces + 4)
            Else
                XMLLine(_xml, "attribName", UserMemory.Encode(x.AttribName), IndentSpaces + 4)
                XMLLine(_xml, "attribValue", UserMemory.Encode(x.AttribValue), IndentSpaces + 4)
            End If
            _xml &= Spaces & "    </override>" & vbNewLine
        Next
        _xml &= Spaces & "</overrides>" & vbNewLine

        _xml &= Spaces & "</motorProgram>" & vbNewLine
        ' The returned text ends with a newline after </motorProgram>, so callers can concatenate
        ' several programs.
        Return _xml
    End Function


    ''' <summary>
    ''' Loads the config stored in an XML node into the model.
    ''' </summary>
    ''' <param name="element">The XML node to load.</param>
    ''' <param name="schemaVersion">The schema version of the XML from the XML file .</param>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        ' Default values for fields that older schema versions lacked are applied first. The
        ' child-node loop then overwrites any field actually present in the element, so this order
        ' must stay.
        Dim b64Enc As Boolean = False
        ' Only schema versions before 1 had no operating mode, so they are defaulted to the TSTAT
        ' member name.
        If schemaVersion < 1 Then
            OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If

        ' Versions before 2 carried no GUID, so a fresh one is generated. A guid element in the
        ' file still replaces it in the loop below.
        If schemaVersion < 2 Then
            EE.GUID_ee = System.Guid.NewGuid()
        End If

        If schemaVersion < 3 Then
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""
        End If

        ' Sets EE directly rather than the BrakingOption string. A later WriteToEE call overwrites
        ' this with ParseBoolean of the string field.
        If schemaVersion < 4 Then
            EE.BrakingOption = True
        End If

        ' Versions before 5 had no variable-speed demand settings. The maximum defaults to "255"
        ' and the rest to empty, which WriteToEE skips.
        If schemaVersion < 5 Then
            VSpdMinDemand = ""
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If

        ' Every DecodeText call below uses this flag. For example, schema 6 gives False and schema
        ' 7 gives True, mirroring GetXML's encoding switch at version 7.
        If schemaVersion < 7 Then
            b64Enc = False
        Else
            b64Enc = True
        End If

        ' Versions before 8 had only taps t0 to t4. Taps t5 to t8 get empty slews and demands,
        ' which WriteToEE skips, and "CCW", which RotDir turns into 1.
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
        End If

        If schemaVersion < 10 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If

        If schemaVersion < 11 Then
            OEMPartNumber = ""
        End If

        ' Element names are matched after ToLower, so case in the file does not matter. Unknown
        ' elements are ignored, and a repeated element overwrites the earlier value.
        For Each cfgNode As System.Xml.XmlNode In element.ChildNodes
            Select Case cfgNode.Name.ToLower

                Case "publicationstatus"
                    ' Publication status, editor, dates, notes, part numbers, checksum and
                    ' horsepower are never decoded, matching GetXML, which never encodes them.
                    Me.PublicationStatus = GetPublicationStatus(cfgNode.InnerText)

                Case "editedby" : Me.Editor = cfgNode.InnerText
                Case "lastedited" : Me.LastEdited = cfgNode.InnerText
                Case "notes" : Me.Notes = cfgNode.InnerText
                Case "oemprtnbr" : Me.OEMPartNumber = cfgNode.InnerText
                Case "rpnbr" : Me.RPartNumber = cfgNode.InnerText
                Case "checksum" : Me.Checksum = cfgNode.InnerText
                Case "horsepower" : Me.HorsePower = cfgNode.InnerText
                ' Mode names are decoded according to the schema flag, the reverse of GetXML's
                ' encoding.
                Case "operatingmode" : Me.OpMode = DecodeText(cfgNode.InnerText, b64Enc)
                Case "controlmode" : Me.ContMode = DecodeText(cfgNode.InnerText, b64Enc)
                ' The Guid constructor throws on text that is not a valid GUID, which aborts the
                ' rest of the load.
                Case "guid" : EE.GUID_ee = New System.Guid(cfgNode.InnerText)
                Case "pgmvolts" : Me.EE.ProgramExpectedVoltage(True, "") = cfgNode.InnerText
                Case "braking" : Me.BrakingOption = DecodeText(cfgNode.InnerText, b64Enc)
                Case "speedrange" : Me.SpeedRange = DecodeText(cfgNode.InnerText, b64Enc)
                Case "input" : Me.Input = DecodeText(cfgNode.InnerText, b64Enc)
                Case "inputvoltage" : Me.InputVoltage = DecodeText(cfgNode.InnerText, b64Enc)
                Case "output" : Me.Output = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t0onslew" : Me.t0OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t0offslew" : Me.t0OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t0demand" : Me.t0Demand = DecodeText(cfgNode.InnerText, b64Enc)
                ' The "tNtorque" element names are accepted as aliases for "tNdemand" and fill the
                ' same field. Whichever of the two comes later in the file wins.
                Case "t0torque" : Me.t0Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t0rotdir" : Me.t0RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t1onslew" : Me.t1OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t1offslew" : Me.t1OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t1demand" : Me.t1Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t1torque" : Me.t1Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t1rotdir" : Me.t1RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t2onslew" : Me.t2OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t2offslew" : Me.t2OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t2demand" : Me.t2Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t2torque" : Me.t2Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t2rotdir" : Me.t2RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t3onslew" : Me.t3OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t3offslew" : Me.t3OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t3demand" : Me.t3Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t3torque" : Me.t3Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t3rotdir" : Me.t3RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t4onslew" : Me.t4OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t4offslew" : Me.t4OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t4demand" : Me.t4Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t4torque" : Me.t4Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t4rotdir" : Me.t4RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t5onslew" : Me.t5OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t5offslew" : Me.t5OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t5demand" : Me.t5Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t5torque" : Me.t5Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t5rotdir" : Me.t5RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t6onslew" : Me.t6OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t6offslew" : Me.t6OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t6demand" : Me.t6Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t6torque" : Me.t6Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t6rotdir" : Me.t6RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t7onslew" : Me.t7OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t7offslew" : Me.t7OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t7demand" : Me.t7Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t7torque" : Me.t7Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t7rotdir" : Me.t7RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t8onslew" : Me.t8OnSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t8offslew" : Me.t8OffSlew = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t8demand" : Me.t8Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t8torque" : Me.t8Demand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "t8rotdir" : Me.t8RotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "vspdmindemand" : Me.VSpdMinDemand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "vspdmaxdemand" : Me.VSpdMaxDemand = DecodeText(cfgNode.InnerText, b64Enc)
                Case "vspdrotdir" : Me.VSpdRotDir = DecodeText(cfgNode.InnerText, b64Enc)
                Case "pwmsignalrange" : Me.PWMSignalRange = DecodeText(cfgNode.InnerText, b64Enc)
                Case "feedbackcoeffp" : Me.FeedbackCoeffP = DecodeText(cfgNode.InnerText, b64Enc)
                Case "feedbackcoeffi" : Me.FeedbackCoeffI = DecodeText(cfgNode.InnerText, b64Enc)
                Case "feedbackcoeffd" : Me.FeedbackCoeffD = DecodeText(cfgNode.InnerText, b64Enc)
                ' Before schema 12 the design is always decoded with DecodeText using True,
                ' whatever b64Enc says. From 12 on the stored encoded text is handed over
                ' unchanged.
                Case "labeldesign"
                    If schemaVersion < 12 Then
                        Dim ReportDef As String = DecodeText(cfgNode.InnerText, True)
                        ' An empty decoded design is kept empty instead of being parsed, because
                        ' LoadXml on an empty string would throw.
                        If ReportDef = "" Then	'allow blank label
                            EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim doc As New Xml.XmlDocument
                            ' With no resolver, LoadXml does not fetch external DTDs or entities
                            ' referenced by the label text.
                            doc.XmlResolver = Nothing
                            doc.LoadXml(ReportDef)
                            ' Only top-level DrawablePicture nodes are inspected, and only their
                            ' direct children, so barcodes nested deeper are not padded.
                            For Each n As System.Xml.XmlNode In doc.ChildNodes
                                If n.Name.ToLower = "drawablepicture" Then
                                    For Each o As System.Xml.XmlNode In n
                                        ' Barcodes whose text mentions datamatrix or qrcode
                                        ' (case-insensitively) are two-dimensional and are left
                                        ' alone. Every other barcode gets left and right padding
                                        ' elements.
                                        If o.Name.ToLower = "drawablebarcode" AndAlso _
                                            Not o.InnerText.ToLower.Contains("datamatrix") AndAlso _
                                            Not o.InnerText.ToLower.Contains("qrcode") Then
                                            'Map linear barcodes to quiet zones greater than 0
                                            Dim padding As System.Xml.XmlNode = doc.CreateElement("PaddingLeft")
                                            ' The integer 10 is converted to the text "10". Each
                                            ' matching barcode gains new padding elements even if
                                            ' it already has some.
                                            padding.InnerText = 10
                                            o.AppendChild(padding)
                                            padding = doc.CreateElement("PaddingRight")
                                            padding.InnerText = 10
                                            o.AppendChild(padding)
                                        End If
                                    Next
                                End If
                            Next
                            ' The modified document is stored through ReportDefinition, the
                            ' plain-text setter, not the encoded one.
                            EE.Label.ReportDefinition = doc.OuterXml
                        End If
                    Else
                        EE.Label.EncodedReportDefinition = cfgNode.InnerText
                    End If
                Case "labeldistdesign"
                    ' Unlike labeldesign, the distributor design is always taken as stored encoded
                    ' text, in every schema version.
                    EE.LabelDistributor.EncodedReportDefinition = cfgNode.InnerText
                Case "vspdon" : Me.VSpdOn = DecodeText(cfgNode.InnerText, b64Enc)
                Case "vspdoff" : Me.VSpdOff = DecodeText(cfgNode.InnerText, b64Enc)
                Case "hilimitspeed" : Me.HiLimitSpeed = DecodeText(cfgNode.InnerText, b64Enc)
                Case "hilimitrate" : Me.HiLimitRate = DecodeText(cfgNode.InnerText, b64Enc)
                Case "auxoutblink" : Me.AuxOutBlink = DecodeText(cfgNode.InnerText, b64Enc)
                Case "a1" : Me.A1 = DecodeText(cfgNode.InnerText, b64Enc)
                Case "a2" : Me.A2 = DecodeText(cfgNode.InnerText, b64Enc)
                Case "a3" : Me.A3 = DecodeText(cfgNode.InnerText, b64Enc)
                Case "a4" : Me.A4 = DecodeText(cfgNode.InnerText, b64Enc)
                ' The whole demands subtree is handed to LoadDemandTableFromXML, which stores each
                ' value under its own "demand." key in m_fields.
                Case "demands" : LoadDemandTableFromXML(cfgNode, b64Enc)
                Case "airflowdemandmax" : Me.AirflowDemandMax = DecodeText(cfgNode.InnerText, b64Enc)
                Case "demandunits" : Me.DemandUnits = DecodeText(cfgNode.InnerText, b64Enc)
                ' Each override child becomes one Override object. Missing attribName or
                ' attribValue children leave those members at their defaults.
                Case "overrides"
                    For Each n As System.Xml.XmlNode In cfgNode.ChildNodes
                        Select Case n.Name.ToLower
                            Case "override"
                                Dim x As New Override
                                For Each c As System.Xml.XmlNode In n.ChildNodes
                                    Select Case c.Name.ToLower
                                        Case "attribname" : x.AttribName = DecodeText(c.InnerText, b64Enc)
                                        Case "attribvalue" : x.AttribValue = DecodeText(c.InnerText, b64Enc)
                                    End Select
                                Next
                                ' Appended without clearing mOverrides first, so overrides from
                                ' the file are added to any already held.
                                Me.mOverrides.Add(x)
                        End Select
                    Next


            End Select
        Next

    End Sub

    ''' <summary>
    ''' Fixed for this class: every instance reports the 42fr product type.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_42fr
        End Get
    End Property


    ''' <summary>
    ''' Appends one "&lt;name&gt;value&lt;/name&gt;" line with IndentSpaces leading spaces. pValue
    ''' is appended with its XML special characters escaped.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Int16 = 0)
        ' The element name is written unescaped, so callers must pass valid XML names. Only the
        ' value is escaped.
        Dim cntr As Int16

        For cntr = 0 To IndentSpaces - 1
            strXML &= " "
        Next

        ' The value is escaped, so "<" in a note becomes "&lt;". Each element occupies exactly one
        ' line.
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbNewLine
    End Sub

    ''' <summary>
    ''' Reads a &lt;demands&gt; tree of tap elements, each holding mode elements. It stores each
    ''' integer in m_fields under "demand.&lt;tap&gt;.&lt;mode&gt;", adding keys that InitFields
    ''' does not seed.
    ''' </summary>
    Private Sub LoadDemandTableFromXML(ByVal node As System.Xml.XmlNode, ByVal b64Enc As Boolean)
        Dim Tap As UserMemory.Tap
        Dim Mode As UserMemory.Demand_Mode
        Dim val As Int16 = 0
        Dim n As String

        For Each Tapnode As System.Xml.XmlNode In node.ChildNodes
            ' Unknown tap element names are treated as TA, so their values land on the TA keys.
            Tap = GetTapFromXMLNode(Tapnode)
            For Each Modenode As System.Xml.XmlNode In Tapnode.ChildNodes
                Mode = GetModeFromXMLNode(Modenode)
                ' Built from lowercased enum names. For example, a <tb><cool>300</cool></tb> pair
                ' gives the key "demand.tb.cool" with value "300", and a <min> node gives a key
                ' ending in "min_altk2spdlo".
                n = "demand." + Tap.ToString.ToLower + "." + Mode.ToString.ToLower
                ' Values that fail to parse as Int16, such as "abc" or "40000", are skipped,
                ' leaving any earlier value for that key in place.
                If Int16.TryParse(DecodeText(Modenode.InnerText, b64Enc), val) Then
                    m_fields(n) = val.ToString
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maps lowercase mode element names to Demand_Mode members. Unknown names fall back to the min
    ''' member, so they overwrite the min entry.
    ''' </summary>
    Private Function GetModeFromXMLNode(ByVal node As System.Xml.XmlNode) As UserMemory.Demand_Mode
        Select Case node.Name.ToLower
            Case "min" : Return UserMemory.Demand_Mode.Min_AltK2SpdLo
            Case "max" : Return UserMemory.Demand_Mode.Max_AltKEm
            Case "cool" : Return UserMemory.Demand_Mode.Cool
            Case "heat_pump" : Return UserMemory.Demand_Mode.Heat_Pump
            Case "back_up" : Return UserMemory.Demand_Mode.Back_Up
            Case Else : Return UserMemory.Demand_Mode.Min_AltK2SpdLo
        End Select
    End Function

    ''' <summary>
    ''' Only TA to TD are recognised. Any other name returns TA.
    ''' </summary>
    Private Function GetTapFromXMLNode(ByVal node As System.Xml.XmlNode) As UserMemory.Tap
        Select Case node.Name.ToLower
            Case "ta" : Return UserMemory.Tap.TA
            Case "tb" : Return UserMemory.Tap.TB
            Case "tc" : Return UserMemory.Tap.TC
            Case "td" : Return UserMemory.Tap.TD
            Case Else : Return UserMemory.Tap.TA
        End Select
    End Function
    ''' <summary>
    ''' DemandUnits must equal a UnitsType member name exactly, for example "Metric". Empty or
    ''' differently cased text leaves EE.DemandUnits unchanged.
    ''' </summary>
    Private Sub WriteDemandUnitsToEE()
        Select Case DemandUnits
            Case UserMemory.UnitsType.Percent.ToString : EE.DemandUnits = UserMemory.UnitsType.Percent
            Case UserMemory.UnitsType.English.ToString : EE.DemandUnits = UserMemory.UnitsType.English
            Case UserMemory.UnitsType.Metric.ToString : EE.DemandUnits = UserMemory.UnitsType.Metric
        End Select
    End Sub
#End Region

#Region " ECM_Model Implementation "

    ''' <summary>
    ''' The reverse of WriteToEE. It replaces each string field with EE's current value: enum values
    ''' as member names, numbers formatted as en-US text so WriteToEE's en-US parsing reads them
    ''' back.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        ' DirectCast throws InvalidCastException if EE is not a UserMemory42fr. The cast gives
        ' access to the 42fr-only members used below.
        Dim eecast As UserMemory42fr = DirectCast(EE, UserMemory42fr)
        ' Enum.GetName returns Nothing for a value that is not a defined member, so an unexpected
        ' EE value leaves the field holding Nothing.
        DemandUnits = [Enum].GetName(GetType(UserMemory.UnitsType), EE.DemandUnits)
        OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), EE.OpMode)
        ContMode = [Enum].GetName(GetType(UserMemory.RegulationMode), EE.RegMode)
        HorsePower = [Enum].GetName(GetType(UserMemory.HP), EE.Horsepower)
        SpeedRange = [Enum].GetName(GetType(UserMemory.Speed_Range), eecast.SpeedRange)
        Input = [Enum].GetName(GetType(UserMemory.Ctl_Voltage), EE.ControlPowerSource)
        InputVoltage = [Enum].GetName(GetType(UserMemory.Ctl_Voltage_Level), EE.ProgramExpectedInputVoltage)
        Output = [Enum].GetName(GetType(UserMemory.Output_Mode), EE.OutputState)
        ' Stored as Boolean.ToString text, "True" or "False", which WriteToEE passes to
        ' ParseBoolean.
        BrakingOption = EE.BrakingOption.ToString
        ' Slew values become Slew_Rate member names, the text that SlewRate parses back in
        ' WriteToEE.
        t0OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T0))
        t1OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T1))
        t2OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T2))
        t3OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T3))
        t4OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T4))
        t5OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T5))
        t6OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T6))
        t7OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T7))
        t8OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T8))
        t0OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T0))
        t1OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T1))
        t2OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T2))
        t3OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T3))
        t4OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T4))
        t5OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T5))
        t6OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T6))
        t7OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T7))
        t8OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T8))
        ' Demands are formatted with the en-US number format, the same provider WriteToEE parses
        ' with, so the text round-trips whatever the machine's culture.
        t0Demand = EE.Demand(UserMemory.Tap.T0).ToString(ECM_Model.numberFormatEnUS)
        t1Demand = EE.Demand(UserMemory.Tap.T1).ToString(ECM_Model.numberFormatEnUS)
        t2Demand = EE.Demand(UserMemory.Tap.T2).ToString(ECM_Model.numberFormatEnUS)
        t3Demand = EE.Demand(UserMemory.Tap.T3).ToString(ECM_Model.numberFormatEnUS)
        t4Demand = EE.Demand(UserMemory.Tap.T4).ToString(ECM_Model.numberFormatEnUS)
        t5Demand = EE.Demand(UserMemory.Tap.T5).ToString(ECM_Model.numberFormatEnUS)
        t6Demand = EE.Demand(UserMemory.Tap.T6).ToString(ECM_Model.numberFormatEnUS)
        t7Demand = EE.Demand(UserMemory.Tap.T7).ToString(ECM_Model.numberFormatEnUS)
        t8Demand = EE.Demand(UserMemory.Tap.T8).ToString(ECM_Model.numberFormatEnUS)
        VSpdMinDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(ECM_Model.numberFormatEnUS)
        VSpdMaxDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(ECM_Model.numberFormatEnUS)

        ' Rotation becomes a Rotation_Direction member name, the text that RotDir parses back in
        ' WriteToEE.
        t0RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T0))
        t1RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T1))
        t2RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T2))
        t3RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T3))
        t4RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T4))
        t5RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T5))
        t6RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T6))
        t7RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T7))
        t8RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T8))
        VSpdRotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.PWMRotation)

        PWMSignalRange = [Enum].GetName(GetType(UserMemory.PWM_Frequency_Range), eecast.PWMFrequencyRange)

        ' Cleared first so a repeated read replaces the list instead of adding duplicates.
        m_Overrides.Clear()
        Dim de As System.Collections.IDictionaryEnumerator = EE.ModelOverrides.GetEnumerator()
        While de.MoveNext()
            Dim o As New Override
            ' Keys carrying ParameterPrefix are stored without it. For a key of the prefix
            ' followed by "Foo", Right keeps the last Len(key) − Len(prefix) characters, leaving
            ' "Foo". WriteToEE adds the prefix back when EE knows the prefixed name.
            If de.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                o.AttribName = Strings.Right(de.Key.ToString, Len(de.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                o.AttribName = de.Key.ToString
            End If
            o.AttribValue = de.Value.ToString
            m_Overrides.Add(o)
        End While

        ' These numbers use the en-US format so the NumberStyles.Any parsing in WriteToEE reads
        ' them back.
        VSpdOn = EE.PWMTurnOnPoint.ToString(ECM_Model.numberFormatEnUS)
        VSpdOff = EE.PWMTurnOffPoint.ToString(ECM_Model.numberFormatEnUS)
        ' Read with the second argument False, the same form WriteToEE writes them in.
        A1 = eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False).ToString(ECM_Model.numberFormatEnUS)
        A2 = eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False).ToString(ECM_Model.numberFormatEnUS)
        A3 = eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False).ToString(ECM_Model.numberFormatEnUS)
        A4 = eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False).ToString(ECM_Model.numberFormatEnUS)
        HiLimitSpeed = eecast.MultHiLimitSpeed(False).ToString(ECM_Model.numberFormatEnUS)
        HiLimitRate = eecast.MultHiLimitRate.ToString(ECM_Model.numberFormatEnUS)
        AuxOutBlink = eecast.MultAuxOutBlink(False).ToString(ECM_Model.numberFormatEnUS)
        AirflowDemandMax = eecast.AirflowDemandMax.ToString(ECM_Model.numberFormatEnUS)
		' Formatted without a provider, and WriteToEE converts them back with Convert.ToInt16,
		' also without one.
		FeedbackCoeffP = eecast.FeedbackCoeffP.ToString()
        FeedbackCoeffI = eecast.FeedbackCoeffI.ToString()
        FeedbackCoeffD = eecast.FeedbackCoeffD.ToString()
    End Sub

    ''' <summary>
    ''' Pushes every string field into EE in a fixed order. Empty slew, demand and rotation strings
    ''' leave EE as it is, while empty numeric settings in the final block write 0. An exception
    ''' from a bad value stops the method with earlier settings already written.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        Dim eecast As UserMemory42fr = DirectCast(EE, UserMemory42fr), s As String
        ' ======================================================================
        ' Set MotorPgm data that displays the user info about the program
        '   the model contains using the info from the Model to the UserMemory.

        EE.OpMode = GetOpMode(Me.OpMode)
        ' CFM is applied only when EE allows it, otherwise the motor falls back to constant speed.
        ' TORQUE clears both mode flags.
        Select Case GetContMode(Me.ContMode)
            Case UserMemory.RegulationMode.SPEED : EE.Constant_Speed_Mode = True
            Case UserMemory.RegulationMode.CFM
                If EE.Constant_CFM_Mode_Allowed Then
                    EE.Constant_CFM_Mode = True
                Else
                    EE.Constant_Speed_Mode = True
                End If
            Case UserMemory.RegulationMode.TORQUE
                EE.Constant_CFM_Mode = False
                EE.Constant_Speed_Mode = False
        End Select

        Dim lngDemandUnits As Long = eecast.DemandUnits
        Long.TryParse(DemandUnits, lngDemandUnits)

        ' Horsepower is written only when the text is non-empty. Unknown non-empty text throws
        ' from GetHorsePower.
        s = HorsePower
        If s <> "" Then EE.Horsepower = GetHorsePower(s)

        ' LCase turns Nothing into an empty string. Text other than "low" or "high" leaves EE's
        ' speed range unchanged.
        s = LCase(SpeedRange)
        Select Case s
            Case "low" : eecast.SpeedRange = UserMemory.Speed_Range.Low
            Case "high" : eecast.SpeedRange = UserMemory.Speed_Range.High
        End Select

        ' Only "ac" and "dc", in any case, change the control power source.
        s = LCase(Me.Input)
        Select Case s
            Case "ac" : EE.ControlPowerSource = UserMemory.Ctl_Voltage.AC
            Case "dc" : EE.ControlPowerSource = UserMemory.Ctl_Voltage.DC
        End Select

        ' "low", "high" and "both" in any case are accepted. Other text leaves the expected input
        ' voltage unchanged.
        s = LCase(Me.InputVoltage)
        Select Case s
            Case "low" : EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.Low
            Case "high" : EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.High
            Case "both" : eecast.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.Both
        End Select

        ' The output mode text must be one of the three names in any case, for example
        ' "Output_Tach". Other text leaves EE's output state unchanged.
        s = LCase(Me.Output)
        Select Case s
            Case "output_off" : EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "output_blink" : EE.OutputState = UserMemory.Output_Mode.Output_Blink
            Case "output_tach" : EE.OutputState = UserMemory.Output_Mode.Output_Tach
        End Select

        ' Each coefficient is written only when non-empty. Non-numeric or out-of-range text makes
        ' Convert.ToInt16 throw.
        If FeedbackCoeffP <> "" Then eecast.FeedbackCoeffP = Convert.ToInt16(FeedbackCoeffP)
        If FeedbackCoeffI <> "" Then eecast.FeedbackCoeffI = Convert.ToInt16(FeedbackCoeffI)
        If FeedbackCoeffD <> "" Then eecast.FeedbackCoeffD = Convert.ToInt16(FeedbackCoeffD)
        ' Written through m_EE, the same field the constructor stores EE in, and always written,
        ' even when BrakingOption is empty.
        m_EE.BrakingOption = ParseBoolean(BrakingOption)

        ' On-slew values for taps T0 to T8. Each non-empty string must be "S0" to "S15" or
        ' SlewRate throws.
        s = Me.t0OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T0) = SlewRate(s)
        s = Me.t1OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T1) = SlewRate(s)
        s = Me.t2OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T2) = SlewRate(s)
        s = Me.t3OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T3) = SlewRate(s)
        s = Me.t4OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T4) = SlewRate(s)
        s = Me.t5OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T5) = SlewRate(s)
        s = Me.t6OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T6) = SlewRate(s)
        s = Me.t7OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T7) = SlewRate(s)
        s = Me.t8OnSlew
        If s <> "" Then EE.SlewOn(UserMemory.Tap.T8) = SlewRate(s)

        ' Off-slew values follow the same rule as the on-slews.
        s = Me.t0OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T0) = SlewRate(s)
        s = Me.t1OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T1) = SlewRate(s)
        s = Me.t2OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T2) = SlewRate(s)
        s = Me.t3OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T3) = SlewRate(s)
        s = Me.t4OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T4) = SlewRate(s)
        s = Me.t5OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T5) = SlewRate(s)
        s = Me.t6OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T6) = SlewRate(s)
        s = Me.t7OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T7) = SlewRate(s)
        s = Me.t8OffSlew
        If s <> "" Then EE.SlewOff(UserMemory.Tap.T8) = SlewRate(s)

        ' Demands are converted with the en-US provider, so text such as "1,5" fails rather than
        ' being read under another culture.
        s = Me.t0Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T0) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t1Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t2Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T2) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t3Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T3) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t4Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T4) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t5Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T5) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t6Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T6) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t7Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T7) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.t8Demand
        If s <> "" Then EE.Demand(UserMemory.Tap.T8) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)

        ' The variable-speed min and max demands use the same conversion and the same empty-string
        ' skip as the tap demands.
        s = Me.VSpdMinDemand
        If s <> "" Then EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)
        s = Me.VSpdMaxDemand
        If s <> "" Then EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = Convert.ToInt16(s, ECM_Model.numberFormatEnUS)

        ' Rotation directions are written only for non-empty strings. "CW" gives 0 and "CCW" gives
        ' 1.
        s = Me.t0RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T0) = RotDir(s)
        s = Me.t1RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T1) = RotDir(s)
        s = Me.t2RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T2) = RotDir(s)
        s = Me.t3RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T3) = RotDir(s)
        s = Me.t4RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T4) = RotDir(s)
        s = Me.t5RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T5) = RotDir(s)
        s = Me.t6RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T6) = RotDir(s)
        s = Me.t7RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T7) = RotDir(s)
        s = Me.t8RotDir
        If s <> "" Then EE.Rotation(UserMemory.Tap.T8) = RotDir(s)

        s = Me.VSpdRotDir
        If s <> "" Then EE.PWMRotation = RotDir(s)

        ' Case-insensitive like SpeedRange. Other text leaves the PWM frequency range unchanged.
        s = LCase(PWMSignalRange)
        Select Case s
            Case "low" : eecast.PWMFrequencyRange = UserMemory.PWM_Frequency_Range.Low
            Case "high" : eecast.PWMFrequencyRange = UserMemory.PWM_Frequency_Range.High
        End Select

        Dim sParamName As String, sParamValue As String

        ' Applies each stored override to EE by parameter name. Nothing entries are skipped.
        For Each x As Override In m_Overrides
            If x IsNot Nothing Then
                sParamName = x.AttribName
                sParamValue = x.AttribValue
				' The prefixed name is preferred only when EE knows it. Otherwise the name is used
				' as stored, which matches how ReadFromEE stripped the prefix.
				If EE.ParameterExist(MemoryMap.ParameterPrefix & sParamName) Then
                    sParamName = MemoryMap.ParameterPrefix & sParamName
                End If
                ' The parameter is flagged as overridden before its value is written.
                EE.Override(sParamName) = True
                ' The size code chooses how many bits of the value are kept.
                s = EE.GetParameterSize(sParamName)
                Select Case s
                    ' Byte parameters keep the low 8 bits of an Int16 parse. For example, "300"
                    ' gives 300 And 255 = 44, and "-1" gives 255. Text outside the Int16 range
                    ' throws.
                    Case "B" : EE.ByteValueAt(sParamName) = Convert.ToByte((Int16.Parse(sParamValue, ECM_Model.numberFormatEnUS) And 255))
                    ' Word parameters keep the low 16 bits. For example, "70000" gives 70000 And
                    ' 65535 = 4464.
                    Case "W" : EE.WordValueAt(sParamName) = (Int32.Parse(sParamValue, ECM_Model.numberFormatEnUS) And 65535)
                    ' Long-word parameters take the full Int64 value with no masking.
                    Case "L" : EE.LongWordValueAt(sParamName) = Int64.Parse(sParamValue, ECM_Model.numberFormatEnUS)
                    ' Any other size code is treated as a byte, but parsed as Int32 before
                    ' masking, so "300" still gives 44.
                    Case Else : EE.ByteValueAt(sParamName) = Convert.ToByte((Int32.Parse(sParamValue, ECM_Model.numberFormatEnUS) And 255))
                End Select
            End If
        Next

        ' In this block, empty or Nothing text writes 0, while other text is parsed with
        ' NumberStyles.Any under en-US. For example, "1,200" parses to 1200. Text that fails to
        ' parse, or exceeds Int16 for the integer settings, throws.
        eecast.AirflowDemandMax = If(Not String.IsNullOrEmpty(AirflowDemandMax), Int16.Parse(AirflowDemandMax, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        ' Demand units are written between the airflow maximum and the airflow constants.
        WriteDemandUnitsToEE()
        ' The airflow constants A1 to A4 are parsed as Double and written with the second argument
        ' False, matching how ReadFromEE reads them.
        eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False) = If(Not String.IsNullOrEmpty(A1), Double.Parse(A1, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False) = If(Not String.IsNullOrEmpty(A2), Double.Parse(A2, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False) = If(Not String.IsNullOrEmpty(A3), Double.Parse(A3, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        eecast.DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False) = If(Not String.IsNullOrEmpty(A4), Double.Parse(A4, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        ' The high-limit speed and rate are Int16 values. AuxOutBlink, on the next lines, is
        ' parsed as Double.
        eecast.MultHiLimitSpeed(False) = If(Not String.IsNullOrEmpty(HiLimitSpeed), Int16.Parse(HiLimitSpeed, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        eecast.MultHiLimitRate = If(Not String.IsNullOrEmpty(HiLimitRate), Int16.Parse(HiLimitRate, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        eecast.MultAuxOutBlink(False) = If(Not String.IsNullOrEmpty(AuxOutBlink), Double.Parse(AuxOutBlink, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
        ' The PWM turn-on and turn-off points come from the VSpdOn and VSpdOff strings. Empty text
        ' writes 0.
        eecast.PWMTurnOnPoint = If(Not String.IsNullOrEmpty(VSpdOn), Int16.Parse(VSpdOn, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
		eecast.PWMTurnOffPoint = If(Not String.IsNullOrEmpty(VSpdOff), Int16.Parse(VSpdOff, System.Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS), 0)
    End Sub

#End Region

End Class
