' Holds one motor program's settings as strings and moves them between an XML program document and
' a UserMemoryCR59ICE memory image. LoadProgramNode fills the strings from XML, filling in
' defaults for settings that older schema versions lacked. WriteToEE parses those strings into
' typed values in m_EE. ReadFromEE copies values back out of m_EE as text, and GetXML writes them
' to XML again. The schema version decides whether values are written and read plainly or through
' UserMemory.Encode and DecodeText, with the switch at version 7 on both sides. Most per-setting
' strings live in the shared m_fields dictionary, which InitFields must populate before any
' property is read.
Imports System.Xml
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Internal Combustion Engine Speed Control Model i.e. ICE
''' </summary>
''' <remarks></remarks>
Public Class ECM_Model_CR59_ICE : Inherits ECM_Model

#Region "    Constructors"
    ''' <summary>
    ''' create a new instance of the ECM_Model_CR59_ICE class
    ''' </summary>
    ''' <param name="MapPath"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MapPath As String)
        ' MyClass.New must be the first statement, so the chained constructor already loads MPTs
        ' and groups with an empty path and runs InitFields. The check below then loads with the
        ' real path only if both flags are still false.
        MyClass.New(New UserMemoryCR59ICE(MapPath))
        'preload the mpts and groups
        If Not m_mptsLoaded And Not m_groupsLoaded Then LoadMPTsAndGroups(MapPath)
        ' This is the second InitFields call for this construction path, which is why InitFields
        ' clears the dictionary first.
        InitFields()

    End Sub
    ''' <summary>
    ''' create a new instance of the ECM_Model_CR59_ICE class
    ''' </summary>
    ''' <param name="EE">Usermemory object to use for the model</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal EE As UserMemoryCR59ICE)
        'preload the mpts and groups
        If Not m_mptsLoaded And Not m_groupsLoaded Then LoadMPTsAndGroups("")

        ' The memory object is stored before InitFields, and every later ReadFromEE and WriteToEE
        ' call reads and writes through it.
        m_EE = EE

        InitFields()

    End Sub
#End Region

