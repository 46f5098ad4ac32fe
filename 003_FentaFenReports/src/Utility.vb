Imports System.IO

''' <summary>
''' Helpers shared by the designer and the shapes.
''' </summary>
Public Class Utility

    ''' <summary>
    ''' The same rectangle with a positive width and height, as a drag up or left gives.
    ''' </summary>
    Public Shared Function NormalizeRectangle(ByVal r As Rectangle) As Rectangle
        Return Rectangle.FromLTRB(Math.Min(r.Left, r.Right), Math.Min(r.Top, r.Bottom), Math.Max(r.Left, r.Right), Math.Max(r.Top, r.Bottom))
    End Function

    ''' <summary>
    ''' The image as Base64 of its PNG bytes; Nothing for no image.
    ''' </summary>
    Public Shared Function ImageToBase64(ByVal image As Bitmap) As String
        If image Is Nothing Then Return Nothing
        Using ms As New MemoryStream()
            image.Save(ms, Imaging.ImageFormat.Png)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' The image held in Base64 text; Nothing for empty text. Text that is not Base64 of an image
    ''' throws.
    ''' </summary>
    Public Shared Function ImageFromBase64(ByVal base64 As String) As Bitmap
        If String.IsNullOrEmpty(base64) Then Return Nothing
        Using ms As New MemoryStream(Convert.FromBase64String(base64))
            Using img As Image = Image.FromStream(ms)
                Return New Bitmap(img)
            End Using
        End Using
    End Function

End Class
