' Converts a motor program between three forms: string fields held in the keyed m_fields store,
' the motorProgram XML element, and the typed memory image UserMemory59. LoadProgramNode fills the
' fields from XML, and GetXML writes them back out, encoding most values for schema 7 and later.
' ReadFromEE copies memory values into the fields as text, and WriteToEE parses the fields back
' into memory and then applies the override list. An override name loses the
' MemoryMap.ParameterPrefix on the way out of memory and gets it back on the way in. The memory
' object must be assigned before InitFields runs, because the two high-limit fields are seeded
' from its bytes.
Imports System.ComponentModel

Public Class ECM_Model_59
    Inherits ECM_Model

    Public Sub New(ByVal MapPath As String)
        ' Me.New must be the first statement, so the chained constructor has already run its own
        ' load check, assigned m_EE and called InitFields before the lines below run; the check
        ' and InitFields then run a second time.
        Me.New(New UserMemory59(MapPath))
        ' Loads the shared MPT and group data only when neither flag is set yet.
        If m_mptsLoaded = False AndAlso m_groupsLoaded = False Then
            LoadMPTsAndGroups(MapPath)
        End If
        InitFields()
    End Sub

    ''' <summary>
    ''' Assigns m_EE before InitFields, because InitFields reads the _nvCutOff and _nvCutNL bytes
    ''' from it.
    ''' </summary>
    Public Sub New(ByVal EE As UserMemory59)
        If m_mptsLoaded = False AndAlso m_groupsLoaded = False Then
            ' With no map path here, the load is attempted with an empty path.
            LoadMPTsAndGroups("")
        End If
        m_EE = EE
        InitFields()
    End Sub

    Private Sub InitFields()
        ' Clearing first lets InitFields run more than once without the Add calls below meeting
        ' keys from an earlier run.
        m_fields.Clear()

        ' Every key used by the properties and by ReadFromEE must be added here, since the getters
        ' and setters index m_fields directly by key.
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("poles", String.Empty)
        m_fields.Add("controlmode", String.Empty)
        m_fields.Add("pulses", String.Empty)
        m_fields.Add("outputstate", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("airflowdemandmax", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("vspdoff", String.Empty)
        m_fields.Add("motoroffatzerodc", String.Empty)
        m_fields.Add("a1", String.Empty)
        m_fields.Add("a2", String.Empty)
        m_fields.Add("a3", String.Empty)
        m_fields.Add("a4", String.Empty)
        m_fields.Add("ki", String.Empty)
        m_fields.Add("kp", String.Empty)
        m_fields.Add("kd", String.Empty)
        ' Unlike the other fields, this one starts with a value: the _nvCutOff byte converted to
        ' speed units by UserMemory59.DemandInSpeedUnits.
        m_fields.Add("hilimitspeed", CType(m_EE, UserMemory59).DemandInSpeedUnits(m_EE.ByteValueAt("_nvCutOff")).ToString)
        ' Holds the raw _nvCutNL byte as decimal text, with no unit conversion.
        m_fields.Add("hilimitrate", m_EE.ByteValueAt("_nvCutNL").ToString)
    End Sub

    ''' <summary>
    ''' Each property below is a plain pass-through to one m_fields key, so reads and writes of the
    ''' property and of the key are the same value.
    ''' </summary>
    Public Property Poles() As String
        Get
            Return m_fields("poles")
        End Get
        Set(ByVal value As String)
            m_fields("poles") = value
        End Set
    End Property

    Public Overrides Property ContMode() As String
        Get
            Return m_fields("controlmode")
        End Get
        Set(ByVal value As String)
            m_fields("controlmode") = value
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

    Public Property OutputState() As String
        Get
            Return m_fields("outputstate")
        End Get
        Set(ByVal value As String)
            m_fields("outputstate") = value
        End Set
    End Property

    Public Property AirflowDemandMax() As String
        Get
            Return m_fields("airflowdemandmax")
        End Get
        Set(ByVal value As String)
            m_fields("airflowdemandmax") = value
        End Set
    End Property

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

    Public Property MotorOffAtZeroDC() As String
        Get
            Return m_fields("motoroffatzerodc")
        End Get
        Set(ByVal value As String)
            m_fields("motoroffatzerodc") = value
        End Set
    End Property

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

    Public Property Ki() As String
        Get
            Return m_fields("ki")
        End Get
        Set(ByVal value As String)
            m_fields("ki") = value
        End Set
    End Property

    Public Property Kp() As String
        Get
            Return m_fields("kp")
        End Get
        Set(ByVal value As String)
            m_fields("kp") = value
        End Set
    End Property

    Public Property Kd() As String
        Get
            Return m_fields("kd")
        End Get
        Set(ByVal value As String)
            m_fields("kd") = value
        End Set
    End Property

    ''' <summary>
    ''' Starts out derived from memory in InitFields, but can then be overwritten from XML or by
    ''' ReadFromEE's caller.
    ''' </summary>
    Public Property HiLimitSpeed() As String
        Get
            Return m_fields("hilimitspeed")
        End Get
        Set(ByVal value As String)
            m_fields("hilimitspeed") = value
        End Set
    End Property

    'Hilimit rate never changes--the user cannot change it
    Public ReadOnly Property HiLimitRate() As String
        Get
            Return m_fields("hilimitrate")
        End Get
    End Property

    ''' <summary>
    ''' Matching is case-sensitive, and any text other than "CFM" falls to 2, the same code as
    ''' "SPEED". For example, "cfm" in lower case selects speed mode.
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Short
        Select Case strContMode
            Case "SPEED"
                Return 2
            Case "CFM"
                Return 1
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Case-sensitive match on the mode name; unknown or empty text falls back to TSTAT and does
    ''' not throw.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Select Case strOpMode
            Case "TSTAT"
                Return UserMemory.OperatingMode.TSTAT
            Case "PWM"
                Return UserMemory.OperatingMode.PWM
            Case "SERIAL"
                Return UserMemory.OperatingMode.SERIAL
            Case "AUTOSWITCH"
                Return UserMemory.OperatingMode.AUTOSWITCH
            Case Else
                Return UserMemory.OperatingMode.TSTAT
        End Select
    End Function

    ''' <summary>
    ''' Upper-cases the text first, so "OneHalf" and "ONEHALF" both match. The returned code is cast
    ''' to UserMemory.HP by WriteToEE.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short
        Select Case strHP.ToUpper
            Case "ONEFIFTEENTH"
                Return 38
            Case "ONETENTH"
                Return 39
            Case "ONETHIRD"
                Return 3
            Case "ONEHALF"
                Return 4
            Case "THREEQUARTER"
                Return 5
            Case "ONE"
                Return 6
            Case Else
                ' Throws on unknown text. Because WriteToEE sets horsepower first, a bad value
                ' there stops the write before any other field reaches memory.
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Case-sensitive; only "CW" and "CCW" map to a rotation code.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Select Case strRot
            Case "CW"
                Return 0
            Case "CCW"
                Return 1
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    Private Sub WriteOpModeToEE()
        ' OpMode text goes through GetOpMode, so an unrecognized name writes TSTAT to memory.
        m_EE.OpMode = CType(GetOpMode(Me.OpMode), UserMemory.OperatingMode)
    End Sub

    Private Sub WriteContModeToEE()
        ' Code 2 sets the speed flag. Code 1 sets the CFM flag only when memory reports CFM mode
        ' as allowed, and otherwise falls back to setting the speed flag.
        Select Case GetContMode(Me.ContMode)
            Case 0
                m_EE.Constant_Speed_Mode = False
                m_EE.Constant_CFM_Mode = False
            Case 2
                m_EE.Constant_Speed_Mode = True
            Case 1
                If m_EE.Constant_CFM_Mode_Allowed Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_Speed_Mode = True
                End If
            Case Else
        End Select

    End Sub

    Private Sub WriteOutputStateToEE()
        ' Compares the text against each Output_Mode member name. ReadFromEE fills OutputState
        ' with the same ToString form, so a read-then-write round trip matches. Text that matches
        ' no member leaves the memory value unchanged.
        Select Case Me.OutputState
            Case UserMemory.Output_Mode.Output_OFF.ToString
                EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case UserMemory.Output_Mode.Output_Tach.ToString
                EE.OutputState = UserMemory.Output_Mode.Output_Tach
            Case UserMemory.Output_Mode.Output_Blink.ToString
                EE.OutputState = UserMemory.Output_Mode.Output_Blink
            Case UserMemory.Output_Mode.Output_Limit_Over_Speed.ToString
                EE.OutputState = UserMemory.Output_Mode.Output_Limit_Over_Speed
            Case UserMemory.Output_Mode.Output_Limit_Over_Under_Speed.ToString
                EE.OutputState = UserMemory.Output_Mode.Output_Limit_Over_Under_Speed
            Case UserMemory.Output_Mode.Output_Limit_Under_Speed.ToString
                EE.OutputState = UserMemory.Output_Mode.Output_Limit_Under_Speed
        End Select
    End Sub

    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)

        ' Decoding is turned on for every field that calls DecodeText, whatever the schema version
        ' passed in.
        Const doDecode As Boolean = True
        For Each node As Xml.XmlNode In element.ChildNodes
            ' Element names are lower-cased before matching, so the mixed-case names GetXML writes
            ' (for example "VSpdRotDir") are found. Unrecognized elements such as "checksum" are
            ' skipped.
            Select Case node.Name.ToLower
                Case "publicationstatus"
                    PublicationStatus = GetPublicationStatus(node.InnerText)
                Case "editedby"
                    Editor = node.InnerText.ToString()
                Case "lastedited"
                    LastEdited = node.InnerText.ToString()
                Case "notes"
                    Notes = node.InnerText.ToString()
                Case "oemprtnbr"
                    OEMPartNumber = node.InnerText.ToString()
                Case "rpnbr"
                    RPartNumber = node.InnerText.ToString()
                Case "horsepower"
                    ' Horsepower, poles and motoroffatzerodc are taken as raw text; GetXML writes
                    ' these three without encoding in every schema version.
                    HorsePower = node.InnerText.ToString()
                Case "poles"
                    Poles = node.InnerText.ToString()
                Case "operatingmode"
                    OpMode = DecodeText(node.InnerText, doDecode)
                Case "controlmode"
                    ContMode = DecodeText(node.InnerText, doDecode)
                Case "guid"
                    ' The Guid constructor throws a FormatException if the text is not a valid
                    ' GUID.
                    EE.GUID_ee = New Guid(node.InnerText)
                Case "pgmvolts"
                    EE.ProgramExpectedVoltage = node.InnerText
                Case "pulses"
                    Pulses = DecodeText(node.InnerText, doDecode)
                Case "outputstate"
                    OutputState = (DecodeText(node.InnerText, doDecode))
                Case "overrides"
                    LoadOverridesFromXML(node, doDecode)
                Case "vspdrotdir"
                    VSpdRotDir = DecodeText(node.InnerText, doDecode)
                Case "airflowdemandmax"
                    AirflowDemandMax = DecodeText(node.InnerText, doDecode)
                Case "vspdmindemand"
                    VSpdMinDemand = DecodeText(node.InnerText, doDecode)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = DecodeText(node.InnerText, doDecode)
                Case "vspdon"
                    VSpdOn = DecodeText(node.InnerText, doDecode)
                Case "vspdoff"
                    VSpdOff = DecodeText(node.InnerText, doDecode)
                Case "motoroffatzerodc"
                    MotorOffAtZeroDC = node.InnerText
                Case "a1"
                    A1 = DecodeText(node.InnerText, doDecode)
                Case "a2"
                    A2 = DecodeText(node.InnerText, doDecode)
                Case "a3"
                    A3 = DecodeText(node.InnerText, doDecode)
                Case "a4"
                    A4 = DecodeText(node.InnerText, doDecode)
                Case "ki"
                    Ki = DecodeText(node.InnerText, doDecode)
                Case "kp"
                    Kp = DecodeText(node.InnerText, doDecode)
                Case "kd"
                    Kd = DecodeText(node.InnerText, doDecode)
                Case "labeldesign"
                    ' Label designs from schema versions below 12 are stored decoded and are
                    ' rebuilt here. From 12 on, the encoded text is kept as it stands.
                    If schemaVersion < 12 Then


                        Dim defStr As String = DecodeText(node.InnerText, True)
                        ' An empty decoded design clears the encoded definition instead of being
                        ' parsed, because LoadXml would throw on empty text.
                        If defStr = "" Then
                            EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim designDoc As New Xml.XmlDocument
                            ' With no resolver, LoadXml does not fetch external entities or DTDs
                            ' referenced by the design text. Malformed text still throws an
                            ' XmlException.
                            designDoc.XmlResolver = Nothing
                            designDoc.LoadXml(defStr)
                            ' Only top-level nodes are examined, so padding is added only when the
                            ' root element is named drawablepicture, and only to its direct
                            ' children.
                            For Each defNode As Xml.XmlNode In designDoc.ChildNodes
                                If defNode.Name.ToLower = "drawablepicture" Then
                                    For Each pictureNode As Xml.XmlNode In defNode
                                        ' Only linear barcodes get padding: any barcode element
                                        ' whose text mentions datamatrix or qrcode, in any case,
                                        ' is left as it is.
                                        If pictureNode.Name.ToLower = "drawablebarcode" AndAlso Not pictureNode.InnerText.ToLower.Contains("datamatrix") AndAlso Not pictureNode.InnerText.ToLower.Contains("qrcode") Then
                                            Dim newNode As Xml.XmlNode = designDoc.CreateElement("PaddingLeft")
                                            ' The integer 10 is converted implicitly to the text
                                            ' "10".
                                            newNode.InnerText = 10
                                            pictureNode.AppendChild(newNode)

                                            newNode = designDoc.CreateElement("PaddingRight")
                                            newNode.InnerText = 10
                                            pictureNode.AppendChild(newNode)
                                        End If
                                    Next
                                End If
                            Next
                            ' Stored through ReportDefinition, not EncodedReportDefinition,
                            ' because designDoc holds plain XML at this point.
                            EE.Label.ReportDefinition = designDoc.OuterXml
                        End If
                    Else
                        EE.Label.EncodedReportDefinition = node.InnerText.ToString()
                    End If

                Case "labeldistdesign"
                    EE.LabelDistributor.EncodedReportDefinition = node.InnerText.ToString()
            End Select
        Next
    End Sub

    'Private method to be used for legacy xml stuffing in the overrides for the Description
    Private Sub LoadOverridesFromXML(ByVal node As Xml.XmlNode, ByVal b64Enc As Boolean)

        'Read the data into the ArrayList
        mOverrides.Clear()
        ' Each child node, whatever its name, yields one Override entry. A missing attribName or
        ' attribValue child leaves that member at its default.
        For Each ovrNode As Xml.XmlNode In node.ChildNodes
            Dim aOverride As New Override
            For Each Item As System.Xml.XmlNode In ovrNode.ChildNodes
                Select Case Item.Name.ToLower
                    Case "attribname"
                        aOverride.AttribName = DecodeText(Item.InnerText, b64Enc)
                    Case "attribvalue"
                        aOverride.AttribValue = DecodeText(Item.InnerText, b64Enc)
                End Select
            Next
            mOverrides.Add(aOverride)
        Next

    End Sub
    ''' <summary>
    ''' Writes one override element per list entry, in list order. Values are raw below schema 7 and
    ''' passed through UserMemory.Encode from 7 on, matching the rule used for the other fields in
    ''' GetXML.
    ''' </summary>
    Private Sub AppendOverrides(ByVal xmlBuilder As XMLBuilder, ByVal SchemaVer As Integer)

        xmlBuilder.AppendXMLOpenElement("overrides")
        For i As Integer = 0 To mOverrides.Count - 1
            xmlBuilder.AppendXMLOpenElement("override")
            Dim aOverride As Override = mOverrides.Item(i)
            If SchemaVer < 7 Then
                xmlBuilder.AppendXMLElement("attribName", aOverride.AttribName)
                xmlBuilder.AppendXMLElement("attribValue", aOverride.AttribValue)
            Else
                xmlBuilder.AppendXMLElement("attribName", UserMemory.Encode(aOverride.AttribName))
                xmlBuilder.AppendXMLElement("attribValue", UserMemory.Encode(aOverride.AttribValue))
            End If
            xmlBuilder.AppendXMLCloseElement("override")
        Next
        xmlBuilder.AppendXMLCloseElement("overrides")
    End Sub

    ''' <summary>
    ''' Identifies this model as using memory map type 59.
    ''' </summary>
    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return UserMemory.MemoryMapTypes.MemoryMapType_59
        End Get
    End Property

    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim xmlBuilder As New XMLBuilder("", IndentSpaces)

        ' The name attribute is escaped with SecurityElement.Escape so that characters such as &,
        ' < or a quote in MdlName cannot break the element.
        xmlBuilder.AppendPlainText(String.Format("<motorProgram id=""{0}"" name=""{1}"">", ID.ToString, System.Security.SecurityElement.Escape(MdlName)))
        xmlBuilder.AppendLine()
        xmlBuilder.AddIndentLevel()

        xmlBuilder.AppendXMLElement("publicationStatus", PublicationStatus.ToString)

        'Get the user name
        Dim strUserName As String = String.Empty
        ' A failure to read the user name is ignored; the Finally block substitutes "Unknown" for
        ' an empty name in every case.
        Try
            strUserName = System.Environment.UserName
        Catch excp As System.Exception
            'Not a high priority here.  Any field can be left blank.
        Finally
            If strUserName = String.Empty Then
                strUserName = "Unknown"
            End If
        End Try

        ' Only the program named by MotorProgramName gets a fresh editor and invariant-culture
        ' timestamp. Every other program keeps its stored Editor and LastEdited.
        If Not String.IsNullOrEmpty(MotorProgramName) And MdlName = MotorProgramName Then
            xmlBuilder.AppendXMLElement("editedBy", strUserName)
            xmlBuilder.AppendXMLElement("lastEdited", Now.ToString(cultureInvariant))
        Else
            xmlBuilder.AppendXMLElement("editedBy", Editor)
            If LastEdited <> Nothing Then xmlBuilder.AppendXMLElement("lastEdited", LastEdited)
            ' The two conditions are complementary, so exactly one lastEdited element is written,
            ' with the current time used when none is stored.
            If LastEdited = Nothing Then xmlBuilder.AppendXMLElement("lastEdited", Now.ToString(cultureInvariant))
        End If

        xmlBuilder.AppendXMLElement("notes", Notes)
        xmlBuilder.AppendXMLElement("oemprtnbr", OEMPartNumber)
        xmlBuilder.AppendXMLElement("rpnbr", RPartNumber)
        ' The checksum is always written as "0"; LoadProgramNode ignores this element when
        ' reading.
        xmlBuilder.AppendXMLElement("checksum", "0")
        xmlBuilder.AppendXMLElement("horsepower", HorsePower)
        xmlBuilder.AppendXMLElement("poles", Poles)
        ' Below schema 7 values are written as plain text. From 7 on they go through
        ' UserMemory.Encode, which LoadProgramNode reverses with DecodeText.
        If SchemaVer < 7 Then
            xmlBuilder.AppendXMLElement("operatingMode", OpMode)
            xmlBuilder.AppendXMLElement("controlMode", ContMode)
        Else
            xmlBuilder.AppendXMLElement("operatingMode", UserMemory.Encode(OpMode))
            xmlBuilder.AppendXMLElement("controlMode", UserMemory.Encode(ContMode))
        End If
        xmlBuilder.AppendXMLElement("guid", EE.GUID_ee.ToString())
        xmlBuilder.AppendXMLElement("pgmvolts", EE.ProgramExpectedVoltage)
        If SchemaVer < 7 Then
            xmlBuilder.AppendXMLElement("pulses", Pulses)
            xmlBuilder.AppendXMLElement("outputState", OutputState)
            ' The overrides block is placed between outputState and VSpdRotDir in both branches,
            ' keeping element order the same across schema versions.
            AppendOverrides(xmlBuilder, SchemaVer)
            xmlBuilder.AppendXMLElement("VSpdRotDir", VSpdRotDir)
            xmlBuilder.AppendXMLElement("AirflowDemandMax", AirflowDemandMax)
            xmlBuilder.AppendXMLElement("VSpdMinDemand", VSpdMinDemand)
            xmlBuilder.AppendXMLElement("VSpdMaxDemand", VSpdMaxDemand)
            xmlBuilder.AppendXMLElement("VSpdOn", VSpdOn)
            xmlBuilder.AppendXMLElement("VSpdOff", VSpdOff)
        Else
            xmlBuilder.AppendXMLElement("pulses", UserMemory.Encode(Pulses))
            xmlBuilder.AppendXMLElement("outputState", UserMemory.Encode(OutputState))
            AppendOverrides(xmlBuilder, SchemaVer)
            xmlBuilder.AppendXMLElement("VSpdRotDir", UserMemory.Encode(VSpdRotDir))
            xmlBuilder.AppendXMLElement("AirflowDemandMax", UserMemory.Encode(AirflowDemandMax))
            xmlBuilder.AppendXMLElement("VSpdMinDemand", UserMemory.Encode(VSpdMinDemand))
            xmlBuilder.AppendXMLElement("VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand))
            xmlBuilder.AppendXMLElement("VSpdOn", UserMemory.Encode(VSpdOn))
            xmlBuilder.AppendXMLElement("VSpdOff", UserMemory.Encode(VSpdOff))
        End If
        ' Written unencoded in every schema, matching LoadProgramNode, which reads it without
        ' decoding.
        xmlBuilder.AppendXMLElement("MotorOffAtZeroDC", MotorOffAtZeroDC)
        If SchemaVer < 7 Then
            xmlBuilder.AppendXMLElement("A1", A1)
            xmlBuilder.AppendXMLElement("A2", A2)
            xmlBuilder.AppendXMLElement("A3", A3)
            xmlBuilder.AppendXMLElement("A4", A4)
            xmlBuilder.AppendXMLElement("Ki", Ki)
            xmlBuilder.AppendXMLElement("Kp", Kp)
            xmlBuilder.AppendXMLElement("Kd", Kd)
            xmlBuilder.AppendXMLElement("HiLimitSpeed", HiLimitSpeed)
            xmlBuilder.AppendXMLElement("HiLimitRate", HiLimitRate)
        Else
            xmlBuilder.AppendXMLElement("A1", UserMemory.Encode(A1))
            xmlBuilder.AppendXMLElement("A2", UserMemory.Encode(A2))
            xmlBuilder.AppendXMLElement("A3", UserMemory.Encode(A3))
            xmlBuilder.AppendXMLElement("A4", UserMemory.Encode(A4))
            xmlBuilder.AppendXMLElement("Ki", UserMemory.Encode(Ki))
            xmlBuilder.AppendXMLElement("Kp", UserMemory.Encode(Kp))
            xmlBuilder.AppendXMLElement("Kd", UserMemory.Encode(Kd))
            xmlBuilder.AppendXMLElement("HiLimitSpeed", UserMemory.Encode(HiLimitSpeed))
            xmlBuilder.AppendXMLElement("HiLimitRate", UserMemory.Encode(HiLimitRate))
        End If
        ' Always the encoded definition, whatever the schema. A reader at schema 12 or later
        ' stores it back unchanged, while older readers decode and rebuild it.
        xmlBuilder.AppendXMLElement("labelDesign", EE.Label.EncodedReportDefinition)
        xmlBuilder.AppendXMLElement("labelDistDesign", EE.LabelDistributor.EncodedReportDefinition)
        xmlBuilder.AppendPlainText("</motorProgram>")
        xmlBuilder.AppendLine()

        Return xmlBuilder.ToString()

    End Function

    ''' <summary>
    ''' Reports ECM_59 as the product type for this model.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_59
        End Get
    End Property

    Public Overrides Sub ReadFromEE()
        ' Every value is stored as ToString text, so enum fields hold member names and numbers use
        ' the current culture's formatting.
        HorsePower = m_EE.Horsepower.ToString
        OpMode = m_EE.OpMode.ToString
        ' The control mode text comes from RegMode, not from the two constant-mode flags that
        ' WriteContModeToEE sets.
        ContMode = m_EE.RegMode.ToString
        OutputState = m_EE.OutputState.ToString
        VSpdRotDir = m_EE.PWMRotation.ToString
        AirflowDemandMax = CType(m_EE, UserMemory59).AirflowDemandMax.ToString
        VSpdMinDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString
        VSpdMaxDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString
        VSpdOn = m_EE.PWMTurnOnPoint.ToString
        VSpdOff = m_EE.PWMTurnOffPoint.ToString
        MotorOffAtZeroDC = CType(m_EE, UserMemory59).MotorOffAtZeroDC.ToString
        A1 = CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A1).ToString
        A2 = CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A2).ToString
        A3 = CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A3).ToString
        A4 = CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A4).ToString
        Ki = CType(m_EE, UserMemory59).FeedbackConstant(UserMemory.FeedbackConstantLetter.Ki).ToString
        Kp = CType(m_EE, UserMemory59).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kp).ToString
        Kd = CType(m_EE, UserMemory59).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kd).ToString
        'Load up the overrides collection--part 1 of 3
        m_Overrides.Clear()
        Dim dictEnum As IDictionaryEnumerator = m_EE.ModelOverrides.GetEnumerator()
        While dictEnum.MoveNext
            Dim aOverride As New Override
            ' Strips MemoryMap.ParameterPrefix so that override names are stored without it. For
            ' example, a 10-character key with a 3-character prefix keeps its last 7 characters.
            ' Keys without the prefix are kept whole.
            If dictEnum.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                aOverride.AttribName = Strings.Right(dictEnum.Key.ToString, Len(dictEnum.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                aOverride.AttribName = dictEnum.Key.ToString
            End If

            ' Each value is kept as text and is parsed back by size in WriteToEE.
            aOverride.AttribValue = dictEnum.Value.ToString
            m_Overrides.Add(aOverride)
        End While
    End Sub

    Public Overrides Sub WriteToEE()

        Dim strVal As String
        Dim strParam As String
        Dim strValue As String
        Dim aOverride As Override

        'UserMemory59 specific
        strVal = HorsePower
        ' Empty horsepower text leaves memory unchanged; unknown text throws from GetHorsePower
        ' before anything else is written.
        If strVal <> "" Then m_EE.Horsepower = CType(GetHorsePower(strVal), UserMemory.HP)
        If Not String.IsNullOrEmpty(Poles) Then
            'Poles
        End If
        ' Op mode, control mode and output state are written before any numeric field, so they are
        ' already in memory if a later step throws.
        WriteOpModeToEE()
        WriteContModeToEE()
        WriteOutputStateToEE()
        ' Empty text leaves the rotation unchanged. RotDir throws for any other text than "CW" or
        ' "CCW". By then the mode and output state are already written, and nothing after this line
        ' is written.
        If Not String.IsNullOrEmpty(Me.VSpdRotDir) Then m_EE.PWMRotation = CType(RotDir(Me.VSpdRotDir), UserMemory.Rotation_Direction)
        Dim parsedValue As Short
        ' Each numeric field is written only when it is non-empty and parses as a Short with
        ' NumberStyles.Any in en-US format. For example, "1,200" becomes 1200, while "1.5" or
        ' "40000" fails and leaves memory unchanged. The shared parsedValue is assigned only when
        ' its own parse succeeds.
        If Not String.IsNullOrEmpty(AirflowDemandMax) AndAlso Short.TryParse(AirflowDemandMax, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then CType(m_EE, UserMemory59).AirflowDemandMax = parsedValue
        If Not String.IsNullOrEmpty(VSpdMinDemand) AndAlso Short.TryParse(VSpdMinDemand, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = parsedValue
        If Not String.IsNullOrEmpty(VSpdMaxDemand) AndAlso Short.TryParse(VSpdMaxDemand, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = parsedValue
        If Not String.IsNullOrEmpty(VSpdOn) AndAlso Short.TryParse(VSpdOn, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then m_EE.PWMTurnOnPoint = parsedValue
        If Not String.IsNullOrEmpty(VSpdOff) AndAlso Short.TryParse(VSpdOff, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then m_EE.PWMTurnOffPoint = parsedValue
        ' Boolean.TryParse accepts "True" or "False" in any case, which matches the ToString text
        ' ReadFromEE stores.
        If Not String.IsNullOrEmpty(MotorOffAtZeroDC) Then Boolean.TryParse(MotorOffAtZeroDC, CType(m_EE, UserMemory59).MotorOffAtZeroDC)
        ' The four airflow constants go through ParseToDouble and are not checked for empty text
        ' here.
        ParseToDouble(A1, CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A1))
        ParseToDouble(A2, CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A2))
        ParseToDouble(A3, CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A3))
        ParseToDouble(A4, CType(m_EE, UserMemory59).DemandConstant_Airflow(UserMemory.ConstantLetter.A4))
        ' These Short parses pass the memory property itself as the result argument and have no
        ' empty-text check, unlike the demand fields above.
        Short.TryParse(Ki, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, CType(m_EE, UserMemory59).FeedbackConstant(UserMemory.FeedbackConstantLetter.Ki))
        Short.TryParse(Kp, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, CType(m_EE, UserMemory59).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kp))
        Short.TryParse(Kd, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, CType(m_EE, UserMemory59).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kd))
        Short.TryParse(HiLimitSpeed, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, CType(m_EE, UserMemory59).MultHiLimitSpeed)
        ' HiLimitRate is read-only on this model, so this always writes back the _nvCutNL value
        ' InitFields read, unless m_fields was changed directly.
        Short.TryParse(HiLimitRate, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, CType(m_EE, UserMemory59).MultHiLimitRate)

        'Load the overrides--part 2 of 3
        For Each aOverride In m_Overrides
            ' Nothing entries are skipped; each remaining entry is applied in list order.
            If Not aOverride Is Nothing Then
                strParam = aOverride.AttribName
                strValue = aOverride.AttribValue

                'memory map type specific override loading
                If EE.ParameterExist(MemoryMap.ParameterPrefix & strParam) Then strParam = (MemoryMap.ParameterPrefix & strParam)

                'common code for all memory map types
                m_EE.Override(strParam) = True
                strVal = m_EE.GetParameterSize(strParam)
                ' The size code chooses the width: "B" byte, "W" word, "L" long word. Any other
                ' code is treated as a byte.
                Select Case strVal
                    Case "B"
                        ' Short.Parse with only a format provider accepts plain integers, so
                        ' "1,000" throws. The mask keeps the low 8 bits: "300" gives 300 And 255 =
                        ' 44, and "-1" gives 255.
                        m_EE.ByteValueAt(strParam) = Convert.ToByte(Short.Parse(strValue, ECM_Model.numberFormatEnUS) And &HFF)
                    Case "W"
                        ' Keeps the low 16 bits, so "70000" is stored as 70000 And 65535 = 4464.
                        m_EE.WordValueAt(strParam) = Integer.Parse(strValue, ECM_Model.numberFormatEnUS) And &HFFFF
                    Case "L"
                        ' Long values are stored with no masking.
                        m_EE.LongWordValueAt(strParam) = Long.Parse(strValue, ECM_Model.numberFormatEnUS)
                    Case Else
                        ' Parses as Integer rather than Short, so "40000" is accepted here and
                        ' masked to 40000 And 255 = 64, while the same text throws in the "B"
                        ' case.
                        m_EE.ByteValueAt(strParam) = Convert.ToByte(Integer.Parse(strValue, ECM_Model.numberFormatEnUS) And &HFF)
                End Select
            End If
        Next
    End Sub
End Class
