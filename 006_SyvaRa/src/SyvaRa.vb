' Holds a table of 96 archive fields and moves it to and from two kinds of XML file. The format
' file stores each field's page number, label, value type, starting location and size. The data
' file stores each field's key, type and 16 byte values. SaveFormat and LoadFormat use
' XmlTextWriter and XmlDocument. SaveData builds its text through GetXML, GetFieldValueStr and
' XMLLine, and LoadData parses into a temporary instance through LoadFromXMLVer1 or
' LoadFromXMLVer2, picked by the stored file version, then copies keys, types and values into the
' live fields. ECM_Group and ECM_Groups read a group lookup table from an XML DataSet into a
' dictionary keyed by group name.
Imports System.IO
Imports System.Xml
Imports System.Text
Public Class ECM_Archive_Info
    ''' <summary>
    ''' Written as the fileVersion element by SaveData; LoadData treats a file at version 2 or
    ''' higher as having an archiveData wrapper.
    ''' </summary>
    Private Const FileVersion As Integer = 2
    ''' <summary>
    ''' Appended with a leading dot as the extension of format files when the given path lacks it.
    ''' </summary>
    Public Shared ArchiveFormatFileType As String = "ECM_ArchiveFormat"
    ''' <summary>
    ''' Appended with a leading dot as the extension of data files when the given path lacks it.
    ''' </summary>
    Public Shared ArchiveDataFileType As String = "ECM_ArchiveData"
    ''' <summary>
    ''' The constructor fills this with 96 entries, and every indexed property below reads or writes
    ''' one entry in place. An index outside 0 to 95 raises IndexOutOfRangeException.
    ''' </summary>
    Private m_Fields() As ECM_Archive_Field
    Private m_usermem As UserMemory

    Public Property UserMemory() As UserMemory
        Get
            Return m_usermem
        End Get
        Set(ByVal value As UserMemory)
            m_usermem = value
        End Set
    End Property

    Public Property Fields() As ECM_Archive_Field()
        Get
            Return m_Fields
        End Get
        Set(ByVal value As ECM_Archive_Field())
            m_Fields = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the array set by the constructor or the Fields setter; setting Fields to Nothing makes
    ''' this throw.
    ''' </summary>
    Public ReadOnly Property FieldCount() As Integer
        Get
            Return Fields.Length
        End Get
    End Property

    Default Public Property Field(ByVal Index As Int16) As ECM_Archive_Field
        Get
            Return Fields(Index)
        End Get
        Set(ByVal value As ECM_Archive_Field)
            Fields(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' GetFieldValueStr reads slots 0 to 15 and expects each to hold a decimal byte such as "10";
    ''' it treats any other text as 255.
    ''' </summary>
    Public Property FieldValue(ByVal FieldIndex As Int16, ByVal ValueIndex As Int16) As String
        Get
            Return Fields(FieldIndex).Value(ValueIndex)
        End Get
        Set(ByVal value As String)
            Fields(FieldIndex).Value(ValueIndex) = value
        End Set
    End Property

    Public Property FieldKey(ByVal Index As Int16) As String
        Get
            Return Field(Index).Key
        End Get
        Set(ByVal value As String)
            Field(Index).Key = value
        End Set
    End Property

    Public Property FieldName(ByVal Index As Int16) As String
        Get
            Return Fields(Index).Label
        End Get
        Set(ByVal value As String)
            Fields(Index).Label = value
        End Set
    End Property

    Public Property FieldType(ByVal Index As Int16) As ECM_Archive_Field.ArchiveFieldValueTypes
        Get
            Return Fields(Index).ValueType
        End Get
        Set(ByVal value As ECM_Archive_Field.ArchiveFieldValueTypes)
            Fields(Index).ValueType = value
        End Set
    End Property

    Public Property FieldPageNumber(ByVal Index As Int16) As Int16
        Get
            Return Fields(Index).PageNumber
        End Get
        Set(ByVal value As Int16)
            Fields(Index).PageNumber = value
        End Set
    End Property

    Public Property FieldStartingLocation(ByVal Index As Int16) As Int16
        Get
            Return Fields(Index).StartingLocation
        End Get
        Set(ByVal value As Int16)
            Fields(Index).StartingLocation = value
        End Set
    End Property

    Public Property FieldSize(ByVal Index As Int16) As Int16
        Get
            Return Fields(Index).Size
        End Get
        Set(ByVal value As Int16)
            Fields(Index).Size = value
        End Set
    End Property

    Public Sub New()
        ' ReDim with upper bound 95 gives 96 elements, which sets FieldCount for the loop below.
        ReDim m_Fields(95)
        Dim index As Int16
        Dim uaf As ECM_Archive_Field
        For index = 0 To FieldCount - 1
            ' Each field starts with the label "Page n" for its position and the same remaining
            ' constructor arguments, so a fresh instance has distinct labels but otherwise
            ' identical fields.
            uaf = New ECM_Archive_Field(index, "Page " & index.ToString, ECM_Archive_Field.ArchiveFieldValueTypes.FixedValue, 0, 16, "")
            Field(index) = uaf
            ' Positions 64 to 95 get the key "N/A", and the first 64 keep whatever key the field
            ' constructor assigns.
            If index > 63 Then FieldKey(index) = "N/A"
        Next
    End Sub

    Public Sub SaveFormat(ByVal PathAndFileName As String)
        Dim xmlOut As System.Xml.XmlTextWriter = Nothing
        Try
            ' A path such as "layout" becomes "layout.ECM_ArchiveFormat". The check is
            ' case-sensitive, so a differently cased extension gets a second one appended.
            If Not PathAndFileName.EndsWith("." & ArchiveFormatFileType) Then PathAndFileName &= "." & ArchiveFormatFileType
            ' Passing Nothing as the encoding makes the writer use UTF-8 and leave the encoding
            ' attribute out of the declaration.
            xmlOut = New System.Xml.XmlTextWriter(PathAndFileName, Nothing)
            xmlOut.Formatting = Formatting.Indented
            xmlOut.Indentation = 2
            xmlOut.WriteStartDocument()
            xmlOut.WriteStartElement(Nothing, "ArchiveFormat", Nothing)

            xmlOut.WriteStartElement("Fields")
            Dim fIdx As Int16
            ' Writes one Field element per array entry in index order; LoadFormat maps the nth
            ' Field element back to index n, so this order matters.
            For fIdx = 0 To CType(FieldCount, Int16) - 1
                xmlOut.WriteStartElement("Field")
                xmlOut.WriteElementString("PageNumber", FieldPageNumber(fIdx).ToString)
                xmlOut.WriteElementString("FieldLabel", FieldName(fIdx))
                ' The enum is written by name so that LoadFormat can read it back with Enum.Parse.
                xmlOut.WriteElementString("ValueType", FieldType(fIdx).ToString)
                xmlOut.WriteElementString("StartingLocation", FieldStartingLocation(fIdx).ToString)
                xmlOut.WriteElementString("Size", FieldSize(fIdx).ToString)
                xmlOut.WriteEndElement() '/Field
            Next
            xmlOut.WriteEndElement() '/Fields

            xmlOut.WriteEndElement() '/archiveFormat
            xmlOut.WriteEndDocument()

            xmlOut.Flush()
            xmlOut.Close()
        Catch ex As Exception
            ' Wraps any failure, including a bad path, in a plain Exception whose message carries
            ' the original message and stack trace. The original exception is not attached as
            ' InnerException.
            Throw New Exception("Save failed. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Closes the writer on the failure path as well; on success it has already been closed
            ' above.
            If xmlOut IsNot Nothing Then xmlOut.Close()
        End Try

    End Sub

    Public Sub LoadFormat(ByVal PathAndFileName As String)
        Dim xmlIn As XmlDocument = New XmlDocument()
        ' With no resolver, external entities and DTDs referenced by the file are not fetched.
        xmlIn.XmlResolver = Nothing
        If Not PathAndFileName.EndsWith("." & ArchiveFormatFileType) Then PathAndFileName &= "." & ArchiveFormatFileType
        ' Load throws on a missing file or malformed XML and nothing is caught here, so the fields
        ' keep their earlier values if loading fails at this point.
        xmlIn.Load(PathAndFileName)
        Dim root As XmlElement = xmlIn.DocumentElement()

        Dim fidx As Int16
        Dim fieldsEl As XmlElement
        Dim fieldEl As XmlElement
        Dim fieldIdx As Int16
        Dim fieldData As String
        ' Only root children named Fields that have content are read; other elements are ignored.
        For fidx = 0 To CType(root.ChildNodes.Count, Int16) - 1
            If root.ChildNodes(fidx).HasChildNodes Then
                fieldData = root.ChildNodes(fidx).Name
                Select Case fieldData
                    Case "Fields"
                        fieldsEl = DirectCast(root.ChildNodes(fidx), XmlElement)
                        If fieldsEl.HasChildNodes Then
                            For fieldIdx = 0 To CType(fieldsEl.ChildNodes.Count, Int16) - 1
                                ' Each child is cast to XmlElement and its position becomes the
                                ' field index. A file with more than 96 Field elements, or a
                                ' non-element child such as a comment, raises an exception partway
                                ' through, and the fields before it stay updated.
                                fieldEl = DirectCast(fieldsEl.ChildNodes(fieldIdx), XmlElement)
                                If fieldEl.HasChildNodes Then
                                    Dim i16 As Int16 = 0
                                    ' Child elements are matched by exact, case-sensitive name.
                                    ' Unknown names are skipped, and a missing one leaves that
                                    ' field's current setting.
                                    For i16 = 0 To CType(fieldEl.ChildNodes.Count, Int16) - 1
                                        fieldData = fieldEl.ChildNodes(i16).Name
                                        Select Case fieldData
                                            Case "PageNumber"
                                                ' FirstChild is the element's text node;
                                                ' Convert.ToInt16 throws on non-numeric or
                                                ' out-of-range text.
                                                Me.FieldPageNumber(fieldIdx) = Convert.ToInt16(fieldEl.ChildNodes(i16).FirstChild.Value)
                                            Case "FieldLabel"
                                                Me.FieldName(fieldIdx) = fieldEl.ChildNodes(i16).FirstChild.Value
                                            Case "ValueType"
                                                ' Enum.Parse accepts the member name that SaveFormat
                                                ' writes, or a numeric string.
                                                Me.FieldType(fieldIdx) = CType([Enum].Parse(GetType(ECM_Archive_Field.ArchiveFieldValueTypes), fieldEl.ChildNodes(i16).FirstChild.Value), ECM_Archive_Field.ArchiveFieldValueTypes)
                                            Case "StartingLocation"
                                                Me.FieldStartingLocation(fieldIdx) = Convert.ToInt16(fieldEl.ChildNodes(i16).FirstChild.Value)
                                            Case "Size"
                                                Me.FieldSize(fieldIdx) = Convert.ToInt16(fieldEl.ChildNodes(i16).FirstChild.Value)
                                        End Select
                                    Next
                                End If
                            Next
                        End If
                End Select
            End If
        Next
        ' Empties the document's nodes once the values have been copied into the fields.
        xmlIn.RemoveAll()
    End Sub

    ''' <summary>
    ''' Returns XML string based on current archive data
    ''' </summary>
    ''' <param name="SchemaVer">Schema version for returned XML.</param>
    ''' <param name="IndentSpaces">Number of spaces to indent output</param>
    ''' <returns>String containing XML representing archive data</returns>
    ''' <remarks></remarks>
    Public Function GetXML(Optional ByVal SchemaVer As Integer = 7, Optional ByVal IndentSpaces As Int16 = 0) As String
        ' ***** <archiveData>
        ' ***** <fields>
        ' ***** <field>
        ' > <label>861 Serial Number </label>
        ' *No value
        ' > <key>date_time</key>
        ' > <type>1</type>
        ' ***** </field>
        ' ***** <field>
        ' > <label>861 Serial Number </label>
        ' > <value>D41BFF</value>
        ' > <key>date_time</key>
        ' > <type>1</type>
        ' ***** </field>
        ' ***** </fields>
        ' ***** </archiveData>
        Dim strOut As String = String.Empty
        ' strIndent holds IndentSpaces spaces and frames archiveData; strIndent2 adds two more for
        ' fields. Field tags get four extra spaces and XMLLine lines get six, so IndentSpaces 2
        ' puts a label line at 8 spaces.
        Dim strIndent As String = String.Empty
        Dim strIndent2 As String = String.Empty

        For idx As Int16 = 0 To IndentSpaces - 1
            strIndent &= " "
        Next

        strOut &= strIndent & "<archiveData>" & vbCrLf
        strIndent2 = strIndent & "  "
        strOut &= strIndent2 & "<fields>" & vbCrLf
        Dim fidx As Int16
        For fidx = 0 To FieldCount - 1
            strOut &= strIndent2 & "  <field>" & vbCrLf
            ' Below schema 7 the label, key and type go out as stored text. From 7 on, each first
            ' passes through UserMemory.Encode, matching the Decode calls LoadData makes through
            ' the loaders.
            If (SchemaVer < 7) Then
                ' Original code used at schema version 6 and lower
                XMLLine(strOut, "label", Me.FieldName(fidx), IndentSpaces + 6)
            Else
                ' correct code starts here to be used with schema version 7 and greater.
                XMLLine(strOut, "label", UserMemory.Encode(Me.FieldName(fidx)), IndentSpaces + 6)
            End If
            ' Nothing means every value slot is 255 or unreadable, and the value element is then
            ' left out entirely. LoadFromXMLVer2 restores all 255s for such a field.
            Dim valueStr As String = GetFieldValueStr(fidx, SchemaVer)
            If valueStr IsNot Nothing Then
                strOut &= strIndent2 & "    <value>"
                strOut &= valueStr
                strOut &= "</value>" & vbCrLf
            End If
            If (SchemaVer < 7) Then
                ' original schema version 6 and lower code goes here.
                XMLLine(strOut, "key", Me.FieldKey(fidx), IndentSpaces + 6)
                ' Convert.ToString on the enum yields its member name.
                XMLLine(strOut, "type", Convert.ToString(Me.FieldType(fidx)), IndentSpaces + 6)
            Else
                ' correct code starts here to be used with schema version 7 and greater.
                XMLLine(strOut, "key", UserMemory.Encode(Me.FieldKey(fidx)), IndentSpaces + 6)
                XMLLine(strOut, "type", UserMemory.Encode(Convert.ToString(Me.FieldType(fidx))), IndentSpaces + 6)
            End If

            strOut &= strIndent2 & "  </field>" & vbCrLf
        Next
        strOut &= strIndent2 & "</fields>" & vbCrLf
        strOut &= strIndent & "</archiveData>" & vbCrLf

        ' The result is a fragment with no XML declaration; SaveData wraps it in an archiveExport
        ' root.
        Return strOut
    End Function

    ''' <summary>
    ''' Builds a 32-character uppercase hex string from value slots 0 to 15, two digits per slot.
    ''' For example, slot 0 "10", slot 1 "255" and the rest empty give "0AFF" followed by 28 Fs;
    ''' slot 0 sets foundVal, so the string is returned, encoded at schema 7 and up. A slot that
    ''' Byte.TryParse rejects, such as "" or "300", is written as FF just like 255.
    ''' </summary>
    Private Function GetFieldValueStr(ByVal fieldIdx As Int16, ByVal SchemaVer As Integer) As String
        Dim sb As New StringBuilder
        Dim foundVal As Boolean = False
        Dim bVal As Byte
        For index As Int16 = 0 To 15
            ' if field value is 255, return null value
            If Byte.TryParse(FieldValue(fieldIdx, index), bVal) Then
                ' Format with "X" gives no leading zero, so PadLeft turns 10 into "0A" and keeps
                ' every slot at two characters.
                sb.Append(Format(bVal, "X").PadLeft(2, "0"c))
                ' Only a parsed value other than 255 counts as data; 255 acts as the empty marker.
                If bVal <> 255 Then foundVal = True
            Else
                sb.Append("FF")
            End If
        Next
        If foundVal Then
            If (SchemaVer < 7) Then
                Return sb.ToString
            Else
                Return UserMemory.Encode(sb.ToString)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Appends one indented element line to strXML, which is passed ByRef so the caller's string
    ''' grows in place. The value is concatenated as given, with no escaping of characters such as
    ''' &lt; or &amp;.
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Int16 = 0)
        For index As Int16 = 0 To IndentSpaces - 1
            strXML &= " "
        Next
        strXML &= "<" & pName & ">" & pValue & "</" & pName & ">" & vbCrLf
    End Sub

    ''' <summary>
    ''' Writes archive data to XML file.
    ''' </summary>
    ''' <param name="PathAndFileName">Full path and filename for the file to be saved.</param>
    ''' <remarks></remarks>
    Public Sub SaveData(ByVal PathAndFileName As String)
        Dim strWriter As StreamWriter = Nothing
        Try
            Dim strXML As String = String.Empty
            ' Follows the same case-sensitive extension rule as SaveFormat, using the data file
            ' type.
            If Not PathAndFileName.EndsWith("." & ArchiveDataFileType) Then PathAndFileName &= "." & ArchiveDataFileType
            ' StreamWriter creates or overwrites the file and writes UTF-8.
            strWriter = New StreamWriter(PathAndFileName)
            ' The text is assembled by hand in this order: declaration, archiveExport root,
            ' fileVersion 2, then the schema 7 archiveData fragment. That is the layout LoadData
            ' expects for version 2 files.
            strXML &= "<?xml version=""1.0""?>" & vbCrLf
            strXML &= "<archiveExport>" & vbCrLf
            strXML &= "  <fileVersion>" & FileVersion.ToString & "</fileVersion>" & vbCrLf
            strXML &= GetXML(7)
            strXML &= "</archiveExport>" & vbCrLf

            strWriter.Write(strXML)
            strWriter.Close()
        Catch ex As Exception
            Throw New Exception("Save failed. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If strWriter IsNot Nothing Then strWriter.Close()
        End Try
    End Sub

    Public Sub LoadData(ByVal PathAndFileName As String)
        Dim xmlIn As XmlDocument = New XmlDocument()
        xmlIn.XmlResolver = Nothing
        Dim archive As XmlElement
        Dim ArchiveInfo As ECM_Archive_Info
        Dim thisEl As XmlElement
        ' A file without a fileVersion element is treated as version 1.
        Dim fileVer As Integer = 1

        If Not PathAndFileName.EndsWith("." & ArchiveDataFileType) Then PathAndFileName &= "." & ArchiveDataFileType
        xmlIn.Load(PathAndFileName)
        archive = xmlIn.DocumentElement
        ' loop thru archive data, set header or fields
        ArchiveInfo = New ECM_Archive_Info
        Dim root_el As XmlElement = archive
        ' Root children are handled in document order, so fileVersion must come before
        ' archiveData. While fileVer is still 1, an archiveData element makes the method return
        ' without changing anything.
        For fidx As Integer = 0 To archive.ChildNodes.Count - 1
            thisEl = DirectCast(archive.ChildNodes(fidx), XmlElement)
            Select Case thisEl.Name.ToLower
                Case "fileversion"
                    If thisEl.HasChildNodes Then
                        ' An unreadable or empty fileVersion also ends the method with the object
                        ' unchanged.
                        If Not Integer.TryParse(thisEl.FirstChild.Value, fileVer) Then
                            'Unable to read file version
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                Case "archivedata"
                    If fileVer >= 2 Then
                        ' Version 2 and later read from the archiveData element instead of the
                        ' root.
                        root_el = thisEl
                    Else
                        ' previous to file version 2, archive info was saved onto a fields parent node
                        Exit Sub
                    End If
            End Select
        Next
        ' Version 1 reads the root itself, which LoadFromXMLVer1 only processes when it has
        ' exactly one child named fields. Any other shape loads nothing, and the copy below then
        ' writes the fresh instance's defaults into Me.
        If fileVer = 1 Then
            ' True makes the loader pass every text value through UserMemory.Decode, matching the
            ' schema 7 encoding that SaveData writes.
            ArchiveInfo.LoadFromXMLVer1(root_el, True)
        Else
            ArchiveInfo.LoadFromXMLVer2(root_el, True)
        End If

        ' Load into the object
        For fIdx As Int16 = 0 To CType(ArchiveInfo.FieldCount, Int16) - 1
            ' Labels, page numbers, starting locations and sizes are not copied, so they keep what
            ' the constructor or LoadFormat set.
            Me.FieldKey(fIdx) = ArchiveInfo.FieldKey(fIdx)
            Me.FieldType(fIdx) = ArchiveInfo.FieldType(fIdx)
            For vIdx As Int16 = 0 To 15
                Me.FieldValue(fIdx, vIdx) = ArchiveInfo.FieldValue(fIdx, vIdx)
            Next
        Next

        xmlIn.RemoveAll()
    End Sub

    ''' <summary>
    ''' Reads the older layout, where each field holds a label, key, type and a values element with
    ''' one child per slot. The element must have exactly one child, named fields in any case, or
    ''' nothing is read. The nth field element and the nth child of values give the field and slot
    ''' indexes. An empty element sets an empty string, or FixedValue for the type, and values are
    ''' stored as given, with no check that they are byte numbers.
    ''' </summary>
    Public Sub LoadFromXMLVer1(ByVal archiveElement As XmlElement, ByVal b64Enc As Boolean)
        ' Used in xml versions 1.
        ' Old style data storage <<<value>>>
        If archiveElement.ChildNodes.Count = 1 Then
            Select Case archiveElement.ChildNodes(0).Name.ToLower
                Case "fields"
                    Dim fields_el As XmlElement = archiveElement.ChildNodes(0)
                    Dim i16 As Int16
                    For i16 = 0 To CType(fields_el.ChildNodes.Count - 1, Int16)
                        Dim thisField As XmlElement = fields_el.ChildNodes(CType(i16, Int32))
                        For fi As Int32 = 0 To thisField.ChildNodes.Count - 1
                            Dim faEl As XmlElement
                            faEl = thisField.ChildNodes(fi)
                            Select Case faEl.Name.ToLower
                                Case "label"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            Me.FieldName(i16) = UserMemory.Decode(faEl.FirstChild.Value)
                                        Else
                                            Me.FieldName(i16) = faEl.FirstChild.Value
                                        End If
                                    Else
                                        Me.FieldName(i16) = String.Empty
                                    End If
                                Case "key"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            Me.FieldKey(i16) = UserMemory.Decode(faEl.FirstChild.Value)
                                        Else
                                            Me.FieldKey(i16) = faEl.FirstChild.Value
                                        End If
                                    Else
                                        Me.FieldKey(i16) = String.Empty
                                    End If
                                Case "type"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            Me.FieldType(i16) = CType(UserMemory.Decode(faEl.FirstChild.Value), ECM_Archive_Field.ArchiveFieldValueTypes)
                                        Else
                                            Me.FieldType(i16) = CType(faEl.FirstChild.Value, ECM_Archive_Field.ArchiveFieldValueTypes)
                                        End If
                                    Else
                                        Me.FieldType(i16) = ECM_Archive_Field.ArchiveFieldValueTypes.FixedValue
                                    End If
                                Case "values"
                                    ' The slot index is the child's position inside values.
                                    For valueIdx As Int16 = 0 To CType(faEl.ChildNodes.Count - 1, Int16)
                                        Dim fv As XmlElement = faEl.ChildNodes(valueIdx)
                                        If fv.HasChildNodes Then
                                            If b64Enc Then
                                                Me.FieldValue(i16, valueIdx) = UserMemory.Decode(fv.FirstChild.Value)
                                            Else
                                                Me.FieldValue(i16, valueIdx) = fv.FirstChild.Value
                                            End If
                                        Else
                                            Me.FieldValue(i16, valueIdx) = String.Empty
                                        End If
                                    Next
                            End Select
                        Next
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads the newer layout, where each field carries a single value element of 32 hex digits for
    ''' 16 slots, and unpacks it into decimal strings. It has the same single-fields-child
    ''' requirement and positional field indexing as LoadFromXMLVer1.
    ''' </summary>
    Public Sub LoadFromXMLVer2(ByVal archiveElement As XmlElement, ByVal b64Enc As Boolean)
        ' Used in xml versions 2.
        ' New style data storage <value>
        Dim DefaultValue As String = "FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF"
        Dim dataStr As String

        If archiveElement.ChildNodes.Count = 1 Then
            Select Case archiveElement.ChildNodes(0).Name.ToLower
                Case "fields"
                    Dim fields_el As XmlElement = archiveElement.ChildNodes(0)
                    Dim i16 As Int16
                    For i16 = 0 To CType(fields_el.ChildNodes.Count - 1, Int16)
                        Dim thisField As XmlElement = fields_el.ChildNodes(CType(i16, Int32))
                        ' Reset for each field so that one field's value never carries into the
                        ' next.
                        dataStr = DefaultValue
                        For fi As Int32 = 0 To thisField.ChildNodes.Count - 1
                            Dim faEl As XmlElement
                            faEl = thisField.ChildNodes(fi)
                            Select Case faEl.Name.ToLower
                                Case "label"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            Me.FieldName(i16) = UserMemory.Decode(faEl.FirstChild.Value)
                                        Else
                                            Me.FieldName(i16) = faEl.FirstChild.Value
                                        End If
                                    Else
                                        Me.FieldName(i16) = String.Empty
                                    End If
                                Case "key"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            Me.FieldKey(i16) = UserMemory.Decode(faEl.FirstChild.Value)
                                        Else
                                            Me.FieldKey(i16) = faEl.FirstChild.Value
                                        End If
                                    Else
                                        Me.FieldKey(i16) = String.Empty
                                    End If
                                Case "type"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            Me.FieldType(i16) = CType(UserMemory.Decode(faEl.FirstChild.Value), ECM_Archive_Field.ArchiveFieldValueTypes)
                                        Else
                                            Me.FieldType(i16) = CType(faEl.FirstChild.Value, ECM_Archive_Field.ArchiveFieldValueTypes)
                                        End If
                                    Else
                                        Me.FieldType(i16) = ECM_Archive_Field.ArchiveFieldValueTypes.FixedValue
                                    End If
                                Case "value"
                                    If faEl.HasChildNodes Then
                                        If b64Enc Then
                                            dataStr = UserMemory.Decode(faEl.FirstChild.Value)
                                        Else
                                            dataStr = faEl.FirstChild.Value
                                        End If
                                        ' validate value string length
                                        If dataStr.Length <> 32 Then dataStr = DefaultValue
                                    Else
                                        dataStr = DefaultValue
                                    End If
                            End Select
                        Next
                        ' process data string.
                        Dim newVal As Int16
                        ' Steps through character pairs: bidx 0, 2, ..., 30 gives slot bidx / 2,
                        ' which runs 0 to 15. For "0AFF" followed by 28 Fs, slot 0 becomes "10"
                        ' and slots 1 to 15 become "255"; a pair that is not hex, such as "ZZ",
                        ' also becomes "255". GetFieldValueStr parses this decimal text when the
                        ' data is saved again.
                        For bidx As Integer = 0 To dataStr.Length - 2 Step 2
                            If Not Int16.TryParse(dataStr.Substring(bidx, 2), Globalization.NumberStyles.HexNumber, Nothing, newVal) Then
                                Me.FieldValue(i16, Convert.ToInt16(bidx / 2)) = Convert.ToString(Byte.MaxValue)
                            Else
                                Me.FieldValue(i16, Convert.ToInt16(bidx / 2)) = newVal.ToString
                            End If
                        Next
                    Next
            End Select
        End If
    End Sub
End Class

' Partially implemented. supports group name, control rev., control type, and voltage
Public Class ECM_Group
    ''' <summary>
    ''' This default name is kept when the row's Group column is empty or null.
    ''' </summary>
    Private m_name As String = "Unknown"
    Private m_Rev As String = String.Empty
    Private m_Type As String = String.Empty
    Private m_Volts As String = String.Empty
    ''' <summary>
    ''' The constructor never fills MechByte from the row, so it stays empty unless set directly.
    ''' </summary>
    Private m_Mech As String = String.Empty

    Public Property Name() As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property

    Public ReadOnly Property GroupPrefix() As String
        Get
            ' Returns the first two characters of Name; a name shorter than two characters, such
            ' as "A", throws ArgumentOutOfRangeException.
            Return Name.Substring(0, 2)
        End Get
    End Property

    Public Property ControlRev() As String
        Get
            Return m_Rev
        End Get
        Set(ByVal value As String)
            m_Rev = value
        End Set
    End Property

    Public Property ControlType() As String
        Get
            Return m_Type
        End Get
        Set(ByVal value As String)
            m_Type = value
        End Set
    End Property

    Public Property Voltage() As String
        Get
            Return m_Volts
        End Get
        Set(ByVal value As String)
            m_Volts = value
        End Set
    End Property

    Public Property MechByte() As String
        Get
            Return m_Mech
        End Get
        Set(ByVal value As String)
            m_Mech = value
        End Set
    End Property

    ''' <summary>
    ''' Each column is copied only when its text is non-empty. A DBNull converts to an empty string,
    ''' so missing values keep the defaults. The row must have all four named columns or the lookup
    ''' throws.
    ''' </summary>
    Public Sub New(ByVal row As DataRow)
        If Not String.IsNullOrEmpty(row("Group").ToString) Then Name = row("Group").ToString
        If Not String.IsNullOrEmpty(row("CtrlRev").ToString) Then ControlRev = row("CtrlRev").ToString
        If Not String.IsNullOrEmpty(row("CtrlType").ToString) Then ControlType = row("CtrlType").ToString
        If Not String.IsNullOrEmpty(row("Voltage").ToString) Then Voltage = row("Voltage").ToString
    End Sub
End Class


''' <summary>
''' A dictionary of groups keyed by group name, filled from an XML file that a DataSet reads into a
''' table named dtGroupLookup.
''' </summary>
Public Class ECM_Groups
    Inherits Dictionary(Of String, ECM_Group)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when the file exists and every row was read. The dictionary is cleared
    ''' first, and any exception is caught and reported only as False, so a failed load may leave
    ''' behind the rows added before the failure.
    ''' </summary>
    Public Function Load(ByVal fileName As String) As Boolean
        Dim result As Boolean = False
        Try
            Clear()
            Dim groupFile As New FileInfo(fileName)
            If Not groupFile.Exists Then Return False
            Dim dsGroups As New DataSet
            Dim reader As New Xml.XmlTextReader(fileName)
            ' External resolution is switched off on the reader the DataSet reads from.
            reader.XmlResolver = Nothing
            dsGroups.ReadXml(reader)
            reader.Close()

            ' If the file has no dtGroupLookup table, Tables returns Nothing, and the resulting
            ' exception makes Load return False.
            For Each row As DataRow In dsGroups.Tables("dtGroupLookup").Rows
                Dim newGroup As New ECM_Group(row)
                ' Duplicate names keep the first row seen; later rows with the same name are
                ' dropped.
                If Not ContainsKey(newGroup.Name) Then Add(newGroup.Name, newGroup)
            Next
            result = True
        Catch ex As Exception
        End Try

        Return result
    End Function
End Class
