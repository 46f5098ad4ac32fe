''' <summary>
''' Named configuration sections of key/value settings, kept in one XML file beside the
''' application's configuration file ("&lt;config file&gt;.sections.xml"):
''' &lt;configuration&gt;&lt;Initialization&gt;&lt;add key="..." value="..."/&gt;&lt;/Initialization&gt;&lt;/configuration&gt;.
''' Read returns a section as a Hashtable (empty when the section is not there); Write stores a
''' table back into the section it was read from.
''' </summary>
Public NotInheritable Class ConfigurationManager

    Private Shared ReadOnly m_sections As New Dictionary(Of Hashtable, String)

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property SectionsFile() As String
        Get
            Return AppDomain.CurrentDomain.SetupInformation.ConfigurationFile & ".sections.xml"
        End Get
    End Property

    Public Shared Function Read(ByVal sectionName As String) As Object
        Dim table As New Hashtable
        If File.Exists(SectionsFile) Then
            Dim doc As New XmlDocument
            doc.Load(SectionsFile)
            Dim section As XmlNode = doc.DocumentElement.SelectSingleNode(sectionName)
            If section IsNot Nothing Then
                For Each item As XmlNode In section.SelectNodes("add")
                    table(item.Attributes("key").Value) = item.Attributes("value").Value
                Next
            End If
        End If
        SyncLock m_sections
            m_sections(table) = sectionName
        End SyncLock
        Return table
    End Function

    Public Shared Sub Write(ByVal value As Hashtable)
        Dim sectionName As String = Nothing
        SyncLock m_sections
            If Not m_sections.TryGetValue(value, sectionName) Then
                Throw New ArgumentException("The table was not read from a configuration section.", "value")
            End If
        End SyncLock

        Dim doc As New XmlDocument
        If File.Exists(SectionsFile) Then
            doc.Load(SectionsFile)
        Else
            doc.AppendChild(doc.CreateElement("configuration"))
        End If
        Dim section As XmlNode = doc.DocumentElement.SelectSingleNode(sectionName)
        If section Is Nothing Then
            section = doc.DocumentElement.AppendChild(doc.CreateElement(sectionName))
        End If
        section.RemoveAll()
        For Each entry As DictionaryEntry In value
            Dim item As XmlElement = doc.CreateElement("add")
            item.SetAttribute("key", CStr(entry.Key))
            item.SetAttribute("value", If(entry.Value Is Nothing, "", entry.Value.ToString()))
            section.AppendChild(item)
        Next
        doc.Save(SectionsFile)
    End Sub

End Class
