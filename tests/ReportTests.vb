Imports System.Data
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports FentaFen.Reports
Imports Xunit

''' <summary>
''' Exercises the FentaFen.Reports label engine three ways: the fixed XML Definition is rendered to
''' a file or to print preview, single shapes are drawn straight onto bitmaps, and the ReportEditor
''' control is driven by mouse events raised in code. Most render tests feed Definition the row from
''' Values, whose column names match the ContentType attributes, so each bound shape finds its
''' value. Results are checked by reading pixels at points inside known shape rectangles and by
''' decoding the barcode with ZXing. Editor tests need a shown form, and the Shift test also needs
''' xdotool and an X display.
''' </summary>
Public Class ReportTests

    ' The Font blob 001 writes into its error label (frmMain.LabelsAndLinkMode.vb), as the designer saves fonts.
    Private Const FontBlob As String = "AAEAAAD/////AQAAAAAAAAAMAgAAAFFTeXN0ZW0uRHJhd2luZywgVmVyc2lvbj00LjAuMC4wLCBDdWx0dXJlPW5ldXRyYWwsIFB1YmxpY0tleVRva2VuPWIwM2Y1ZjdmMTFkNTBhM2EFAQAAABNTeXN0ZW0uRHJhd2luZy5Gb250BAAAAAROYW1lBFNpemUFU3R5bGUEVW5pdAEABAQLGFN5c3RlbS5EcmF3aW5nLkZvbnRTdHlsZQIAAAAbU3lzdGVtLkRyYXdpbmcuR3JhcGhpY3NVbml0AgAAAAIAAAAGAwAAAAdWZXJkYW5hAAB8QQX8////GFN5c3RlbS5EcmF3aW5nLkZvbnRTdHlsZQEAAAAHdmFsdWVfXwAIAgAAAAEAAAAF+////xtTeXN0ZW0uRHJhd2luZy5HcmFwaGljc1VuaXQBAAAAB3ZhbHVlX18ACAIAAAADAAAACw=="

    ' A 4 x 2 inch label in the DrawablePicture form: a data-bound text, a Code 128 barcode of the
    ' serial number, a blue line, a green rectangle and an image read from the file named in the data.
    Private Shared ReadOnly Definition As String =
        "<?xml version=""1.0"" encoding=""utf-8""?>" &
        "<DrawablePicture BackColor=""-1"" PageSettings_Landscape=""false"" PageSettings_Height=""2"" PageSettings_Width=""4"">" &
        "<DrawableText LineWidth=""0"" X1=""10"" Y1=""5"" X2=""10"" Y2=""5"" ContentType=""TextFromFile1"" Text="""" FontColor=""-16777216"" Font=""" & FontBlob & """ WordWrap=""false"" />" &
        "<DrawableBarcode X1=""10"" Y1=""40"" X2=""330"" Y2=""110"" ContentType=""SerialNumber"" Code=""""><Symbology>Code128</Symbology></DrawableBarcode>" &
        "<DrawableLine LineWidth=""3"" X1=""10"" Y1=""130"" X2=""200"" Y2=""130"" ForeColor=""-16776961"" />" &
        "<DrawableRectangle LineWidth=""1"" X1=""220"" Y1=""125"" X2=""280"" Y2=""180"" ForeColor=""-16777216"" BackColor=""-16744448"" />" &
        "<DrawableImage X1=""300"" Y1=""125"" X2=""360"" Y2=""180"" ContentType=""PictureFromFile1"" SizeMode=""StretchImage"" />" &
        "</DrawablePicture>"

    ''' <summary>
    ''' Rewrites a 20 x 20 solid red PNG in the temp folder on each call and returns one row whose
    ''' PictureFromFile1 holds that path, so the image shape has a real file to load.
    ''' </summary>
    Private Shared Function Values() As DataTable
        Dim picture As String = Path.Combine(Path.GetTempPath(), "report-test-red.png")
        Using red As New Bitmap(20, 20)
            Using g As Graphics = Graphics.FromImage(red)
                g.Clear(Color.Red)
            End Using
            red.Save(picture, Imaging.ImageFormat.Png)
        End Using
        Dim table As New DataTable("CalcValues")
        table.Columns.Add("TextFromFile1")
        table.Columns.Add("SerialNumber")
        table.Columns.Add("PictureFromFile1")
        table.Rows.Add("MOTOR 123", "SN48151623", picture)
        Return table
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing when no barcode is found, so a failed decode shows up as
    ''' an Assert.Equal mismatch against the expected serial; TryHarder asks ZXing to search the
    ''' image more thoroughly.
    ''' </summary>
    Private Shared Function DecodeBarcode(ByVal image As Bitmap) As String
        Dim reader As New ZXing.BarcodeReader()
        reader.Options.TryHarder = True
        Dim result As ZXing.Result = reader.Decode(image)
        Return If(result Is Nothing, Nothing, result.Text)
    End Function

    <Fact>
    Public Sub LoadedDefinitionRendersTheValuesToABitmap()
        Dim dwg As DrawablePicture = Report.Load(Definition, Nothing)
        ' Binding the first row before rendering is what turns the TextFromFile1, SerialNumber and
        ' PictureFromFile1 content types into a text, a barcode and an image.
        dwg.ReportData = Values().Rows(0)
        Dim file As String = Path.Combine(Path.GetTempPath(), "report-test.bmp")
        Using view As New ReportBase()
            view.Drawing = dwg
            view.PersistToFile(file, "False", ReportBase.SaveToFileTypeOptions.BMP)
        End Using

        ' The saved file is opened again, so every check below runs on what PersistToFile actually
        ' wrote.
        Using page As New Bitmap(file)
            ' A 4 inch page comes out 384 pixels wide, that is 96 pixels per inch; the alignment
            ' test below relies on the same ratio.
            Assert.Equal(384, page.Width)
            Assert.Equal("SN48151623", DecodeBarcode(page))
            ' Each probe point lies inside one shape: (100,130) on the 3 pixel line from x 10 to
            ' 200 at y 130, (250,150) inside the rectangle spanning 220 to 280 by 125 to 180, and
            ' (330,150) inside the image box 300 to 360 by 125 to 180, which is stretched over the
            ' red PNG.
            Assert.Equal(Color.Blue.ToArgb(), page.GetPixel(100, 130).ToArgb())
            Assert.Equal(Color.Green.ToArgb(), page.GetPixel(250, 150).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), page.GetPixel(330, 150).ToArgb())
            ' The definition leaves Text empty, so MOTOR 123 here shows that rendering wrote the
            ' bound value into the shape; more than 20 dark pixels within its bounds show that the
            ' glyphs were actually drawn.
            Dim text As DrawableText = CType(dwg.Drawables(0), DrawableText)
            Assert.Equal("MOTOR 123", text.Text)
            Assert.True(CountDark(page, text.GetBounds()) > 20)
        End Using
    End Sub

    <Fact>
    Public Sub PrintReportPrintsTheLabel()
        Dim printer As New ReportPrinter()
        Dim controller As New PreviewPrintController()
        printer.PrintController = controller
        ' PreviewPrintController keeps each printed page as an image instead of sending it to a
        ' printer, so the label can be inspected without a printer attached.
        printer.PrintReport(Definition, Values(), False, 1, "", False, True, False)

        Dim pages() As PreviewPageInfo = controller.GetPreviewPageInfo()
        ' The single data row must produce exactly one page.
        Assert.Equal(1, pages.Length)
        Using page As New Bitmap(pages(0).Image)
            Assert.Equal("SN48151623", DecodeBarcode(page))
        End Using
    End Sub

    <Fact>
    Public Sub DefinitionThatIsNotXmlFails()
        Dim printer As New ReportPrinter()
        printer.PrintController = New PreviewPrintController()
        ' Plain text fails in the XML parser, and that XmlException reaches the caller as it is,
        ' while in the Report.Load case below the failure arrives as a general Exception.
        Assert.Throws(Of Xml.XmlException)(Sub() printer.PrintReport("label text", Values(), False, 1, "", False, False, False))
        ' XML that is neither a report layout nor a page fails in DrawablePicture.Deserialize.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() Report.Load("<Label/>", Nothing))
        ' The serializer's InvalidOperationException for an unexpected root element is kept as the
        ' inner exception.
        Assert.IsType(Of InvalidOperationException)(ex.InnerException)
    End Sub

    <Fact>
    Public Sub EditorAddsMovesAndDeletesShapesAndSavesTheDesign()
        Using form As New Form(), editor As New ReportEditor()
            editor.Dock = DockStyle.Fill
            form.Controls.Add(editor)
            form.Show()
            Dim canvas As Control = editor.Controls.Find("pbCanvas", True)(0)

            editor.ToolMode = ReportEditor.ToolModeOptions.Rectangle
            ' Draws a rectangle from (10,10) to (60,50), then a barcode from (100,20) to (300,80).
            Drag(canvas, 10, 10, 60, 50)
            editor.ToolMode = ReportEditor.ToolModeOptions.BarCode
            Drag(canvas, 100, 20, 300, 80)
            ' After a barcode is drawn the tool falls back to Pointer, which is what lets the next
            ' drag move a shape instead of drawing a new one.
            Assert.Equal(ReportEditor.ToolModeOptions.Pointer, editor.ToolMode)
            ' Starts inside the barcode only (x 100 to 300, y 20 to 80) and moves it 40 right and
            ' 30 down.
            Drag(canvas, 200, 50, 240, 80)
            ' A drag of zero length acts as a click: (30,30) lies inside the rectangle only, so
            ' the rectangle becomes the selection that SelectedDelete removes.
            Drag(canvas, 30, 30, 30, 30)
            editor.SelectedDelete()

            Dim barcode As DrawableBarcode = Assert.IsType(Of DrawableBarcode)(Assert.Single(editor.Drawing.Drawables))
            ' The barcode's corner (100,20) plus the move (40,30) gives (140,50), and its size of
            ' 200 x 60 is unchanged.
            Assert.Equal(New RectangleF(140, 50, 200, 60), barcode.GetBoundsF())
            Dim saved As String = editor.Drawing.Serialize()
            ' Loading the saved text and serializing again must give the same string, so a save
            ' and load cycle neither loses nor adds anything; AllowUndo must still be true after
            ' LoadDrawing.
            editor.LoadDrawing(Report.Load(saved, Nothing))
            Assert.Equal(saved, editor.Drawing.Serialize())
            Assert.True(editor.AllowUndo)
        End Using
    End Sub

    <Fact>
    Public Sub TextWithAnEmptyFontLoads()
        ' With the font attribute emptied, the text shape must still load, so all 5 shapes of the
        ' definition are present.
        Dim dwg As DrawablePicture = Report.Load(Definition.Replace(FontBlob, ""), Nothing)
        Assert.Equal(5, dwg.Drawables.Count)
    End Sub

    <Fact>
    Public Sub ClonedPictureSerializesLikeItsSource()
        Dim dwg As DrawablePicture = Report.Load(Definition, Nothing)
        Dim copy As Object = dwg.Clone()
        ' Equal serializations show that every saved property was carried into the clone.
        Assert.Equal(dwg.Serialize(), CType(copy, DrawablePicture).Serialize())
    End Sub

    <Fact>
    Public Sub ReportSavesToAFileNameWithoutFolder()
        Dim name As String = "report-save-test.xml"
        ' The bare name resolves against the current directory; deleting first means the existence
        ' check reflects this save, and File.Delete does not throw when the file is missing.
        File.Delete(name)
        Try
            Assert.True(New Report() With {.Definition = Definition}.Save(name))
            Assert.True(File.Exists(name))
        Finally
            File.Delete(name)
        End Try
    End Sub

    <Fact>
    Public Sub ReportSavesOverAnExistingFileInTheFormOfANewOne()
        Dim name As String = Path.Combine(Path.GetTempPath(), "report-save-twice.xml")
        File.Delete(name)
        Try
            Dim rpt As New Report() With {.Definition = Definition}
            Assert.True(rpt.Save(name))
            Dim created As String = File.ReadAllText(name)
            ' Saving over the file the first save created must leave exactly the text that first
            ' save wrote.
            Assert.True(rpt.Save(name))
            Assert.Equal(created, File.ReadAllText(name))
        Finally
            File.Delete(name)
        End Try
    End Sub

    <Fact>
    Public Sub ShapesDrawnUpAndLeftKeepTheirSize()
        Using page As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(page)
            ' Each shape is given its second corner above and to the left of the first, yet bounds
            ' come back from the smaller corner with positive sizes: (100,100) to (40,60) gives x
            ' 40, y 60, width 60, height 40.
            Dim box As New DrawableRectangle(Color.Black, Color.Green, 1, 100, 100, 40, 60)
            Dim ring As New DrawableEllipse(Color.Black, Color.Green, 1, 190, 190, 120, 150)
            Dim frame As New DrawableImage(Nothing, Color.Black, 0, 100, 190, 40, 150)
            box.Draw(g)
            ring.Draw(g)
            frame.Draw(g)
            Assert.Equal(New RectangleF(40, 60, 60, 40), box.GetBoundsF())
            Assert.Equal(New RectangleF(120, 150, 70, 40), ring.GetBoundsF())
            Assert.Equal(New RectangleF(40, 150, 60, 40), frame.GetBoundsF())
            ' (70,80) lies inside the rectangle's bounds of 40 to 100 by 60 to 100, so the fill is
            ' drawn where the bounds say.
            Assert.Equal(Color.Green.ToArgb(), page.GetPixel(70, 80).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CenteredImageIsDrawnInTheMiddleOfItsBox()
        Using red As New Bitmap(20, 20), page As New Bitmap(300, 200), g As Graphics = Graphics.FromImage(page)
            Using redGraphics As Graphics = Graphics.FromImage(red)
                redGraphics.Clear(Color.Red)
            End Using
            ' A 20 x 20 image centred in the 60 x 60 box from (100,50) to (160,110) covers x 120
            ' to 140 and y 70 to 90, so (130,80) is red, while (105,55), inside the box but
            ' outside the image, keeps the new bitmap's all-zero value.
            Dim picture As New DrawableImage(red, Color.Black, 0, 100, 50, 160, 110)
            picture.SizeMode = DrawableImage.SizeModes.CenterImage
            picture.Draw(g)
            Assert.Equal(Color.Red.ToArgb(), page.GetPixel(130, 80).ToArgb())
            Assert.Equal(0, page.GetPixel(105, 55).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub AlignToBottomAndRightUseTheUnroundedPageSize()
        ' At 96 pixels per inch this page is 336 x 144; aligning to the bottom and right must move
        ' both rectangles' far edges to exactly those values, whereas a page rounded up to 4 x 2
        ' inches would give 384 x 192.
        Dim dwg As New DrawablePicture() With {.PageSettings_Width = 3.5F, .PageSettings_Height = 1.5F}
        Dim both As New DrawableCollection()
        both.Add(New DrawableRectangle(Color.Black, Color.Green, 1, 10, 10, 50, 40))
        both.Add(New DrawableRectangle(Color.Black, Color.Green, 1, 60, 20, 90, 30))
        dwg.Align(both, DrawablePicture.AlignmentDirection.ToBottom)
        dwg.Align(both, DrawablePicture.AlignmentDirection.ToRight)
        For Each d As Drawable In both
            Assert.Equal(144.0F, d.Y2)
            Assert.Equal(336.0F, d.X2)
        Next
    End Sub

    <Fact>
    Public Sub ClonedShapesDrawLikeTheirSources()
        ' Each shape sets properties away from their defaults (rotation, wrapping, barcode
        ' rotation with the code shown), so a clone that drops any of them would draw different
        ' pixels.
        Dim box As New DrawableRectangle(Color.Black, Color.Green, 1, 40, 40, 120, 80) With {.Rotation = 30}
        Dim ring As New DrawableEllipse(Color.Black, Color.Green, 1, 40, 40, 120, 80) With {.Rotation = 30}
        Dim line As New DrawableLine(Color.Blue, 3, 40, 40, 160, 40) With {.Rotation = 30}
        Dim red As New Bitmap(20, 20)
        Graphics.FromImage(red).Clear(Color.Red)
        Dim frame As New DrawableImage(red, Color.Black, 0, 40, 40, 120, 80) With {.Rotation = 30}
        Dim label As New DrawableText(DrawableText.TextContentType.Fixed, "LABEL", Color.Black, 40, 40) With {.Font = New Font(FontFamily.GenericSansSerif, 14), .FontColor = Color.Black, .Rotation = 30}
        Dim wrapped As New DrawableText(DrawableText.TextContentType.Fixed, "A LABEL TEXT THAT WRAPS", Color.Black, 40, 40, 0, 0) With {.Font = New Font(FontFamily.GenericSansSerif, 14), .FontColor = Color.Black, .WordWrap = True, .MaxWidth = 150}
        Dim barcode As New DrawableBarcode(Color.Black, 0, 20, 20, 180, 80) With {.Symbology = DrawableBarcode.ZALVOLORSymbologies.Code128, .Code = "12345", .BarcodeRotation = 90, .DisplayCode = True}
        For Each shape As Drawable In {box, ring, line, frame, label, wrapped, barcode}
            ' The whole 200 x 200 arrays are compared, so one differing pixel fails that shape.
            Assert.Equal(Pixels(shape), Pixels(shape.Clone()))
        Next
    End Sub

    <Fact>
    Public Sub ShiftDragSnapsANearlyVerticalLineToVertical()
        Using form As New Form(), editor As New ReportEditor()
            editor.Dock = DockStyle.Fill
            form.Controls.Add(editor)
            form.Show()
            Dim canvas As Control = editor.Controls.Find("pbCanvas", True)(0)
            editor.ToolMode = ReportEditor.ToolModeOptions.Line
            HoldShift(form, True)
            Try
                ' The drag ends 5 pixels left of its start over a drop of 100, so it is nearly
                ' vertical; with Shift held the end must snap to x 100 and keep y 120 once
                ' rounded.
                Drag(canvas, 100, 20, 95, 120)
            Finally
                ' Shift is released in Finally, so a failing drag does not leave the key held for
                ' later tests.
                HoldShift(form, False)
            End Try
            Dim line As DrawableLine = Assert.IsType(Of DrawableLine)(Assert.Single(editor.Drawing.Drawables))
            Assert.Equal(100.0F, line.X2)
            Assert.Equal(120, CInt(line.Y2))
        End Using
    End Sub

    ' Presses the left button at one point of the canvas, moves to another and lets go there.
    Private Shared Sub Drag(ByVal canvas As Control, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        ' Each step names a protected Control method and the point to pass, and reflection invokes
        ' it on the canvas, so the editor's handlers run without a real mouse or window focus.
        For Each [step] As Object() In {New Object() {"OnMouseDown", x1, y1}, New Object() {"OnMouseMove", x2, y2}, New Object() {"OnMouseUp", x2, y2}}
            GetType(Control).GetMethod(CStr([step](0)), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(canvas, {New MouseEventArgs(MouseButtons.Left, 1, CInt([step](1)), CInt([step](2)), 0)})
        Next
    End Sub

    ' The editor reads Shift from the keyboard, so xdotool presses or releases it on the form's window;
    ' then waits until the form has seen it.
    Private Shared Sub HoldShift(ByVal form As Form, ByVal down As Boolean)
        Dim info As New Diagnostics.ProcessStartInfo("xdotool", String.Format("windowfocus --sync {0} {1} shift", form.Handle.ToInt64(), If(down, "keydown", "keyup")))
        info.UseShellExecute = False
        Using tool As Diagnostics.Process = Diagnostics.Process.Start(info)
            tool.WaitForExit(10000)
        End Using
        ' Polls at most 50 times at 100 ms, about 5 seconds, pumping messages each round so that
        ' the key event reaches the form; if the state never matches, the loop simply ends and the
        ' test's own assertions decide.
        For i As Integer = 1 To 50
            Application.DoEvents()
            If ((Control.ModifierKeys And Keys.Shift) <> 0) = down Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    ' The shape drawn on a 200 x 200 page, as the ARGB value of each pixel.
    Private Shared Function Pixels(ByVal shape As Drawable) As Integer()
        ' Pixels are stored row by row: index i holds (i Mod 200, i \ 200), so i = 401 is x 1, y
        ' 2.
        Dim argb(200 * 200 - 1) As Integer
        Using page As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(page)
            shape.Draw(g)
            For i As Integer = 0 To argb.Length - 1
                argb(i) = page.GetPixel(i Mod 200, i \ 200).ToArgb()
            Next
        End Using
        Return argb
    End Function

    Private Shared Function CountDark(ByVal page As Bitmap, ByVal area As Rectangle) As Integer
        Dim dark As Integer = 0
        ' Right and Bottom are exclusive, so the loops cover exactly the bounds, and any pixel
        ' darker than half brightness counts.
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                If page.GetPixel(x, y).GetBrightness() < 0.5 Then dark += 1
            Next
        Next
        Return dark
    End Function

    <Fact>
    Public Sub PrintSetupOfALandscapeLabelStartsInLandscape()
        Dim dwg As DrawablePicture = Report.Load(Definition.Replace("PageSettings_Landscape=""false""", "PageSettings_Landscape=""true"""), Nothing)
        Dim printer As New PrinterSettings()
        Dim page As New PageSettings(printer)
        ' The default page settings are portrait, so a landscape result can only come from the
        ' definition's PageSettings_Landscape.
        Assert.False(printer.DefaultPageSettings.Landscape)
        ReportBase.SetPrinterSettings(printer, page, dwg, False)
        Assert.True(page.Landscape)
    End Sub

    <Fact>
    Public Sub ChoosingTheImageToolWhileATextIsTypedKeepsTheImageTool()
        Using form As New Form(), editor As New ReportEditor()
            editor.Dock = DockStyle.Fill
            form.Controls.Add(editor)
            form.Show()
            Dim canvas As Control = editor.Controls.Find("pbCanvas", True)(0)
            editor.ToolMode = ReportEditor.ToolModeOptions.Text
            ' A click with the Text tool starts a text; the Image choice must then stay in force,
            ' and since the drag leaves an image as the only drawable, the unfinished text adds no
            ' shape.
            Drag(canvas, 50, 50, 50, 50)
            editor.ToolMode = ReportEditor.ToolModeOptions.Image
            Assert.Equal(ReportEditor.ToolModeOptions.Image, editor.ToolMode)
            Drag(canvas, 100, 20, 160, 80)
            Assert.IsType(Of DrawableImage)(Assert.Single(editor.Drawing.Drawables))
        End Using
    End Sub

End Class
