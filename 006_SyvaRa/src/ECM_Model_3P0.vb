' Maps one motor program between three forms: string fields held in m_fields, a UserMemory3P0
' memory image reached through m_EE and EE, and a motorProgram XML element. LoadProgramNode first
' applies defaults for older schema versions and then reads child elements into the fields. GetXML
' writes the fields back out, encoding values from schema 7 on. WriteToEE converts the strings
' into typed memory values through the Get... and RotDir lookups and applies overrides last, while
' ReadFromEE fills the strings from memory. Every string property reads and writes an m_fields key
' that InitFields creates, so those keys must exist before any property is used.
Imports System.Globalization.NumberStyles
Imports ECM_Toolbox_Exception_Lib
Imports System.Globalization

''' <summary>
''' Keeps every program value as a string, so XML text can be stored unchanged and is only converted
''' when WriteToEE runs; MemoryMapType is fixed at 0 and MotorProductType at ECM_3_0.
''' </summary>
Public Class ECM_Model_3P0
    Inherits ECM_Model

    ''' <summary>
    ''' Starts as an empty ECM_Archive_Info, so GetXML has an object to call when no archivedata
    ''' element was loaded; LoadProgramNode and ReadFromEE replace it.
    ''' </summary>
    Private m_ArchiveInfo As New ECM_Archive_Info

    ''' <summary>
    ''' Builds a fresh UserMemory3P0 from MapPath and chains to the other constructor, which stores
    ''' it in m_EE and fills the fields from it.
    ''' </summary>
    Sub New(ByVal MapPath As String)
        Me.New(New UserMemory3P0(MapPath))
        ' The chained constructor may already have called LoadMPTsAndGroups with an empty path;
        ' this check runs the loader again with the real MapPath only while both flags are still
        ' False.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
        If m_fields Is Nothing Then InitFields()
    End Sub

    ''' <summary>
    ''' Takes an existing memory object and fills the fields from its current contents rather than
    ''' leaving them blank.
    ''' </summary>
    Sub New(ByVal EE As UserMemory3P0)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            ' With no map path available, the loader is called with an empty string; it is reached
            ' only when neither MPTs nor groups are loaded yet.
            LoadMPTsAndGroups("")
        End If
        m_EE = EE
        ' Runs after m_EE is set, but InitFields reads from the passed object directly.
        InitFields(m_EE)
    End Sub

    ''' <summary>
    ''' Creates the same 22 keys as the other overload, each holding an empty string, for a model
    ''' that has no memory values to copy.
    ''' </summary>
    Private Sub InitFields()
        'clear the existing fields
        m_fields.Clear()
        'then add the ones that are in the 3P0 motor template
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("speedrange", String.Empty)
        m_fields.Add("poles", String.Empty)
        m_fields.Add("controlmode", String.Empty)
        m_fields.Add("pulses", String.Empty)
        m_fields.Add("outputstate", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("maxairflow", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("vspdoff", String.Empty)
        m_fields.Add("motoroffatdc", String.Empty)
        m_fields.Add("a1", String.Empty)
        m_fields.Add("a2", String.Empty)
        m_fields.Add("a3", String.Empty)
        m_fields.Add("a4", String.Empty)
        m_fields.Add("ki", String.Empty)
        m_fields.Add("kp", String.Empty)
        m_fields.Add("kd", String.Empty)
        m_fields.Add("hilimitspeed", String.Empty)
        m_fields.Add("hilimitrate", String.Empty)
    End Sub

    ''' <summary>
    ''' Seeds each key from the memory object: maxairflow and a3 are read as words, and the other
    ''' numeric values as bytes. poles, pulses, hilimitspeed and hilimitrate stay empty. The key
    ''' list must match InitFields() exactly, or a property getter will look up a key that was never
    ''' added.
    ''' </summary>
    Private Sub InitFields(ByVal EE As UserMemory3P0)
        'clear the existing fields
        m_fields.Clear()
        'then add the ones that are in the 3P0 motor template
        m_fields.Add("operatingmode", EE.OpMode.ToString())
        m_fields.Add("speedrange", EE.SpeedRange.ToString())
        m_fields.Add("poles", String.Empty)
        m_fields.Add("controlmode", EE.RegMode.ToString())
        m_fields.Add("pulses", String.Empty)
        m_fields.Add("outputstate", EE.RptOutputState)
        m_fields.Add("vspdrotdir", EE.RptDirOfRotation)
        m_fields.Add("maxairflow", EE.WordValueAt("_nvMaxCFM").ToString)
        m_fields.Add("vspdmindemand", EE.ByteValueAt("_nvVspdMin").ToString())
        m_fields.Add("vspdmaxdemand", EE.ByteValueAt("_nvVspdMax").ToString())
        m_fields.Add("vspdon", EE.ByteValueAt("_nvDf_on").ToString())
        m_fields.Add("vspdoff", EE.ByteValueAt("_nvDf_off").ToString())
        ' Fixed to the text "False" rather than read from memory; ReadFromEE later replaces it
        ' with MotorOffAtZeroDC.
        m_fields.Add("motoroffatdc", Boolean.FalseString)
        m_fields.Add("a1", EE.ByteValueAt("_nvA1").ToString())
        m_fields.Add("a2", EE.ByteValueAt("_nvA2").ToString())
        m_fields.Add("a3", EE.WordValueAt("_nvA3").ToString)
        m_fields.Add("a4", EE.ByteValueAt("_nvA4").ToString())
        m_fields.Add("ki", EE.ByteValueAt("_nvFbkKi").ToString())
        m_fields.Add("kp", EE.ByteValueAt("_nvFbkKp").ToString())
        m_fields.Add("kd", EE.ByteValueAt("_nvFbkKd").ToString())
        m_fields.Add("hilimitspeed", String.Empty)
        m_fields.Add("hilimitrate", String.Empty)
    End Sub

    ''' <summary>
    ''' Like each string property below, the getter and setter go straight to m_fields with no
    ''' checking. A value is only validated when WriteToEE converts it: SpeedRange "Medium" is
    ''' stored here without complaint, but later makes GetSpeedRange throw.
    ''' </summary>
    Public Property SpeedRange() As String
        Get
            Return m_fields("speedrange")
        End Get
        Set(ByVal value As String)
            m_fields("speedrange") = value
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
    Public Property OutputState() As String
        Get
            Return m_fields("outputstate")
        End Get
        Set(ByVal value As String)
            m_fields("outputstate") = value
        End Set
    End Property
    'vspdrotdir property is in the parent class
    Public Property MaxAirflow() As String
        Get
            Return m_fields("maxairflow")
        End Get
        Set(ByVal value As String)
            m_fields("maxairflow") = value
        End Set
    End Property
    'vspdmindemand property is in the parent class
    'vspdmaxdemand property is in the parent class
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
    ''' <summary>
    ''' Kept as text; WriteToEE treats only "true", in any letter case, as True.
    ''' </summary>
    Public Property MotorOffAtDC() As String
        Get
            Return m_fields("motoroffatdc")
        End Get
        Set(ByVal value As String)
            m_fields("motoroffatdc") = value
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
    ''' <summary>
    ''' a3 is the one A value that InitFields reads from memory as a word; the other three are
    ''' bytes.
    ''' </summary>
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
    ''' Left empty by InitFields; both high-limit values stay blank until ReadFromEE or an XML
    ''' element sets them, and WriteToEE skips them while blank.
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
    ''' Set by LoadProgramNode from archivedata and by ReadFromEE from the memory object; WriteToEE
    ''' copies it back only when it is not Nothing.
    ''' </summary>
    Public Property ArchiveInfo() As ECM_Archive_Info
        Get
            Return m_ArchiveInfo
        End Get
        Set(ByVal value As ECM_Archive_Info)
            m_ArchiveInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Always reads as an empty string, and the setter discards its value, so any checksum assigned
    ''' to this model is lost; GetXML writes a fixed "0" instead.
    ''' </summary>
    Public Overrides Property Checksum() As String
        Get
            Return "" 'Probably not necessary for MSP version
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Stored under the key controlmode, which GetContMode later turns into a regulation mode.
    ''' </summary>
    Public Overrides Property ContMode() As String
        Get
            Return m_fields("controlmode")
        End Get
        Set(ByVal value As String)
            m_fields("controlmode") = value
        End Set
    End Property
    ''' <summary>
    ''' Like Checksum, it reads as empty and drops whatever is assigned.
    ''' </summary>
    Public Overrides Property t1RotDir() As String
        Get
            Return "" 'Probably not necessary for MSP version
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    ''' <summary>
    ''' Matches case-sensitively, so "cw" or "ccw" throws InvalidEnumArgumentException. WriteToEE
    ''' calls this only for a non-empty VSpdRotDir, so an empty string never reaches it from there.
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

    Private Function GetSpeedRange(ByVal strRange As String) As Short
        ' Upper-casing first makes "low", "Low" and "LOW" all map to Speed_Range.LOW. Any other
        ' text, including an empty string, throws, which is why WriteToEE skips a blank
        ' SpeedRange.
        Select Case strRange.ToUpper()
            Case "LOW"
                Return Convert.ToInt16(UserMemory.Speed_Range.LOW)
            Case "HIGH"
                Return Convert.ToInt16(UserMemory.Speed_Range.HIGH)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
    End Function

    Private Function GetHorsePower(ByVal strHP As String) As Short
        ' Accepts the 14 listed names in any letter case, e.g. "oneHalf" becomes HP.ONEHALF.
        ' Anything else throws InvalidEnumArgumentException, which propagates out of WriteToEE
        ' because no caller here catches it.
        Select Case strHP.ToUpper()
            Case "ONEQUARTER"
                Return Convert.ToInt16(UserMemory.HP.ONEQUARTER)
            Case "ONETHIRD"
                Return Convert.ToInt16(UserMemory.HP.ONETHIRD)
            Case "ONETHIRDSPECIAL"
                Return Convert.ToInt16(UserMemory.HP.ONETHIRDSPECIAL)
            Case "ONETHIRDEXTRASPECIAL"
                Return Convert.ToInt16(UserMemory.HP.ONETHIRDEXTRASPECIAL)
            Case "ONEHALF"
                Return Convert.ToInt16(UserMemory.HP.ONEHALF)
            Case "ONEHALFSPECIAL"
                Return Convert.ToInt16(UserMemory.HP.ONEHALFSPECIAL)
            Case "THREEQUARTER"
                Return Convert.ToInt16(UserMemory.HP.THREEQUARTER)
            Case "THREEQUARTERSPECIAL"
                Return Convert.ToInt16(UserMemory.HP.THREEQUARTERSPECIAL)
            Case "THREEQUARTEREXTRASPECIAL"
                Return Convert.ToInt16(UserMemory.HP.THREEQUARTEREXTRASPECIAL)
            Case "ONE"
                Return Convert.ToInt16(UserMemory.HP.ONE)
            Case "ONESPECIAL"
                Return Convert.ToInt16(UserMemory.HP.ONESPECIAL)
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

    Private Function GetOpMode(ByVal strOpMode As String) As Short
        ' There is no upper-casing here, so "pwm" does not match "PWM" and falls to the TSTAT
        ' default instead of throwing.
        Select Case strOpMode
            Case "TSTAT"
                Return Convert.ToInt16(UserMemory.OperatingMode.TSTAT)
            Case "PWM"
                Return Convert.ToInt16(UserMemory.OperatingMode.PWM)
            Case "SERIAL"
                Return Convert.ToInt16(UserMemory.OperatingMode.SERIAL)
            Case Else
                'If not specified or specified, but invalid, we'll default to Tstat mode.
                Return Convert.ToInt16(UserMemory.OperatingMode.TSTAT)
        End Select
    End Function

    Private Function GetContMode(ByVal strContMode As String) As Short
        ' Case-sensitive like GetOpMode: "CFM" gives CFM, but "cfm" or an empty ContMode gives
        ' POSITION.
        Select Case strContMode
            Case "SPEED"
                Return Convert.ToInt16(UserMemory.RegulationMode.SPEED)
            Case "CFM"
                Return Convert.ToInt16(UserMemory.RegulationMode.CFM)
            Case Else
                'Otherwise use Specific Speed mode.
                Return Convert.ToInt16(UserMemory.RegulationMode.POSITION)
        End Select
    End Function

    ''' <summary>
    ''' The Short from GetOpMode is cast back to OperatingMode; because GetOpMode never throws, an
    ''' unknown OpMode writes TSTAT.
    ''' </summary>
    Private Sub WriteOpModeToEE()
        Me.m_EE.OpMode = CType(GetOpMode(Me.OpMode), UserMemory.OperatingMode)
    End Sub

    Private Sub WriteContModeToEE()
        ' Only CFM and SPEED change memory. POSITION, which covers every other ContMode, matches
        ' no case and leaves both mode flags as they were.
        Select Case CType(GetContMode(Me.ContMode), UserMemory.RegulationMode)
            Case UserMemory.RegulationMode.CFM
                ' The flag is set only when the memory object allows that mode and is forced False
                ' otherwise; the speed flag is left untouched in this branch.
                If m_EE.Constant_CFM_Mode_Allowed Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_CFM_Mode = False
                End If
            Case UserMemory.RegulationMode.SPEED
                If m_EE.Constant_Speed_Mode_Allowed Then
                    m_EE.Constant_Speed_Mode = True
                Else
                    m_EE.Constant_Speed_Mode = False
                End If
        End Select
    End Sub

    Private Sub WriteOutputStateToEE()
        ' Compares the stored text with each Output_Mode member name, so a value written by
        ' ReadFromEE through OutputState.ToString round-trips. Text that matches no name,
        ' including an empty string, leaves the memory value unchanged.
        Select Case OutputState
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

    ''' <summary>
    ''' Writes each non-null entry of m_Overrides into memory by parameter name. Each parameter is
    ''' first marked as overridden, then the parsed value is stored in the width that
    ''' GetParameterSize reports.
    ''' </summary>
    Protected Overrides Sub WriteOverridesToEE()
        For Each o As Override In m_Overrides
            If Not o Is Nothing Then
                Try
                    Dim strAttributeName, strAttributeValue As String
                    Dim typeSize As String
                    strAttributeName = o.AttribName
                    strAttributeValue = o.AttribValue
                    ' A name given without the memory-map prefix gets the prefix when the prefixed
                    ' parameter exists; otherwise the name is used as given, so both forms work.
                    If EE.ParameterExist(MemoryMap.ParameterPrefix & strAttributeName) Then
                        strAttributeName = MemoryMap.ParameterPrefix & strAttributeName
                    End If
                    ' Set before the value is written, so a parse failure below still leaves this
                    ' parameter flagged.
                    EE.Override(strAttributeName) = True
                    typeSize = EE.GetParameterSize(strAttributeName)
                    Select Case typeSize
                        Case "B" 'Equivolate to a byte
                            ' Short.Parse followed by the 0xFF mask keeps the low byte: "300"
                            ' gives 300 And 255 = 44, and "-1" gives 255. "40000" exceeds Short
                            ' and throws OverflowException before the mask is applied.
                            EE.ByteValueAt(strAttributeName) = Convert.ToByte((Short.Parse(strAttributeValue, numberFormatEnUS) And &HFF))
                        Case "W"
                            ' Keeps the low 16 bits of an Int32, e.g. "70000" gives 70000 - 65536
                            ' = 4464.
                            EE.WordValueAt(strAttributeName) = (Int32.Parse(strAttributeValue, numberFormatEnUS) And &HFFFF)
                        Case "L"
                            ' Long values are parsed as Int64 and passed on without masking.
                            EE.LongWordValueAt(strAttributeName) = Int64.Parse(strAttributeValue, numberFormatEnUS)
                        ' Any other size code is written as a byte. It is parsed through
                        ' Integer.Parse, so values within Int32 range are masked instead of
                        ' overflowing, e.g. "511" gives 255.
                        Case Else
                            'just in case we are given a wrongish value
                            'use 0xFF as a bit mask to remove any extra bits.
                            EE.ByteValueAt(strAttributeName) = Convert.ToByte((Integer.Parse(strAttributeValue, numberFormatEnUS) And &HFF))
                    End Select
                Catch ex As Exception
                    ' The first failing override ends the loop with this wrapped exception, which
                    ' carries the same message; overrides after it are not written.
                    Throw New Exception(ex.Message, ex)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes an overrides element with one override child per entry of mOverrides, each holding
    ''' attribName and attribValue; an empty list still yields the empty wrapper. Values are plain
    ''' before schema 7 and passed through UserMemory.Encode from 7 on, matching the B64Enc flag
    ''' that LoadProgramNode uses to read them back.
    ''' </summary>
    Private Overloads Sub AppendOverrides(ByVal xmlBuilder As XMLBuilder, ByVal SchemaVer As Integer)
        Dim i As Integer
        xmlBuilder.AppendXMLOpenElement("overrides")
        For i = 0 To mOverrides.Count - 1
            xmlBuilder.AppendXMLOpenElement("override")
            Dim o As Override = DirectCast(mOverrides(i), Override)
            If SchemaVer < 7 Then
                xmlBuilder.AppendXMLElement("attribName", o.AttribName)
                xmlBuilder.AppendXMLElement("attribValue", o.AttribValue)
            Else
                xmlBuilder.AppendXMLElement("attribName", UserMemory.Encode(o.AttribName))
                xmlBuilder.AppendXMLElement("attribValue", UserMemory.Encode(o.AttribValue))
            End If
            xmlBuilder.AppendXMLCloseElement("override")
        Next
        xmlBuilder.AppendXMLCloseElement("overrides")
    End Sub

    ''' <summary>
    ''' Applies the defaults for every schema version below the file's own before reading any child
    ''' element, so a value present in the XML always wins over its default. Element names are
    ''' compared in lower case, which lets the mixed-case names GetXML writes, such as operatingMode
    ''' and VSpdRotDir, match the cases here. Unknown elements, such as checksum, are ignored.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        ' B64Enc decides decoding only for operatingmode, overrides and archivedata; the other
        ' encoded fields go through UserMemory.Decode whatever the schema version.
        Dim B64Enc As Boolean = False
        ' One ECM_Archive_Info is filled per call and assigned to ArchiveInfo only when an
        ' archivedata element is present; otherwise the previous ArchiveInfo stays.
        Dim info As New ECM_Archive_Info
        If schemaVersion < 1 Then
            Me.OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), UserMemory.OperatingMode.TSTAT)
        End If
        If schemaVersion < 2 Then
            ' Files older than schema 2 get a newly generated guid; a guid element, if present,
            ' replaces it in the loop below.
            Me.EE.GUID_ee = System.Guid.NewGuid
        End If

        If schemaVersion < 3 Then
            ' The same EE.ProgramExpectedVoltage(True, "") slot that the pgmvolts element fills.
            Me.EE.ProgramExpectedVoltage(True, String.Empty) = "any"
            Me.EE.Label.ReportDefinition = ""
        End If

        If schemaVersion < 4 Then
            ' Files before schema 4 default braking to on; a braking element later sets it to
            ' whether its text is "true" in any case.
            Me.EE.BrakingOption = True
        End If

        ' Schema 7 is where GetXML starts encoding values, so B64Enc mirrors the SchemaVer < 7
        ' test there.
        If schemaVersion < 7 Then
            B64Enc = False
        Else
            B64Enc = True
        End If

        If schemaVersion < 11 Then
            ' Before schema 11, all 3P0-specific fields are blanked except rotation, which
            ' defaults to "CCW". WriteToEE skips most blanks, so memory keeps those values, but a
            ' blank Pulses writes 0.
            Poles = ""
            SpeedRange = ""
            ContMode = ""
            Pulses = ""
            OutputState = ""
            VSpdRotDir = "CCW"
            MaxAirflow = ""
            VSpdMinDemand = ""
            VSpdMaxDemand = ""
            VSpdOn = ""
            VSpdOff = ""
            A1 = ""
            A2 = ""
            A3 = ""
            A4 = ""
            Ki = ""
            Kp = ""
            Kd = ""
            HiLimitSpeed = ""
            HiLimitRate = ""
            EE.LabelDistributor.ReportDefinition = ""
        End If

        If schemaVersion < 12 Then
            Me.OEMPartNumber = ""
        End If

        ' Each case simply assigns, so a later element overwrites an earlier one with the same
        ' name.
        For Each node As System.Xml.XmlNode In element.ChildNodes
            Select Case node.Name.ToLower
                Case "publicationstatus"
                    ' Any status text other than the four known ones, including an empty one,
                    ' becomes Undefined.
                    Select Case node.InnerText.ToLower
                        Case "deleted"
                            Me.PublicationStatus = ECM_Model.PubState.Deleted
                        Case "published"
                            Me.PublicationStatus = ECM_Model.PubState.Published
                        Case "current"
                            Me.PublicationStatus = ECM_Model.PubState.Current
                        Case "archived"
                            Me.PublicationStatus = ECM_Model.PubState.Archived
                        Case Else
                            Me.PublicationStatus = ECM_Model.PubState.Undefined
                    End Select
                Case "editedby"
                    Me.Editor = node.InnerText
                Case "lastedited"
                    Me.LastEdited = node.InnerText
                Case "notes"
                    Me.Notes = node.InnerText
                Case "oemprtnbr"
                    Me.OEMPartNumber = node.InnerText
                Case "rpnbr"
                    Me.RPartNumber = node.InnerText
                Case "horsepower"
                    ' Horsepower and poles are taken as plain text in every schema, matching
                    ' GetXML, which never encodes them.
                    Me.HorsePower = node.InnerText
                Case "poles"
                    Poles = node.InnerText
                Case "speedrange"
                    SpeedRange = UserMemory.Decode(node.InnerText)
                Case "operatingmode"
                    If B64Enc Then
                        OpMode = UserMemory.Decode(node.InnerText)
                    Else
                        OpMode = node.InnerText
                    End If
                Case "controlmode"
                    ContMode = UserMemory.Decode(node.InnerText)
                Case "guid"
                    ' New Guid throws FormatException on text that is not a GUID, and nothing here
                    ' catches it.
                    EE.GUID_ee = New System.Guid(node.InnerText)
                Case "pgmvolts"
                    Me.EE.ProgramExpectedVoltage(True, "") = node.InnerText
                Case "pulses"
                    Pulses = UserMemory.Decode(node.InnerText)
                Case "outputstate"
                    OutputState = UserMemory.Decode(node.InnerText)
                Case "vspdrotdir"
                    VSpdRotDir = UserMemory.Decode(node.InnerText)
                Case "maxairflow"
                    MaxAirflow = UserMemory.Decode(node.InnerText)
                Case "vspdmindemand"
                    VSpdMinDemand = UserMemory.Decode(node.InnerText)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = UserMemory.Decode(node.InnerText)
                Case "vspdon"
                    VSpdOn = UserMemory.Decode(node.InnerText)
                Case "vspdoff"
                    VSpdOff = UserMemory.Decode(node.InnerText)
                Case "motoroffatdc"
                    MotorOffAtDC = UserMemory.Decode(node.InnerText)
                Case "a1"
                    A1 = UserMemory.Decode(node.InnerText)
                Case "a2"
                    A2 = UserMemory.Decode(node.InnerText)
                Case "a3"
                    A3 = UserMemory.Decode(node.InnerText)
                Case "a4"
                    A4 = UserMemory.Decode(node.InnerText)
                Case "ki"
                    Ki = UserMemory.Decode(node.InnerText)
                Case "kp"
                    Kp = UserMemory.Decode(node.InnerText)
                Case "kd"
                    Kd = UserMemory.Decode(node.InnerText)
                Case "hilimitspeed"
                    HiLimitSpeed = UserMemory.Decode(node.InnerText)
                Case "hilimitrate"
                    HiLimitRate = UserMemory.Decode(node.InnerText)
                Case "braking"
                    Me.EE.BrakingOption = LCase(node.InnerText) = "true"
                Case "labeldesign"
                    ' Before schema 12, label designs hold plain report XML wrapped by DecodeText;
                    ' it is parsed, adjusted and stored through ReportDefinition. From schema 12
                    ' on, the encoded form is stored as it is.
                    If schemaVersion < 12 Then
                        Dim reportxml As String = DecodeText(node.InnerText, True)
                        If reportxml = "" Then
                            Me.EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim labeldoc As New System.Xml.XmlDocument
                            ' With no resolver set, loading the label document does not fetch
                            ' external resources.
                            labeldoc.XmlResolver = Nothing
                            labeldoc.LoadXml(reportxml)
                            ' Only top-level nodes are checked, so padding is added only when the
                            ' root element itself is drawablepicture; barcodes nested deeper are
                            ' left untouched.
                            For Each node2 As System.Xml.XmlNode In labeldoc.ChildNodes
                                If node2.Name.ToLower = "drawablepicture" Then
                                    For Each node3 As System.Xml.XmlNode In node2
                                        ' Each barcode whose text mentions neither datamatrix nor
                                        ' qrcode, in any case, gets PaddingLeft and PaddingRight
                                        ' children set to 10.
                                        If node3.Name.ToLower = "drawablebarcode" AndAlso Not node3.InnerText.ToLower.Contains("datamatrix") AndAlso Not node3.InnerText.ToLower.Contains("qrcode") Then
                                            Dim plnode As System.Xml.XmlNode = labeldoc.CreateElement("PaddingLeft")
                                            plnode.InnerText = CStr(10)
                                            node3.AppendChild(plnode)
                                            plnode = labeldoc.CreateElement("PaddingRight")
                                            plnode.InnerText = CStr(10)
                                            node3.AppendChild(plnode)
                                        End If
                                    Next
                                End If
                            Next
                            ' The OuterXml of the modified document is stored, so the added
                            ' padding is kept.
                            Me.EE.Label.ReportDefinition = labeldoc.OuterXml
                        End If
                    Else
                        Me.EE.Label.EncodedReportDefinition = node.InnerText
                    End If
                Case "labeldistdesign"
                    Me.EE.LabelDistributor.EncodedReportDefinition = node.InnerText
                Case "overrides"
                    ' Overrides are decoded with the same B64Enc flag that AppendOverrides used
                    ' when writing them.
                    LoadOverridesFromXML(node, B64Enc)
                Case "archivedata"
                    If schemaVersion < 10 Then
                        ' Archive data before schema 10 is read with the first loader and later
                        ' files with the second; both receive B64Enc.
                        info.LoadFromXMLVer1(DirectCast(node, System.Xml.XmlElement), B64Enc)
                        ArchiveInfo = info
                    Else
                        info.LoadFromXMLVer2(DirectCast(node, System.Xml.XmlElement), B64Enc)
                        ArchiveInfo = info
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Replaces the list rather than merging into it: the list is cleared first, then every child
    ''' of the overrides element becomes one Override. Even a child with neither attribName nor
    ''' attribValue produces an Override, which keeps its default values.
    ''' </summary>
    Private Sub LoadOverridesFromXML(ByVal node As System.Xml.XmlNode, ByVal B64Enc As Boolean)
        Dim O As Override
        mOverrides.Clear()
        For Each node2 As System.Xml.XmlNode In node.ChildNodes
            O = New Override
            For Each node3 As System.Xml.XmlNode In node2.ChildNodes
                Select Case node3.Name.ToLower
                    Case "attribname"
                        O.AttribName = node3.InnerText
                        If B64Enc Then
                            O.AttribName = UserMemory.Decode(node3.InnerText)
                        Else
                            O.AttribName = node3.InnerText
                        End If
                    Case "attribvalue"
                        O.AttribValue = node3.InnerText
                        If B64Enc Then
                            O.AttribValue = UserMemory.Decode(node3.InnerText)
                        Else
                            O.AttribValue = node3.InnerText
                        End If
                End Select
            Next
            mOverrides.Add(O)
        Next
    End Sub

    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Builds the motorProgram element as text, in a fixed element order that LoadProgramNode reads
    ''' back by name. SchemaVer picks plain or encoded values and is passed on to AppendOverrides
    ''' and ArchiveInfo.GetXML. IndentSpaces sets the starting indentation, and the archive block is
    ''' indented two spaces more.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim xb As New XMLBuilder("", IndentSpaces)
        ' The name attribute is escaped with SecurityElement.Escape, so characters such as & or <
        ' in MdlName keep the XML well formed; the numeric ID needs no escaping.
        xb.AppendPlainText(String.Format("<motorProgram id=""{0}"" name=""{1}"">", ID.ToString, System.Security.SecurityElement.Escape(Me.MdlName)))
        xb.AppendLine()
        xb.AddIndentLevel()
        xb.AppendXMLElement("publicationStatus", PublicationStatus.ToString)
        Dim username As String = String.Empty
        ' Reading the user name can fail; the empty Catch plus the Finally check make sure
        ' "Unknown" is used in that case, or when the name is empty.
        Try
            username = Environment.UserName
        Catch ex As Exception

        Finally
            If username = String.Empty Then username = "Unknown"
        End Try
        ' The current user and time are stamped only when a non-empty MotorProgramName equals
        ' MdlName; any other call keeps the stored editor and last-edited values.
        If Not String.IsNullOrEmpty(MotorProgramName) And Me.MdlName = MotorProgramName Then
            'if this xml was pulled from an MCP file and the motor program wasn't edited, fill in the information with current time and user before writing to file
            xb.AppendXMLElement("editedBy", username)
            xb.AppendXMLElement("lastEdited", Now.ToString(cultureInvariant))
        Else
            xb.AppendXMLElement("editedBy", Editor)
            ' An unset LastEdited is replaced with the current time, formatted with
            ' cultureInvariant.
            If Me.LastEdited <> Nothing Then
                xb.AppendXMLElement("lastEdited", LastEdited)
            Else
                xb.AppendXMLElement("lastEdited", DateTime.Now.ToString(cultureInvariant))
            End If
        End If
        xb.AppendXMLElement("notes", Notes)
        xb.AppendXMLElement("oemprtnbr", OEMPartNumber)
        xb.AppendXMLElement("rpnbr", RPartNumber)
        ' The checksum is always written as "0"; LoadProgramNode has no case for it, so it is
        ' never read back.
        xb.AppendXMLElement("checksum", "0")
        xb.AppendXMLElement("horsepower", HorsePower)
        xb.AppendXMLElement("poles", Poles)
        If SchemaVer < 7 Then
            xb.AppendXMLElement("speedrange", SpeedRange)
            xb.AppendXMLElement("operatingMode", OpMode)
            xb.AppendXMLElement("controlMode", ContMode)
        Else
            xb.AppendXMLElement("speedrange", UserMemory.Encode(SpeedRange))
            xb.AppendXMLElement("operatingMode", UserMemory.Encode(OpMode))
            xb.AppendXMLElement("controlMode", UserMemory.Encode(ContMode))
        End If
        ' The guid and pgmvolts values are written plain in every schema, and LoadProgramNode
        ' reads them without decoding.
        xb.AppendXMLElement("guid", EE.GUID_ee.ToString)
        xb.AppendXMLElement("pgmvolts", EE.ProgramExpectedVoltage(True, ""))
        If SchemaVer < 7 Then
            xb.AppendXMLElement("pulses", Pulses)
            xb.AppendXMLElement("outputState", OutputState)
            ' Overrides sit between outputState and VSpdRotDir in both branches; LoadProgramNode
            ' matches elements by name, so this position does not affect reading.
            AppendOverrides(xb, SchemaVer)
            xb.AppendXMLElement("VSpdRotDir", VSpdRotDir)
            xb.AppendXMLElement("MotorOffAtDC", MotorOffAtDC)
            xb.AppendXMLElement("MaxAirflow", MaxAirflow)
            xb.AppendXMLElement("VSpdMinDemand", VSpdMinDemand)
            xb.AppendXMLElement("VSpdMaxDemand", VSpdMaxDemand)
            xb.AppendXMLElement("VSpdOn", VSpdOn)
            xb.AppendXMLElement("VSpdOff", VSpdOff)
            xb.AppendXMLElement("A1", A1)
            xb.AppendXMLElement("A2", A2)
            xb.AppendXMLElement("A3", A3)
            xb.AppendXMLElement("A4", A4)
            xb.AppendXMLElement("Ki", Ki)
            xb.AppendXMLElement("Kp", Kp)
            xb.AppendXMLElement("Kd", Kd)
            xb.AppendXMLElement("HiLimitSpeed", HiLimitSpeed)
            xb.AppendXMLElement("HiLimitRate", HiLimitRate)
        Else
            xb.AppendXMLElement("pulses", UserMemory.Encode(Pulses))
            xb.AppendXMLElement("outputState", UserMemory.Encode(OutputState))
            AppendOverrides(xb, SchemaVer)
            xb.AppendXMLElement("VSpdRotDir", UserMemory.Encode(VSpdRotDir))
            xb.AppendXMLElement("MotorOffAtDC", UserMemory.Encode(MotorOffAtDC))
            xb.AppendXMLElement("MaxAirflow", UserMemory.Encode(MaxAirflow))
            xb.AppendXMLElement("VSpdMinDemand", UserMemory.Encode(VSpdMinDemand))
            xb.AppendXMLElement("VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand))
            xb.AppendXMLElement("VSpdOn", UserMemory.Encode(VSpdOn))
            xb.AppendXMLElement("VSpdOff", UserMemory.Encode(VSpdOff))
            xb.AppendXMLElement("A1", UserMemory.Encode(A1))
            xb.AppendXMLElement("A2", UserMemory.Encode(A2))
            xb.AppendXMLElement("A3", UserMemory.Encode(A3))
            xb.AppendXMLElement("A4", UserMemory.Encode(A4))
            xb.AppendXMLElement("Ki", UserMemory.Encode(Ki))
            xb.AppendXMLElement("Kp", UserMemory.Encode(Kp))
            xb.AppendXMLElement("Kd", UserMemory.Encode(Kd))
            xb.AppendXMLElement("HiLimitSpeed", UserMemory.Encode(HiLimitSpeed))
            xb.AppendXMLElement("HiLimitRate", UserMemory.Encode(HiLimitRate))
        End If
        ' The encoded label definitions are written as they are, which is the form LoadProgramNode
        ' expects for schema 12 and later.
        xb.AppendXMLElement("labelDesign", EE.Label.EncodedReportDefinition)
        xb.AppendXMLElement("labelDistDesign", EE.LabelDistributor.EncodedReportDefinition)
        xb.AppendPlainText(ArchiveInfo.GetXML(SchemaVer, CType((IndentSpaces + 2), Short)))
        xb.AppendPlainText("</motorProgram>")
        xb.AppendLine()
        Return xb.ToString
    End Function

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_3_0
        End Get
    End Property

    ''' <summary>
    ''' Copies memory into the string fields, turning enums into their names and numbers into text
    ''' formatted with numberFormatEnUS, so WriteToEE and GetXML can work from the strings alone.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        Me.HorsePower = Me.EE.Horsepower.ToString
        Me.OpMode = Me.EE.OpMode.ToString
        Me.ContMode = Me.EE.RegMode.ToString
        ' If reading the blink multiplier fails, the exception is swallowed and Pulses keeps
        ' whatever it held before.
        Try
            Pulses = DirectCast(EE, UserMemory3P0).MultAuxOutBlink.ToString(numberFormatEnUS)
        Catch ex As Exception

        End Try
        OutputState = EE.OutputState.ToString
        ReadOverridesFromEE()
        VSpdRotDir = EE.PWMRotation.ToString
        MotorOffAtDC = DirectCast(EE, UserMemory3P0).MotorOffAtZeroDC.ToString()
        MaxAirflow = DirectCast(EE, UserMemory3P0).AirflowDemandMax.ToString(numberFormatEnUS)
        VSpdMinDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString(numberFormatEnUS)
        VSpdMaxDemand = EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString(numberFormatEnUS)
        VSpdOn = EE.PWMTurnOnPoint.ToString(numberFormatEnUS)
        VSpdOff = EE.PWMTurnOffPoint.ToString(numberFormatEnUS)
        A1 = DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A1).ToString(numberFormatEnUS)
        A2 = DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A2).ToString(numberFormatEnUS)
        A3 = DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A3).ToString(numberFormatEnUS)
        A4 = DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A4).ToString(numberFormatEnUS)
        Ki = DirectCast(EE, UserMemory3P0).FeedbackConstant(UserMemory.FeedbackConstantLetter.Ki).ToString(numberFormatEnUS)
        Kp = DirectCast(EE, UserMemory3P0).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kp).ToString(numberFormatEnUS)
        Kd = DirectCast(EE, UserMemory3P0).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kd).ToString(numberFormatEnUS)
        HiLimitSpeed = DirectCast(EE, UserMemory3P0).MultHiLimitSpeed.ToString(numberFormatEnUS)
        HiLimitRate = DirectCast(EE, UserMemory3P0).MultHiLimitRate.ToString(numberFormatEnUS)
        SpeedRange = DirectCast(EE, UserMemory3P0).SpeedRange.ToString
        ' ArchiveInfo takes the object held by the memory image, and WriteToEE hands it back.
        ArchiveInfo = DirectCast(m_EE, UserMemory3P0).ArchiveInfo

    End Sub
    ''' <summary>
    ''' Converts each string field into memory in a fixed order: horsepower and speed range, the two
    ''' modes, output state, rotation, then the numeric values, and overrides last. The Get...
    ''' lookups throw on unknown text, which ends the method with the earlier writes already done.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        ' An empty HorsePower leaves memory unchanged; any other text must be one of
        ' GetHorsePower's names.
        Select Case HorsePower
            Case ""
            Case Else
                m_EE.Horsepower = CType(GetHorsePower(HorsePower), UserMemory.HP)
        End Select
        Select Case SpeedRange
            Case ""
            Case Else
                DirectCast(m_EE, UserMemory3P0).SpeedRange = CType(GetSpeedRange(SpeedRange), UserMemory.Speed_Range)
        End Select
        WriteOpModeToEE()
        WriteContModeToEE()
        WriteOutputStateToEE()
        ' An empty rotation is skipped, but "cw" in lower case reaches RotDir and throws.
        If Not String.IsNullOrEmpty(VSpdRotDir) Then Me.EE.PWMRotation = CType(RotDir(VSpdRotDir), UserMemory.Rotation_Direction)
        ' Only "true", in any letter case, sets MotorOffAtZeroDC; "false", "yes" and "" all clear
        ' it.
        Select Case MotorOffAtDC.ToLower
            Case "true"
                DirectCast(EE, UserMemory3P0).MotorOffAtZeroDC = True
            Case Else
                DirectCast(EE, UserMemory3P0).MotorOffAtZeroDC = False
        End Select
        ' An empty value, or one that is not a valid Short, such as "abc" or "40000", keeps the
        ' old memory value; the same holds for the A, K and high-limit values below.
        Dim parsedValue As Short
        Dim parsedDouble As Double
        ' NumberStyles.Any also admits signs, group separators and a decimal part, as long as the
        ' result is a whole number within Short range. With "." as the decimal separator, "12.0"
        ' is accepted as 12 but "12.5" is rejected.
        If Not String.IsNullOrEmpty(MaxAirflow) AndAlso Short.TryParse(MaxAirflow, NumberStyles.Any, numberFormatEnUS, parsedValue) Then DirectCast(EE, UserMemory3P0).AirflowDemandMax = parsedValue
        If Not String.IsNullOrEmpty(VSpdMinDemand) AndAlso Short.TryParse(VSpdMinDemand, NumberStyles.Any, numberFormatEnUS, parsedValue) Then EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = parsedValue
        ' This call uses the overload without NumberStyles.Any and numberFormatEnUS, so the
        ' current culture's integer rules apply here rather than the en-US rules of the
        ' neighbouring fields.
        If Not String.IsNullOrEmpty(VSpdMaxDemand) AndAlso Short.TryParse(VSpdMaxDemand, parsedValue) Then EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = parsedValue
        If Not String.IsNullOrEmpty(VSpdOn) AndAlso Short.TryParse(VSpdOn, NumberStyles.Any, numberFormatEnUS, parsedValue) Then EE.PWMTurnOnPoint = parsedValue
        If Not String.IsNullOrEmpty(VSpdOff) AndAlso Short.TryParse(VSpdOff, NumberStyles.Any, numberFormatEnUS, parsedValue) Then EE.PWMTurnOffPoint = parsedValue
        'Need to pass non-blank OR default if wanting to zero out something or this setting more likely that we didn't
        'See a value we want for it
        If Pulses <> "" Then
            Try
                ' CShort converts using the current culture and rounds fractions to the nearest
                ' even value, e.g. "2.5" gives 2. Text it cannot convert is swallowed, leaving the
                ' old memory value.
                DirectCast(EE, UserMemory3P0).MultAuxOutBlink = CShort(Pulses)
            Catch ex As Exception

            End Try
        Else
            Try
                ' Unlike the other numeric fields, a blank Pulses writes 0 instead of keeping the
                ' old value.
                DirectCast(EE, UserMemory3P0).MultAuxOutBlink = 0
            Catch ex As Exception

            End Try
        End If


        ' The A constants go through ParseToDouble and are written only when it returns True; the
        ' K and high-limit values below must parse as whole Shorts.
        If A1 <> "" AndAlso ParseToDouble(A1, parsedDouble) Then DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A1) = parsedDouble
        If A2 <> "" AndAlso ParseToDouble(A2, parsedDouble) Then DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A2) = parsedDouble
        If A3 <> "" AndAlso ParseToDouble(A3, parsedDouble) Then DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A3) = parsedDouble
        If A4 <> "" AndAlso ParseToDouble(A4, parsedDouble) Then DirectCast(EE, UserMemory3P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A4) = parsedDouble
        If Ki <> "" AndAlso Short.TryParse(Ki, NumberStyles.Any, numberFormatEnUS, parsedValue) Then DirectCast(EE, UserMemory3P0).FeedbackConstant(UserMemory.FeedbackConstantLetter.Ki) = parsedValue
        If Kp <> "" AndAlso Short.TryParse(Kp, NumberStyles.Any, numberFormatEnUS, parsedValue) Then DirectCast(EE, UserMemory3P0).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kp) = parsedValue
        If Kd <> "" AndAlso Short.TryParse(Kd, NumberStyles.Any, numberFormatEnUS, parsedValue) Then DirectCast(EE, UserMemory3P0).FeedbackConstant(UserMemory.FeedbackConstantLetter.Kd) = parsedValue
        If HiLimitSpeed <> "" AndAlso Short.TryParse(HiLimitSpeed, NumberStyles.Any, numberFormatEnUS, parsedValue) Then DirectCast(EE, UserMemory3P0).MultHiLimitSpeed = parsedValue
        If HiLimitRate <> "" AndAlso Short.TryParse(HiLimitRate, NumberStyles.Any, numberFormatEnUS, parsedValue) Then DirectCast(EE, UserMemory3P0).MultHiLimitRate = parsedValue

        ' Skipped when ArchiveInfo is Nothing, so a model without archive data does not clear the
        ' memory object's own.
        If Not ArchiveInfo Is Nothing Then DirectCast(m_EE, UserMemory3P0).ArchiveInfo = ArchiveInfo
        Try
            ' Runs last, so an override for a parameter also set above wins; its errors are
            ' wrapped once more here, keeping the same message.
            WriteOverridesToEE()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

End Class
