' Keeps the settings of one CR142 ICE motor program as strings and moves them between three forms:
' a UserMemoryCR142ICE memory image, a motorProgram XML element, and string properties for an
' editor. Each String property declared here reads and writes one key of the base class's m_fields
' table, which InitFields fills with empty strings. ReadFromEE turns chip values into enum names
' or en-US number text. WriteToEE parses those strings back through the private mapping helpers
' and leaves most chip settings unchanged when a field is empty. GetXML writes the fields, encoded
' from schema 7 on, and LoadProgramNode reads them back after first applying defaults for older
' schema versions.
Imports System.ComponentModel
Imports System.Xml

''' <summary>
''' Derives from SyvaRa.ECM_Model, whose m_fields table, m_EE memory image and override lists hold
''' the state; this class declares no fields of its own, only keys, properties and the conversions
''' between them and the chip.
''' </summary>
Public Class ECM_Model_CR142_ICE
    Inherits SyvaRa.ECM_Model


#Region "Constructor"
    ''' <summary>
    ''' Creates a new instance filling in the EE with whatever is in the provided MapPath.
    ''' </summary>
    ''' <param name="MapPath"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MapPath As String)
        ' Chains to the EE constructor with a memory image built from MapPath, so the flag check,
        ' the m_EE assignment and a first InitFields all run before the rest of this body.
        Me.New(New UserMemoryCR142ICE(MapPath))
        ' The chained constructor has already tried LoadMPTsAndGroups with an empty path; this
        ' call with MapPath runs only if both flags are still unset afterwards.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
        ' Runs InitFields a second time; because InitFields clears m_fields first, this leaves the
        ' same 48 empty keys instead of adding them twice.
        InitFields()
    End Sub

    Public Sub New(ByVal EE As UserMemoryCR142ICE)
        ' Loads the MPT and group data only when neither m_mptsLoaded nor m_groupsLoaded is set;
        ' this overload has no map path of its own, so it passes an empty string.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        ' Because the parameter is typed UserMemoryCR142ICE, the later DirectCasts of m_EE to that
        ' type hold for objects built by these constructors.
        m_EE = EE
        InitFields()
    End Sub

    ''' <summary>
    ''' Resets m_fields to exactly 48 keys, each mapped to an empty string: six general settings,
    ''' four per tap for taps 0 to 8, three vspd keys, and three for PWM range and rescue mode. The
    ''' properties index m_fields by these lowercase keys, so a key renamed here must be renamed in
    ''' its property as well.
    ''' </summary>
    Private Sub InitFields()
        MyBase.m_fields.Clear()
        MyBase.m_fields.Add("operatingmode", String.Empty)
        MyBase.m_fields.Add("braking", String.Empty)
        MyBase.m_fields.Add("speedrange", String.Empty)
        MyBase.m_fields.Add("input", String.Empty)
        MyBase.m_fields.Add("inputvoltage", String.Empty)
        MyBase.m_fields.Add("output", String.Empty)
        MyBase.m_fields.Add("t0onslew", String.Empty)
        MyBase.m_fields.Add("t0offslew", String.Empty)
        MyBase.m_fields.Add("t0demand", String.Empty)
        MyBase.m_fields.Add("t0rotdir", String.Empty)
        MyBase.m_fields.Add("t1onslew", String.Empty)
        MyBase.m_fields.Add("t1offslew", String.Empty)
        MyBase.m_fields.Add("t1demand", String.Empty)
        MyBase.m_fields.Add("t1rotdir", String.Empty)
        MyBase.m_fields.Add("t2onslew", String.Empty)
        MyBase.m_fields.Add("t2offslew", String.Empty)
        MyBase.m_fields.Add("t2demand", String.Empty)
        MyBase.m_fields.Add("t2rotdir", String.Empty)
        MyBase.m_fields.Add("t3onslew", String.Empty)
        MyBase.m_fields.Add("t3offslew", String.Empty)
        MyBase.m_fields.Add("t3demand", String.Empty)
        MyBase.m_fields.Add("t3rotdir", String.Empty)
        MyBase.m_fields.Add("t4onslew", String.Empty)
        MyBase.m_fields.Add("t4offslew", String.Empty)
        MyBase.m_fields.Add("t4demand", String.Empty)
        MyBase.m_fields.Add("t4rotdir", String.Empty)
        MyBase.m_fields.Add("t5onslew", String.Empty)
        MyBase.m_fields.Add("t5offslew", String.Empty)
        MyBase.m_fields.Add("t5demand", String.Empty)
        MyBase.m_fields.Add("t5rotdir", String.Empty)
        MyBase.m_fields.Add("t6onslew", String.Empty)
        MyBase.m_fields.Add("t6offslew", String.Empty)
        MyBase.m_fields.Add("t6demand", String.Empty)
        MyBase.m_fields.Add("t6rotdir", String.Empty)
        MyBase.m_fields.Add("t7onslew", String.Empty)
        MyBase.m_fields.Add("t7offslew", String.Empty)
        MyBase.m_fields.Add("t7demand", String.Empty)
        MyBase.m_fields.Add("t7rotdir", String.Empty)
        MyBase.m_fields.Add("t8onslew", String.Empty)
        MyBase.m_fields.Add("t8offslew", String.Empty)
        MyBase.m_fields.Add("t8demand", String.Empty)
        MyBase.m_fields.Add("t8rotdir", String.Empty)
        MyBase.m_fields.Add("vspdmindemand", String.Empty)
        MyBase.m_fields.Add("vspdmaxdemand", String.Empty)
        MyBase.m_fields.Add("vspdrotdir", String.Empty)
        MyBase.m_fields.Add("pwmsignalrange", String.Empty)
        MyBase.m_fields.Add("rescuemode", String.Empty)
        MyBase.m_fields.Add("rescuemodespeed", String.Empty)
    End Sub

    ''' <summary>
    ''' Like each String property declared here, this stores raw text in one m_fields entry with no
    ''' checking; only WriteToEE interprets it, and ReadFromEE fills it with a Speed_Range member
    ''' name.
    ''' </summary>
    Public Property SpeedRange As String
        Get
            Return MyBase.m_fields.Item("speedrange")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("speedrange") = value
        End Set
    End Property

    ''' <summary>
    ''' WriteToEE accepts only the exact, case-sensitive values AC and DC here; ReadFromEE stores
    ''' the Ctl_Voltage member name of the chip's control power source.
    ''' </summary>
    Public Property Input As String
        Get
            Return MyBase.m_fields.Item("input")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("input") = value
        End Set
    End Property

    ''' <summary>
    ''' LoadProgramNode sets this to an empty string for files below schema 8, and WriteToEE then
    ''' leaves the expected input voltage in the image unchanged.
    ''' </summary>
    Public Property InputVoltage As String
        Get
            Return MyBase.m_fields.Item("inputvoltage")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("inputvoltage") = value
        End Set
    End Property

    ''' <summary>
    ''' WriteToEE recognises only Output_OFF and Output_ON, matched case-sensitively; any other text
    ''' leaves the chip's output state as it was.
    ''' </summary>
    Public Property Output As String
        Get
            Return MyBase.m_fields.Item("output")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("output") = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the text of a Boolean. ReadFromEE writes it with ToString, and WriteToEE converts it
    ''' back through ECM_Model.ParseBoolean, so unlike most fields it is always written to the chip.
    ''' </summary>
    Public Property BrakingOption As String
        Get
            Return MyBase.m_fields.Item("braking")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("braking") = value
        End Set
    End Property

    ''' <summary>
    ''' Tap slew fields hold the Slew_Rate names S0 to S15. WriteToEE skips a tap whose slew is
    ''' empty and throws InvalidEnumArgumentException through SlewRate for any other unlisted text.
    ''' </summary>
    Public Property t0OnSlew As String
        Get
            Return MyBase.m_fields.Item("t0onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t0onslew") = value
        End Set
    End Property

    Public Property t0OffSlew As String
        Get
            Return MyBase.m_fields.Item("t0offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t0offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' Demand fields hold en-US integer text that WriteToEE converts with Convert.ToInt16, so a
    ''' value outside -32768 to 32767, or a non-number, throws there.
    ''' </summary>
    Public Property t0Demand As String
        Get
            Return MyBase.m_fields.Item("t0demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t0demand") = value
        End Set
    End Property

    ''' <summary>
    ''' Rotation fields hold CW or CCW; for files below schema 8, LoadProgramNode defaults taps 5 to
    ''' 8 to CCW.
    ''' </summary>
    Public Property t0RotDir As String
        Get
            Return MyBase.m_fields.Item("t0rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t0rotdir") = value
        End Set
    End Property

    Public Property t1OnSlew As String
        Get
            Return MyBase.m_fields.Item("t1onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t1onslew") = value
        End Set
    End Property

    Public Property t1OffSlew As String
        Get
            Return MyBase.m_fields.Item("t1offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t1offslew") = value
        End Set
    End Property

    Public Property t1Demand As String
        Get
            Return MyBase.m_fields.Item("t1demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t1demand") = value
        End Set
    End Property

    Public Property t2OnSlew As String
        Get
            Return MyBase.m_fields.Item("t2onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t2onslew") = value
        End Set
    End Property

    Public Property t2OffSlew As String
        Get
            Return MyBase.m_fields.Item("t2offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t2offslew") = value
        End Set
    End Property

    Public Property t2Demand As String
        Get
            Return MyBase.m_fields.Item("t2demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t2demand") = value
        End Set
    End Property

    Public Property t2RotDir As String
        Get
            Return MyBase.m_fields.Item("t2rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t2rotdir") = value
        End Set
    End Property

    Public Property t3OnSlew As String
        Get
            Return MyBase.m_fields.Item("t3onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t3onslew") = value
        End Set
    End Property
    Public Property t3OffSlew As String
        Get
            Return MyBase.m_fields.Item("t3offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t3offslew") = value
        End Set
    End Property

    Public Property t3Demand As String
        Get
            Return MyBase.m_fields.Item("t3demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t3demand") = value
        End Set
    End Property

    Public Property t3RotDir As String
        Get
            Return MyBase.m_fields.Item("t3rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t3rotdir") = value
        End Set
    End Property

    Public Property t4OnSlew As String
        Get
            Return MyBase.m_fields.Item("t4onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t4onslew") = value
        End Set
    End Property

    Public Property t4OffSlew As String
        Get
            Return MyBase.m_fields.Item("t4offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t4offslew") = value
        End Set
    End Property

    Public Property t4Demand As String
        Get
            Return MyBase.m_fields.Item("t4demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t4demand") = value
        End Set
    End Property

    Public Property t4RotDir As String
        Get
            Return MyBase.m_fields.Item("t4rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t4rotdir") = value
        End Set
    End Property

    Public Property t5OnSlew As String
        Get
            Return MyBase.m_fields.Item("t5onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t5onslew") = value
        End Set
    End Property

    Public Property t5OffSlew As String
        Get
            Return MyBase.m_fields.Item("t5offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t5offslew") = value
        End Set
    End Property

    Public Property t5Demand As String
        Get
            Return MyBase.m_fields.Item("t5demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t5demand") = value
        End Set
    End Property

    Public Property t5RotDir As String
        Get
            Return MyBase.m_fields.Item("t5rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t5rotdir") = value
        End Set
    End Property

    Public Property t6OnSlew As String
        Get
            Return MyBase.m_fields.Item("t6onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t6onslew") = value
        End Set
    End Property

    Public Property t6OffSlew As String
        Get
            Return MyBase.m_fields.Item("t6offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t6offslew") = value
        End Set
    End Property

    Public Property t6Demand As String
        Get
            Return MyBase.m_fields.Item("t6demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t6demand") = value
        End Set
    End Property

    Public Property t6RotDir As String
        Get
            Return MyBase.m_fields.Item("t6rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t6rotdir") = value
        End Set
    End Property

    Public Property t7OnSlew As String
        Get
            Return MyBase.m_fields.Item("t7onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t7onslew") = value
        End Set
    End Property

    Public Property t7OffSlew As String
        Get
            Return MyBase.m_fields.Item("t7offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t7offslew") = value
        End Set
    End Property

    Public Property t7Demand As String
        Get
            Return MyBase.m_fields.Item("t7demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t7demand") = value
        End Set
    End Property

    Public Property t7RotDir As String
        Get
            Return MyBase.m_fields.Item("t7rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t7rotdir") = value
        End Set
    End Property

    Public Property t8OnSlew As String
        Get
            Return MyBase.m_fields.Item("t8onslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t8onslew") = value
        End Set
    End Property

    Public Property t8OffSlew As String
        Get
            Return MyBase.m_fields.Item("t8offslew")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t8offslew") = value
        End Set
    End Property

    Public Property t8Demand As String
        Get
            Return MyBase.m_fields.Item("t8demand")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t8demand") = value
        End Set
    End Property

    Public Property t8RotDir As String
        Get
            Return MyBase.m_fields.Item("t8rotdir")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("t8rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Low for files below schema 8; WriteToEE matches it case-insensitively against
    ''' low and high.
    ''' </summary>
    Public Property PWMSignalRange As String
        Get
            Return MyBase.m_fields.Item("pwmsignalrange")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("pwmsignalrange") = value
        End Set
    End Property

    ''' <summary>
    ''' Holds Boolean text, True or False; files below schema 8 get False.
    ''' </summary>
    Public Property RescueMode As String
        Get
            Return MyBase.m_fields.Item("rescuemode")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("rescuemode") = value
        End Set
    End Property

    ''' <summary>
    ''' Holds en-US short integer text, 500 for files below schema 8; WriteToEE parses it with
    ''' NumberStyles.Any.
    ''' </summary>
    Public Property RescueModeSpeed As String
        Get
            Return MyBase.m_fields.Item("rescuemodespeed")
        End Get
        Set(ByVal value As String)
            MyBase.m_fields.Item("rescuemodespeed") = value
        End Set
    End Property

#End Region

#Region "Private Helper Method"

    ''' <summary>
    ''' Maps the exact, case-sensitive names S0 to S15 to the Slew_Rate member of the same name, the
    ''' reverse of the Enum.GetName call in ReadFromEE. Lower-case s3 or an empty string throws
    ''' InvalidEnumArgumentException, so WriteToEE calls this only for non-empty text.
    ''' </summary>
    Private Function SlewRate(ByVal strSlew As String) As SyvaRa.UserMemory.Slew_Rate
        Select Case strSlew
            Case "S0"
                Return UserMemory.Slew_Rate.S0
            Case "S1"
                Return UserMemory.Slew_Rate.S1
            Case "S2"
                Return UserMemory.Slew_Rate.S2
            Case "S3"
                Return UserMemory.Slew_Rate.S3
            Case "S4"
                Return UserMemory.Slew_Rate.S4
            Case "S5"
                Return UserMemory.Slew_Rate.S5
            Case "S6"
                Return UserMemory.Slew_Rate.S6
            Case "S7"
                Return UserMemory.Slew_Rate.S7
            Case "S8"
                Return UserMemory.Slew_Rate.S8
            Case "S9"
                Return UserMemory.Slew_Rate.S9
            Case "S10"
                Return UserMemory.Slew_Rate.S10
            Case "S11"
                Return UserMemory.Slew_Rate.S11
            Case "S12"
                Return UserMemory.Slew_Rate.S12
            Case "S13"
                Return UserMemory.Slew_Rate.S13
            Case "S14"
                Return UserMemory.Slew_Rate.S14
            Case "S15"
                Return UserMemory.Slew_Rate.S15
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Accepts only CW and CCW, case-sensitively, and throws InvalidEnumArgumentException
    ''' otherwise; WriteToEE calls it only for non-empty rotation fields.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As SyvaRa.UserMemory.Rotation_Direction
        Select Case strRot
            Case "CW"
                Return UserMemory.Rotation_Direction.CW
            Case "CCW"
                Return UserMemory.Rotation_Direction.CCW
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Upper-cases the stored horsepower name before matching, so OneThird and ONETHIRD both give
    ''' 3. Each SPECIAL variant is its plain code plus 16; for example, ONEHALF is 4 and
    ''' ONEHALFSPECIAL is 20. Any other name throws InvalidEnumArgumentException, and WriteToEE
    ''' skips the call when the field is empty.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Int16
        Select Case strHP.ToUpper
            Case "ONEFIFTH"
                Return Convert.ToInt16(1)
            Case "ONEFIFTHSPECIAL"
                Return Convert.ToInt16(17)
            Case "ONETHIRD"
                Return Convert.ToInt16(3)
            Case "ONETHIRDSPECIAL"
                Return Convert.ToInt16(19)
            Case "ONEHALF"
                Return Convert.ToInt16(4)
            Case "ONEHALFSPECIAL"
                Return Convert.ToInt16(20)
            Case "THREEQUARTER"
                Return Convert.ToInt16(5)
            Case "THREEQUARTERSPECIAL"
                Return Convert.ToInt16(21)
            Case "ONE"
                Return Convert.ToInt16(6)
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Matches case-sensitively. Every unlisted value, including an empty string, lower-case tstat
    ''' or Nothing, falls to 1, the same code as TSTAT, so WriteToEE never fails on the operating
    ''' mode.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Int16
        Select Case strOpMode
            Case "AUTOSWITCH"
                Return Convert.ToInt16(3)
            Case "TSTAT"
                Return Convert.ToInt16(1) 'TSTAT
            Case "PWM"
                Return Convert.ToInt16(0) 'PWM
            Case "SERIAL"
                Return Convert.ToInt16(2)
            Case Else
                Return Convert.ToInt16(1)
        End Select
    End Function

    ''' <summary>
    ''' Returns 1 only for exactly CFM; SPEED and every other value give 2, so an unset mode is
    ''' treated the same as SPEED.
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Int16
        Select Case strContMode

            Case "SPEED"
                Return Convert.ToInt16(2)
            Case "CFM"
                Return Convert.ToInt16(1)
            Case Else
                Return Convert.ToInt16(2)
        End Select
    End Function

    ''' <summary>
    ''' Appends one element to strXML in place, which is why the string is passed ByRef:
    ''' IndentSpaces spaces, the open tag, the escaped value, the close tag and a CRLF. With pName
    ''' notes, value a&lt;b and indent 2, it appends two spaces and then
    ''' &lt;notes&gt;a&amp;lt;b&lt;/notes&gt;. A zero or negative indent adds no spaces.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Int16 = 0)
        For i As Int16 = 0 To IndentSpaces - 1
            strXML &= " "
        Next i
        ' Only the value goes through SecurityElement.Escape; pName is inserted unescaped, so
        ' callers must pass valid element names. A Nothing value yields an empty element.
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbCrLf
    End Sub


#End Region

    ''' <summary>
    ''' Reports 0 as this model's memory map type to the base class and its callers.
    ''' </summary>
    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Serialises the program as one motorProgram element string in a fixed child order, which
    ''' LoadProgramNode reads back by lowercase element name. For SchemaVer below 7, field values
    ''' are written as plain text; from 7 on they pass through UserMemory.Encode, matching the
    ''' preV7FilesWereEncoded flag that LoadProgramNode sets for schema 7 and above.
    ''' MotorProgramName decides whether the editor stamp is refreshed.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Int16, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Int16 = 0) As String
        Dim strXML As String = String.Empty
        Dim i As Int16
        Dim tmpOverride As Override
        Dim strEditedBy As String = String.Empty
        Dim Spacer As String = String.Empty
        ' Spacer is the indent of the motorProgram, overrides and override lines; ordinary child
        ' elements sit two spaces deeper through IndentSpaces + 2.
        For j As Int16 = 0 To IndentSpaces - 1
            Spacer &= " "
        Next j
        ' The name attribute is escaped with SecurityElement.Escape, which also escapes double
        ' quotes, so a quote in the model name cannot close the attribute early.
        strXML = Spacer & "<motorProgram id=""" & ID.ToString & """ name=""" & System.Security.SecurityElement.Escape(MdlName) & """>" & vbCrLf

        ' Writes one publicationStatus element for each of the five listed PubState values; any
        ' other value writes no element, and LoadProgramNode then leaves PublicationStatus at
        ' whatever it already held.
        Select Case PublicationStatus
            Case ECM_Model.PubState.Undefined
                XMLLine(strXML, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case ECM_Model.PubState.Deleted
                XMLLine(strXML, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case ECM_Model.PubState.Published
                XMLLine(strXML, "publicationStatus", "Published", IndentSpaces + 2)
            Case ECM_Model.PubState.Current
                XMLLine(strXML, "publicationStatus", "Current", IndentSpaces + 2)
            Case ECM_Model.PubState.Archived
                XMLLine(strXML, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select

        ' The editor name falls back to Unknown both when Environment.UserName throws and when it
        ' returns an empty string, because the Finally check sees the empty value assigned just
        ' before the call.
        Try                                                         'if possible, change the editor name here
            strEditedBy = ""
            strEditedBy = Environment.UserName
        Catch ex As Exception

        Finally
            If strEditedBy = "" Then strEditedBy = "Unknown"
        End Try

        ' Only when MotorProgramName is non-empty and equals MdlName are the current user and time
        ' stamped; every other call keeps the stored Editor and LastEdited, so an empty
        ' MotorProgramName never refreshes the stamp.
        If MotorProgramName <> "" And MdlName = MotorProgramName Then
            XMLLine(strXML, "editedBy", strEditedBy, IndentSpaces + 2)
            XMLLine(strXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(strXML, "editedBy", Editor, IndentSpaces + 2)
            ' A LastEdited that compares equal to Nothing, as an empty string does in VB, is
            ' replaced with the current time in the invariant culture, so lastEdited is never
            ' written empty.
            If LastEdited <> Nothing Then
                XMLLine(strXML, "lastEdited", LastEdited, IndentSpaces + 2)
            Else
                XMLLine(strXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
            End If
        End If

        XMLLine(strXML, "notes", Notes, IndentSpaces + 2)
        XMLLine(strXML, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(strXML, "rpnbr", RPartNumber, IndentSpaces + 2)
        XMLLine(strXML, "checksum", "0", IndentSpaces + 2)    'never export the checksum as it is no longer in the program EEPROM space
        ' Horsepower is written raw in every schema, and LoadProgramNode reads it back without
        ' DecodeText.
        XMLLine(strXML, "horsepower", HorsePower, IndentSpaces + 2)
        ' operatingMode follows the same schema split as the field block below: raw text before
        ' schema 7, UserMemory.Encode from 7 on.
        If SchemaVer < 7 Then
            XMLLine(strXML, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            XMLLine(strXML, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If
        ' The GUID and expected program voltage come straight from the memory image and are never
        ' encoded; LoadProgramNode writes them straight back into it.
        XMLLine(strXML, "guid", EE.GUID_ee.ToString, IndentSpaces + 2)
        XMLLine(strXML, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)


        ' Plain branch for schemas below 7: each value is written as stored and only escaped by
        ' XMLLine. It lists the same elements in the same order as the encoded branch, so the two
        ' must be changed together.
        If SchemaVer < 7 Then
            XMLLine(strXML, "braking", BrakingOption, IndentSpaces + 2)
            XMLLine(strXML, "speedRange", SpeedRange, IndentSpaces + 2)
            XMLLine(strXML, "input", Input, IndentSpaces + 2)
            XMLLine(strXML, "inputVoltage", InputVoltage, IndentSpaces + 2)
            XMLLine(strXML, "output", Output, IndentSpaces + 2)
            XMLLine(strXML, "t0OnSlew", t0OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t0OffSlew", t0OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t0Demand", t0Demand, IndentSpaces + 2)
            XMLLine(strXML, "t0RotDir", t0RotDir, IndentSpaces + 2)

            XMLLine(strXML, "t1OnSlew", t1OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t1OffSlew", t1OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t1Demand", t1Demand, IndentSpaces + 2)
            XMLLine(strXML, "t1RotDir", t1RotDir, IndentSpaces + 2)

            XMLLine(strXML, "t2OnSlew", t2OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t2OffSlew", t2OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t2Demand", t2Demand, IndentSpaces + 2)
            XMLLine(strXML, "t2RotDir", t2RotDir, IndentSpaces + 2)

            XMLLine(strXML, "t3OnSlew", t3OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t3OffSlew", t3OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t3Demand", t3Demand, IndentSpaces + 2)
            XMLLine(strXML, "t3RotDir", t3RotDir, IndentSpaces + 2)

            XMLLine(strXML, "t4OnSlew", t4OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t4OffSlew", t4OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t4Demand", t4Demand, IndentSpaces + 2)
            XMLLine(strXML, "t4RotDir", t4RotDir, IndentSpaces + 2)

            XMLLine(strXML, "t5OnSlew", t5OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t5OffSlew", t5OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t5Demand", t5Demand, IndentSpaces + 2)
            XMLLine(strXML, "t5RotDir", t5RotDir, IndentSpaces + 2)
            XMLLine(strXML, "t6OnSlew", t6OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t6OffSlew", t6OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t6Demand", t6Demand, IndentSpaces + 2)
            XMLLine(strXML, "t6RotDir", t6RotDir, IndentSpaces + 2)
            XMLLine(strXML, "t7OnSlew", t7OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t7OffSlew", t7OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t7Demand", t7Demand, IndentSpaces + 2)
            XMLLine(strXML, "t7RotDir", t7RotDir, IndentSpaces + 2)
            XMLLine(strXML, "t8OnSlew", t8OnSlew, IndentSpaces + 2)
            XMLLine(strXML, "t8OffSlew", t8OffSlew, IndentSpaces + 2)
            XMLLine(strXML, "t8Demand", t8Demand, IndentSpaces + 2)
            XMLLine(strXML, "t8RotDir", t8RotDir, IndentSpaces + 2)
            XMLLine(strXML, "VSpdMinDemand", VSpdMinDemand, IndentSpaces + 2)
            XMLLine(strXML, "VSpdMaxDemand", VSpdMaxDemand, IndentSpaces + 2)
            XMLLine(strXML, "VSpdRotDir", VSpdRotDir, IndentSpaces + 2)
            XMLLine(strXML, "PWMSignalRange", PWMSignalRange, IndentSpaces + 2)

            XMLLine(strXML, "RescueMode", RescueMode, IndentSpaces + 2)
            XMLLine(strXML, "RescueModeSpeed", RescueModeSpeed, IndentSpaces + 2)


        Else

            ' Encoded branch for schema 7 and above. Every field value passes through
            ' UserMemory.Encode before XMLLine escapes it, and LoadProgramNode reverses this with
            ' DecodeText when its flag is set.
            XMLLine(strXML, "braking", UserMemory.Encode(BrakingOption), IndentSpaces + 2)
            XMLLine(strXML, "speedRange", UserMemory.Encode(SpeedRange), IndentSpaces + 2)
            XMLLine(strXML, "input", UserMemory.Encode(Input), IndentSpaces + 2)
            XMLLine(strXML, "inputVoltage", UserMemory.Encode(InputVoltage), IndentSpaces + 2)
            XMLLine(strXML, "output", UserMemory.Encode(Output), IndentSpaces + 2)
            XMLLine(strXML, "t0OnSlew", UserMemory.Encode(t0OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t0OffSlew", UserMemory.Encode(t0OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t0Demand", UserMemory.Encode(t0Demand), IndentSpaces + 2)
            XMLLine(strXML, "t0RotDir", UserMemory.Encode(t0RotDir), IndentSpaces + 2)

            XMLLine(strXML, "t1OnSlew", UserMemory.Encode(t1OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t1OffSlew", UserMemory.Encode(t1OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t1Demand", UserMemory.Encode(t1Demand), IndentSpaces + 2)
            XMLLine(strXML, "t1RotDir", UserMemory.Encode(t1RotDir), IndentSpaces + 2)

            XMLLine(strXML, "t2OnSlew", UserMemory.Encode(t2OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t2OffSlew", UserMemory.Encode(t2OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t2Demand", UserMemory.Encode(t2Demand), IndentSpaces + 2)
            XMLLine(strXML, "t2RotDir", UserMemory.Encode(t2RotDir), IndentSpaces + 2)

            XMLLine(strXML, "t3OnSlew", UserMemory.Encode(t3OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t3OffSlew", UserMemory.Encode(t3OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t3Demand", UserMemory.Encode(t3Demand), IndentSpaces + 2)
            XMLLine(strXML, "t3RotDir", UserMemory.Encode(t3RotDir), IndentSpaces + 2)

            XMLLine(strXML, "t4OnSlew", UserMemory.Encode(t4OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t4OffSlew", UserMemory.Encode(t4OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t4Demand", UserMemory.Encode(t4Demand), IndentSpaces + 2)
            XMLLine(strXML, "t4RotDir", UserMemory.Encode(t4RotDir), IndentSpaces + 2)

            XMLLine(strXML, "t5OnSlew", UserMemory.Encode(t5OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t5OffSlew", UserMemory.Encode(t5OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t5Demand", UserMemory.Encode(t5Demand), IndentSpaces + 2)
            XMLLine(strXML, "t5RotDir", UserMemory.Encode(t5RotDir), IndentSpaces + 2)
            XMLLine(strXML, "t6OnSlew", UserMemory.Encode(t6OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t6OffSlew", UserMemory.Encode(t6OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t6Demand", UserMemory.Encode(t6Demand), IndentSpaces + 2)
            XMLLine(strXML, "t6RotDir", UserMemory.Encode(t6RotDir), IndentSpaces + 2)
            XMLLine(strXML, "t7OnSlew", UserMemory.Encode(t7OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t7OffSlew", UserMemory.Encode(t7OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t7Demand", UserMemory.Encode(t7Demand), IndentSpaces + 2)
            XMLLine(strXML, "t7RotDir", UserMemory.Encode(t7RotDir), IndentSpaces + 2)
            XMLLine(strXML, "t8OnSlew", UserMemory.Encode(t8OnSlew), IndentSpaces + 2)
            XMLLine(strXML, "t8OffSlew", UserMemory.Encode(t8OffSlew), IndentSpaces + 2)
            XMLLine(strXML, "t8Demand", UserMemory.Encode(t8Demand), IndentSpaces + 2)
            XMLLine(strXML, "t8RotDir", UserMemory.Encode(t8RotDir), IndentSpaces + 2)
            XMLLine(strXML, "VSpdMinDemand", UserMemory.Encode(VSpdMinDemand), IndentSpaces + 2)
            XMLLine(strXML, "VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand), IndentSpaces + 2)
            XMLLine(strXML, "VSpdRotDir", UserMemory.Encode(VSpdRotDir), IndentSpaces + 2)
            XMLLine(strXML, "PWMSignalRange", UserMemory.Encode(PWMSignalRange), IndentSpaces + 2)

            XMLLine(strXML, "RescueMode", UserMemory.Encode(RescueMode), IndentSpaces + 2)
            XMLLine(strXML, "RescueModeSpeed", UserMemory.Encode(RescueModeSpeed), IndentSpaces + 2)
        End If
        ' Both label designs are written from EncodedReportDefinition whatever SchemaVer is;
        ' LoadProgramNode puts labelDesign back into EncodedReportDefinition unchanged only for
        ' schema 12 and above.
        XMLLine(strXML, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(strXML, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)
        ' The overrides wrapper uses the outer Spacer indent and each override four spaces more;
        ' LoadProgramNode does not depend on this whitespace.
        strXML &= Spacer & "<overrides>" & vbCrLf
        ' The count is converted to Int16 to match the Int16 loop variable, so Convert.ToInt16
        ' throws OverflowException if the list holds more than 32767 overrides.
        For i = 0 To Convert.ToInt16(MyBase.mOverrides.Count) - 1
            strXML &= Spacer & "    <override>" & vbCrLf
            tmpOverride = DirectCast(MyBase.mOverrides(i), Override)
            ' Override names and values follow the same schema 7 encoding split as the fields.
            If SchemaVer < 7 Then
                XMLLine(strXML, "attribName", tmpOverride.AttribName, IndentSpaces + 4)
                XMLLine(strXML, "attribValue", tmpOverride.AttribValue, IndentSpaces + 4)
            Else
                XMLLine(strXML, "attribName", UserMemory.Encode(tmpOverride.AttribName), IndentSpaces + 4)
                XMLLine(strXML, "attribValue", UserMemory.Encode(tmpOverride.AttribValue), IndentSpaces + 4)
            End If
            strXML &= Spacer & "    </override>" & vbCrLf
        Next i
        strXML &= Spacer & "</overrides>" & vbCrLf

        strXML &= Spacer & "</motorProgram>" & vbCrLf
        Return strXML
    End Function

    ''' <summary>
    ''' Fills the model from one motorProgram element in two passes. First it sets defaults for
    ''' every setting that files of an older schemaVersion lack. Then it walks the child elements
    ''' and overwrites whatever each one names, so any element present in the file wins over its
    ''' default. Names are compared lower-cased, so mixed-case names from GetXML, such as t0OnSlew,
    ''' match the lowercase cases here.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As XmlElement, ByVal schemaVersion As Integer)
        Dim preV7FilesWereEncoded As Boolean = False
        ' Each If below applies to every schema older than its threshold, so they stack. A schema
        ' 6 file gets the defaults for 8, 10 and 11 and is read as unencoded, while a schema 9
        ' file gets only the defaults for 10 and 11.
        If schemaVersion < 1 Then
            ' Files before schema 1 have no operating mode, so the enum name TSTAT is stored;
            ' GetOpMode maps it to 1 in WriteToEE.
            Me.OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If
        If schemaVersion < 2 Then
            ' Files before schema 2 carry no guid, so a fresh one is generated for the memory
            ' image.
            EE.GUID_ee = System.Guid.NewGuid
        End If
        If schemaVersion < 3 Then
            'added MP Type but left it out of the editor (hidden) so set only a generic type
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""
        End If
        ' This sets the memory image directly rather than the BrakingOption field, so a later
        ' WriteToEE still writes whatever BrakingOption holds.
        If schemaVersion < 4 Then
            EE.BrakingOption = True    'force braking ON for backwards capability
        End If
        If schemaVersion < 5 Then
            ' With an empty minimum, 255 as the maximum and an empty rotation, WriteToEE later
            ' writes only the maximum and leaves the other two chip values as they are.
            VSpdMinDemand = ""
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If
        ' The flag is True only for schema 7 and above, and it is passed to each DecodeText call
        ' on field values, telling DecodeText whether the text was written encoded.
        If schemaVersion < 7 Then
            preV7FilesWereEncoded = False
        Else
            preV7FilesWereEncoded = True
        End If
        ' Schemas below 8 lack these settings. The empty slew and demand strings for taps 5 to 8
        ' and the empty InputVoltage make WriteToEE leave those chip values unchanged. The
        ' rotations, ranges and rescue settings get concrete values that WriteToEE does write.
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
            RescueMode = "False"
            RescueModeSpeed = "500"
        End If
        ' Before schema 10 there is no distributor label design, so it is cleared.
        If schemaVersion < 10 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If
        ' Before schema 11 the OEM part number is cleared.
        If schemaVersion < 11 Then
            OEMPartNumber = ""
        End If

        ' Unknown names are ignored. Comment and whitespace nodes have names starting with #, so
        ' they never reach the DirectCast to XmlElement in the cases below.
        For Each childNode As XmlNode In element.ChildNodes
            Select Case childNode.Name.ToLower
                Case "publicationstatus"
                    Me.PublicationStatus = GetPublicationStatus(childNode.InnerText)
                ' Editor, date, notes, part numbers, checksum and horsepower are read as raw text
                ' in every schema, matching GetXML, which never encodes them.
                Case "editedby"
                    Me.Editor = DirectCast(childNode, XmlElement).InnerText
                Case "lastedited"
                    Me.LastEdited = DirectCast(childNode, XmlElement).InnerText
                Case "notes"
                    Me.Notes = DirectCast(childNode, XmlElement).InnerText
                Case "oemprtnbr"
                    Me.OEMPartNumber = DirectCast(childNode, XmlElement).InnerText
                Case "rpnbr"
                    Me.RPartNumber = DirectCast(childNode, XmlElement).InnerText
                Case "checksum"
                    Me.Checksum = DirectCast(childNode, XmlElement).InnerText
                Case "horsepower"
                    Me.HorsePower = DirectCast(childNode, XmlElement).InnerText
                Case "operatingmode"
                    ' Among the header elements, only operatingmode goes through DecodeText,
                    ' mirroring the schema 7 split in GetXML.
                    Me.OpMode = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "guid"
                    ' New Guid throws FormatException if the text is not a valid GUID, which ends
                    ' the load with earlier fields already set.
                    EE.GUID_ee = New Guid(DirectCast(childNode, XmlElement).InnerText)

                Case "pgmvolts"
                    ' Written into the memory image, replacing the any default set for schemas
                    ' below 3.
                    EE.ProgramExpectedVoltage(True, "") = DirectCast(childNode, XmlElement).InnerText

                Case "braking"
                    BrakingOption = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "speedrange"
                    SpeedRange = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "input"
                    Input = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "inputvoltage"
                    InputVoltage = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "output"
                    Output = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t0onslew"
                    t0OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t0offslew"
                    t0OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t0demand"
                    t0Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                ' Elements named t<n>torque are accepted as another name for that tap's demand and
                ' set the same field; if a file holds both, whichever comes later wins.
                Case "t0torque"
                    t0Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t0rotdir"
                    t0RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t1onslew"
                    t1OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t1offslew"
                    t1OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t1demand"
                    t1Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t1torque"
                    t1Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t1rotdir"
                    t1RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t2onslew"
                    t2OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t2offslew"
                    t2OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                ' Both t2demad and t2demand set the tap 2 demand.
                Case "t2demad", "t2demand"
                    t2Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t2torque"
                    t2Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t2rotdir"
                    t2RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t3onslew"
                    t3OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t3offslew"
                    t3OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t3demand"
                    t3Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t3torque"
                    t3Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t3rotdir"
                    t3RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t4onslew"
                    t4OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t4offslew"
                    t4OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t4demand"
                    t4Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t4torque"
                    t4Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t4rotdir"
                    t4RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t5onslew"
                    t5OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t5offslew"
                    t5OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t5demand"
                    t5Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t5torque"
                    t5Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t5rotdir"
                    t5RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t6onslew"
                    t6OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t6offslew"
                    t6OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t6demand"
                    t6Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t6torque"
                    t6Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t6rotdir"
                    t6RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t7onslew"
                    t7OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t7offslew"
                    t7OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t7demand"
                    t7Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t7torque"
                    t7Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t7rotdir"
                    t7RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t8onslew"
                    t8OnSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t8offslew"
                    t8OffSlew = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t8demand"
                    t8Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "t8torque"
                    t8Demand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)

                Case "t8rotdir"
                    t8RotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)

                Case "vspdmindemand"
                    VSpdMinDemand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "vspdrotdir"
                    VSpdRotDir = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)

                Case "pwmsignalrange"
                    PWMSignalRange = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)

                Case "rescuemode"
                    RescueMode = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)
                Case "rescuemodespeed"
                    RescueModeSpeed = DecodeText(DirectCast(childNode, XmlElement).InnerText, preV7FilesWereEncoded)

                    '------------------------------------------------------------------------
                    '#CustomSection:iCAT_XMLFields
                    ' This block contains special handling for specific iCAT fields.
                    '-------------------------------------------------+---------------------
                Case "labeldesign"
                    ' Label designs from schemas below 12 are decoded, given barcode padding and
                    ' stored through ReportDefinition. From schema 12 on, the text is stored
                    ' unchanged in EncodedReportDefinition, the property GetXML writes from.
                    If schemaVersion < 12 Then
                        ' Decoded with True whatever the schema, which matches GetXML writing
                        ' labelDesign from EncodedReportDefinition in every schema.
                        Dim reportDef As String = DecodeText(DirectCast(childNode, XmlElement).InnerText, True)
                        If reportDef = "" Then
                            EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim doc As New XmlDocument()
                            ' With XmlResolver set to Nothing, LoadXml resolves no external DTDs
                            ' or entities the definition refers to. LoadXml throws XmlException on
                            ' malformed text, ending the load with earlier fields already set.
                            doc.XmlResolver = Nothing
                            doc.LoadXml(reportDef)
                            ' Only top-level nodes of the definition are checked, so padding is
                            ' added only to direct children of a top-level node named
                            ' drawablepicture, compared case-insensitively.
                            For Each reportNode As XmlNode In doc.ChildNodes

                                Select Case reportNode.Name.ToLower
                                    Case "drawablepicture"
                                        For Each subNode As XmlNode In reportNode
                                            If subNode.Name.ToLower = "drawablebarcode" Then
                                                ' The test reads the whole lower-cased InnerText of
                                                ' the barcode node, so datamatrix or qrcode anywhere
                                                ' in the text beneath it exempts that barcode from
                                                ' padding.
                                                If Not subNode.InnerText.ToLower.Contains("datamatrix") AndAlso Not subNode.InnerText.ToLower.Contains("qrcode") Then
                                                    'Not a 2d barcode, need this padding to avoid cut edge on left sidex
                                                    'add "PaddingLeft" and "PaddingRight"
                                                    Dim paddingLeftNode As XmlNode = doc.CreateElement("PaddingLeft")
                                                    ' VB's implicit conversion turns the Integer 10 into
                                                    ' the string 10 when it is assigned to InnerText.
                                                    paddingLeftNode.InnerText = 10
                                                    subNode.AppendChild(paddingLeftNode)
                                                    Dim paddingRightNode As XmlNode = doc.CreateElement("PaddingRight")
                                                    paddingRightNode.InnerText = 10
                                                    subNode.AppendChild(paddingRightNode)
                                                End If
                                            End If
                                        Next
                                End Select
                            Next
                            ' The padded document is stored as plain XML through ReportDefinition,
                            ' whereas the empty case above and schema 12 files set
                            ' EncodedReportDefinition.
                            EE.Label.ReportDefinition = doc.OuterXml
                        End If
                    Else
                        EE.Label.EncodedReportDefinition = DirectCast(childNode, XmlElement).InnerText
                    End If
                Case "labeldistdesign"
                    ' The distributor label design is stored as read in every schema, with no
                    ' padding pass.
                    EE.LabelDistributor.EncodedReportDefinition = DirectCast(childNode, XmlElement).InnerText
                    '------------------------------------------------------------------------
                    '#End CustomSection
                    '------------------------------------------------------------------------
                Case "overrides"
                    ' Only children named override are used, and within each only attribname and
                    ' attribvalue; a missing one leaves that member of the new Override at its
                    ' default.
                    For Each parameterOverride As XmlNode In childNode.ChildNodes
                        Select Case parameterOverride.Name.ToLower
                            Case "override"
                                Dim newOverride As New SyvaRa.Override
                                For Each concreteParameterOverrideField As XmlNode In parameterOverride.ChildNodes
                                    Select Case concreteParameterOverrideField.Name.ToLower
                                        Case "attribname"
                                            newOverride.AttribName = DecodeText(DirectCast(concreteParameterOverrideField, XmlElement).InnerText, preV7FilesWereEncoded)
                                        Case "attribvalue"
                                            newOverride.AttribValue = DecodeText(DirectCast(concreteParameterOverrideField, XmlElement).InnerText, preV7FilesWereEncoded)
                                    End Select
                                Next
                                ' Each parsed override is appended, and nothing in this method
                                ' clears mOverrides first, so loading into a model that already
                                ' has overrides adds to them.
                                Me.mOverrides.Add(newOverride)
                        End Select
                    Next
            End Select
        Next
    End Sub

#Region "Set/Get from EE"

    ''' <summary>
    ''' Returns the MP Type. "ECM_CR142_ICE" for these models.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property MotorProductType As SyvaRa.UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_CR142_ICE
        End Get
    End Property

    ''' <summary>
    ''' Populates the model fields based on the fields read from EE.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ReadFromEE()
        ' Enum.GetName returns Nothing for a chip value with no named member, so an unexpected
        ' value leaves the field as Nothing rather than failing here.
        Me.OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), EE.OpMode)
        Me.ContMode = [Enum].GetName(GetType(UserMemory.RegulationMode), EE.RegMode)
        Me.HorsePower = [Enum].GetName(GetType(UserMemory.HP), EE.Horsepower)

        ' SpeedRange exists only on UserMemoryCR142ICE, so EE is cast; DirectCast throws
        ' InvalidCastException if EE is some other type.
        Me.SpeedRange = [Enum].GetName(GetType(UserMemory.Speed_Range), DirectCast(EE, UserMemoryCR142ICE).SpeedRange)
        Me.Input = [Enum].GetName(GetType(UserMemory.Ctl_Voltage), EE.ControlPowerSource)
        Me.InputVoltage = [Enum].GetName(GetType(UserMemory.Ctl_Voltage_Level), EE.ProgramExpectedInputVoltage)
        Me.Output = [Enum].GetName(GetType(UserMemory.Output_Mode), EE.OutputState)
        ' Stored as the Boolean's ToString text, True or False, which WriteToEE reads back with
        ' ParseBoolean.
        Me.BrakingOption = EE.BrakingOption.ToString

        ' For any defined Slew_Rate value, the names produced here are S0 to S15, exactly the
        ' strings SlewRate accepts, so reading and writing back round-trips.
        Me.t0OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T0))
        Me.t1OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T1))
        Me.t2OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T2))
        Me.t3OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T3))
        Me.t4OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T4))
        Me.t5OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T5))
        Me.t6OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T6))
        Me.t7OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T7))
        Me.t8OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOn(UserMemory.Tap.T8))

        Me.t0OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T0))
        Me.t1OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T1))
        Me.t2OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T2))
        Me.t3OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T3))
        Me.t4OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T4))
        Me.t5OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T5))
        Me.t6OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T6))
        Me.t7OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T7))
        Me.t8OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), EE.SlewOff(UserMemory.Tap.T8))

        ' Demands are formatted with the en-US number format so that WriteToEE can parse them with
        ' the same format whatever the machine culture.
        Me.t0Demand = EE.Demand(UserMemory.Tap.T0).ToString(ECM_Model.numberFormatEnUS)
        Me.t1Demand = EE.Demand(UserMemory.Tap.T1).ToString(ECM_Model.numberFormatEnUS)
        Me.t2Demand = EE.Demand(UserMemory.Tap.T2).ToString(ECM_Model.numberFormatEnUS)
        Me.t3Demand = EE.Demand(UserMemory.Tap.T3).ToString(ECM_Model.numberFormatEnUS)
        Me.t4Demand = EE.Demand(UserMemory.Tap.T4).ToString(ECM_Model.numberFormatEnUS)
        Me.t5Demand = EE.Demand(UserMemory.Tap.T5).ToString(ECM_Model.numberFormatEnUS)
        Me.t6Demand = EE.Demand(UserMemory.Tap.T6).ToString(ECM_Model.numberFormatEnUS)
        Me.t7Demand = EE.Demand(UserMemory.Tap.T7).ToString(ECM_Model.numberFormatEnUS)
        Me.t8Demand = EE.Demand(UserMemory.Tap.T8).ToString(ECM_Model.numberFormatEnUS)

        ' The vspd minimum and maximum use the same en-US formatting as the tap demands.
        Me.VSpdMinDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(ECM_Model.numberFormatEnUS)
        Me.VSpdMaxDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(ECM_Model.numberFormatEnUS)

        Me.t0RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T0))
        Me.t1RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T1))
        Me.t2RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T2))
        Me.t3RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T3))
        Me.t4RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T4))
        Me.t5RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T5))
        Me.t6RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T6))
        Me.t7RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T7))
        Me.t8RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation(UserMemory.Tap.T8))
        ' The vspd rotation comes from PWMRotation, which WriteToEE sets from VSpdRotDir.
        Me.VSpdRotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.PWMRotation)

        Me.PWMSignalRange = [Enum].GetName(GetType(UserMemory.PWM_Frequency_Range), DirectCast(EE, UserMemoryCR142ICE).PWMFrequencyRange)

        ' Rescue settings are read through m_EE cast to UserMemoryCR142ICE; the speed uses the
        ' en-US format that the NumberStyles.Any parse in WriteToEE accepts.
        Me.RescueMode = DirectCast(m_EE, SyvaRa.UserMemoryCR142ICE).RescueMode.ToString
        Me.RescueModeSpeed = DirectCast(m_EE, SyvaRa.UserMemoryCR142ICE).RescueModeSpeed.ToString(ECM_Model.numberFormatEnUS)

        ' m_Overrides is rebuilt from the chip's ModelOverrides, with one Override for each
        ' dictionary entry.
        m_Overrides.Clear()
        Dim o As IDictionaryEnumerator = EE.ModelOverrides.GetEnumerator
        While o.MoveNext
            Dim tmpItem As New Override
            ' A key that starts with ParameterPrefix keeps only its last Len(key) - Len(prefix)
            ' characters; with a two-character prefix, a seven-character key keeps its final five.
            ' WriteToEE adds the prefix back when the prefixed name exists in the image.
            If o.Key.ToString.StartsWith(SyvaRa.MemoryMap.ParameterPrefix) Then
                tmpItem.AttribName = Microsoft.VisualBasic.Right(o.Key.ToString, Len(o.Key) - Len(SyvaRa.MemoryMap.ParameterPrefix))
            Else
                tmpItem.AttribName = o.Key.ToString
            End If
            tmpItem.AttribValue = o.Value.ToString
            m_Overrides.Add(tmpItem)
        End While
    End Sub

    ''' <summary>
    ''' Writes the current field values to EE.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToEE()
        ' Pushes the fields into the memory image in a fixed order: modes, horsepower, ranges and
        ' input, braking, tap slews, demands and rotations, vspd settings, overrides, then rescue
        ' settings. Most fields are skipped when empty or unrecognised, so the chip keeps its
        ' value. A non-empty value that cannot be mapped throws, which can leave the image partly
        ' written.
        Dim tmpStr As String
        ' GetOpMode never throws; an empty or unknown OpMode writes the TSTAT code 1.
        EE.OpMode = GetOpMode(Me.OpMode)
        ' The numeric mode is cast back to RegulationMode and compared by member name. If the
        ' number had no named member, ToString would give its digits, neither case would match,
        ' and both mode flags would stay untouched.
        tmpStr = CType(GetContMode(Me.ContMode), UserMemory.RegulationMode).ToString
        Select Case tmpStr
            Case SyvaRa.UserMemory.RegulationMode.SPEED.ToString
                EE.Constant_Speed_Mode = True
            Case UserMemory.RegulationMode.CFM.ToString
                ' A CFM request takes effect only when the image allows constant CFM; otherwise it
                ' falls back to constant speed without any error.
                If EE.Constant_CFM_Mode_Allowed = True Then
                    EE.Constant_CFM_Mode = True
                Else
                    EE.Constant_Speed_Mode = True
                End If
        End Select

        ' Horsepower is left unchanged when the field is empty or Nothing, since VB compares
        ' Nothing equal to an empty string; any other unmapped name throws from GetHorsePower.
        tmpStr = HorsePower
        If tmpStr <> "" Then
            EE.Horsepower = GetHorsePower(tmpStr)
        End If

        ' SpeedRange, InputVoltage and PWMSignalRange are lower-cased before matching. Any value
        ' other than low or high, including an empty one or Nothing, leaves the chip setting
        ' unchanged.
        tmpStr = LCase(Me.SpeedRange)
        Select Case tmpStr
            Case "low"
                DirectCast(EE, UserMemoryCR142ICE).SpeedRange = UserMemory.Speed_Range.Low
            Case "high"
                DirectCast(EE, UserMemoryCR142ICE).SpeedRange = UserMemory.Speed_Range.High
        End Select

        tmpStr = Me.Input
        ' Matched case-sensitively, unlike SpeedRange and InputVoltage, so ac or an empty value
        ' leaves the control power source unchanged.
        Select Case tmpStr
            Case "AC"
                EE.ControlPowerSource = UserMemory.Ctl_Voltage.AC
            Case "DC"
                EE.ControlPowerSource = UserMemory.Ctl_Voltage.DC
        End Select

        tmpStr = LCase(Me.InputVoltage)
        Select Case tmpStr
            Case "low"
                EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.Low
            Case "high"
                EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.High
        End Select

        tmpStr = Me.Output
        ' Matched case-sensitively against the Output_Mode member names that ReadFromEE produces;
        ' any other text leaves the output state alone.
        Select Case tmpStr
            Case "Output_OFF"
                EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "Output_ON"
                EE.OutputState = UserMemory.Output_Mode.Output_ON
        End Select

        'only the VSPD models can really set to false
        m_EE.BrakingOption = ECM_Model.ParseBoolean(Me.BrakingOption)

        tmpStr = Me.t0OnSlew
        ' Each tap slew is written only when non-empty; non-empty text outside S0 to S15 throws
        ' from SlewRate and stops the write with earlier taps already set.
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T0) = Me.SlewRate(tmpStr)
        tmpStr = Me.t1OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T1) = Me.SlewRate(tmpStr)
        tmpStr = Me.t2OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T2) = Me.SlewRate(tmpStr)
        tmpStr = Me.t3OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T3) = Me.SlewRate(tmpStr)
        tmpStr = Me.t4OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T4) = Me.SlewRate(tmpStr)
        tmpStr = Me.t5OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T5) = Me.SlewRate(tmpStr)
        tmpStr = Me.t6OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T6) = Me.SlewRate(tmpStr)
        tmpStr = Me.t7OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T7) = Me.SlewRate(tmpStr)
        tmpStr = Me.t8OnSlew
        If tmpStr <> "" Then EE.SlewOn(UserMemory.Tap.T8) = Me.SlewRate(tmpStr)

        tmpStr = Me.t0OffSlew
        ' Off slews follow the same skip and throw rules as on slews.
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T0) = Me.SlewRate(tmpStr)
        tmpStr = Me.t1OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T1) = Me.SlewRate(tmpStr)
        tmpStr = Me.t2OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T2) = Me.SlewRate(tmpStr)
        tmpStr = Me.t3OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T3) = Me.SlewRate(tmpStr)
        tmpStr = Me.t4OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T4) = Me.SlewRate(tmpStr)
        tmpStr = Me.t5OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T5) = Me.SlewRate(tmpStr)
        tmpStr = Me.t6OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T6) = Me.SlewRate(tmpStr)
        tmpStr = Me.t7OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T7) = Me.SlewRate(tmpStr)
        tmpStr = Me.t8OffSlew
        If tmpStr <> "" Then EE.SlewOff(UserMemory.Tap.T8) = Me.SlewRate(tmpStr)

        tmpStr = Me.t0Demand
        ' Demands are parsed as en-US Int16, so 300 writes 300, while 40000 or a non-number throws
        ' from Convert.ToInt16; an empty field leaves the tap's demand unchanged.
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T0) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t1Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t2Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T2) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t3Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T3) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t4Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T4) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t5Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T5) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t6Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T6) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t7Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T7) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.t8Demand
        If tmpStr <> "" Then EE.Demand(UserMemory.Tap.T8) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)

        tmpStr = Me.VSpdMinDemand
        ' The vspd minimum and maximum follow the tap demand rules, so the empty minimum defaulted
        ' for schemas below 5 leaves the chip minimum unchanged.
        If tmpStr <> "" Then EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)
        tmpStr = Me.VSpdMaxDemand
        If tmpStr <> "" Then EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = Convert.ToInt16(tmpStr, ECM_Model.numberFormatEnUS)

        tmpStr = Me.t0RotDir
        ' Rotations are written only when non-empty, and anything other than CW or CCW throws from
        ' RotDir.
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T0) = Me.RotDir(tmpStr)
        tmpStr = Me.t1RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T1) = Me.RotDir(tmpStr)
        tmpStr = Me.t2RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T2) = Me.RotDir(tmpStr)
        tmpStr = Me.t3RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T3) = Me.RotDir(tmpStr)
        tmpStr = Me.t4RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T4) = Me.RotDir(tmpStr)
        tmpStr = Me.t5RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T5) = Me.RotDir(tmpStr)
        tmpStr = Me.t6RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T6) = Me.RotDir(tmpStr)
        tmpStr = Me.t7RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T7) = Me.RotDir(tmpStr)
        tmpStr = Me.t8RotDir
        If tmpStr <> "" Then EE.Rotation(UserMemory.Tap.T8) = Me.RotDir(tmpStr)

        tmpStr = Me.VSpdRotDir
        If tmpStr <> "" Then EE.PWMRotation = Me.RotDir(tmpStr)

        tmpStr = LCase(Me.PWMSignalRange)
        Select Case tmpStr
            Case "low"
                DirectCast(EE, UserMemoryCR142ICE).PWMFrequencyRange = UserMemory.PWM_Frequency_Range.Low
            Case "high"
                DirectCast(EE, UserMemoryCR142ICE).PWMFrequencyRange = UserMemory.PWM_Frequency_Range.High
        End Select

        Dim tmpOverride As SyvaRa.Override
        Dim paramName As String
        Dim paramValue As String
        ' Overrides are applied after every named field, so an override of a parameter that a
        ' named field also wrote replaces the earlier value. Nothing entries in the list are
        ' skipped.
        For Each tmpOverride In MyBase.m_Overrides
            If tmpOverride IsNot Nothing Then
                paramName = tmpOverride.AttribName
                paramValue = tmpOverride.AttribValue

                ' A bare name gets ParameterPrefix when the prefixed parameter exists in the
                ' image, undoing the stripping done in ReadFromEE; otherwise the name is used as
                ' stored.
                If EE.ParameterExist(SyvaRa.MemoryMap.ParameterPrefix & paramName) Then
                    paramName = SyvaRa.MemoryMap.ParameterPrefix & paramName
                End If
                ' The override flag is set before the value is parsed, so it stays set even if the
                ' parse below throws.
                EE.Override(paramName) = True
                ' GetParameterSize returns a size code: B, W and L select byte, word and long
                ' writes, and any other code falls back to a byte write.
                Select Case EE.GetParameterSize(paramName)
                    Case "B"
                        ' Byte values are parsed as Int16 and masked to the low eight bits, so 300
                        ' becomes 44 and -1 becomes 255; text outside the Int16 range throws
                        ' OverflowException.
                        EE.ByteValueAt(paramName) = Convert.ToByte(Int16.Parse(paramValue, ECM_Model.numberFormatEnUS) And 255)
                    Case "W"
                        ' Word values are parsed as Int32 and masked to 16 bits, so 70000 becomes
                        ' 4464 and -1 becomes 65535.
                        EE.WordValueAt(paramName) = Int32.Parse(paramValue, ECM_Model.numberFormatEnUS) And 65535
                    Case "L"
                        ' Long values are parsed as Int64 and passed on without masking.
                        EE.LongWordValueAt(paramName) = Int64.Parse(paramValue, ECM_Model.numberFormatEnUS)
                    Case Else
                        ' Unknown sizes are parsed as Int32 before the byte mask, so 40000 becomes
                        ' 64 here, whereas the B case would throw for it.
                        EE.ByteValueAt(paramName) = Convert.ToByte(Int32.Parse(paramValue, ECM_Model.numberFormatEnUS) And 255)
                End Select
            End If
        Next tmpOverride

        ' Rescue mode is written last. Passing the property ByRef makes VB copy the TryParse
        ' result back into it, and TryParse yields False on failure, so an empty field or
        ' non-Boolean text switches rescue mode off instead of leaving it unchanged.
        Boolean.TryParse(RescueMode, DirectCast(m_EE, SyvaRa.UserMemoryCR142ICE).RescueMode)
        ' Parsed with NumberStyles.Any and the en-US format, so 1,500 gives 1500; text that fails
        ' to parse or exceeds the Short range writes 0 back through the same ByRef copy.
        Short.TryParse(RescueModeSpeed, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, DirectCast(m_EE, SyvaRa.UserMemoryCR142ICE).RescueModeSpeed)

    End Sub

#End Region


End Class 'ECM_Model_CR142_ICE
