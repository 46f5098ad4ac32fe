' Adapts one motor program between three forms: a field dictionary, an EE memory image
' (UserMemory_MPT_35), and the motorProgram XML element. The constructors seed m_fields from the
' EE image, or with empty strings. Property getters and setters then read and write that
' dictionary. LoadProgramNode fills the properties from XML, applying defaults for older schema
' versions first, and GetXML writes them back in the layout the requested schema needs. WriteToEE
' pushes the properties and overrides into the EE image, and ReadFromEE pulls them back, so both
' directions share the same property names and the same override list.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports UserMemory

Public Class ECM_Model_MPT_35
	Inherits ECM_Model

    ''' <summary>
    ''' Starts as an empty archive record, so GetXML always has an object to serialise even if
    ''' nothing was ever loaded or read from the EE image.
    ''' </summary>
    Private m_ArchiveInfo As New ECM_Archive_Info

    Public Sub New(ByVal MapPath As String)
        ' The chained constructor runs first and may already have called LoadMPTsAndGroups with an
        ' empty path. The MapPath load here only happens when both loaded flags are still false
        ' afterwards.
        Me.New(New UserMemory_MPT_35(MapPath))

        ' The load runs only when neither MPTs nor groups are marked loaded; if either flag is
        ' already set, nothing is reloaded here.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If

        If m_fields Is Nothing Then
            InitFields()
        End If

    End Sub

    Public Sub New(ByVal EE As UserMemory_MPT_35)

        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If

        m_EE = EE
        ' Field values are taken straight from the supplied EE image, so a model built this way
        ' starts in step with that memory.
        Call InitFields(CType(m_EE, UserMemory_MPT_35))

    End Sub

    ''' <summary>
    ''' Resets every known field key to an empty string; the keys added here are the ones the
    ''' properties below index into.
    ''' </summary>
    Private Sub InitFields()
        m_fields.Clear()

        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("controlmode", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("vspdoff", String.Empty)

    End Sub
    ''' <summary>
    ''' Same keys as the parameterless version, but each value is converted to text from the EE
    ''' image. Enum-backed settings use their ToString names, and the four speed parameters are the
    ''' raw byte values at the named EE locations, as decimal text.
    ''' </summary>
    Private Sub InitFields(ByVal EE As UserMemory_MPT_35)

        m_fields.Clear()

        m_fields.Add("operatingmode", EE.OpMode.ToString())
        m_fields.Add("speedrange", EE.SpeedRange.ToString())
        m_fields.Add("controlmode", EE.RegMode.ToString())
        m_fields.Add("vspdrotdir", EE.RptDirOfRotation)
        m_fields.Add("vspdmindemand", EE.ByteValueAt("_nvVspdMin").ToString())
        m_fields.Add("vspdmaxdemand", EE.ByteValueAt("_nvVspdMax").ToString())
        m_fields.Add("vspdon", EE.ByteValueAt("_nvDf_on").ToString())
        m_fields.Add("vspdoff", EE.ByteValueAt("_nvDf_off").ToString())

    End Sub

    ''' <summary>
    ''' SpeedRange, VSpdOn and VSpdOff are stored as text in m_fields; validation and conversion to
    ''' EE values happen only in WriteToEE.
    ''' </summary>
    Public Property SpeedRange As String
        Get
            Return m_fields("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields("speedrange") = value
        End Set
    End Property

    Public Property VSpdOn As String
        Get
            Return m_fields("vspdon")
        End Get
        Set(ByVal value As String)
            m_fields("vspdon") = value
        End Set
    End Property

    Public Property VSpdOff As String
        Get
            Return m_fields("vspdoff")
        End Get
        Set(ByVal value As String)
            m_fields("vspdoff") = value
        End Set
    End Property


    Public Property ArchiveInfo As ECM_Archive_Info
        Get
            Return m_ArchiveInfo
        End Get
        Set(ByVal value As ECM_Archive_Info)
            m_ArchiveInfo = value
        End Set
    End Property

    ''' <summary>
    ''' No checksum is kept for this product: the getter always returns an empty string and
    ''' assignments are discarded.
    ''' </summary>
    Public Overrides Property Checksum As String
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Property ContMode As String
        Get
            Return m_fields("controlmode")
        End Get
        Set(ByVal value As String)
            m_fields("controlmode") = value
        End Set
    End Property

    ''' <summary>
    ''' Like Checksum, this always reads as empty and ignores writes.
    ''' </summary>
    Public Overrides Property t1RotDir As String
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' The match is case-sensitive: only exactly "CW" (0) or "CCW" (1) succeed. Anything else,
    ''' including "cw", falls out of the Select and throws.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Select Case strRot

            'these values obtained from REV DBs
            Case "CW"
                Return Convert.ToInt16(0)
            Case "CCW"
                Return Convert.ToInt16(1)
        End Select

        Throw New InvalidEnumArgumentException
    End Function

    ''' <summary>
    ''' Upper-cases the input first, so "low", "Low" and "LOW" all give 0. An unknown or empty text
    ''' throws.
    ''' </summary>
    Private Function GetSpeedRange(ByVal strRange As String) As Short
        Select Case strRange.ToUpper

            Case "LOW"
                Return Convert.ToInt16(0)
            Case "HIGH"
                Return Convert.ToInt16(1)
        End Select

        Throw New InvalidEnumArgumentException
    End Function
    ''' <summary>
    ''' Maps the accepted upper-cased names to the numeric codes that WriteToEE casts to
    ''' UserMemory.HP; any other name throws InvalidEnumArgumentException.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Short

        Select Case strHP.ToUpper
            Case "ONETHIRD"
                Return Convert.ToInt16(3)
            Case "ONEHALF"
                Return Convert.ToInt16(4)
            Case "THREEQUARTERSPECIAL"
                Return Convert.ToInt16(21)
            Case "ONE"
                Return Convert.ToInt16(6)

            Case Else
                Throw New InvalidEnumArgumentException

        End Select
    End Function
    ''' <summary>
    ''' Always writes operating mode value 0, whatever the OpMode property holds.
    ''' </summary>
    Private Sub WriteOpModeToEE()
        m_EE.OpMode = CType(Convert.ToInt16(0), UserMemory.OperatingMode)
    End Sub

    ''' <summary>
    ''' The output state is always set to off when the model is written to the EE image.
    ''' </summary>
    Private Sub WriteOutputStateToEE()
        EE.OutputState = UserMemory.Output_Mode.Output_OFF
    End Sub

    ''' <summary>
    ''' Each override marks its prefixed EE parameter as overridden, then stores its text value at
    ''' the width the EE reports for that parameter.
    ''' </summary>
    Private Shadows Sub WriteOverridesToEE()

        For Each ovrd As Override In m_Overrides
            If ovrd IsNot Nothing Then
                Try
                    Dim name As String = ovrd.AttribName
                    Dim value As String = ovrd.AttribValue
                    Dim EEname As String = MemoryMap.ParameterPrefix & name
                    EE.Override(EEname) = True

                    Select Case EE.GetParameterSize(EEname)
                        Case "B"
                            ' A byte parameter keeps only the low 8 bits, e.g. "300" gives 300 And
                            ' 255 = 44, and "-1" gives 255.
                            EE.ByteValueAt(EEname) = Convert.ToByte(Int16.Parse(value, numberFormatEnUS) And &HFF)
                        Case "W"
                            ' A word parameter is masked to 16 bits, e.g. "70000" becomes 4464.
                            ' Long-word values below are stored unmasked.
                            EE.WordValueAt(EEname) = Int32.Parse(value, numberFormatEnUS) And &HFFFF
                        Case "L"
                            EE.LongWordValueAt(EEname) = Int64.Parse(value, numberFormatEnUS)
                        Case Else
                            EE.ByteValueAt(EEname) = Convert.ToByte(Int32.Parse(value, numberFormatEnUS) And &HFF)
                    End Select
                Catch ex As Exception
                    ' A parse or EE failure for any override stops the loop; overrides after it
                    ' are not written, and the message is kept with the original as inner
                    ' exception.
                    Throw New Exception(ex.Message, ex)
                End Try
            End If
        Next

    End Sub

    Private Shadows Sub ReadOverridesFromEE()
        Dim ovrd As Override
        Dim en As IDictionaryEnumerator

        ' Rebuilds the override list from scratch, so overrides held before this call are lost.
        m_Overrides.Clear()
        en = EE.ModelOverrides.GetEnumerator()
        While en.MoveNext()
            ovrd = New Override
            ' Drops the first three characters of each EE key to get the attribute name.
            ovrd.AttribName = Right(en.Key.ToString, Len(en.Key) - 3)
            ovrd.AttribValue = en.Value.ToString

            m_Overrides.Add(ovrd)
        End While

    End Sub

    ''' <summary>
    ''' From schema 7 on, both name and value are encoded with UserMemory.Encode;
    ''' LoadOverridesFromXML undoes this when its flag is set.
    ''' </summary>
    Private Sub AppendOverrides(ByVal xmlBuilder As XMLBuilder, ByVal SchemaVer As Integer)

        Dim v As Override

        xmlBuilder.AppendXMLOpenElement("overrides")
        For idx As Integer = 0 To mOverrides.Count - 1
            xmlBuilder.AppendXMLOpenElement("override")

            v = CType(mOverrides(idx), Override)
            If SchemaVer < 7 Then
                xmlBuilder.AppendXMLElement("attribName", v.AttribName)
                xmlBuilder.AppendXMLElement("attribValue", v.AttribValue)
            Else
                xmlBuilder.AppendXMLElement("attribName", UserMemory.Encode(v.AttribName))
                xmlBuilder.AppendXMLElement("attribValue", UserMemory.Encode(v.AttribValue))
            End If
            xmlBuilder.AppendXMLCloseElement("override")
        Next
        xmlBuilder.AppendXMLCloseElement("overrides")

    End Sub

    ''' <summary>
    ''' Older-schema defaults are applied before the child elements are read, so any element that is
    ''' present still overrides its default.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        Dim overridesAreEncoded As Boolean = False
        Dim archInfo As New ECM_Archive_Info

        If schemaVersion < 1 Then
            OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If

        If schemaVersion < 2 Then
            EE.GUID_ee = System.Guid.NewGuid
        End If

        If schemaVersion < 3 Then
            EE.ProgramExpectedVoltage() = "any"
            EE.Label.ReportDefinition = String.Empty
        End If

        If schemaVersion < 4 Then
            EE.BrakingOption = True
        End If

        ' Schema 7 is where encoding starts. This flag also governs operating mode, the override
        ' list and the archive data.
        If schemaVersion < 7 Then
            overridesAreEncoded = False
        Else
            overridesAreEncoded = True
        End If

        ' Elements added in schema 11 get defaults here, including a "CCW" rotation, so that
        ' WriteToEE's RotDir call receives a value it accepts.
        If schemaVersion < 11 Then
            SpeedRange = String.Empty
            ContMode = String.Empty
            VSpdRotDir = "CCW"
            VSpdMinDemand = String.Empty
            VSpdMaxDemand = String.Empty
            VSpdOn = String.Empty
            VSpdOff = String.Empty
            EE.LabelDistributor.ReportDefinition = String.Empty
        End If

        If schemaVersion < 12 Then OEMPartNumber = ""

        For Each N As System.Xml.XmlNode In element.ChildNodes
            Select Case N.Name.ToLower
                Case "publicationstatus"
                    Select Case N.InnerText.ToLower
                        Case "deleted"
                            PublicationStatus = PubState.Deleted
                        Case "published"
                            PublicationStatus = PubState.Published
                        Case "current"
                            PublicationStatus = PubState.Current
                        Case "archived"
                            PublicationStatus = PubState.Archived
                        Case Else
                            PublicationStatus = PubState.Undefined
                    End Select
                Case "editedby"
                    Me.Editor = N.InnerText
                Case "lastedited"
                    LastEdited = N.InnerText
                Case "notes"
                    Me.Notes = N.InnerText
                Case "oemprtnbr"
                    Me.OEMPartNumber = N.InnerText
                Case "rpnbr"
                    Me.RPartNumber = N.InnerText
                Case "horsepower"
                    HorsePower = N.InnerText
                Case "speedrange"
                    ' These speed and mode elements are decoded whenever present, independent of
                    ' the overridesAreEncoded flag.
                    SpeedRange = UserMemory.Decode(N.InnerText)
                Case "operatingmode"
                    If overridesAreEncoded Then
                        OpMode = UserMemory.Decode(N.InnerText)
                    Else
                        OpMode = N.InnerText
                    End If
                Case "controlmode"
                    ContMode = UserMemory.Decode(N.InnerText)
                Case "guid"
                    Me.EE.GUID_ee = New Guid(N.InnerText)
                Case "pgmvolts"
                    Me.EE.ProgramExpectedVoltage() = N.InnerText
                Case "vspdrotdir"
                    VSpdRotDir = UserMemory.Decode(N.InnerText)
                Case "vspdmindemand"
                    VSpdMinDemand = UserMemory.Decode(N.InnerText)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = UserMemory.Decode(N.InnerText)
                Case "vspdon"
                    VSpdOn = UserMemory.Decode(N.InnerText)
                Case "vspdoff"
                    VSpdOff = UserMemory.Decode(N.InnerText)
                Case "labeldesign"
                    ' Pre-12 label designs are stored as plain text and go through
                    ' ReportDefinition; newer ones are kept in encoded form as they appear in the
                    ' file.
                    If schemaVersion < 12 Then
                        Dim labelText As String
                        labelText = DecodeText(N.InnerText, True)
                        If labelText = "" Then
                            Me.EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim outerDoc As New Xml.XmlDocument
                            ' Throws if the decoded label text is not well-formed XML, which ends
                            ' the whole load.
                            outerDoc.LoadXml(labelText)

                            'find barcode(s)
                            For Each node As Xml.XmlNode In outerDoc.ChildNodes
                                If node.Name.ToLower = "drawablepicture" Then
                                    For Each subNode As Xml.XmlNode In node
                                        If subNode.Name.ToLower = "drawablebarcode" Then
                                            ' Only barcodes whose text names neither datamatrix
                                            ' nor qrcode get PaddingLeft and PaddingRight elements
                                            ' of 10 each. Only DrawableBarcode children of a
                                            ' top-level DrawablePicture node are examined.
                                            If Not (subNode.InnerText.ToLower.Contains("datamatrix") OrElse subNode.InnerText.ToLower.Contains("qrcode")) Then
                                                'old-style drawable barcode that needs padding
                                                Dim paddingNode As Xml.XmlNode = outerDoc.CreateElement("PaddingLeft")
                                                paddingNode.InnerText = CStr(10)
                                                subNode.AppendChild(paddingNode)
                                                paddingNode = outerDoc.CreateElement("PaddingRight")
                                                paddingNode.InnerText = CStr(10)
                                                subNode.AppendChild(paddingNode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            Me.EE.Label.ReportDefinition = outerDoc.OuterXml
                        End If
                    Else
                        Me.EE.Label.EncodedReportDefinition = N.InnerText
                    End If
                Case "labeldistdesign"
                    Me.EE.LabelDistributor.EncodedReportDefinition = N.InnerText
                Case "overrides"
                    Call LoadOverridesFromXML(N, overridesAreEncoded)
                Case "archivedata"
                    ' Schema 10 switched the archive format; both branches replace ArchiveInfo
                    ' with a fresh record loaded from this element.
                    If schemaVersion < 10 Then
                        archInfo.LoadFromXMLVer1(CType(N, System.Xml.XmlElement), overridesAreEncoded)
                        ArchiveInfo = archInfo 'older XML MPS archives
                    Else
                        archInfo.LoadFromXMLVer2(CType(N, System.Xml.XmlElement), overridesAreEncoded)
                        ArchiveInfo = archInfo
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Each child node becomes one Override even if it lacks attribName or attribValue elements;
    ''' the missing part keeps the Override default.
    ''' </summary>
    Private Sub LoadOverridesFromXML(ByVal node As System.Xml.XmlNode, ByVal B64Enc As Boolean)

        Dim v As Override

        mOverrides.Clear()
        For Each N As System.Xml.XmlNode In node.ChildNodes
            v = New Override
            For Each M As System.Xml.XmlNode In N.ChildNodes
                Select Case M.Name.ToLower
                    Case "attribname"
                        ' This unconditional assignment is overwritten right below by the decoded
                        ' or plain text.
                        v.AttribName = M.InnerText
                        If B64Enc Then
                            v.AttribName = UserMemory.Decode(M.InnerText)
                        Else
                            v.AttribName = M.InnerText
                        End If
                    Case "attribvalue"
                        v.AttribValue = M.InnerText
                        If B64Enc Then
                            v.AttribValue = UserMemory.Decode(M.InnerText)
                        Else
                            v.AttribValue = M.InnerText
                        End If
                End Select
            Next
            mOverrides.Add(v)
        Next

    End Sub

    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides Function GetXML(ByVal ID As Short,
                                ByVal SchemaVer As Integer,
                                Optional ByVal MotorProgramName As String = "",
                                Optional ByVal IndentSpaces As Short = 0) _
                                As String

        ' Builds the element by hand so the id and name attributes can be placed on the opening
        ' tag. The name is escaped for XML; the id is a number.
        Dim xmlBuilder As New XMLBuilder("", IndentSpaces)
        xmlBuilder.AppendPlainText(String.Format("<motorProgram id=""{0}"" name=""{1}"">", ID.ToString, System.Security.SecurityElement.Escape(MdlName)))
        xmlBuilder.AppendLine()
        xmlBuilder.AddIndentLevel()
        xmlBuilder.AppendXMLElement("publicationStatus", PublicationStatus.ToString)

        Dim uname As String = String.Empty
        ' If the user name cannot be read or comes back empty, "Unknown" is recorded as editor
        ' instead.
        Try
            uname = Environment.UserName
        Catch ex As Exception
        Finally
            If uname = String.Empty Then uname = "Unknown"
        End Try

        ' When the caller names this same program, the save counts as an edit: the current user
        ' and time replace the stored editor and timestamp.
        If Not String.IsNullOrEmpty(MotorProgramName) And MdlName = MotorProgramName Then
            'Editor and LastEdited are overwritten if the calling project name matches MdlName
            xmlBuilder.AppendXMLElement("editedBy", uname)
            xmlBuilder.AppendXMLElement("lastEdited", Now.ToString(cultureInvariant))
        Else
            xmlBuilder.AppendXMLElement("editedBy", Editor)
            ' With no stored edit time, the current time is written, so the element is never left
            ' empty.
            If LastEdited <> Nothing Then
                xmlBuilder.AppendXMLElement("lastEdited", LastEdited)
            Else
                xmlBuilder.AppendXMLElement("lastEdited", DateTime.Now.ToString(cultureInvariant))
            End If
        End If

        xmlBuilder.AppendXMLElement("notes", Notes)
        xmlBuilder.AppendXMLElement("oemprtnbr", OEMPartNumber)
        xmlBuilder.AppendXMLElement("rpnbr", RPartNumber)
        ' A constant "0" is written as the checksum.
        xmlBuilder.AppendXMLElement("checksum", "0")
        xmlBuilder.AppendXMLElement("horsepower", HorsePower)
        ' Matches the loader: before schema 7 these values are plain text, from 7 on they are
        ' encoded.
        If SchemaVer < 7 Then
            xmlBuilder.AppendXMLElement("speedrange", SpeedRange)
            xmlBuilder.AppendXMLElement("operatingMode", OpMode)
            xmlBuilder.AppendXMLElement("controlMode", ContMode)
        Else
            xmlBuilder.AppendXMLElement("speedrange", UserMemory.Encode(SpeedRange))
            xmlBuilder.AppendXMLElement("operatingMode", UserMemory.Encode(OpMode))
            xmlBuilder.AppendXMLElement("controlMode", UserMemory.Encode(ContMode))
        End If
        xmlBuilder.AppendXMLElement("guid", EE.GUID_ee.ToString)
        xmlBuilder.AppendXMLElement("pgmvolts", EE.ProgramExpectedVoltage())
        ' Both branches call AppendOverrides, which applies its own encoding by schema version.
        If SchemaVer < 7 Then
            AppendOverrides(xmlBuilder, SchemaVer)
            xmlBuilder.AppendXMLElement("VSpdRotDir", VSpdRotDir)
            xmlBuilder.AppendXMLElement("VSpdMinDemand", VSpdMinDemand)
            xmlBuilder.AppendXMLElement("VSpdMaxDemand", VSpdMaxDemand)
            xmlBuilder.AppendXMLElement("VSpdOn", VSpdOn)
            xmlBuilder.AppendXMLElement("VSpdOff", VSpdOff)
        Else
            AppendOverrides(xmlBuilder, SchemaVer)
            xmlBuilder.AppendXMLElement("VSpdRotDir", UserMemory.Encode(VSpdRotDir))
            xmlBuilder.AppendXMLElement("VSpdMinDemand", UserMemory.Encode(VSpdMinDemand))
            xmlBuilder.AppendXMLElement("VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand))
            xmlBuilder.AppendXMLElement("VSpdOn", UserMemory.Encode(VSpdOn))
            xmlBuilder.AppendXMLElement("VSpdOff", UserMemory.Encode(VSpdOff))
        End If
        xmlBuilder.AppendXMLElement("labelDesign", Me.EE.Label.EncodedReportDefinition)
        xmlBuilder.AppendXMLElement("labelDistDesign", Me.EE.LabelDistributor.EncodedReportDefinition)

        ' The archive block is indented two spaces deeper than this element's own indentation.
        xmlBuilder.AppendPlainText(ArchiveInfo.GetXML(SchemaVer, CShort(IndentSpaces + 2)))

        xmlBuilder.AppendPlainText("</motorProgram>")
        xmlBuilder.AppendLine()

        Return xmlBuilder.ToString()

        End Function

    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.MPT_35
        End Get
    End Property

    ''' <summary>
    ''' Refreshes the properties from the EE image. Numeric PWM values are formatted with
    ''' numberFormatEnUS so that WriteToEE can parse them back the same way.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        HorsePower = EE.Horsepower.ToString
        OpMode = EE.OpMode.ToString
        Call ReadOverridesFromEE()

        VSpdRotDir = EE.PWMRotation.ToString
        VSpdMinDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(numberFormatEnUS)
        VSpdMaxDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(numberFormatEnUS)
        VSpdOn = EE.PWMTurnOnPoint.ToString(numberFormatEnUS)
        VSpdOff = EE.PWMTurnOffPoint.ToString(numberFormatEnUS)
        ' Takes the archive record from the EE object as it is, replacing whatever this model
        ' held.
        ArchiveInfo = CType(m_EE, UserMemory_MPT_35).ArchiveInfo

    End Sub

    ''' <summary>
    ''' Fields left empty are skipped and keep their EE value. Unknown horsepower, speed range or
    ''' rotation text throws, and nothing after that point is written.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        Dim HPS As String = HorsePower
        If HPS.Length > 0 Then m_EE.Horsepower = CType(GetHorsePower(HPS), UserMemory.HP)

        HPS = SpeedRange
        ' e.g. SpeedRange "high" becomes 1 and is cast to UserMemory.Speed_Range before storing.
        If HPS.Length > 0 Then CType(m_EE, UserMemory_MPT_35).SpeedRange = CType(GetSpeedRange(HPS), UserMemory.Speed_Range)

        ' Mode and output state are written unconditionally, after the optional fields above.
        WriteOpModeToEE()
        WriteOutputStateToEE()

        If (Not String.IsNullOrEmpty(VSpdRotDir)) Then Me.EE.PWMRotation = CType(RotDir(VSpdRotDir), UserMemory.Rotation_Direction)
        ' Unparseable text does not throw and keeps the current EE value.
        Dim parsedValue As Short
        If (Not String.IsNullOrEmpty(VSpdMinDemand)) AndAlso Short.TryParse(VSpdMinDemand, NumberStyles.Any, numberFormatEnUS, parsedValue) Then Me.EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = parsedValue
        ' This parse uses the current culture with default number styles, unlike the other three,
        ' which use NumberStyles.Any and numberFormatEnUS.
        If (Not String.IsNullOrEmpty(VSpdMaxDemand)) AndAlso Short.TryParse(VSpdMaxDemand, parsedValue) Then Me.EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = parsedValue
        If (Not String.IsNullOrEmpty(VSpdOn)) AndAlso Short.TryParse(VSpdOn, NumberStyles.Any, numberFormatEnUS, parsedValue) Then Me.EE.PWMTurnOnPoint = parsedValue
        If (Not String.IsNullOrEmpty(VSpdOff)) AndAlso Short.TryParse(VSpdOff, NumberStyles.Any, numberFormatEnUS, parsedValue) Then Me.EE.PWMTurnOffPoint = parsedValue

        'copy archive info from this class to a UserMemory object
        If ArchiveInfo IsNot Nothing Then
            CType(m_EE, UserMemory_MPT_35).ArchiveInfo = ArchiveInfo
        End If

        ' Overrides are written last, so an override that targets a parameter also set above
        ' replaces that earlier value in the EE image.
        Try
            Call WriteOverridesToEE()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

End Class
