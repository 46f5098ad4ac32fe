' Holds one application, made of motor-program models plus header data, and converts it to and
' from an XML file whose root is <application>. Load first lets ECM_Application_Info read the
' header and the motor-program summaries. It then builds one ECM_Model per <motorProgram> element
' and writes its values to EE. GetXML goes the other way: it reads each model back from EE, then
' builds the text with XDocument for product types listed in SupportsNewXMLMethod, or as a
' hand-assembled string for all others. Save and SaveXML write that text and set IsValidApp back
' to True only after the write succeeds.
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports SyvaRa.SystemTools
''' <summary>
''' Save, SaveXML and Load each clear IsValidApp before doing any work and set it again as their
''' last step, so it reads False after any of them throws partway through.
''' </summary>
Public Class ECM_Application
    ''' <summary>
    ''' Handed to NewModel for every model that Load creates.
    ''' </summary>
    Private m_MapPath As String = ""
    Public Property MMapPath() As String
        Get
            Return m_MapPath
        End Get
        Set(ByVal Value As String)
            m_MapPath = Value
        End Set
    End Property

    Private m_info As New ECM_Application_Info()
    Public Property Info() As ECM_Application_Info
        Get
            Return m_info
        End Get
        Set(ByVal value As ECM_Application_Info)
            m_info = value
        End Set
    End Property

    Private m_models As New ECM_Models
    Public Property Models() As ECM_Models
        Get
            Return m_models
        End Get
        Set(ByVal value As ECM_Models)
            m_models = value
        End Set
    End Property
    Private m_IsValidApp As Boolean
    Public Property IsValidApp() As Boolean
        Get
            Return m_IsValidApp
        End Get
        Set(ByVal Value As Boolean)
            m_IsValidApp = Value
        End Set
    End Property
    Public Shared AppLegacyFileType As String = "X13_Application"
    Public Shared AppFileType As String = "ECM_Application"

    Public Sub New(Optional ByVal MapPath As String = "")
        MMapPath = MapPath
    End Sub

    ''' <summary>
    ''' Appends one element line to strXML in place, indented by IndentSpaces blanks, with the value
    ''' escaped by SecurityElement.Escape; e.g. ("filter", "", 2) appends "  &lt;filter /&gt;" plus
    ''' CR LF, and ("notes", "a&lt;b", 0) appends "&lt;notes&gt;a&amp;lt;b&lt;/notes&gt;".
    ''' </summary>
    Private Sub XMLLine(ByRef strXML As String, ByVal pName As String, ByVal pValue As String, Optional ByVal IndentSpaces As Short = 0)
        Dim i As Short
        For i = 0 To IndentSpaces - 1
            strXML = strXML & " "
        Next
        If pValue <> "" Then
            strXML = strXML & "<" & pName & ">" & System.Security.SecurityElement.Escape(pValue) & "</" & pName & ">" & ControlChars.CrLf
        Else
             strXML = strXML & "<" & pName & " />" & ControlChars.CrLf
        End If
    End Sub

    ''' <summary>
    ''' Product types whose XML is built with XDocument in GetXML; every other type goes through
    ''' GetXML_Original.
    ''' </summary>
    Private SupportsNewXMLMethod As IEnumerable(Of UserMemory.ProductTypes) = {UserMemory.ProductTypes.SYMAX_I56}

    ''' <summary>
    ''' Builds a string of XML representing the Model object
    ''' </summary>
    ''' <param name="MotorProgramName">Motor program name.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetXML(Optional ByVal MotorProgramName As String = "") As String

        ' Info.MotorProductType is a string, so it is parsed before the enum conversion, and a
        ' non-numeric value takes the original path.
        Dim ProductTypeInt As Integer = -1
        ' Besides being numeric, the value must map to a member of SupportsNewXMLMethod; any other
        ' number, such as the legacy default "7", takes the string-built path.
        If Integer.TryParse(Info.MotorProductType, ProductTypeInt) AndAlso SupportsNewXMLMethod.Contains(CType(ProductTypeInt, UserMemory.ProductTypes)) Then

            ' This path has no fallback to m_info.SchemaVersion, so Integer.Parse throws when the
            ' compiler returns Nothing or non-numeric text for this product type.
            Dim SchemaVersion As Integer = Integer.Parse(ECM_ModelFileCompiler.SchemaVersion(Info.MotorProductType))

            ' Unlike GetXML_Original, customer is taken only from the compiler and both customer
            ' and RMP are always encoded, whatever the schema version; XElement escapes the
            ' element values itself.
            Dim xml = New XDocument(New XDeclaration("1.0", "utf-8", "yes"),
                                     New XElement("application",
                                                  New XElement("TBVer", Globals.GetApplicationVersion.ToString(4)),
                                                  New XElement("filter", m_info.PlantFilter.ToLower()),
                                                  New XElement("appNotes", m_info.Notes),
                                                  New XElement("SchemaVer", SchemaVersion),
                                                  New XElement("customer", UserMemory.Encode(ECM_ModelFileCompiler.Customer)),
                                                  New XElement("RMP", UserMemory.Encode(m_info.CustomerID)),
                                                  New XElement("MotorProductType", Info.MotorProductType),
                                                  New XElement("motorPrograms")))
            ' Each model is refreshed from EE before it is serialized and is numbered by its own
            ' ID, whereas the string path numbers models by their position in m_models.
            For Each mdl As ECM_Model In m_models
                mdl.ReadFromEE()
                xml.Element("application").Element("motorPrograms").Add(mdl.GetMotorProgramXML(mdl.ID, SchemaVersion, MotorProgramName, 0))
            Next

            ' XDocument.ToString leaves out the declaration, so it is prepended by hand, separated
            ' from the root element by CR LF.
            Return xml.Declaration.ToString & ControlChars.Cr & ControlChars.Lf & xml.ToString
        Else
            Return GetXML_Original(MotorProgramName)
        End If

    End Function

    ''' <summary>
    ''' Builds the XML by string concatenation, using XMLLine for each header element and each
    ''' model's own GetXML for the program entries; children are indented two spaces, and model
    ''' content four.
    ''' </summary>
    Private Function GetXML_Original(Optional ByVal MotorProgramName As String = "") As String
        Dim strXML As String = String.Empty
        Dim MotorProductType As UserMemory.ProductTypes
        Dim mdl As ECM_Model, index As Short
        Dim IndentSpaces As Short = 2

        strXML = strXML & "<?xml version=" & ControlChars.Quote & "1.0" & ControlChars.Quote & "?>" & ControlChars.CrLf
        strXML = strXML & "<application>" & ControlChars.CrLf

        XMLLine(strXML, "TBVer", Globals.GetApplicationVersion.ToString(4), IndentSpaces)
        XMLLine(strXML, "filter", m_info.PlantFilter.ToLower, IndentSpaces)
        XMLLine(strXML, "appNotes", m_info.Notes, IndentSpaces)


        Dim SchemaVersion As Integer
        ' A schema version from the compiler takes precedence over the one read from the file;
        ' whichever is used must be numeric, or Integer.Parse throws.
        If Not ECM_ModelFileCompiler.SchemaVersion(Info.MotorProductType) Is Nothing Then
            XMLLine(strXML, "SchemaVer", ECM_ModelFileCompiler.SchemaVersion(Info.MotorProductType), IndentSpaces)
            SchemaVersion = Integer.Parse(ECM_ModelFileCompiler.SchemaVersion(Info.MotorProductType))
        Else
            XMLLine(strXML, "SchemaVer", m_info.SchemaVersion, IndentSpaces)
            SchemaVersion = Integer.Parse(m_info.SchemaVersion)
        End If

        ' The compiler's customer wins over the stored one, and the schema version decides the
        ' form: at 6 the name is written as plain text, at 7 or above it goes through
        ' UserMemory.Encode, which matches ECM_Application_Info.Load decoding customer only at 7
        ' and above.
        If ECM_ModelFileCompiler.Customer IsNot Nothing Then
            If SchemaVersion < 7 Then
                XMLLine(strXML, "customer", ECM_ModelFileCompiler.Customer, IndentSpaces)
            Else
                XMLLine(strXML, "customer", UserMemory.Encode(ECM_ModelFileCompiler.Customer), IndentSpaces)
            End If
        Else
            If SchemaVersion < 7 Then
                XMLLine(strXML, "customer", m_info.Customer, IndentSpaces)
            Else
                XMLLine(strXML, "customer", UserMemory.Encode(m_info.Customer), IndentSpaces)
            End If
        End If
        ' RMP follows the same threshold of 7; ECM_Application_Info.Load does not decode it back,
        ' so the property keeps the stored form.
        If SchemaVersion < 7 Then
            XMLLine(strXML, "RMP", m_info.CustomerID, IndentSpaces)
        Else
            XMLLine(strXML, "RMP", UserMemory.Encode(m_info.CustomerID), IndentSpaces)
        End If
        Dim MotorProductTypeInt As Integer = -1 'Temp value throwaway
        ' When the text is not numeric, MotorProductType keeps the enum's zero default, and "0" is
        ' written below.
        If Integer.TryParse(Info.MotorProductType, MotorProductTypeInt) Then MotorProductType = CType(MotorProductTypeInt, UserMemory.ProductTypes)

        If MotorProductType = UserMemory.ProductTypes.X13 Then ' fix for new product code for X13, for backward compatibility
            XMLLine(strXML, "MotorProductType", Convert.ToString(CInt(UserMemory.ProductTypes.X13)), IndentSpaces)
        Else
            XMLLine(strXML, "MotorProductType", Convert.ToString(CInt(MotorProductType)), IndentSpaces)
        End If

        strXML = strXML & "  <motorPrograms>" & ControlChars.CrLf
        ' write the only line if deleted

        If m_info.SchemaVersion <> "Deleted" Then
            ' Skipped when m_info.SchemaVersion is the text "Deleted", leaving an empty
            ' <motorPrograms> element; otherwise models are renumbered 0, 1, 2… by list position.
            For index = 0 To Convert.ToInt16(m_models.Count) - 1
                mdl = CType(m_models.Item(index), ECM_Model)
                mdl.ReadFromEE()
                strXML = strXML & mdl.GetXML(index, SchemaVersion, MotorProgramName, CShort(IndentSpaces + 2))
            Next
        End If


        strXML = strXML & "  </motorPrograms>" & ControlChars.CrLf
        strXML = strXML & "</application>" & ControlChars.CrLf

        Return strXML
    End Function

    ''' <summary>
    ''' Writes GetXML's output to strPath, optionally putting strNewGUID in place of the GUID found
    ''' in that output; the writer is closed in Finally even when generation fails.
    ''' </summary>
    Public Sub Save(ByVal strPath As String, Optional ByVal MotorProgramName As String = "", Optional ByVal strNewGUID As String = "")
        Dim strXML As String = String.Empty
        ' Opening the writer creates the file at strPath, or truncates an existing one, before any
        ' XML is generated.
        Dim sw As New StreamWriter(strPath)
        Try

        m_IsValidApp = False


        strXML = GetXML(MotorProgramName)

        ' override guid if there is a new one specified
        If Not String.IsNullOrEmpty(strNewGUID) Then
            ' Takes the text between the first <guid> and </guid>; e.g. for "<guid>abc</guid>"
            ' starting at 10, the start is 16 and the length is 19 − 16 = 3, giving "abc".
            Dim guid As String = strXML.Substring(strXML.IndexOf("<guid>") + 6, strXML.IndexOf("</guid>") - (strXML.IndexOf("<guid>") + 6))
            ' Replace swaps every occurrence of the old GUID text anywhere in the XML, not only
            ' the one inside <guid>.
            strXML = strXML.Replace(guid, strNewGUID)
        End If

        sw.Write(strXML)

        m_IsValidApp = True

        Finally
            sw.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Writes caller-supplied XML unchanged; MotorProgramName is not used by this method.
    ''' </summary>
    Public Sub SaveXML(ByVal strPath As String, ByVal XMLString As String, Optional ByVal MotorProgramName As String = "")
        Dim sw As StreamWriter
        sw = New StreamWriter(strPath)
        Try
            m_IsValidApp = False
            ' The flag is True only once Write and Close have returned. An error while closing is
            ' reported as a failed save.
            sw.Write(XMLString)
            sw.Close()
            m_IsValidApp = True
        Catch exc As Exception
            ' Folds the original message and stack trace into the text of a new general Exception,
            ' so callers see one exception type for any failure.
            Throw New Exception("Save failed. " & ControlChars.NewLine & exc.Message & ControlChars.NewLine & exc.StackTrace)
        Finally
            ' Repeats Close so the file is released when Write throws; an error from this second
            ' close is swallowed.
            Try
                sw.Close()
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Clears nothing first: the loaded models are appended to whatever m_models already holds.
    ''' </summary>
    Public Sub Load(ByVal strPath As String, ByVal plantFilter As String)

        Dim oAppNode As XElement = Nothing
        Dim oMotorPrograms As XElement

        m_IsValidApp = False

        ' Fills the header fields that the loop below reads, including the default product type
        ' and the decoded customer.
        m_info.Load(strPath, plantFilter)

        oAppNode = XDocument.Load(strPath).Element("application")

        ' Unlike the exact match in ECM_Application_Info.Load, models are loaded when the stored
        ' filter merely contains plantFilter, ignoring case; e.g. stored "North,South" with the
        ' filter "south" passes, because InStr returns a position greater than zero.
        If oAppNode IsNot Nothing Then

            'if no plant filter we always want to consider the values
            If plantFilter = String.Empty OrElse InStr(m_info.PlantFilter.ToLower(), plantFilter.ToLower()) Then

                If oAppNode.Element("motorPrograms") IsNot Nothing Then
                    oMotorPrograms = oAppNode.Element("motorPrograms")

                    If oMotorPrograms.Elements("motorProgram") IsNot Nothing Then
                        For Each oMotorProgram As XElement In oMotorPrograms.Elements("motorProgram")
                            ' Each model is created for the file's product type, then given the
                            ' customer, id and name before its program node is loaded.
                            Dim mdl As ECM_Model = NewModel(m_info.MotorProductType, MMapPath)
                            mdl.Customer = m_info.Customer
                            ' Automatic GUID updates stay off while the program is parsed,
                            ' adjusted by FixOpMode and written with WriteToEE, in that order, and
                            ' are switched back on only afterwards.
                            mdl.EE.GUIDAutoUpdateAllowed = False
                            ' Byte.Parse throws for ids outside 0–255, and a missing id or name
                            ' attribute causes a NullReferenceException.
                            mdl.ID = Byte.Parse(oMotorProgram.Attribute("id").Value.Trim)
                            mdl.MdlName = oMotorProgram.Attribute("name").Value.Trim
                            ' LoadProgramNode takes an XmlDocument node, so the LINQ element is
                            ' copied across through its reader.
                            Dim subProgramDoc As New XmlDocument()
                            subProgramDoc.Load(oMotorProgram.CreateReader())
                            mdl.LoadProgramNode(subProgramDoc.DocumentElement, m_info.SchemaVersion)
                            FixOpMode(mdl, m_info.MotorProductType)
                            mdl.WriteToEE()
                            mdl.EE.GUIDAutoUpdateAllowed = True
                            m_models.Add(mdl)
                        Next
                    End If

                End If
                oMotorPrograms = Nothing
            End If

        End If
        oAppNode = Nothing
        ' Also reached when the root element is missing or the filter does not match; in those
        ' cases no models are added.
        m_IsValidApp = True
    End Sub

End Class

''' <summary>
''' An untyped ArrayList, so any object can be added and items must be cast on retrieval.
''' </summary>
Public Class ECM_Applications
    Inherits System.Collections.ArrayList
