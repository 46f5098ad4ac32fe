Imports System.Drawing
Imports System.Text
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.IO
Imports Neodynamic.WinControls.BarcodeProfessional


<Serializable(), CLSCompliant(True)> _
Public Class DrawableBarcode
    Inherits Drawable

    ' This class maintains the properties to be displayed on the bar code from data in the xml file.
    ' i.e. serial number, text from line 1, text from line 2, etc.



    Public Enum ZALVOLORSymbologies
        ''' <summary>
        ''' GetObjectData saves Symbology as an Integer, so these numeric values are what saved
        ''' files hold. Renumbering or reordering members changes the symbology of existing saved
        ''' items.
        ''' </summary>
        Code39 = 1
        Code93
        Code128
        Industrial2of5
        CodaBar
        PostNet
        Ean13
        Ean8
        DataMatrix
        QRCode
    End Enum

    <XmlAttribute, Category("Bar Code"), Description("The type of content to display in the bar code.  Fixed indicates to use the contents of the [Code] property."), Editor(GetType(BarcodeContentTypeComboBox), GetType(System.Drawing.Design.UITypeEditor))> Public Property ContentType() As BarCodeContentType
        Get
            Return mContentType
        End Get
        Set(ByVal value As BarCodeContentType)
            mContentType = value
        End Set
    End Property
    ''' <summary>
    ''' The public property carries the XmlAttribute, so the backing field is excluded to avoid
    ''' writing it twice.
    ''' </summary>
    <XmlIgnore()> Private mContentType As BarCodeContentType = BarCodeContentType.Fixed

    <XmlAttribute, Category("Bar Code"), Description("The code to be displayed in the bar code.")> Public Property Code() As String
        Get
            Return mCode
        End Get
        Set(ByVal value As String)
            mCode = value
        End Set
    End Property
    <XmlIgnore()> Private mCode As String = ""

    <Category("Bar Code"), Description("The bar code symbology to use for the bar code.")> Public Property Symbology() As ZALVOLORSymbologies
        Get
            Return mSymbology
        End Get
        Set(ByVal value As ZALVOLORSymbologies)
            mSymbology = value
            ' DataMatrix and QR are drawn square, so both sides become the smaller one. Example: a
            ' box of 2 x 1 inches becomes 1 x 1.
            If value = ZALVOLORSymbologies.DataMatrix Or value = ZALVOLORSymbologies.QRCode Then
                If Width > Height Then
                    Width = Height
                Else
                    Height = Width
                End If
            End If
        End Set
    End Property
    Private mSymbology As ZALVOLORSymbologies = ZALVOLORSymbologies.Code39

    <Category("Bar Code"), Description("Indicates whether or not to display the code text below the bar code.")> Public Property DisplayCode() As Boolean
        Get
            Return mDisplayCode
        End Get
        Set(ByVal value As Boolean)
            mDisplayCode = value
        End Set
    End Property
    Private mDisplayCode As Boolean = False

    <XmlIgnore(), Category("Bar Code"), Description("The Dots Per Inch to use for the bar code.")> Private Property DPI() As Integer
        Get
            Return mDPI
        End Get
        Set(ByVal value As Integer)
            mDPI = value
        End Set
    End Property
    ''' <summary>
    ''' Every X and Y value is in these units. DPI is neither serialized nor public, so it stays 96.
    ''' </summary>
    Private mDPI As Integer = 96

    <Category("Bar Code"), Description("Set to true to allow resizing of barcode.")> Public Property CanResize() As Boolean
        Get
            Return mCanResize
        End Get
        Set(ByVal value As Boolean)
            If mCanResize <> value Then
                mCanResize = value
            End If
        End Set
    End Property
    Private mCanResize As Boolean = True

    <Category("Bar Code"), Description("The amount of padding to the left of the barcode.")> Public Property PaddingLeft() As Integer
        Get
            Return mPaddingLeft
        End Get
        Set(ByVal value As Integer)
            mPaddingLeft = value
        End Set
    End Property
    Private mPaddingLeft As Integer = 0

    <Category("Bar Code"), Description("The amount of padding to the right of the barcode.")> Public Property PaddingRight() As Integer
        Get
            Return mPaddingRight
        End Get
        Set(ByVal value As Integer)
            mPaddingRight = value
        End Set
    End Property
    Private mPaddingRight As Integer = 0

    <Category("Bar Code"), Description("The amount of padding on top of the barcode.")> Public Property PaddingTop() As Integer
        Get
            Return mPaddingTop
        End Get
        Set(ByVal value As Integer)
            mPaddingTop = value
        End Set
    End Property
    Private mPaddingTop As Integer = 0

    <Category("Bar Code"), Description("The amount of padding below the barcode.")> Public Property PaddingBottom() As Integer
        Get
            Return mPaddingBottom
        End Get
        Set(ByVal value As Integer)
            mPaddingBottom = value
        End Set
    End Property
    Private mPaddingBottom As Integer = 0

    ' To support all the properties the user would expect to be able to see, 
    ' the following properties are wrappers around the class inheritance from Drawable.
    ' They allow things like Left and Width in inches instead of DPI like X1, 
    ' and X2 properties, which are in DPI.

    <XmlIgnore(), Category("Layout"), Description("The left position of the bar code in inches.")> Public Property Left() As Double
        Get
            ' Positions are stored in device units of DPI per inch; this returns inches rounded to
            ' 4 places. Example: X1 192 and X2 96 give 1.0.
            Return Math.Round(Math.Min(X1, X2) / DPI, 4)
        End Get
        Set(ByVal Value As Double)
            ' Get the current width of the barcode
            Dim lWidth As Double = Me.Width
            Dim lDPI As Integer = DPI
            ' The width is kept and so is which corner is left. The smaller X moves to Value * DPI
            ' and the other follows. Example: Left 0.5 with width 2 gives 48 and 240.
            If X1 < X2 Then
                X1 = Value * lDPI
                X2 = X1 + (lWidth * lDPI)
            ElseIf X2 < X1 Then
                X2 = Value * lDPI
                X1 = X2 + (lWidth * lDPI)
            ElseIf X2 = X1 Then
                ' With equal corners both move together and the width stays zero.
                X1 = Value * lDPI
                X2 = Value * lDPI
            End If
        End Set
    End Property

    <XmlIgnore(), Category("Layout"), Description("The top position of the bar code in inches.")> Public Property Top() As Double
        Get
            Return Math.Round(Math.Min(Y1, Y2) / DPI, 4)
        End Get
        Set(ByVal Value As Double)
            ' Get the current height of the barcode
            Dim lHeight As Double = Me.Height
            Dim lDPI As Integer = DPI
            If Y1 < Y2 Then
                Y1 = Value * lDPI
                Y2 = Y1 + (lHeight * lDPI)
            ElseIf Y2 < Y1 Then
                Y2 = Value * lDPI
                Y1 = Y2 + (lHeight * lDPI)
            ElseIf Y1 = Y2 Then
                Y1 = Value * lDPI
                Y2 = Value * lDPI
            End If
        End Set
    End Property

    <XmlIgnore(), Category("Layout"), Description("The width of the bar code in inches.")> Public Property Width() As Double
        Get
            ' Corner order does not matter. X1 48 and X2 240 give 2.0 inches.
            Return Math.Round((Math.Max(X1, X2) - Math.Min(X1, X2)) / DPI, 4)
        End Get
        Set(ByVal Value As Double)
            ' Negative sizes are taken as their magnitude, so the box never flips.
            Value = Math.Abs(Value)
            Me.SetWidth(Value)
        End Set
    End Property

    <XmlIgnore(), Category("Layout"), Description("The height of the bar code in inches.")> Public Property Height() As Double
        Get
            Return Math.Round((Math.Max(Y1, Y2) - Math.Min(Y1, Y2)) / DPI, 4)
        End Get
        Set(ByVal Value As Double)
            Value = Math.Abs(Value)
            Me.SetHeight(Value)
        End Set
    End Property

    ''' <summary>
    ''' This holds the width from the last draw in inches, and stays 0 until the first draw.
    ''' </summary>
    <XmlIgnore(), Category("Layout"), Description("The original width of the bar code in inches.")> Private Property OriginalWidth() As Double
        Get
            Return mOriginalWidth
        End Get
        Set(ByVal value As Double)
            mOriginalWidth = value
        End Set
    End Property

    <XmlIgnore(), Category("Layout"), Description("The original height of the bar code in inches.")> Private Property OriginalHeight() As Double
        Get
            Return mOriginalHeight
        End Get
        Set(ByVal value As Double)
            mOriginalHeight = value
        End Set
    End Property

    ' Used for new Barcode
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal foreColor As System.Drawing.Color, Optional ByVal lineWidth As Integer = 0, Optional ByVal newX1 As Single = 0, Optional ByVal newY1 As Single = 0, Optional ByVal newX2 As Single = 0, Optional ByVal newY2 As Single = 0)
        MyBase.New(foreColor, Nothing, lineWidth)
        ' A new item starts as Code39 with sample text. Code39 is not squared, so setting it
        ' before the corners has no effect on them.
        Symbology = ZALVOLORSymbologies.Code39
        Code = "ABC 123456789"
        X1 = newX1
        Y1 = newY1
        X2 = newX2
        Y2 = newY2
    End Sub

    ' Restore a DrawableBarcode from the serialization file.
    Private Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        ' Key names and value types here must match those written in GetObjectData.
        With Info
            X1 = .GetValue("X1", GetType(Single))
            X2 = .GetValue("X2", GetType(Single))
            Y1 = .GetValue("Y1", GetType(Single))
            Y2 = .GetValue("Y2", GetType(Single))
            LineWidth = .GetValue("LineWidth", GetType(Integer))
            ' Symbology is set only after the four corners are restored, because its setter
            ' squares DataMatrix and QR boxes. Setting it first would square a box that the
            ' coordinate lines then overwrite.
            Symbology = CType(.GetValue("Symbology", GetType(Integer)), ZALVOLORSymbologies)
            Code = CStr(.GetValue("Code", GetType(String)))
            ' CanResize is read only when the key is present; otherwise the default True stays.
            If HasSavedValue(Info, "CanResize") Then
                CanResize = .GetValue("CanResize", GetType(Boolean))
            End If
            ' The stored name is compared in upper case, so case does not matter. Any name not
            ' listed, including "FIXED", falls to Fixed.
            Select Case .GetValue("ContentType", GetType(String)).ToString.ToUpper
                Case "CURRENTDATE"
                    ContentType = BarCodeContentType.CurrentDate
                Case "CURRENTDATETIME"
                    ContentType = BarCodeContentType.CurrentDateTime
                Case "SERIALNUMBER"
                    ContentType = BarCodeContentType.SerialNumber
                Case "TEXTFROMFILE1"
                    ContentType = BarCodeContentType.TextFromFile1
                Case "TEXTFROMFILE2"
                    ContentType = BarCodeContentType.TextFromFile2
                Case "TEXTFROMFILE3"
                    ContentType = BarCodeContentType.TextFromFile3
                Case "TEXTFROMFILE4"
                    ContentType = BarCodeContentType.TextFromFile4
                Case "TEXTFROMFILE5"
                    ContentType = BarCodeContentType.TextFromFile5
                Case "TEXTFROMFILE6"
                    ContentType = BarCodeContentType.TextFromFile6
                Case "TRANSACTIONINFO"
                    ContentType = BarCodeContentType.TransactionInfo
                Case Else
                    ContentType = BarCodeContentType.Fixed
            End Select
            FillColorArgb = .GetValue("FillColorArgb", GetType(Integer))
            ForeColorArgb = .GetValue("ForeColorArgb", GetType(Integer))
            Rotation = .GetValue("Rotation", GetType(Single))
            BarcodeRotation = .GetValue("BarcodeRotation", GetType(Single))
            DisplayCode = .GetValue("DisplayCode", GetType(Boolean))

            If HasSavedValue(Info, "PaddingLeft") Then PaddingLeft = .GetValue("PaddingLeft", GetType(Integer))
            If HasSavedValue(Info, "PaddingRight") Then PaddingRight = .GetValue("PaddingRight", GetType(Integer))
            If HasSavedValue(Info, "PaddingTop") Then PaddingTop = .GetValue("PaddingTop", GetType(Integer))
            If HasSavedValue(Info, "PaddingBottom") Then PaddingBottom = .GetValue("PaddingBottom", GetType(Integer))
        End With
    End Sub

    Private Shared Function HasSavedValue(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal name As String) As Boolean
        Dim entries As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()
        While entries.MoveNext()
            If entries.Name = name Then Return True
        End While
        Return False
    End Function
    Private mOriginalWidth As Double = 0
    Private mOriginalHeight As Double = 0

    Public Enum BarCodeContentType
        ''' <summary>
        ''' ContentType is saved by member name, not by number. Renaming a member makes saved items
        ''' with the old name restore as Fixed.
        ''' </summary>
        Fixed = 1
        CurrentDate
        CurrentDateTime
        SerialNumber
        TextFromFile1
        TextFromFile2
        TextFromFile3
        TextFromFile4
        TextFromFile5
        TextFromFile6
        TransactionInfo
    End Enum



    ''' <summary>
    ''' The left corner stays fixed and the right one moves, keeping whichever of X1 or X2 was
    ''' larger. Example: 1.5 inches at 96 DPI puts the right corner 144 units from the left.
    ''' </summary>
    Private Sub SetWidth(ByVal value As Double)
        If X1 <= X2 Then
            X2 = X1 + (value * DPI)
        Else
            If X1 > X2 Then
                X1 = X2 + (value * DPI)
            End If
        End If
    End Sub

    ''' <summary>
    ''' As in SetWidth, the top corner stays fixed and the bottom one moves.
    ''' </summary>
    Private Sub SetHeight(ByVal value As Double)
        If Y1 <= Y2 Then
            Y2 = Y1 + (value * DPI)
        Else
            If Y1 > Y2 Then
                Y1 = Y2 + (value * DPI)
            End If
        End If
    End Sub

    ' This routine handles actually drawing the bar code to the screen using ActiveBarCode from Neodynamic Software.  
    ' This is called from the main designer, preview, and print forms using the .Net graphics engine.
    Public Overloads Overrides Sub Draw(ByVal g As System.Drawing.Graphics, Optional ByVal drawScale As Single = 1.0)

        ' Makes sure the bottom right corner is never directly under the top left corner so the user will always 
        ' be able to grab the bar code in the designer by clicking within the place marker rect.
        If Math.Abs(X2 - X1) < 10 Then X2 = X1 + If(X2 < X1, -10, 10)
        ' This enforces a minimum size of 10 units on each axis and changes the stored corners,
        ' keeping the second corner on its side of the first. After one draw even a zero-size
        ' item no longer reports IsEmpty.
        If Math.Abs(Y2 - Y1) < 10 Then Y2 = Y1 + If(Y2 < Y1, -10, 10)


        ' Get the bounds of this object so we'll know where to draw it.
        Dim R As RectangleF = GetBoundsF()
        Dim barcode As New BarcodeProfessional

        BarcodeProfessional.LicenseOwner = "YOUR-LICENSE-OWNER"
        BarcodeProfessional.LicenseKey = "YOUR-LICENSE-KEY"
        ' Both setup routines run on every draw, and both resolve ContentType into Code. For any
        ' content type other than Fixed, Code is overwritten with the resolved text, and that text
        ' is what GetObjectData then saves.
        SetBarCodeProperties(barcode)

        Dim cobCode As New C1.Win.C1BarCode.C1BarCode
        Dim cobQRCode As New C1.Win.C1BarCode.C1QRCode
        SetBarCodePropertiesC1(cobCode, cobQRCode)

        ' Get the bar code image.
        Dim BCImage As Image = Nothing
        Dim BarCodeImage As Bitmap = Nothing
        Try

            ' DataMatrix is rendered by BarcodeProfessional at the item's DPI, QR by C1QRCode, and
            ' every other symbology by C1BarCode. Any exception from rendering, such as characters
            ' the symbology cannot encode, goes to the Catch block.
            If Symbology = ZALVOLORSymbologies.DataMatrix Then
                BCImage = barcode.GetBarcodeImage(CSng(DPI))
            ElseIf Symbology = ZALVOLORSymbologies.QRCode Then
                BCImage = cobQRCode.GetImage(Imaging.ImageFormat.Bmp)
            Else
                BCImage = cobCode.GetImage(Imaging.ImageFormat.Bmp)
            End If

            BarCodeImage = New Bitmap(BCImage, BCImage.Width, BCImage.Height)
            ' The sizes below divide by the image resolution, so it is the item's own DPI (a new
            ' bitmap under Mono has none, 0).
            BarCodeImage.SetResolution(DPI, DPI)
            ' Not sure if this will work with barcode images.
            Select Case BarcodeRotation
                ' Only 0, 90, 180 and 270 rotate the image; any other value leaves it unrotated. A
                ' rotation of 90 or 270 swaps the bitmap's width and height, which the aspect
                ' ratio below uses.
                Case 0
                    BarCodeImage.RotateFlip(RotateFlipType.RotateNoneFlipNone)
                Case 90
                    BarCodeImage.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case 180
                    BarCodeImage.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case 270
                    BarCodeImage.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
            ' add ability to maintain aspect ratio of data matrix barcode
            If CanResize = True Then
                ' The bitmap's width-to-height ratio is kept. For an image of 100 x 50 the ratio
                ' is 2. If the drag changed height more than width, a height of 200 gives a width
                ' of 400; otherwise width drives height.
                If Symbology = ZALVOLORSymbologies.DataMatrix OrElse Symbology = ZALVOLORSymbologies.QRCode Then ' maintain the aspect ratio of the data matrix barcode
                    ' try to maintain aspect ratio of datamatrix barcode
                    Dim daratio As Single = Convert.ToSingle(BarCodeImage.Width) / Convert.ToSingle(BarCodeImage.Height)
                    Dim iheight As Int16 = 0
                    Dim iwidth As Integer = 0
                    ' The size from the last draw, in inches, is converted back to pixels, so each
                    ' difference is how far that side was dragged since then. Before the first
                    ' draw the originals are 0, so each difference is the full box size.
                    iheight = Convert.ToInt16(R.Height - (OriginalHeight * BarCodeImage.VerticalResolution))
                    iwidth = Convert.ToInt16(R.Width - (OriginalWidth * BarCodeImage.HorizontalResolution))

                    If Math.Abs(CInt(iheight)) > Math.Abs(iwidth) Then
                        R.Width = R.Height * daratio
                    Else
                        R.Height = R.Width / daratio
                    End If

                    ' Writing Width and Height moves the stored corners through SetWidth and
                    ' SetHeight, so each draw can change the item's geometry.
                    Width = R.Width / BarCodeImage.HorizontalResolution
                    Height = R.Height / BarCodeImage.VerticalResolution
                Else
                    Width = R.Width / BarCodeImage.HorizontalResolution
                    Height = R.Height / BarCodeImage.VerticalResolution
                End If
            Else
                ' With resizing off, the box snaps to the image's pixel size, whatever size was
                ' dragged.
                R.Width = BarCodeImage.Width
                R.Height = BarCodeImage.Height
                Width = R.Width / BarCodeImage.HorizontalResolution
                Height = R.Height / BarCodeImage.VerticalResolution
            End If

            ' Set the original width and height for reference when resizing
            OriginalHeight = Me.Height
            OriginalWidth = Me.Width
            ' Padding shrinks the image inside the box, anchored at its top-left corner. A 200 wide
            ' box with 10 left and 20 right padding draws 170 wide, starting 10 right of that corner.
            Dim locX As Integer = (Math.Min(X1, X2) + PaddingLeft)
            Dim locY As Integer = (Math.Min(Y1, Y2) + PaddingTop)
            Dim barwidth As Integer = Convert.ToInt32(R.Width) - PaddingLeft - PaddingRight
            Dim barheight As Integer = Convert.ToInt32(R.Height) - PaddingTop - PaddingBottom
            ' Draw the image to the screen
            g.SmoothingMode = SmoothingMode.None

            g.DrawImage(BarCodeImage, locX, locY, barwidth, barheight)

        Catch ex As Exception
            ' The error text includes the current Code and is drawn at the top-left corner, turned
            ' by Rotation.
            ' This transform is undone once the text is drawn.
            Dim strError As String = String.Format("Invalid Character(s) For Bar Code:{0}[{1}]", Environment.NewLine, Code)

            Dim SF As New StringFormat
            SF.Alignment = StringAlignment.Near
            SF.LineAlignment = StringAlignment.Near
            SF.Trimming = StringTrimming.Character
            Dim errFont As New Font("Tahoma", 12, FontStyle.Regular)
            Dim errBrush As New SolidBrush(Color.Black)

            ' rotate
            Dim gs As GraphicsState = g.Save()
            g.TranslateTransform(Math.Min(X1, X2), Math.Min(Y1, Y2))
            g.RotateTransform(Rotation)
            g.DrawString(strError, errFont, errBrush, 0, 0, SF)
            g.Restore(gs)
            errBrush.Dispose()
            errFont.Dispose()
            SF.Dispose()
        Finally
            If BarCodeImage IsNot Nothing Then BarCodeImage.Dispose()
            If BCImage IsNot Nothing Then BCImage.Dispose()
            barcode.Dispose()
            cobCode.Dispose()
            cobQRCode.Dispose()
        End Try


        ' Draw the sizing handles if selected and in designer mode.
        If EditMode AndAlso IsSelected Then
            ' R already holds the size adjusted above, so the handles match the drawn image.
            DrawBarcodeGrabRect(g, R)
        End If

        ' ResetTransform so it doesn't mess up anything.
        g.ResetTransform()
    End Sub

    ''' <summary>
    ''' Sets the various properties of the ActiveBarcode when ready to draw it to the screen.
    ''' </summary>
    ''' <param name="bcp">A BarcodeProfessional object set up with the current bar code.</param>
    ''' <remarks></remarks>
    Private Sub SetBarCodeProperties(ByVal bcp As BarcodeProfessional)
        ' Checksum display, start/stop characters and an added checksum are off for every
        ' symbology; the per-case lines repeat these defaults.
        bcp.DisplayChecksum = False
        bcp.DisplayStartStopChar = False
        bcp.AddChecksum = False
        Select Case Symbology
            Case ZALVOLORSymbologies.Code39
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.Code39
            Case ZALVOLORSymbologies.Code93
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.Code93
            Case ZALVOLORSymbologies.Code128
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.Code128
                bcp.Code128CharSet = Neodynamic.WinControls.BarcodeProfessional.Code128.ASCII
            Case ZALVOLORSymbologies.Industrial2of5
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.Industrial2of5
                bcp.DisplayChecksum = False
            Case ZALVOLORSymbologies.CodaBar
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.CodaBar
                bcp.DisplayStartStopChar = False
            Case ZALVOLORSymbologies.PostNet
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.PostNet
            Case ZALVOLORSymbologies.Ean13
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.EAN13
            Case ZALVOLORSymbologies.Ean8
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.Ean8
            Case ZALVOLORSymbologies.DataMatrix
                bcp.Symbology = Neodynamic.WinControls.BarcodeProfessional.Symbology.DataMatrix
        End Select

        Dim strKey As String = String.Empty

        ' Code to handle the case where we are actually filling the bar code with data from the xml file. 
        ' The ReportData will actually have a value.
        Select Case ContentType
            Case BarCodeContentType.TextFromFile1
                ' In the designer the column name itself is shown as the code, so no data row is
                ' needed.
                If EditMode Then
                    Code = "TextFromFile1"
                Else
                    strKey = "TextFromFile1"
                End If
            Case BarCodeContentType.TextFromFile2
                If EditMode Then
                    Code = "TextFromFile2"
                Else
                    strKey = "TextFromFile2"
                End If
            Case BarCodeContentType.TextFromFile3
                If EditMode Then
                    Code = "TextFromFile3"
                Else
                    strKey = "TextFromFile3"
                End If
            Case BarCodeContentType.TextFromFile4
                If EditMode Then
                    Code = "TextFromFile4"
                Else
                    strKey = "TextFromFile4"
                End If
            Case BarCodeContentType.TextFromFile5
                If EditMode Then
                    Code = "TextFromFile5"
                Else
                    strKey = "TextFromFile5"
                End If
            Case BarCodeContentType.TextFromFile6
                If EditMode Then
                    Code = "TextFromFile6"
                Else
                    strKey = "TextFromFile6"
                End If
            Case BarCodeContentType.SerialNumber
                If EditMode Then
                    Code = "SerialNumber"
                Else
                    strKey = "SerialNumber"
                End If
            Case BarCodeContentType.TransactionInfo
                If EditMode Then
                    Code = "TransactionInfo"
                Else
                    strKey = "TransactionInfo"
                End If
            Case BarCodeContentType.CurrentDate
                ' The short date format follows the current culture, so the encoded text depends
                ' on the machine's regional settings.
                Code = DateTime.Now.ToShortDateString
            Case BarCodeContentType.CurrentDateTime
                Code = DateTime.Now.ToShortDateString & " " & DateTime.Now.ToShortTimeString
        End Select

        ' At run time the key names a column of ReportData. DBNull gives an empty code. A missing
        ' row or column gives "[key] Not Found", and that text is encoded into the bar code.
        If Not String.IsNullOrEmpty(strKey) Then
            If ReportData IsNot Nothing Then
                If ReportData.Table.Columns.Contains(strKey) Then
                    Code = IIf(ReportData(strKey) Is DBNull.Value, "", ReportData(strKey).ToString).ToString
                Else
                    Code = String.Format("[{0}] Not Found", strKey)
                End If
            Else
                Code = String.Format("[{0}] Not Found", strKey)
            End If
        End If

        bcp.Code = Code
        bcp.DisplayCode = DisplayCode
    End Sub

    ''' <summary>
    ''' Sets the various properties of the C1BarCode when ready to draw it to the screen.
    ''' </summary>
    ''' <param name="cobBarcode">A C1BarCode object set up with the current bar code.</param>
    ''' <param name="cobQRCode">A C1QRCode object set up with the current QR code.</param>
    ''' <remarks></remarks>
    Private Sub SetBarCodePropertiesC1(ByVal cobBarcode As C1.Win.C1BarCode.C1BarCode, ByVal cobQRCode As C1.Win.C1BarCode.C1QRCode)
        Select Case Symbology
            Case ZALVOLORSymbologies.Code39
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.Code39
            Case ZALVOLORSymbologies.Code93
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.Code93
            Case ZALVOLORSymbologies.Code128
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.Code128
            Case ZALVOLORSymbologies.Industrial2of5
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.Code2of5Industrial
            Case ZALVOLORSymbologies.CodaBar
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.CodabarSimple
            Case ZALVOLORSymbologies.PostNet
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.PostNet
            Case ZALVOLORSymbologies.Ean13
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.EAN13
            Case ZALVOLORSymbologies.Ean8
                cobBarcode.CodeType = C1.Win.C1BarCode.CodeTypeEnum.EAN8
            Case ZALVOLORSymbologies.QRCode
                cobQRCode.CodeVersion = 0
        End Select

        Dim strKey As String = String.Empty

        ' Code to handle the case where we are actually filling the bar code with data from the xml file. 
        ' The ReportData will actually have a value.
        Select Case ContentType
            Case BarCodeContentType.TextFromFile1
                If EditMode Then
                    Code = "TextFromFile1"
                Else
                    strKey = "TextFromFile1"
                End If
            Case BarCodeContentType.TextFromFile2
                If EditMode Then
                    Code = "TextFromFile2"
                Else
                    strKey = "TextFromFile2"
                End If
            Case BarCodeContentType.TextFromFile3
                If EditMode Then
                    Code = "TextFromFile3"
                Else
                    strKey = "TextFromFile3"
                End If
            Case BarCodeContentType.TextFromFile4
                If EditMode Then
                    Code = "TextFromFile4"
                Else
                    strKey = "TextFromFile4"
                End If
            Case BarCodeContentType.TextFromFile5
                If EditMode Then
                    Code = "TextFromFile5"
                Else
                    strKey = "TextFromFile5"
                End If
            Case BarCodeContentType.TextFromFile6
                If EditMode Then
                    Code = "TextFromFile6"
                Else
                    strKey = "TextFromFile6"
                End If
            Case BarCodeContentType.SerialNumber
                If EditMode Then
                    Code = "SerialNumber"
                Else
                    strKey = "SerialNumber"
                End If
            Case BarCodeContentType.TransactionInfo
                If EditMode Then
                    Code = "TransactionInfo"
                Else
                    strKey = "TransactionInfo"
                End If
            Case BarCodeContentType.CurrentDate
                Code = DateTime.Now.ToShortDateString
            Case BarCodeContentType.CurrentDateTime
                Code = DateTime.Now.ToShortDateString & " " & DateTime.Now.ToShortTimeString
        End Select

        If Not String.IsNullOrEmpty(strKey) Then
            If ReportData IsNot Nothing Then
                If ReportData.Table.Columns.Contains(strKey) Then
                    Code = IIf(ReportData(strKey) Is DBNull.Value, "", ReportData(strKey).ToString).ToString
                Else
                    Code = String.Format("[{0}] Not Found", strKey)
                End If
            Else
                Code = String.Format("[{0}] Not Found", strKey)
            End If
        End If
        If Symbology = ZALVOLORSymbologies.QRCode Then
            cobQRCode.Text = Code
            cobQRCode.Visible = DisplayCode
        Else
            cobBarcode.Text = Code
            cobBarcode.ShowText = DisplayCode
        End If


    End Sub

    ''' <summary>
    ''' Draws a new point to the screen as the cursor is moved and the bar code is being 
    ''' sized in the designer window.
    ''' </summary>
    ''' <param name="x">X-coordinate in DPI.</param>
    ''' <param name="y">Y-coordinate in DPI.</param>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub NewPoint(ByVal x As Integer, ByVal y As Integer)
        ' During a drag the moving corner can pass the fixed one. Left, Top, Width and Height use
        ' Min and Max, so either order works.
        X2 = x
        Y2 = y
    End Sub

    ''' <summary>
    ''' Returns true if this bar code object is startX = stopX and startY = stopY
    ''' </summary>
    ''' <returns>True if starting and stopping coordinates are equal.</returns>
    ''' <remarks></remarks>
    Public Overrides Function IsEmpty() As Boolean
        ' Only a box whose two corners coincide counts as empty; a zero-width box with different Y
        ' values does not.
        Return (X1 = X2 AndAlso Y1 = Y2)
    End Function

    ' Serializes the bar code object so it can be saved off and recoverd.
    Public Overrides Sub GetObjectData(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        ' Symbology is written as an Integer and ContentType as its name; the private constructor
        ' reads them back the same way.
        With Info
            .AddValue("X1", X1, GetType(Single))
            .AddValue("X2", X2, GetType(Single))
            .AddValue("Y1", Y1, GetType(Single))
            .AddValue("Y2", Y2, GetType(Single))
            .AddValue("LineWidth", LineWidth, GetType(Integer))
            .AddValue("Symbology", Symbology, GetType(Integer))
            .AddValue("Code", Code, GetType(String))
            .AddValue("CanResize", CanResize, GetType(Boolean))
            .AddValue("ContentType", ContentType.ToString, GetType(String))
            .AddValue("FillColorArgb", FillColorArgb, GetType(Integer))
            .AddValue("ForeColorArgb", ForeColorArgb, GetType(Integer))
            .AddValue("Rotation", Rotation, GetType(Single))
            .AddValue("BarcodeRotation", BarcodeRotation, GetType(Single))
            .AddValue("DisplayCode", DisplayCode, GetType(Boolean))

            .AddValue("PaddingLeft", PaddingLeft, GetType(Integer))
            .AddValue("PaddingRight", PaddingRight, GetType(Integer))
            .AddValue("PaddingTop", PaddingTop, GetType(Integer))
            .AddValue("PaddingBottom", PaddingBottom, GetType(Integer))

        End With
    End Sub

End Class
