' Converts one X13 motor program between three forms: a table of string settings exposed as
' properties, a motorProgram XML element, and the UserMemoryX13 memory object held in m_EE. The
' constructors call LoadMPTsAndGroups when neither m_mptsLoaded nor m_groupsLoaded is set, store
' the memory object and seed the string table. ReadFromEE fills the strings and the override list
' from memory. WriteToEE parses the strings back into memory through the conversion helpers, then
' applies overrides. GetXML writes the strings for a schema version, encoding them from version 7
' on, and LoadProgramNode reads them back after applying defaults for older versions.
Imports System
Imports System.ComponentModel


''' <summary>
''' Each setting is kept as text, and an empty string means "not set". WriteToEE skips empty fields,
''' so the memory value stays as it is. A new setting must be added in four places, all spelled
''' alike: InitFields, a property, both branches of GetXML, and a case in LoadProgramNode (written
''' in lower case there).
''' </summary>
Public Class ECM_Model_X13
    Inherits ECM_Model

#Region "Contructor"
    ''' <summary>
    ''' Builds a new UserMemoryX13 from MapPath and passes it to the memory-object constructor, so
    ''' every constructor ends in the same initialisation.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        MyClass.New(New UserMemoryX13(MapPath))
    End Sub

    ''' <summary>
    ''' If either m_mptsLoaded or m_groupsLoaded is already set, LoadMPTsAndGroups is skipped.
    ''' </summary>
    Public Sub New(ByVal EE As UserMemoryX13)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        ' m_EE is the object that ReadFromEE reads from, WriteToEE writes to and WriteOverrides
        ' patches.
        m_EE = EE
        ' Must run before any property is read, because every property getter indexes m_fields by
        ' a key that InitFields adds.
        InitFields()
    End Sub

    ''' <summary>
    ''' The parameterless form passes an empty map path through the MapPath constructor.
    ''' </summary>
    Public Sub New()
        MyClass.New("")
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns m_EE typed as UserMemoryX13. MaxOffDelay, OnDelay, OffDelay and LowSpeedLimitFlag
    ''' are reached through it.
    ''' </summary>
    Private ReadOnly Property myEE As UserMemoryX13
        Get
            Return m_EE
        End Get
    End Property

#Region " Output Group fields "
    ''' <summary>
    ''' ReadFromEE fills this with a Ctl_Voltage name. WriteToEE acts on it only when it lower-cases
    ''' to "ac" or "dc".
    ''' </summary>
    Public Property Input As String
        Get
            Return m_fields("input")
        End Get
        Set(ByVal Value As String)
            m_fields("input") = Value
        End Set
    End Property

    ''' <summary>
    ''' ReadFromEE fills this with an Output_Mode name. WriteToEE compares it lower-cased against
    ''' "output_off" and "output_on" and ignores any other text.
    ''' </summary>
    Public Property Output As String
        Get
            Return m_fields("output")
        End Get
        Set(ByVal Value As String)
            m_fields("output") = Value
        End Set
    End Property
#End Region

#Region " Operational Settings "

    ''' <summary>
    ''' ReadFromEE stores Boolean text ("True" or "False") here. WriteToEE passes any non-empty
    ''' value to ParseBoolean.
    ''' </summary>
    Public Property BrakingOption As String
        Get
            Return m_fields("braking")
        End Get
        Set(ByVal Value As String)
            m_fields("braking") = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal text that WriteToEE converts to an Int16 with numberFormatEnUS. LoadProgramNode
    ''' defaults it to "205" for schema versions below 6.
    ''' </summary>
    Public Property MaxOffDelay As String
        Get
            Return m_fields("maxoffdelay")
        End Get
        Set(ByVal Value As String)
            m_fields("maxoffdelay") = Value
        End Set
    End Property

    ''' <summary>
    ''' All slew fields are written back only as "S0" to "S15", matched case-sensitively. SlewRate
    ''' throws for any other non-empty text.
    ''' </summary>
    Public Property t1OnSlew As String
        Get
            Return m_fields("t1onslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t1onslew") = Value
        End Set
    End Property
    Public Property t1OffSlew As String
        Get
            Return m_fields("t1offslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t1offslew") = Value
        End Set
    End Property

    ''' <summary>
    ''' All delay fields hold Int16 text. WriteToEE throws on non-numeric text or on values outside
    ''' -32768 to 32767.
    ''' </summary>
    Public Property t1OnDelay As String
        Get
            Return m_fields("t1ondelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t1ondelay") = Value
        End Set
    End Property

    Public Property t2OnDelay As String
        Get
            Return m_fields("t2ondelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t2ondelay") = Value
        End Set
    End Property

    Public Property t3OnDelay As String
        Get
            Return m_fields("t3ondelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t3ondelay") = Value
        End Set
    End Property

    Public Property t4OnDelay As String
        Get
            Return m_fields("t4ondelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t4ondelay") = Value
        End Set
    End Property

    Public Property t5OnDelay As String
        Get
            Return m_fields("t5ondelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t5ondelay") = Value
        End Set
    End Property

    Public Property t1OffDelay As String
        Get
            Return m_fields("t1offdelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t1offdelay") = Value
        End Set
    End Property

    ''' <summary>
    ''' LoadProgramNode fills this from either a t1demand or a t1torque element. GetXML always
    ''' writes it as t1Demand.
    ''' </summary>
    Public Property t1Demand As String
        Get
            Return m_fields("t1demand")
        End Get
        Set(ByVal Value As String)
            m_fields("t1demand") = Value
        End Set
    End Property
    Public Property t2OnSlew As String
        Get
            Return m_fields("t2onslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t2onslew") = Value
        End Set
    End Property
    Public Property t2OffSlew As String
        Get
            Return m_fields("t2offslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t2offslew") = Value
        End Set
    End Property

    Public Property t2OffDelay As String
        Get
            Return m_fields("t2offdelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t2offdelay") = Value
        End Set
    End Property

    Public Property t2Demand As String
        Get
            Return m_fields("t2demand")
        End Get
        Set(ByVal Value As String)
            m_fields("t2demand") = Value
        End Set
    End Property

    ''' <summary>
    ''' Rotation fields accept only "CW" or "CCW". RotDir turns them into 0 and 1 and throws for any
    ''' other non-empty text.
    ''' </summary>
    Public Property t2RotDir As String
        Get
            Return m_fields("t2rotdir")
        End Get
        Set(ByVal Value As String)
            m_fields("t2rotdir") = Value
        End Set
    End Property

    Public Property t3OnSlew As String
        Get
            Return m_fields("t3onslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t3onslew") = Value
        End Set
    End Property
    Public Property t3OffSlew As String
        Get
            Return m_fields("t3offslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t3offslew") = Value
        End Set
    End Property

    Public Property t3OffDelay As String
        Get
            Return m_fields("t3offdelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t3offdelay") = Value
        End Set
    End Property

    Public Property t3Demand As String
        Get
            Return m_fields("t3demand")
        End Get
        Set(ByVal Value As String)
            m_fields("t3demand") = Value
        End Set
    End Property

    Public Property t3RotDir As String
        Get
            Return m_fields("t3rotdir")
        End Get
        Set(ByVal Value As String)
            m_fields("t3rotdir") = Value
        End Set
    End Property

    Public Property t4OnSlew As String
        Get
            Return m_fields("t4onslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t4onslew") = Value
        End Set
    End Property
    Public Property t4OffSlew As String
        Get
            Return m_fields("t4offslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t4offslew") = Value
        End Set
    End Property

    Public Property t4OffDelay As String
        Get
            Return m_fields("t4offdelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t4offdelay") = Value
        End Set
    End Property

    Public Property t4Demand As String
        Get
            Return m_fields("t4demand")
        End Get
        Set(ByVal Value As String)
            m_fields("t4demand") = Value
        End Set
    End Property

    Public Property t4RotDir As String
        Get
            Return m_fields("t4rotdir")
        End Get
        Set(ByVal Value As String)
            m_fields("t4rotdir") = Value
        End Set
    End Property

    Public Property t5OnSlew As String
        Get
            Return m_fields("t5onslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t5onslew") = Value
        End Set
    End Property
    Public Property t5OffSlew As String
        Get
            Return m_fields("t5offslew")
        End Get
        Set(ByVal Value As String)
            m_fields("t5offslew") = Value
        End Set
    End Property

    Public Property t5OffDelay As String
        Get
            Return m_fields("t5offdelay")
        End Get
        Set(ByVal Value As String)
            m_fields("t5offdelay") = Value
        End Set
    End Property

    Public Property t5Demand As String
        Get
            Return m_fields("t5demand")
        End Get
        Set(ByVal Value As String)
            m_fields("t5demand") = Value
        End Set
    End Property

    Public Property t5RotDir As String
        Get
            Return m_fields("t5rotdir")
        End Get
        Set(ByVal Value As String)
            m_fields("t5rotdir") = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other keys, this key is the mixed-case "lsFlag", and it must match InitFields
    ''' exactly. WriteToEE reads it with Boolean.TryParse rather than a helper.
    ''' </summary>
    Public Property lsFlag As String
        Get
            Return m_fields("lsFlag")
        End Get
        Set(ByVal Value As String)
            m_fields("lsFlag") = Value
        End Set
    End Property
#End Region

#End Region

#Region " Private Methods "

#Region " helper functions "

    ''' <summary>
    ''' Resets the table to 39 keys, each holding an empty string, so a new model writes nothing to
    ''' memory except the operating mode.
    ''' </summary>
    Friend Sub InitFields()
        ' Clearing first lets a second call start fresh instead of calling Add for keys that are
        ' already present.
        m_fields.Clear()
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("braking", String.Empty)
        m_fields.Add("input", String.Empty)
        m_fields.Add("output", String.Empty)
        m_fields.Add("maxoffdelay", String.Empty)
        m_fields.Add("t1onslew", String.Empty)
        m_fields.Add("t1offslew", String.Empty)
        m_fields.Add("t1ondelay", String.Empty)
        m_fields.Add("t1offdelay", String.Empty)
        m_fields.Add("t1demand", String.Empty)
        m_fields.Add("t1rotdir", String.Empty)
        m_fields.Add("t2onslew", String.Empty)
        m_fields.Add("t2offslew", String.Empty)
        m_fields.Add("t2ondelay", String.Empty)
        m_fields.Add("t2offdelay", String.Empty)
        m_fields.Add("t2demand", String.Empty)
        m_fields.Add("t2rotdir", String.Empty)
        m_fields.Add("t3onslew", String.Empty)
        m_fields.Add("t3offslew", String.Empty)
        m_fields.Add("t3ondelay", String.Empty)
        m_fields.Add("t3offdelay", String.Empty)
        m_fields.Add("t3demand", String.Empty)
        m_fields.Add("t3rotdir", String.Empty)
        m_fields.Add("t4onslew", String.Empty)
        m_fields.Add("t4offslew", String.Empty)
        m_fields.Add("t4ondelay", String.Empty)
        m_fields.Add("t4offdelay", String.Empty)
        m_fields.Add("t4demand", String.Empty)
        m_fields.Add("t4rotdir", String.Empty)
        m_fields.Add("t5onslew", String.Empty)
        m_fields.Add("t5offslew", String.Empty)
        m_fields.Add("t5ondelay", String.Empty)
        m_fields.Add("t5offdelay", String.Empty)
        m_fields.Add("t5demand", String.Empty)
        m_fields.Add("t5rotdir", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("lsFlag", String.Empty)
    End Sub

#Region "Format selection lists for DB"


    ''' <summary>
    ''' Exact, case-sensitive match. For example, "S7" returns 7, while "s7" or "S16" throws
    ''' InvalidEnumArgumentException. WriteToEE calls this only for non-empty text and casts the
    ''' result to Slew_Rate.
    ''' </summary>
    Protected Function SlewRate(ByVal strSlew As String) As Int16
        Select Case strSlew
            Case "S0"
                Return Convert.ToInt16(0)
            Case "S1"
                Return Convert.ToInt16(1)
            Case "S2"
                Return Convert.ToInt16(2)
            Case "S3"
                Return Convert.ToInt16(3)
            Case "S4"
                Return Convert.ToInt16(4)
            Case "S5"
                Return Convert.ToInt16(5)
            Case "S6"
                Return Convert.ToInt16(6)
            Case "S7"
                Return Convert.ToInt16(7)
            Case "S8"
                Return Convert.ToInt16(8)
            Case "S9"
                Return Convert.ToInt16(9)
            Case "S10"
                Return Convert.ToInt16(10)
            Case "S11"
                Return Convert.ToInt16(11)
            Case "S12"
                Return Convert.ToInt16(12)
            Case "S13"
                Return Convert.ToInt16(13)
            Case "S14"
                Return Convert.ToInt16(14)
            Case "S15"
                Return Convert.ToInt16(15)
            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' "CW" gives 0 and "CCW" gives 1. Any other text, including lower case, throws
    ''' InvalidEnumArgumentException. The result is cast to Rotation_Direction by the caller.
    ''' </summary>
    Protected Function RotDir(ByVal strRot As String) As Int16
        Select Case strRot
            Case "CW"
                Return Convert.ToInt16(0)
            Case "CCW"
                Return Convert.ToInt16(1)
            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' The name is upper-cased first, so "OneThird" and "ONETHIRD" both return 3. An unknown name
    ''' throws InvalidEnumArgumentException. WriteToEE never passes Nothing here, because its empty
    ''' check treats Nothing as "".
    ''' </summary>
    Protected Function GetHorsePower(ByVal strHP As String) As Int16
        Select Case strHP.ToUpper
            Case "ONEQUARTER"
                Return Convert.ToInt16(2)
            Case "ONETHIRD"
                Return Convert.ToInt16(3)
            Case "ONEHALF"
                Return Convert.ToInt16(4)
            Case "THREEQUARTER"
                Return Convert.ToInt16(5)
            Case "ONE"
                Return Convert.ToInt16(6)
            Case "ONETWENTIETH"
                Return Convert.ToInt16(37)
            Case "ONEFIFTEENTH"
                Return Convert.ToInt16(38)
            Case "ONETENTH"
                Return Convert.ToInt16(39)
            Case "ONETHIRDSPECIAL"
                Return Convert.ToInt16(19)
            Case "ONEHALFSPECIAL"
                Return Convert.ToInt16(20)
            Case "THREEQUARTERSPECIAL"
                Return Convert.ToInt16(21)
            Case "ONESPECIAL"
                Return Convert.ToInt16(22)
            Case "ONETHIRDEXTRASPECIAL"
                Return Convert.ToInt16(67)
            Case Else
                Throw New InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' Matching is case-sensitive. Unlike the other helpers, this one never throws: any unmatched
    ''' text, including an empty string, yields 5.
    ''' </summary>
    Protected Function GetOpMode(ByVal strOpMode As String) As Int16
        Select Case strOpMode
            Case "TSTAT"
                Return Convert.ToInt16(1)
            Case "PWM"
                Return Convert.ToInt16(0)
            Case "SERIAL"
                Return Convert.ToInt16(2)
            Case Else
                Return Convert.ToInt16(5)
        End Select
    End Function

    ''' <summary>
    ''' "SPEED" gives 2, "CFM" gives 1, and anything else gives 0. WriteToEE changes the regulation
    ''' flags only when the cast result equals RegulationMode.CFM or RegulationMode.SPEED.
    ''' </summary>
    Protected Function GetContMode(ByVal strContMode As String) As Int16
        Select Case strContMode
            Case "SPEED"
                Return Convert.ToInt16(2)
            Case "CFM"
                Return Convert.ToInt16(1)
            Case Else
                Return Convert.ToInt16(0)
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Appends one element line to strXML in place. For example, pName "notes", value "a&lt;b" and
    ''' indent 2 append "  &lt;notes&gt;a&amp;lt;b&lt;/notes&gt;" and CRLF. A zero or negative
    ''' indent adds no spaces.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Int16 = 0)
        For i As Int16 = 0 To IndentSpaces - 1
            strXML &= " "
        Next
        ' Only the value is escaped, not the tag name, and every caller in this class passes a
        ' literal tag name.
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbCrLf
    End Sub

#End Region

#End Region

    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.X13
        End Get
    End Property

#Region " Shared Methods "

    ''' <summary>
    ''' Builds the motorProgram element by string concatenation. The element is indented by
    ''' IndentSpaces, its children by two more and override members by four more. From SchemaVer 7
    ''' on, every setting and override text goes through UserMemory.Encode; below 7 they are written
    ''' raw. Settings come from the string fields, not from memory, so call ReadFromEE first if the
    ''' memory holds the newer values.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Int16, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Int16 = 0) As String
        Dim myXML As String = String.Empty
        Dim opt As Int16
        Dim User As String = String.Empty
        Dim StrIndent As String = String.Empty
        Dim o As Override

        ' StrIndent serves the hand-written open and close tags. XMLLine builds its own indent
        ' from the count it is given.
        For i As Int16 = 0 To IndentSpaces - 1
            StrIndent &= " "
        Next i

        ' ID is numeric text and needs no escaping; the program name is escaped because it can
        ' contain quotes or angle brackets.
        myXML = StrIndent & "<motorProgram id=""" & ID.ToString & """ name=""" & System.Security.SecurityElement.Escape(MdlName) & """>" & vbCrLf

        ' A PublicationStatus outside these five values writes no publicationStatus element.
        Select Case PublicationStatus
            Case PubState.Undefined
                XMLLine(myXML, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case PubState.Deleted
                XMLLine(myXML, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case PubState.Published
                XMLLine(myXML, "publicationStatus", "Published", IndentSpaces + 2)
            Case PubState.Current
                XMLLine(myXML, "publicationStatus", "Current", IndentSpaces + 2)
            Case PubState.Archived
                XMLLine(myXML, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select

        ' If reading Environment.UserName throws, or it returns empty, User ends up "Unknown",
        ' because the Finally check runs on both paths.
        Try
            User = ""
            User = (Environment.UserName)
        Catch ex As Exception
        Finally
            If User = "" Then User = "Unknown"
        End Try

        ' If the caller names this program (a non-empty MotorProgramName equal to MdlName), the
        ' export is stamped with the current user and time. Otherwise the stored Editor and
        ' LastEdited are kept.
        If MotorProgramName <> "" And MdlName = MotorProgramName Then
            XMLLine(myXML, "editedBy", User, IndentSpaces + 2)
            XMLLine(myXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(myXML, "editedBy", Editor, IndentSpaces + 2)
            ' If LastEdited equals Nothing, the current time is used, written with
            ' cultureInvariant like the stamp above.
            If Me.LastEdited <> Nothing Then
                XMLLine(myXML, "lastEdited", LastEdited, IndentSpaces + 2)
            Else
                XMLLine(myXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
            End If
        End If
        XMLLine(myXML, "notes", Notes, IndentSpaces + 2)
        XMLLine(myXML, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(myXML, "rpnbr", RPartNumber, IndentSpaces + 2)
        ' The checksum element is always "0". The Checksum value that LoadProgramNode reads is
        ' never written back out.
        XMLLine(myXML, "checksum", "0", IndentSpaces + 2)
        XMLLine(myXML, "horsepower", HorsePower, IndentSpaces + 2)
        ' The version test here and below must match LoadProgramNode's isSchema7 test, so that
        ' encoded values are decoded on load and raw ones are left as they are.
        If SchemaVer < 7 Then
            XMLLine(myXML, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            ' From schema 7 the operating mode is encoded, matching the DecodeText call for
            ' operatingmode on load.
            XMLLine(myXML, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If
        ' ProgramExpectedVoltage is read with the same (True, "") arguments that LoadProgramNode
        ' uses to set it.
        XMLLine(myXML, "guid", EE.GUID_ee.ToString, IndentSpaces + 2)
        XMLLine(myXML, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)
        ' Both branches write the same 38 tags in the same order. Tag case does not matter on
        ' load, because LoadProgramNode lower-cases names.
        If SchemaVer < 7 Then
            XMLLine(myXML, "braking", Me.BrakingOption, IndentSpaces + 2)
            XMLLine(myXML, "input", Input, IndentSpaces + 2)
            XMLLine(myXML, "output", Output, IndentSpaces + 2)
            XMLLine(myXML, "maxOffDelay", MaxOffDelay, IndentSpaces + 2)
            XMLLine(myXML, "t1OnSlew", t1OnSlew, IndentSpaces + 2)
            XMLLine(myXML, "t1OffSlew", t1OffSlew, IndentSpaces + 2)
            XMLLine(myXML, "t1OnDelay", t1OnDelay, IndentSpaces + 2)
            XMLLine(myXML, "t1OffDelay", t1OffDelay, IndentSpaces + 2)
            XMLLine(myXML, "t1Demand", t1Demand, IndentSpaces + 2)
            XMLLine(myXML, "t1RotDir", t1RotDir, IndentSpaces + 2)
            XMLLine(myXML, "t2OnSlew", t2OnSlew, IndentSpaces + 2)
            XMLLine(myXML, "t2OffSlew", t2OffSlew, IndentSpaces + 2)
            XMLLine(myXML, "t2OnDelay", t2OnDelay, IndentSpaces + 2)
            XMLLine(myXML, "t2OffDelay", t2OffDelay, IndentSpaces + 2)
            XMLLine(myXML, "t2Demand", t2Demand, IndentSpaces + 2)
            XMLLine(myXML, "t2RotDir", t2RotDir, IndentSpaces + 2)
            XMLLine(myXML, "t3OnSlew", t3OnSlew, IndentSpaces + 2)
            XMLLine(myXML, "t3OffSlew", t3OffSlew, IndentSpaces + 2)
            XMLLine(myXML, "t3OnDelay", t3OnDelay, IndentSpaces + 2)
            XMLLine(myXML, "t3OffDelay", t3OffDelay, IndentSpaces + 2)
            XMLLine(myXML, "t3Demand", t3Demand, IndentSpaces + 2)
            XMLLine(myXML, "t3RotDir", t3RotDir, IndentSpaces + 2)
            XMLLine(myXML, "t4OnSlew", t4OnSlew, IndentSpaces + 2)
            XMLLine(myXML, "t4OffSlew", t4OffSlew, IndentSpaces + 2)
            XMLLine(myXML, "t4OnDelay", t4OnDelay, IndentSpaces + 2)
            XMLLine(myXML, "t4OffDelay", t4OffDelay, IndentSpaces + 2)
            XMLLine(myXML, "t4Demand", t4Demand, IndentSpaces + 2)
            XMLLine(myXML, "t4RotDir", t4RotDir, IndentSpaces + 2)
            XMLLine(myXML, "t5OnSlew", t5OnSlew, IndentSpaces + 2)
            XMLLine(myXML, "t5OffSlew", t5OffSlew, IndentSpaces + 2)
            XMLLine(myXML, "t5OnDelay", t5OnDelay, IndentSpaces + 2)
            XMLLine(myXML, "t5OffDelay", t5OffDelay, IndentSpaces + 2)
            XMLLine(myXML, "t5Demand", t5Demand, IndentSpaces + 2)
            XMLLine(myXML, "t5RotDir", t5RotDir, IndentSpaces + 2)
            XMLLine(myXML, "VSpdMinDemand", VSpdMinDemand, IndentSpaces + 2)
            XMLLine(myXML, "VSpdMaxDemand", VSpdMaxDemand, IndentSpaces + 2)
            XMLLine(myXML, "VSpdRotDir", VSpdRotDir, IndentSpaces + 2)
            XMLLine(myXML, "lsFlag", lsFlag, IndentSpaces + 2)
        Else
            ' Same tags as the raw branch, with each value passed through UserMemory.Encode.
            XMLLine(myXML, "braking", UserMemory.Encode(BrakingOption), IndentSpaces + 2)
            XMLLine(myXML, "input", UserMemory.Encode(Input), IndentSpaces + 2)
            XMLLine(myXML, "output", UserMemory.Encode(Output), IndentSpaces + 2)
            XMLLine(myXML, "maxOffDelay", UserMemory.Encode(MaxOffDelay), IndentSpaces + 2)
            XMLLine(myXML, "t1OnSlew", UserMemory.Encode(t1OnSlew), IndentSpaces + 2)
            XMLLine(myXML, "t1OffSlew", UserMemory.Encode(t1OffSlew), IndentSpaces + 2)
            XMLLine(myXML, "t1OnDelay", UserMemory.Encode(t1OnDelay), IndentSpaces + 2)
            XMLLine(myXML, "t1OffDelay", UserMemory.Encode(t1OffDelay), IndentSpaces + 2)
            XMLLine(myXML, "t1Demand", UserMemory.Encode(t1Demand), IndentSpaces + 2)
            XMLLine(myXML, "t1RotDir", UserMemory.Encode(t1RotDir), IndentSpaces + 2)
            XMLLine(myXML, "t2OnSlew", UserMemory.Encode(t2OnSlew), IndentSpaces + 2)
            XMLLine(myXML, "t2OffSlew", UserMemory.Encode(t2OffSlew), IndentSpaces + 2)
            XMLLine(myXML, "t2OnDelay", UserMemory.Encode(t2OnDelay), IndentSpaces + 2)
            XMLLine(myXML, "t2OffDelay", UserMemory.Encode(t2OffDelay), IndentSpaces + 2)
            XMLLine(myXML, "t2Demand", UserMemory.Encode(t2Demand), IndentSpaces + 2)
            XMLLine(myXML, "t2RotDir", UserMemory.Encode(t2RotDir), IndentSpaces + 2)
            XMLLine(myXML, "t3OnSlew", UserMemory.Encode(t3OnSlew), IndentSpaces + 2)
            XMLLine(myXML, "t3OffSlew", UserMemory.Encode(t3OffSlew), IndentSpaces + 2)
            XMLLine(myXML, "t3OnDelay", UserMemory.Encode(t3OnDelay), IndentSpaces + 2)
            XMLLine(myXML, "t3OffDelay", UserMemory.Encode(t3OffDelay), IndentSpaces + 2)
            XMLLine(myXML, "t3Demand", UserMemory.Encode(t3Demand), IndentSpaces + 2)
            XMLLine(myXML, "t3RotDir", UserMemory.Encode(t3RotDir), IndentSpaces + 2)
            XMLLine(myXML, "t4OnSlew", UserMemory.Encode(t4OnSlew), IndentSpaces + 2)
            XMLLine(myXML, "t4OffSlew", UserMemory.Encode(t4OffSlew), IndentSpaces + 2)
            XMLLine(myXML, "t4OnDelay", UserMemory.Encode(t4OnDelay), IndentSpaces + 2)
            XMLLine(myXML, "t4OffDelay", UserMemory.Encode(t4OffDelay), IndentSpaces + 2)
            XMLLine(myXML, "t4Demand", UserMemory.Encode(t4Demand), IndentSpaces + 2)
            XMLLine(myXML, "t4RotDir", UserMemory.Encode(t4RotDir), IndentSpaces + 2)
            XMLLine(myXML, "t5OnSlew", UserMemory.Encode(t5OnSlew), IndentSpaces + 2)
            XMLLine(myXML, "t5OffSlew", UserMemory.Encode(t5OffSlew), IndentSpaces + 2)
            XMLLine(myXML, "t5OnDelay", UserMemory.Encode(t5OnDelay), IndentSpaces + 2)
            XMLLine(myXML, "t5OffDelay", UserMemory.Encode(t5OffDelay), IndentSpaces + 2)
            XMLLine(myXML, "t5Demand", UserMemory.Encode(t5Demand), IndentSpaces + 2)
            XMLLine(myXML, "t5RotDir", UserMemory.Encode(t5RotDir), IndentSpaces + 2)
            XMLLine(myXML, "VSpdMinDemand", UserMemory.Encode(VSpdMinDemand), IndentSpaces + 2)
            XMLLine(myXML, "VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand), IndentSpaces + 2)
            XMLLine(myXML, "VSpdRotDir", UserMemory.Encode(VSpdRotDir), IndentSpaces + 2)
            XMLLine(myXML, "lsFlag", UserMemory.Encode(lsFlag), IndentSpaces + 2)
        End If

        ' Label designs are written in encoded form for every schema version. For versions 12 and
        ' up, LoadProgramNode stores that text back unchanged.
        XMLLine(myXML, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(myXML, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)
        myXML &= StrIndent & "  <overrides>" & vbCrLf
        ' opt is an Int16, so Convert.ToInt16 throws OverflowException if mOverrides holds more
        ' than 32767 entries. With no overrides the loop runs zero times, but an empty overrides
        ' element is still written.
        For opt = 0 To Convert.ToInt16(mOverrides.Count) - 1
            myXML &= StrIndent & "    <override>" & vbCrLf
            o = mOverrides(opt)
            If SchemaVer < 7 Then
                XMLLine(myXML, "attribName", o.AttribName, IndentSpaces + 4)
                XMLLine(myXML, "attribValue", o.AttribValue, IndentSpaces + 4)
            Else
                XMLLine(myXML, "attribName", UserMemory.Encode(o.AttribName), IndentSpaces + 4)
                XMLLine(myXML, "attribValue", UserMemory.Encode(o.AttribValue), IndentSpaces + 4)
            End If
            myXML &= StrIndent & "    </override>" & vbCrLf
        Next
        myXML &= StrIndent & "  </overrides>" & vbCrLf

        ' The text ends with CRLF, so the results for several programs can be concatenated
        ' directly.
        myXML &= StrIndent & "</motorProgram>" & vbCrLf

        Return myXML
    End Function

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Fills this model from one motorProgram element in two passes: first defaults for anything an
    ''' older schemaVersion lacks, then a loop that overwrites fields by child tag name. Defaults
    ''' must come first so that a value present in the file wins. For example, schemaVersion 5 gets
    ''' MaxOffDelay "205" and an empty lsFlag, OEM part number and distributor label. It keeps its
    ''' VSpd values, because 5 is not below 5.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As Xml.XmlElement, ByVal schemaVersion As Integer)
        Dim isSchema7 As Boolean = False
        Dim tempStr As String

        ' Uses the enum name of OperatingMode.TSTAT, the same text form that ReadFromEE produces
        ' and GetOpMode accepts.
        If schemaVersion < 1 Then
            OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If

        ' A file without a guid gets a new random one. A guid element later in the same file
        ' replaces it.
        If schemaVersion < 2 Then
            EE.GUID_ee = Guid.NewGuid
        End If

        If schemaVersion < 3 Then
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""
        End If

        ' This default goes to the memory object, not to the BrakingOption field. The field stays
        ' empty unless the file has a braking element, and WriteToEE then leaves the memory value
        ' set here.
        If schemaVersion < 4 Then
            EE.BrakingOption = True
        End If

        If schemaVersion < 5 Then
            VSpdMinDemand = ""
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If

        If schemaVersion < 6 Then
            MaxOffDelay = "205"
        End If

        ' isSchema7 tells DecodeText whether the stored text came from GetXML's encoding branch.
        If schemaVersion < 7 Then
            isSchema7 = False
        Else
            isSchema7 = True
        End If

        If schemaVersion < 10 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If

        If schemaVersion < 11 Then
            Me.OEMPartNumber = ""
        End If

        If schemaVersion < 14 Then
            lsFlag = ""
        End If

        ' Takes the first pgmvolts descendant found anywhere under element, before the loop runs.
        ' If none exists, Item(0) is Nothing and reading InnerText throws NullReferenceException.
        ' The loop's pgmvolts case does nothing, because the value is already set here.
        EE.ProgramExpectedVoltage(True, "") = element.GetElementsByTagName("pgmvolts").Item(0).InnerText

        ' Only direct children are matched, by lower-cased name. Unknown tags are ignored, and a
        ' repeated tag leaves the last value.
        For Each en As Xml.XmlNode In element.ChildNodes
            Select Case en.Name.ToLower
                Case "publicationstatus"
                    PublicationStatus = GetPublicationStatus(en.InnerText)
                Case "editedby"
                    Editor = en.InnerText
                Case "lastedited"
                    LastEdited = en.InnerText
                Case "notes"
                    Notes = en.InnerText
                Case "oemprtnbr"
                    OEMPartNumber = en.InnerText
                Case "rpnbr"
                    RPartNumber = en.InnerText
                Case "checksum"
                    Checksum = en.InnerText
                Case "horsepower"
                    HorsePower = en.InnerText
                Case "operatingmode"
                    OpMode = DecodeText(en.InnerText, isSchema7)
                Case "guid"
                    ' New Guid throws FormatException if the text is not a GUID.
                    EE.GUID_ee = New Guid(en.InnerText)
                Case "pgmvolts"
                Case "braking"
                    BrakingOption = DecodeText(en.InnerText, isSchema7)
                Case "input"
                    Input = DecodeText(en.InnerText, isSchema7)
                Case "output"
                    Output = DecodeText(en.InnerText, isSchema7)
                Case "maxoffdelay"
                    MaxOffDelay = DecodeText(en.InnerText, isSchema7)
                Case "t1onslew"
                    t1OnSlew = DecodeText(en.InnerText, isSchema7)
                Case "t1offslew"
                    t1OffSlew = DecodeText(en.InnerText, isSchema7)
                Case "t1ondelay"
                    t1OnDelay = DecodeText(en.InnerText, isSchema7)
                Case "t1offdelay"
                    t1OffDelay = DecodeText(en.InnerText, isSchema7)
                ' Either tag name fills t1Demand, and the same alias applies to taps 2 to 5 below.
                Case "t1demand", "t1torque"
                    t1Demand = DecodeText(en.InnerText, isSchema7)
                Case "t1rotdir"
                    t1RotDir = DecodeText(en.InnerText, isSchema7)
                Case "t2onslew"
                    t2OnSlew = DecodeText(en.InnerText, isSchema7)
                Case "t2offslew"
                    t2OffSlew = DecodeText(en.InnerText, isSchema7)
                Case "t2ondelay"
                    t2OnDelay = DecodeText(en.InnerText, isSchema7)
                Case "t2offdelay"
                    t2OffDelay = DecodeText(en.InnerText, isSchema7)
                Case "t2demand", "t2torque"
                    t2Demand = DecodeText(en.InnerText, isSchema7)
                Case "t2rotdir"
                    t2RotDir = DecodeText(en.InnerText, isSchema7)
                Case "t3onslew"
                    t3OnSlew = DecodeText(en.InnerText, isSchema7)
                Case "t3offslew"
                    t3OffSlew = DecodeText(en.InnerText, isSchema7)
                Case "t3ondelay"
                    t3OnDelay = DecodeText(en.InnerText, isSchema7)
                Case "t3offdelay"
                    t3OffDelay = DecodeText(en.InnerText, isSchema7)
                Case "t3demand", "t3torque"
                    t3Demand = DecodeText(en.InnerText, isSchema7)
                Case "t3rotdir"
                    t3RotDir = DecodeText(en.InnerText, isSchema7)
                Case "t4onslew"
                    t4OnSlew = DecodeText(en.InnerText, isSchema7)
                Case "t4offslew"
                    t4OffSlew = DecodeText(en.InnerText, isSchema7)
                Case "t4ondelay"
                    t4OnDelay = DecodeText(en.InnerText, isSchema7)
                Case "t4offdelay"
                    t4OffDelay = DecodeText(en.InnerText, isSchema7)
                Case "t4demand", "t4torque"
                    t4Demand = DecodeText(en.InnerText, isSchema7)
                Case "t4rotdir"
                    t4RotDir = DecodeText(en.InnerText, isSchema7)
                Case "t5onslew"
                    t5OnSlew = DecodeText(en.InnerText, isSchema7)
                Case "t5offslew"
                    t5OffSlew = DecodeText(en.InnerText, isSchema7)
                Case "t5ondelay"
                    t5OnDelay = DecodeText(en.InnerText, isSchema7)
                Case "t5offdelay"
                    t5OffDelay = DecodeText(en.InnerText, isSchema7)
                Case "t5demand", "t5torque"
                    t5Demand = DecodeText(en.InnerText, isSchema7)
                Case "t5rotdir"
                    t5RotDir = DecodeText(en.InnerText, isSchema7)
                Case "vspdmindemand"
                    VSpdMinDemand = DecodeText(en.InnerText, isSchema7)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = DecodeText(en.InnerText, isSchema7)
                Case "vspdrotdir"
                    VSpdRotDir = DecodeText(en.InnerText, isSchema7)
                Case "lsflag"
                    lsFlag = DecodeText(en.InnerText, isSchema7)
                Case "labeldesign"
                    ' Before schema 12, the label text is always decoded as if encoded, whatever
                    ' isSchema7 says. Only a top-level DrawablePicture node (any case) is patched.
                    ' Each DrawableBarcode child whose text mentions neither datamatrix nor qrcode
                    ' gets PaddingLeft and PaddingRight elements of 10.
                    If schemaVersion < 12 Then
                        tempStr = DecodeText(en.InnerText, True)
                        If tempStr = "" Then
                            EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim myDoc As New Xml.XmlDocument
                            ' If the decoded text is not well-formed XML, LoadXml throws
                            ' XmlException, which stops the rest of the load.
                            myDoc.LoadXml(tempStr)
                            For Each myChild As Xml.XmlNode In myDoc.ChildNodes
                                If myChild.Name.ToLower = "drawablepicture" Then
                                    For Each drawablePictureChild As Xml.XmlNode In myChild
                                        If drawablePictureChild.Name.ToLower = "drawablebarcode" AndAlso Not (drawablePictureChild.InnerText.ToLower.Contains("datamatrix") OrElse _
                                                                                                              drawablePictureChild.InnerText.ToLower.Contains("qrcode")) Then
                                            Dim paddingLeft As Xml.XmlNode = myDoc.CreateElement("PaddingLeft")
                                            ' The integer 10 is converted implicitly to the text
                                            ' "10".
                                            paddingLeft.InnerText = 10
                                            drawablePictureChild.AppendChild(paddingLeft)
                                            ' The same variable is reused, but CreateElement makes
                                            ' a separate PaddingRight node.
                                            paddingLeft = myDoc.CreateElement("PaddingRight")
                                            paddingLeft.InnerText = 10
                                            drawablePictureChild.AppendChild(paddingLeft)
                                        End If
                                    Next
                                End If
                            Next
                            ' The patched document goes through the plain ReportDefinition setter,
                            ' not the encoded one, because it is already decoded.
                            EE.Label.ReportDefinition = myDoc.OuterXml
                        End If
                    Else
                        ' From schema 12 on, the text is already in encoded form and is stored as
                        ' it is.
                        EE.Label.EncodedReportDefinition = en.InnerText
                    End If
                Case "labeldistdesign"
                    EE.LabelDistributor.EncodedReportDefinition = en.InnerText
                Case "overrides"
                    ' Overrides are appended to mOverrides without clearing it first, so loading
                    ' twice into one instance doubles them. Children other than override are
                    ' ignored.
                    For Each xmlE As Xml.XmlNode In en.ChildNodes
                        Select Case xmlE.Name.ToLower
                            Case "override"
                                Dim nO As New Override
                                For Each xmlOv As Xml.XmlNode In xmlE.ChildNodes
                                    Select Case xmlOv.Name.ToLower
                                        Case "attribname"
                                            nO.AttribName = DecodeText(xmlOv.InnerText, isSchema7)
                                        Case "attribvalue"
                                            nO.AttribValue = DecodeText(xmlOv.InnerText, isSchema7)
                                    End Select
                                Next
                                ' Each override element adds one entry. If attribname or
                                ' attribvalue is missing, that member is left as a new Override
                                ' has it.
                                mOverrides.Add(nO)
                        End Select
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Copies the memory image into the string fields. Enum values become their enum names through
    ''' Enum.GetName, numbers become text in numberFormatEnUS, and Booleans become "True" or
    ''' "False". Enum.GetName returns Nothing for a value with no named member, and WriteToEE's
    ''' empty checks then skip that field.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        Me.OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), m_EE.OpMode)
        Me.HorsePower = System.Enum.GetName(GetType(UserMemory.HP), m_EE.Horsepower)
        Me.Input = System.Enum.GetName(GetType(UserMemory.Ctl_Voltage), m_EE.ControlPowerSource)
        Me.Output = System.Enum.GetName(GetType(UserMemory.Output_Mode), m_EE.OutputState)
        Me.BrakingOption = m_EE.BrakingOption.ToString()
        Me.t1OnSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T1))
        Me.t2OnSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T2))
        Me.t3OnSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T3))
        Me.t4OnSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T4))
        Me.t5OnSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T5))
        Me.t1OffSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T1))
        Me.t2OffSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T2))
        Me.t3OffSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T3))
        Me.t4OffSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T4))
        Me.t5OffSlew = System.Enum.GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T5))
        ' The delay members are reached through myEE, the UserMemoryX13 view of m_EE, unlike the
        ' slew and demand members beside them.
        Me.MaxOffDelay = myEE.MaxOffDelay.ToString(numberFormatEnUS)
        Me.t1OnDelay = myEE.OnDelay(UserMemory.Tap.T1).ToString(numberFormatEnUS)
        Me.t2OnDelay = myEE.OnDelay(UserMemory.Tap.T2).ToString(numberFormatEnUS)
        Me.t3OnDelay = myEE.OnDelay(UserMemory.Tap.T3).ToString(numberFormatEnUS)
        Me.t4OnDelay = myEE.OnDelay(UserMemory.Tap.T4).ToString(numberFormatEnUS)
        Me.t5OnDelay = myEE.OnDelay(UserMemory.Tap.T5).ToString(numberFormatEnUS)
        Me.t1OffDelay = myEE.OffDelay(UserMemory.Tap.T1).ToString(numberFormatEnUS)
        Me.t2OffDelay = myEE.OffDelay(UserMemory.Tap.T2).ToString(numberFormatEnUS)
        Me.t3OffDelay = myEE.OffDelay(UserMemory.Tap.T3).ToString(numberFormatEnUS)
        Me.t4OffDelay = myEE.OffDelay(UserMemory.Tap.T4).ToString(numberFormatEnUS)
        Me.t5OffDelay = myEE.OffDelay(UserMemory.Tap.T5).ToString(numberFormatEnUS)
        Me.t1Demand = m_EE.Demand(UserMemory.Tap.T1).ToString(numberFormatEnUS)
        Me.t2Demand = m_EE.Demand(UserMemory.Tap.T2).ToString(numberFormatEnUS)
        Me.t3Demand = m_EE.Demand(UserMemory.Tap.T3).ToString(numberFormatEnUS)
        Me.t4Demand = m_EE.Demand(UserMemory.Tap.T4).ToString(numberFormatEnUS)
        Me.t5Demand = m_EE.Demand(UserMemory.Tap.T5).ToString(numberFormatEnUS)
        Me.VSpdMinDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(numberFormatEnUS)
        Me.VSpdMaxDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(numberFormatEnUS)
        Me.t1RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T1))
        Me.t2RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T2))
        Me.t3RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T3))
        Me.t4RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T4))
        Me.t5RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T5))
        Me.VSpdRotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.PWMRotation)
        ' Produces "True" or "False", which WriteToEE's Boolean.TryParse reads back.
        Me.lsFlag = myEE.LowSpeedLimitFlag.ToString
        'New model overrides
        m_Overrides.Clear()
        ' The list is cleared first, so repeated calls do not duplicate entries. Each entry of the
        ' memory's ModelOverrides dictionary becomes one Override, with its value stored via
        ' ToString.
        Dim myDictEnumer As IDictionaryEnumerator = m_EE.ModelOverrides.GetEnumerator
        Do While myDictEnumer.MoveNext
            Dim nO As New Override
            If myDictEnumer.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                ' Cuts MemoryMap.ParameterPrefix off the front of the key, so the prefix followed
                ' by "Foo" becomes "Foo". WriteOverrides adds the prefix back when the prefixed
                ' name exists.
                nO.AttribName = Strings.Right(myDictEnumer.Key.ToString, Len(myDictEnumer.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                nO.AttribName = myDictEnumer.Key.ToString
            End If
            nO.AttribValue = myDictEnumer.Value.ToString
            m_Overrides.Add(nO)
        Loop
    End Sub

    ''' <summary>
    ''' Pushes the string fields into m_EE in a fixed order, then applies overrides. Empty fields
    ''' are skipped, and so is Nothing, which VB compares equal to "". The exception is OpMode,
    ''' which is always written, so an empty or unknown OpMode becomes 5. Bad text, such as "S16" or
    ''' a delay of "abc", throws partway, leaving every earlier setting already written.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        m_EE.OpMode = CType(GetOpMode(Me.OpMode), UserMemory.OperatingMode)
        Dim strVal As String

        ' CFM is honoured only when Constant_CFM_Mode_Allowed is true; otherwise constant speed is
        ' set instead. Any other ContMode leaves both flags as they are.
        Select Case CType(GetContMode(ContMode), UserMemory.RegulationMode)
            Case UserMemory.RegulationMode.CFM
                If m_EE.Constant_CFM_Mode_Allowed Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_Speed_Mode = True
                End If
            Case UserMemory.RegulationMode.SPEED
                m_EE.Constant_Speed_Mode = True
        End Select

        strVal = Me.HorsePower
        ' A non-empty HorsePower must be one of GetHorsePower's names, in any case, or the call
        ' throws.
        If strVal <> "" Then
            m_EE.Horsepower = CType(GetHorsePower(strVal), UserMemory.HP)
        End If

        ' Only "ac" and "dc" change the control source, in any case. Other text is ignored. LCase
        ' returns Nothing for Nothing, which matches no Case, so Input may be Nothing here.
        strVal = LCase(Me.Input)
        Select Case strVal
            Case "ac"
                m_EE.ControlPowerSource = UserMemory.Ctl_Voltage.AC
            Case "dc"
                m_EE.ControlPowerSource = UserMemory.Ctl_Voltage.DC
        End Select

        ' LCase lets the enum names from ReadFromEE, such as Output_ON, match here. Other text
        ' leaves OutputState unchanged.
        strVal = LCase(Me.Output)
        Select Case strVal
            Case "output_off"
                m_EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "output_on"
                m_EE.OutputState = UserMemory.Output_Mode.Output_ON
        End Select

        ' Any non-empty text goes to ParseBoolean. ReadFromEE supplies "True" or "False".
        If Me.BrakingOption <> "" Then m_EE.BrakingOption = ParseBoolean(Me.BrakingOption)

        strVal = Me.t1OnSlew
        If strVal <> "" Then m_EE.SlewOn(UserMemory.Tap.T1) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t2OnSlew
        If strVal <> "" Then m_EE.SlewOn(UserMemory.Tap.T2) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t3OnSlew
        If strVal <> "" Then m_EE.SlewOn(UserMemory.Tap.T3) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t4OnSlew
        If strVal <> "" Then m_EE.SlewOn(UserMemory.Tap.T4) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t5OnSlew
        If strVal <> "" Then m_EE.SlewOn(UserMemory.Tap.T5) = CType(SlewRate(strVal), UserMemory.Slew_Rate)

        strVal = Me.t1OffSlew
        If strVal <> "" Then m_EE.SlewOff(UserMemory.Tap.T1) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t2OffSlew
        If strVal <> "" Then m_EE.SlewOff(UserMemory.Tap.T2) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t3OffSlew
        If strVal <> "" Then m_EE.SlewOff(UserMemory.Tap.T3) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t4OffSlew
        If strVal <> "" Then m_EE.SlewOff(UserMemory.Tap.T4) = CType(SlewRate(strVal), UserMemory.Slew_Rate)
        strVal = Me.t5OffSlew
        If strVal <> "" Then m_EE.SlewOff(UserMemory.Tap.T5) = CType(SlewRate(strVal), UserMemory.Slew_Rate)

        ' Parsed with numberFormatEnUS: "205" gives 205, while "40000", "1.5" and "abc" throw. The
        ' same conversion applies to every delay and demand below.
        strVal = Me.MaxOffDelay
        If strVal <> "" Then myEE.MaxOffDelay = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t1OnDelay
        If strVal <> "" Then myEE.OnDelay(UserMemory.Tap.T1) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t2OnDelay
        If strVal <> "" Then myEE.OnDelay(UserMemory.Tap.T2) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t3OnDelay
        If strVal <> "" Then myEE.OnDelay(UserMemory.Tap.T3) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t4OnDelay
        If strVal <> "" Then myEE.OnDelay(UserMemory.Tap.T4) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t5OnDelay
        If strVal <> "" Then myEE.OnDelay(UserMemory.Tap.T5) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t1OffDelay
        If strVal <> "" Then myEE.OffDelay(UserMemory.Tap.T1) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t2OffDelay
        If strVal <> "" Then myEE.OffDelay(UserMemory.Tap.T2) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t3OffDelay
        If strVal <> "" Then myEE.OffDelay(UserMemory.Tap.T3) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t4OffDelay
        If strVal <> "" Then myEE.OffDelay(UserMemory.Tap.T4) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t5OffDelay
        If strVal <> "" Then myEE.OffDelay(UserMemory.Tap.T5) = Convert.ToInt16(strVal, numberFormatEnUS)

        strVal = Me.t1Demand
        If strVal <> "" Then m_EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t2Demand
        If strVal <> "" Then m_EE.Demand(UserMemory.Tap.T2) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t3Demand
        If strVal <> "" Then m_EE.Demand(UserMemory.Tap.T3) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t4Demand
        If strVal <> "" Then m_EE.Demand(UserMemory.Tap.T4) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.t5Demand
        If strVal <> "" Then m_EE.Demand(UserMemory.Tap.T5) = Convert.ToInt16(strVal, numberFormatEnUS)

        ' For schema versions below 5, LoadProgramNode sets VSpdMinDemand to empty and
        ' VSpdMaxDemand to "255". Such a file therefore changes only the maximum here.
        strVal = Me.VSpdMinDemand
        If strVal <> "" Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = Convert.ToInt16(strVal, numberFormatEnUS)
        strVal = Me.VSpdMaxDemand
        If strVal <> "" Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = Convert.ToInt16(strVal, numberFormatEnUS)

        strVal = Me.t1RotDir
        If strVal <> "" Then m_EE.Rotation(UserMemory.Tap.T1) = CType(RotDir(strVal), UserMemory.Rotation_Direction)
        strVal = Me.t2RotDir
        If strVal <> "" Then m_EE.Rotation(UserMemory.Tap.T2) = CType(RotDir(strVal), UserMemory.Rotation_Direction)
        strVal = Me.t3RotDir
        If strVal <> "" Then m_EE.Rotation(UserMemory.Tap.T3) = CType(RotDir(strVal), UserMemory.Rotation_Direction)
        strVal = Me.t4RotDir
        If strVal <> "" Then m_EE.Rotation(UserMemory.Tap.T4) = CType(RotDir(strVal), UserMemory.Rotation_Direction)
        strVal = Me.t5RotDir
        If strVal <> "" Then m_EE.Rotation(UserMemory.Tap.T5) = CType(RotDir(strVal), UserMemory.Rotation_Direction)

        ' Uses the same CW/CCW mapping as the taps. An empty VSpdRotDir, the old-schema default,
        ' is skipped.
        strVal = Me.VSpdRotDir
        If strVal <> "" Then m_EE.PWMRotation = CType(RotDir(strVal), UserMemory.Rotation_Direction)

        ' The property is passed ByRef, so VB copies it in and writes the result back after
        ' TryParse. TryParse yields False for text it cannot parse, so "yes" clears the flag,
        ' while "true" in any case sets it.
        If Me.lsFlag <> "" Then Boolean.TryParse(Me.lsFlag, DirectCast(m_EE, UserMemoryX13).LowSpeedLimitFlag)

        ' Runs after every field write, so override values are the last written to memory.
        WriteOverrides()

    End Sub

    ''' <summary>
    ''' Writes the generic overrides to the motor
    ''' </summary>
    ''' <remarks>Created 2011-07-18</remarks>
    Public Overridable Sub WriteOverrides()
        ' Skips Nothing entries. Names that the memory does not know are passed over without
        ' error.
        For Each ov As Override In m_Overrides
            If ov Is Nothing Then Continue For
            Dim theValue As String = ov.AttribValue
            Dim theParameter As String = ov.AttribName
            ' If the prefixed name exists it is used, which reverses the prefix stripping in
            ' ReadFromEE; otherwise the bare name is tried.
            If EE.ParameterExist(MemoryMap.ParameterPrefix & theParameter) Then theParameter = MemoryMap.ParameterPrefix & theParameter
            If m_EE.ParameterExist(theParameter) Then
                ' Values are parsed as decimal and masked to the parameter width. For a "B"
                ' parameter, "300" gives 300 And &HFF = 44 and "-1" gives 255; for "W", "70000"
                ' gives 4464. "L" values are stored unmasked. The "B" case parses as Int16 and
                ' throws beyond -32768 to 32767, while unknown sizes parse as Integer.
                Select Case m_EE.GetParameterSize(theParameter)
                    Case "B" : m_EE.ByteValueAt(theParameter) = System.Convert.ToByte(Int16.Parse(theValue, numberFormatEnUS) And &HFF)
                    Case "W" : m_EE.WordValueAt(theParameter) = Integer.Parse(theValue, numberFormatEnUS) And &HFFFF
                    Case "L" : m_EE.LongWordValueAt(theParameter) = Int64.Parse(theValue, numberFormatEnUS)
                    Case Else : m_EE.ByteValueAt(theParameter) = System.Convert.ToByte(Integer.Parse(theValue, numberFormatEnUS) And &HFF)
                End Select
                ' A parameter is marked as overridden only for names that exist, and only after
                ' its value has been written.
                m_EE.Override(theParameter) = True
            End If
        Next
    End Sub

#End Region

End Class
