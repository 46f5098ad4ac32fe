' ***************************************************************************
'
' Description:  Model of the Leapfrog motor program.
'
' ***************************************************************************

Option Explicit On

Imports System.Xml

Public Class ECM_Model_Leapfrog : Inherits ECM_Model

#Region "Public"

    Public Sub New(ByVal MapPath As String)
        ' The EE constructor runs first and may already have loaded settings with an empty path,
        ' so the load with MapPath below only happens if both flags are still false after that
        ' call.
        Me.New(New UserMemoryLeapfrog(MapPath))
        If m_mptsLoaded = False AndAlso m_groupsLoaded = False Then
            LoadMPTsAndGroups(MapPath)
        End If
    End Sub

    ''' <summary>
    ''' For working with EE.  Other than working with EE data, do
    ''' not use this constructor.
    ''' </summary>
    ''' 
    Public Sub New(ByVal EE As UserMemoryLeapfrog)
        'Check if MPT settings are Loaded
        If m_mptsLoaded = False AndAlso m_groupsLoaded = False Then
            ' Called with an empty path because no map path is available when the model is built
            ' straight from existing EE data.
            LoadMPTsAndGroups("")
        End If
        m_EE = EE

    End Sub

#Region "XML"

    ''' <summary>
    ''' Creates a One line in an XML file. 
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0)
        'Declare Variables
        Dim i As Short
        'Indent Spaces
        For i = 0 To IndentSpaces - 1
            ' Indentation is counted in spaces, so an IndentSpaces of zero or less adds none.
            strXML = strXML & " "
        Next
        ' Only the value is escaped, not the tag name, so pName must already be a valid element
        ' name; for example, ("notes", "a<b", 2) appends "  <notes>a&lt;b</notes>" and a CRLF.
        strXML = strXML & "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & vbCrLf

    End Sub

    ''' <summary>
    ''' Returns the string which represents an XML  representation of
    ''' the object.
    ''' </summary>
    ''' 
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        'Declare Variables
        Dim i As Short
        Dim strXML As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim strName As String = String.Empty

        For i = 0 To IndentSpaces - 1
            strIndent &= " "
        Next


        ' Child elements are indented two spaces deeper than this opening tag and its matching
        ' closing tag.
        strXML = strIndent & "<motorProgram id=""" & ID.ToString & """ name=""" & System.Security.SecurityElement.Escape(Me.MdlName) & """>" & vbCrLf
        ' A status outside these five values writes no publicationStatus element at all.
        Select Case PublicationStatus
            Case ECM_Model.PubState.Undefined : XMLLine(strXML, "publicationStatus", "Undefined", IndentSpaces + 2)
            Case ECM_Model.PubState.Deleted : XMLLine(strXML, "publicationStatus", "Deleted", IndentSpaces + 2)
            Case ECM_Model.PubState.Published : XMLLine(strXML, "publicationStatus", "Published", IndentSpaces + 2)
            Case ECM_Model.PubState.Current : XMLLine(strXML, "publicationStatus", "Current", IndentSpaces + 2)
            Case ECM_Model.PubState.Archived : XMLLine(strXML, "publicationStatus", "Archived", IndentSpaces + 2)
        End Select
        'Try to get the user name.
        Try
            ' Falls back to "Unknown" when reading the user name throws or gives an empty string.
            strName = "" : strName = System.Environment.UserName
        Catch ex As Exception
        Finally
            'This means that the user name is unknown.
            If strName = "" Then strName = "Unknown"
        End Try


        'Handle motor program name changes in the Motor Program nodes.
        'If the ancestor ship trees names are being changed, do not update the "edit by" and the 
        'last edited information.
        If MotorProgramName <> "" And MdlName = MotorProgramName Then
            ' Only when the caller passes a name that matches this model is it stamped with the
            ' current user and time; any other save keeps the stored editor and date.
            XMLLine(strXML, "editedBy", strName, IndentSpaces + 2)
            ' Formatted with the same invariant format used below when no date is stored.
            XMLLine(strXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
        Else
            XMLLine(strXML, "editedBy", Editor, IndentSpaces + 2)
            ' A LastEdited still at the default Date counts as never set, so the current time is
            ' written in its place.
            If LastEdited <> Nothing Then
                XMLLine(strXML, "lastEdited", LastEdited, IndentSpaces + 2)
            Else
                XMLLine(strXML, "lastEdited", Now.ToString(cultureInvariant), IndentSpaces + 2)
            End If

        End If

        XMLLine(strXML, "notes", Notes, IndentSpaces + 2)
        XMLLine(strXML, "oemprtnbr", OEMPartNumber, IndentSpaces + 2)
        XMLLine(strXML, "rpnbr", RPartNumber, IndentSpaces + 2)
        ' Always written as "0"; whatever checksum was read in LoadProgramNode is not written back
        ' here.
        XMLLine(strXML, "checksum", "0", IndentSpaces + 2)
        XMLLine(strXML, "guid", Me.EE.GUID_ee.ToString, IndentSpaces + 2)
        'Add the leapfrog specific XML nodes to the XML output
        XMLLine(strXML, "cfm", UserMemory.Encode(CType(CType(EE, UserMemoryLeapfrog).CFM_Rating, System.Int32).ToString(numberFormatEnUS)), IndentSpaces + 2)
        XMLLine(strXML, "blowertype", UserMemory.Encode(CType(CType(EE, UserMemoryLeapfrog).BlowerType, System.Int32).ToString(numberFormatEnUS)), IndentSpaces + 2)
        XMLLine(strXML, "labelDesign", Me.EE.Label.EncodedReportDefinition, IndentSpaces + 2)
        XMLLine(strXML, "labelDistDesign", Me.EE.LabelDistributor.EncodedReportDefinition, IndentSpaces + 2)

        strXML &= strIndent & "</motorProgram>" & vbCrLf

        'Return the string of the XML.
        Return strXML
    End Function

    ''' <summary>
    ''' Loads the object according to the given XML node.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        ' Tag names are compared in lower case, so case is ignored, unknown elements are skipped,
        ' and a repeated element overwrites the value from an earlier one.
        For Each node As XmlNode In element.ChildNodes
            Select Case node.Name.ToLower
                Case "publicationstatus" : PublicationStatus = GetPublicationStatus(node.InnerText)
                Case "editedby" : Editor = node.InnerText
                Case "lastedited" : LastEdited = node.InnerText
                Case "notes" : Notes = node.InnerText
                Case "oemprtnbr" : OEMPartNumber = node.InnerText
                Case "rpnbr" : RPartNumber = node.InnerText
                Case "checksum" : Checksum = node.InnerText
                ' A guid text that is not in a valid Guid format makes the constructor throw and
                ' stops the load.
                Case "guid" : Me.EE.GUID_ee = New Guid(node.InnerText)
                ' A number with no matching CFMRatings member is still cast and stored without a
                ' check; blowertype below is handled the same way.
                Case "cfm" : CType(Me.EE, UserMemoryLeapfrog).CFM_Rating = CType(Convert.ToInt32(DecodeText(node.InnerText, True), numberFormatEnUS), UserMemoryLeapfrog.CFMRatings)
                Case "blowertype" : CType(Me.EE, UserMemoryLeapfrog).BlowerType = CType(Convert.ToInt32(DecodeText(node.InnerText, True), numberFormatEnUS), UserMemoryLeapfrog.BlowerTypes)
                Case "labeldesign"
                    ' Below schema 12 the stored label is decoded and rewritten before use; from
                    ' 12 on, the encoded text is stored unchanged.
                    If schemaVersion < 12 Then
                        Dim TmpReportDef = DecodeText(node.InnerText, True)
                        If TmpReportDef = "" Then
                            Me.EE.Label.EncodedReportDefinition = ""
                        Else
                            Dim TmpDoc As New XmlDocument
                            ' With no resolver, LoadXml does not fetch external resources
                            ' referenced by the decoded definition.
                            TmpDoc.XmlResolver = Nothing
                            TmpDoc.LoadXml(TmpReportDef)
                            ' Only top-level nodes of the decoded document are checked, so a
                            ' drawablepicture nested deeper gets no change.
                            For Each rdChld As XmlNode In TmpDoc.ChildNodes
                                If rdChld.Name.ToLower = "drawablepicture" Then
                                    For Each rdPicChld As XmlNode In rdChld
                                        If rdPicChld.Name.ToLower = "drawablebarcode" Then
                                            ' Every barcode except DataMatrix and QR code types
                                            ' gets PaddingLeft and PaddingRight children of 10.
                                            If Not (rdPicChld.InnerText.ToLower.Contains("datamatrix") OrElse rdPicChld.InnerText.ToLower.Contains("qrcode")) Then
                                                Dim newNode = TmpDoc.CreateElement("PaddingLeft")
                                                newNode.InnerText = 10
                                                rdPicChld.AppendChild(newNode)
                                                newNode = TmpDoc.CreateElement("PaddingRight")
                                                newNode.InnerText = 10
                                                rdPicChld.AppendChild(newNode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' The rewritten document goes into ReportDefinition rather than
                            ' EncodedReportDefinition, because it is now decoded XML.
                            Me.EE.Label.ReportDefinition = TmpDoc.OuterXml
                        End If
                    Else
                        Me.EE.Label.EncodedReportDefinition = node.InnerText
                    End If
                Case "labeldistdesign" : Me.EE.LabelDistributor.EncodedReportDefinition = node.InnerText
            End Select
        Next

    End Sub

#End Region

#Region "Overrides"

    Public Overrides ReadOnly Property MemoryMapType() As System.Int32
        Get
            ' Always reports map type 0 for this product.
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.LEAPFROG
        End Get
    End Property

    Public Overrides Sub ReadFromEE()
    End Sub

    Public Overrides Sub WriteToEE()
    End Sub

#End Region

#End Region


End Class
