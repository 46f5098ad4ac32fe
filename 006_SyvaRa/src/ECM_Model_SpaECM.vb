' Holds one motor program for a single product type and converts it between three forms: XML text,
' the model's own string fields, and a UserMemorySpa memory image. GetXML writes the fields out as
' a motorProgram element. LoadProgramNode first applies defaults for older schema versions and
' then overwrites fields from the child elements. ReadFromEE fills operating mode, horsepower,
' profiles and the override list from the memory object, and WriteToEE pushes them back, writing
' each override at the width the memory map reports. Several inherited properties return empty
' strings and ignore assignments.
#Region "IMPORTS"
Imports System.Xml
#End Region

Public Class ECM_Model_SpaECM
    Inherits ECM_Model


#Region "New()"

    ''' <summary>
    ''' Chains to the memory-object constructor, which may already have loaded with an empty path;
    ''' loading is retried here with the real map path only if both loaded flags are still false.
    ''' InitFields runs twice along this path.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemorySpa(MapPath))
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups(MapPath)
        Me.InitFields()
    End Sub

    Public Sub New(ByVal EE As UserMemorySpa)
        MyBase.New()
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups("")
        Me.m_EE = EE
        ' Starts with an empty Spa profile collection; ReadFromEE later replaces it with the
        ' memory object's profiles.
        m_Profiles = New ProfileCollectionSpa
        Me.InitFields()
    End Sub

    ''' <summary>
    ''' Clearing first means repeated calls, as happen through the MapPath constructor, leave
    ''' exactly one "operatingmode" entry with an empty value.
    ''' </summary>
    Private Sub InitFields()
        m_fields.Clear()
        m_fields.Add("operatingmode", String.Empty)
    End Sub
#End Region