End Class

''' <summary>
''' Header of one application file plus a summary of each of its motor programs; it is filled by
''' Load without building full models.
''' </summary>
Public Class ECM_Application_Info
    Private m_plantfilter As String = ""
    Private m_schemaversion As String = ""
    Private m_MotorProductType As String = ""
    Private m_Notes As String = ""
    Private m_customer As String = ""
    Private m_AppName As String = ""
    Private m_appfile As String = ""
    ''' <summary>
    ''' Receives one ECM_Model_Info per &lt;motorProgram&gt; on every Load and is never cleared, so
    ''' repeated loads accumulate entries.
    ''' </summary>
    Private m_ModelInfos As New ECM_Model_Infos
    Private m_customerID As String = ""
    Public Property FileSpec() As String
        Get
            Return m_appfile
        End Get
        Set(ByVal Value As String)
            m_appfile = Value
        End Set
    End Property
    Public Property PlantFilter() As String
        Get
            Return m_plantFilter
        End Get
        Set(ByVal Value As String)
            m_plantFilter = Value
        End Set
    End Property
    Public Property SchemaVersion() As String
        Get
            Return m_schemaversion
        End Get
        Set(ByVal Value As String)
            m_schemaversion = Value
        End Set
    End Property
    Public Property MotorProductType() As String
        Get
            Return m_motorproducttype
        End Get
        Set(ByVal Value As String)
            m_motorproducttype = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal Value As String)
            m_Notes = Value
        End Set
    End Property

    Public Property Customer() As String
        Get
            Return m_customer
        End Get
        Set(ByVal Value As String)
            m_customer = Value
        End Set
    End Property

    Public Property CustomerID() As String
        Get
            Return m_customerID
        End Get
        Set(ByVal Value As String)
            m_customerID = Value
        End Set
    End Property

    Public Property AppName() As String
        Get
            Return m_AppName
        End Get
        Set(ByVal value As String)
            m_AppName = value
        End Set
    End Property


    Public ReadOnly Property ModelInfos() As ECM_Model_Infos
        Get
            Return m_ModelInfos
        End Get
    End Property

    ''' <summary>
    ''' Always fills the header and model summaries when the root exists; the Boolean only tells
    ''' whether the caller may show this application.
    ''' </summary>
    Public Function Load(ByVal strFile As String, ByVal strPlantFilter As String) As Boolean
        Dim oAppNode As XElement = Nothing
        Dim oMotorProgram As XElement
        Dim oMotorPrograms As XElement
        Dim mdlInfo As ECM_Model_Info


        oAppNode = XDocument.Load(strFile).Element("application")

        If oAppNode IsNot Nothing Then
            m_AppName = Path.GetFileNameWithoutExtension(strFile)
            m_appfile = strFile

            ' Each missing header element becomes an empty string, and every present value is
            ' trimmed.
            m_plantfilter = If(oAppNode.Element("filter") Is Nothing, "", oAppNode.Element("filter").Value.Trim)
            m_Notes = If(oAppNode.Element("appNotes") Is Nothing, "", oAppNode.Element("appNotes").Value.Trim)
            m_schemaversion = If(oAppNode.Element("SchemaVer") Is Nothing, "", oAppNode.Element("SchemaVer").Value.Trim)
            m_customer = If(oAppNode.Element("customer") Is Nothing, "", oAppNode.Element("customer").Value.Trim)
            m_customerID = If(oAppNode.Element("RMP") Is Nothing, "", oAppNode.Element("RMP").Value.Trim)
            m_MotorProductType = If(oAppNode.Element("MotorProductType") Is Nothing, "", oAppNode.Element("MotorProductType").Value.Trim)

            mdlInfo = New ECM_Model_Info

            If oAppNode.Element("motorPrograms") IsNot Nothing Then
                oMotorPrograms = oAppNode.Element("motorPrograms")
                If oMotorPrograms.Elements("motorProgram") IsNot Nothing Then
                    For Each oMotorProgram In oMotorPrograms.Elements("motorProgram")

                        mdlInfo.MdlName = If(oMotorProgram.Attribute("name") Is Nothing, "", oMotorProgram.Attribute("name").Value.Trim)
                        ' Enum.Parse throws when the text is not a PubState name.
                        mdlInfo.PubStatus = If(oMotorProgram.Element("publicationStatus") IsNot Nothing, [Enum].Parse(GetType(ECM_Model.PubState), oMotorProgram.Element("publicationStatus").Value.Trim), "")
                        mdlInfo.EditedBy = If(oMotorProgram.Element("editedBy") Is Nothing, "", oMotorProgram.Element("editedBy").Value.Trim)
                        If oMotorProgram.Element("lastEdited") Is Nothing Then
                            mdlInfo.LastEdited = Nothing
                        Else
                            ' LastEdited ends up Nothing both when the element is missing and when
                            ' ParseToDateTime reports failure.
                            If Not ECM_Model.ParseToDateTime(oMotorProgram.Element("lastEdited").Value.Trim, mdlInfo.LastEdited) Then
                                mdlInfo.LastEdited = Nothing
                            End If
                        End If
                        mdlInfo.Notes = If(oMotorProgram.Element("notes") Is Nothing, "", oMotorProgram.Element("notes").Value.Trim)
                        mdlInfo.OEMPartNumber = If(oMotorProgram.Element("oemprtnbr") Is Nothing, "", oMotorProgram.Element("oemprtnbr").Value.Trim)
                        mdlInfo.RPartNumber = If(oMotorProgram.Element("rpnbr") Is Nothing, "", oMotorProgram.Element("rpnbr").Value.Trim)
                        ' A fresh ECM_Model_Info is created after each Add, so every list entry is
                        ' a separate object.
                        m_ModelInfos.Add(mdlInfo)
                        mdlInfo = Nothing
                        mdlInfo = New ECM_Model_Info
                    Next
                End If
            End If
            oMotorPrograms = Nothing
            mdlInfo = Nothing
        End If
        oAppNode = Nothing

        ' A non-numeric schema version makes Integer.Parse throw here, after the fields are
        ' already set.
        If m_schemaversion <> "" AndAlso Integer.Parse(m_schemaversion) >= 7 Then
            m_customer = UserMemory.Decode(m_customer)
        End If

        If m_MotorProductType = "" Then 'legacy values
            m_MotorProductType = "7" ' testboat
        End If

        ' Returns True only when the filter is empty or matches exactly (ignoring case), the
        ' customer and schema version are both non-empty, and either one of the compiler's two
        ' flags is set or the customer equals the compiler's customer or one of its
        ' AlternativeNames.
        If strPlantFilter Is Nothing OrElse strPlantFilter = "" OrElse m_plantfilter.ToLower = strPlantFilter.ToLower Then
            If m_customer.Length > 0 And m_schemaversion.Length > 0 Then
                ' ZALVOLOR users should be able to see all apps
                If ECM_ModelFileCompiler.ForeignProgramAllowed Or ECM_ModelFileCompiler.ZALVOLORUser Then
                    Return True
                Else
                    If ECM_ModelFileCompiler.Customer Is Nothing Or m_customer Is Nothing Then
                        Return False
                    End If
                    ' AlternativeNames is searched with the lower-cased customer, so only
                    ' lower-case entries there can match.
                    If m_customer.ToLower = ECM_ModelFileCompiler.Customer.ToLower OrElse ECM_ModelFileCompiler.AlternativeNames.Contains(m_customer.ToLower) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function


End Class

''' <summary>
''' Sorts ECM_Application_Info objects by AppName with String.Compare; any other object type makes
''' the cast throw InvalidCastException.
''' </summary>
Public Class ECM_Application_Info_Comparer
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim left As ECM_Application_Info = CType(x, ECM_Application_Info) 'AppName
        Dim right As ECM_Application_Info = CType(y, ECM_Application_Info) 'AppName
        Return String.Compare(left.AppName, right.AppName)
    End Function
End Class
Public Class ECM_Application_Infos
    Inherits System.Collections.ArrayList
End Class
