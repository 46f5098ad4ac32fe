' Stand-in for the ComponentOne barcode controls C1.Win.C1BarCode.C1BarCode and
' C1.Win.C1BarCode.C1QRCode, which cannot be had. Only the members the label code calls are here.
' The barcodes are real: ZXing.Net encodes Code 39, Code 93, Code 128, Codabar, EAN-13, EAN-8 and
' QR; Industrial 2 of 5 and PostNet, which ZXing does not write, are encoded here from their
' specifications.
Imports System.Drawing.Imaging
Imports System.IO
Imports ZXing
Imports ZXing.Common
Imports ZXing.QrCode

Namespace C1.Win.C1BarCode

    Public Enum CodeTypeEnum
        Code39
        Code93
        Code128
        Code2of5Industrial
        CodabarSimple
        PostNet
        EAN13
        EAN8
    End Enum

    ''' <summary>
    ''' A linear barcode of CodeType holding Text. ShowText writes the text under the bars.
    ''' </summary>
    Public Class C1BarCode
        Inherits Control

        Private Const ModulePx As Integer = 2
        Private Const QuietModules As Integer = 10
        Private Const BarHeight As Integer = 50

        ' Industrial 2 of 5: the five bars of each digit, 1 = wide. Spaces are all narrow.
        Private Shared ReadOnly TwoOfFive() As String = {"00110", "10001", "01001", "11000", "00101", "10100", "01100", "00011", "10010", "01010"}
        ' PostNet: the five bars of each digit, 1 = full height, 0 = half height.
        Private Shared ReadOnly PostNetBars() As String = {"11000", "00011", "00101", "00110", "01001", "01010", "01100", "10001", "10010", "10100"}

        Public Property CodeType As CodeTypeEnum = CodeTypeEnum.Code39
        Public Property ShowText As Boolean = True

        ''' <summary>
        ''' Draws the barcode and returns it as an image of the given format. Text the symbology
        ''' cannot encode throws.
        ''' </summary>
        Public Function GetImage(ByVal format As ImageFormat) As Image
            Dim bmp As Bitmap
            Select Case CodeType
                Case CodeTypeEnum.Code2of5Industrial
                    ' Start (wide, wide, narrow bar), the digits, stop (wide, narrow, wide bar);
                    ' widths are in modules, bars and spaces alternating, wide = 3.
                    Dim widths As String = "313111"
                    For Each d As Integer In Digits(Text)
                        For Each wide As Char In TwoOfFive(d)
                            widths &= If(wide = "1"c, "31", "11")
                        Next
                    Next
                    bmp = DrawBars(widths & "31113", Nothing)
                Case CodeTypeEnum.PostNet
                    ' Frame bar, the digits, the check digit that brings the sum to a multiple of
                    ' 10, frame bar; all bars and spaces one module wide.
                    Dim ds As List(Of Integer) = Digits(Text)
                    Dim sum As Integer = 0
                    For Each d As Integer In ds
                        sum += d
                    Next
                    ds.Add((10 - sum Mod 10) Mod 10)
                    Dim tall As String = "1"
                    For Each d As Integer In ds
                        tall &= PostNetBars(d)
                    Next
                    tall &= "1"
                    bmp = DrawBars(New String("1"c, tall.Length * 2 - 1), tall)
                Case Else
                    Dim formats() As BarcodeFormat = {BarcodeFormat.CODE_39, BarcodeFormat.CODE_93, BarcodeFormat.CODE_128, Nothing, BarcodeFormat.CODABAR, Nothing, BarcodeFormat.EAN_13, BarcodeFormat.EAN_8}
                    bmp = ZXingImage(formats(CodeType), Text, New EncodingOptions With {.Height = BarHeight, .Margin = QuietModules, .PureBarcode = Not ShowText}, ModulePx)
            End Select
            Return InFormat(bmp, format)
        End Function

        Private Shared Function Digits(ByVal text As String) As List(Of Integer)
            Dim ds As New List(Of Integer)
            For Each c As Char In text
                If Not Char.IsDigit(c) Then Throw New ArgumentException("Only digits can be encoded: " & text)
                ds.Add(AscW(c) - AscW("0"c))
            Next
            Return ds
        End Function

        ''' <summary>
        ''' Draws bars and spaces alternating, starting with a bar, each the given number of modules
        ''' wide. Where tall is given, a bar whose flag is 0 is half height, standing on the baseline.
        ''' </summary>
        Private Function DrawBars(ByVal widths As String, ByVal tall As String) As Bitmap
            Dim modules As Integer = 2 * QuietModules
            For Each w As Char In widths
                modules += AscW(w) - AscW("0"c)
            Next
            Dim textHeight As Integer = If(ShowText, Font.Height, 0)
            Dim bmp As New Bitmap(modules * ModulePx, BarHeight + textHeight)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Dim x As Integer = QuietModules * ModulePx
                For i As Integer = 0 To widths.Length - 1
                    Dim w As Integer = (AscW(widths(i)) - AscW("0"c)) * ModulePx
                    If i Mod 2 = 0 Then
                        Dim h As Integer = If(tall IsNot Nothing AndAlso tall(i \ 2) = "0"c, BarHeight \ 2, BarHeight)
                        g.FillRectangle(Brushes.Black, x, BarHeight - h, w, h)
                    End If
                    x += w
                Next
                If ShowText Then TextRenderer.DrawText(g, Text, Font, New Rectangle(0, BarHeight, bmp.Width, textHeight), Color.Black, Color.White)
            End Using
            Return bmp
        End Function
    End Class

    ''' <summary>
    ''' A QR code holding Text. CodeVersion 0 picks the smallest version that fits.
    ''' </summary>
    Public Class C1QRCode
        Inherits Control

        Public Property CodeVersion As Integer = 0

        Public Function GetImage(ByVal format As ImageFormat) As Image
            Dim options As New QrCodeEncodingOptions With {.Margin = 4}
            If CodeVersion > 0 Then options.QrVersion = CodeVersion
            Return InFormat(ZXingImage(BarcodeFormat.QR_CODE, Text, options, 4), format)
        End Function
    End Class

    Friend Module Rendering
        ''' <summary>
        ''' Encodes text with ZXing and draws it with each module the given number of pixels wide.
        ''' </summary>
        Friend Function ZXingImage(ByVal format As BarcodeFormat, ByVal text As String, ByVal options As EncodingOptions, ByVal modulePx As Integer) As Bitmap
            Dim writer As New BarcodeWriter With {.Format = format, .Options = options}
            Dim matrix As BitMatrix = writer.Encode(text)
            options.Width = matrix.Width * modulePx
            If options.Height = 0 Then options.Height = matrix.Height * modulePx
            Return writer.Write(text)
        End Function

        Friend Function InFormat(ByVal bmp As Bitmap, ByVal format As ImageFormat) As Image
            Dim ms As New MemoryStream()
            bmp.Save(ms, format)
            bmp.Dispose()
            ms.Position = 0
            Return Image.FromStream(ms)
        End Function
    End Module

End Namespace