#Region "N5 Forced Profiles"
    Private m_Profiles As ProfileCollection
    Public Property Profiles() As ProfileCollection
        Get
            Return m_Profiles
        End Get
        Set(ByVal value As ProfileCollection)
            m_Profiles = value
        End Set
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' Always reads as empty and discards writes; GetXML emits a literal "0" checksum instead of
    ''' reading this property.
    ''' </summary>
    Public Overrides Property Checksum() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public Overrides Property t1RotDir() As String

        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set

    End Property
    Public Overrides Property VSpdMinDemand() As String

        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set

    End Property
    Public Overrides Property VSpdMaxDemand() As String

        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set

    End Property
    Public Overrides Property VSpdRotDir() As String

        Get
            Return ""

        End Get
        Set(ByVal value As String)
        End Set

    End Property
    ''' <summary>
    ''' Fixed at 0 for this model type.
    ''' </summary>
    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 0
        End Get
    End Property
#End Region

#Region "XML"

    ''' <summary>
    ''' Matches case-insensitively, so "onehalf" and "OneHalf" both give HP.OneHalf. Any other text
    ''' throws InvalidEnumArgumentException, which aborts WriteToEE; WriteToEE skips the call
    ''' entirely when the text is empty.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short
        Select Case strHP.ToUpper
            Case "ONEQUARTER" : Return UserMemory.HP.OneQuarter
            Case "ONETHIRD" : Return UserMemory.HP.OneThird
            Case "ONEHALF" : Return UserMemory.HP.OneHalf
            Case "THREEQUARTER" : Return UserMemory.HP.ThreeQuarter
            Case "ONE" : Return UserMemory.HP.ONE
            Case "ONEPOINTEIGHT" : Return UserMemory.HP.OnePointEight
            Case "ONETWENTIETH" : Return UserMemory.HP.OneTwentieth
            Case "ONEFIFTEENTH" : Return UserMemory.HP.OneFifteenth
            Case "ONETENTH" : Return UserMemory.HP.OneTenth
            Case Else : Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
    End Function
    ''' <summary>
    ''' Unlike GetHorsePower this match is case-sensitive and never throws: "pwm", "" or any unknown
    ''' text falls back to TSTAT. Names produced by Enum.GetName in ReadFromEE match these cases
    ''' exactly.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Select Case strOpMode
            Case "TSTAT" : Return UserMemory.OperatingMode.TSTAT
            Case "PWM" : Return UserMemory.OperatingMode.PWM
            Case "SERIAL" : Return UserMemory.OperatingMode.SERIAL
            Case Else : Return UserMemory.OperatingMode.TSTAT
        End Select
    End Function
    ''' <summary>
    ''' Appends to the caller's string through ByRef. Escape protects markup characters in the value
    ''' but not in the element name; for example, notes "a&lt;b" at indent 2 gives "
    ''' &lt;notes&gt;a&amp;lt;b&lt;/notes&gt;" plus CRLF.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0)
        For i As Short = 0 To IndentSpaces - 1
            strXML &= " "
        Next
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbCrLf
    End Sub

#Region "Getter"
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String

        Dim strXML As String = String.Empty
        Dim i As Short
        Dim edBy As String = String.Empty
        Dim strIndent As String = String.Empty

        For j As Short = 0 To IndentSpaces - 1
            strIndent &= " "
        Next

        ' The opening tag sits at the caller's indent, and each child element written through
        ' XMLLine goes two spaces deeper.
        strXML = strIndent & "<motorProgram id=""" & ID.ToString & """ name=""" & System.Security.SecurityElement.Escape(MdlName) & """>" & vbCrLf

        'Respect IndentSpaces
        Select Case Me.PublicationStatus
            ' Only these five states produce a publicationStatus element; any other value leaves
            ' it out.
            Case ECM_Model.PubState.Undefined : XMLLine(strXML, "publicationStatus", ECM_Model.PubState.Undefined.ToString(), IndentSpaces + 2)
            Case ECM_Model.PubState.Deleted : XMLLine(strXML, "publicationStatus", ECM_Model.PubState.Deleted.ToString(), IndentSpaces + 2)
            Case ECM_Model.PubState.Published : XMLLine(strXML, "publicationStatus", ECM_Model.PubState.Published.ToString(), IndentSpaces + 2)
            Case ECM_Model.PubState.Current : XMLLine(strXML, "publicationStatus", ECM_Model.PubState.Current.ToString(), IndentSpaces + 2)
            Case ECM_Model.PubState.Archived : XMLLine(strXML, "publicationStatus", ECM_Model.PubState.Archived.ToString(), IndentSpaces + 2)
        End Select

        'Creating a new program via UI
        Try
            ' Any failure reading the user name is swallowed, and an empty result becomes
            ' "Unknown" in the Finally block.
            edBy = ""
            edBy = Environment.UserName
        Catch ex As Exception
        Finally
            If (edBy = "") Then edBy = "Unknown"
        End Try

        ' Editor and time stamp are refreshed only when a program name is supplied and equals this
        ' model's name; otherwise the stored editor is kept and the current time is used only when
        ' LastEdited is unset.
        If MotorProgramName <> "" And Me.MdlName = MotorProgramName Then

            XMLLine(strXML, "editedBy", edBy, IndentSpaces + 2)
            XMLLine(strXML, "lastEdited", Now.ToString(ECM_Model.cultureInvariant), IndentSpaces + 2)

        Else

            'Keep existing values (do not alter)
            XMLLine(strXML, "editedBy", Editor, IndentSpaces + 2)
            If Me.LastEdited <> Nothing Then
                XMLLine(strXML, "lastEdited", LastEdited, IndentSpaces + 2)
            Else
                XMLLine(strXML, "lastEdited", Now.ToString(ECM_Model.cultureInvariant), IndentSpaces + 2)
            End If

        End If

        XMLLine(strXML, "notes", Notes, IndentSpaces + 2)
        XMLLine(strXML, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(strXML, "rpnbr", RPartNumber, IndentSpaces + 2)
        XMLLine(strXML, "checksum", "0", IndentSpaces + 2)
        XMLLine(strXML, "horsepower", HorsePower, IndentSpaces + 2)

        ' From schema 7 on, operating mode and override text are written through
        ' UserMemory.Encode; LoadProgramNode reverses this by setting UseLegacy to True for those
        ' versions.
        If SchemaVer < 7 Then
            XMLLine(strXML, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            XMLLine(strXML, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If

        XMLLine(strXML, "guid", EE.GUID_ee.ToString(), IndentSpaces + 2)
        XMLLine(strXML, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)
        XMLLine(strXML, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(strXML, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)
        '// GeneralOverrides

        strXML &= strIndent & "<overrides>" & vbCrLf
        ' With zero overrides the range is 0 To -1 and no override element is written. Each
        ' override wrapper adds four spaces to strIndent, and its children are written at
        ' IndentSpaces + 4.
        For i = 0 To Convert.ToInt16(mOverrides.Count - 1)
            strXML &= strIndent & "    <override>" & vbCrLf
            Dim CurOver As Override = DirectCast(mOverrides.Item(i), Override)
            If SchemaVer < 7 Then
                XMLLine(strXML, "attribName", CurOver.AttribName, IndentSpaces + 4)
                XMLLine(strXML, "attribValue", CurOver.AttribValue, IndentSpaces + 4)
            Else
                XMLLine(strXML, "attribName", UserMemory.Encode(CurOver.AttribName), IndentSpaces + 4)
                XMLLine(strXML, "attribValue", UserMemory.Encode(CurOver.AttribValue), IndentSpaces + 4)
            End If
            strXML &= strIndent & "    </override>" & vbCrLf
        Next
        strXML &= strIndent & "</overrides>" & vbCrLf

        'Profiles
        strXML &= strIndent & "<profiles>" & vbCrLf
        ' Each profile serialises itself at two spaces deeper and receives the same schema
        ' version.
        For Each p As Profile In Profiles
            strXML &= p.GetXML(SchemaVer, IndentSpaces + 2)
        Next
        strXML &= strIndent & "</profiles>" & vbCrLf

        strXML &= strIndent & "</motorProgram>" & vbCrLf

        Return strXML
    End Function
#End Region

#Region "Setter"
    ''' <summary>
    ''' The version checks run before any element is read, so they only act as defaults: an element
    ''' present in the node still overwrites them. For example, schema 0 sets TSTAT, a fresh GUID,
    ''' voltage "any", empty label definitions, braking on and an empty OEM part number.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)

        Dim UseLegacy As Boolean = False

        If schemaVersion < 1 Then
            OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If
        If schemaVersion < 2 Then
            EE.GUID_ee = Guid.NewGuid()
        End If
        If schemaVersion < 3 Then
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""
        End If
        If schemaVersion < 4 Then
            EE.BrakingOption = True
        End If
        ' True for schema 7 and later and passed to DecodeText for operating mode and override
        ' fields, matching how GetXML encodes those versions.
        If schemaVersion < 7 Then
            UseLegacy = False
        Else
            UseLegacy = True
        End If
        If schemaVersion < 10 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If
        If schemaVersion < 11 Then
            OEMPartNumber = ""
        End If

        ' Element names are lower-cased, so matching ignores case, and unknown elements are
        ' skipped silently.
        For Each n As XmlNode In element.ChildNodes

            Select Case n.Name.ToLower()

                Case "publicationstatus" : PublicationStatus = GetPublicationStatus(n.InnerText)
                Case "editedby" : Editor = n.InnerText
                Case "lastedited" : LastEdited = n.InnerText
                Case "notes" : Notes = n.InnerText
                Case "oemprtnbr" : OEMPartNumber = n.InnerText
                Case "rpnbr" : RPartNumber = n.InnerText
                Case "horsepower" : HorsePower = n.InnerText
                Case "operatingmode" : OpMode = DecodeText(n.InnerText, UseLegacy)
                ' A malformed GUID string makes the Guid constructor throw, which ends the load
                ' partway through.
                Case "guid" : EE.GUID_ee = New Guid(n.InnerText)
                Case "pgmvolts" : EE.ProgramExpectedVoltage(True, "") = n.InnerText
                ' Braking is on only for "true" in any letter case; any other text, including "1",
                ' turns it off.
                Case "braking" : EE.BrakingOption = n.InnerText.ToLower = "true"

                Case "labeldesign"
                    ' Labels from before schema 12 are decoded and parsed with no XmlResolver, so
                    ' no external resources are fetched. Every drawablebarcode directly under a
                    ' top-level drawablepicture, except data-matrix and QR barcodes, gets
                    ' PaddingLeft and PaddingRight of 10. The result is stored through the plain
                    ' ReportDefinition setter, whereas schema 12 and later keep the encoded text
                    ' unchanged.
                    If schemaVersion < 12 Then
                        Dim strRptDef As String = DecodeText(n.InnerText, True)
                        ' An empty decoded label cannot be parsed as XML, so it is stored as empty
                        ' and the remaining handling for this element is skipped.
                        If strRptDef = "" Then
                            EE.Label.EncodedReportDefinition = ""
                            Continue For
                        End If
                        Dim doc As New XmlDocument
                        doc.XmlResolver = Nothing
                        doc.LoadXml(strRptDef)
                        For Each TL As XmlNode In doc.ChildNodes
                            If TL.Name.ToLower = "drawablepicture" Then
                                For Each DP As XmlNode In TL
                                    If DP.Name.ToLower = "drawablebarcode" AndAlso
                                        Not DP.InnerText.ToLower.Contains("datamatrix") AndAlso
                                        Not DP.InnerText.ToLower.Contains("qrcode") Then
                                        Dim pl As XmlNode = doc.CreateElement("PaddingLeft")
                                        pl.InnerText = 10
                                        DP.AppendChild(pl)
                                        pl = doc.CreateElement("PaddingRight")
                                        pl.InnerText = 10
                                        DP.AppendChild(pl)
                                    End If
                                Next
                            End If
                        Next
                        EE.Label.ReportDefinition = doc.OuterXml
                    Else
                        EE.Label.EncodedReportDefinition = n.InnerText
                    End If

                Case "labeldistdesign" : EE.LabelDistributor.EncodedReportDefinition = n.InnerText

                Case "overrides" 'Model Overrides (Motor Program)
                    ' Each override element yields a new Override even when name or value children
                    ' are absent. Entries are appended without clearing the list, so loading the
                    ' same node twice duplicates them.
                    For Each node As XmlNode In n.ChildNodes
                        Select Case node.Name.ToLower()
                            Case "override"
                                Dim o As New Override
                                For Each childnode As XmlNode In node.ChildNodes
                                    Select Case childnode.Name.ToLower()
                                        Case "attribname" : o.AttribName = DecodeText(childnode.InnerText, UseLegacy)
                                        Case "attribvalue" : o.AttribValue = DecodeText(childnode.InnerText, UseLegacy)
                                    End Select
                                Next
                                mOverrides.Add(o)
                        End Select
                    Next

            End Select

        Next

    End Sub
#End Region

#End Region

#Region "Read/Write"

    ''' <summary>
    ''' Fixed product type for this model.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_WD
        End Get
    End Property

    Public Overrides Sub ReadFromEE()

        ' Enum.GetName returns Nothing for a value with no defined name, so unexpected memory
        ' contents leave these fields as Nothing.
        OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), m_EE.OpMode)
        ContMode = System.Enum.GetName(GetType(UserMemory.RegulationMode), m_EE.RegMode)
        HorsePower = System.Enum.GetName(GetType(UserMemory.HP), m_EE.Horsepower)

        'N5 Specific

        '// Obtain a reference to the SPA user memory object from which we can easily pull out Forced Profiles
        Me.Profiles = (DirectCast(Me.m_EE, UserMemorySpa)).Profiles()

        '// Obtain the list of "Model Overrides".  These are parameters that are not accessible via the presntly mapped points
        '// that have in some way been overwritten from their default value for this motor program.  This list will consist of 
        '// both applicationGROUP parameters and non-applicationGROUP parameters.
        m_Overrides.Clear()
        ' Rebuilds the override list from the memory object's model overrides. Keys that begin
        ' with MemoryMap.ParameterPrefix are stored without it, so a key made of the prefix
        ' followed by "X" is stored as "X"; other keys are stored unchanged.
        Dim enumer As IDictionaryEnumerator = m_EE.ModelOverrides.GetEnumerator()
        While enumer.MoveNext()
            Dim m As New Override()
            If enumer.Key.ToString().StartsWith(MemoryMap.ParameterPrefix) Then
                m.AttribName = Right(enumer.Key.ToString(), Len(enumer.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                m.AttribName = enumer.Key.ToString()
            End If
            m.AttribValue = enumer.Value.ToString()
            m_Overrides.Add(m)
        End While

    End Sub

    ''' <summary>
    ''' OpMode always goes through GetOpMode, so unknown text writes TSTAT. Horsepower is written
    ''' only when non-empty, and profiles only when the collection is not Nothing.
    ''' </summary>
    Public Overrides Sub WriteToEE()

        m_EE.OpMode = GetOpMode(Me.OpMode)
        Dim strHP As String = Me.HorsePower
        If strHP <> "" Then
            m_EE.Horsepower = Me.GetHorsePower(strHP)
        End If

        'Translate the MdlProfileList in addition to the 
        If Not Profiles Is Nothing Then DirectCast(Me.m_EE, UserMemorySpa).Profiles = Profiles

        'Settable "Overrides" should be sent to the model via the copy constructor when creating a 
        'non-XML based model (e.g.: Read model from CM, Create new model from Scratch, etc...)
        For Each ovrd As Override In m_Overrides

            If Not ovrd Is Nothing Then
                Dim paramName As String = ovrd.AttribName
                Dim paramValue As String = ovrd.AttribValue

                ' This reverses the stripping in ReadFromEE: the prefixed name is used when the
                ' memory map knows it, and otherwise the bare name is used as is.
                If EE.ParameterExist(MemoryMap.ParameterPrefix & paramName) Then
                    paramName = MemoryMap.ParameterPrefix & paramName
                End If

                ' The parameter is flagged as overridden before its value is written.
                m_EE.Override(paramName) = True

                Dim size As String = m_EE.GetParameterSize(paramName)

                ' The size code sets how the text is parsed and masked. "B" keeps the low byte, so
                ' "300" becomes 44 and "-1" becomes 255. "W" keeps 16 bits, so "70000" becomes
                ' 4464. "L" is stored unmasked, and any other code is handled as a byte. Parsing
                ' uses en-US integer rules, so non-numeric text throws FormatException, and a "B"
                ' value outside the Short range throws OverflowException.
                Select Case size
                    Case "B" : m_EE.ByteValueAt(paramName) = Convert.ToByte(Short.Parse(paramValue, Globalization.NumberStyles.Integer, numberFormatEnUS) And &HFF)
                    Case "W" : m_EE.WordValueAt(paramName) = Integer.Parse(paramValue, Globalization.NumberStyles.Integer, numberFormatEnUS) And &HFFFF
                    Case "L" : m_EE.LongWordValueAt(paramName) = Long.Parse(paramValue, Globalization.NumberStyles.Integer, numberFormatEnUS)
                    Case Else : m_EE.ByteValueAt(paramName) = Convert.ToByte(Integer.Parse(paramValue, Globalization.NumberStyles.Integer, numberFormatEnUS) And &HFF)
                End Select

            End If

        Next

    End Sub

#End Region

End Class
