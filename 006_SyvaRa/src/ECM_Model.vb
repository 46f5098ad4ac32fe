' Models one motor program in a base class that concrete motor models extend: shared program
' fields, publication data, an override list and a UserMemory image (EE) that subclasses write to
' and read from. Its main output is the distributor file, a string of three sections joined by
' "*": a header line, a main-memory line and a production-copy line, each made of "|"-separated
' fields of colon-joined hex addresses and values taken from EE and its memory map. The V1 and V2
' variants merge several models into one file: one model's AdditionalHeaderData,
' AdditionalMemoryMapData and AdditionalBlakBoxData results are passed into another model's
' DistributorFile call and appended field by field. LoadMPTsAndGroups must run and EE must be set
' before a header is built, since header fields read both. Shared helpers parse numbers, dates,
' booleans and enum names written in several cultures, and a fixed table answers which product
' types may be cross-programmed.
Imports System.Globalization
Imports System.Text
Imports System.Xml
Imports System.Reflection

''' <summary>
''' Subclasses supply the product type, the memory map type, the EE read and write steps and the XML
''' form; everything else here is shared. A subclass constructor runs the Protected New below, and
''' must call LoadMPTsAndGroups itself before any header is built, because CtrlRev and
''' MechanicalType walk the lookups it loads and would meet Nothing otherwise.
''' </summary>
Public MustInherit Class ECM_Model

#Region "Properties"
    '***** MODEL FIELDS *****
    Protected m_publication_status As PubState
    Protected m_lastedited As String
    Protected m_editor As String
    Protected m_name As String
    Protected m_Notes As String
    ''' <summary>
    ''' Reset to 0 by LoadMPTsAndGroups; LoadXML compares its string form with each motorProgram
    ''' element's id attribute to choose which program to load.
    ''' </summary>
    Protected m_id As Short
    Protected m_customer As String
    Protected m_checksum As String
    ''' <summary>
    ''' Indexed by MotorProductType in CtrlRev and MechanicalType, so the loaded list must contain
    ''' an entry for this model's product type or the lookup fails.
    ''' </summary>
    Protected m_allMPTs As MotorProductTypes
    ''' <summary>
    ''' Enumerated as key/value pairs by CtrlRev and MechanicalType; each group's Name, ControlRev
    ''' and MechByte feed header fields.
    ''' </summary>
    Protected m_allGroups As ECM_Groups

    ''' <summary>
    ''' The builder methods write these characters as literals: "|" between fields, "," between
    ''' repeated items or merged models, ":" between the bytes of one item, ";" between a value and
    ''' its table number, and "*" between the three sections.
    ''' </summary>
    Private Const m_DelimCharMain As Char = "|"c
    Private Const m_DelimCharSet As Char = ","c
    Private Const m_DelimCharErrorCode As Char = ";"c 'used on the red ecm only
    Private Const m_DelimCharPosition As Char = ":"c
    Private Const m_DelimCharNewLine As Char = "*"c

    '***** PROGRAM FIELDS *****
    Protected m_fields As New Dictionary(Of String, String)
    Protected m_OEMPrtNbr As String
    Protected m_RPNbr As String
    Protected m_ContMode As String
    Protected m_HorsePower As String
    ''' <summary>
    ''' Emptied and refilled from EE by ReadOverridesFromEE and CopyProperties, and read back into
    ''' EE by WriteOverridesToEE; LoadMPTsAndGroups replaces it with a new empty collection.
    ''' </summary>
    Protected m_Overrides As Overides
    Protected m_EE As UserMemory

    'These values are meant to be internal only so that we can keep track of what was initially
    '...loaded (DB or Files) to determine if we have to look something up in the future (TBD)
    Protected m_mptsLoaded As Boolean = False
    Protected m_groupsLoaded As Boolean = False

    ''' <summary>
    ''' Written by each DistributorFile variant (0, 1 or 2) before the header is built, because the
    ''' header emits it as its second-to-last field.
    ''' </summary>
    Protected m_ByteStreamVersion As Integer = 0
    ''' <summary>
    ''' Maps a product type to the product types listed for it; only the keys added in the
    ''' constructor give a True from IsCrossProgrammingAllowed.
    ''' </summary>
    Private dicMotorCrossProgrammingAllowed As Dictionary(Of UserMemory.ProductTypes, UserMemory.ProductTypes())
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Builds the cross-programming table once per instance. The lists are not mirrored
    ''' automatically: each key lists its partners, so a pair works in both directions only where
    ''' both keys list each other.
    ''' </summary>
    Protected Sub New()
        dicMotorCrossProgrammingAllowed = New Dictionary(Of UserMemory.ProductTypes, UserMemory.ProductTypes())
        With dicMotorCrossProgrammingAllowed
            Dim lstX13AllowedMotors As New List(Of UserMemory.ProductTypes)
            ' X13 lists ENDURA, ENDURA_PRO and MPT_28, but only ENDURA_PRO lists X13 back, so
            ' IsCrossProgrammingAllowed(X13, ENDURA) is True while (ENDURA, X13) is False because
            ' ENDURA is not a key.
            lstX13AllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ENDURA, UserMemory.ProductTypes.ENDURA_PRO, UserMemory.ProductTypes.MPT_28})
            .Add(UserMemory.ProductTypes.X13, lstX13AllowedMotors.ToArray)
            Dim lstX13HvAllowedMotors As New List(Of UserMemory.ProductTypes)
            lstX13HvAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ENDURA_PRO})
            .Add(UserMemory.ProductTypes.X13HV, lstX13HvAllowedMotors.ToArray)

            Dim lstENDURAPROAllowedMotors As New List(Of UserMemory.ProductTypes)
            lstENDURAPROAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.X13, UserMemory.ProductTypes.X13HV, UserMemory.ProductTypes.MPT_28})
            .Add(UserMemory.ProductTypes.ENDURA_PRO, lstENDURAPROAllowedMotors.ToArray)

            Dim lstECM_142RAllowedMotors As New List(Of UserMemory.ProductTypes)
            ' The three 142 types each list the other two, so any ordered pair within that family
            ' returns True.
            lstECM_142RAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ECM_CR142_Lorrovex, UserMemory.ProductTypes.ECM_CR142_ICE})
            .Add(UserMemory.ProductTypes.ECM_142R, lstECM_142RAllowedMotors.ToArray)
            Dim lstECM_CR142_LorrovexAllowedMotors As New List(Of UserMemory.ProductTypes)
            lstECM_CR142_LorrovexAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ECM_142R, UserMemory.ProductTypes.ECM_CR142_ICE})
            .Add(UserMemory.ProductTypes.ECM_CR142_Lorrovex, lstECM_CR142_LorrovexAllowedMotors.ToArray)
            Dim lstECM_CR142_ICEAllowedMotors As New List(Of UserMemory.ProductTypes)
            lstECM_CR142_ICEAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ECM_142R, UserMemory.ProductTypes.ECM_CR142_Lorrovex})
            .Add(UserMemory.ProductTypes.ECM_CR142_ICE, lstECM_CR142_ICEAllowedMotors.ToArray)

            Dim lstECM_59AllowedMotors As New List(Of UserMemory.ProductTypes)
            ' The three 59 types mirror the 142 family: each lists the other two, and no type from
            ' one family appears in the other family's lists.
            lstECM_59AllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ECM_CR59_Lorrovex, UserMemory.ProductTypes.ECM_CR59_ICE})
            .Add(UserMemory.ProductTypes.ECM_59, lstECM_59AllowedMotors.ToArray)
            Dim lstECM_CR59_LorrovexAllowedMotors As New List(Of UserMemory.ProductTypes)
            lstECM_CR59_LorrovexAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ECM_59, UserMemory.ProductTypes.ECM_CR59_ICE})
            .Add(UserMemory.ProductTypes.ECM_CR59_Lorrovex, lstECM_CR59_LorrovexAllowedMotors.ToArray)
            Dim lstECM_CR59_ICEAllowedMotors As New List(Of UserMemory.ProductTypes)
            lstECM_CR59_ICEAllowedMotors.AddRange(New UserMemory.ProductTypes() {UserMemory.ProductTypes.ECM_59, UserMemory.ProductTypes.ECM_CR59_Lorrovex})
            .Add(UserMemory.ProductTypes.ECM_CR59_ICE, lstECM_CR59_ICEAllowedMotors.ToArray)
        End With
    End Sub
#End Region

#Region "Enumerations"
    ''' <summary>
    ''' GetPublicationStatus maps stored text to these values case-insensitively; any text it does
    ''' not know becomes Undefined (0).
    ''' </summary>
    Public Enum PubState
        Undefined = 0
        Deleted = 1
        Published = 2
        Current = 3
        Archived = 4
    End Enum
#End Region

