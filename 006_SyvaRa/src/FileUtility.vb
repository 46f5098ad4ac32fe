' Flattens a text file into one string and writes such a string back out as lines. File2Line ends
' each line with "$" after replacing any "$" inside it with ":::::". Line2File splits on "$" and
' turns ":::::" back into "$", so both methods must use the same two markers.
Imports System.IO
Public Class FileUtility

    Private Const DELIM_CHAR As Char = "$"c
    Private Const SUBSTITUTE_STRING As String = ":::::"

    Public Shared Function File2Line(ByVal FileName As String, ByRef sErrMsg As String) As String

        Dim LineText As String

        Dim FileReader As StreamReader = Nothing
        Dim AllFile As String = ""

        Try
            sErrMsg = ""
            FileReader = File.OpenText(FileName)

            ' Peek returns -1 at end of stream, so an empty file yields "".
            Do While FileReader.Peek >= 0
                LineText = FileReader.ReadLine
                LineText = LineText.Replace(DELIM_CHAR, SUBSTITUTE_STRING)
                AllFile += LineText + CStr(DELIM_CHAR)
            Loop

            FileReader.Close()

        Catch ex As Exception
            ' Any text read before the failure is still returned, and the caller must check
            ' sErrMsg.
            sErrMsg = $"Unable to load file {FileName}: {ex.Message}"
        Finally
            If Not FileReader Is Nothing Then
                FileReader.Close()
            End If
        End Try

        Return AllFile
    End Function

    Public Shared Function Line2File(ByVal FileName As String, ByVal FlatLine As String, ByRef sErrMsg As String) As Boolean

        Line2File = True

        Dim FileWriter As StreamWriter = Nothing

        Try
            sErrMsg = ""
            FileWriter = File.CreateText(FileName)

            Dim line As String
            Dim str() As String
            ' "a$b$" splits into "a", "b" and "", and the empty last piece is dropped, so two
            ' lines are written.
            str = FlatLine.Split("$"c)
            ' An empty FlatLine splits into a single "", which this shrinks to no elements, so an
            ' empty file is written.
            If str(str.Length - 1) = "" Then ReDim Preserve str(str.Length - 2)
            For i = 0 To str.GetLength(0) - 1
                line = str(i)
                line = line.Replace(SUBSTITUTE_STRING, "$")
                FileWriter.WriteLine(line)
            Next i

            FileWriter.Close()

        Catch ex As Exception
            sErrMsg = $"Unable to write file {FileName}: {ex.Message}"
            ' The target file may already have been created or partly written.
            Line2File = False
        Finally
            If Not FileWriter Is Nothing Then
                FileWriter.Close()
            End If
        End Try

    End Function

End Class
