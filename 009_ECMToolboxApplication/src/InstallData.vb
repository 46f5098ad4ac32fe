Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The usage records of this installation, one LicenseData per licence file name, kept in the
''' setting INSTALL_DATA. Stored as the XML of this class, encrypted by ECM_Logger.Encryption
''' (Base64 of IV and cipher text).
''' </summary>
Public Class InstallData

    Public Property Licenses As New List(Of LicenseData)

    ''' <summary>
    ''' Reads the setting's text back. Returns Nothing when the text cannot be decrypted or is not
    ''' install data.
    ''' </summary>
    Public Shared Function DecryptAndDeserialize(ByVal data As String) As InstallData
        Try
            Using reader As New StringReader(ECM_Logger.Encryption.DecryptString(data))
                Return CType(New XmlSerializer(GetType(InstallData)).Deserialize(reader), InstallData)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function SerializeAndEncrypt(ByVal data As InstallData) As String
        Using writer As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(InstallData))
            serializer.Serialize(writer, data)
            Return ECM_Logger.Encryption.EncryptString(writer.ToString())
        End Using
    End Function

End Class
