' Turns a label report definition held as XML into a DrawablePicture with page settings and a list
' of drawables that can be printed, and writes a report's definition text to disk. The shared Load
' parses the XML once. A Report element supplies page size, margins and orientation from Layout, a
' default font from Font, and one picture, barcode or text drawable for each Field. A document
' without a Report element is handed whole to DrawablePicture.Deserialize instead. Lengths arrive
' in twips, are divided by 1440 to get inches for the page settings, and drawables are then placed
' by multiplying those inches by 96. Save is an instance method that writes whatever Definition
' holds and does not depend on Load.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Xml
Imports System.Text
Imports System.IO


''' <summary>
''' Holds a report's identity, metadata and XML Definition; Load is shared and works only from the
''' string passed to it, so none of these fields influence what it builds.
''' </summary>
<CLSCompliant(True)> _
Public Class Report

    ''' <summary>
    ''' Exposed only through the read-only Id property, so code outside the class cannot change it.
    ''' </summary>
    Private _Id As Integer = 0
    Public Name As String = ""
    Public Description As String = ""
    Public Definition As String
    Public ReportMode As ReportModeOption = ReportModeOption.AnyScreen
    Public ScreenId As Integer = 0
    Public CreatorUserId As Integer
    Public CreateDate As DateTime
    Public UpdateDate As DateTime
    Public LastUseDate As DateTime
    Public IsActive As Boolean = False
    ''' <summary>
    ''' Read-only from outside through CreatorUserName and ErrorMessage; Save reports failure
    ''' through its return value and does not write _ErrorMessage.
    ''' </summary>
    Private _CreatorUserName As String
    Private _ErrorMessage As String

#Region "Properties"
    Public ReadOnly Property Id As Integer
        Get
            Return _Id
        End Get

    End Property

    Public ReadOnly Property CreatorUserName As String
        Get
            Return _CreatorUserName
        End Get
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            Return _ErrorMessage
        End Get
    End Property

    Public Enum ReportModeOption
        SingleScreen
        AnyScreen
    End Enum
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns a new DrawablePicture built from xml_Definition, taking one of two paths depending
    ''' on whether the XML contains a Report element.
    ''' </summary>
    Public Shared Function Load(xml_Definition As String, report_Designer As ReportDesigner, _
                                    Optional ByVal bolPerformAdditionalBarcodeProcessing As Boolean = False) _
                                    As DrawablePicture
        ' Starts empty and is filled in place on the Report path, or replaced by the deserialized
        ' picture on the other path.
        Dim dpr As DrawablePicture = New DrawablePicture()
        Dim reportFileFound As Boolean = False

        Dim xmlDocument As XmlDocument = New XmlDocument()
        ' LoadXml throws on malformed XML, and nothing here catches it, so the exception reaches
        ' the caller before any drawable is built.
        xmlDocument.LoadXml(xml_Definition)

        ' Searches the whole document, not just the root, and takes the first match; the
        ' XmlNodeList indexer yields Nothing when there is none, which routes the call to
        ' Deserialize at the end.
        Dim reportData As XmlElement = xmlDocument.GetElementsByTagName("Report")(0)
        If reportData IsNot Nothing Then reportFileFound = True


        If reportFileFound Then

            ' Every length read from Layout and Field is divided by this, e.g. 2880 twips becomes
            ' 2.0 inches.
            Dim nTwipsPerInch As Double = CDbl(1440)
            Dim height As Double
            Dim width As Double

            Const report_Layout As String = "Layout"
            Const report_Font As String = "Font"
            Const report_Fields As String = "Fields"
            Const report_Field As String = "Field"

            ' GetElementsByTagName matches descendants at any depth and the three results are used
            ' below without a check, so a Report element must contain Layout, Font and Fields.
            Dim layout As XmlElement = reportData.GetElementsByTagName(report_Layout)(0)
            ' Takes the first Font in document order under Report, so a Field-level Font element
            ' that appears before the report-level one would be picked here.
            Dim font As XmlElement = reportData.GetElementsByTagName(report_Font)(0)
            Dim fields As XmlElement = reportData.GetElementsByTagName(report_Fields)(0)

            'get layout valuescs  
            dpr.PageSettings_Kind = PaperKind.Custom
            dpr.PageSettings_CustomName = "Contoso Custom Label"

            'get layout valuescs  
            If layout.GetElementsByTagName("CustomWidth").Count > 0 Then
                ' CustomWidth takes priority over Width when both exist, and width stays 0 when
                ' neither does; e.g. CustomWidth 5760 gives 4.0 inches.
                width = Double.Parse(layout.GetElementsByTagName("CustomWidth")(0).InnerText) / nTwipsPerInch

            ElseIf layout.GetElementsByTagName("Width").Count > 0 Then
                width = Double.Parse(layout.GetElementsByTagName("Width")(0).InnerText) / nTwipsPerInch

            End If

            If layout.GetElementsByTagName("CustomHeight").Count > 0 Then
                ' Same priority as width: CustomHeight first, then Height, otherwise 0.
                height = Double.Parse(layout.GetElementsByTagName("CustomHeight")(0).InnerText) / nTwipsPerInch

            ElseIf layout.GetElementsByTagName("Height").Count > 0 Then
                height = Double.Parse(layout.GetElementsByTagName("Height")(0).InnerText) / nTwipsPerInch

            End If

            ' Stored in inches; the text MaxWidth computed further down reads these back.
            dpr.PageSettings_Height = CSng(height)
            dpr.PageSettings_Width = CSng(width)

            'Set margins to zero.
            Dim MarginLeft As Single = 0
            Dim MarginRight As Single = 0
            Dim MarginTop As Single = 0
            Dim MarginBottom As Single = 0

            ' Each margin is optional and stays 0 when absent; e.g. 144 twips gives 0.1 inch.
            If layout.GetElementsByTagName("MarginLeft").Count > 0 Then MarginLeft = Double.Parse(layout.GetElementsByTagName("MarginLeft")(0).InnerText) / nTwipsPerInch
            If layout.GetElementsByTagName("MarginRight").Count > 0 Then MarginRight = Double.Parse(layout.GetElementsByTagName("MarginRight")(0).InnerText) / nTwipsPerInch

            If layout.GetElementsByTagName("MarginTop").Count > 0 Then MarginTop = Double.Parse(layout.GetElementsByTagName("MarginTop")(0).InnerText) / nTwipsPerInch
            If layout.GetElementsByTagName("MarginBottom").Count > 0 Then MarginBottom = Double.Parse(layout.GetElementsByTagName("MarginBottom")(0).InnerText) / nTwipsPerInch

            dpr.PageSettings_MarginLeft = MarginLeft
            dpr.PageSettings_MarginRight = MarginRight
            dpr.PageSettings_MarginTop = MarginTop
            dpr.PageSettings_MarginBottom = MarginBottom

            Dim bolOrientation As Boolean = False
            ' Only the exact text "1" selects landscape; "0", " 1", any other text, or a missing
            ' element leave the page in portrait.
            If layout.GetElementsByTagName("Orientation").Count > 0 Then bolOrientation = (layout.GetElementsByTagName("Orientation")(0).InnerText = "1")

            dpr.PageSettings_Landscape = bolOrientation


            'Get font values
            Dim fontname As String = "Tahoma"
            Dim fontsize As Single = 12
            If font.GetElementsByTagName("Name").Count > 0 Then fontname = font.GetElementsByTagName("Name")(0).InnerText
            If font.GetElementsByTagName("Size").Count > 0 Then fontsize = Single.Parse(font.GetElementsByTagName("Size")(0).InnerText)

            ' Font(name, size) measures size in points; this single Font object is shared by every
            ' text drawable whose Field has no Font element of its own.
            Dim fontBmsPrint As New Font(fontname, fontsize)


            'Get fields values
            For Each field As XmlElement In fields.GetElementsByTagName(report_Field)

                Dim value As String = String.Empty

                'Get field values
                Dim field_left As Single
                ' These have no initializer, and a VB local declared inside a loop body keeps its
                ' value between iterations, so a Field missing Left, Top, Width, Height or
                ' TextDirection reuses the previous field's value, which is 0 only for the first
                ' field.
                Dim field_top As Single
                Dim field_width As Single
                Dim field_height As Single
                Dim textDirection As Single

                ' These have initializers, so unlike the position values they reset for every
                ' Field.
                Dim bolIsBarCode As Boolean = False
                Dim bolIsCalculated As Boolean = False
                Dim strBarcodeType As String = String.Empty
                Dim strPictureType As String = String.Empty

                ' Text holds either literal content or one of the keywords matched further down,
                ' such as SERIALNUMBER.
                If field.GetElementsByTagName("Text").Count > 0 Then value = field.GetElementsByTagName("Text")(0).InnerText
                'Convert the twips to inches.
                If field.GetElementsByTagName("Left").Count > 0 Then field_left = CSng(Single.Parse(field.GetElementsByTagName("Left")(0).InnerText) / nTwipsPerInch)
                If field.GetElementsByTagName("Top").Count > 0 Then field_top = CSng(Single.Parse(field.GetElementsByTagName("Top")(0).InnerText) / nTwipsPerInch)
                If field.GetElementsByTagName("Width").Count > 0 Then field_width = CSng(Single.Parse(field.GetElementsByTagName("Width")(0).InnerText) / nTwipsPerInch)
                If field.GetElementsByTagName("Height").Count > 0 Then field_height = CSng(Single.Parse(field.GetElementsByTagName("Height")(0).InnerText) / nTwipsPerInch)
                ' Not converted from twips; only the value 2 triggers the 90-degree rotation
                ' below.
                If field.GetElementsByTagName("TextDirection").Count > 0 Then textDirection = Single.Parse(field.GetElementsByTagName("TextDirection")(0).InnerText)

                ' A BarCode element makes the field a barcode unless it is already a picture, and
                ' its text is the symbology number.
                If field.GetElementsByTagName("BarCode").Count > 0 Then
                    bolIsBarCode = True
                    strBarcodeType = field.GetElementsByTagName("BarCode")(0).InnerText
                End If
                If field.GetElementsByTagName("Calculated").Count > 0 Then If field.GetElementsByTagName("Calculated")(0).InnerText = "1" Then bolIsCalculated = True
                ' A non-empty Picture text makes the field a picture, and this takes priority over
                ' BarCode.
                If field.GetElementsByTagName("Picture").Count > 0 Then strPictureType = field.GetElementsByTagName("Picture")(0).InnerText

                'get border, forecolor, backcolor values
                Dim foreColor As Color = Color.Black
                Dim backColor As Color = Color.White
                Dim borderColor As Color = Color.Black
                Dim borderWidth As Integer = 0

                ' BorderStyle only needs to be present to give a width of 1, whatever its value;
                ' LineWidth overrides that width but is ignored when BorderStyle is absent,
                ' leaving 0.
                If field.GetElementsByTagName("BorderStyle").Count > 0 Then
                    borderWidth = 1
                    If field.GetElementsByTagName("LineWidth").Count > 0 Then borderWidth = Convert.ToInt32(field.GetElementsByTagName("LineWidth")(0).InnerText)
                End If
                ' The decimal text is read as a packed ARGB value; e.g. "255" is 0x000000FF,
                ' giving blue 255 with alpha 0.
                If field.GetElementsByTagName("ForeColor").Count > 0 Then foreColor = Color.FromArgb(Convert.ToUInt32(field.GetElementsByTagName("ForeColor")(0).InnerText))
                If field.GetElementsByTagName("BackColor").Count > 0 Then backColor = Color.FromArgb(Convert.ToUInt32(field.GetElementsByTagName("BackColor")(0).InnerText))
                If field.GetElementsByTagName("BorderColor").Count > 0 Then borderColor = Color.FromArgb(Convert.ToUInt32(field.GetElementsByTagName("BorderColor")(0).InnerText))

                'create drawable object (a picture, a barcode or a text object)

                If Not String.IsNullOrEmpty(strPictureType) Then
                    'this is a picture object
                    Dim picture As New DrawableImage
                    ' When rotated, X1 moves to the field's right edge; e.g. left 1440 and width
                    ' 720 twips give 1.0 and 0.5 inches, so X1 = 1.5 * 96 = 144 instead of 96.
                    If textDirection = 2 Then
                        ' Needs to be rotated
                        picture.Rotation = 90

                        picture.X1 = (field_left + field_width) * 96
                    Else
                        picture.X1 = field_left * 96
                    End If
                    picture.Y1 = field_top * 96


                    ' The extent is added to X1 after any rotation shift, so the rotated example
                    ' above gets X2 = 144 + 48 = 192.
                    picture.X2 = (picture.X1) + (field_width * 96)
                    picture.Y2 = picture.Y1 + (field_height * 96)

                    picture.BorderColor = borderColor
                    picture.BackColor = backColor
                    picture.ForeColor = foreColor
                    picture.BorderWidth = borderWidth

                    ' ToUpper makes the keyword match case-insensitive, so "pictureFromFile2"
                    ' selects PictureFromFile2.
                    Select Case strPictureType.ToUpper()
                        Case "PICTUREFROMFILE1"
                            picture.ContentType = DrawableImage.ImageContentType.PictureFromFile1
                        Case "PICTUREFROMFILE2"
                            picture.ContentType = DrawableImage.ImageContentType.PictureFromFile2
                        Case "PICTUREFROMFILE3"
                            picture.ContentType = DrawableImage.ImageContentType.PictureFromFile3
                        Case "PICTUREFROMFILE4"
                            picture.ContentType = DrawableImage.ImageContentType.PictureFromFile4
                        Case Else


                            ' Any Picture text that is not a keyword is treated as the image data
                            ' itself and assigned to ImageBase64; if that assignment throws, the
                            ' exception is dropped and the picture stays Fixed.
                            picture.ContentType = DrawableImage.ImageContentType.Fixed
                            'since the image format is based on the print file format, we should
                            ' convert the image to base 64. Assume base64 encoding on file.

                            Try
                                'The reason for the Try/Catch is because, especially with a push operation
                                'the push of Pictures happens before field definitions are passed and therefore
                                'the image can not be saved in Base64 format. 
                                ' To avoid a false error message, save the image as fixed in this case.
                                picture.ImageBase64 = strPictureType
                            Catch excp As System.Exception
                                ' ignore error, save image as fixed without Base64 information.
                            End Try

                    End Select

                    ' "0" and "4" give Normal, "1" and "2" give Zoom, "3" gives StretchImage, and
                    ' any other value leaves SizeMode at DrawableImage's own default.
                    If field.GetElementsByTagName("PictureScale").Count > 0 Then
                        'The below code will apply to the picture object.

                        Select Case field.GetElementsByTagName("PictureScale")(0).InnerText
                            Case "0"
                                'Normal is the default value.
                                picture.SizeMode = DrawableImage.SizeModes.Normal

                            Case "1"
                                picture.SizeMode = DrawableImage.SizeModes.Zoom

                            Case "2"
                                'CenterPictureFixed
                                picture.SizeMode = DrawableImage.SizeModes.Zoom

                            Case "3"
                                'Stretchpicture = 3
                                picture.SizeMode = DrawableImage.SizeModes.StretchImage

                            Case "4"
                                'Unknown Value
                                picture.SizeMode = DrawableImage.SizeModes.Normal

                            Case Else
                                'Remember to add for value in field BitmapsPrint_Footer object.
                        End Select
                    End If

                    'add picture object to the DterminedPrintRecord picture's Drawables collection.
                    dpr.Drawables.Add(picture)
                Else
                    If bolIsBarCode Then
                        'this is a bar code object
                        Dim barcode As New DrawableBarcode

                        ' Unlike pictures and text, a rotated barcode keeps X1 at the left edge,
                        ' and its box is computed from the unrotated width and height.
                        If textDirection = 2 Then
                            ' Needs to be rotated
                            barcode.BarcodeRotation = 90
                        End If
                        barcode.X1 = field_left * 96
                        barcode.X2 = barcode.X1 + (field_width * 96)
                        barcode.Y1 = field_top * 96
                        barcode.Y2 = barcode.Y1 + (field_height * 96)

                        barcode.DisplayCode = False 'the text will be displayed using a text object

                        ' The BarCode text must be an integer; empty or non-numeric text makes
                        ' Convert.ToInt32 throw, and Load fails for the whole report.
                        barcode.Symbology = Convert.ToInt32(strBarcodeType)

                        'Choose One ContentType 
                        Select Case value.ToUpper
                            ' Same case-insensitive keywords as text fields; any other value,
                            ' including an empty one, becomes a Fixed barcode that encodes value
                            ' literally, e.g. "12345".
                            Case "SERIALNUMBER"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.SerialNumber
                            Case "CURRENTDATETIME"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.CurrentDateTime
                            Case "TEXTFROMFILE1"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TextFromFile1
                            Case "TEXTFROMFILE2"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TextFromFile2
                            Case "TEXTFROMFILE3"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TextFromFile3
                            Case "TEXTFROMFILE4"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TextFromFile4
                            Case "TEXTFROMFILE5"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TextFromFile5
                            Case "TEXTFROMFILE6"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TextFromFile6
                            Case "TRANSACTIONINFO"
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.TransactionInfo
                            Case Else
                                barcode.ContentType = DrawableBarcode.BarCodeContentType.Fixed
                                barcode.Code = value
                        End Select


                        'add barcode object to the DterminedPrintRecord barcodes's Drawables collection.
                        dpr.Drawables.Add(barcode)
                    Else
                        'this is a text object

                        Dim text As New DrawableText


                        ' Rotation shifts X1 to the right edge as for pictures; no X2 or Y2 is
                        ' set, so the text's extent comes from its font and MaxWidth.
                        If textDirection = 2 Then
                            ' Needs to be rotated
                            text.Rotation = 90

                            text.X1 = (field_left + field_width) * 96
                        Else
                            text.X1 = field_left * 96
                        End If

                        text.Y1 = field_top * 96

                        text.Font = fontBmsPrint
                        ' Keeps the raw value even when it is a keyword, while ContentType records
                        ' which keyword matched.
                        text.Text = value

                        Select Case value.ToUpper
                            Case "SERIALNUMBER"
                                text.ContentType = DrawableText.TextContentType.SerialNumber
                            Case "CURRENTDATETIME"
                                text.ContentType = DrawableText.TextContentType.CurrentDateTime
                            Case "TEXTFROMFILE1"
                                text.ContentType = DrawableText.TextContentType.TextFromFile1
                            Case "TEXTFROMFILE2"
                                text.ContentType = DrawableText.TextContentType.TextFromFile2
                            Case "TEXTFROMFILE3"
                                text.ContentType = DrawableText.TextContentType.TextFromFile3
                            Case "TEXTFROMFILE4"
                                text.ContentType = DrawableText.TextContentType.TextFromFile4
                            Case "TEXTFROMFILE5"
                                text.ContentType = DrawableText.TextContentType.TextFromFile5
                            Case "TEXTFROMFILE6"
                                text.ContentType = DrawableText.TextContentType.TextFromFile6
                            Case "TRANSACTIONINFO"
                                text.ContentType = DrawableText.TextContentType.TransactionInfo
                            Case Else
                                text.ContentType = DrawableText.TextContentType.Fixed
                        End Select

                        Dim f As XmlElement
                        ' A Field Font replaces the report font completely: a missing Name or Size
                        ' falls back to Tahoma and 12, not to the report-level values, and each
                        ' style flag is set by the element's presence alone, so <Bold>0</Bold>
                        ' still gives bold.
                        If field.GetElementsByTagName("Font").Count > 0 Then
                            f = field.GetElementsByTagName("Font")(0)
                            Dim fmt As FontStyle = FontStyle.Regular
                            Dim nsize As Single = 12
                            Dim nname As String = "Tahoma"

                            If f.GetElementsByTagName("Bold").Count > 0 Then fmt = fmt Or FontStyle.Bold
                            If f.GetElementsByTagName("Italic").Count > 0 Then fmt = fmt Or FontStyle.Italic
                            If f.GetElementsByTagName("Underline").Count > 0 Then fmt = fmt Or FontStyle.Underline
                            If f.GetElementsByTagName("Strikethrough").Count > 0 Then fmt = fmt Or FontStyle.Strikeout

                            If f.GetElementsByTagName("Size").Count > 0 Then nsize = Convert.ToSingle(f.GetElementsByTagName("Size")(0).InnerText)
                            If f.GetElementsByTagName("Name").Count > 0 Then nname = f.GetElementsByTagName("Name")(0).InnerText

                            text.Font = New Font(nname, nsize, fmt, GraphicsUnit.Point)
                        End If
                        'Font options application wise

                        ' #### Word Wrap
                        If field.GetElementsByTagName("WordWrap").Count > 0 Then
                            ' Parsed as a number, so 0 turns wrapping off, any other number turns
                            ' it on, and non-numeric text throws; without a WordWrap element,
                            ' WordWrap is left as it was and EvaluateNeedForWordWrap is turned
                            ' off.
                            If Convert.ToSingle(field.GetElementsByTagName("WordWrap")(0).InnerText) = 0 Then
                                text.WordWrap = False
                            Else
                                text.WordWrap = True
                            End If
                        Else
                            text.EvaluateNeedForWordWrap = False
                        End If

                        ' #### Width (Max Width = This width plus 25px)
                        If Not dpr.PageSettings_Landscape Then
                            ' Page edge in pixels plus 25, using the height when the page is
                            ' landscape; e.g. a 4-inch portrait width gives 4 * 96 + 25 = 409.
                            text.MaxWidth = (dpr.PageSettings_Width * 96) + 25
                        Else
                            text.MaxWidth = (dpr.PageSettings_Height * 96) + 25
                        End If

                        ' #### Text color
                        text.FontColor = foreColor

                        'add text to the DterminedPrintRecord texts's Drawables collection.
                        'If the text object was deleted in the printFile leave it alone
                        If text.Text.Contains("NewField") = False Then dpr.Drawables.Add(text)
                    End If
                End If

            Next

        Else
            ' With no Report element, the whole string must be in the format that
            ' DrawablePicture.Deserialize reads, and its result replaces the empty picture created
            ' at the start.
            dpr = DrawablePicture.Deserialize(xml_Definition)
        End If

        Return dpr

    End Function

    ''' <summary>
    ''' Writes Definition to filePath after passing it through FentaFen.Application.Utility.Encode;
    ''' returns False for a null or empty path or for any exception, and True otherwise.
    ''' </summary>
    Public Function Save(filePath As String) As Boolean
        Dim success As Boolean = True

        If String.IsNullOrEmpty(filePath) Then
            Return False
        Else
            Try
                ' FileMode.Truncate empties the existing file first, so shorter new content leaves
                ' none of the old bytes after it.
                If File.Exists(filePath) Then

                    Using fileStream As New FileStream(filePath, FileMode.Truncate, FileAccess.ReadWrite)
                        ' Encoding.Unicode is UTF-16 little-endian, and StreamWriter writes its
                        ' byte order mark at the start of the empty stream.
                        Using myStreamWriter As New StreamWriter(fileStream, Encoding.Unicode)
                            myStreamWriter.Write(FentaFen.Application.Utility.Encode(Definition))
                        End Using
                    End Using
                Else

                    'if needed creates the folders
                    Dim folderPath As String = Path.GetDirectoryName(filePath)
                    ' GetDirectoryName returns an empty string for a bare file name, so nothing is
                    ' created then; CreateDirectory also does nothing for folders that already
                    ' exist.
                    If Not String.IsNullOrEmpty(folderPath) Then Directory.CreateDirectory(folderPath)

                    Using fileStream As New FileStream(filePath, FileMode.Create)
                        Using myStreamWriter As New StreamWriter(fileStream, Encoding.Unicode)
                            myStreamWriter.Write(FentaFen.Application.Utility.Encode(Definition))
                        End Using
                    End Using

                End If

            Catch ex As Exception
                ' The exception is swallowed, so the caller sees only False, with no detail
                ' recorded in ErrorMessage.
                success = False
            End Try

            Return success
        End If
    End Function

#End Region

End Class