#Region "    Class Fields/Properties"
    ''' <summary>
    ''' Initialize field definitions Dictionary
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitFields()
        ' Clearing is required because InitFields runs twice when the MapPath constructor is used,
        ' and Add throws on a key already present. It also resets every field to empty.
        m_fields.Clear()

        ' Keys are lower-case and must match the literal keys used by the property getters and
        ' setters, otherwise those accessors throw KeyNotFoundException.
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("t0demand", String.Empty)
        m_fields.Add("t0rotdir", String.Empty)
        m_fields.Add("t1demand", String.Empty)
        m_fields.Add("t1rotdir", String.Empty)
        m_fields.Add("t2demand", String.Empty)
        m_fields.Add("t2rotdir", String.Empty)
        m_fields.Add("dsidemand", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("rescuemode", String.Empty)
        m_fields.Add("rescuemodespeed", String.Empty)

    End Sub


    ''' <summary>
    ''' Get or set the T0 speed demand.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property t0Demand As String
        Get
            ' Returns the raw string exactly as loaded from XML or produced by ReadFromEE.
            ' WriteToEE parses it with numberFormatEnUS.
            Return m_fields("t0demand")
        End Get
        Set(ByVal value As String)
            m_fields("t0demand") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the T0 rotation direction.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property t0RotDir As String
        Get
            ' Holds an enum member name such as "CW". RotDir in WriteToEE accepts only the exact,
            ' case-sensitive member names.
            Return m_fields("t0rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t0rotdir") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the T1 torque level.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property t1Demand As String
        Get
            Return m_fields("t1demand")
        End Get
        Set(ByVal value As String)
            m_fields("t1demand") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the T1 rotation direction.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows Property t1RotDir As String
        Get
            ' Shadows hides a base-class member of the same name, so callers typed as ECM_Model do
            ' not reach this dictionary-backed property.
            Return m_fields("t1rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t1rotdir") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the T2 torque level.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property t2Demand As String
        Get
            ' Unlike t0 and t1, this value is filled by implicit conversion in ReadFromEE and
            ' parsed with CShort in WriteToEE, so both directions use the current culture rather
            ' than numberFormatEnUS.
            Return m_fields("t2demand")
        End Get
        Set(ByVal value As String)
            m_fields("t2demand") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the T2 rotation direction.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property t2RotDir As String
        Get
            Return m_fields("t2rotdir")
        End Get
        Set(ByVal value As String)
            m_fields("t2rotdir") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the DSI speed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DSIDemand As String
        Get
            ' Stored as text and written to UserMemoryCR59ICE.DSIDemand as a 16-bit value. Text
            ' outside the Int16 range makes WriteToEE throw.
            Return m_fields("dsidemand")
        End Get
        Set(ByVal value As String)
            m_fields("dsidemand") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the RescueMode setting.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RescueMode As String
        Get
            ' ReadFromEE fills this with the Boolean ToString form ("True" or "False"), and
            ' WriteToEE parses it back with Boolean.TryParse.
            Return m_fields("rescuemode")
        End Get
        Set(ByVal value As String)
            m_fields("rescuemode") = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set the Rescue Mode Speed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RescueModeSpeed As String
        Get
            ' Formatted with numberFormatEnUS in ReadFromEE and parsed back with Short.TryParse
            ' using the same format.
            Return m_fields("rescuemodespeed")
        End Get
        Set(ByVal value As String)
            m_fields("rescuemodespeed") = value
        End Set
    End Property

#End Region

#Region "Local Helper Functions"
    ''' <summary>
    ''' Maps an exact, case-sensitive "CW" or "CCW" to the Rotation_Direction value. Any other text,
    ''' including "cw", throws InvalidEnumArgumentException. WriteToEE only calls it for non-empty
    ''' strings.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Int16
        Dim Tmp As Int16
        Select Case strRot
            Case "CW"
                Tmp = CInt(UserMemory.Rotation_Direction.CW)
            Case "CCW"
                Tmp = CInt(UserMemory.Rotation_Direction.CCW)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
        Return Tmp
    End Function
    ''' <summary>
    ''' Matches case-insensitively through ToUpper, so the enum name "OneQuarter" produced by
    ''' Enum.GetName in ReadFromEE maps back to the same member. An unrecognised name throws rather
    ''' than falling back.
    ''' </summary>
    Private Function GetHorsePower(ByVal strHP As String) As Int16
        Dim Tmp As Int16

        Select Case strHP.ToUpper
            Case "ONEQUARTER"
                Tmp = CInt(UserMemory.HP.OneQuarter)
            Case "ONETHIRD"
                Tmp = CInt(UserMemory.HP.OneThird)
            Case "ONEHALF"
                Tmp = CInt(UserMemory.HP.OneHalf)
            Case "THREEQUARTER"
                Tmp = CInt(UserMemory.HP.ThreeQuarter)
            Case "ONE"
                Tmp = CInt(UserMemory.HP.One)
            Case "ONETWENTIETH" 'special value for ICE Speed 
                Tmp = CInt(UserMemory.HP.OneTwentieth)
            Case "ONEFIFTEENTH" 'special value for ICE Speed 
                Tmp = CInt(UserMemory.HP.OneFifteenth)
            Case "ONETENTH" 'special value for ICE Speed 
                Tmp = CInt(UserMemory.HP.OneTenth)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
        Return Tmp
    End Function
    ''' <summary>
    ''' Unlike RotDir and GetHorsePower, an unknown or empty mode silently becomes TSTAT instead of
    ''' throwing. Matching is case-sensitive.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Int16
        Dim Tmp As Int16
        Select Case strOpMode
            Case "TSTAT"
                Tmp = CInt(UserMemory.OperatingMode.TSTAT)
            Case "PWM"
                Tmp = CInt(UserMemory.OperatingMode.PWM)
            Case "SERIAL"
                Tmp = CInt(UserMemory.OperatingMode.SERIAL)
            Case Else
                Tmp = CInt(UserMemory.OperatingMode.TSTAT)
        End Select
        Return Tmp
    End Function

    ''' <summary>
    ''' Function to convert the string version of a control mode to an integer value to store into memory
    ''' as enumarated in usermemory
    ''' </summary>
    ''' <param name="strContMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetContMode(ByVal strContMode As String) As Int16
        ' An unrecognised mode, including lower-case text, falls back to SPEED, and WriteToEE then
        ' applies constant-speed regulation.
        Dim Tmp As Int16
        Select Case strContMode
            Case "TORQUE"
                Tmp = CInt(UserMemory.RegulationMode.TORQUE)
            Case "SPEED"
                Tmp = CInt(UserMemory.RegulationMode.SPEED)
            Case "CFM"
                Tmp = CInt(UserMemory.RegulationMode.CFM)
            Case Else
                Tmp = CInt(UserMemory.RegulationMode.SPEED)
        End Select
        Return Tmp
    End Function
    ''' <summary>
    ''' Helper function to maintain consistent XML structure by error checking values.
    ''' </summary>
    ''' <param name="strXML"></param>
    ''' <param name="pName"></param>
    ''' <param name="pValue"></param>
    ''' <remarks></remarks>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Int16 = 0)
        Dim cnt As Int16

        ' A zero or negative IndentSpaces runs the loop no times, so no indent is added.
        For cnt = 0 To IndentSpaces - 1
            strXML &= " "
        Next

        ' Only the value is escaped, for example "a<b" becomes "a&lt;b". The element name is
        ' inserted as given. With indent 2 and name "notes", the line appended is "
        ' <notes>a&lt;b</notes>" followed by a newline.
        strXML &= "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbNewLine
    End Sub
