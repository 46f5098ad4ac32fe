' Maps one SAMM motor program between three forms: a flat set of string fields, the motorProgram
' XML element, and the values held by the inherited EE object. Every setting lives as a string in
' the inherited m_fields dictionary, keyed by lower-case names, and the typed properties only read
' and write those entries. GetXML serialises the fields and LoadProgramNode parses them back, both
' switching to UserMemory.Encode / DecodeText from schema version 7 on. ReadFromEE copies values
' out of EE into the fields as enum names or numbers, and WriteToEE parses them back, leaving EE
' unchanged for any field that is empty. Overrides are replayed last, so they take precedence over
' the basic fields.
Option Explicit On
Imports System.Xml
Imports VB = Microsoft.VisualBasic

Public Class ECM_Model_SAMM
    Inherits ECM_Model

    'This is the model that will map the User Memory read from the EE for SAMM
    Public Sub New(ByVal MapPath As String)
        ' Delegates to the other constructor, which runs its own load check with an empty path,
        ' stores the new UserMemorySAMM in m_EE and builds the field set.
        Me.New(New UserMemorySAMM(MapPath))
        ' The same check is made again with the real MapPath; whether loading runs a second time
        ' depends on what the two flags hold once the inner constructor has returned.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If

        ' InitFields clears m_fields first, so this second call only resets every field to an
        ' empty string again.
        InitFields()
    End Sub
    Public Sub New(ByVal EE As UserMemorySAMM)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            ' An empty path is passed because this overload gets an already-built UserMemorySAMM
            ' rather than a map file.
            LoadMPTsAndGroups("")
        End If
        m_EE = EE
        InitFields()
    End Sub

    Private Sub InitFields()
        ' Clearing first makes InitFields safe to call more than once; without it the repeated Add
        ' calls would collide on keys that already exist.
        m_fields.Clear()
        'strings correspond to xml reference for argument name

        m_fields.Add("operatingmode", String.Empty)
        ' The properties below index m_fields by these exact strings, so a key renamed here must
        ' be renamed in its property as well. The keys are also the lower-cased XML element names
        ' that LoadProgramNode matches.
        m_fields.Add("regulationmode", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("output", String.Empty)
        m_fields.Add("poles", String.Empty)
        m_fields.Add("pulses", String.Empty)
        m_fields.Add("t0demand", String.Empty)
        m_fields.Add("t0rotdir", String.Empty)
        m_fields.Add("t1demand", String.Empty)
        m_fields.Add("t1rotdir", String.Empty)
        m_fields.Add("t2demand", String.Empty)
        m_fields.Add("t2rotdir", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("pcc1", String.Empty)
        m_fields.Add("pcc2", String.Empty)
        m_fields.Add("pcc3", String.Empty)
        m_fields.Add("pcc4", String.Empty)
        m_fields.Add("fbc1", String.Empty)
        m_fields.Add("fbc2", String.Empty)
        m_fields.Add("fbc3", String.Empty)
    End Sub

    'Public properties
    Public Overrides Property ContMode() As String
        Get
            ' ContMode is stored under "regulationmode", and GetXML writes it as the
            ' RegulationMode element.
            Return m_fields("regulationmode")
        End Get
        Set(ByVal value As String)
            m_fields("regulationmode") = value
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
    Public Property t0Demand() As String
        Get
            Return m_fields("t0demand")
        End Get
        Set(ByVal value As String)
            m_fields("t0demand") = value
        End Set
    End Property
    Public Property t0RotDir() As String
        Get
            Return m_fields("t0rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t0rotdir") = value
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
    Public Property SpeedRange() As String
        Get
            Return m_fields("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields("speedrange") = value
        End Set
    End Property
    ''' <summary>
    ''' A1 to A4 are stored under "pcc1" to "pcc4", which is why GetXML emits them as PCC1 to PCC4.
    ''' </summary>
    Public Property A1() As String
        Get
            Return m_fields("pcc1")
        End Get
        Set(ByVal value As String)
            m_fields("pcc1") = value
        End Set
    End Property
    Public Property A2() As String
        Get
            Return m_fields("pcc2")
        End Get
        Set(ByVal value As String)
            m_fields("pcc2") = value
        End Set
    End Property
    Public Property A3() As String
        Get
            Return m_fields("pcc3")
        End Get
        Set(ByVal value As String)
            m_fields("pcc3") = value
        End Set
    End Property
    Public Property A4() As String
        Get
            Return m_fields("pcc4")
        End Get
        Set(ByVal value As String)
            m_fields("pcc4") = value
        End Set
    End Property
    ''' <summary>
    ''' The feedback keys do not follow the letter order: Ki uses "fbc1", Kd uses "fbc2" and Kp uses
    ''' "fbc3". GetXML and LoadProgramNode depend on this mapping, so FBC2 carries Kd and FBC3
    ''' carries Kp.
    ''' </summary>
    Public Property Ki() As String
        Get
            Return m_fields("fbc1")
        End Get
        Set(ByVal value As String)
            m_fields("fbc1") = value
        End Set
    End Property
    Public Property Kp() As String
        Get
            Return m_fields("fbc3")
        End Get
        Set(ByVal value As String)
            m_fields("fbc3") = value
        End Set
    End Property
    Public Property Kd() As String
        Get
            Return m_fields("fbc2")
        End Get
        Set(ByVal value As String)
            m_fields("fbc2") = value
        End Set
    End Property
    Public Property Poles() As String
        Get
            Return m_fields("poles")
        End Get
        Set(ByVal value As String)
            m_fields("poles") = value
        End Set
    End Property
    Public Property Pulses() As String
        Get
            Return m_fields("pulses")
        End Get
        Set(ByVal value As String)
            m_fields("pulses") = value
        End Set
    End Property

    'Private Helpers
    Private Function RotDir(ByVal strRot As String) As Short
        ' The match is case-sensitive: only "CW" gives 0 and only "CCW" gives 1. Any other text,
        ' including "cw", throws InvalidEnumArgumentException and stops WriteToEE partway through
        ' its writes.
        Select Case strRot
            Case "CW"
                Return 0
            Case "CCW"
                Return 1
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    Private Function GetHorsePower(ByVal strHP As String) As Short
        ' The input is upper-cased first, so "OneSixth" and "onesixth" both give 40. No other
        ' horsepower name is accepted here; anything else throws.
        Dim strHP2 As String = strHP.ToUpper
        Select Case strHP2
            Case "ONESIXTH"
                Return 40
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select
    End Function
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        ' The match is case-sensitive, and unknown text falls back to the TSTAT value 1 rather
        ' than throwing. For example, "Pwm" gives 1, not 0.
        Select Case strOpMode
            Case "AUTOSWITCH"
                Return 3 'UserMemory.OperatingMode.AUTOSWITCH
            Case "TSTAT"
                Return 1 'UserMemory.OperatingMode.TSTAT
            Case "PWM"
                Return 0 'UserMemory.OperatingMode.PWM
            Case "SERIAL"
                Return 2 'UserMemory.OperatingMode.SERIAL
            Case Else
                Return 1 'OperatingMode.TSTAT
        End Select
    End Function
    Private Function GetContMode(ByVal strContMode As String) As Short
        ' The match is case-sensitive and everything unmatched gives 0. The "Torque" default that
        ' LoadProgramNode sets for old schemas therefore lands here, and so does "Speed" spelled
        ' in mixed case.
        Select Case strContMode
            Case "SPEED"
                Return 2 'UserMemory.RegulationMode.SPEED
            Case "CFM"
                Return 1 'UserMemory.RegulationMode.CFM
            Case Else
                Return 0 'UserMemory.RegulationMode.TORQUE
        End Select
    End Function
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Int16 = 0)
        Dim ctr As Short
        ' Appends IndentSpaces spaces to the caller's string. Because strXML is passed ByRef,
        ' every call extends the same buffer that GetXML is building.
        For ctr = 0 To IndentSpaces - 1
            strXML &= " "
        Next
        ' The value is escaped but the tag name is not. For example, XMLLine(s, "poles", "a<b", 2)
        ' appends "  <poles>a&lt;b</poles>" followed by CRLF.
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbCrLf
    End Sub

    'Overridden Functions
    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 3
        End Get
    End Property
    ''' <summary>
    ''' Builds the XML text by appending to a single string in a fixed element order, and returns it
    ''' without parsing or validating it. SchemaVer only decides whether values are passed through
    ''' UserMemory.Encode (7 and above) or written as they are. MotorProgramName decides whether the
    ''' editor and timestamp are refreshed.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Int16 = 0) As String
        Dim strXML As String = String.Empty
        Dim i As Short
        Dim user As String = String.Empty
        Dim ovr As Override
        Dim Indent As String = String.Empty

        ' Indent is used for the motorProgram and overrides tags, while child elements get
        ' IndentSpaces + 2 via XMLLine. With IndentSpaces = 2, motorProgram starts at 2 spaces and
        ' its children at 4.
        For ctr As Int16 = 0 To IndentSpaces - 1
            Indent &= " "
        Next

        'Export the motorProgram
        strXML = Indent & "<motorProgram id=" & Chr(34) & ID.ToString & Chr(34) & " name=" & Chr(34) & System.Security.SecurityElement.Escape(MdlName) & Chr(34) & ">" & vbCrLf

        'Add the Publication Status
        Select Case PublicationStatus
            ' A PublicationStatus that matches none of these five cases produces no
            ' publicationStatus element at all.
            Case PubState.Undefined
                XMLLine(strXML, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case PubState.Deleted
                XMLLine(strXML, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case PubState.Published
                XMLLine(strXML, "publicationStatus", "Published", IndentSpaces + 2)
            Case PubState.Current
                XMLLine(strXML, "publicationStatus", "Current", IndentSpaces + 2)
            Case PubState.Archived
                XMLLine(strXML, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select

        'Add the latest time / editor info
        Try
            ' UserName is read inside a Try; if it throws or returns an empty string, the Finally
            ' block records "Unknown" instead.
            user = ""
            user = System.Environment.UserName
        Catch ex As Exception
        Finally
            If user = "" Then
                user = "Unknown"
            End If
        End Try

        ' Only when a non-empty MotorProgramName equals this model's name is the record stamped
        ' with the current user and the current time. Every other export keeps the stored Editor
        ' and LastEdited values.
        If (MotorProgramName <> "" And MdlName = MotorProgramName) Then
            XMLLine(strXML, "editedBy", user, IndentSpaces + 2)
            ' Formatted with the same invariant format as the fallback at the else branch.
            XMLLine(strXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(strXML, "editedBy", Editor, IndentSpaces + 2)
            ' When LastEdited is empty, the export time is written instead, so the lastEdited
            ' element is never left empty.
            If Me.LastEdited <> Nothing Then
                XMLLine(strXML, "lastEdited", Me.LastEdited, IndentSpaces + 2)
            Else
                XMLLine(strXML, "lastEdited", System.DateTime.Now.ToString(SyvaRa.ECM_Model.cultureInvariant), IndentSpaces + 2)
            End If
        End If
        XMLLine(strXML, "notes", Notes, IndentSpaces + 2)
        XMLLine(strXML, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(strXML, "rpnbr", RPartNumber, IndentSpaces + 2)
        ' The checksum is always written as "0"; the Checksum value read by LoadProgramNode is not
        ' used here.
        XMLLine(strXML, "checksum", "0", IndentSpaces + 2)
        XMLLine(strXML, "horsepower", HorsePower, IndentSpaces + 2)
        ' This same threshold of 7 is used by LoadProgramNode to set b64Enc, so that encoding and
        ' decoding stay paired.
        If SchemaVer < 7 Then
            XMLLine(strXML, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            XMLLine(strXML, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If

        ' The guid and pgmvolts values come from EE and are never encoded, whatever the schema
        ' version.
        XMLLine(strXML, "guid", EE.GUID_ee.ToString, IndentSpaces + 2)
        XMLLine(strXML, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)

        ' Element names are in mixed case, such as "RegulationMode" and "VSpdMinDemand".
        ' LoadProgramNode lower-cases names before matching, so these still load back correctly.
        If SchemaVer < 7 Then
            XMLLine(strXML, "RegulationMode", ContMode, IndentSpaces + 2)
            XMLLine(strXML, "speedRange", SpeedRange, IndentSpaces + 2)
            XMLLine(strXML, "output", Output, IndentSpaces + 2)
            XMLLine(strXML, "t0Demand", t0Demand, IndentSpaces + 2)
            XMLLine(strXML, "t0RotDir", t0RotDir, IndentSpaces + 2)
            XMLLine(strXML, "t1Demand", t1Demand, IndentSpaces + 2)
            XMLLine(strXML, "t1RotDir", t1RotDir, IndentSpaces + 2)
            XMLLine(strXML, "t2Demand", t2Demand, IndentSpaces + 2)
            XMLLine(strXML, "t2RotDir", t2RotDir, IndentSpaces + 2)
            XMLLine(strXML, "VSpdMinDemand", VSpdMinDemand, IndentSpaces + 2)
            XMLLine(strXML, "VSpdMaxDemand", VSpdMaxDemand, IndentSpaces + 2)
            XMLLine(strXML, "VSpdRotDir", VSpdRotDir, IndentSpaces + 2)
            XMLLine(strXML, "PCC1", A1, IndentSpaces + 2)
            XMLLine(strXML, "PCC2", A2, IndentSpaces + 2)
            XMLLine(strXML, "PCC3", A3, IndentSpaces + 2)
            XMLLine(strXML, "PCC4", A4, IndentSpaces + 2)
            XMLLine(strXML, "FBC1", Ki, IndentSpaces + 2)
            XMLLine(strXML, "FBC2", Kd, IndentSpaces + 2)
            XMLLine(strXML, "FBC3", Kp, IndentSpaces + 2)
            XMLLine(strXML, "poles", Poles, IndentSpaces + 2)
            XMLLine(strXML, "pulses", Pulses, IndentSpaces + 2)
        Else
            XMLLine(strXML, "RegulationMode", UserMemory.Encode(ContMode), IndentSpaces + 2)
            XMLLine(strXML, "speedRange", UserMemory.Encode(SpeedRange), IndentSpaces + 2)
            XMLLine(strXML, "output", UserMemory.Encode(Output), IndentSpaces + 2)
            XMLLine(strXML, "t0Demand", UserMemory.Encode(t0Demand), IndentSpaces + 2)
            XMLLine(strXML, "t0RotDir", UserMemory.Encode(t0RotDir), IndentSpaces + 2)
            XMLLine(strXML, "t1Demand", UserMemory.Encode(t1Demand), IndentSpaces + 2)
            XMLLine(strXML, "t1RotDir", UserMemory.Encode(t1RotDir), IndentSpaces + 2)
            XMLLine(strXML, "t2Demand", UserMemory.Encode(t2Demand), IndentSpaces + 2)
            XMLLine(strXML, "t2RotDir", UserMemory.Encode(t2RotDir), IndentSpaces + 2)
            XMLLine(strXML, "VSpdMinDemand", UserMemory.Encode(VSpdMinDemand), IndentSpaces + 2)
            XMLLine(strXML, "VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand), IndentSpaces + 2)
            XMLLine(strXML, "VSpdRotDir", UserMemory.Encode(VSpdRotDir), IndentSpaces + 2)
            XMLLine(strXML, "PCC1", UserMemory.Encode(A1), IndentSpaces + 2)
            XMLLine(strXML, "PCC2", UserMemory.Encode(A2), IndentSpaces + 2)
            XMLLine(strXML, "PCC3", UserMemory.Encode(A3), IndentSpaces + 2)
            XMLLine(strXML, "PCC4", UserMemory.Encode(A4), IndentSpaces + 2)
            XMLLine(strXML, "FBC1", UserMemory.Encode(Ki), IndentSpaces + 2)
            XMLLine(strXML, "FBC2", UserMemory.Encode(Kd), IndentSpaces + 2)
            XMLLine(strXML, "FBC3", UserMemory.Encode(Kp), IndentSpaces + 2)
            XMLLine(strXML, "poles", UserMemory.Encode(Poles), IndentSpaces + 2)
            XMLLine(strXML, "pulses", UserMemory.Encode(Pulses), IndentSpaces + 2)
        End If


        ' The label designs are written exactly as EncodedReportDefinition returns them, without
        ' Encode, and LoadProgramNode stores them back the same way for schema 12 and later.
        XMLLine(strXML, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(strXML, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)

        'Add the overrides
        strXML &= Indent & "<overrides>" & vbCrLf
        ' Each override becomes an override element. With IndentSpaces = 2, overrides sits at 2
        ' spaces and both override and its attribName/attribValue children sit at 6.
        For i = 0 To mOverrides.Count - 1
            strXML &= Indent & "    <override>" & vbCrLf
            ovr = mOverrides(i)

            ' Override names and values follow the same schema-7 encoding rule as the other
            ' fields.
            If SchemaVer < 7 Then
                XMLLine(strXML, "attribName", ovr.AttribName, IndentSpaces + 4)
                XMLLine(strXML, "attribValue", ovr.AttribValue, IndentSpaces + 4)
            Else
                XMLLine(strXML, "attribName", UserMemory.Encode(ovr.AttribName), IndentSpaces + 4)
                XMLLine(strXML, "attribValue", UserMemory.Encode(ovr.AttribValue), IndentSpaces + 4)
            End If
            strXML &= Indent & "    </override>" & vbCrLf
        Next
        strXML &= Indent & "</overrides>" & vbCrLf

        'Finish up
        strXML &= Indent & "</motorProgram>" & vbCrLf

        ' The result ends with a CRLF after the closing motorProgram tag, so callers can
        ' concatenate several programs directly.
        Return strXML
    End Function
    ''' <summary>
    ''' This fills the model from a motorProgram element. Fields missing from older schema
    ''' versions get defaults first, and b64Enc mirrors GetXML's encoding rule.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As XmlElement, ByVal schemaVersion As Integer)
        ' Defaults for fields that older schemas lack are applied first; any matching child
        ' element then overwrites them. For example, schemaVersion 6 skips the first four default
        ' blocks, leaves b64Enc False, sets SpeedRange to "Low", clears A1 to Kp, sets ContMode to
        ' "Torque" and clears the distributor label and OEMPartNumber.
        Dim EV As XmlNode
        Dim EV2 As XmlNode
        Dim b64Enc As Boolean = False

        If schemaVersion < 1 Then
            ' Schemas before 1 have no operating mode, so TSTAT is used unless an operatingMode
            ' element follows.
            OpMode = UserMemory.OperatingMode.TSTAT.ToString
        End If
        If schemaVersion < 2 Then
            ' Schemas before 2 carry no guid, so a fresh one is generated here; a guid element
            ' later in the node replaces it.
            EE.GUID_ee = System.Guid.NewGuid
        End If
        If schemaVersion < 3 Then
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""

        End If
        If schemaVersion < 5 Then
            VSpdMinDemand = ""
            ' The minimum and rotation are cleared but the maximum is set to "255". Because
            ' WriteToEE skips empty strings, an old program writes only the maximum PWM demand.
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If
        If schemaVersion < 7 Then
            ' This matches GetXML, which encodes values from SchemaVer 7 on, and is passed to each
            ' DecodeText call below.
            b64Enc = False
        Else
            b64Enc = True
        End If
        If schemaVersion < 8 Then
            SpeedRange = "Low"
        End If
        If schemaVersion < 9 Then
            A1 = ""
            A2 = ""
            A3 = ""
            A4 = ""
            Ki = ""
            Kd = ""
            Kp = ""
            ContMode = "Torque"
        End If
        If schemaVersion < 11 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If
        If schemaVersion < 12 Then
            OEMPartNumber = "" 'In this vintage of schema, this value should have been passed as a program (model) argument but was passed as an attrib instead: so no value would have been passed
        End If

        ' Child elements are matched by lower-cased name and any unrecognised name is ignored
        ' silently. When an element appears more than once, the last occurrence wins.
        For Each EV In element.ChildNodes
            Select Case EV.Name.ToLower
                Case "publicationstatus"
                    PublicationStatus = GetPublicationStatus(EV.InnerText)
                Case "editedby"
                    Editor = EV.InnerText
                Case "lastedited"
                    ' LastEdited is taken as raw text; GetXML later writes it back unchanged.
                    LastEdited = EV.InnerText
                Case "notes"
                    Notes = EV.InnerText
                Case "oemprtnbr"
                    OEMPartNumber = EV.InnerText
                Case "rpnbr"
                    RPartNumber = EV.InnerText
                Case "checksum"
                    Checksum = EV.InnerText
                Case "horsepower"
                    HorsePower = EV.InnerText
                Case "operatingmode"
                    OpMode = DecodeText(EV.InnerText, b64Enc)
                Case "regulationmode"
                    ContMode = DecodeText(EV.InnerText, b64Enc)
                Case "guid"
                    ' New Guid throws FormatException when the text is not a valid GUID, which
                    ' aborts the rest of the load.
                    EE.GUID_ee = New System.Guid(EV.InnerText)
                Case "pgmvolts"
                    EE.ProgramExpectedVoltage(True, "") = EV.InnerText
                Case "speedrange"
                    SpeedRange = DecodeText(EV.InnerText, b64Enc)
                Case "output"
                    Output = DecodeText(EV.InnerText, b64Enc)
                Case "poles"
                    Poles = DecodeText(EV.InnerText, b64Enc)
                Case "pulses"
                    Pulses = DecodeText(EV.InnerText, b64Enc)

                ' Each demand accepts either the "demand" or the "torque" element name, so both
                ' spellings load into the same field.
                Case "t0demand", "t0torque"
                    t0Demand = DecodeText(EV.InnerText, b64Enc)
                Case "t0rotdir"
                    t0RotDir = DecodeText(EV.InnerText, b64Enc)
                Case "t1demand", "t1torque" 'saved t1torque instead of t1demand as earlier as 8/26/15 models
                    t1Demand = DecodeText(EV.InnerText, b64Enc)
                Case "t1rotdir"
                    t1RotDir = DecodeText(EV.InnerText, b64Enc)
                Case "t2demand", "t2torque"  'saved t2torque instead of t2demand as earlier as 8/26/15 models
                    t2Demand = DecodeText(EV.InnerText, b64Enc)
                Case "t2rotdir"
                    t2RotDir = DecodeText(EV.InnerText, b64Enc)
                Case "vspdmindemand"
                    VSpdMinDemand = DecodeText(EV.InnerText, b64Enc)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = DecodeText(EV.InnerText, b64Enc)
                Case "vspdrotdir"
                    VSpdRotDir = DecodeText(EV.InnerText, b64Enc)

                Case "pcc1"
                    A1 = DecodeText(EV.InnerText, b64Enc)
                Case "pcc2"
                    A2 = DecodeText(EV.InnerText, b64Enc)
                Case "pcc3"
                    A3 = DecodeText(EV.InnerText, b64Enc)
                Case "pcc4"
                    A4 = DecodeText(EV.InnerText, b64Enc)
                Case "fbc1"
                    Ki = DecodeText(EV.InnerText, b64Enc)
                Case "fbc2"
                    Kd = DecodeText(EV.InnerText, b64Enc)
                Case "fbc3"
                    Kp = DecodeText(EV.InnerText, b64Enc)
                Case "labeldesign"
                    ' Label designs older than schema 12 are always decoded with UTF-16
                    ' conversion, regardless of b64Enc. They are then stored
                    ' through ReportDefinition, not EncodedReportDefinition, after the barcode
                    ' padding is added.
                    If schemaVersion < 12 Then
                        ' Label designs before schema 12 are always decoded with True, and an
                        ' empty result clears the label instead of being parsed.
                        Dim sTmp As String = DecodeText(EV.InnerText, True)
                        If sTmp = "" Then
                            EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim xDoc As New XmlDocument
                            xDoc.XmlResolver = Nothing
                            ' XmlResolver is set to Nothing so that no external resources are
                            ' resolved while parsing. LoadXml throws XmlException if the decoded
                            ' text is not well-formed XML.
                            xDoc.LoadXml(sTmp)
                            ' Only top-level drawablepicture nodes and their direct children are
                            ' examined; barcodes nested any deeper are not padded.
                            For Each xNode As XmlNode In xDoc.ChildNodes
                                If xNode.Name.ToLower = "drawablepicture" Then
                                    For Each yNode As XmlNode In xNode
                                        ' Barcodes whose text contains "datamatrix" or "qrcode",
                                        ' in any case, are left alone. Every other drawablebarcode
                                        ' gets PaddingLeft and PaddingRight children set to 10.
                                        If yNode.Name.ToLower = "drawablebarcode" AndAlso Not (yNode.InnerText.ToLower.Contains("datamatrix") OrElse yNode.InnerText.ToLower.Contains("qrcode")) Then
                                            'Add the new padding elements
                                            Dim ndBarcodeNew As XmlNode
                                            ndBarcodeNew = xDoc.CreateElement("PaddingLeft")
                                            ndBarcodeNew.InnerText = CStr(10)
                                            yNode.AppendChild(ndBarcodeNew)

                                            ndBarcodeNew = xDoc.CreateElement("PaddingRight")
                                            ndBarcodeNew.InnerText = CStr(10)
                                            yNode.AppendChild(ndBarcodeNew)

                                        End If
                                    Next
                                End If
                            Next
                            ' The edited document is saved through ReportDefinition, so the added
                            ' padding is part of the stored label.
                            EE.Label.ReportDefinition = xDoc.OuterXml
                        End If
                    Else
                        ' For schema 12 and later the text is stored exactly as found, mirroring
                        ' how GetXML wrote it.
                        EE.Label.EncodedReportDefinition = EV.InnerText
                    End If
                Case "labeldistdesign"
                    EE.LabelDistributor.EncodedReportDefinition = EV.InnerText
                ' Each override element becomes a new Override appended to mOverrides; the list is
                ' not cleared here, so entries are added to whatever it already holds.
                Case "overrides"
                    For Each EV2 In EV.ChildNodes
                        Dim strNodeName As String
                        strNodeName = EV2.Name.ToLower
                        Select Case strNodeName
                            Case "override"
                                Dim ovr As New Override
                                For Each EV3 As XmlNode In EV2.ChildNodes
                                    Select Case EV3.Name.ToLower
                                        Case "attribname"
                                            ' If an attribname or attribvalue child is missing,
                                            ' that member keeps whatever a new Override starts
                                            ' with.
                                            ovr.AttribName = DecodeText(EV3.InnerText, b64Enc)
                                        Case "attribvalue"
                                            ovr.AttribValue = DecodeText(EV3.InnerText, b64Enc)
                                    End Select
                                Next
                                mOverrides.Add(ovr)
                        End Select
                    Next
            End Select
        Next

    End Sub
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.SAMM
        End Get
    End Property
    Public Overrides Sub ReadFromEE()
        ' Numeric EE values are cast to their UserMemory enums and stored as enum names.
        ' Enum.GetName returns Nothing for a value the enum does not define.
        OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), CType(EE.OpMode, UserMemory.OperatingMode))

        ContMode = System.Enum.GetName(GetType(UserMemory.RegulationMode), CType(EE.RegMode, UserMemory.RegulationMode))
        HorsePower = System.Enum.GetName(GetType(UserMemory.HP), CType(EE.Horsepower, UserMemory.HP))
        SpeedRange = System.Enum.GetName(GetType(UserMemory.Speed_Range), CType(EE, UserMemorySAMM).SpeedRange)
        Output = System.Enum.GetName(GetType(UserMemory.Output_Mode), CType(EE.OutputState, UserMemory.Output_Mode))
        ' Poles and pulses are formatted with numberFormatEnUS, so they parse back the same way in
        ' WriteToEE.
        Poles = CType(EE, UserMemorySAMM).NumPoles.ToString(SyvaRa.ECM_Model.numberFormatEnUS)
        Pulses = CType(EE, UserMemorySAMM).NumPulses.ToString(SyvaRa.ECM_Model.numberFormatEnUS)

        ' The demand values are converted to Integer and then stored as their decimal text in the
        ' string fields.
        t0Demand = CType(EE.Demand(UserMemory.Tap.T0), Integer)
        t1Demand = CType(EE.Demand(UserMemory.Tap.T1), Integer)
        t2Demand = CType(EE.Demand(UserMemory.Tap.T2), Integer)

        VSpdMinDemand = CType(EE.PWMDemand(UserMemory.PWMDemandLevel.Min), Integer)
        VSpdMaxDemand = CType(EE.PWMDemand(UserMemory.PWMDemandLevel.Max), Integer)

        t0RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), CType(EE.Rotation(UserMemory.Tap.T0), UserMemory.Rotation_Direction))
        t1RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), CType(EE.Rotation(UserMemory.Tap.T1), UserMemory.Rotation_Direction))
        t2RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), CType(EE.Rotation(UserMemory.Tap.T2), UserMemory.Rotation_Direction))
        VSpdRotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), CType(EE.PWMRotation, UserMemory.Rotation_Direction))

        ' The demand constants are assigned directly to the string properties; WriteToEE parses
        ' them back as Int32.
        A1 = CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A1) 'This is a long
        A2 = CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A2) 'This is a long
        A3 = CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A3) 'This is a long
        A4 = CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A4) 'This is a long

        Ki = CType(CType(EE, UserMemorySAMM).FeedbackConstant(UserMemory.FeedbackConstantLetter.Ki), Integer)
        Kd = CType(CType(EE, UserMemorySAMM).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kd), Integer)
        Kp = CType(CType(EE, UserMemorySAMM).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kp), Integer)

        ' The override list is rebuilt from EE.ModelOverrides each time, so earlier entries do not
        ' build up.
        m_Overrides.Clear()
        For Each item As DictionaryEntry In EE.ModelOverrides
            Dim tmpOverRide As New Override()
            ' The parameter prefix is stripped from the key so that the stored name matches the
            ' form WriteToEE expects. For example, a five-character key with a two-character
            ' prefix keeps its last three characters.
            If item.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                tmpOverRide.AttribName = VB.Right(item.Key.ToString, Len(item.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                tmpOverRide.AttribName = item.Key.ToString
            End If
            tmpOverRide.AttribValue = CStr(item.Value)
            m_Overrides.Add(tmpOverRide)
        Next
    End Sub
    Public Overrides Sub WriteToEE()
        Dim strTmp As String
        Dim ContModeTemp As String
        Dim ovr As Override
        Dim strAttrib As String
        Dim strValue As String

        'Deal with the setup stuff first
        EE.OpMode = GetOpMode(OpMode)
        ' GetContMode's Short result is turned into text and compared with the numbers 2 and 1, so
        ' 2 sets speed mode, 1 sets CFM mode and 0 clears both flags.
        ContModeTemp = CStr(GetContMode(ContMode))
        Select Case ContModeTemp
            Case 2 'Speed
                EE.Constant_Speed_Mode = True
            Case 1 'CFM
                EE.Constant_CFM_Mode = True
            Case Else
                EE.Constant_CFM_Mode = False
                EE.Constant_Speed_Mode = False
        End Select
        strTmp = HorsePower
        ' An empty HorsePower leaves the EE value unchanged; a name other than "ONESIXTH" in any
        ' case throws from GetHorsePower.
        If strTmp <> "" Then
            EE.Horsepower = CType(GetHorsePower(strTmp), UserMemory.HP)
        End If
        ' SpeedRange is lower-cased, so "Low" and "LOW" both match; any value other than low or
        ' high leaves the EE setting as it was.
        strTmp = SpeedRange.ToLower
        Select Case strTmp
            Case "low"                                          '  LOW SPEED RANGE
                CType(EE, UserMemorySAMM).SpeedRange = UserMemory.Speed_Range.Low
            Case "high"                                         '  HIGH SPEED RANGE
                CType(EE, UserMemorySAMM).SpeedRange = UserMemory.Speed_Range.High
        End Select
        strTmp = Output
        ' Unlike SpeedRange, the output names must match exactly in case, and an unmatched value
        ' leaves OutputState as it was.
        Select Case strTmp
            Case "Output_OFF"
                EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "Output_ON"
                EE.OutputState = UserMemory.Output_Mode.Output_ON
            Case "Output_Hall"
                EE.OutputState = UserMemory.Output_Mode.Output_Hall
            Case "Output_Tach"
                EE.OutputState = UserMemory.Output_Mode.Output_Tach
        End Select
        strTmp = Poles
        ' An empty Poles or Pulses keeps the current EE value.
        If Not strTmp = "" Then
            ' CShort throws on non-numeric text or on values outside the Short range, and that
            ' stops every write after this point.
            CType(EE, UserMemorySAMM).NumPoles = CShort(strTmp)
        End If
        strTmp = Pulses
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).NumPulses = CShort(strTmp)
        End If
        strTmp = t0Demand
        If Not strTmp = "" Then
            ' Convert.ToInt16 with the en-US format throws FormatException on text such as "1,5"
            ' and OverflowException above 32767, so the tap demands must fit in 16 bits.
            EE.Demand(UserMemory.Tap.T0) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = t1Demand
        If Not strTmp = "" Then
            EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = t2Demand
        If Not strTmp = "" Then
            EE.Demand(UserMemory.Tap.T2) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = VSpdMinDemand
        If Not strTmp = "" Then
            EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = VSpdMaxDemand
        If Not strTmp = "" Then
            EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = t0RotDir
        If Not strTmp = "" Then
            ' RotDir throws on anything other than "CW" or "CCW", so a rotation string that does
            ' not match exactly stops the write here.
            EE.Rotation(UserMemory.Tap.T0) = RotDir(strTmp)
        End If

        strTmp = t1RotDir
        If Not strTmp = "" Then
            EE.Rotation(UserMemory.Tap.T1) = RotDir(strTmp)
        End If
        strTmp = t2RotDir
        If Not strTmp = "" Then
            EE.Rotation(UserMemory.Tap.T2) = RotDir(strTmp)
        End If

        strTmp = VSpdRotDir
        If Not strTmp = "" Then
            EE.PWMRotation = RotDir(strTmp)
        End If

        'Demand Constants - NOTE: these values are 32 bits long
        strTmp = A1
        If Not strTmp = "" Then
            ' The A constants are parsed as Int32, unlike the 16-bit demands and feedback
            ' constants, so values up to 2147483647 are accepted.
            CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A1) = Convert.ToInt32(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = A2
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A2) = Convert.ToInt32(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = A3
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A3) = Convert.ToInt32(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = A4
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).DemandConstant_Power(UserMemory.ConstantLetter.A4) = Convert.ToInt32(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = Ki
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).FeedbackConstant(UserMemory.FeedbackConstantLetter.Ki) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = Kd
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kd) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        strTmp = Kp
        If Not strTmp = "" Then
            CType(EE, UserMemorySAMM).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kp) = Convert.ToInt16(strTmp, SyvaRa.ECM_Model.numberFormatEnUS)
        End If

        'Done filling in the basic values from the panel ... check and process any overrides
        For Each ovr In m_Overrides
            ' Overrides run after all the basic fields, so an override naming the same parameter
            ' replaces the value written above.
            If Not ovr Is Nothing Then
                strAttrib = ovr.AttribName
                strValue = ovr.AttribValue
                ' The prefix is added back only when EE reports that the prefixed parameter
                ' exists; otherwise the name is used exactly as given. This is the reverse of the
                ' stripping done in ReadFromEE.
                If EE.ParameterExist(MemoryMap.ParameterPrefix & strAttrib) Then
                    strAttrib = MemoryMap.ParameterPrefix & strAttrib
                End If
                ' The override flag is set before the value is written, for every entry,
                ' regardless of which size branch follows.
                EE.Override(strAttrib) = True   'Seems to work better here, but only for Model overrides... not for UI Overrides (not sure of others)

                'Get the size of the parameter and assign to byte, word or long
                Select Case EE.GetParameterSize(strAttrib)
                    ' The value is parsed as Int16 and then masked to 8 bits. For example, "300"
                    ' gives 300 And 255 = 44, and "-1" gives 255.
                    Case "B"
                        EE.ByteValueAt(strAttrib) = CType(CType(Int16.Parse(strValue, SyvaRa.ECM_Model.numberFormatEnUS), Integer) And &HFF, Byte)
                    Case "W"
                        ' The value is masked to 16 bits, so "70000" stores 4464 and "-1" stores
                        ' 65535.
                        EE.WordValueAt(strAttrib) = Integer.Parse(strValue, SyvaRa.ECM_Model.numberFormatEnUS) And &HFFFF
                    Case "L"
                        ' Long parameters are parsed as Int64 and passed on without any masking.
                        EE.LongWordValueAt(strAttrib) = Int64.Parse(strValue, SyvaRa.ECM_Model.numberFormatEnUS)
                    Case Else
                        ' Any other size code is treated as a byte, but the value is parsed as
                        ' Integer, so numbers beyond the Int16 range are accepted before the mask
                        ' is applied.
                        EE.ByteValueAt(strAttrib) = CType(Integer.Parse(strValue, SyvaRa.ECM_Model.numberFormatEnUS) And &HFF, Byte)
                End Select
            End If
        Next

    End Sub
End Class