#Region "Model Properties"

    'required by the model
    Public MustOverride ReadOnly Property MotorProductType As UserMemory.ProductTypes
    ''' <summary>
    ''' Written as a header field and passed to EE.ChecksumBlockStartAddress so each checksum block
    ''' address comes from this model's map layout.
    ''' </summary>
    Public MustOverride ReadOnly Property MemoryMapType As Integer


    ''' <summary>
    ''' Culture objects shared by the parsing helpers and WriteOverridesToEE; the ones built from
    ''' names pass useUserOverride False, so local user settings on the machine cannot change
    ''' separators or date patterns.
    ''' </summary>
    Public Shared cultureInvariant As System.Globalization.CultureInfo = CultureInfo.InvariantCulture
    Public Shared numberFormatEnUS As NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
    Public Shared dateTimeFormatEnUS As DateTimeFormatInfo = New System.Globalization.CultureInfo("en-US", False).DateTimeFormat
    Public Shared dateTimeFormatFrFR As DateTimeFormatInfo = New System.Globalization.CultureInfo("fr-FR", False).DateTimeFormat
    Public Shared dateTimeFormatFrCA As DateTimeFormatInfo = New System.Globalization.CultureInfo("fr-CA", False).DateTimeFormat

    ''' <summary>
    ''' Overridable so a subclass can supply its own value; the distributor methods assign it
    ''' through Me, so an override's setter also runs there.
    ''' </summary>
    Public Overridable Property ByteStreamVersion As Integer
        Get
            Return m_ByteStreamVersion
        End Get
        Set(value As Integer)
            m_ByteStreamVersion = value
        End Set
    End Property

    'for new red ecm we need to be able to identify which bb type we are dealing with to make a load decision for a byte array by sourc.
    Public Overridable ReadOnly Property BlakBoxType() As Integer
        Get
            ' Default black-box type written as the header's last field; subclasses with a
            ' different layout override it.
            Return 255
        End Get
    End Property

    Public Property PublicationStatus As PubState
        Get
            Return m_publication_status
        End Get
        Set(value As PubState)
            m_publication_status = value
        End Set
    End Property

    Public Property LastEdited As String
        Get
            Return m_lastedited
        End Get
        Set(value As String)
            m_lastedited = value
        End Set
    End Property

    Public Property Editor As String
        Get
            Return m_editor
        End Get
        Set(value As String)
            m_editor = value
        End Set
    End Property

    Public Property MdlName As String
        Get
            Return m_name
        End Get
        Set(value As String)
            m_name = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the dictionary changes what every field-backed property reads and writes, since
    ''' they all go through m_fields.
    ''' </summary>
    Public Property ProgramFields As Dictionary(Of String, String)
        Get
            Return m_fields
        End Get
        Set(value As Dictionary(Of String, String))
            m_fields = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a Dictionary enumerator over the current m_fields; adding keys through a setter
    ''' while it is in use makes its next MoveNext throw InvalidOperationException.
    ''' </summary>
    Public ReadOnly Property FieldEnumerator As Dictionary(Of String, String).Enumerator
        Get
            Return m_fields.GetEnumerator
        End Get
    End Property

    Public Property Notes As String
        Get
            Return m_Notes
        End Get
        Set(value As String)
            m_Notes = value
        End Set
    End Property

    Public Property OEMPartNumber As String
        Get
            Return m_OEMPrtNbr
        End Get
        Set(value As String)
            m_OEMPrtNbr = value
        End Set
    End Property

    Public Property RPartNumber As String
        Get
            Return m_RPNbr
        End Get
        Set(value As String)
            m_RPNbr = value
        End Set
    End Property

    Public Property Customer As String
        Get
            Return m_customer
        End Get
        Set(value As String)
            m_customer = value
        End Set
    End Property

    Public Property ID As Short
        Get
            Return m_id
        End Get
        Set(value As Short)
            m_id = value
        End Set
    End Property

    Public Overridable Property Checksum As String
        Get
            Return m_checksum
        End Get
        Set(value As String)
            m_checksum = value
        End Set
    End Property
#End Region

#Region "Program Properties"

    Public Overloads Property OpMode As String
        Get
            ' Stored in m_fields rather than a field of its own, so reading it before
            ' "operatingmode" has been set throws KeyNotFoundException.
            Return m_fields.Item("operatingmode")
        End Get
        Set(value As String)
            m_fields.Item("operatingmode") = value
        End Set
    End Property

    'depriciated must use override
    Public Overridable Property ContMode As String
        Get
            Return m_ContMode
        End Get
        Set(value As String)
            m_ContMode = value
        End Set
    End Property

    'Horse power is not a user selected value and must be defined for the group
    Public Property HorsePower As String
        Get
            Return m_HorsePower
        End Get
        Set(value As String)
            m_HorsePower = value
        End Set
    End Property

    Public Property t0OffDelay As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

    'moved into operating mode in 7.2.8+
    Public Overridable Property t1RotDir As String
        Get
            Return m_fields.Item("t1rotdir")
        End Get
        Set(value As String)
            m_fields.Item("t1rotdir") = value
        End Set
    End Property

    Public Overridable Property VSpdMinDemand As String
        Get
            Return m_fields.Item("vspdmindemand")
        End Get
        Set(value As String)
            m_fields.Item("vspdmindemand") = value
        End Set
    End Property

    Public Overridable Property VSpdMaxDemand As String
        Get
            Return m_fields.Item("vspdmaxdemand")
        End Get
        Set(value As String)
            m_fields.Item("vspdmaxdemand") = value
        End Set
    End Property

    'moved into operating mode in 7.2.8+
    Public Overridable Property VSpdRotDir As String
        Get
            Return m_fields.Item("vspdrotdir")
        End Get
        Set(value As String)
            m_fields.Item("vspdrotdir") = value
        End Set
    End Property

#End Region

#Region "Override Collection"
    Public Property mOverrides As Overides
        Get
            Return m_Overrides
        End Get
        Set(value As Overides)
            m_Overrides = value
        End Set
    End Property
#End Region

#Region "Output Property"
    Public Property EE As UserMemory
        Get
            Return m_EE
        End Get
        Set(value As UserMemory)
            m_EE = value
        End Set
    End Property
#End Region

#Region "Read/Write To EEPROM"
    Public MustOverride Sub WriteToEE()
    Public MustOverride Sub ReadFromEE()
#End Region

#Region "XML Retrieval"
    Public MustOverride Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional MotorProgramName As String = "", Optional IndentSpaces As Short = 0) As String
    Public MustOverride Sub LoadProgramNode(ByVal element As XmlElement, ByVal schemaVersion As Integer)

    ''' <summary>
    ''' The motorProgram element as an XElement: GetXML's text parsed. SYMAX_I56 builds it directly.
    ''' </summary>
    Public Overridable Function GetMotorProgramXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As XElement
        ' GetXML must return one well-formed element, or XElement.Parse throws XmlException.
        Return XElement.Parse(GetXML(ID, SchemaVer, MotorProgramName, IndentSpaces))
    End Function
#End Region

#Region "Distributor File Functions"

    Public Overloads Function DistributorFile(ByRef OEM As String, ByRef Label As String, _
                                              Optional ByVal ChkCID As Boolean = False, Optional ByVal arrAdditionalHeaderData As String()() = Nothing) As String
        Dim sErrMsg As String = String.Empty

        ' Set before HeaderLine runs, because the header reads ByteStreamVersion when it is built.
        Me.ByteStreamVersion = 0

        ' Result shape is header "*" memory line "*" production-copy line, for example
        ' "N|1:1::::::;230|...|0|255*01:A3:FF:05|...*01:00:...|...", where the last header fields
        ' are the version 0 and the black-box type.
        Dim s As String = HeaderLine(ChkCID, arrAdditionalHeaderData) & "*" & MainMemoryDataLine() & "*" & BlaKBoxDataLine("|"c, ":"c)
        ' The label comes from EE's distributor label object, so EE must be set before calling.
        Label = Me.EE.LabelDistributor.EncodedReportDefinition
        Return s

    End Function
    Public Overloads Function DistributorFile_V1(ByRef OEM As String, ByRef Label As String, _
                                                 Optional ByVal ChkCID As Boolean = False, Optional ByVal arrAdditionalHeaderData As String()() = Nothing, Optional ByVal arrAdditionalMemoryMapData As Dictionary(Of String, String) = Nothing, Optional ByVal arrAdditionalBlakBoxData As String()() = Nothing) As String


        Dim sErrMsg As String = String.Empty

        Me.ByteStreamVersion = 1

        ' Version 1 keeps the original header but uses the list-based memory and production-copy
        ' builders, so the extra data from other models can be appended after each matching entry.
        Dim s As String = HeaderLine(ChkCID, arrAdditionalHeaderData) & "*" & MainMemoryDataLine_V1(arrAdditionalMemoryMapData) & "*" & BlaKBoxDataLine_V1("|"c, ":"c, arrAdditionalBlakBoxData)
        Label = Me.EE.LabelDistributor.EncodedReportDefinition

        Return s

    End Function

    Public Overloads Function DistributorFile_V2(ByRef OEM As String, ByRef Label As String, _
                                                 Optional ByVal ChkCID As Boolean = False, Optional ByVal arrAdditionalHeaderData As String()() = Nothing, Optional ByVal arrAdditionalMemoryMapData As Dictionary(Of String, String) = Nothing, Optional ByVal arrAdditionalBlakBoxData As String()() = Nothing) As String
        Dim sErrMsg As String = String.Empty

        Me.ByteStreamVersion = 2


        ' Version 2 differs from version 1 only in its header, which adds checksum block start
        ' addresses and lets merged voltage bits follow this model's own.
        Dim s As String = HeaderLine_V2(ChkCID, arrAdditionalHeaderData) & "*" & MainMemoryDataLine_V1(arrAdditionalMemoryMapData) & "*" & BlaKBoxDataLine_V1("|"c, ":"c, arrAdditionalBlakBoxData)
        Label = Me.EE.LabelDistributor.EncodedReportDefinition

        Return s

    End Function


    Public Function DistributorFile2P3(ByVal FilePath As String, ByRef OEM As String, ByRef Label() As String, ByRef sErrMsg As String, Optional ByVal ChkCID As Boolean = False) As String

        Dim dist2p3 As New ECM_2P3_DISTRIBUTOR
        Dim sTmp As String = String.Empty
        ' Preserve keeps any existing entries while making sure indexes 0 to 3 exist for the four
        ' label parts filled below.
        ReDim Preserve Label(3)
        ' Each failure returns the empty sTmp; the missing-file case writes its own message, while
        ' the other two leave whatever message the 2P3 object put into sErrMsg.
        If Not System.IO.File.Exists(FilePath) Then sErrMsg = "Error:  File does not exist" : Return sTmp
        If Not dist2p3.LoadFile23(FilePath, sErrMsg) Then Return sTmp


        If Not dist2p3.Cnfg2ByteStream23(sTmp, sErrMsg) Then Return sTmp

        ' The header comes from the 2P3 object rather than this model's HeaderLine, so none of
        ' this model's EE or lookups are read on this path.
        Dim s As String = dist2p3.HeaderLine(ChkCID) & "*" & sTmp
        OEM = dist2p3.DistributorOEMCode2p3
        ' DistLbl2Prt is indexed from 1, so its parts 1 to 4 fill Label(0) to Label(3).
        Label(0) = dist2p3.DistLbl2Prt(1)
        Label(1) = dist2p3.DistLbl2Prt(2)
        Label(2) = dist2p3.DistLbl2Prt(3)
        Label(3) = dist2p3.DistLbl2Prt(4)
        Return s

    End Function
#End Region

