' Writes the whole string to the path, replacing any existing file, and returns True only when no
' exception occurs; any failure returns False without reporting why.
Imports System.IO

Module FileSupport
    Public Function SaveTextToFile(ByVal TextData As String, ByVal FullPath As String) As Boolean
        SaveTextToFile = False
        Try
            Using writer As New StreamWriter(FullPath)
                writer.Write(TextData)
                writer.Close()
            End Using
            SaveTextToFile = True
        Catch ex As Exception
        End Try
    End Function
End Module
