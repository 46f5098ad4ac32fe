' Holds one CR142 Lorrovex motor program's settings as strings in the keyed table m_fields and
' converts them between three forms: a user-memory object (EE), a motorProgram XML element, and
' the string properties a grid displays. ReadFromEE turns the memory object's numeric settings
' into enum names and invariant-format numbers. WriteToEE parses those strings back through the
' private lookup functions and writes them into the memory object, then applies the overrides
' list. GetXML serializes the fields, passing values through UserMemory.Encode from schema version
' 7 on. LoadProgramNode reads them back after first filling defaults for tags that older schema
' versions lack. Each string property reads and writes m_fields under a key that InitFields adds,
' so InitFields has to run before any property is touched.
Imports System.Xml
Imports System.Text
Imports ECM_Logger.CL_Logger

''' <summary>
''' Model for the CR142 Lorrovex product, built on ECM_Model and backed by a UserMemoryCR142Lorrovex
''' memory object. ReadFromEE and WriteToEE both depend on that concrete memory type for the speed
''' range.
''' </summary>
Public Class ECM_Model_CR142_Lorrovex
    Inherits ECM_Model

    ''' <summary>
    ''' Creates a new ECM Model of the type mapped in the BIN file at MapPath
    ''' </summary>
    ''' <param name="MapPath">Full pat to BIN file containing motor program</param>
    Public Sub New(ByVal MapPath As String)
        ' The chained constructor already does the load-flag check and InitFields once, using an
        ' empty path. The check below calls LoadMPTsAndGroups with the real MapPath only if both
        ' flags are still False after that first call.
        Me.New(New UserMemoryCR142Lorrovex(MapPath))

        ' Uses And rather than AndAlso, so both flags are always evaluated. Loading happens only
        ' when neither the MPTs nor the groups are loaded; if exactly one of them is loaded,
        ' nothing is reloaded here.
        If m_mptsLoaded = False And m_groupsLoaded = False Then
            LoadMPTsAndGroups(MapPath)
        End If

        ' Calling InitFields again clears m_fields and re-adds every key with an empty value, so
        ' the table ends in its default state however the chained constructor left it.
        InitFields()
    End Sub

    ''' <summary>
    ''' Creates a new ECM Model from the provided model object
    ''' </summary>
    ''' <param name="EE"></param>
    Public Sub New(ByVal EE As UserMemoryCR142Lorrovex)
        ' No file path is known in this constructor, so an empty string is passed to
        ' LoadMPTsAndGroups. Loading also happens before m_EE is assigned, so it runs while this
        ' instance has no memory object yet.
        If m_mptsLoaded = False And m_groupsLoaded = False Then
            LoadMPTsAndGroups("")
        End If

        ' From here on, the EE property used by ReadFromEE, WriteToEE and GetXML works on this
        ' object. The DirectCast and CType calls in those methods rely on it being a
        ' UserMemoryCR142Lorrovex.
        m_EE = EE
        ' The field table must be filled before any property getter runs, because each getter
        ' indexes m_fields by a fixed key.
        InitFields()
    End Sub

    ''' <summary>
    ''' Initializes the field collection with default fields for 
    ''' displaying in DataGridView control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitFields()
        ' Clearing first means a second call, such as the one made by the path constructor, starts
        ' from an empty table instead of adding keys that already exist.
        m_fields.Clear()
        ' Keys are lowercase and must match the literal strings in the property accessors exactly.
        ' Renaming a key means changing its accessor too, and the matching XML tag handling in
        ' GetXML and LoadProgramNode.
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("braking", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("input", String.Empty)
        m_fields.Add("inputvoltage", String.Empty)
        m_fields.Add("output", String.Empty)
        ' Taps 0 through 8 each get the same four keys: on slew, off slew, demand and rotation
        ' direction. That makes 36 tap keys out of the 46 in the table.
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
        ' The three vspd keys back the VSpdMinDemand, VSpdMaxDemand and VSpdRotDir members that
        ' GetXML, LoadProgramNode, ReadFromEE and WriteToEE read and write.
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("pwmsignalrange", String.Empty)
    End Sub

    ''' <summary>
    ''' Control input dropdown choice
    ''' </summary>
    Public Property Input As String
        Get
            ' ReadFromEE fills this with a Ctl_Voltage enum name. WriteToEE lowercases it and acts
            ' only on "ac" or "dc"; any other text leaves EE.ControlPowerSource unchanged.
            Return m_fields("input")
        End Get
        Set(ByVal value As String)
            m_fields("input") = value
        End Set
    End Property

    ''' <summary>
    ''' Input range dropdown choice
    ''' </summary>
    Public Property InputVoltage As String
        Get
            ' ReadFromEE fills this with a Ctl_Voltage_Level enum name, but WriteToEE does not
            ' read it. That method sets the level from the program voltage text instead.
            Return m_fields("inputvoltage")
        End Get
        Set(ByVal value As String)
            m_fields("inputvoltage") = value
        End Set
    End Property

    ''' <summary>
    ''' Output configuration dropdown choice
    ''' </summary>
    Public Property Output As String
        Get
            ' WriteToEE matches this case-insensitively against "output_off" and "output_on". Any
            ' other value, including empty, leaves EE.OutputState as it was.
            Return m_fields("output")
        End Get
        Set(ByVal value As String)
            m_fields("output") = value
        End Set
    End Property

    ''' <summary>
    ''' Braking option dropdown choice
    ''' </summary>
    Public Property BrakingOption As String
        Get
            ' After ReadFromEE this holds Boolean.ToString text, "True" or "False". WriteToEE
            ' turns it back into a Boolean through ECM_Model.ParseBoolean.
            Return m_fields("braking")
        End Get
        Set(ByVal value As String)
            m_fields("braking") = value
        End Set
    End Property

    ''' <summary>
    ''' O-0 slew field
    ''' </summary>
    Public Property t0OnSlew As String
        Get
            ' Holds a Slew_Rate enum name. WriteToEE requires one of "S0" to "S15" with exact
            ' case, or SlewRate throws; an empty value is skipped.
            Return m_fields("t0onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t0onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-0 off slew field
    ''' </summary>
    Public Property t0OffSlew As String
        Get
            Return m_fields("t0offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t0offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-0 demand field
    ''' </summary>
    Public Property t0Demand As String
        Get
            ' Holds an integer formatted with numberFormatEnUS. WriteToEE parses it with
            ' Convert.ToInt16, so text that is not a whole number or lies outside -32768 to 32767
            ' makes WriteToEE throw.
            Return m_fields("t0demand")
        End Get
        Set(ByVal value As String)
            m_fields("t0demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-0 rotation direction
    ''' </summary>
    Public Property t0RotDir As String
        Get
            ' Must be exactly "CW" or "CCW" when non-empty, because WriteToEE passes it to RotDir,
            ' which throws on anything else.
            Return m_fields("t0rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t0rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-1 slew field
    ''' </summary>
    Public Property t1OnSlew As String
        Get
            Return m_fields("t1onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t1onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-1 off slew field
    ''' </summary>
    Public Property t1OffSlew As String
        Get
            Return m_fields("t1offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t1offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-1 demand field
    ''' </summary>
    Public Property t1Demand As String
        Get
            Return m_fields("t1demand")
        End Get
        Set(ByVal value As String)
            m_fields("t1demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-2 slew field
    ''' </summary>
    Public Property t2OnSlew As String
        Get
            Return m_fields("t2onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t2onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-2 off slew field
    ''' </summary>
    Public Property t2OffSlew As String
        Get
            Return m_fields("t2offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t2offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-2 demand field
    ''' </summary>
    Public Property t2Demand As String
        Get
            Return m_fields("t2demand")
        End Get
        Set(ByVal value As String)
            m_fields("t2demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-2 rotation direction
    ''' </summary>
    Public Property t2RotDir As String
        Get
            Return m_fields("t2rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t2rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-3 slew field
    ''' </summary>
    Public Property t3OnSlew As String
        Get
            Return m_fields("t3onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t3onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-3 off slew field
    ''' </summary>
    Public Property t3OffSlew As String
        Get
            Return m_fields("t3offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t3offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-3 demand field
    ''' </summary>
    Public Property t3Demand As String
        Get
            Return m_fields("t3demand")
        End Get
        Set(ByVal value As String)
            m_fields("t3demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-3 rotation direction
    ''' </summary>
    Public Property t3RotDir As String
        Get
            Return m_fields("t3rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t3rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-4 slew field
    ''' </summary>
    Public Property t4OnSlew As String
        Get
            Return m_fields("t4onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t4onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-4 off slew field
    ''' </summary>
    Public Property t4OffSlew As String
        Get
            Return m_fields("t4offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t4offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-4 demand field
    ''' </summary>
    Public Property t4Demand As String
        Get
            Return m_fields("t4demand")
        End Get
        Set(ByVal value As String)
            m_fields("t4demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-4 rotation direction
    ''' </summary>
    Public Property t4RotDir As String
        Get
            Return m_fields("t4rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t4rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-5 slew field
    ''' </summary>
    Public Property t5OnSlew As String
        Get
            Return m_fields("t5onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t5onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-5 off slew field
    ''' </summary>
    Public Property t5OffSlew As String
        Get
            Return m_fields("t5offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t5offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-5 demand field
    ''' </summary>
    Public Property t5Demand As String
        Get
            Return m_fields("t5demand")
        End Get
        Set(ByVal value As String)
            m_fields("t5demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-5 rotation direction
    ''' </summary>
    Public Property t5RotDir As String
        Get
            Return m_fields("t5rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t5rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-6 slew field
    ''' </summary>
    Public Property t6OnSlew As String
        Get
            Return m_fields("t6onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t6onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-6 off slew field
    ''' </summary>
    Public Property t6OffSlew As String
        Get
            Return m_fields("t6offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t6offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-6 demand field
    ''' </summary>
    Public Property t6Demand As String
        Get
            Return m_fields("t6demand")
        End Get
        Set(ByVal value As String)
            m_fields("t6demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-6 rotation direction
    ''' </summary>
    Public Property t6RotDir As String
        Get
            Return m_fields("t6rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t6rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-7 slew field
    ''' </summary>
    Public Property t7OnSlew As String
        Get
            Return m_fields("t7onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t7onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-7 off slew field
    ''' </summary>
    Public Property t7OffSlew As String
        Get
            Return m_fields("t7offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t7offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-7 demand field
    ''' </summary>
    Public Property t7Demand As String
        Get
            Return m_fields("t7demand")
        End Get
        Set(ByVal value As String)
            m_fields("t7demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-7 rotation direction
    ''' </summary>
    Public Property t7RotDir As String
        Get
            Return m_fields("t7rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t7rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' O-8 slew field
    ''' </summary>
    Public Property t8OnSlew As String
        Get
            Return m_fields("t8onslew")
        End Get
        Set(ByVal value As String)
            m_fields("t8onslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-8 off slew field
    ''' </summary>
    Public Property t8OffSlew As String
        Get
            Return m_fields("t8offslew")
        End Get
        Set(ByVal value As String)
            m_fields("t8offslew") = value
        End Set
    End Property

    ''' <summary>
    ''' O-8 demand field
    ''' </summary>
    Public Property t8Demand As String
        Get
            Return m_fields("t8demand")
        End Get
        Set(ByVal value As String)
            m_fields("t8demand") = value
        End Set
    End Property

    ''' <summary>
    ''' O-8 rotation direction
    ''' </summary>
    Public Property t8RotDir As String
        Get
            Return m_fields("t8rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t8rotdir") = value
        End Set
    End Property

    ''' <summary>
    ''' WriteToEE lowercases this and writes only "low" or "high" to the memory object.
    ''' LoadProgramNode sets "Low" as the default for schema versions below 8.
    ''' </summary>
    Public Property SpeedRange As String
        Get
            Return m_fields("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields("speedrange") = value
        End Set
    End Property

    ''' <summary>
    ''' LoadProgramNode defaults this to "Low" for schema versions below 8, and GetXML writes it out
    ''' like the other fields.
    ''' </summary>
    Public Property PWMSignalRange As String
        Get
            Return m_fields("pwmsignalrange")
        End Get
        Set(ByVal value As String)
            m_fields("pwmsignalrange") = value
        End Set
    End Property

    ''' <summary>
    ''' Converts a slew name to its number by exact, case-sensitive match. For example, "S12" gives
    ''' 12, while "s12" or "S12 " falls to the exception. WriteToEE skips empty strings before
    ''' calling, so an empty field never reaches this function from there.
    ''' </summary>
    Private Function SlewRate(ByVal strSlew As String) As Short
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
                ' An unmatched name throws out of WriteToEE partway through, and the memory writes
                ' made before this call stay applied.
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' "CW" gives 0 and "CCW" gives 1, by exact case-sensitive match. Lowercase "ccw" throws.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Select Case strRot
            Case "CW"
                Return Convert.ToInt16(0)
            Case "CCW"
                Return Convert.ToInt16(1)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' The input is upper-cased first, so "oneHalf" and "ONEHALF" both give 4. An unlisted name
    ''' throws. A Nothing argument never reaches here from WriteToEE, because VB's string comparison
    ''' treats Nothing as equal to "", so the empty check there skips it.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short
        Select Case strHP.ToUpper
            Case "ONEFIFTH"
                Return Convert.ToInt16(1)
            Case "ONETHIRD"
                Return Convert.ToInt16(3)
            Case "ONEHALF"
                Return Convert.ToInt16(4)
            Case "THREEQUARTER"
                Return Convert.ToInt16(5)
            Case "THREEQUARTERSPECIAL"
                Return Convert.ToInt16(21)
            Case "ONE"
                Return Convert.ToInt16(6)
            Case "ONEFIFTHSPECIAL"
                Return Convert.ToInt16(17)
            Case "ONETHIRDSPECIAL"
                Return Convert.ToInt16(19)
            Case "ONEHALFSPECIAL"
                Return Convert.ToInt16(20)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Unlike SlewRate, this never throws: any unlisted text, including empty, falls back to 1, the
    ''' same code as "TSTAT". The match is case-sensitive, so "pwm" gives 1, not 0.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Select Case strOpMode
            Case "AUTOSWITCH"
                Return Convert.ToInt16(3)
            Case "TSTAT"
                Return Convert.ToInt16(1)
            Case "PWM"
                Return Convert.ToInt16(0)
            Case "SERIAL"
                Return Convert.ToInt16(2)
            Case Else
                Return Convert.ToInt16(1)
        End Select
    End Function

    ''' <summary>
    ''' Unlisted text, including empty, falls back to 2, the same code as "SPEED".
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Short
        Select Case strContMode
            Case "SPEED" : Return Convert.ToInt16(2)
            Case "CFM" : Return Convert.ToInt16(1)
            Case Else
                Return Convert.ToInt16(2)
        End Select
    End Function


    ''' <summary>
    ''' Appends a single element line to strXML, which is passed ByRef. For example, ("notes",
    ''' "abc", 2) appends two spaces, then &lt;notes&gt;abc&lt;/notes&gt; and CRLF. The value is
    ''' escaped for XML before it is concatenated.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0)
        ' With IndentSpaces 0 the loop runs from 0 to -1, so it makes no iterations. A negative
        ' count also adds no spaces.
        For i As Short = 0 To IndentSpaces - 1
            strXML = strXML & " "
        Next
        ' Only the value is escaped; pName is inserted as given, so callers must pass a valid
        ' element name.
        strXML = strXML & "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbCrLf
    End Sub

    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            ' A fixed value for this model type.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Builds one motorProgram element as indented text. SchemaVer picks plain or encoded values.
    ''' When MotorProgramName is non-empty and equals MdlName, the current user and time are stamped
    ''' in place of the stored editor data.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim strRtn As String = String.Empty
        Dim cnt As Short
        Dim strUserName As String = String.Empty, strIndent As String = String.Empty
        Dim p As Override
        Dim i As Short

        ' The indent string is built once for the hand-written tags. Child lines get IndentSpaces
        ' + 2 through XMLLine.
        For i = 0 To IndentSpaces - 1
            strIndent = strIndent & " "
        Next
        ' Chr(34) is the double-quote character. The name goes through SecurityElement.Escape, so
        ' ID 5 with MdlName A&B gives <motorProgram id="5" name="A&amp;B">.
        strRtn = strIndent & "<motorProgram id=" & Chr(34) & ID.ToString & Chr(34) & " name=" & Chr(34) & System.Security.SecurityElement.Escape(MdlName) & Chr(34) & ">" & vbCrLf

        'Add publication status flag
        Select Case PublicationStatus
            ' A PublicationStatus outside these five values writes no publicationStatus line at
            ' all.
            Case PubState.Undefined
                XMLLine(strRtn, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case PubState.Deleted
                XMLLine(strRtn, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case PubState.Published
                XMLLine(strRtn, "publicationStatus", "Published", IndentSpaces + 2)
            Case PubState.Current
                XMLLine(strRtn, "publicationStatus", "Current", IndentSpaces + 2)
            Case PubState.Archived
                XMLLine(strRtn, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select

        ' Any exception from reading Environment.UserName is swallowed. The Finally block then
        ' substitutes "Unknown", and it does the same when the name comes back empty.
        Try
            strUserName = ""
            strUserName = Environment.UserName
        Catch ex As System.Exception
        Finally
            If strUserName = "" Then strUserName = "Unknown"
        End Try

        ' Uses And, so MdlName is compared even when MotorProgramName is empty; the outcome is the
        ' same either way. Only a caller that passes this model's own name gets the live user and
        ' time. Other callers keep the stored Editor and LastEdited, with the current time in
        ' invariant culture as the fallback.
        If MotorProgramName <> "" And MdlName = MotorProgramName Then
            XMLLine(strRtn, "editedBy", strUserName, IndentSpaces + 2)
            XMLLine(strRtn, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(strRtn, "editedBy", Editor, IndentSpaces + 2)
            If LastEdited <> Nothing Then
                XMLLine(strRtn, "lastEdited", LastEdited, IndentSpaces + 2)
            Else
                XMLLine(strRtn, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
            End If
        End If
        XMLLine(strRtn, "notes", Notes, IndentSpaces + 2)
        XMLLine(strRtn, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(strRtn, "rpnbr", RPartNumber, IndentSpaces + 2)
        ' The checksum element is always written as the literal "0". It does not use the Checksum
        ' value that LoadProgramNode reads back in.
        XMLLine(strRtn, "checksum", "0", IndentSpaces + 2)
        XMLLine(strRtn, "horsepower", HorsePower, IndentSpaces + 2)
        ' The schema-7 threshold must match the one in LoadProgramNode, which picks DecodeText's
        ' encoded flag with the same comparison. Changing one without the other would misread
        ' saved files.
        If SchemaVer < 7 Then
            XMLLine(strRtn, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            XMLLine(strRtn, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If
        ' Written with Guid.ToString. LoadProgramNode reads it back with New Guid(text), so the
        ' two formats have to stay compatible.
        XMLLine(strRtn, "guid", EE.GUID_ee.ToString, IndentSpaces + 2)
        ' The program voltage is written raw at every schema version, and LoadProgramNode reads it
        ' raw. In WriteToEE this text decides the input voltage level.
        XMLLine(strRtn, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)
        If SchemaVer < 7 Then 'Encoding was changed with Schema ver 7
            ' Element order does not matter when reading back, because LoadProgramNode dispatches
            ' on each child's name. Adding a field still means adding it here, in the encoded
            ' branch below, and in LoadProgramNode's Select Case.
            XMLLine(strRtn, "braking", BrakingOption, IndentSpaces + 2)
            XMLLine(strRtn, "speedRange", SpeedRange, IndentSpaces + 2)
            XMLLine(strRtn, "input", Input, IndentSpaces + 2)
            XMLLine(strRtn, "inputVoltage", InputVoltage, IndentSpaces + 2)
            XMLLine(strRtn, "output", Output, IndentSpaces + 2)
            XMLLine(strRtn, "t0OnSlew", t0OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t0OffSlew", t0OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t0Demand", t0Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t0RotDir", t0RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t1OnSlew", t1OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t1OffSlew", t1OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t1Demand", t1Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t1RotDir", t1RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t2OnSlew", t2OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t2OffSlew", t2OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t2Demand", t2Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t2RotDir", t2RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t3OnSlew", t3OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t3OffSlew", t3OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t3Demand", t3Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t3RotDir", t3RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t4OnSlew", t4OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t4OffSlew", t4OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t4Demand", t4Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t4RotDir", t4RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t5OnSlew", t5OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t5OffSlew", t5OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t5Demand", t5Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t5RotDir", t5RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t6OnSlew", t6OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t6OffSlew", t6OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t6Demand", t6Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t6RotDir", t6RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t7OnSlew", t7OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t7OffSlew", t7OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t7Demand", t7Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t7RotDir", t7RotDir, IndentSpaces + 2)
            XMLLine(strRtn, "t8OnSlew", t8OnSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t8OffSlew", t8OffSlew, IndentSpaces + 2)
            XMLLine(strRtn, "t8Demand", t8Demand, IndentSpaces + 2)
            XMLLine(strRtn, "t8RotDir", t8RotDir, IndentSpaces + 2)
            ' The variable-speed values are written as stored. After loading a schema below 5 the
            ' minimum and rotation are empty, so they come out as empty elements.
            XMLLine(strRtn, "VSpdMinDemand", VSpdMinDemand, IndentSpaces + 2)
            XMLLine(strRtn, "VSpdMaxDemand", VSpdMaxDemand, IndentSpaces + 2)
            XMLLine(strRtn, "VSpdRotDir", VSpdRotDir, IndentSpaces + 2)
            XMLLine(strRtn, "PWMSignalRange", PWMSignalRange, IndentSpaces + 2)
        Else 'Encoding was changed with Schema ver 7
            ' This branch mirrors the plain branch element for element, with each value passed
            ' through UserMemory.Encode. HorsePower and the program voltage stay unencoded in both
            ' branches.
            XMLLine(strRtn, "braking", UserMemory.Encode(BrakingOption), IndentSpaces + 2)
            XMLLine(strRtn, "speedRange", UserMemory.Encode(SpeedRange), IndentSpaces + 2)
            XMLLine(strRtn, "input", UserMemory.Encode(Input), IndentSpaces + 2)
            XMLLine(strRtn, "inputVoltage", UserMemory.Encode(InputVoltage), IndentSpaces + 2)
            XMLLine(strRtn, "output", UserMemory.Encode(Output), IndentSpaces + 2)
            XMLLine(strRtn, "t0OnSlew", UserMemory.Encode(t0OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t0OffSlew", UserMemory.Encode(t0OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t0Demand", UserMemory.Encode(t0Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t0RotDir", UserMemory.Encode(t0RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t1OnSlew", UserMemory.Encode(t1OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t1OffSlew", UserMemory.Encode(t1OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t1Demand", UserMemory.Encode(t1Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t1RotDir", UserMemory.Encode(t1RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t2OnSlew", UserMemory.Encode(t2OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t2OffSlew", UserMemory.Encode(t2OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t2Demand", UserMemory.Encode(t2Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t2RotDir", UserMemory.Encode(t2RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t3OnSlew", UserMemory.Encode(t3OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t3OffSlew", UserMemory.Encode(t3OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t3Demand", UserMemory.Encode(t3Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t3RotDir", UserMemory.Encode(t3RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t4OnSlew", UserMemory.Encode(t4OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t4OffSlew", UserMemory.Encode(t4OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t4Demand", UserMemory.Encode(t4Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t4RotDir", UserMemory.Encode(t4RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t5OnSlew", UserMemory.Encode(t5OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t5OffSlew", UserMemory.Encode(t5OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t5Demand", UserMemory.Encode(t5Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t5RotDir", UserMemory.Encode(t5RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t6OnSlew", UserMemory.Encode(t6OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t6OffSlew", UserMemory.Encode(t6OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t6Demand", UserMemory.Encode(t6Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t6RotDir", UserMemory.Encode(t6RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t7OnSlew", UserMemory.Encode(t7OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t7OffSlew", UserMemory.Encode(t7OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t7Demand", UserMemory.Encode(t7Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t7RotDir", UserMemory.Encode(t7RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "t8OnSlew", UserMemory.Encode(t8OnSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t8OffSlew", UserMemory.Encode(t8OffSlew), IndentSpaces + 2)
            XMLLine(strRtn, "t8Demand", UserMemory.Encode(t8Demand), IndentSpaces + 2)
            XMLLine(strRtn, "t8RotDir", UserMemory.Encode(t8RotDir), IndentSpaces + 2)
            XMLLine(strRtn, "VSpdMinDemand", UserMemory.Encode(VSpdMinDemand), IndentSpaces + 2)
            XMLLine(strRtn, "VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand), IndentSpaces + 2)
            XMLLine(strRtn, "VSpdRotDir", UserMemory.Encode(VSpdRotDir), IndentSpaces + 2)
            XMLLine(strRtn, "PWMSignalRange", UserMemory.Encode(PWMSignalRange), IndentSpaces + 2)
        End If
        ' Both label designs are written as their encoded report definitions at every schema
        ' version. LoadProgramNode assigns that text straight back for schema 12 and above.
        XMLLine(strRtn, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(strRtn, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)

        ' The overrides block opens at the same indent as motorProgram. The inner tags are
        ' hand-indented by four extra spaces, and whitespace has no effect on how LoadProgramNode
        ' reads them.
        strRtn &= strIndent & "<overrides>" & vbCrLf
        ' The count is converted to Short, so the loop bound is limited to 32767 entries. With no
        ' overrides the loop runs zero times and the result is an empty overrides element.
        For cnt = 0 To Convert.ToInt16(mOverrides.Count) - 1
            strRtn &= strIndent & "    <override>" & vbCrLf
            p = mOverrides(cnt)
            ' Attribute names and values follow the same schema-7 encoding switch as the main
            ' fields, matching LoadProgramNode's DecodeText calls for attribname and attribvalue.
            If SchemaVer < 7 Then 'Encoding was changed with Schema ver 7
                XMLLine(strRtn, "attribName", p.AttribName, IndentSpaces + 4)
                XMLLine(strRtn, "attribValue", p.AttribValue, IndentSpaces + 4)
            Else 'Encoding was changed with Schema ver 7
                XMLLine(strRtn, "attribName", UserMemory.Encode(p.AttribName), IndentSpaces + 4)
                XMLLine(strRtn, "attribValue", UserMemory.Encode(p.AttribValue), IndentSpaces + 4)
            End If
            strRtn &= strIndent & "    </override>" & vbCrLf
        Next
        strRtn &= strIndent & "</overrides>" & vbCrLf

        strRtn &= strIndent & "</motorProgram>" & vbCrLf
        ' The returned text already ends with CRLF, so callers can concatenate several programs
        ' directly.
        Return strRtn
    End Function

    ''' <summary>
    ''' Defaults for tags that older schemas lack are set first, then the child loop overwrites them
    ''' with any tag actually present. That order lets a present tag win over its default.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        Dim encoded As Boolean = False

        'Fill-in default values for new first tags for schema version less than 1
        If schemaVersion < 1 Then
            ' Stores the enum name of TSTAT as text, the same form ReadFromEE produces for OpMode.
            Me.OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If

        'Fill-in guid value for schema version 1
        If schemaVersion < 2 Then
            ' Files below schema 2 carry no guid element, so a fresh one is generated here. A guid
            ' element found later in the loop still replaces it.
            Me.EE.GUID_ee = Guid.NewGuid
        End If

        'Clear label design for schema version less than 3
        If schemaVersion < 3 Then
            ' The voltage "any" does not contain "460", so a later WriteToEE call on such a
            ' program selects Ctl_Voltage_Level.High.
            Me.EE.ProgramExpectedVoltage(True, "") = "any"
            Me.EE.Label.ReportDefinition = ""
        End If

        'Set braking option default to true for schema version < 4
        If schemaVersion < 4 Then
            ' This sets the memory object's flag directly, not the BrakingOption string field; a
            ' braking element found in the loop sets the field.
            Me.EE.BrakingOption = True
        End If

        'Set variable speed defaults for schema version < 5
        If schemaVersion < 5 Then
            ' With these defaults WriteToEE skips the empty minimum and rotation, and writes 255
            ' as the maximum PWM demand.
            VSpdMinDemand = ""
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If

        'Set IsEncoded flag
        If schemaVersion < 7 Then
            ' Before schema 7 the values were stored as plain text, so DecodeText is told not to
            ' decode them.
            encoded = False
        Else
            encoded = True
        End If

        'Set CR142 default values
        If schemaVersion < 8 Then
            ' For taps 5 to 8 only the rotation gets a value. WriteToEE skips the empty slew and
            ' demand fields, so it changes just the rotation for these taps: CCW, written as 1.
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

        'Create empty label distributor report definition
        If schemaVersion < 10 Then
            ' Files below schema 10 have no labeldistdesign element, so the distributor label
            ' starts empty.
            Me.EE.LabelDistributor.ReportDefinition = ""
        End If

        'Set oempartnumber to empty string if upgrading from XML format less than 11
        If schemaVersion < 11 Then
            ' Files below schema 11 have no oemprtnbr element, so the part number is cleared
            ' rather than left from a previous load.
            Me.OEMPartNumber = ""
        End If

        Dim child As XmlNode
        ' Child names are lowercased, so tag case does not matter. Unlisted tags are ignored. A
        ' repeated tag keeps the value that comes last, except overrides, which append each time.
        For Each child In element.ChildNodes
            Select Case child.Name.ToLower
                Case "publicationstatus"
                    Me.PublicationStatus = GetPublicationStatus(child.InnerText)
                Case "editedby"
                    Me.Editor = child.InnerText
                Case "lastedited"
                    ' Stored as the raw text from the file; it is not parsed as a date here.
                    Me.LastEdited = child.InnerText
                Case "notes"
                    Me.Notes = child.InnerText
                Case "oemprtnbr"
                    Me.OEMPartNumber = child.InnerText
                Case "rpnbr"
                    Me.RPartNumber = child.InnerText
                Case "checksum"
                    Me.Checksum = child.InnerText
                Case "horsepower"
                    ' Horsepower is read raw at every schema version, matching GetXML, which never
                    ' encodes it.
                    Me.HorsePower = child.InnerText
                Case "operatingmode"
                    ' DecodeText gets the schema-dependent flag, so the same method reads both
                    ' plain and encoded files.
                    Me.OpMode = DecodeText(child.InnerText, encoded)
                Case "guid"
                    ' New Guid throws FormatException on malformed text. That aborts the load, and
                    ' the fields already assigned from earlier tags keep their new values.
                    Me.EE.GUID_ee = New Guid(child.InnerText)
                Case "pgmvolts"
                    ' Read raw, matching GetXML, which never encodes the program voltage.
                    Me.EE.ProgramExpectedVoltage(True, "") = child.InnerText
                Case "braking"
                    Me.BrakingOption = DecodeText(child.InnerText, encoded)
                Case "speedrange"
                    Me.SpeedRange = DecodeText(child.InnerText, encoded)
                Case "input"
                    Me.Input = DecodeText(child.InnerText, encoded)
                Case "inputvoltage"
                    Me.InputVoltage = DecodeText(child.InnerText, encoded)
                Case "output"
                    Me.Output = DecodeText(child.InnerText, encoded)

                Case "t0onslew"
                    Me.t0OnSlew = DecodeText(child.InnerText, encoded)
                Case "t0offslew"
                    Me.t0OffSlew = DecodeText(child.InnerText, encoded)
                Case "t0demand"
                    Me.t0Demand = DecodeText(child.InnerText, encoded)
                ' A t0torque tag fills the same demand field as t0demand. If a file has both,
                ' whichever appears later wins.
                Case "t0torque"
                    Me.t0Demand = DecodeText(child.InnerText, encoded)
                Case "t0rotdir"
                    Me.t0RotDir = DecodeText(child.InnerText, encoded)

                Case "t1onslew"
                    Me.t1OnSlew = DecodeText(child.InnerText, encoded)
                Case "t1offslew"
                    Me.t1OffSlew = DecodeText(child.InnerText, encoded)
                Case "t1demand"
                    Me.t1Demand = DecodeText(child.InnerText, encoded)
                Case "t1torque"
                    Me.t1Demand = DecodeText(child.InnerText, encoded)
                Case "t1rotdir"
                    Me.t1RotDir = DecodeText(child.InnerText, encoded)

                Case "t2onslew"
                    Me.t2OnSlew = DecodeText(child.InnerText, encoded)
                Case "t2offslew"
                    Me.t2OffSlew = DecodeText(child.InnerText, encoded)
                Case "t2demad" ' Yuck!! PgmEnterdb.mdb uses t2demad - not t2demand
                    Me.t2Demand = DecodeText(child.InnerText, encoded)
                ' As with the other taps, the torque tag is an alternate name for the same demand
                ' field.
                Case "t2torque"
                    Me.t2Demand = DecodeText(child.InnerText, encoded)
                Case "t2rotdir"
                    Me.t2RotDir = DecodeText(child.InnerText, encoded)

                Case "t3onslew"
                    Me.t3OnSlew = DecodeText(child.InnerText, encoded)
                Case "t3offslew"
                    Me.t3OffSlew = DecodeText(child.InnerText, encoded)
                Case "t3demand"
                    Me.t3Demand = DecodeText(child.InnerText, encoded)
                Case "t3torque"
                    Me.t3Demand = DecodeText(child.InnerText, encoded)
                Case "t3rotdir"
                    Me.t3RotDir = DecodeText(child.InnerText, encoded)

                Case "t4onslew"
                    Me.t4OnSlew = DecodeText(child.InnerText, encoded)
                Case "t4offslew"
                    Me.t4OffSlew = DecodeText(child.InnerText, encoded)
                Case "t4demand"
                    Me.t4Demand = DecodeText(child.InnerText, encoded)
                Case "t4torque"
                    Me.t4Demand = DecodeText(child.InnerText, encoded)
                Case "t4rotdir"
                    Me.t4RotDir = DecodeText(child.InnerText, encoded)

                Case "t5onslew"
                    Me.t5OnSlew = DecodeText(child.InnerText, encoded)
                Case "t5offslew"
                    Me.t5OffSlew = DecodeText(child.InnerText, encoded)
                Case "t5demand"
                    Me.t5Demand = DecodeText(child.InnerText, encoded)
                Case "t5torque"
                    Me.t5Demand = DecodeText(child.InnerText, encoded)
                Case "t5rotdir"
                    Me.t5RotDir = DecodeText(child.InnerText, encoded)

                Case "t6onslew"
                    Me.t6OnSlew = DecodeText(child.InnerText, encoded)
                Case "t6offslew"
                    Me.t6OffSlew = DecodeText(child.InnerText, encoded)
                Case "t6demand"
                    Me.t6Demand = DecodeText(child.InnerText, encoded)
                Case "t6torque"
                    Me.t6Demand = DecodeText(child.InnerText, encoded)
                Case "t6rotdir"
                    Me.t6RotDir = DecodeText(child.InnerText, encoded)

                Case "t7onslew"
                    Me.t7OnSlew = DecodeText(child.InnerText, encoded)
                Case "t7offslew"
                    Me.t7OffSlew = DecodeText(child.InnerText, encoded)
                Case "t7demand"
                    Me.t7Demand = DecodeText(child.InnerText, encoded)
                Case "t7torque"
                    Me.t7Demand = DecodeText(child.InnerText, encoded)
                Case "t7rotdir"
                    Me.t7RotDir = DecodeText(child.InnerText, encoded)

                Case "t8onslew"
                    Me.t8OnSlew = DecodeText(child.InnerText, encoded)
                Case "t8offslew"
                    Me.t8OffSlew = DecodeText(child.InnerText, encoded)
                Case "t8demand"
                    Me.t8Demand = DecodeText(child.InnerText, encoded)
                Case "t8torque"
                    Me.t8Demand = DecodeText(child.InnerText, encoded)
                Case "t8rotdir"
                    Me.t8RotDir = DecodeText(child.InnerText, encoded)

                Case "vspdmindemand"
                    Me.VSpdMinDemand = DecodeText(child.InnerText, encoded)
                Case "vspdmaxdemand"
                    Me.VSpdMaxDemand = DecodeText(child.InnerText, encoded)
                Case "vspdrotdir"
                    Me.VSpdRotDir = DecodeText(child.InnerText, encoded)

                Case "pwmsignalrange"
                    ' Schema versions below 8 have already set "Low" above; this tag replaces that
                    ' default when present.
                    Me.PWMSignalRange = DecodeText(child.InnerText, encoded)

                Case "labeldesign"
                    ' For schema 12 and above the encoded text is assigned as-is. Older designs
                    ' are decoded, patched with barcode padding, and stored through the plain
                    ' ReportDefinition property instead.
                    If schemaVersion < 12 Then
                        'If we are upgrading from an older XML file version, the XML saved in the report definition
                        'needs to have padding values added to each barcode (datamatrix excluded) since the 
                        'PaddingBottom has been created to allow the barcode to be cut off at the bottom
                        'without losing any quiet space around it.

                        'Get decoded report definition
                        Dim tmp As String = DecodeText(child.InnerText, True)

                        'If decoded report definition is empty, then make reportdefinition 
                        'property of label Empty and exit
                        If tmp = "" Then
                            ' Exit Select leaves only the labeldesign case. The For Each loop then
                            ' continues with the next child element.
                            Me.EE.Label.EncodedReportDefinition = ""
                            Exit Select
                        End If

                        'Create XML document that contains current definition
                        Dim doc As New XmlDocument()
                        ' LoadXml throws XmlException if the decoded text is not well-formed XML,
                        ' which aborts the whole load.
                        doc.LoadXml(tmp)

                        'Find all drawable barcodes and set their paddings
                        For Each node As XmlNode In doc.ChildNodes
                            ' Only the document's direct children are checked, so padding is added
                            ' only when the root element itself is named drawablepicture (any
                            ' case) and the barcodes are its direct children.
                            If node.Name.ToLower = "drawablepicture" Then
                                For Each obj As XmlNode In node
                                    If obj.Name.ToLower = "drawablebarcode" Then
                                        ' The test looks at the barcode's whole inner text,
                                        ' case-insensitively. Any barcode whose text contains
                                        ' "datamatrix" or "qrcode" anywhere is left unpadded.
                                        If Not obj.InnerText.ToLower.Contains("datamatrix") AndAlso _
                                           Not obj.InnerText.ToLower.Contains("qrcode") Then

                                            Dim tmpNode As XmlNode = doc.CreateElement("PaddingLeft")
                                            ' The Integer 10 is converted implicitly to the string
                                            ' "10". The new elements are appended after the
                                            ' barcode's existing children.
                                            tmpNode.InnerText = 10
                                            obj.AppendChild(tmpNode)

                                            tmpNode = doc.CreateElement("PaddingRight")
                                            tmpNode.InnerText = 10
                                            obj.AppendChild(tmpNode)
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        'Set report definition to new XML definition
                        Me.EE.Label.ReportDefinition = doc.OuterXml
                    Else
                        ' Current files already store the encoded form, so no decoding or patching
                        ' is needed.
                        Me.EE.Label.EncodedReportDefinition = child.InnerText
                    End If

                Case "labeldistdesign"
                    ' The distributor design gets no padding upgrade and is assigned encoded at
                    ' every schema version.
                    Me.EE.LabelDistributor.EncodedReportDefinition = child.InnerText

                Case "overrides"
                    Dim overrideNode As XmlNode
                    ' Only children named override (any case) are read. Each one becomes a new
                    ' Override appended to mOverrides, which is not cleared here, so loading twice
                    ' adds the entries twice.
                    For Each overrideNode In child.ChildNodes
                        Dim n As String = overrideNode.Name.ToLower
                        If n = "override" Then
                            Dim o As New Override
                            Dim prop As XmlNode
                            For Each prop In overrideNode.ChildNodes
                                Select Case prop.Name.ToLower
                                    Case "attribname"
                                        ' A missing attribname or attribvalue leaves that property
                                        ' at whatever a new Override holds.
                                        o.AttribName = DecodeText(prop.InnerText, encoded)
                                    Case "attribvalue"
                                        o.AttribValue = DecodeText(prop.InnerText, encoded)
                                End Select
                            Next
                            Me.mOverrides.Add(o)
                        End If
                    Next

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Identifies this model as the CR142 Lorrovex product type.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            ' ECM_CR142_Lorrovex is the product type reported for this model.
            Return UserMemory.ProductTypes.ECM_CR142_Lorrovex
        End Get
    End Property


    ''' <summary>
    ''' Copies the memory object's settings into the string fields. Enum.GetName returns Nothing for
    ''' a number not defined in the enum. WriteToEE's empty checks treat Nothing like "", so such a
    ''' field is skipped on the way back.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        ' OpMode gets the OperatingMode name, for example "TSTAT". GetOpMode in WriteToEE maps
        ' that same text back to a code.
        OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), EE.OpMode)
        ' ContMode gets a RegulationMode name. GetContMode in WriteToEE recognizes only "SPEED"
        ' and "CFM".
        ContMode = [Enum].GetName(GetType(UserMemory.RegulationMode), EE.RegMode)
        ' The HP enum name is stored. GetHorsePower upper-cases it before matching, so the casing
        ' of the enum member names does not matter there.
        HorsePower = [Enum].GetName(GetType(UserMemory.HP), EE.Horsepower)

        ' DirectCast throws InvalidCastException unless EE is a UserMemoryCR142Lorrovex.
        SpeedRange = [Enum].GetName(GetType(UserMemory.Speed_Range), DirectCast(EE, UserMemoryCR142Lorrovex).SpeedRange)

        Input = [Enum].GetName(GetType(UserMemory.Ctl_Voltage), EE.ControlPowerSource)
        InputVoltage = [Enum].GetName(GetType(UserMemory.Ctl_Voltage_Level), EE.ProgramExpectedInputVoltage)
        Output = [Enum].GetName(GetType(UserMemory.Output_Mode), EE.OutputState)

        ' Boolean.ToString gives "True" or "False", which ParseBoolean reads back in WriteToEE.
        BrakingOption = EE.BrakingOption.ToString

        ' Each tap's slew is stored as a Slew_Rate name. For a round trip through WriteToEE, these
        ' names must be the "S0" to "S15" strings that SlewRate accepts.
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

        ' Formatting and WriteToEE's parsing both use numberFormatEnUS, so the round trip does not
        ' depend on the machine's culture.
        t0Demand = EE.Demand(UserMemory.Tap.T0).ToString(numberFormatEnUS)
        t1Demand = EE.Demand(UserMemory.Tap.T1).ToString(numberFormatEnUS)
        t2Demand = EE.Demand(UserMemory.Tap.T2).ToString(numberFormatEnUS)
        t3Demand = EE.Demand(UserMemory.Tap.T3).ToString(numberFormatEnUS)
        t4Demand = EE.Demand(UserMemory.Tap.T4).ToString(numberFormatEnUS)
        t5Demand = EE.Demand(UserMemory.Tap.T5).ToString(numberFormatEnUS)
        t6Demand = EE.Demand(UserMemory.Tap.T6).ToString(numberFormatEnUS)
        t7Demand = EE.Demand(UserMemory.Tap.T7).ToString(numberFormatEnUS)
        t8Demand = EE.Demand(UserMemory.Tap.T8).ToString(numberFormatEnUS)

        ' The PWM demand limits use the same invariant formatting as the tap demands.
        VSpdMinDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(numberFormatEnUS)
        VSpdMaxDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(numberFormatEnUS)

        ' Rotation names must come out as "CW" or "CCW" for RotDir to accept them in WriteToEE.
        t0RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T0)))
        t1RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T1)))
        t2RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T2)))
        t3RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T3)))
        t4RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T4)))

        t5RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T5)))
        t6RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T6)))
        t7RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T7)))
        t8RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.Rotation((UserMemory.Tap.T8)))

        ' VSpdRotDir follows the same naming rule, since WriteToEE passes it through RotDir too.
        VSpdRotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), EE.PWMRotation)

        ' The overrides list is rebuilt from scratch on each call, so entries added earlier in
        ' memory are discarded.
        m_Overrides.Clear()
        Dim it As System.Collections.IDictionaryEnumerator = EE.ModelOverrides.GetEnumerator()
        Do While (it.MoveNext())
            Dim o As New Override
            ' Keys carrying MemoryMap.ParameterPrefix are stored without it. WriteToEE adds the
            ' prefix back when the prefixed parameter exists.
            If it.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                ' Right keeps the last Len(key) - Len(prefix) characters. With a 3-character
                ' prefix on an 8-character key, the last 5 characters remain as the attribute
                ' name.
                o.AttribName = Right(it.Key.ToString, Len(it.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                o.AttribName = it.Key.ToString
            End If
            ' The value is stored as text, which WriteToEE later parses according to the
            ' parameter's size code. A Nothing value would make ToString throw here.
            o.AttribValue = it.Value.ToString
            m_Overrides.Add(o)
        Loop
    End Sub

    ''' <summary>
    ''' Writes the fields to the memory object in a fixed order. Only the Input assignment is
    ''' wrapped in Try. Any other failed lookup or parse throws out partway through, and the writes
    ''' already made stay in the memory object.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        'Holds string value of field
        Dim strTemp As String
        Dim o As Override
        Dim strAttribName As String, strAttribValue As String

        'Set value for operating mode
        EE.OpMode = GetOpMode(OpMode)

        'Set value for constant control mode
        Select Case GetContMode(ContMode)
            ' GetContMode's numeric code is compared with RegulationMode members. A CFM request
            ' sets CFM mode only when the memory object allows it and otherwise falls back to
            ' speed mode. A code matching neither member changes no mode flag.
            Case UserMemory.RegulationMode.CFM : If Me.EE.Constant_CFM_Mode_Allowed Then Me.EE.Constant_CFM_Mode = True Else Me.EE.Constant_Speed_Mode = True
            Case UserMemory.RegulationMode.SPEED : Me.EE.Constant_Speed_Mode = True
        End Select

        'Populate model with horse power 
        strTemp = HorsePower
        ' An empty HorsePower leaves the memory object's horsepower unchanged; non-empty unknown
        ' text throws from GetHorsePower.
        If strTemp <> "" Then EE.Horsepower = GetHorsePower(strTemp)

        'Populate model with speed range
        strTemp = LCase(SpeedRange)
        Select Case strTemp
            ' CType throws InvalidCastException if EE is not a UserMemoryCR142Lorrovex. Speed
            ' range text other than low or high writes nothing.
            Case "low" : CType(EE, UserMemoryCR142Lorrovex).SpeedRange = UserMemory.Speed_Range.Low
            Case "high" : CType(EE, UserMemoryCR142Lorrovex).SpeedRange = UserMemory.Speed_Range.High
        End Select

        'Assign input voltage
        strTemp = LCase(Input)
        ' Any exception from setting ControlPowerSource is swallowed, so the previous value stays
        ' in place.
        Try
            Select Case strTemp
                Case "ac" : EE.ControlPowerSource = UserMemory.Ctl_Voltage.AC
                Case "dc" : EE.ControlPowerSource = UserMemory.Ctl_Voltage.DC
            End Select
        Catch ex As Exception
            'do not throw any exceptions here, just default to previous value
        End Try


        'Assign nominal voltage
        If (EE.ProgramExpectedVoltage(True, "").Contains("460") = True) Then
            ' Any program voltage text containing "460" selects Low; everything else selects High,
            ' including the "any" default set by LoadProgramNode. For example, "460V" gives Low
            ' and "230V" gives High.
            EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.Low
        Else
            EE.ProgramExpectedInputVoltage = UserMemory.Ctl_Voltage_Level.High
        End If

        'Assign Output State non-parametric
        strTemp = LCase(Output)
        Select Case strTemp
            ' Matching is on the lowercased field, so "Output_ON" also selects Output_ON.
            Case "output_off" : EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "output_on" : EE.OutputState = UserMemory.Output_Mode.Output_ON
        End Select

        ' ParseBoolean turns the text from ReadFromEE or the XML into the memory object's Boolean
        ' flag.
        m_EE.BrakingOption = ECM_Model.ParseBoolean(BrakingOption)

        'Assign motor direction and slew rate 
        strTemp = t0OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T0) = SlewRate(strTemp)
        ' Each slew field is written only when non-empty, so blank grid cells keep the memory
        ' object's current value. Non-empty text outside "S0" to "S15" throws.
        strTemp = t1OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T1) = SlewRate(strTemp)
        strTemp = t2OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T2) = SlewRate(strTemp)
        strTemp = t3OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T3) = SlewRate(strTemp)
        strTemp = t4OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T4) = SlewRate(strTemp)
        strTemp = t5OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T5) = SlewRate(strTemp)
        strTemp = t6OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T6) = SlewRate(strTemp)
        strTemp = t7OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T7) = SlewRate(strTemp)
        strTemp = t8OnSlew : If strTemp <> "" Then EE.SlewOn(UserMemory.Tap.T8) = SlewRate(strTemp)

        ' Off-slew values follow the same empty-skip and exact-name rules as the on-slew values
        ' above.
        strTemp = t0OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T0) = SlewRate(strTemp)
        strTemp = t1OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T1) = SlewRate(strTemp)
        strTemp = t2OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T2) = SlewRate(strTemp)
        strTemp = t3OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T3) = SlewRate(strTemp)
        strTemp = t4OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T4) = SlewRate(strTemp)
        strTemp = t5OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T5) = SlewRate(strTemp)
        strTemp = t6OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T6) = SlewRate(strTemp)
        strTemp = t7OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T7) = SlewRate(strTemp)
        strTemp = t8OffSlew : If strTemp <> "" Then EE.SlewOff(UserMemory.Tap.T8) = SlewRate(strTemp)

        ' Demands are parsed with numberFormatEnUS. For example, "300" writes 300, while "3.5"
        ' throws FormatException and "40000" throws OverflowException.
        strTemp = t0Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T0) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t1Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t2Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T2) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t3Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T3) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t4Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T4) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t5Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T5) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t6Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T6) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t7Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T7) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = t8Demand : If strTemp <> "" Then EE.Demand(UserMemory.Tap.T8) = Convert.ToInt16(strTemp, numberFormatEnUS)

        ' The "255" default from schema-5 upgrades lands here as the maximum PWM demand.
        strTemp = VSpdMinDemand : If strTemp <> "" Then EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = Convert.ToInt16(strTemp, numberFormatEnUS)
        strTemp = VSpdMaxDemand : If strTemp <> "" Then EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = Convert.ToInt16(strTemp, numberFormatEnUS)

        ' Non-empty rotation text must be exactly "CW" or "CCW"; the lowercase forms throw from
        ' RotDir.
        strTemp = t0RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T0) = RotDir(strTemp)
        strTemp = t1RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T1) = RotDir(strTemp)
        strTemp = t2RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T2) = RotDir(strTemp)
        strTemp = t3RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T3) = RotDir(strTemp)
        strTemp = t4RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T4) = RotDir(strTemp)

        strTemp = t5RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T5) = RotDir(strTemp)
        strTemp = t6RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T6) = RotDir(strTemp)
        strTemp = t7RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T7) = RotDir(strTemp)
        strTemp = t8RotDir : If strTemp <> "" Then EE.Rotation(UserMemory.Tap.T8) = RotDir(strTemp)

        ' The variable-speed rotation uses the same RotDir mapping as the taps.
        strTemp = VSpdRotDir : If strTemp <> "" Then EE.PWMRotation = RotDir(strTemp)

        Select Case LCase(PWMSignalRange)
            Case "low"
            Case "high"
        End Select

        ' Entries that are Nothing are skipped. The others are written in list order, so if two
        ' entries name the same parameter, the later one wins.
        For Each o In m_Overrides

            If o Is Nothing Then Continue For

            strAttribName = o.AttribName
            strAttribValue = o.AttribValue

            ' Mirrors the prefix stripping in ReadFromEE. The prefixed name is used when such a
            ' parameter exists; otherwise the name is used exactly as stored.
            If EE.ParameterExist(MemoryMap.ParameterPrefix & strAttribName) = True Then
                strAttribName = MemoryMap.ParameterPrefix & strAttribName
            End If

            ' The override flag is set before the value is written, and it stays set even if the
            ' parse below throws.
            EE.Override(strAttribName) = True

            ' The size code picks the width. With "B", "300" gives 300 And &HFF = 44 and "-1"
            ' gives 255, but "40000" overflows Short.Parse. "W" masks to 16 bits, so "70000" gives
            ' 4464. "L" is parsed as Long with no mask. Any other code parses as Integer before
            ' masking to a byte, so "40000" gives 64.
            Select Case EE.GetParameterSize(strAttribName)
                Case "B" : EE.ByteValueAt(strAttribName) = Convert.ToByte(Short.Parse(strAttribValue, numberFormatEnUS) And &HFF)
                Case "W" : EE.WordValueAt(strAttribName) = (Integer.Parse(strAttribValue, numberFormatEnUS) And &HFFFF)
                Case "L" : EE.LongWordValueAt(strAttribName) = Long.Parse(strAttribValue, numberFormatEnUS)
                Case Else : EE.ByteValueAt(strAttribName) = Convert.ToByte(Integer.Parse(strAttribValue, numberFormatEnUS) And &HFF)
            End Select
        Next
    End Sub

End Class