#Region "Header Line For Distributor File"

    ''' <summary>
    ''' ParseBoolean(Boolean) gives "Y" or "N"; HeaderLine always passes False, so the first header
    ''' field is "N".
    ''' </summary>
    Private Function ECM2P3Flag(ByVal Is2P3 As Boolean) As String
        Return ParseBoolean(Is2P3).ToUpper
    End Function

    Private Function CableTestResult() As String
        ' Returns an eight-position cable pattern plus table 230: the listed 59, 142, 3.0, 42fr
        ' and outdoor types give "1:1::::::;230", every other type gives "1:1:1:1::::;230".
        Dim sTable As String = "230"

        Select Case Me.MotorProductType
            Case UserMemory.ProductTypes.ECM_59, UserMemory.ProductTypes.ECM_3_0, UserMemory.ProductTypes.ECM_42fr, UserMemory.ProductTypes.ECM_142R, UserMemory.ProductTypes.OUTDOOR_142, UserMemory.ProductTypes.ECM_CR142_ICE, UserMemory.ProductTypes.ECM_CR142_Lorrovex, UserMemory.ProductTypes.ECM_CR59_Lorrovex, UserMemory.ProductTypes.ECM_CR59_ICE
                Return "1:1::::::;" & sTable
            ' This Case has no body, so the listed types leave the Select and take the same
            ' four-position default as any unlisted type.
            Case UserMemory.ProductTypes.X13, UserMemory.ProductTypes.ECM_1_0, UserMemory.ProductTypes.ECM_2_0, UserMemory.ProductTypes.ECM_2_3, UserMemory.ProductTypes.ECM_WD

        End Select
        Return "1:1:1:1::::;" & sTable
    End Function


    Private Function FirmwareRev() As String

        Return String.Empty

    End Function

    Private Function MPT() As String

        Dim strTmp As String = String.Empty
        Dim sTable As String = "240"
        ' The product type value and table 240 joined by ";", for example "5;240" for a type whose
        ' value is 5.
        Return MotorProductType & ";" & sTable
    End Function


    Private Function CtrlRev() As String

        Dim sRow As String = String.Empty
        Dim strData As String = String.Empty

        Dim strTable As String = "250" '"GroupLookup.xml"

        ' Gathers "ControlRev;250" for every group whose name starts with the two-character
        ' GroupPrefix of this model's product type, joined by commas and skipping a row whose text
        ' is already in the list. Group names shorter than two characters make Substring throw.
        For Each kvp As KeyValuePair(Of String, ECM_Group) In m_allGroups
            If kvp.Value.Name.Substring(0, 2) = Me.m_allMPTs(Me.MotorProductType).GroupPrefix Then
                sRow = kvp.Value.ControlRev & ";" & strTable
                If strData <> String.Empty Then
                    If Not strData.Contains(sRow) Then
                        strData = String.Concat(strData, ",", sRow)
                    End If
                Else
                    strData = sRow
                End If
            End If
        Next
        Return strData

    End Function

    Private Function CtrlType() As String
        Dim strControlValue As String = String.Empty
        Dim strTable As String = "260" '"GroupLookup.xml"

        ' Looks for the UserMemory.HP member whose name equals HorsePower exactly (case-sensitive)
        ' and returns its numeric value with table 260; if none matches, the field is empty.
        For Each hp As Integer In [Enum].GetValues(GetType(UserMemory.HP))
            If Me.HorsePower = [Enum].GetName(GetType(UserMemory.HP), hp) Then
                strControlValue = hp.ToString & ";" & strTable
                Exit For
            End If
        Next
        Return strControlValue

    End Function

    Private Function VoltageBits() As String
        Dim strBits As String = String.Empty
        Dim sTable As String = "30"
        Dim mask As String = "_nvMflg0"
        Dim ba(0) As Byte

        ' Reads one byte and writes its top three bits, most significant first, then empty
        ' positions down to bit 0. For 0xA0 (binary 10100000) bits 7, 6 and 5 give
        ' "1:0:1:::::;30": seven colons for eight positions, then the table number.
        ba(0) = Me.EE.ByteValueAt(mask)
        Dim maskBits As New System.Collections.BitArray(ba)
        Dim cnt As Integer = 1
        For i = maskBits.Count - 1 To 0 Step -1
            If cnt <= 3 Then
                strBits &= Convert.ToInt16(maskBits(i)).ToString
                cnt += 1
            End If
            If i > 0 Then strBits &= ":"
        Next
        strBits &= ";" & sTable
        Return strBits
    End Function

    Private Function MechanicalType() As String
        Dim sRow As String = String.Empty
        Dim strData As String = String.Empty
        Dim strTable As String = "270" '"GroupLookup.xml"

        ' Collects "MechByte;270" from every group whose full name equals this product type's
        ' name. A matching group with an empty MechByte still adds an empty item, so the joined
        ' text can hold empty entries between commas.
        For Each kvp As KeyValuePair(Of String, ECM_Group) In m_allGroups
            If kvp.Value.Name = Me.m_allMPTs(Me.MotorProductType).Name Then
                If kvp.Value.MechByte <> "" Then
                    sRow = kvp.Value.MechByte & ";" & strTable
                Else
                    sRow = ""
                End If
                If strData <> String.Empty Then
                    strData = String.Concat(strData, ",", sRow)
                Else
                    strData = sRow
                End If
            End If
        Next
        Return strData
    End Function

    Private Function ToolRevLimit() As String

        Dim strTmp As String = String.Empty
        Dim strTable As String = "180" '"GroupLookup.xml"
        ' Constant value 10 with table 180; no EE or lookup data is read.
        Return "10" & ";" & strTable
    End Function

    Private Function FeatureSet1() As String

        Dim strTmp As String = String.Empty
        Dim strTable As String = "280" '"GroupLookup.xml"
        ' Constant eight-position pattern with only the seventh position set to 0, plus table 280.
        Return "::::::" & "0" & ":" & ";" & strTable
    End Function

    Private Function FeatureSet2() As String

        Dim strTmp As String = String.Empty
        Dim strTable As String = "290" '"GroupLookup.xml"

        Dim mask As String = "_nvFeatureSet2"
        Dim ba(0) As Byte

        ba(0) = Me.EE.ByteValueAt(mask)

        ' Returns eight empty positions followed by table 290.
        Return ":::::::" & ";" & strTable
    End Function

    Private Function CustLetters(ByVal IncludeCustLtrs As Boolean) As String
        Dim strData As String = String.Empty
        Dim sRow As String = String.Empty
        Dim strTable As String = "300" '"GroupLookup.xml"

        If IncludeCustLtrs Then
            ' Each non-NUL customer letter becomes "letter;300", joined with commas; NUL entries
            ' are skipped, and when IncludeCustLtrs is False the field is empty even if letters
            ' exist.
            For Each letter In EE.CustomerLetters
                If Not letter.CompareTo(ControlChars.NullChar) = 0 Then
                    sRow = letter.ToString & ";" & strTable
                    If strData <> String.Empty Then
                        strData = String.Concat(strData, ",", sRow)
                    Else
                        strData = sRow
                    End If
                End If
            Next
        End If

        Return strData
    End Function

    Private Function vEEBaseAddress() As String
        Dim strTable As String = "5"
        ' Two hex bytes of the user memory start offset, each padded to two digits, for example
        ' high 5 and low 0 give "05:00".
        Return Hex(EE.UserMemoryStartingOffsetHigh).PadLeft(2, "0"c) & ":" & Hex(EE.UserMemoryStartingOffsetLow).PadLeft(2, "0"c)
    End Function

    Private Function vEELength() As String
        Dim sTable As String = "50"
        ' Byte count to read or write, written in decimal, unlike the hex addresses around it.
        Return EE.UserMemoryBytesToReadWrite.ToString
    End Function

    Private Function MPTAddress() As String
        Dim strTmp As String = String.Empty
        Dim mask As String = "_nvMPT"
        Dim high, low As String
        ' OffsetOfParameterHex may return "HH:LL", a run of hex digits, or a short value. "1A:3"
        ' splits at the colon into "1A:03"; "1A3" has more than two characters, so its last two
        ' become the low byte and it gives "01:A3"; "7" gives "00:07". Every address method below
        ' uses the same split.
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)
        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        ' The address is only emitted when the memory map has a row for the parameter; otherwise
        ' this header field is left empty.
        Dim row As DataRow = EE.EEMap.GetRowForParameter(mask)
        If Not row Is Nothing Then
            strTmp = high & ":" & low
        Else
            strTmp = String.Empty
        End If

        Return strTmp
    End Function

    Private Function CtrlRevAddress() As String
        Dim strTmp As String = String.Empty
        Dim mask As String = "_nvContRev"
        Dim high, low As String
        high = String.Empty : low = String.Empty
        ' Unlike MPTAddress, no row check is made, so whatever OffsetOfParameterHex returns is
        ' split and padded.
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low
    End Function

    Private Function CtrlTypeAddress() As String

        Dim mask As String = "_nvContType"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low

    End Function

    Private Function VoltageAddress() As String

        Dim strTmp As String = String.Empty
        Dim mask As String = "_nvMflg0"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low

    End Function

    Private Function MechanicalTypeAddress() As String

        Dim mask As String = "_nvMechType"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        ' A "-1" offset means the parameter is not found in the map, and the field is left empty
        ' instead of being formatted as an address.
        If strResult = "-1" Then
            Return String.Empty

        End If
        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low
    End Function

    Private Function ToolRevLimitAddress() As String

        Dim mask As String = "_nvToolRevLim"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low
    End Function

    Private Function FeatureSet1Address() As String

        Dim mask As String = "_nvFeatureSet"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low

    End Function

    Private Function FeatureSet2Address() As String

        Dim mask As String = "_nvFeatureSet2"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low

    End Function

    Private Function CustLettersAddress() As String

        Dim mask As String = "_nvLtr1"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)

        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low

    End Function

    Private Function ChecksumBlockStartAddress() As String

        Dim strAddressList As String = String.Empty
        Dim strAddress As String = String.Empty
        Dim high, low As String
        ' Upper loop bound: with three checksums the loop runs for indexes 0 to 2; with none, the
        ' range 0 to -1 is empty and the field stays empty.
        Dim intNbrOfChecksums As Int16 = EE.NumberOfChecksums() - 1
        Dim strResult As String

        For iCount As Int16 = 0 To intNbrOfChecksums
            ' Format with "X" turns the numeric address into hex with no colon, so the split below
            ' takes its last two digits as the low byte, for example 0x1F0 gives "01:F0".
            strResult = Format(EE.ChecksumBlockStartAddress(Me.MemoryMapType, iCount), "X")


            If strResult.IndexOf(":") > -1 Then
                high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
                low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
            ElseIf strResult.Length > 2 Then
                high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
                low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
            Else
                high = "00"
                low = strResult.PadLeft(2, "0"c)
            End If
            strAddress = high & ":" & low

            If strAddressList <> String.Empty Then
                strAddressList = String.Concat(strAddressList, ",", strAddress)
            Else
                strAddressList = strAddress
            End If

        Next
        Return strAddressList
    End Function
    Private Function ChecksumsAddress() As String
        Dim strAddressList As String = String.Empty
        Dim strAddress As String = String.Empty
        Dim mask As String = String.Empty

        Dim high, low As String
        Dim intNbrOfChecksums As Int16 = EE.NumberOfChecksums() - 1
        Dim strResult As String = String.Empty

        For iCount As Int16 = 0 To intNbrOfChecksums
            mask = "_nvChecksum" & iCount.ToString
            ' Checksum parameters are named by index ("_nvChecksum0", "_nvChecksum1", ...);
            ' indexes whose parameter is not in this map are skipped, so the list can be shorter
            ' than NumberOfChecksums.
            If EE.ParameterExist(mask) Then
                strResult = EE.EEMap.OffsetOfParameterHex(mask)


                If strResult.IndexOf(":") > -1 Then
                    high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
                    low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
                ElseIf strResult.Length > 2 Then
                    high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
                    low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
                Else
                    high = "00"
                    low = strResult.PadLeft(2, "0"c)
                End If
                strAddress = high & ":" & low

                If strAddressList <> String.Empty Then
                    strAddressList = String.Concat(strAddressList, ",", strAddress)
                Else
                    strAddressList = strAddress
                End If
            End If
        Next
        Return strAddressList

    End Function

    Private Function SerialNumberAddress() As String

        Dim mask As String = "_nvSerNum"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)


        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low

    End Function

    Private Function ProgrammedByAddress() As String

        Dim mask As String = "_nvProgBy"
        Dim high, low As String
        Dim strResult As String = EE.EEMap.OffsetOfParameterHex(mask)


        If strResult.IndexOf(":") > -1 Then
            high = strResult.Substring(0, strResult.IndexOf(":")).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.IndexOf(":") + 1).PadLeft(2, "0"c)
        ElseIf strResult.Length > 2 Then
            high = strResult.Substring(0, strResult.Length - 2).PadLeft(2, "0"c)
            low = strResult.Substring(strResult.Length - 2).PadLeft(2, "0"c)
        Else
            high = "00"
            low = strResult.PadLeft(2, "0"c)
        End If

        Return high & ":" & low
    End Function

    ''' <summary>
    ''' Builds the version 0 and 1 header: 29 "|"-separated fields, running from the 2P3 flag, the
    ''' cable test, the empty firmware field and the "value;table" data fields, through the EE
    ''' addresses and memory map type, to the byte stream version and black-box type. When rows from
    ''' other models' AdditionalHeaderData are passed, their values are appended to the matching
    ''' fields.
    ''' </summary>
    Private Function HeaderLine(Optional ByVal IncludeCustLtrs As Boolean = False, Optional ByVal arrAdditionalHeaderData As String()() = Nothing) As String

        Dim strTmp As String = String.Empty
        Dim arrAddHdrData() As String = Nothing
        Try
            If Not arrAdditionalHeaderData Is Nothing Then
                ' Seventeen merge slots, one per index of AdditionalHeaderData's result; each row
                ' passed in must have at least 17 entries or the loop throws.
                Array.Resize(arrAddHdrData, 17)
                For Each arrRow As String() In arrAdditionalHeaderData

                    ' Merges column by column: each non-empty value is appended with a leading
                    ' comma, and empty values add nothing. Two rows with MPT "7;240" and "9;240"
                    ' make slot 0 ",7;240,9;240", so the field becomes "5;240,7;240,9;240" after
                    ' this model's own "5;240".
                    If arrRow(0) <> "" Then arrAddHdrData(0) = arrAddHdrData(0) & "," & arrRow(0) Else arrAddHdrData(0) = arrAddHdrData(0) & ""
                    If arrRow(1) <> "" Then arrAddHdrData(1) = arrAddHdrData(1) & "," & arrRow(1) Else arrAddHdrData(1) = arrAddHdrData(1) & ""
                    If arrRow(2) <> "" Then arrAddHdrData(2) = arrAddHdrData(2) & "," & arrRow(2) Else arrAddHdrData(2) = arrAddHdrData(2) & ""
                    If arrRow(3) <> "" Then arrAddHdrData(3) = arrAddHdrData(3) & "," & arrRow(3) Else arrAddHdrData(3) = arrAddHdrData(3) & ""
                    If arrRow(4) <> "" Then arrAddHdrData(4) = arrAddHdrData(4) & "," & arrRow(4) Else arrAddHdrData(4) = arrAddHdrData(4) & ""
                    If arrRow(5) <> "" Then arrAddHdrData(5) = arrAddHdrData(5) & "," & arrRow(5) Else arrAddHdrData(5) = arrAddHdrData(5) & ""
                    If arrRow(6) <> "" Then arrAddHdrData(6) = arrAddHdrData(6) & "," & arrRow(6) Else arrAddHdrData(6) = arrAddHdrData(6) & ""
                    If arrRow(7) <> "" Then arrAddHdrData(7) = arrAddHdrData(7) & "," & arrRow(7) Else arrAddHdrData(7) = arrAddHdrData(7) & ""
                    If arrRow(8) <> "" Then arrAddHdrData(8) = arrAddHdrData(8) & "," & arrRow(8) Else arrAddHdrData(8) = arrAddHdrData(8) & ""
                    If arrRow(9) <> "" Then arrAddHdrData(9) = arrAddHdrData(9) & "," & arrRow(9) Else arrAddHdrData(9) = arrAddHdrData(9) & ""
                    If arrRow(10) <> "" Then arrAddHdrData(10) = arrAddHdrData(10) & "," & arrRow(10) Else arrAddHdrData(10) = arrAddHdrData(10) & ""
                    ' Slots 11 and 12 (customer-letter and checksum addresses) use ";" instead, so
                    ' one model's comma-separated checksum address list stays apart from the next
                    ' model's.
                    If arrRow(11) <> "" Then arrAddHdrData(11) = arrAddHdrData(11) & ";" & arrRow(11) Else arrAddHdrData(11) = arrAddHdrData(11) & ""
                    If arrRow(12) <> "" Then arrAddHdrData(12) = arrAddHdrData(12) & ";" & arrRow(12) Else arrAddHdrData(12) = arrAddHdrData(12) & ""
                    If arrRow(13) <> "" Then arrAddHdrData(13) = arrAddHdrData(13) & "," & arrRow(13) Else arrAddHdrData(13) = arrAddHdrData(13) & ""
                    If arrRow(14) <> "" Then arrAddHdrData(14) = arrAddHdrData(14) & "," & arrRow(14) Else arrAddHdrData(14) = arrAddHdrData(14) & ""
                    If arrRow(15) <> "" Then arrAddHdrData(15) = arrAddHdrData(15) & "," & arrRow(15) Else arrAddHdrData(15) = arrAddHdrData(15) & ""
                    If arrRow(16) <> "" Then arrAddHdrData(16) = arrAddHdrData(16) & "," & arrRow(16) Else arrAddHdrData(16) = arrAddHdrData(16) & ""
                Next
            End If


            ' The order of these appends is the field order a reader of the file expects;
            ' inserting or moving a field shifts every field after it.
            strTmp = ECM2P3Flag(False) & "|"
            strTmp &= CableTestResult() & "|"
            strTmp &= FirmwareRev() & "|"
            ' Only MPT and the address fields take merged values; the other data fields always
            ' carry this model's values alone.
            If arrAddHdrData Is Nothing Then
                strTmp &= MPT() & "|"
            Else
                strTmp &= MPT() & arrAddHdrData(0) & "|"
            End If
            strTmp &= CtrlRev() & "|"
            strTmp &= CtrlType() & "|"
            strTmp &= VoltageBits() & "|"
            strTmp &= MechanicalType() & "|"
            strTmp &= ToolRevLimit() & "|"
            strTmp &= FeatureSet1() & "|"
            strTmp &= FeatureSet2() & "|"
            strTmp &= CustLetters(IncludeCustLtrs) & "|"

            If arrAddHdrData Is Nothing Then
                strTmp &= vEEBaseAddress() & "|"
                strTmp &= vEELength() & "|"
                strTmp &= MPTAddress() & "|"
                strTmp &= CtrlRevAddress() & "|"
                strTmp &= CtrlTypeAddress() & "|"
                strTmp &= VoltageAddress() & "|"
                strTmp &= MechanicalTypeAddress() & "|"
                strTmp &= ToolRevLimitAddress() & "|"
                strTmp &= FeatureSet1Address() & "|"
                strTmp &= FeatureSet2Address() & "|"
                strTmp &= CustLettersAddress() & "|"
                strTmp &= ChecksumsAddress() & "|"
                strTmp &= SerialNumberAddress() & "|"
                strTmp &= ProgrammedByAddress() & "|"
                strTmp &= Me.MemoryMapType & "|"
            Else
                strTmp &= vEEBaseAddress() & arrAddHdrData(1) & "|"
                strTmp &= vEELength() & arrAddHdrData(2) & "|"
                strTmp &= MPTAddress() & arrAddHdrData(3) & "|"
                strTmp &= CtrlRevAddress() & arrAddHdrData(4) & "|"
                strTmp &= CtrlTypeAddress() & arrAddHdrData(5) & "|"
                strTmp &= VoltageAddress() & arrAddHdrData(6) & "|"
                strTmp &= MechanicalTypeAddress() & arrAddHdrData(7) & "|"
                strTmp &= ToolRevLimitAddress() & arrAddHdrData(8) & "|"
                strTmp &= FeatureSet1Address() & arrAddHdrData(9) & "|"
                strTmp &= FeatureSet2Address() & arrAddHdrData(10) & "|"
                strTmp &= CustLettersAddress() & arrAddHdrData(11) & "|"
                strTmp &= ChecksumsAddress() & arrAddHdrData(12) & "|"
                strTmp &= SerialNumberAddress() & arrAddHdrData(13) & "|"
                strTmp &= ProgrammedByAddress() & arrAddHdrData(14) & "|"
                strTmp &= Me.MemoryMapType & arrAddHdrData(15) & "|"
            End If

            ' Emits the version the calling DistributorFile set; the black-box type that follows
            ' ends the header with no trailing "|".
            strTmp &= Me.ByteStreamVersion & "|"
            If arrAddHdrData Is Nothing Then
                strTmp &= Me.BlakBoxType
            Else
                strTmp &= Me.BlakBoxType & arrAddHdrData(16)
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return strTmp
    End Function

    ''' <summary>
    ''' Returns this model's values in exactly the slot order HeaderLine merges, so the array can be
    ''' passed as one row of another model's arrAdditionalHeaderData; slot 0 is MPT and slots 1 to
    ''' 16 follow the header's address fields.
    ''' </summary>
    Public Function AdditionalHeaderData() As String()
        Dim strTmp As String = String.Empty
        Dim arrAddHdrData() As String = Nothing

        Try
            Array.Resize(arrAddHdrData, 17)


            arrAddHdrData(0) = MPT()
            arrAddHdrData(1) = vEEBaseAddress()
            arrAddHdrData(2) = vEELength()
            arrAddHdrData(3) = MPTAddress()
            arrAddHdrData(4) = CtrlRevAddress()
            arrAddHdrData(5) = CtrlTypeAddress()
            arrAddHdrData(6) = VoltageAddress()
            arrAddHdrData(7) = MechanicalTypeAddress()
            arrAddHdrData(8) = ToolRevLimitAddress()
            arrAddHdrData(9) = FeatureSet1Address()
            arrAddHdrData(10) = FeatureSet2Address()
            arrAddHdrData(11) = CustLettersAddress()
            arrAddHdrData(12) = ChecksumsAddress()
            arrAddHdrData(13) = SerialNumberAddress()
            arrAddHdrData(14) = ProgrammedByAddress()
            ' MemoryMapType and BlakBoxType are Integers stored into a String array, so VB
            ' converts them to their decimal text.
            arrAddHdrData(15) = Me.MemoryMapType
            arrAddHdrData(16) = Me.BlakBoxType

        Catch ex As Exception
            Throw ex
        End Try
        Return arrAddHdrData
    End Function

    ''' <summary>
    ''' Version 2 header: like HeaderLine, but voltage bits accept merged values and the checksum
    ''' block start addresses sit before the checksum addresses, giving 30 fields.
    ''' </summary>
    Private Function HeaderLine_V2(Optional ByVal IncludeCustLtrs As Boolean = False, Optional ByVal arrAdditionalHeaderData As String()() = Nothing) As String

        Dim strTmp As String = String.Empty
        Dim arrAddHdrData() As String = Nothing

        Try
            If Not arrAdditionalHeaderData Is Nothing Then
                ' Nineteen slots, matching AdditionalHeaderData_V2; slot 1 holds voltage bits, so
                ' every address slot sits one index later than in version 1.
                Array.Resize(arrAddHdrData, 19)
                For Each arrRow As String() In arrAdditionalHeaderData

                    If arrRow(0) <> "" Then arrAddHdrData(0) = arrAddHdrData(0) & "," & arrRow(0) Else arrAddHdrData(0) = arrAddHdrData(0) & ""
                    If arrRow(1) <> "" Then arrAddHdrData(1) = arrAddHdrData(1) & "," & arrRow(1) Else arrAddHdrData(1) = arrAddHdrData(1) & ""
                    If arrRow(2) <> "" Then arrAddHdrData(2) = arrAddHdrData(2) & "," & arrRow(2) Else arrAddHdrData(2) = arrAddHdrData(2) & ""
                    If arrRow(3) <> "" Then arrAddHdrData(3) = arrAddHdrData(3) & "," & arrRow(3) Else arrAddHdrData(3) = arrAddHdrData(3) & ""
                    If arrRow(4) <> "" Then arrAddHdrData(4) = arrAddHdrData(4) & "," & arrRow(4) Else arrAddHdrData(4) = arrAddHdrData(4) & ""
                    If arrRow(5) <> "" Then arrAddHdrData(5) = arrAddHdrData(5) & "," & arrRow(5) Else arrAddHdrData(5) = arrAddHdrData(5) & ""
                    If arrRow(6) <> "" Then arrAddHdrData(6) = arrAddHdrData(6) & "," & arrRow(6) Else arrAddHdrData(6) = arrAddHdrData(6) & ""
                    If arrRow(7) <> "" Then arrAddHdrData(7) = arrAddHdrData(7) & "," & arrRow(7) Else arrAddHdrData(7) = arrAddHdrData(7) & ""
                    If arrRow(8) <> "" Then arrAddHdrData(8) = arrAddHdrData(8) & "," & arrRow(8) Else arrAddHdrData(8) = arrAddHdrData(8) & ""
                    If arrRow(9) <> "" Then arrAddHdrData(9) = arrAddHdrData(9) & "," & arrRow(9) Else arrAddHdrData(9) = arrAddHdrData(9) & ""
                    If arrRow(10) <> "" Then arrAddHdrData(10) = arrAddHdrData(10) & "," & arrRow(10) Else arrAddHdrData(10) = arrAddHdrData(10) & ""
                    If arrRow(11) <> "" Then arrAddHdrData(11) = arrAddHdrData(11) & "," & arrRow(11) Else arrAddHdrData(11) = arrAddHdrData(11) & ""
                    ' Slots 12 to 14 (customer-letter, checksum block start and checksum
                    ' addresses) join models with ";", since the two checksum fields are
                    ' themselves comma-separated lists.
                    If arrRow(12) <> "" Then arrAddHdrData(12) = arrAddHdrData(12) & ";" & arrRow(12) Else arrAddHdrData(12) = arrAddHdrData(12) & ""
                    If arrRow(13) <> "" Then arrAddHdrData(13) = arrAddHdrData(13) & ";" & arrRow(13) Else arrAddHdrData(13) = arrAddHdrData(13) & ""
                    If arrRow(14) <> "" Then arrAddHdrData(14) = arrAddHdrData(14) & ";" & arrRow(14) Else arrAddHdrData(14) = arrAddHdrData(14) & ""
                    If arrRow(15) <> "" Then arrAddHdrData(15) = arrAddHdrData(15) & "," & arrRow(15) Else arrAddHdrData(15) = arrAddHdrData(15) & ""
                    If arrRow(16) <> "" Then arrAddHdrData(16) = arrAddHdrData(16) & "," & arrRow(16) Else arrAddHdrData(16) = arrAddHdrData(16) & ""
                    If arrRow(17) <> "" Then arrAddHdrData(17) = arrAddHdrData(17) & "," & arrRow(17) Else arrAddHdrData(17) = arrAddHdrData(17) & ""
                    If arrRow(18) <> "" Then arrAddHdrData(18) = arrAddHdrData(18) & "," & arrRow(18) Else arrAddHdrData(18) = arrAddHdrData(18) & ""
                Next
            End If


            strTmp = ECM2P3Flag(False) & "|"
            strTmp &= CableTestResult() & "|"
            strTmp &= FirmwareRev() & "|"
            If arrAddHdrData Is Nothing Then
                strTmp &= MPT() & "|"
            Else
                strTmp &= MPT() & arrAddHdrData(0) & "|"
            End If
            strTmp &= CtrlRev() & "|"
            strTmp &= CtrlType() & "|"
            If arrAddHdrData Is Nothing Then
                strTmp &= VoltageBits() & "|"
            Else
                strTmp &= VoltageBits() & arrAddHdrData(1) & "|"
            End If
            strTmp &= MechanicalType() & "|"
            strTmp &= ToolRevLimit() & "|"
            strTmp &= FeatureSet1() & "|"
            strTmp &= FeatureSet2() & "|"
            strTmp &= CustLetters(IncludeCustLtrs) & "|"

            If arrAddHdrData Is Nothing Then
                strTmp &= vEEBaseAddress() & "|"
                strTmp &= vEELength() & "|"
                strTmp &= MPTAddress() & "|"
                strTmp &= CtrlRevAddress() & "|"
                strTmp &= CtrlTypeAddress() & "|"
                strTmp &= VoltageAddress() & "|"
                strTmp &= MechanicalTypeAddress() & "|"
                strTmp &= ToolRevLimitAddress() & "|"
                strTmp &= FeatureSet1Address() & "|"
                strTmp &= FeatureSet2Address() & "|"
                strTmp &= CustLettersAddress() & "|"
                ' Only the version 2 header carries the checksum block start addresses, computed
                ' from MemoryMapType.
                strTmp &= ChecksumBlockStartAddress() & "|"
                strTmp &= ChecksumsAddress() & "|"
                strTmp &= SerialNumberAddress() & "|"
                strTmp &= ProgrammedByAddress() & "|"
                strTmp &= Me.MemoryMapType & "|"
            Else
                strTmp &= vEEBaseAddress() & arrAddHdrData(2) & "|"
                strTmp &= vEELength() & arrAddHdrData(3) & "|"
                strTmp &= MPTAddress() & arrAddHdrData(4) & "|"
                strTmp &= CtrlRevAddress() & arrAddHdrData(5) & "|"
                strTmp &= CtrlTypeAddress() & arrAddHdrData(6) & "|"
                strTmp &= VoltageAddress() & arrAddHdrData(7) & "|"
                strTmp &= MechanicalTypeAddress() & arrAddHdrData(8) & "|"
                strTmp &= ToolRevLimitAddress() & arrAddHdrData(9) & "|"
                strTmp &= FeatureSet1Address() & arrAddHdrData(10) & "|"
                strTmp &= FeatureSet2Address() & arrAddHdrData(11) & "|"
                strTmp &= CustLettersAddress() & arrAddHdrData(12) & "|"
                strTmp &= ChecksumBlockStartAddress() & arrAddHdrData(13) & "|"
                strTmp &= ChecksumsAddress() & arrAddHdrData(14) & "|"
                strTmp &= SerialNumberAddress() & arrAddHdrData(15) & "|"
                strTmp &= ProgrammedByAddress() & arrAddHdrData(16) & "|"
                strTmp &= Me.MemoryMapType & arrAddHdrData(17) & "|"
            End If

            strTmp &= Me.ByteStreamVersion & "|"
            If arrAddHdrData Is Nothing Then
                strTmp &= Me.BlakBoxType
            Else
                strTmp &= Me.BlakBoxType & arrAddHdrData(18)
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return strTmp

    End Function
    ''' <summary>
    ''' Version 2 counterpart of AdditionalHeaderData, with the same 19-slot order HeaderLine_V2
    ''' merges; a version 1 row passed to HeaderLine_V2 would put each value into the wrong field.
    ''' </summary>
    Public Function AdditionalHeaderData_V2() As String()
        Dim strTmp As String = String.Empty
        Dim arrAddHdrData() As String = Nothing
        Try
            Array.Resize(arrAddHdrData, 19)


            arrAddHdrData(0) = MPT()
            arrAddHdrData(1) = VoltageBits()
            arrAddHdrData(2) = vEEBaseAddress()
            arrAddHdrData(3) = vEELength()
            arrAddHdrData(4) = MPTAddress()
            arrAddHdrData(5) = CtrlRevAddress()
            arrAddHdrData(6) = CtrlTypeAddress()
            arrAddHdrData(7) = VoltageAddress()
            arrAddHdrData(8) = MechanicalTypeAddress()
            arrAddHdrData(9) = ToolRevLimitAddress()
            arrAddHdrData(10) = FeatureSet1Address()
            arrAddHdrData(11) = FeatureSet2Address()
            arrAddHdrData(12) = CustLettersAddress()
            arrAddHdrData(13) = ChecksumBlockStartAddress()
            arrAddHdrData(14) = ChecksumsAddress()
            arrAddHdrData(15) = SerialNumberAddress()
            arrAddHdrData(16) = ProgrammedByAddress()
            arrAddHdrData(17) = Me.MemoryMapType
            arrAddHdrData(18) = Me.BlakBoxType

        Catch ex As Exception
            Throw ex
        End Try
        Return arrAddHdrData
    End Function
    ''' <summary>
    ''' Builds the version 0 memory line: one "HH:LL:FF:VV" entry per byte, joined by "|". Pass 1
    ''' writes every customer-visible parameter and pass 2 every overridden one, so a parameter that
    ''' is both appears twice.
    ''' </summary>
    Private Function MainMemoryDataLine() As String
        Dim dataTmp As String = String.Empty
        Dim row As String = String.Empty
        ' "FF" mask written in every entry, meaning the whole byte is written.
        Dim ByteMask As String = Hex(255)

        'pass 1
        For t As Integer = 0 To EE.EEMap.EETable.Rows.Count - 1
            Dim oRow As DataRow = EE.EEMap.EETable.Rows(t)
            ' Pass 1 keeps only rows whose GUI_Customer column is exactly "Y".
            If oRow("GUI_Customer").ToString = "Y" Then
                Dim pName As String = String.Empty
                Dim newHigh, newLow, strOffset As String : newHigh = String.Empty : newLow = String.Empty
                Dim intOffset As Short = -1

                pName = oRow("Parameter").ToString
                strOffset = EE.EEMap.OffsetOfParameterHex(pName)
                ' The numeric offset is needed for multi-byte parameters, whose later bytes are
                ' read by address rather than by name.
                intOffset = EE.EEMap.OffsetOfParameter(pName)

                If strOffset.IndexOf(":") > -1 Then
                    newHigh = strOffset.Substring(0, strOffset.IndexOf(":")).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.IndexOf(":") + 1).PadLeft(2, "0"c)
                ElseIf strOffset.Length > 2 Then
                    newHigh = strOffset.Substring(0, strOffset.Length - 2).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.Length - 2).PadLeft(2, "0"c)
                Else
                    newHigh = "00"
                    newLow = strOffset.PadLeft(2, "0"c)
                End If
                ' Hands over the split address by reference; for word and long parameters
                ' UpdateNewValue advances it past the first byte.
                UpdateNewValue(row, pName, intOffset, newHigh, newLow, ByteMask)

                If dataTmp <> String.Empty Then
                    dataTmp = String.Concat(dataTmp, "|", row)
                Else
                    dataTmp = row
                End If
            End If

        Next t

        ' Clears the row text left from pass 1 before pass 2 fills it again.
        row = String.Empty

        'pass 2
        For t As Integer = 0 To EE.EEMap.EETable.Rows.Count - 1
            Dim oRow As DataRow = EE.EEMap.EETable.Rows(t)
            ' Pass 2 adds the overridden parameters after all customer ones, whatever their
            ' position in the table.
            If Convert.ToBoolean(oRow("override")) = True Then  'we know that the parameter exists in the table when the override column = 1 / true
                Dim pName As String = String.Empty
                Dim newHigh, newLow, strOffset As String : newHigh = String.Empty : newLow = String.Empty
                Dim intOffset As Short = -1

                pName = oRow("Parameter").ToString
                strOffset = EE.EEMap.OffsetOfParameterHex(pName)
                intOffset = EE.EEMap.OffsetOfParameter(pName)

                If strOffset.IndexOf(":") > -1 Then
                    newHigh = strOffset.Substring(0, strOffset.IndexOf(":")).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.IndexOf(":") + 1).PadLeft(2, "0"c)
                ElseIf strOffset.Length > 2 Then
                    newHigh = strOffset.Substring(0, strOffset.Length - 2).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.Length - 2).PadLeft(2, "0"c)
                Else
                    newHigh = "00"
                    newLow = strOffset.PadLeft(2, "0"c)
                End If
                UpdateNewValue(row, pName, intOffset, newHigh, newLow, ByteMask)

                If dataTmp <> String.Empty Then
                    dataTmp = String.Concat(dataTmp, "|", row)
                Else
                    dataTmp = row
                End If
            End If

        Next t
        Return dataTmp
    End Function

    ''' <summary>
    ''' Version 1 memory line: the same two passes, but each byte entry can be followed by text from
    ''' other models, looked up by the entry's address.
    ''' </summary>
    Private Function MainMemoryDataLine_V1(Optional ByVal dicAdditionalMemoryMapData As Dictionary(Of String, String) = Nothing) As String
        Dim dataTmp As String = String.Empty
        Dim row As String = String.Empty
        Dim arrRow() As String = Nothing
        Dim primRowCnt As Integer = EE.EEMap.EETable.Rows.Count
        Dim ByteMask As String = Hex(255)

        'pass 1
        For primRowIndex As Integer = 0 To primRowCnt - 1
            Dim oRow As DataRow = EE.EEMap.EETable.Rows(primRowIndex)
            If oRow("GUI_Customer").ToString = "Y" Then
                Dim pName As String = String.Empty
                Dim newHigh, newLow, strOffset As String : newHigh = String.Empty : newLow = String.Empty
                Dim intOffset As Short = -1

                pName = oRow("Parameter").ToString
                strOffset = EE.EEMap.OffsetOfParameterHex(pName)
                intOffset = EE.EEMap.OffsetOfParameter(pName)

                If strOffset.IndexOf(":") > -1 Then
                    newHigh = strOffset.Substring(0, strOffset.IndexOf(":")).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.IndexOf(":") + 1).PadLeft(2, "0"c)
                ElseIf strOffset.Length > 2 Then
                    newHigh = strOffset.Substring(0, strOffset.Length - 2).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.Length - 2).PadLeft(2, "0"c)
                Else
                    newHigh = "00"
                    newLow = strOffset.PadLeft(2, "0"c)
                End If
                arrRow = Nothing
                UpdateNewValue_V1(arrRow, pName, intOffset, newHigh, newLow, ByteMask)
                For Each rData As String In arrRow
                    ' Key is the entry up to its second colon, that is its address: "01:A3:FF:05"
                    ' gives "01:A3".
                    Dim pFieldName As String = rData.Substring(0, rData.IndexOf(":", rData.IndexOf(":") + 1))
                    ' Appends the merged text only when another model produced an entry at the
                    ' same address; other models' addresses that this model lacks are dropped.
                    If Not dicAdditionalMemoryMapData Is Nothing AndAlso dicAdditionalMemoryMapData.ContainsKey(pFieldName) Then
                        rData = rData & dicAdditionalMemoryMapData.Item(pFieldName)
                    End If
                    If dataTmp <> String.Empty Then
                        dataTmp &= "|" & rData
                    Else
                        dataTmp = rData
                    End If

                Next
            End If

        Next primRowIndex

        row = String.Empty
        arrRow = Nothing

        'pass 2
        For primRowIndex As Integer = 0 To primRowCnt - 1
            Dim oRow As DataRow = EE.EEMap.EETable.Rows(primRowIndex)
            If Convert.ToBoolean(oRow("override")) = True Then  'we know that the parameter exists in the table when the override column = 1 / true
                Dim pName As String = String.Empty
                Dim newHigh, newLow, strOffset As String : newHigh = String.Empty : newLow = String.Empty
                Dim intOffset As Short = -1

                pName = oRow("Parameter").ToString
                strOffset = EE.EEMap.OffsetOfParameterHex(pName)
                intOffset = EE.EEMap.OffsetOfParameter(pName)

                If strOffset.IndexOf(":") > -1 Then
                    newHigh = strOffset.Substring(0, strOffset.IndexOf(":")).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.IndexOf(":") + 1).PadLeft(2, "0"c)
                ElseIf strOffset.Length > 2 Then
                    newHigh = strOffset.Substring(0, strOffset.Length - 2).PadLeft(2, "0"c)
                    newLow = strOffset.Substring(strOffset.Length - 2).PadLeft(2, "0"c)
                Else
                    newHigh = "00"
                    newLow = strOffset.PadLeft(2, "0"c)
                End If
                arrRow = Nothing
                UpdateNewValue_V1(arrRow, pName, intOffset, newHigh, newLow, ByteMask)
                For Each rData As String In arrRow
                    ' Override entries use keys prefixed with "o_", so a customer entry and an
                    ' override entry at the same address receive separate merged data.
                    Dim pFieldName As String = "o_" & rData.Substring(0, rData.IndexOf(":", rData.IndexOf(":") + 1))
                    If Not dicAdditionalMemoryMapData Is Nothing AndAlso dicAdditionalMemoryMapData.ContainsKey(pFieldName) Then
                        rData = rData & dicAdditionalMemoryMapData.Item(pFieldName)
                    End If
                    If dataTmp <> String.Empty Then
                        dataTmp &= "|" & rData
                    Else
                        dataTmp = rData
                    End If
                Next
            End If

        Next primRowIndex
        Return dataTmp
    End Function
    ''' <summary>
    ''' Returns this model's memory entries keyed by address ("HH:LL" for customer parameters,
    ''' "o_HH:LL" for overrides) for passing to another model's DistributorFile_V1 or V2. Passing an
    ''' earlier result in accumulates several models into one dictionary.
    ''' </summary>
    Public Function AdditionalMemoryMapData(Optional ByVal dicAdditionalData As Dictionary(Of String, String) = Nothing) As Dictionary(Of String, String)
        If dicAdditionalData Is Nothing Then dicAdditionalData = New Dictionary(Of String, String)

        Try
            Dim arrRow() As String = Nothing
            'keep in mind that each row data can have one to four items
            'a two item row contains eight characters/bytes such as @01,03 @01,47  these are fully packed bytes a group of 2 - 8 bytes
            'a four item row contains sixteen characters/bytes such as @01,03,@01,47,@01,48,@01,49  these are fully packed dword bytes a group of 4 bytes

            'pass 1
            Dim primRowCnt As Integer = EE.EEMap.EETable.Rows.Count
            Dim ByteMask As String = Hex(255)
            For primRowIndex As Integer = 0 To primRowCnt - 1
                Dim oRow As DataRow = EE.EEMap.EETable.Rows(primRowIndex)
                If oRow("GUI_Customer").ToString = "Y" Then
                    Dim pName As String = String.Empty
                    pName = oRow("Parameter").ToString

                    Dim newHigh, newLow, strOffset As String : newHigh = String.Empty : newLow = String.Empty
                    Dim intOffset As Short = -1

                    strOffset = EE.EEMap.OffsetOfParameterHex(pName)
                    intOffset = EE.EEMap.OffsetOfParameter(pName)

                    If strOffset.IndexOf(":") > -1 Then
                        newHigh = strOffset.Substring(0, strOffset.IndexOf(":")).PadLeft(2, "0"c)
                        newLow = strOffset.Substring(strOffset.IndexOf(":") + 1).PadLeft(2, "0"c)
                    ElseIf strOffset.Length > 2 Then
                        newHigh = strOffset.Substring(0, strOffset.Length - 2).PadLeft(2, "0"c)
                        newLow = strOffset.Substring(strOffset.Length - 2).PadLeft(2, "0"c)
                    Else
                        newHigh = "00"
                        newLow = strOffset.PadLeft(2, "0"c)
                    End If
                    arrRow = Nothing
                    UpdateNewValue_V1(arrRow, pName, intOffset, newHigh, newLow, ByteMask)
                    For Each rData As String In arrRow
                        Dim pFieldName As String = rData.Substring(0, rData.IndexOf(":", rData.IndexOf(":") + 1))
                        If dicAdditionalData.ContainsKey(pFieldName) Then
                            dicAdditionalData.Item(pFieldName) &= "," & rData
                        Else
                            ' Each stored value starts with a comma, so MainMemoryDataLine_V1 can
                            ' append it directly, for example "01:A3:FF:05" followed by
                            ' ",01:A3:FF:07".
                            dicAdditionalData.Add(pFieldName, "," & rData)
                        End If
                    Next
                End If
            Next primRowIndex

            'pass 2
            For primRowIndex As Integer = 0 To primRowCnt - 1
                Dim oRow As DataRow = EE.EEMap.EETable.Rows(primRowIndex)
                If Convert.ToBoolean(oRow("override")) = True Then  'we know that the parameter exists in the table when the override column = 1 / true
                    Dim pName As String = String.Empty
                    pName = oRow("Parameter").ToString

                    Dim newHigh, newLow, strOffset As String : newHigh = String.Empty : newLow = String.Empty
                    Dim intOffset As Short = -1

                    strOffset = EE.EEMap.OffsetOfParameterHex(pName)
                    intOffset = EE.EEMap.OffsetOfParameter(pName)

                    If strOffset.IndexOf(":") > -1 Then
                        newHigh = strOffset.Substring(0, strOffset.IndexOf(":")).PadLeft(2, "0"c)
                        newLow = strOffset.Substring(strOffset.IndexOf(":") + 1).PadLeft(2, "0"c)
                    ElseIf strOffset.Length > 2 Then
                        newHigh = strOffset.Substring(0, strOffset.Length - 2).PadLeft(2, "0"c)
                        newLow = strOffset.Substring(strOffset.Length - 2).PadLeft(2, "0"c)
                    Else
                        newHigh = "00"
                        newLow = strOffset.PadLeft(2, "0"c)
                    End If
                    arrRow = Nothing
                    UpdateNewValue_V1(arrRow, pName, intOffset, newHigh, newLow, ByteMask)
                    For Each rData As String In arrRow
                        ' Same "o_" keying as MainMemoryDataLine_V1's override pass, so each key
                        ' here matches the key that method looks up.
                        Dim pFieldName As String = "o_" & rData.Substring(0, rData.IndexOf(":", rData.IndexOf(":") + 1))
                        If dicAdditionalData.ContainsKey(pFieldName) Then
                            dicAdditionalData.Item(pFieldName) &= "," & rData
                        Else
                            dicAdditionalData.Add(pFieldName, "," & rData)
                        End If
                    Next
                End If
            Next primRowIndex
        Catch ex As Exception
            Throw ex
        End Try

        Return dicAdditionalData

    End Function

    'for the distributor file
    Private Function BlaKBoxDataLine(ByVal DelimiterMain As Char, ByVal DelimiterValue As Char) As String
        ' Two production-copy groups separated by DelimiterMain, each six two-digit hex values
        ' joined by DelimiterValue: main start high and low, secondary memory start high and low,
        ' byte count high and low. For example "01:00:02:00:00:40|01:40:02:40:00:40".
        Dim data As String = String.Empty

        data = Hex(EE.ProductionCopyAStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyAStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.SecondaryUserMemory.ProductionCopyAStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.SecondaryUserMemory.ProductionCopyAStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyABytesToReadWriteHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyABytesToReadWriteLow).PadLeft(2, "0"c)

        data &= DelimiterMain

        data &= Hex(EE.ProductionCopyBStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyBStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.SecondaryUserMemory.ProductionCopyBStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.SecondaryUserMemory.ProductionCopyBStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyBBytesToReadWriteHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyBBytesToReadWriteLow).PadLeft(2, "0"c)


        Return data
    End Function
    Private Function BlaKBoxDataLine_V1(ByVal DelimiterMain As Char, ByVal DelimiterValue As Char, Optional ByVal arrAdditionalBlakBoxData As String()() = Nothing) As String
        ' Two merge slots, one per production-copy group, starting empty so a group with no merged
        ' data keeps only this model's values.
        Dim arrAddHdrData() As String = {"", ""}

        Dim data As String = String.Empty


        If Not arrAdditionalBlakBoxData Is Nothing Then
            For Each rowdata As String() In arrAdditionalBlakBoxData
                ' Each row passed in must have at least two entries; only the first two are read,
                ' and each non-empty one is appended after a comma.
                If rowdata(0) <> "" Then arrAddHdrData(0) = arrAddHdrData(0) & "," & rowdata(0) Else arrAddHdrData(0) = arrAddHdrData(0) & ""
                If rowdata(1) <> "" Then arrAddHdrData(1) = arrAddHdrData(1) & "," & rowdata(1) Else arrAddHdrData(1) = arrAddHdrData(1) & ""
            Next
        End If


        data = Hex(EE.ProductionCopyAStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
    Hex(EE.ProductionCopyAStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
    Hex(EE.SecondaryUserMemory.ProductionCopyAStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
    Hex(EE.SecondaryUserMemory.ProductionCopyAStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
    Hex(EE.ProductionCopyABytesToReadWriteHigh).PadLeft(2, "0"c) & DelimiterValue & _
    Hex(EE.ProductionCopyABytesToReadWriteLow).PadLeft(2, "0"c) & _
    arrAddHdrData(0)

        data &= DelimiterMain

        data &= Hex(EE.ProductionCopyBStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyBStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.SecondaryUserMemory.ProductionCopyBStartingOffsetHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.SecondaryUserMemory.ProductionCopyBStartingOffsetLow).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyBBytesToReadWriteHigh).PadLeft(2, "0"c) & DelimiterValue & _
        Hex(EE.ProductionCopyBBytesToReadWriteLow).PadLeft(2, "0"c) & _
        arrAddHdrData(1)

        Return data
    End Function
    Public Function AdditionalBlakBoxData() As String()
        ' Returns this model's two production-copy groups already joined with ":", ready to pass
        ' as one row of another model's arrAdditionalBlakBoxData; the third slot stays Nothing and
        ' is never read by BlaKBoxDataLine_V1.
        Dim arrAddHdrData() As String = {Hex(EE.ProductionCopyAStartingOffsetHigh).PadLeft(2, "0"c), Nothing, Nothing}

        arrAddHdrData(0) &= ":" & Hex(EE.ProductionCopyAStartingOffsetLow).PadLeft(2, "0"c)
        arrAddHdrData(0) &= ":" & Hex(EE.SecondaryUserMemory.ProductionCopyAStartingOffsetHigh).PadLeft(2, "0"c)
        arrAddHdrData(0) &= ":" & Hex(EE.SecondaryUserMemory.ProductionCopyAStartingOffsetLow).PadLeft(2, "0"c)
        arrAddHdrData(0) &= ":" & Hex(EE.ProductionCopyABytesToReadWriteHigh).PadLeft(2, "0"c)
        arrAddHdrData(0) &= ":" & Hex(EE.ProductionCopyABytesToReadWriteLow).PadLeft(2, "0"c)


        arrAddHdrData(1) = Hex(EE.ProductionCopyBStartingOffsetHigh).PadLeft(2, "0"c)
        arrAddHdrData(1) &= ":" & Hex(EE.ProductionCopyBStartingOffsetLow).PadLeft(2, "0"c)
        arrAddHdrData(1) &= ":" & Hex(EE.SecondaryUserMemory.ProductionCopyBStartingOffsetHigh).PadLeft(2, "0"c)
        arrAddHdrData(1) &= ":" & Hex(EE.SecondaryUserMemory.ProductionCopyBStartingOffsetLow).PadLeft(2, "0"c)
        arrAddHdrData(1) &= ":" & Hex(EE.ProductionCopyBBytesToReadWriteHigh).PadLeft(2, "0"c)
        arrAddHdrData(1) &= ":" & Hex(EE.ProductionCopyBBytesToReadWriteLow).PadLeft(2, "0"c)

        Return arrAddHdrData
    End Function

#End Region


#Region "LoadProgram"

#Region "Load Program"

    ''' <summary>
    ''' Resets the id, status and overrides and loads the two lookup files. Must run before
    ''' HeaderLine or HeaderLine_V2, which read both lookups.
    ''' </summary>
    Protected Sub LoadMPTsAndGroups(Optional ByVal MapPath As String = "")

        m_id = 0 'new
        m_publication_status = PubState.Undefined 'new
        m_Overrides = New Overides

        'These lookups should only get loaded once and persist while we load the program data
        'Needed by the motoronly reporting object
        m_allMPTs = New MotorProductTypes
        ' MapPath is joined to the file name as is, so it must be empty or end with a directory
        ' separator.
        m_allMPTs.Load(MapPath & "MotorTypeList.xml")
        m_mptsLoaded = True

        m_allGroups = New ECM_Groups
        m_allGroups.Load(MapPath & "GroupLookup.xml")
        m_groupsLoaded = True

    End Sub

    ''' <summary>
    ''' Streams the XML file, remembering the schemaver value, and loads only the first motorProgram
    ''' element whose id attribute equals this model's ID. A schemaver element after that program
    ''' element is never read, and the program is then loaded with schema version 0.
    ''' </summary>
    Public Overloads Sub LoadXML(ByVal strPath As String)

        Dim SchemaVer As Integer = 0
        Dim xtr As New XmlTextReader(strPath)
        Try
        ' With no resolver, external entities and DTD references in the file are not fetched.
        xtr.XmlResolver = Nothing
        xtr.MoveToContent()

        Do While Not xtr.EOF
            Select Case xtr.NodeType

                Case XmlNodeType.Element
                    If (xtr.Name.ToLower = "schemaver") Then
                        ' ReadElementContentAsInt leaves the reader after the element, so Read is
                        ' only called when it does not already sit on the next element; an extra
                        ' Read could skip that element.
                        SchemaVer = xtr.ReadElementContentAsInt
                        If xtr.NodeType <> XmlNodeType.Element Then xtr.Read()

                    ElseIf (xtr.Name.ToLower = "motorprogram") Then
                        'skip all the element that do not match the specified element ID value

                        'this doesn't work when trying to read the id and the xtr gets to end of document 
                        If ID.ToString <> xtr.GetAttribute("id") Then
                            ' A non-matching program is skipped as a whole; an element without an
                            ' id gives Nothing from GetAttribute and is skipped too.
                            xtr.ReadToNextSibling("motorProgram")

                        Else
                            'In order to use the XmlNode you need to create an XmlDocument or get a reader that's already 
                            'positioned on the node you're interested in then pass that reader to the new XmlDocument's Load() method.

                            Dim sOuterXml As String = xtr.ReadOuterXml()
                            Dim xd As New XmlDocument()
                            ' The matching element is copied into its own XmlDocument so
                            ' LoadProgramNode receives a full XmlElement rather than a reader
                            ' position.
                            xd.LoadXml(sOuterXml)
                            'Read the correct element and save the id and description (name).
                            LoadProgramNode(xd.Item("motorProgram"), SchemaVer)
                            Exit Do
                        End If
                    Else
                        ' Other elements and node types advance by one node, so the loop also
                        ' descends into containers to find nested programs.
                        xtr.Read()
                    End If
                Case Else
                    xtr.Read()
            End Select
        Loop
        Finally
            xtr.Close()
        End Try


    End Sub

#End Region

#Region "Load Overrides"

    'added 9/28/2016
    Protected Overridable Sub ReadOverridesFromEE()
        'clear the current collection
        m_Overrides.Clear()

        ' Rebuilds m_Overrides from EE's override dictionary, one Override per entry, with the
        ' value taken as text.
        Dim enumerator As System.Collections.IDictionaryEnumerator = EE.ModelOverrides.GetEnumerator
        While enumerator.MoveNext
            Dim ovrd As New Override

            If enumerator.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                ' Strips MemoryMap.ParameterPrefix from the start of the key, keeping the
                ' remaining characters, so the stored name is the one without the prefix.
                ovrd.AttribName = Right(enumerator.Key.ToString, Len(enumerator.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                ovrd.AttribName = enumerator.Key.ToString
            End If
            ovrd.AttribValue = enumerator.Value.ToString
            m_Overrides.Add(ovrd)
        End While
    End Sub

    ''' <summary>
    ''' Pushes each stored override back into EE: decodes name and value, marks the parameter as
    ''' overridden, then writes the parsed value at the width EE reports for it.
    ''' </summary>
    Protected Overridable Sub WriteOverridesToEE()

        For Each ovrd As Override In m_Overrides
            If Not ovrd Is Nothing Then
                Dim strSize As String = ovrd.AttribName
                'If encoded in the file the parameter maybe decoded here - passed as an encoded string depending on the calling application
                Dim paramvalue As String = DecodeText(ovrd.AttribValue, True)
                ' Both name and value are decoded with UserMemory.Decode, so both must be in its
                ' encoded form.
                Dim paramName As String = DecodeText(strSize, True)
                'we need to do this as some of the parameter have been renamed to match the registry
                'which will matter less in a later release. especially when we have migrated at that point.
                If EE.ParameterExist(MemoryMap.ParameterPrefix & paramName) Then
                    ' The prefixed name is used when EE has it, which matches names stripped by
                    ' ReadOverridesFromEE.
                    paramName = MemoryMap.ParameterPrefix & paramName
                End If

                Try
                    ' Marks the parameter as overridden before the value is written; if this or
                    ' the size lookup throws, the raw stored name is tried instead.
                    EE.Override(paramName, True) = True
                    strSize = EE.GetParameterSize(paramName)
                Catch ex As Exception
                    'try again with the presumption that the prefix was stripped off
                    EE.Override(ovrd.AttribName, True) = True
                    strSize = EE.GetParameterSize(ovrd.AttribName)
                End Try

                Select Case strSize
                    Case "B"
                        ' Byte parameters keep only the low eight bits: "300" gives 300 And 255 =
                        ' 44, and "-1" parses as Short -1, whose low byte is 255.
                        EE.ByteValueAt(paramName) = Convert.ToByte(Short.Parse(paramvalue, ECM_Model.numberFormatEnUS) And &HFF)
                    Case "W"
                        ' Word values keep the low sixteen bits, so "70000" becomes 70000 And
                        ' 65535 = 4464.
                        EE.WordValueAt(paramName) = Integer.Parse(paramvalue, ECM_Model.numberFormatEnUS) And &HFFFF
                    Case "L"
                        ' Long-word values are written as parsed, with no mask.
                        EE.LongWordValueAt(paramName) = Long.Parse(paramvalue, ECM_Model.numberFormatEnUS)
                    Case Else 'B
                        ' Any other size is treated as a byte, parsed as Integer before masking,
                        ' so "300" again gives 44.
                        EE.ByteValueAt(paramName) = Convert.ToByte(Integer.Parse(paramvalue, ECM_Model.numberFormatEnUS) And &HFF)
                End Select
            End If
        Next
    End Sub

#End Region

#End Region

#Region "GENERIC PROPERTIES USED BY ALL MODELS"

    ''' <summary>
    ''' When b64Enc is False the text is returned unchanged; otherwise it is passed to
    ''' UserMemory.Decode.
    ''' </summary>
    Protected Function DecodeText(ByVal text As String, ByVal b64Enc As Boolean) As String
        If b64Enc Then
            Return UserMemory.Decode(text)
        Else
            Return text
        End If
    End Function

    ''' <summary>
    ''' Matching is case-insensitive, so "Published" and "PUBLISHED" both give Published; any other
    ''' text, including an empty string, gives Undefined.
    ''' </summary>
    Protected Shared Function GetPublicationStatus(ByVal value As String) As PubState

        Select Case value.ToLower
            Case "deleted"
                Return PubState.Deleted
            Case "published"
                Return PubState.Published
            Case "current"
                Return PubState.Current
            Case "archived"
                Return PubState.Archived
            Case Else
                Return PubState.Undefined
        End Select
    End Function

    'Source: http://support.microsoft.com/kb/310257/en-us
    Public Shared Function RemoveInvalidNotesChars(ByVal notesStr As String) As String
        ' Keeps letters, digits, spaces, underscores and hyphens; other punctuation becomes "_"
        ' and anything else becomes a space, so "a.b" plus a tab plus "c" gives "a_b c".
        ' Underscore and hyphen are punctuation too, which is why they are tested first.
        Dim result As New StringBuilder
        For Each ch In notesStr
            If Char.IsLetterOrDigit(ch) Then
                result.Append(ch)
            ElseIf ch = " "c Then
                result.Append(ch)
            ElseIf ch = "_"c Then
                result.Append(ch)
            ElseIf ch = "-"c Then
                result.Append(ch)
            ElseIf Char.IsPunctuation(ch) Then
                result.Append("_"c) ' allow only underscore (_) character
            Else
                result.Append(" "c) ' replace invalid character with a space
            End If
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Accepts "true"/"false" in any case through Boolean.TryParse, then "y"/"n" in any case and
    ''' the empty string as False; anything else, such as "N/A", throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function ParseBoolean(ByVal boolStr As String) As Boolean
        Dim value As Boolean = False
        If Boolean.TryParse(boolStr, value) Then
            'explicit true/false value
            Return value
        Else
            'some old values will be  N/A for some parameters.
            If boolStr.ToLower = "y" Then
                Return True
            ElseIf boolStr.ToLower = "n" Then
                Return False
            ElseIf boolStr = "" Then
                Return False
            Else
                'value was neither true/false nor yes/no
                Throw New ArgumentOutOfRangeException("String value did not match any supported boolean values")
            End If
        End If
    End Function

    ''' <summary>
    ''' Inverse of the string overload: True gives "Y" and False gives "N".
    ''' </summary>
    Public Shared Function ParseBoolean(ByVal Value As Boolean) As String
        Dim strCurrentCustomerOnly As String = "N"
        If Value = True Then
            strCurrentCustomerOnly = "Y"
        Else
            strCurrentCustomerOnly = "N"
        End If
        Return strCurrentCustomerOnly
    End Function
    ''' <summary>
    ''' Picks a culture by the separator present: text with "." uses the invariant culture, text
    ''' with "," but no "." uses fr-CA so the comma is the decimal mark, and plain digits use
    ''' invariant. "3,5" and "3.5" both give 3.5.
    ''' </summary>
    Public Shared Function ParseToDouble(ByVal InputValue As String, ByRef OutputValue As Double) As Boolean
        Dim ResultStatus As Boolean = False
        If InputValue.Contains(".") Then
            ResultStatus = Double.TryParse(InputValue, Globalization.NumberStyles.Any, cultureInvariant, OutputValue)
        Else
            If InputValue.Contains(",") Then
                ResultStatus = Double.TryParse(InputValue, Globalization.NumberStyles.Any, New CultureInfo("fr-CA", False), OutputValue)
            Else
                ResultStatus = Double.TryParse(InputValue, Globalization.NumberStyles.Any, cultureInvariant, OutputValue)
            End If
        End If
        Return ResultStatus
    End Function
    ''' <summary>
    ''' Same culture choice as ParseToDouble, producing a Single.
    ''' </summary>
    Public Shared Function ParseToSingle(ByVal InputValue As String, ByRef OutputValue As Single) As Boolean
        Dim ResultStatus As Boolean = False
        If InputValue.Contains(".") Then
            ResultStatus = Single.TryParse(InputValue, Globalization.NumberStyles.Any, cultureInvariant, OutputValue)
        Else
            If InputValue.Contains(",") Then
                ResultStatus = Single.TryParse(InputValue, Globalization.NumberStyles.Any, New CultureInfo("fr-CA", False), OutputValue)
            Else
                ResultStatus = Single.TryParse(InputValue, Globalization.NumberStyles.Any, cultureInvariant, OutputValue)
            End If
        End If
        Return ResultStatus
    End Function
    ''' <summary>
    ''' Tries the invariant, en-US, fr-FR and fr-CA formats in that order and keeps the first
    ''' success, so a day/month-ambiguous date is read month-first before fr-FR is tried. Returns
    ''' False only when all four fail.
    ''' </summary>
    Public Shared Function ParseToDateTime(ByVal InputValue As String, ByRef OutputValue As DateTime) As Boolean
        Dim ResultStatus As Boolean = True
        If Not DateTime.TryParse(InputValue, cultureInvariant, Globalization.DateTimeStyles.None, OutputValue) Then
            If Not DateTime.TryParse(InputValue, dateTimeFormatEnUS, Globalization.DateTimeStyles.None, OutputValue) Then
                If Not DateTime.TryParse(InputValue, dateTimeFormatFrFR, Globalization.DateTimeStyles.None, OutputValue) Then
                    If Not DateTime.TryParse(InputValue, dateTimeFormatFrCA, Globalization.DateTimeStyles.None, OutputValue) Then
                        ResultStatus = False
                    End If
                End If
            End If
        End If
        Return ResultStatus
    End Function

    ''' <summary>
    ''' Enum names are matched case-insensitively; Enum.TryParse also accepts numeric text, even for
    ''' values the enum does not define. The default is only tried when non-empty, and when neither
    ''' parses the call throws InvalidEnumArgumentException.
    ''' </summary>
    Public Shared Function GetEnumeration(Of T As Structure)(ByVal value As String, Optional ByVal DefaultValue As String = "") As T
        Dim objT As T

        'first try the user input.
        If [Enum].TryParse(value, True, objT) Then
            Return objT
        ElseIf DefaultValue <> String.Empty AndAlso [Enum].TryParse(DefaultValue, True, objT) Then
            Return objT
        Else
            Throw New System.ComponentModel.InvalidEnumArgumentException()
        End If
    End Function

    ''' <summary>
    ''' Copies every writable public property that exists on model with the same name and type.
    ''' ProgramFields itself is not replaced: this model keeps its own dictionary, whose keys its
    ''' WriteToEE reads, and takes the values through the properties.
    ''' Reading OpMode on model throws when its fields lack "operatingmode". EE is never
    ''' replaced: its contents are copied into this model's existing EE, so EE must be set on
    ''' both models.
    ''' </summary>
    Public Sub CopyProperties(ByVal model As ECM_Model)
        ' Source properties are looked up by name, then copied onto this model's matching
        ' properties; afterwards WriteToEE pushes the copied values into this model's EE.
        Dim moFromPropertyList As New Dictionary(Of String, PropertyInfo)
        Dim GUIAutoUpdateAllowed As Boolean

        For Each oProp As PropertyInfo In model.GetType.GetProperties()
            moFromPropertyList.Add(oProp.Name, oProp)
        Next
        For Each moToProperty As PropertyInfo In Me.GetType.GetProperties
            ' EE and ProgramFields are excluded from the plain copy; read-only properties on this
            ' model are skipped, and so are names the source lacks.
            If moToProperty.Name <> "EE" AndAlso moToProperty.Name <> "ProgramFields" AndAlso moToProperty.CanWrite AndAlso moFromPropertyList.ContainsKey(moToProperty.Name) Then
                Dim moFromProperty As PropertyInfo = moFromPropertyList.Item(moToProperty.Name)
                ' A property with the same name but a different type on the two models is left
                ' unchanged rather than converted.
                If moToProperty.PropertyType = moFromProperty.PropertyType Then
                    moToProperty.SetValue(Me, moFromProperty.GetValue(model, Nothing), Nothing)
                End If
            ElseIf moToProperty.Name = "EE" AndAlso moFromPropertyList.ContainsKey(moToProperty.Name) Then
                Dim moFromProperty As PropertyInfo = moFromPropertyList.Item(moToProperty.Name)
                If moToProperty.PropertyType = moFromProperty.PropertyType Then
                    Dim EE_Source As UserMemory = CType(moFromProperty.GetValue(model, Nothing), UserMemory)
                    Dim EE_Dest As UserMemory = CType(moToProperty.GetValue(Me, Nothing), UserMemory)
                    ' GUID auto-update is switched off while labels, serial number and GUID
                    ' are copied, then set back to its previous value.
                    GUIAutoUpdateAllowed = EE_Dest.GUIDAutoUpdateAllowed
                    EE_Dest.GUIDAutoUpdateAllowed = False
                    EE_Dest.Label = EE_Source.Label
                    EE_Dest.LabelDistributor = EE_Source.LabelDistributor
                    EE_Dest.LabelReplacement = EE_Source.LabelReplacement
                    EE_Dest.LongWordValueAt("_nvSerNum") = EE_Source.LongWordValueAt("_nvSerNum")
                    EE_Dest.GUID_ee = EE_Source.GUID_ee

                    ' After the labels, serial number and GUID, the rest of the memory contents
                    ' come across through CopyMemoryProperties.
                    EE_Dest.CopyMemoryProperties(EE_Source)
                    'copy the overrides from one overrides object to another
                    'First clear the current collection
                    Me.m_Overrides.Clear()
                    ' Overrides are rebuilt from the source EE's override dictionary with the same
                    ' prefix stripping as ReadOverridesFromEE, so this model's list matches the
                    ' source EE.
                    Dim enumerator As System.Collections.IDictionaryEnumerator = EE_Source.ModelOverrides.GetEnumerator
                    While enumerator.MoveNext
                        Dim ovrd As New Override

                        If enumerator.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                            ovrd.AttribName = Right(enumerator.Key.ToString, Len(enumerator.Key) - Len(MemoryMap.ParameterPrefix))
                        Else
                            ovrd.AttribName = enumerator.Key.ToString
                        End If
                        ovrd.AttribValue = enumerator.Value.ToString
                        Me.m_Overrides.Add(ovrd)
                    End While
                    ' Restores the destination's earlier auto-update setting once the EE copy is
                    ' done.
                    EE_Dest.GUIDAutoUpdateAllowed = GUIAutoUpdateAllowed

                End If
            End If
        Next

        ' Auto-update is also held off while WriteToEE writes the copied properties, and restored
        ' afterwards.
        GUIAutoUpdateAllowed = EE.GUIDAutoUpdateAllowed
        EE.GUIDAutoUpdateAllowed = False
        Me.WriteToEE()
        EE.GUIDAutoUpdateAllowed = GUIAutoUpdateAllowed
    End Sub

#Region "IsCrossProgrammingAllowed"
    ''' <summary>
    ''' Adds increment to a two-digit hex low byte and carries into the high byte: high "01", low
    ''' "FF", increment 1 gives 256, so low becomes "00" and high "02". Only one carry is handled,
    ''' so the increment must keep the sum below 512.
    ''' </summary>
    Private Sub IncrementHex(ByRef high As String, ByRef low As String, ByVal increment As Int16)

        Dim newvalue As Int16 = 0
        newvalue = Val("&H" + low) + increment
        If newvalue >= 256 Then
            low = Hex(newvalue - 256).PadLeft(2, "0"c)
            high = Hex(Val("&H" + high) + 1).PadLeft(2, "0"c)
        Else
            low = Hex(newvalue).PadLeft(2, "0"c)
        End If
    End Sub

    ''' <summary>
    ''' Builds the memory-line text for one parameter: one "HH:LL:FF:VV" entry per byte, joined by
    ''' "|". A word at "01:FF" gives "01:FF:FF:xx|02:00:FF:yy", the carry coming from IncrementHex;
    ''' high and low are left at the last byte's address.
    ''' </summary>
    Private Sub UpdateNewValue(ByRef NewValue As String, _
                                ByVal pName As String, _
                                ByVal intOffset As UShort, _
                                ByRef high As String, _
                                ByRef low As String, _
                                ByVal ByteMask As String)

        Dim pType As String = EE.EEMap.SizeOfParameter(pName).ToUpper
        Select Case pType
            Case "B"
                NewValue = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)

            Case "W"
                'make like the 4x one.
                NewValue = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                ' The first byte is read by name, the later ones by numeric offset, so intOffset
                ' must be the parameter's real start.
                NewValue = NewValue & "|" & high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 1)).PadLeft(2, "0"c)


            Case "L"
                NewValue = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue = NewValue & "|" & high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 1)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue = NewValue & "|" & high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 2)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue = NewValue & "|" & high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 3)).PadLeft(2, "0"c)

            Case Else 'B                      
                NewValue = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)

        End Select

    End Sub

    ''' <summary>
    ''' Array form of UpdateNewValue: the array is resized to 1, 2 or 4 entries by parameter size,
    ''' so callers can process each byte entry separately.
    ''' </summary>
    Private Sub UpdateNewValue_V1(ByRef NewValue() As String, _
                                ByVal pName As String, _
                                ByVal intOffset As UShort, _
                                ByRef high As String, _
                                ByRef low As String, _
                                ByVal ByteMask As String)

        Dim pType As String = EE.EEMap.SizeOfParameter(pName).ToUpper
        Select Case pType
            Case "B"
                Array.Resize(NewValue, 1)
                NewValue(0) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)

            Case "W"
                'make like the 4x one.
                Array.Resize(NewValue, 2)
                NewValue(0) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue(1) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 1)).PadLeft(2, "0"c)

            Case "L"
                Array.Resize(NewValue, 4)
                NewValue(0) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue(1) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 1)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue(2) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 2)).PadLeft(2, "0"c)
                IncrementHex(high, low, 1)
                NewValue(3) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(intOffset + 3)).PadLeft(2, "0"c)

            Case Else 'B                      
                Array.Resize(NewValue, 1)
                NewValue(0) = high & ":" & low & ":" & ByteMask & ":" & Hex(Me.EE.ByteValueAt(pName)).PadLeft(2, "0"c)

        End Select

    End Sub

    ''' <summary>
    ''' True only when mpt is a key in the constructor's table and appmpt appears in its list;
    ''' unknown keys give False rather than throwing.
    ''' </summary>
    Public Function IsCrossProgrammingAllowed(mpt As UserMemory.ProductTypes, appmpt As UserMemory.ProductTypes) As Boolean
        Dim allowedMotors As UserMemory.ProductTypes() = Nothing

        If dicMotorCrossProgrammingAllowed.ContainsKey(mpt) Then
            allowedMotors = dicMotorCrossProgrammingAllowed.Item(mpt)
        Else
            Return False
        End If

        If allowedMotors.Contains(appmpt) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the list stored for the given type, or Nothing when the type is not a key, so
    ''' callers must test for Nothing before using the array.
    ''' </summary>
    Public Function CrossProgrammingLookup(ByVal appmpt As UserMemory.ProductTypes) As UserMemory.ProductTypes()
        If dicMotorCrossProgrammingAllowed.ContainsKey(appmpt) Then
            Return dicMotorCrossProgrammingAllowed.Item(appmpt)
        Else
            Return Nothing
        End If
    End Function


#End Region

#End Region


End Class