#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' Get a full definition of this model to be consumed by an external program
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <param name="SchemaVer"></param>
    ''' <param name="MotorProgramName"></param>
    ''' <param name="IndentSpaces"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim strValue As String = String.Empty
        Dim ctr As Int16
        Dim strUserName As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim thisOverride As Override
        Dim idx As Int16
        ' The same indent prefix is reused for the opening and closing motorProgram tags and the
        ' overrides wrapper.
        For idx = 0 To IndentSpaces - 1
            strIndent &= " "
        Next

        ' The program name is escaped because it is placed inside a quoted attribute value.
        strValue = strIndent & "<motorProgram id=""" & ID.ToString & """ name=""" & System.Security.SecurityElement.Escape(MdlName) & """>" & vbNewLine

        ' A status outside the five listed values writes no publicationStatus element at all.
        Select Case PublicationStatus
            Case ECM_Model.PubState.Undefined
                XMLLine(strValue, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case ECM_Model.PubState.Deleted
                XMLLine(strValue, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case ECM_Model.PubState.Published
                XMLLine(strValue, "publicationStatus", "Published", IndentSpaces + 2)
            Case ECM_Model.PubState.Current
                XMLLine(strValue, "publicationStatus", "Current", IndentSpaces + 2)
            Case ECM_Model.PubState.Archived
                XMLLine(strValue, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select
        ' Any failure reading the user name is swallowed, and the Finally block guarantees a
        ' non-empty editedBy value.
        Try
            strUserName = ""
            strUserName = Environment.UserName
        Catch ex As Exception
        Finally
            If strUserName = "" Then strUserName = "Unknown"
        End Try

        ' When the caller names this model as the program being saved, the current user and time
        ' are stamped. Otherwise the stored editor and edit time are kept, with the current time
        ' used only when LastEdited is unset.
        If MotorProgramName <> "" And MdlName = MotorProgramName Then
            XMLLine(strValue, "editedBy", strUserName, IndentSpaces + 2)
            XMLLine(strValue, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(strValue, "editedBy", Editor, IndentSpaces + 2)
            If LastEdited <> Nothing Then
                XMLLine(strValue, "lastEdited", LastEdited, IndentSpaces + 2)
            Else : XMLLine(strValue, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
            End If
        End If



        XMLLine(strValue, "notes", Notes, IndentSpaces + 2)
        XMLLine(strValue, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(strValue, "rpnbr", RPartNumber, IndentSpaces + 2)
        ' The checksum is always written as "0". LoadProgramNode still reads whatever checksum
        ' element a file contains.
        XMLLine(strValue, "checksum", "0", IndentSpaces + 2)
        XMLLine(strValue, "horsepower", HorsePower, IndentSpaces + 2)
        ' From schema 7 the mode texts are encoded. LoadProgramNode sets IsEncoded from the same
        ' threshold so that it decodes them symmetrically.
        If SchemaVer < 7 Then
            XMLLine(strValue, "operatingMode", OpMode, IndentSpaces + 2)
        Else
            XMLLine(strValue, "operatingMode", UserMemory.Encode(OpMode), IndentSpaces + 2)
        End If

        If SchemaVer < 7 Then
            XMLLine(strValue, "controlMode", ContMode, IndentSpaces + 2)
        Else
            XMLLine(strValue, "controlMode", UserMemory.Encode(ContMode), IndentSpaces + 2)
        End If

        XMLLine(strValue, "guid", EE.GUID_ee.ToString, IndentSpaces + 2)

        XMLLine(strValue, "pgmvolts", EE.ProgramExpectedVoltage(True, ""), IndentSpaces + 2)
        ' Below schema 7 every program value is written plainly, and from 7 each value passes
        ' through UserMemory.Encode. The t1 and t2 order differs between the branches, which is
        ' harmless because LoadProgramNode matches child elements by name.
        If SchemaVer < 7 Then
            XMLLine(strValue, "rescuemode", RescueMode, IndentSpaces + 2)
            XMLLine(strValue, "rescuemodespeed", RescueModeSpeed, IndentSpaces + 2)


            XMLLine(strValue, "t0Demand", t0Demand, IndentSpaces + 2)
            XMLLine(strValue, "t0RotDir", t0RotDir, IndentSpaces + 2)
            XMLLine(strValue, "t1Demand", t1Demand, IndentSpaces + 2)
            XMLLine(strValue, "t1RotDir", t1RotDir, IndentSpaces + 2)
            XMLLine(strValue, "t2Demand", t2Demand, IndentSpaces + 2)
            XMLLine(strValue, "t2RotDir", t2RotDir, IndentSpaces + 2)
            XMLLine(strValue, "DSIDemand", DSIDemand, IndentSpaces + 2)
            XMLLine(strValue, "VSpdMinDemand", VSpdMinDemand, IndentSpaces + 2)
            XMLLine(strValue, "VSpdMaxDemand", VSpdMaxDemand, IndentSpaces + 2)
            XMLLine(strValue, "VSpdRotDir", VSpdRotDir, IndentSpaces + 2)
        Else

            XMLLine(strValue, "rescuemode", UserMemory.Encode(RescueMode), IndentSpaces + 2)
            XMLLine(strValue, "rescuemodespeed", UserMemory.Encode(RescueModeSpeed), IndentSpaces + 2)


            XMLLine(strValue, "t0Demand", UserMemory.Encode(t0Demand), IndentSpaces + 2)
            XMLLine(strValue, "t0RotDir", UserMemory.Encode(t0RotDir), IndentSpaces + 2)
            XMLLine(strValue, "t2Demand", UserMemory.Encode(t2Demand), IndentSpaces + 2)
            XMLLine(strValue, "t2RotDir", UserMemory.Encode(t2RotDir), IndentSpaces + 2)
            XMLLine(strValue, "t1Demand", UserMemory.Encode(t1Demand), IndentSpaces + 2)
            XMLLine(strValue, "t1RotDir", UserMemory.Encode(t1RotDir), IndentSpaces + 2)
            XMLLine(strValue, "DSIDemand", UserMemory.Encode(DSIDemand), IndentSpaces + 2)
            XMLLine(strValue, "VSpdMinDemand", UserMemory.Encode(VSpdMinDemand), IndentSpaces + 2)
            XMLLine(strValue, "VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand), IndentSpaces + 2)
            XMLLine(strValue, "VSpdRotDir", UserMemory.Encode(VSpdRotDir), IndentSpaces + 2)

        End If
        ' The label designs are always written in their encoded form, whatever the schema version.
        XMLLine(strValue, "labelDesign", EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(strValue, "labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)


        'Write Overrides
        strValue &= strIndent & "<overrides>" & vbNewLine
        ' Each override becomes an override element holding attribName and attribValue, encoded
        ' from schema 7 like the other values.
        For ctr = 0 To mOverrides.Count - 1
            strValue &= strIndent & "    " & "<override>" & vbNewLine
            ' The item is cast to SyvaRa.Override before its AttribName and AttribValue are read.
            thisOverride = CType(mOverrides.Item(ctr), SyvaRa.Override)

            If SchemaVer < 7 Then
                XMLLine(strValue, "attribName", thisOverride.AttribName, IndentSpaces + 4)
                XMLLine(strValue, "attribValue", thisOverride.AttribValue, IndentSpaces + 4)
            Else

                XMLLine(strValue, "attribName", UserMemory.Encode(thisOverride.AttribName), IndentSpaces + 4)
                XMLLine(strValue, "attribValue", UserMemory.Encode(thisOverride.AttribValue), IndentSpaces + 4)
            End If

            strValue &= strIndent & "    " & "</override>" & vbNewLine
        Next

        strValue &= strIndent & "</overrides>" & vbNewLine
        strValue &= strIndent & "</motorProgram>" & vbNewLine

        Return strValue
    End Function


    ''' <summary>
    ''' Defaults are applied first for every setting a given schema version lacked. The child loop
    ''' afterwards overwrites them with any matching element, so values present in the file always
    ''' win. For example, a version-4 file without vspdmaxdemand ends with VSpdMaxDemand "255".
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As XmlElement, ByVal schemaVersion As Integer)
        Dim IsEncoded As Boolean = False
        'update the model definition
        If schemaVersion < 1 Then       'added operating mode
            OpMode = UserMemory.OperatingMode.TSTAT.ToString
        End If

        If schemaVersion < 2 Then       'added guid
            ' Older files get a freshly generated GUID. A guid element later in the same file
            ' replaces it.
            EE.GUID_ee = System.Guid.NewGuid
        End If

        If schemaVersion < 3 Then       'Added a few things.  PreBrake needs to be set from Usermemory (before their was an override ability which doesn't exist anymore, so default behavior is maintained.  The program voltage was also added.  Finally the labels were re-done.
            'handle Protection Brake things
            EE("BrakeMode") = "any"

            'set the report definitions to nothing for COAST products. This will force a rebuild with the new code 
            'if they ever happen to open these up for a COAST product it must be broken and needs to be re-built.
            EE.Label.ReportDefinition = ""

        End If

        'these are a little different.  Before, there was a check that if the property didn't exist, the default behavior was there, so
        'the default here force the version 3 behavior.
        If schemaVersion < 4 Then      'Added braking parameter
            ' Files older than version 4 are given the braking option explicitly set to True.
            EE.BrakingOption = True
        End If

        'Added demand limits and variable speed parameters
        If schemaVersion < 5 Then
            Me.VSpdMinDemand = ""
            Me.VSpdMaxDemand = "255"
            Me.VSpdRotDir = ""
            Me.DSIDemand = ""
        End If

        'Added encoding
        If schemaVersion < 7 Then
            ' Values written at schema 7 or later were passed through UserMemory.Encode by GetXML,
            ' so DecodeText must reverse that for those files.
            IsEncoded = False
        Else
            IsEncoded = True
        End If

        If schemaVersion < 10 Then
            ' Clearing the distributor label definition for pre-10 files leaves it empty unless a
            ' labeldistdesign element supplies one.
            Me.EE.LabelDistributor.ReportDefinition = ""
        End If

        'added OEMPartNumber
        If schemaVersion < 11 Then
            OEMPartNumber = ""
        End If
        ' Element names are compared lower-cased, so "t0Demand" written by GetXML matches
        ' "t0demand". Elements not listed below are ignored.
        For Each child As System.Xml.XmlNode In element.ChildNodes

            Select Case child.Name.ToLower
                Case "publicationstatus"
                    Me.PublicationStatus = ECM_Model.GetPublicationStatus(child.InnerText)
                Case "editedby"
                    Me.Editor = child.InnerText
                Case "lastedited"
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
                    Me.HorsePower = child.InnerText

                Case "operatingmode"
                    OpMode = DecodeText(child.InnerText, IsEncoded)

                Case "controlmode"
                    ContMode = DecodeText(child.InnerText, IsEncoded)

                Case "guid"
                    ' The Guid constructor throws FormatException on malformed text, which aborts
                    ' the rest of the load.
                    EE.GUID_ee = New System.Guid(child.InnerText)
                Case "pgmvolts"
                    ' The program voltage is stored as raw text, with no decoding at any schema
                    ' version.
                    EE.ProgramExpectedVoltage(True, "") = child.InnerText
                Case "rescuemode"
                    Me.RescueMode = DecodeText(child.InnerText, IsEncoded)
                Case "rescuemodespeed"
                    Me.RescueModeSpeed = DecodeText(child.InnerText, IsEncoded)
                Case "t0demand"
                    Me.t0Demand = DecodeText(child.InnerText, IsEncoded)
                Case "t0rotdir"
                    Me.t0RotDir = DecodeText(child.InnerText, IsEncoded)
                Case "t1demand"
                    Me.t1Demand = DecodeText(child.InnerText, IsEncoded)
                ' "t1torque" is accepted as an alternative name and feeds the same t1Demand field,
                ' so whichever of the two elements appears later in the file wins.
                Case "t1torque"
                    Me.t1Demand = DecodeText(child.InnerText, IsEncoded)
                Case "t1rotdir"
                    Me.t1RotDir = DecodeText(child.InnerText, IsEncoded)
                Case "t2demand"
                    Me.t2Demand = DecodeText(child.InnerText, IsEncoded)
                Case "t2rotdir"
                    Me.t2RotDir = DecodeText(child.InnerText, IsEncoded)
                Case "dsidemand"
                    Me.DSIDemand = DecodeText(child.InnerText, IsEncoded)
                Case "vspdmindemand"
                    Me.VSpdMinDemand = DecodeText(child.InnerText, IsEncoded)
                Case "vspdmaxdemand"
                    Me.VSpdMaxDemand = DecodeText(child.InnerText, IsEncoded)
                Case "vspdrotdir"
                    Me.VSpdRotDir = DecodeText(child.InnerText, IsEncoded)
                Case "labeldesign"
                    If schemaVersion < 12 Then
                        ' Patch code for lack of let CSWriteablebitmap write properly.
                        Dim LabelDesign As String = DecodeText(child.InnerText, True)
                        If LabelDesign <> "" Then
                            Dim xLabelDefinitionDoc As New XmlDocument
                            ' Clearing the resolver stops the parser from fetching external
                            ' resources referenced by the label XML.
                            xLabelDefinitionDoc.XmlResolver = Nothing
                            xLabelDefinitionDoc.LoadXml(LabelDesign)

                            ' Only the document's top-level nodes are scanned, so padding is added
                            ' only when the root element is drawablepicture. Each barcode that is
                            ' neither DataMatrix nor QR gains PaddingLeft and PaddingRight
                            ' children of 10.
                            For Each node As XmlNode In xLabelDefinitionDoc.ChildNodes
                                If node.Name.ToLower = "drawablepicture" Then
                                    For Each cnode As XmlNode In node
                                        If cnode.Name.ToLower = "drawablebarcode" Then
                                            If Not cnode.InnerText.ToLower.Contains("datamatrix") AndAlso Not cnode.InnerText.ToLower.Contains("qrcode") Then
                                                Dim pcode As XmlNode = xLabelDefinitionDoc.CreateElement("PaddingLeft")
                                                ' The integer 10 is converted implicitly to the text
                                                ' "10".
                                                pcode.InnerText = 10
                                                cnode.AppendChild(pcode)
                                                pcode = xLabelDefinitionDoc.CreateElement("PaddingRight")
                                                pcode.InnerText = 10
                                                cnode.AppendChild(pcode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' The patched XML is stored through ReportDefinition, the decoded
                            ' form, whereas version-12 files take the raw encoded text directly.
                            EE.Label.ReportDefinition = xLabelDefinitionDoc.OuterXml
                        Else : EE.Label.ReportDefinition = ""
                        End If
                    Else : EE.Label.EncodedReportDefinition = child.InnerText
                    End If

                Case "labeldistdesign"
                    EE.LabelDistributor.EncodedReportDefinition = child.InnerText

                Case "overrides"
                    ' Loaded overrides are appended to mOverrides without clearing it first, so
                    ' loading onto a model that already holds overrides adds to them.
                    For Each subchild As System.Xml.XmlNode In child.ChildNodes
                        Select Case subchild.Name.ToLower
                            Case "override"

                                ' A new Override is created for each element. A missing attribname
                                ' or attribvalue child leaves that member at its default.
                                Dim thisOverride As New SyvaRa.Override

                                For Each attrib As System.Xml.XmlNode In subchild.ChildNodes
                                    Select Case attrib.Name.ToLower

                                        Case "attribname"
                                            thisOverride.AttribName = DecodeText(attrib.InnerText, IsEncoded)
                                        Case "attribvalue"
                                            thisOverride.AttribValue = DecodeText(attrib.InnerText, IsEncoded)
                                    End Select

                                Next

                                mOverrides.Add(thisOverride)

                        End Select
                    Next

            End Select

        Next


    End Sub

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_CR59_ICE
        End Get
    End Property

    ''' <summary>
    ''' Each enum setting is converted to its member name with Enum.GetName, which the helper
    ''' functions in WriteToEE map back to values. Numbers are formatted with numberFormatEnUS so
    ''' that WriteToEE's parses read them back. A stored value with no defined enum member yields
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub ReadFromEE()

        'Operating Mode & Rotation Direction
        OpMode = System.Enum.GetName(GetType(UserMemory.OperatingMode), m_EE.OpMode)

        HorsePower = System.Enum.GetName(GetType(UserMemory.HP), m_EE.Horsepower)

        ContMode = System.Enum.GetName(GetType(UserMemory.RegulationMode), m_EE.RegMode)

        ' Boolean ToString gives "True" or "False", which Boolean.TryParse in WriteToEE accepts.
        RescueMode = CType(m_EE, UserMemoryCR59ICE).RescueMode.ToString
        RescueModeSpeed = CType(m_EE, UserMemoryCR59ICE).RescueModeSpeed.ToString(numberFormatEnUS)

        t0Demand = m_EE.Demand(UserMemory.Tap.T0).ToString(numberFormatEnUS)
        t1Demand = m_EE.Demand(UserMemory.Tap.T1).ToString(numberFormatEnUS)
        ' Assigned through implicit conversion, so the text follows the current culture, matching
        ' the CShort parse in WriteToEE.
        t2Demand = m_EE.Demand(UserMemory.Tap.T2)

        DSIDemand = CType(m_EE, UserMemoryCR59ICE).DSIDemand.ToString(numberFormatEnUS)


        VSpdMinDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(numberFormatEnUS)
        VSpdMaxDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(numberFormatEnUS)


        t0RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T0))
        t1RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T1))
        t2RotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T2))

        VSpdRotDir = System.Enum.GetName(GetType(UserMemory.Rotation_Direction), m_EE.PWMRotation)


        'Overrides
        Me.m_Overrides.Clear()

        ' The overrides list is rebuilt from the memory object's override dictionary. Clearing it
        ' first means repeated reads do not duplicate entries.
        Dim OvrdEnum As IDictionaryEnumerator = m_EE.ModelOverrides.GetEnumerator
        While OvrdEnum.MoveNext
            Dim thisOvrd As New SyvaRa.Override
            If OvrdEnum.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                ' Strips the parameter prefix by keeping the characters after it. WriteToEE
                ' restores the prefix when the prefixed parameter exists, so a key made of the
                ' prefix plus "X" round-trips as "X".
                thisOvrd.AttribName = VB.Right(OvrdEnum.Key.ToString, Len(OvrdEnum.Key) - Len(MemoryMap.ParameterPrefix))
            Else : thisOvrd.AttribName = OvrdEnum.Key.ToString
            End If
            thisOvrd.AttribValue = OvrdEnum.Value.ToString
            Me.m_Overrides.Add(thisOvrd)
        End While


    End Sub

    ''' <summary>
    ''' Settings are written in a fixed order, and the override entries are written last. An
    ''' override naming the same parameter as a field set earlier therefore determines the final
    ''' value. Empty strings are skipped, which also covers Nothing because VB treats Nothing as
    ''' equal to "".
    ''' </summary>
    Public Overrides Sub WriteToEE()
        Dim strValue As String
        m_EE.OpMode = CType(GetOpMode(OpMode), UserMemory.OperatingMode)


        'control mode
        strValue = GetContMode(ContMode)

        ' GetContMode's Int16 result is held as numeric text here and compared with the enum
        ' values through VB's implicit conversion.
        Select Case strValue
            Case UserMemory.RegulationMode.TORQUE
                'Constant Torque
                m_EE.Constant_Speed_Mode() = False
                m_EE.Constant_CFM_Mode = False

            ' The speed case sets only the speed flag and leaves the CFM flag as it was.
            Case UserMemory.RegulationMode.SPEED
                'constant speed
                m_EE.Constant_Speed_Mode() = True

            ' CFM is enabled only where the memory image allows it. Otherwise the setting falls
            ' back to constant speed.
            Case UserMemory.RegulationMode.CFM
                'constant CFM
                If m_EE.Constant_CFM_Mode_Allowed Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_Speed_Mode() = True
                End If
        End Select

        'Individual Parameters
        'ECM Group #1: Safeties & Behavior

        strValue = Me.HorsePower
        If strValue <> "" Then
            ' A non-empty but unrecognised horsepower name throws InvalidEnumArgumentException at
            ' this point.
            m_EE.Horsepower() = GetHorsePower(strValue)
        End If


        ' A property passed ByRef is copied back after the call, and TryParse sets False on
        ' failure. An empty or unparsable RescueMode therefore writes False to memory rather than
        ' leaving the old value.
        Boolean.TryParse(Me.RescueMode, CType(m_EE, UserMemoryCR59ICE).RescueMode)

        ' The same copy-back applies here, so unparsable or out-of-range speed text writes 0.
        Short.TryParse(Me.RescueModeSpeed, Globalization.NumberStyles.Any, numberFormatEnUS, CType(m_EE, UserMemoryCR59ICE).RescueModeSpeed)

        'ECM Group #2: Demand Levels)
        'NR: this group not normally modified by policy - Use Motor Step Default Values


        strValue = Me.t0Demand
        If strValue <> "" Then
            ' Convert.ToInt16 throws FormatException on non-numeric text and OverflowException
            ' outside -32768 to 32767, for example "40000".
            m_EE.Demand(UserMemory.Tap.T0) = Convert.ToInt16(strValue, numberFormatEnUS)
        End If

        strValue = Me.t1Demand
        If strValue <> "" Then
            m_EE.Demand(UserMemory.Tap.T1) = Convert.ToInt16(strValue, numberFormatEnUS)
        End If


        strValue = Me.t2Demand
        If strValue <> "" Then
            ' CShort parses with the current culture, matching how ReadFromEE produced this
            ' string.
            m_EE.Demand(UserMemory.Tap.T2) = CShort(strValue)
        End If

        strValue = Me.VSpdMinDemand
        If strValue <> "" Then
            m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = Convert.ToInt16(strValue, numberFormatEnUS)
        End If

        strValue = Me.VSpdMaxDemand
        If strValue <> "" Then
            m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = Convert.ToInt16(strValue, numberFormatEnUS)
        End If

        strValue = DSIDemand
        If strValue <> "" Then
            CType(m_EE, UserMemoryCR59ICE).DSIDemand = Convert.ToInt16(strValue, numberFormatEnUS)
        End If


        'VSpd Rotation Direction
        strValue = Me.t0RotDir
        If strValue <> "" Then
            ' RotDir throws for anything but exact "CW" or "CCW", which stops the remaining writes
            ' including all override entries.
            m_EE.Rotation(UserMemory.Tap.T0) = CType(RotDir(strValue), UserMemory.Rotation_Direction)
        End If

        strValue = Me.t1RotDir
        If strValue <> "" Then
            m_EE.Rotation(UserMemory.Tap.T1) = CType(RotDir(strValue), UserMemory.Rotation_Direction)
        End If

        strValue = Me.t2RotDir
        If strValue <> "" Then
            m_EE.Rotation(UserMemory.Tap.T2) = CType(RotDir(strValue), UserMemory.Rotation_Direction)
        End If

        strValue = Me.VSpdRotDir
        If strValue <> "" Then
            m_EE.PWMRotation = CType(RotDir(strValue), UserMemory.Rotation_Direction)
        End If

        'OVERRIDE HANDLING
        Dim tmpOverride As Override
        Dim strOvrName As String
        Dim strOvrValue As String
        For Each tmpOverride In m_Overrides
            If Not tmpOverride Is Nothing Then

                strOvrName = tmpOverride.AttribName
                strOvrValue = tmpOverride.AttribValue
                ' Names are stored without the prefix by ReadFromEE, so the prefix is added back
                ' when the prefixed parameter exists. Otherwise the name is used as written.
                If EE.ParameterExist(MemoryMap.ParameterPrefix & strOvrName) Then
                    strOvrName = MemoryMap.ParameterPrefix & strOvrName
                End If

                ' The override flag is set before the value is parsed, so a parse failure below
                ' leaves the flag on with the old value.
                m_EE.Override(strOvrName) = True

                ' The parameter size code selects the width. An unrecognised code is treated as a
                ' byte.
                strValue = m_EE.GetParameterSize(strOvrName)
                Select Case strValue
                    Case "B"
                        ' Only the low 8 bits are kept, for example "300" becomes 300 And 255 =
                        ' 44, and "-1" becomes 255. Text outside the Int16 range throws.
                        m_EE.ByteValueAt(strOvrName) = CByte(Int16.Parse(strOvrValue, numberFormatEnUS) And &HFF)
                    Case "W"
                        ' Only the low 16 bits are kept, for example "70000" becomes 70000 And
                        ' 65535 = 4464.
                        m_EE.WordValueAt(strOvrName) = Int32.Parse(strOvrValue, numberFormatEnUS) And &HFFFF
                    Case "L"
                        ' Long-word values are written without masking.
                        m_EE.LongWordValueAt(strOvrName) = Int64.Parse(strOvrValue, numberFormatEnUS)
                    Case Else
                        m_EE.ByteValueAt(strOvrName) = CByte(Int32.Parse(strOvrValue, numberFormatEnUS) And &HFF)
                End Select

            End If
        Next

    End Sub

#End Region

End Class
