Imports System.Text

Namespace Global.FentaFen.Application

    Public Class Utility

        ''' <summary>
        ''' The text as Base64 of its UTF-8 bytes, the form a label definition is stored in when
        ''' it is written to a file.
        ''' </summary>
        Public Shared Function Encode(ByVal text As String) As String
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(text))
        End Function

    End Class

End Namespace
