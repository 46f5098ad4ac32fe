#Region "Imports Statement"

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports System.IO
Imports System.ComponentModel

#End Region

''' <summary>
''' A report shape that draws a bitmap inside the rectangle between (X1,Y1) and (X2,Y2), stored in
''' pixels at 96 per inch. The corners may be stored in either order, so the inch properties read
''' through Min and Max.
''' </summary>
<Serializable()> _
Public Class DrawableImage
    Inherits Drawable

    ''' <summary>
    ''' Values start at 1 and are saved through the SizeMode attribute and the SizeMode
    ''' serialization key.
    ''' </summary>
    Public Enum SizeModes
        Normal = 1 'no stretching or compressing
        StretchImage = 2 'Graphic is stretched to fill the entire control, can cause distortion
        CenterImage = 3 'Center the graphic in the control
        Zoom = 4 'make the graphic as large as possible in the control - proportionally
    End Enum

    ''' <summary>
    ''' Fixed draws the stored Image. Each PictureFromFile value names a report data column of the
    ''' same name, e.g. "PictureFromFile2", whose value is read as a file path when the report is
    ''' drawn. Saved data keeps these by name, so renaming a member makes older saves load as Fixed.
    ''' </summary>
    Public Enum ImageContentType
        'Contains the image itself
        Fixed = 1

        'Require an association to a report field but a file name is used to supply the image
        PictureFromFile1 = 2
        PictureFromFile2 = 3
        PictureFromFile3 = 4
        PictureFromFile4 = 5
    End Enum

    <System.Xml.Serialization.XmlIgnore()> _
    Private mContentType As ImageContentType = ImageContentType.Fixed

    ''' <summary>
    ''' New images fit proportionally until SizeMode is changed.
    ''' </summary>
    Private mSizeMode As SizeModes = SizeModes.Zoom

    ''' <summary>
    ''' The left position of the image in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The left position of the image in inches.")> _
    Public Property Left As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round(Math.Min(X1, X2) / 96, 4)
        End Get
        Set(value As Double)
            ' Width is read before X1 moves because it is derived from X1 and X2. For example,
            ' with X1=96 and X2=288 (2 in wide), Left=0.5 gives X1=48 and X2=240.
            Dim preWidth As Double = Me.Width

            If X1 < X2 Then 'The graphic is left to right
                X1 = value * 96
                X2 = X1 + (preWidth * 96) 'keep the width the same
            ElseIf X2 < X1 Then 'The graphic is right to left
                X2 = value * 96
                X1 = X2 + (preWidth * 96) 'keep the width the same
            ElseIf X2 = X1 Then
                X1 = value * 96
                X2 = value * 96
            End If
        End Set
    End Property

    ''' <summary>
    ''' The top position of the image in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The top position of the image in inches.")> _
    Public Property Top As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round(Math.Min(Y1, Y2) / 96, 4)
        End Get
        Set(value As Double)
            ' Height is kept for the same reason as in Left. For example, with Y1=96 and Y2=192,
            ' Top=0 gives Y1=0 and Y2=96.
            Dim preHeight As Double = Me.Height 'save the Height in case we need it
            If Y1 < Y2 Then 'The graphic is top to bottom
                Y1 = value * 96
                Y2 = Y1 + (preHeight * 96) 'keep the height the same
            ElseIf Y2 < Y1 Then 'The graphic is bottom to top
                Y2 = value * 96
                Y1 = Y2 + (preHeight * 96) 'keep the height the same
            ElseIf Y1 = Y2 Then
                Y1 = value * 96
                Y2 = value * 96
            End If
        End Set
    End Property

    ''' <summary>
    ''' The width of the image in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The width of the image in inches.")> _
    Public Property Width As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round((Math.Max(X1, X2) - Math.Min(X1, X2)) / 96, 4)
        End Get
        Set(value As Double)
            ' The sign is dropped because direction comes from which of X1 and X2 is larger, not
            ' from the value.
            value = Math.Abs(value)

            ' The smaller edge stays put and the larger one moves. For example, with X1=96, X2=48
            ' and Width=1, X1 becomes 48+96=144.
            If X1 <= X2 Then
                X2 = X1 + (value * 96)
            ElseIf X1 > X2 Then 'the line is right to left
                X1 = X2 + (value * 96)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The height of the image in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The height of the image in inches.")> _
    Public Property Height As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round((Math.Max(Y1, Y2) - Math.Min(Y1, Y2)) / 96, 4)
        End Get
        Set(value As Double)
            ' As in Width, the smaller of Y1 and Y2 stays fixed and the sign is ignored.
            value = Math.Abs(value)

            If Y1 <= Y2 Then
                Y2 = Y1 + (value * 96)
            ElseIf Y1 > Y2 Then 'the line is bottom to top
                Y1 = Y2 + (value * 96)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The type of content to display in the image field.  Fixed indicates to use the contents of the [Image] property.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlAttribute()> _
    <System.ComponentModel.Category("Image")> _
    <System.ComponentModel.Description("The type of content to display in the image field.  Fixed indicates to use the contents of the [Image] property.")> _
    <System.ComponentModel.Editor(GetType(ImageContentTypeComboBox), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ContentType() As ImageContentType
        Get
            Return mContentType
        End Get
        Set(value As ImageContentType)
            mContentType = value
        End Set
    End Property

    ''' <summary>
    ''' The image to be displayed in the image field.  This will be overridden for all ContentTypes except Fixed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Image")> _
    <System.ComponentModel.Description("The image to be displayed in the image field.  This will be overridden for all ContentTypes except Fixed.")> _
    Public Property Image As Bitmap
        Get
            Return mImageBitmap
        End Get
        Set(value As Bitmap)
            mImageBitmap = value
        End Set
    End Property

    ''' <summary>
    ''' The border width of the image in pixels.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("The border width of the image in pixels.")> _
    Public Property BorderWidth As Integer
        Get
            ' BorderWidth shares the base LineWidth, so it is saved under the LineWidth key.
            Return LineWidth
        End Get
        Set(value As Integer)
            ' The value is clamped to 0..30 pixels. At 0, Draw skips the border.
            If value > 30 Then
                value = 30
            ElseIf value < 0 Then
                value = 0
            End If

            LineWidth = value
        End Set
    End Property

    ''' <summary>
    ''' The border color of the image.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("The border color of the image.")> _
    Public Property BorderColor As Color
        Get
            ' BorderColor shares ForeColor, which is saved as ForeColorArgb.
            Return ForeColor
        End Get
        Set(value As Color)
            ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Controls how the image field will handle image placement and sizing.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Xml.Serialization.XmlAttribute("SizeMode")> _
    <System.ComponentModel.Category("Image")> _
    <System.ComponentModel.Description("Controls how the image field will handle image placement and sizing.")> _
    Public Property SizeMode() As SizeModes
        Get
            Return mSizeMode
        End Get
        Set(value As SizeModes)
            mSizeMode = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of the image.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("The background color of the image.")> _
    Public Property BackColor As Color
        Get
            ' BackColor shares FillColor, which is saved as FillColorArgb.
            Return FillColor
        End Get
        Set(value As Color)
            FillColor = value
        End Set
    End Property

    ''' <summary>
    ''' The image represented in Base64 form.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Used for serialization only</remarks>
    <System.ComponentModel.Browsable(False)> _
    <System.Xml.Serialization.XmlAttribute("ImageBitmap")> _
    Public Property ImageBase64 As String
        Get
            ' This is the only saved form of Image. It is the "ImageBitmap" XML attribute and the
            ' "ImageToBase64" serialization key.
            Return Utility.ImageToBase64(Me.Image)
        End Get
        Set(value As String)
            Me.Image = Utility.ImageFromBase64(value)
        End Set
    End Property

#Region "Constructors"

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to rebuild the shape from XML.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Coordinates are in pixels. With the defaults both corners are (0,0), so IsEmpty is true
    ''' until NewPoint sets the opposite corner.
    ''' </summary>
    Public Sub New(ImageBitmap As Bitmap, foreColor As Color, Optional lineWidth As Integer = 0, Optional newX1 As Single = 0, Optional newY1 As Single = 0, Optional newX2 As Single = 0, Optional newY2 As Single = 0)
        MyBase.New(foreColor, Nothing, lineWidth)

        Me.Image = ImageBitmap
        Me.X1 = newX1
        Me.Y1 = newY1
        Me.X2 = newX2
        Me.Y2 = newY2
    End Sub

    ''' <summary>
    ''' Key names and types must stay in step with GetObjectData, or older saved layouts will not
    ''' load.
    ''' </summary>
    Private Sub New(Info As SerializationInfo, Context As StreamingContext)
        With Info
            Me.X1 = .GetValue("X1", GetType(Single))
            Me.X2 = .GetValue("X2", GetType(Single))
            Me.Y1 = .GetValue("Y1", GetType(Single))
            Me.Y2 = .GetValue("Y2", GetType(Single))
            Me.LineWidth = .GetValue("LineWidth", GetType(Integer))
            ' Assigning ImageBase64 decodes straight into Image.
            Me.ImageBase64 = .GetValue("ImageToBase64", GetType(String))

            ' ContentType is matched by name, ignoring case. Any other text loads as Fixed instead
            ' of failing.
            Select Case .GetValue("ContentType", GetType(String)).ToString.ToUpper()
                Case "FIXED" : Me.ContentType = DrawableImage.ImageContentType.Fixed
                Case "PICTUREFROMFILE1" : Me.ContentType = DrawableImage.ImageContentType.PictureFromFile1
                Case "PICTUREFROMFILE2" : Me.ContentType = DrawableImage.ImageContentType.PictureFromFile2
                Case "PICTUREFROMFILE3" : Me.ContentType = DrawableImage.ImageContentType.PictureFromFile3
                Case "PICTUREFROMFILE4" : Me.ContentType = DrawableImage.ImageContentType.PictureFromFile4
                Case Else : Me.ContentType = DrawableImage.ImageContentType.Fixed
            End Select

            Me.FillColorArgb = .GetValue("FillColorArgb", GetType(Integer))
            Me.ForeColorArgb = .GetValue("ForeColorArgb", GetType(Integer))
            Me.SizeMode = .GetValue("SizeMode", GetType(SizeModes))
            Me.Rotation = .GetValue("Rotation", GetType(Single))
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Drawing happens in a frame moved to the top-left corner and rotated by Rotation.
    ''' ResetTransform at the end also clears any transform the caller set beforehand.
    ''' </summary>
    Public Overrides Sub Draw(g As Graphics, Optional ByVal drawScale As Single = 1)
        'Minimum size of the field is 10 pixels
        If Math.Abs(Me.X2 - Me.X1) < 10 Then Me.X2 = Me.X1 + If(Me.X2 < Me.X1, -10, 10)
        ' The second corner stays on its side of the first: X1=100 and X2=95 become X2=90.
        If Math.Abs(Me.Y2 - Me.Y1) < 10 Then Me.Y2 = Me.Y1 + If(Me.Y2 < Me.Y1, -10, 10)

        g.TranslateTransform(Math.Min(Me.X1, Me.X2), Math.Min(Me.Y1, Me.Y2))
        g.RotateTransform(Me.Rotation)

        ' Bounds is taken after the 10-pixel minimum has been applied to the stored corners.
        Dim Bounds As RectangleF = Me.GetBoundsF()

        Dim DataFieldName As String = String.Empty

        ' Only PictureFromFile types set a field name. Fixed leaves it empty, and the stored Image
        ' is drawn unchanged.
        Select Case ContentType
            Case ImageContentType.PictureFromFile1 : DataFieldName = "PictureFromFile1"
            Case ImageContentType.PictureFromFile2 : DataFieldName = "PictureFromFile2"
            Case ImageContentType.PictureFromFile3 : DataFieldName = "PictureFromFile3"
            Case ImageContentType.PictureFromFile4 : DataFieldName = "PictureFromFile4"
        End Select


        If Not String.IsNullOrEmpty(DataFieldName) Then
            Dim format As New StringFormat()
            format.Alignment = StringAlignment.Near
            format.LineAlignment = StringAlignment.Near
            format.Trimming = StringTrimming.Character
            Dim font As New Font("Tahoma", 12, FontStyle.Regular)
            Dim brush As New SolidBrush(Color.Black)

            ' In the designer, the column name is rendered as text into a new bitmap that replaces
            ' Image, so that placeholder is what ImageBase64 then saves.
            If EditMode Then
                Dim textSize = g.MeasureString(DataFieldName, font, New PointF(0, 0), format)
                ReplaceImage(New Bitmap(Convert.ToInt32(textSize.Width), Convert.ToInt32(textSize.Height)))
                Using textGraphics As Graphics = Graphics.FromImage(Me.Image)
                    textGraphics.DrawString(DataFieldName, font, brush, 0, 0, format)
                End Using

            Else
                Dim ImageFile As String = ""
                Dim ErrorMessage As String = ""

                ' A missing row or column, or a DBNull value, leaves the path empty. File.Exists
                ' returns False for an empty path, so these show "File Does Not Exist".
                If ReportData IsNot Nothing AndAlso ReportData.Table.Columns.Contains(DataFieldName) Then
                    ImageFile = IIf(ReportData(DataFieldName) Is DBNull.Value, "", Convert.ToString(ReportData(DataFieldName)))
                End If

                If File.Exists(ImageFile) Then
                    Try
                        ' A file that exists but cannot be loaded is reported as text in the field
                        ' instead of throwing out of Draw.
                        Using fileImage As System.Drawing.Image = System.Drawing.Image.FromFile(ImageFile)
                            ReplaceImage(New Bitmap(fileImage))
                        End Using
                    Catch ex As Exception
                        ErrorMessage = "Invalid" & vbNewLine & "ImageFile"
                    End Try
                Else
                    ErrorMessage = "File Does" & vbNewLine & "Not Exist"
                End If

                ' The message replaces Image, so a bad row still prints something visible in the
                ' field.
                If Not String.IsNullOrEmpty(ErrorMessage) Then
                    Dim textSize = g.MeasureString(ErrorMessage, font, New PointF(0, 0), format)
                    ReplaceImage(New Bitmap(Convert.ToInt32(textSize.Width), Convert.ToInt32(textSize.Height)))
                    Using errorGraphics As Graphics = Graphics.FromImage(Me.Image)
                        errorGraphics.DrawString(ErrorMessage, font, brush, 0, 0, format)
                    End Using
                End If
            End If

            format.Dispose()
            font.Dispose()
            brush.Dispose()
        End If

        ' With no image, only the background is painted, plus the border and grab handles below.
        If Me.Image Is Nothing Then
            'fill the entire bounding rect when the image is nothing
            Dim sBrush As New SolidBrush(Me.FillColor)
            g.FillRectangle(sBrush, Bounds)
            sBrush.Dispose()
        Else
            'fill the entire bounding rect with the background color
            g.InterpolationMode = InterpolationMode.HighQualityBicubic

            ' The background is filled before the image so transparent parts of the image show
            ' FillColor.
            Using sBrush As New SolidBrush(Me.FillColor)
                g.FillRectangle(sBrush, Bounds)
            End Using

            Select Case Me.SizeMode
                Case SizeModes.Zoom
                    ' SizeZoom allows you to view the entire image without cropping it.

                    ' Make sure you set the InterpolationMode, the default is bilinear
                    ' If the InterpolationMode is set to High or Low the extra white space around the transparent image will be enlarged.

                    ' the original aspect ratio is maintained and the image is made as large 
                    ' as possible but not stretched nor distorted
                    Dim zrect As RectangleF = Scaling.ProportionalScale(New RectangleF(0, 0, Image.Width, Image.Height), Bounds, False, False)

                    'We are already translated to the X1,Y1 corner, now translate the offset caused by the image placement within the new rect
                    'since we are relying on the current translation state we have to translate locally to the current (0,0) rather than keeping
                    'track of the overall state
                    Dim ztx As Single = Bounds.Width / 2 - zrect.Width / 2 + Bounds.Left 'translate x by A
                    Dim zty As Single = Bounds.Height / 2 - zrect.Height / 2 + Bounds.Top 'translate y by B

                    ' The image is drawn at the centring offset, less the Bounds corner the frame
                    ' already stands on, at the proportionally scaled size.
                    g.DrawImage(Me.Image, ztx - Bounds.Left, zty - Bounds.Top, zrect.Width, zrect.Height)

                Case SizeModes.StretchImage
                    ' StretchImage will distort the image (expand or shrink it horizontally and/or vertically)
                    g.DrawImage(Me.Image, 0, 0, Bounds.Width, Bounds.Height)

                ' An image that fits is drawn at 100%. Otherwise its top-left part, at most the
                ' size of Bounds, is drawn. For example, a 300x80 image in 200x100 bounds draws
                ' its left 200x80 pixels.
                Case SizeModes.Normal
                    ' If the bitmap is smaller or equal than the bounds then display at 100%
                    ' If the bitmap is larger then show the relevant sub-part of this bitmap
                    If Me.Image.Width <= Bounds.Width AndAlso Me.Image.Height <= Bounds.Height Then
                        g.DrawImage(Me.Image, 0, 0, Me.Image.Width, Me.Image.Height)
                    Else
                        Dim w As Single = Me.Image.Width
                        Dim h As Single = Me.Image.Height

                        If Me.Image.Width > Bounds.Width Then
                            w = Bounds.Width
                        End If

                        If Me.Image.Height > Bounds.Height Then
                            h = Bounds.Height
                        End If

                        Dim SelectionBox As New RectangleF(0, 0, w, h)

                        ' w and h never exceed the image size, so the clone rectangle stays inside
                        ' the bitmap. The temporary copy is disposed once it has been drawn.
                        Using bmNew As Bitmap = Me.Image.Clone(SelectionBox, Me.Image.PixelFormat)
                            g.DrawImage(bmNew, 0, 0, w, h)
                        End Using
                    End If

                ' Any dimension larger than Bounds is cropped around the image centre.
                Case SizeModes.CenterImage
                    ' If the image is larger than the bounds then the middle part of it will be displayed
                    If Me.Image.Width <= Bounds.Width AndAlso Me.Image.Height <= Bounds.Height Then
                        'Not Stretching to fill - Compute Center of Picture Box
                        Dim pcx As Single = Bounds.Width / 2 - Convert.ToSingle(Me.Image.Width) / 2 + Bounds.Left 'translate x
                        Dim pcy As Single = Bounds.Height / 2 - Convert.ToSingle(Me.Image.Height) / 2 + Bounds.Top 'translate y

                        g.DrawImage(Me.Image, pcx - Bounds.Left, pcy - Bounds.Top, Me.Image.Width, Me.Image.Height)
                    Else
                        Dim w As Single = Me.Image.Width
                        Dim h As Single = Me.Image.Height
                        Dim x As Single = 0
                        Dim y As Single = 0

                        If Me.Image.Width > Bounds.Width Then
                            w = Bounds.Width
                            ' This picks the middle columns. For example, a 300-pixel-wide image
                            ' in 200-pixel bounds gives x=150-100=50, taking columns 50 to 249.
                            x = Convert.ToSingle(Me.Image.Width) / 2 - Bounds.Width / 2
                        End If

                        If Me.Image.Height > Bounds.Height Then
                            h = Bounds.Height
                            ' Same as x, for the middle rows.
                            y = Convert.ToSingle(Me.Image.Height) / 2 - Bounds.Height / 2
                        End If

                        Dim SelectionBox As New RectangleF(x, y, w, h)

                        ' The cropped copy is disposed after drawing.
                        Using bmNew As Bitmap = Me.Image.Clone(SelectionBox, Me.Image.PixelFormat)
                            If h < Bounds.Height Then
                                'Not Stretching to fill - Compute Center of Picture Box vertically
                                y = Bounds.Height / 2 - Convert.ToSingle(bmNew.Height) / 2 + Bounds.Top  'translate y
                            Else
                                y = Bounds.Top
                            End If

                            If w < Bounds.Width Then
                                'Not Stretching to fill - Compute Center of Picture Box horizontally
                                x = Bounds.Width / 2 - Convert.ToSingle(bmNew.Width) / 2 + Bounds.Left  'translate x
                            Else
                                x = Bounds.Left
                            End If

                            'the frame stands on the top left corner of Bounds, so that corner is taken off x and y
                            g.DrawImage(bmNew, x - Bounds.Left, y - Bounds.Top, w, h)
                        End Using
                    End If
            End Select

            'Update the image coordinates to the bounds
            Me.X2 = If(Me.X2 < Me.X1, Bounds.X, Bounds.X + Bounds.Width)
            ' Every draw with an image rewrites the second corner from Bounds, on its side.
            Me.Y2 = If(Me.Y2 < Me.Y1, Bounds.Y, Bounds.Y + Bounds.Height)
        End If

        'Draw the border
        If Me.LineWidth > 0 Then
            ' The border is drawn after the image so it sits on top. The pen is disposed straight
            ' away.
            Dim p As New Pen(Me.ForeColor, Me.LineWidth)
            g.DrawRectangle(p, 0, 0, Bounds.Width, Bounds.Height)
            p.Dispose()
        End If

        ' Grab handles are drawn last, only in the designer and only for the selected shape, so
        ' they stay above the image and border.
        If EditMode AndAlso IsSelected Then DrawGrabRect(g, Bounds)

        ' This clears the translate and rotate so the next shape starts from an identity
        ' transform.
        g.ResetTransform()
    End Sub

    ''' <summary>
    ''' Only the second corner follows the mouse. X1,Y1 stay where the drag began.
    ''' </summary>
    Public Overrides Sub NewPoint(ByVal x As Integer, ByVal y As Integer)
        X2 = x
        Y2 = y
    End Sub

    ''' <summary>
    ''' The shape is empty when both corners coincide, as they do right after construction with
    ''' default coordinates.
    ''' </summary>
    Public Overrides Function IsEmpty() As Boolean
        Return (X1 = X2 AndAlso Y1 = Y2)
    End Function

    <System.Xml.Serialization.XmlIgnore()> _
    Private mImageBitmap As Bitmap

    ''' <summary>
    ''' Sets the drawn image and disposes the one it replaces.
    ''' </summary>
    Private Sub ReplaceImage(newImage As Bitmap)
        Dim oldImage As Bitmap = mImageBitmap
        mImageBitmap = newImage
        If oldImage IsNot Nothing AndAlso oldImage IsNot newImage Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' Key names and types must match the private constructor. ContentType is saved by name, so its
    ''' numeric values can change without breaking saved data.
    ''' </summary>
    Public Overrides Sub GetObjectData(Info As SerializationInfo, Context As StreamingContext)
        With Info
            .AddValue("X1", Me.X1, GetType(Single))
            .AddValue("X2", Me.X2, GetType(Single))
            .AddValue("Y1", Me.Y1, GetType(Single))
            .AddValue("Y2", Me.Y2, GetType(Single))
            .AddValue("LineWidth", Me.LineWidth, GetType(Integer))
            .AddValue("ImageToBase64", Me.ImageBase64, GetType(String))
            .AddValue("ContentType", Me.ContentType.ToString(), GetType(String))
            .AddValue("FillColorArgb", Me.FillColorArgb, GetType(Integer))
            .AddValue("ForeColorArgb", Me.ForeColorArgb, GetType(Integer))
            .AddValue("SizeMode", Me.SizeMode, GetType(SizeModes))
            .AddValue("Rotation", Me.Rotation, GetType(Single))
        End With
    End Sub
End Class
