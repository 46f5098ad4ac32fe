' Stand-in for the Neodynamic barcode component Neodynamic.WinControls.BarcodeProfessional, which
' cannot be had. Only the members the label code calls are here. The barcodes are real, encoded by
' ZXing.Net; the label code draws only DataMatrix through this class (its other symbologies go
' through the C1BarCode stand-in), so the others are refused here.
Imports ZXing
Imports ZXing.Common

Namespace Neodynamic.WinControls.BarcodeProfessional

    Public Enum Symbology
        Code39
        Code93
        Code128
        Industrial2of5
        CodaBar
        PostNet
        EAN13
        Ean8
        DataMatrix
    End Enum

    Public Enum Code128
        ASCII
    End Enum

    Public Class BarcodeProfessional
        Inherits System.ComponentModel.Component
        ' Kept as given; this stand-in checks no licence.
        Public Shared LicenseOwner As String = ""
        Public Shared LicenseKey As String = ""

        Public DisplayChecksum As Boolean = False
        Public DisplayStartStopChar As Boolean = False
        Public AddChecksum As Boolean = False
        Public Symbology As Symbology = Symbology.Code128
        Public Code128CharSet As Code128 = Code128.ASCII
        Public Code As String = ""
        Public DisplayCode As Boolean = True

        ''' <summary>
        ''' Draws Code in the current Symbology at the given resolution: a module is about 1/48
        ''' inch. Text the symbology cannot encode throws.
        ''' </summary>
        Public Function GetBarcodeImage(ByVal dpi As Single) As Image
            If Symbology <> Symbology.DataMatrix Then
                Throw New NotSupportedException(Symbology.ToString & " is not drawn by this stand-in.")
            End If
            Dim modulePx As Integer = Math.Max(1, CInt(dpi / 48))
            Dim options As New EncodingOptions With {.PureBarcode = Not DisplayCode}
            Dim writer As New BarcodeWriter With {.Format = BarcodeFormat.DATA_MATRIX, .Options = options}
            Dim matrix As BitMatrix = writer.Encode(Code)
            options.Width = matrix.Width * modulePx
            options.Height = matrix.Height * modulePx
            Dim bmp As Bitmap = writer.Write(Code)
            bmp.SetResolution(dpi, dpi)
            Return bmp
        End Function
    End Class

End Namespace
