' Keeps the settings of one motor program as text fields and converts them in two directions: to
' and from an XML motorProgram element, and to and from the motor memory object held in m_EE. The
' tap demand, rotation and operating-mode texts live in the lowercase-keyed m_fields table that
' InitFields fills and the tap properties read and write. LoadProgramNode fills these fields from
' XML and WriteToEE then parses them into typed memory values. ReadFromEE does the reverse and
' GetXML serialises the fields. The schema version passed to GetXML and LoadProgramNode decides
' whether field texts are encoded, so both sides must agree on it.
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.Remoting
Imports System.Xml

''' <summary>
''' Holds one CR59 Lorrovex motor program: three tap demand and rotation pairs, horsepower,
''' operating mode and parameter overrides. It moves them between XML program files and motor
''' memory.
''' </summary>
Public Class ECM_Model_CR59_Lorrovex
    Inherits ECM_Model

#Region " Model Map Tab Interface "

#Region "Model Specific Tap Inputs"
    ''' <summary>
    ''' Chains to the memory-object constructor first, which may already load the MPTs and groups
    ''' with an empty path. The path is only used here if neither flag is set after that call.
    ''' InitFields runs again afterwards; because it clears the table first, the repeat is harmless.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemoryCR59Lorrovex(MapPath))
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
        InitFields()
    End Sub

    Public Sub New(ByVal EE As UserMemoryCR59Lorrovex)
        ' Loads the MPTs and groups with an empty path only when neither has been loaded yet. The
        ' memory object is stored before InitFields, so the fields start empty whatever the memory
        ' holds until ReadFromEE or LoadProgramNode runs.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        m_EE = EE
        InitFields()

    End Sub
    ''' <summary>
    ''' Keys are the lowercase names of the tap properties plus "operatingmode". The property
    ''' accessors look up the same NameOf-derived keys, so renaming a property renames its key on
    ''' both sides. Clearing first lets this run more than once without duplicate-key errors from
    ''' Add.
    ''' </summary>
    Private Sub InitFields()
        m_fields.Clear()
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add(NameOf(t0Demand).ToLower(), String.Empty)
        m_fields.Add(NameOf(t0RotDir).ToLower(), String.Empty)
        m_fields.Add(NameOf(t1Demand).ToLower(), String.Empty)
        m_fields.Add(NameOf(t1RotDir).ToLower(), String.Empty)
        m_fields.Add(NameOf(t2Demand).ToLower(), String.Empty)
        m_fields.Add(NameOf(t2RotDir).ToLower(), String.Empty)
    End Sub
    ''' <summary>
    ''' Each tap property stores its value in m_fields under its own lowercase name, so the getters
    ''' depend on InitFields having added that key.
    ''' </summary>
    Public Property t0Demand As String
        Get
            Return m_fields(NameOf(t0Demand).ToLower())
        End Get
        Set(ByVal Value As String)
            m_fields(NameOf(t0Demand).ToLower()) = Value
        End Set
    End Property
    Public Property t0RotDir As String
        Get
            Return m_fields(NameOf(t0RotDir).ToLower())
        End Get
        Set(ByVal Value As String)
            m_fields(NameOf(t0RotDir).ToLower()) = Value
        End Set
    End Property

    Public Property t1Demand As String
        Get
            Return m_fields(NameOf(t1Demand).ToLower())
        End Get
        Set(ByVal Value As String)
            m_fields(NameOf(t1Demand).ToLower()) = Value
        End Set
    End Property
    ''' <summary>
    ''' Shadows hides a base member of the same name. Code that reaches this object through an
    ''' ECM_Model reference uses the base member, not this field.
    ''' </summary>
    Public Shadows Property t1RotDir As String
        Get
            Return m_fields(NameOf(t1RotDir).ToLower())
        End Get
        Set(ByVal Value As String)
            m_fields(NameOf(t1RotDir).ToLower()) = Value
        End Set
    End Property
    Public Property t2Demand As String
        Get
            Return m_fields(NameOf(t2Demand).ToLower())
        End Get
        Set(ByVal Value As String)
            m_fields(NameOf(t2Demand).ToLower()) = Value
        End Set
    End Property
    Public Property t2RotDir As String
        Get
            Return m_fields(NameOf(t2RotDir).ToLower())
        End Get
        Set(ByVal Value As String)
            m_fields(NameOf(t2RotDir).ToLower()) = Value
        End Set
    End Property

    ''' <summary>
    ''' The variable-speed demand is not kept for this model: a set value is discarded and reads
    ''' always return an empty string. GetXML writes no tag for it.
    ''' </summary>
    Public Overrides Property VSpdMinDemand As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Overrides Property VSpdMaxDemand As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Overrides Property VSpdRotDir As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' Matching is case-sensitive: only "CW" and "CCW" are accepted, and any other text, including
    ''' "cw", throws InvalidEnumArgumentException. WriteToEE therefore fails on an unrecognised
    ''' rotation instead of writing a default.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Select Case strRot
            Case "CW"
                Return Convert.ToInt16(UserMemory.Rotation_Direction.CW)
            Case "CCW"
                Return Convert.ToInt16(UserMemory.Rotation_Direction.CCW)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' The text is upper-cased before matching, so "OneHalf" and "ONEHALF" both map to the same
    ''' value. Unknown text throws, and Nothing would fail on ToUpper, which is why WriteToEE skips
    ''' empty horsepower.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short

        Select Case strHP.ToUpper()

            Case "ONEQUARTER"
                Return Convert.ToInt16(UserMemory.HP.ONEQUARTER)
            Case "ONETHIRD"
                Return Convert.ToInt16(UserMemory.HP.ONETHIRD)
            Case "ONEHALF"
                Return Convert.ToInt16(UserMemory.HP.ONEHALF)
            Case "THREEQUARTER"
                Return Convert.ToInt16(UserMemory.HP.THREEQUARTER)
            Case "ONE"
                Return Convert.ToInt16(UserMemory.HP.ONE)
            Case "ONETWENTIETH"
                Return Convert.ToInt16(UserMemory.HP.ONETWENTIETH)
            Case "ONEFIFTEENTH"
                Return Convert.ToInt16(UserMemory.HP.ONEFIFTEENTH)
            Case "ONETENTH"
                Return Convert.ToInt16(UserMemory.HP.ONETENTH)

            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()

        End Select

    End Function

    ''' <summary>
    ''' Unlike RotDir, unknown or differently cased text does not throw; it falls back to TSTAT.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Select Case strOpMode
            Case "TSTAT"
                Return Convert.ToInt16(UserMemory.OperatingMode.TSTAT)
            Case "PWM"
                Return Convert.ToInt16(UserMemory.OperatingMode.PWM)
            Case "SERIAL"
                Return Convert.ToInt16(UserMemory.OperatingMode.SERIAL)
            Case Else
                Return Convert.ToInt16(UserMemory.OperatingMode.TSTAT)
        End Select
    End Function

    ''' <summary>
    ''' Any text other than exactly "SPEED" or "CFM" falls back to SPEED regulation.
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Short

        Select Case strContMode

            Case "SPEED"
                Return Convert.ToInt16(UserMemory.RegulationMode.SPEED)
            Case "CFM"
                Return Convert.ToInt16(UserMemory.RegulationMode.CFM)
            Case Else
                Return Convert.ToInt16(UserMemory.RegulationMode.SPEED)

        End Select

    End Function
    ''' <summary>
    ''' pValue is XML-escaped and inserted between the tags. An IndentSpaces of zero or less writes no
    ''' indent.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0)
        ' Appends to the caller's string through ByRef. For example, pName "notes", pValue "a<b"
        ' and IndentSpaces 2 append two spaces, then the element with the value escaped as
        ' "a&lt;b", then a newline.
        For i As Short = 0 To IndentSpaces - 1
            strXML &= " "
        Next i
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbNewLine
    End Sub
    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            Return UserMemory.MemoryMapTypes.MemoryMapType_59
        End Get
    End Property
    ''' <summary>
    ''' Builds the element by string concatenation. The opening tag, overrides wrapper and closing
    ''' tag sit at IndentSpaces, child tags sit two spaces deeper, and override children sit four
    ''' deeper. For ID 3 and MdlName "A&amp;B" the first line is &lt;motorProgram id="3"
    ''' name="A&amp;amp;B"&gt;. With SchemaVer 7 or higher, the operating mode, tap fields and
    ''' override texts are passed through UserMemory.Encode. LoadProgramNode undoes this for the
    ''' same schema range.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim retStr As String = String.Empty
        Dim iOverride As Integer
        Dim editorName As String = String.Empty
        Dim sTmp As String = String.Empty
        Dim oride As Override
        Dim i As Short

        For i = 0 To IndentSpaces - 1
            sTmp = sTmp & " "
        Next i

        retStr = sTmp & "<motorProgram id=""" & ID.ToString & """" & " name=""" & System.Security.SecurityElement.Escape(MdlName) & """>" & vbNewLine

        'Set the publication status value.
        'This tag was not added until schema version 4.
        'This value will get overwritten when reading the source file when importing into the database if necessary.
        Select Case PublicationStatus
            ' A PublicationStatus outside these five cases writes no publicationStatus tag at all.
            Case ECM_Model.PubState.Undefined
                XMLLine(retStr, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case ECM_Model.PubState.Deleted
                XMLLine(retStr, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case ECM_Model.PubState.Published
                XMLLine(retStr, "publicationStatus", "Published", IndentSpaces + 2)
            Case ECM_Model.PubState.Current
                XMLLine(retStr, "publicationStatus", "Current", IndentSpaces + 2)
            Case ECM_Model.PubState.Archived
                XMLLine(retStr, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select

        Try
            editorName = ""
            ' Reading the user name can throw. The Finally block then turns both a failure and an
            ' empty name into "Unknown".
            editorName = Environment.UserName
        Catch ex As Exception
        Finally
            If editorName = "" Then
                editorName = "Unknown"
            End If
        End Try

        ' When the caller names this very program, it is stamped as edited now by the current
        ' user. Any other program keeps its stored editor, with the current time used only when
        ' LastEdited is unset. Both operands of And are evaluated, which has no side effect here.
        If (MotorProgramName <> "") And (MdlName = MotorProgramName) Then
            XMLLine(retStr, "editedBy", editorName, IndentSpaces + 2)
            XMLLine(retStr, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(retStr, "editedBy", Editor, IndentSpaces + 2)
            If LastEdited <> Nothing Then
                XMLLine(retStr, "lastEdited", LastEdited, IndentSpaces + 2)
            Else
                XMLLine(retStr, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
            End If
        End If

        XMLLine(retStr, "notes", Notes, IndentSpaces + 2)
        XMLLine(retStr, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(retStr, "rpnbr", RPartNumber, IndentSpaces + 2)
        ' The checksum is always written as "0". LoadProgramNode reads it back into Checksum as
        ' text.
        XMLLine(retStr, "checksum", "0", IndentSpaces + 2)
        XMLLine(retStr, "horsepower", HorsePower, IndentSpaces + 2)
        ' Before schema 7 the operating mode is written as plain text; from 7 on it is encoded,
        ' matching isDefaultEncoding in LoadProgramNode.
        If SchemaVer < 7 Then
            XMLLine(retStr, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            XMLLine(retStr, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If
        XMLLine(retStr, "guid", EE.GUID_ee.ToString, IndentSpaces + 2)
        XMLLine(retStr, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)
        If SchemaVer < 7 Then
            XMLLine(retStr, "t0Demand", t0Demand, IndentSpaces + 2)
            XMLLine(retStr, "t0RotDir", t0RotDir, IndentSpaces + 2)
            XMLLine(retStr, "t1Demand", t1Demand, IndentSpaces + 2)
            XMLLine(retStr, "t1RotDir", t1RotDir, IndentSpaces + 2)
            XMLLine(retStr, "t2Demand", t2Demand, IndentSpaces + 2)
            XMLLine(retStr, "t2RotDir", t2RotDir, IndentSpaces + 2)
        Else
            XMLLine(retStr, "t0Demand", UserMemory.Encode(t0Demand), IndentSpaces + 2)
            XMLLine(retStr, "t0RotDir", UserMemory.Encode(t0RotDir), IndentSpaces + 2)
            XMLLine(retStr, "t1Demand", UserMemory.Encode(t1Demand), IndentSpaces + 2)
            XMLLine(retStr, "t1RotDir", UserMemory.Encode(t1RotDir), IndentSpaces + 2)
            XMLLine(retStr, "t2Demand", UserMemory.Encode(t2Demand), IndentSpaces + 2)
            XMLLine(retStr, "t2RotDir", UserMemory.Encode(t2RotDir), IndentSpaces + 2)
        End If
        ' Both label designs are written in their encoded form whatever the schema version. Notes,
        ' part numbers and horsepower are never encoded.
        XMLLine(retStr, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(retStr, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)

        retStr &= sTmp & "<overrides>" & vbNewLine
        ' Each entry is cast to Override, so any other object in the collection would make the
        ' cast throw.
        For iOverride = 0 To mOverrides.Count - 1
            retStr &= sTmp & "    <override>" & vbNewLine
            oride = CType(mOverrides(iOverride), Override)
            If SchemaVer < 7 Then
                XMLLine(retStr, "attribName", oride.AttribName, IndentSpaces + 4)
                XMLLine(retStr, "attribValue", oride.AttribValue, IndentSpaces + 4)
            Else
                XMLLine(retStr, "attribName", UserMemory.Encode(oride.AttribName), IndentSpaces + 4)
                XMLLine(retStr, "attribValue", UserMemory.Encode(oride.AttribValue), IndentSpaces + 4)
            End If
            retStr &= sTmp & "    </override>" & vbNewLine
        Next iOverride
        retStr &= sTmp & "</overrides>" & vbNewLine

        retStr &= sTmp & "</motorProgram>" & vbNewLine

        Return retStr
    End Function

    ''' <summary>
    ''' Defaults for older schemas are applied before the child loop, so a tag present in the file
    ''' overrides them. Tag names are matched case-insensitively and unknown tags are ignored.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        Dim isDefaultEncoding As Boolean = False
        If schemaVersion < 1 Then
            OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If

        If schemaVersion < 2 Then
            EE.GUID_ee = System.Guid.NewGuid()
        End If

        If schemaVersion < 3 Then
            ' For schema versions below 3, the expected voltage is set to "any" and the label is
            ' blanked before the tags are read.
            EE.ProgramExpectedVoltage(True, "") = "any" 'Set PGM Volts to "ANY" since this is a default map.
            EE.Label.ReportDefinition = "" 'Set label to a blank label.
        End If

        If schemaVersion < 4 Then
            ' Set Braking to ON, since this was OFF by default in the original maps
            EE.BrakingOption = True
        End If

        ' isDefaultEncoding tells DecodeText whether the stored texts went through
        ' UserMemory.Encode, which GetXML does only from schema 7 on.
        If schemaVersion < 7 Then
            isDefaultEncoding = False
        Else
            isDefaultEncoding = True
        End If

        If schemaVersion < 10 Then
            EE.LabelDistributor.ReportDefinition = "" 'Set label distributor to a blank label.
        End If

        If schemaVersion < 11 Then
            OEMPartNumber = ""
        End If

        ' Each child is dispatched on its lowercase name, so "T0Demand" and "t0demand" load the
        ' same field. A later duplicate tag overwrites an earlier one.
        For Each node As System.Xml.XmlNode In element.ChildNodes
            Select Case node.Name.ToLower()
                Case "publicationstatus"
                    PublicationStatus = GetPublicationStatus(node.InnerText)
                Case "editedby"
                    Editor = node.InnerText
                Case "lastedited"
                    LastEdited = node.InnerText
                Case "notes"
                    Notes = node.InnerText
                Case "oemprtnbr"
                    OEMPartNumber = node.InnerText
                Case "rpnbr"
                    RPartNumber = node.InnerText
                Case "checksum"
                    Checksum = node.InnerText
                Case "horsepower"
                    HorsePower = node.InnerText
                Case "operatingmode"
                    OpMode = DecodeText(node.InnerText, isDefaultEncoding)
                Case "guid"
                    ' The Guid constructor throws FormatException if the text is not a valid GUID,
                    ' which aborts the rest of the load.
                    EE.GUID_ee = New System.Guid(node.InnerText)
                Case "pgmvolts"
                    EE.ProgramExpectedVoltage(True, "") = node.InnerText
                Case "t0demand"
                    t0Demand = DecodeText(node.InnerText, isDefaultEncoding)
                Case "t0rotdir"
                    t0RotDir = DecodeText(node.InnerText, isDefaultEncoding)
                Case "t1demand"
                    t1Demand = DecodeText(node.InnerText, isDefaultEncoding)
                ' "t1torque" is read as an alternative name for the T1 demand and lands in the
                ' same field.
                Case "t1torque"
                    t1Demand = DecodeText(node.InnerText, isDefaultEncoding)
                Case "t1rotdir"
                    t1RotDir = DecodeText(node.InnerText, isDefaultEncoding)
                Case "t2demand"
                    t2Demand = DecodeText(node.InnerText, isDefaultEncoding)
                Case "t2rotdir"
                    t2RotDir = DecodeText(node.InnerText, isDefaultEncoding)
                Case "labeldesign"
                    'Workaround for some label definitions that got messed up with PDF.
                    If schemaVersion < 12 Then
                        ' Decoding is forced as encoded here, independent of isDefaultEncoding. An
                        ' empty result clears the label instead of being parsed.
                        Dim DefString As String = DecodeText(node.InnerText, True)
                        If DefString = "" Then
                            EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim NewDoc As New XmlDocument
                            ' With no resolver, the parser does not fetch external DTDs or
                            ' entities referenced by the label text.
                            NewDoc.XmlResolver = Nothing
                            NewDoc.LoadXml(DefString)
                            Dim Nodes As XmlNodeList = NewDoc.ChildNodes
                            ' Only the document's direct children are checked, so the
                            ' drawablepicture element must be the root. Its barcode children that
                            ' are neither datamatrix nor qrcode gain PaddingLeft and PaddingRight
                            ' elements of 10.
                            For Each theNode As XmlNode In Nodes
                                If theNode.Name.ToLower() = "drawablepicture" Then
                                    For Each param As XmlNode In theNode
                                        If param.Name.ToLower() = "drawablebarcode" Then
                                            If Not param.InnerText.ToLower().Contains("datamatrix") AndAlso Not param.InnerText.ToLower().Contains("qrcode") Then
                                                Dim TempNode As XmlNode = NewDoc.CreateElement("PaddingLeft")
                                                TempNode.InnerText = 10
                                                param.AppendChild(TempNode)
                                                TempNode = NewDoc.CreateElement("PaddingRight")
                                                TempNode.InnerText = 10
                                                param.AppendChild(TempNode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' The patched document is stored through ReportDefinition, not the
                            ' encoded property, because OuterXml is plain XML.
                            EE.Label.ReportDefinition = NewDoc.OuterXml
                        End If
                    Else
                        EE.Label.EncodedReportDefinition = node.InnerText
                    End If
                Case "labeldistdesign"
                    EE.LabelDistributor.EncodedReportDefinition = node.InnerText
                ' Each override element becomes a new Override appended to mOverrides. Existing
                ' entries are not cleared, so loading twice into the same object keeps both sets.
                ' A missing attribName or attribValue child leaves that member at its default.
                Case "overrides"
                    For Each oride As System.Xml.XmlNode In node.ChildNodes
                        Select Case oride.Name.ToLower()
                            Case "override"
                                Dim rideval As Override = New Override()
                                For Each ride As System.Xml.XmlNode In oride.ChildNodes
                                    Select Case ride.Name.ToLower()
                                        Case "attribname"
                                            rideval.AttribName = DecodeText(ride.InnerText, isDefaultEncoding)
                                        Case "attribvalue"
                                            rideval.AttribValue = DecodeText(ride.InnerText, isDefaultEncoding)
                                    End Select
                                Next
                                mOverrides.Add(rideval)
                        End Select
                    Next
            End Select
        Next
    End Sub

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_CR59_Lorrovex
        End Get
    End Property
    ''' <summary>
    ''' Memory values are turned back into the text forms that WriteToEE parses. Enum.GetName
    ''' returns Nothing for a stored number that has no enum name. Demands use ToString, so a stored
    ''' 250 becomes "250".
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        'model specific parameters
        OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), m_EE.OpMode)
        HorsePower = System.Enum.GetName(GetType(UserMemory.HP), m_EE.Horsepower)
        t0Demand = m_EE.Demand(UserMemory.Tap.T0).ToString()
        t1Demand = m_EE.Demand(UserMemory.Tap.T1).ToString()
        t2Demand = m_EE.Demand(UserMemory.Tap.T2).ToString()
        t0RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T0))
        t1RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T1))
        t2RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T2))
        'overrides
        m_Overrides.Clear()
        Dim OverridesEnum As IDictionaryEnumerator = m_EE.ModelOverrides.GetEnumerator()
        While OverridesEnum.MoveNext()
            Dim oride As New Override()
            ' The parameter prefix is stripped by taking the rightmost Len(key) minus Len(prefix)
            ' characters. A key made of the prefix followed by "Fan" yields "Fan". WriteToEE adds
            ' the prefix back when the prefixed parameter exists.
            If OverridesEnum.Key.ToString().StartsWith(MemoryMap.ParameterPrefix) Then
                oride.AttribName = Right(OverridesEnum.Key.ToString(), Len(OverridesEnum.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                oride.AttribName = OverridesEnum.Key.ToString()
            End If
            oride.AttribValue = OverridesEnum.Value.ToString()
            m_Overrides.Add(oride)
        End While
    End Sub

    ''' <summary>
    ''' Writes the operating mode and regulation mode first, then horsepower, tap demands, rotations
    ''' and overrides. An empty field is skipped, so the memory keeps its previous value for it. Bad
    ''' rotation or horsepower text throws part way through, leaving the earlier writes in place.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        Dim command As String

        Dim regMode As UserMemory.RegulationMode
        Dim attribValue As String
        Dim attribName As String

        m_EE.OpMode = CType(GetOpMode(OpMode), UserMemory.OperatingMode)
        regMode = CType(GetContMode(ContMode), UserMemory.RegulationMode)
        command = regMode.ToString
        Select Case command
            Case UserMemory.RegulationMode.SPEED.ToString
                m_EE.Constant_Speed_Mode = True
            Case UserMemory.RegulationMode.CFM.ToString
                ' CFM regulation is applied only when the memory allows it; otherwise the motor
                ' falls back to constant speed.
                If m_EE.Constant_CFM_Mode_Allowed Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_Speed_Mode = True
                End If
        End Select

        command = HorsePower
        If command <> "" Then
            m_EE.Horsepower = CType(GetHorsePower(command), UserMemory.HP)
        End If

        command = t0Demand
        If command <> "" Then
            ' Demands are parsed with the en-US number format into a 16-bit value. Non-numeric
            ' text throws FormatException and values outside -32768..32767 throw
            ' OverflowException.
            m_EE.Demand(UserMemory.Tap.T0) = Convert.ToInt16(command, numberFormatEnUS)
        End If
        command = t1Demand
        If command <> "" Then
            m_EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(command, numberFormatEnUS)
        End If
        command = t2Demand
        If command <> "" Then
            m_EE.Demand(UserMemory.Tap.T2) = Convert.ToInt16(command, numberFormatEnUS)
        End If
        command = t0RotDir
        If command <> "" Then
            m_EE.Rotation(UserMemory.Tap.T0) = CType(RotDir(command), UserMemory.Rotation_Direction)
        End If
        command = t1RotDir
        If command <> "" Then
            m_EE.Rotation(UserMemory.Tap.T1) = CType(RotDir(command), UserMemory.Rotation_Direction)
        End If
        command = t2RotDir
        If command <> "" Then
            m_EE.Rotation(UserMemory.Tap.T2) = CType(RotDir(command), UserMemory.Rotation_Direction)
        End If
        ' Null entries are skipped. Each override's flag is set before its value is written, and
        ' the parameter size code decides how the text is parsed and masked.
        For Each oride As Override In m_Overrides
            If oride IsNot Nothing Then
                attribName = oride.AttribName
                attribValue = oride.AttribValue
                'Ensure that override names are prefixed with the override prefix
                If EE.ParameterExist(MemoryMap.ParameterPrefix & attribName) Then
                    attribName = MemoryMap.ParameterPrefix & attribName
                End If
                m_EE.Override(attribName) = True
                Select Case m_EE.GetParameterSize(attribName)
                    ' Byte parameters keep only the low 8 bits of a 16-bit parse: "300" gives 300
                    ' And 255 = 44, and "-1" gives 255.
                    Case "B" : m_EE.ByteValueAt(attribName) = Convert.ToByte(Short.Parse(attribValue, numberFormatEnUS) And &HFF%)
                    ' Word parameters keep the low 16 bits: "70000" gives 70000 And 65535 = 4464.
                    Case "W" : m_EE.WordValueAt(attribName) = Integer.Parse(attribValue, numberFormatEnUS) And &HFFFF
                    Case "L" : m_EE.LongWordValueAt(attribName) = Long.Parse(attribValue, numberFormatEnUS)
                    ' An unknown size code is treated as a byte, but parsed as a 32-bit integer
                    ' before masking to 8 bits.
                    Case Else : m_EE.ByteValueAt(attribName) = Convert.ToByte(Integer.Parse(attribValue, numberFormatEnUS) And &HFF%)
                End Select
            End If
        Next
    End Sub
#End Region
#End Region

End Class
