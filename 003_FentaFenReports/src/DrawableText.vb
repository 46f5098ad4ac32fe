' Renders a text field whose content is fixed text, the current date or date-time, or a named
' column of the current report data row, as chosen by ContentType. Draw resolves the content into
' Text, measures it, resizes the field's corners to fit, and draws under a translate-and-rotate
' transform that pivots on X1,Y1. The Font is persisted in an XML attribute as a base64
' BinaryFormatter blob, and is read back through a binder that admits only font-related types. The
' public MaxWidth and EvaluateNeedForWordWrap fields are read by Draw to decide whether wrapping
' is switched on.
Imports System.Drawing.Printing
Imports System.Xml.Serialization

<Serializable()> _
Public Class DrawableText
    Inherits Drawable

    ''' <summary>
    ''' Both persistence paths store this value by name, so renaming a member breaks loading of
    ''' saved layouts. Unknown names fall back to Fixed only in the binary path.
    ''' </summary>
    Public Enum TextContentType
        Fixed = 1
        CurrentDate = 2
        CurrentDateTime = 3
        SerialNumber = 4
        TextFromFile1 = 5
        TextFromFile2 = 6
        TextFromFile3 = 7
        TextFromFile4 = 8
        TextFromFile5 = 9
        TextFromFile6 = 10
        TransactionInfo = 11
    End Enum

    ''' <summary>
    ''' Limits BinaryFormatter deserialization of the Font attribute to the five listed types; any
    ''' other type name raises SerializationException instead of being loaded. Matching uses
    ''' typeName only, and assemblyName is ignored.
    ''' </summary>
    Private Class FontBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Select Case typeName
                Case "System.Drawing.Font"
                    Return GetType(Font)
                Case "System.Drawing.FontStyle"
                    Return GetType(FontStyle)
                Case "System.Drawing.GraphicsUnit"
                    Return GetType(GraphicsUnit)
                Case "System.String"
                    Return GetType(String)
                Case "System.Single"
                    Return GetType(Single)
            End Select
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in font data: " & typeName)
        End Function
    End Class

#Region "Properties"
<XmlAttribute()> _
<System.ComponentModel.Category("Data")> _
<System.ComponentModel.Description("The type of content to display in the text field.  Fixed indicates to use the contents of the [Text] property.")> _
<System.ComponentModel.Editor(GetType(TextContentTypeComboBox), GetType(System.Drawing.Design.UITypeEditor))> _
Public Property ContentType() As TextContentType
    Get
        Return mContentType
    End Get
    Set(ByVal value As TextContentType)
        mContentType = value
    End Set
End Property
''' <summary>
''' New fields start as Fixed, which Draw leaves untouched, so Text is shown as entered.
''' </summary>
<XmlIgnore()> _
Private mContentType As TextContentType = TextContentType.Fixed

<XmlAttribute()> _
<System.ComponentModel.Category("Data")> _
<System.ComponentModel.Description("The text to be displayed in the text field.  This will be overridden for all ContentTypes except Fixed.")> _
Public Property Text() As String
    Get
        Return Me.mText
    End Get
    Set(ByVal value As String)
        Me.mText = value
    End Set
End Property
<XmlIgnore()> _
Public mText As String = ""

<XmlIgnore()> _
<System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("The font used to display text in the text field.")> _
Public Property Font() As Font
    Get
        Return Me.mFont
    End Get
    Set(ByVal value As Font)
        Me.mFont = value
    End Set
End Property
''' <summary>
''' Starts as Nothing, and Draw returns without drawing anything until a font is assigned.
''' </summary>
<XmlIgnore()> _
Public mFont As Font

<XmlIgnore()> _
<System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("The font color used to display text in the text field.")> _
Public Property FontColor() As Color
    Get
        Return Me.mFontColor
    End Get
    Set(ByVal value As Color)
        Me.mFontColor = value
    End Set
End Property
<XmlIgnore()> _
Private mFontColor As Color

''' <summary>
''' FontColor is XmlIgnore'd, so the colour travels in XML as its ARGB integer under the attribute
''' name FontColor.
''' </summary>
<System.ComponentModel.Browsable(False)> _
<XmlAttribute("FontColor")> _
Public Property FontColorArgb() As Integer
    Get
        Return FontColor.ToArgb()
    End Get
    Set(ByVal value As Integer)
        FontColor = Color.FromArgb(value)
    End Set
End Property

<System.ComponentModel.Browsable(False)> _
<XmlAttribute("Font")> _
Public Property FontToBase64() As String
    Get
        ' Any serialization failure yields an empty string, which the setter maps back to a
        ' Nothing font. A font that cannot be serialized is therefore lost rather than stopping
        ' the save.
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim stream As New System.IO.MemoryStream()
        Try
            formatter.Serialize(stream, Me.Font)
            Return System.Convert.ToBase64String(stream.ToArray())
        Catch
            Return String.Empty
        Finally
            stream.Close()
        End Try
    End Get
    Set(ByVal value As String)
        ' An empty attribute clears the font, which makes Draw skip the field.
        If String.IsNullOrEmpty(value) Then
            Me.Font = Nothing
            Exit Property
        End If
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' The binder must be set before Deserialize so that only font-related types can be created
        ' from the stored bytes. Invalid base64 or an unexpected type throws out of this setter,
        ' and Finally only closes the stream.
        formatter.Binder = New FontBinder()
        Dim stream As New System.IO.MemoryStream(System.Convert.FromBase64String(value))
        Try
            Me.Font = CType(formatter.Deserialize(stream), Font)
        Finally
            If Not (stream Is Nothing) Then stream.Close()
        End Try
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Layout")> _
<System.ComponentModel.Description("The left position of the text field in inches.")> _
Public Overloads Property Left() As Double
    Get
        Return Math.Round(Math.Min(Me.X1, Me.X2) / 96, 4)
    End Get
    Set(ByVal value As Double)
        Me.X1 = value * 96
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Layout")> _
<System.ComponentModel.Description("The top position of the text field in inches.")> _
Public Overloads Property Top() As Double
    Get
        Return Math.Round(Math.Min(Me.Y1, Me.Y2) / 96, 4)
    End Get
    Set(ByVal value As Double)
        ' Only Y1 moves; Draw always resets Y2 to Y1 plus the measured text height.
        Me.Y1 = value * 96
    End Set
End Property

<XmlAttribute()> _
<System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("Indicates whether or not the text should wrap.")> _
Public Property WordWrap() As Boolean
    Get
        Return mWordWrap
    End Get
    Set(ByVal value As Boolean)
        mWordWrap = value
    End Set
End Property
<XmlIgnore()> _
Public mWordWrap As Boolean = False
''' <summary>
''' Uses the same pixel units as X1. Draw compares the text width against MaxWidth - X1, and wraps
''' boxes that extend past it to that space.
''' </summary>
Public MaxWidth As Single

''' <summary>
''' Acts as a one-shot flag: Draw checks the unwrapped width once, may switch WordWrap on, then
''' clears the flag. Later text or font changes do not re-run the check, and the check never turns
''' wrapping off.
''' </summary>
Public EvaluateNeedForWordWrap As Boolean = False
#End Region

#Region "Construction"
Public Sub New()

End Sub

Public Sub New(ByVal content_Type As TextContentType, ByVal Text As String, ByVal ForeColor As Color, Optional ByVal X1 As Single = 0, Optional ByVal Y1 As Single = 0, Optional ByVal X2 As Single = 1, Optional ByVal Y2 As Single = 1)
    ' The base receives Nothing, which is an empty Color, as fill, and a line width of 0. The text
    ' itself is painted with FontColor, which this constructor does not set.
    MyBase.New(ForeColor, Nothing, 0)
    Me.ContentType = content_Type
    Me.Text = Text
    Me.X1 = X1
    Me.Y1 = Y1
    Me.X2 = X2
    Me.Y2 = Y2
End Sub

Private Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    With Info
        Me.X1 = .GetValue("X1", GetType(System.Single))
        Me.X2 = .GetValue("X2", GetType(System.Single))
        Me.Y1 = .GetValue("Y1", GetType(System.Single))
        Me.Y2 = .GetValue("Y2", GetType(System.Single))
        Me.LineWidth = .GetValue("LineWidth", GetType(System.Int32))
        ' Text is restored before ContentType, and Draw replaces it for every type except Fixed,
        ' so the saved Text only persists for Fixed fields.
        Me.Text = .GetValue("Text", GetType(String))
        Me.FontColorArgb = .GetValue("FontColorArgb", GetType(Integer))
        ' The setter decodes through FontBinder, so a corrupt or unexpected font blob aborts the
        ' whole deserialization.
        Me.FontToBase64 = .GetValue("FontToBase64", GetType(String))
        ' Matching is case-insensitive through ToUpper, and any unrecognised name, including Fixed
        ' itself, falls to Fixed.
        Select Case .GetValue("ContentType", GetType(String)).ToString.ToUpper
            Case "CURRENTDATE"
                Me.ContentType = TextContentType.CurrentDate
            Case "CURRENTDATETIME"
                Me.ContentType = TextContentType.CurrentDateTime
            Case "SERIALNUMBER"
                Me.ContentType = TextContentType.SerialNumber
            Case "TEXTFROMFILE1"
                Me.ContentType = TextContentType.TextFromFile1
            Case "TEXTFROMFILE2"
                Me.ContentType = TextContentType.TextFromFile2
            Case "TEXTFROMFILE3"
                Me.ContentType = TextContentType.TextFromFile3
            Case "TEXTFROMFILE4"
                Me.ContentType = TextContentType.TextFromFile4
            Case "TEXTFROMFILE5"
                Me.ContentType = TextContentType.TextFromFile5
            Case "TEXTFROMFILE6"
                Me.ContentType = TextContentType.TextFromFile6
            Case "TRANSACTIONINFO"
                Me.ContentType = TextContentType.TransactionInfo
            Case Else
                Me.ContentType = TextContentType.Fixed
        End Select
        Me.FillColorArgb = .GetValue("FillColorArgb", GetType(System.Int32))
        Me.ForeColorArgb = .GetValue("ForeColorArgb", GetType(System.Int32))
        Me.Rotation = .GetValue("Rotation", GetType(System.Single))
        Me.WordWrap = .GetValue("WordWrap", GetType(System.Boolean))
        Me.MaxWidth = .GetValue("MaxWidth", GetType(System.Single))
    End With
End Sub

#End Region

Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, Optional ByVal DrawScale As Single = 1.0!)
    ' Without a font nothing is measured or drawn, not even the selection handles.
    If Me.Font Is Nothing Then
        Return
    End If

    Dim sf As New System.Drawing.StringFormat()
    sf.Alignment = StringAlignment.Near
    sf.LineAlignment = StringAlignment.Near
    sf.Trimming = StringTrimming.Character

    Dim DataField As String = String.Empty
    ' Data-bound types show their field name as placeholder text while editing. Outside edit mode
    ' the name is kept in DataField and looked up below. Date types refresh Text from the clock on
    ' every draw, including in edit mode.
    Select Case Me.ContentType
        Case TextContentType.TextFromFile1
            If Me.EditMode Then Me.Text = "TextFromFile1" Else DataField = "TextFromFile1"
        Case TextContentType.TextFromFile2
            If Me.EditMode Then Me.Text = "TextFromFile2" Else DataField = "TextFromFile2"
        Case TextContentType.TextFromFile3
            If Me.EditMode Then Me.Text = "TextFromFile3" Else DataField = "TextFromFile3"
        Case TextContentType.TextFromFile4
            If Me.EditMode Then Me.Text = "TextFromFile4" Else DataField = "TextFromFile4"
        Case TextContentType.TextFromFile5
            If Me.EditMode Then Me.Text = "TextFromFile5" Else DataField = "TextFromFile5"
        Case TextContentType.TextFromFile6
            If Me.EditMode Then Me.Text = "TextFromFile6" Else DataField = "TextFromFile6"
        Case TextContentType.SerialNumber
            If Me.EditMode Then Me.Text = "SerialNumber" Else DataField = "SerialNumber"
        Case TextContentType.TransactionInfo
            If Me.EditMode Then Me.Text = "TransactionInfo" Else DataField = "TransactionInfo"
        Case TextContentType.CurrentDate
            Me.Text = DateTime.Now.ToShortDateString()
        Case TextContentType.CurrentDateTime
            Me.Text = DateTime.Now.ToShortDateString() & " " & DateTime.Now.ToShortTimeString
    End Select
    ' A missing ReportData and a missing column both give "[name] Not Found", and a DBNull cell
    ' gives an empty string. For example, DataField SerialNumber with no such column shows
    ' [SerialNumber] Not Found.
    If Not String.IsNullOrEmpty(DataField) Then
        If Not Me.ReportData Is Nothing Then
            If Me.ReportData.Table.Columns.Contains(DataField) Then
                Me.Text = IIf(Me.ReportData(DataField) Is DBNull.Value, "", Convert.ToString(Me.ReportData(DataField)))
            Else
                Me.Text = String.Format("[{0}] Not Found", DataField)
            End If
        Else
            Me.Text = String.Format("[{0}] Not Found", DataField)
        End If
    End If

    If Me.EvaluateNeedForWordWrap Then
        ' Measures the unwrapped text and turns wrapping on when it is wider than the space from
        ' X1 to MaxWidth. With X1 = 100 and MaxWidth = 700, a 650-pixel string turns wrapping on.
        If g.MeasureString(Me.Text, Me.Font, New PointF(0, 0), sf).Width > (Me.MaxWidth - Me.X1) Then
            Me.WordWrap = True
        End If
        Me.EvaluateNeedForWordWrap = False
    End If

    Dim sizeF As System.Drawing.SizeF
    If Me.WordWrap Then
        ' A box past MaxWidth, or with X2 = 0, wraps to the remaining space. Otherwise the text
        ' wraps within the box width plus 5 pixels, so X1 = 100 and X2 = 250 wrap at 155.
        If Me.X2 > Me.MaxWidth OrElse Me.X2 = 0 Then
            sizeF = g.MeasureString(Me.Text, Me.Font, CType(Me.MaxWidth - Me.X1, Integer))
        Else
            sizeF = g.MeasureString(Me.Text, Me.Font, CType(Me.X2 - Me.X1 + 5, Integer))
        End If
    Else
        sizeF = g.MeasureString(Me.Text, Me.Font, New PointF(0, 0), sf)
    End If
    ' ToSize truncates the fractional measured size to whole pixels.
    Dim size As System.Drawing.Size = sizeF.ToSize()

    ' Unwrapped fields always move X2 to the text's right edge. Wrapped fields keep a user-set X2
    ' unless it lies beyond MaxWidth or is 0, in which case X2 becomes X1 plus the measured width
    ' plus 25.
    If Not Me.WordWrap Then
        Me.X2 = Me.X1 + size.Width
    Else
        If Me.X2 > Me.MaxWidth OrElse Me.X2 = 0 Then
            Me.X2 = Me.X1 + size.Width + 25
        End If
    End If
    Me.Y2 = Me.Y1 + size.Height

    Dim brush As New SolidBrush(Me.FontColor)
    ' Bounds are taken after X2 and Y2 are updated, so the grab rectangle fits the measured text.
    Dim rectf As RectangleF = Me.GetBoundsF()

    ' Rotation pivots on X1,Y1 rather than on the smaller corner, and the text is drawn at the
    ' origin.
    g.TranslateTransform(X1, Y1)
    g.RotateTransform(Me.Rotation)


    If Me.WordWrap Then
        ' Wrapped text is drawn into the measured layout box so that lines break where they were
        ' measured; unwrapped text is drawn from a point and breaks only at explicit line breaks.
        g.DrawString(Me.Text, Me.Font, brush, New System.Drawing.RectangleF(0, 0, sizeF.Width, sizeF.Height), sf)
    Else
        g.DrawString(Me.Text, Me.Font, brush, 0, 0, sf)
    End If

    brush.Dispose()
    sf.Dispose()

    If Me.EditMode AndAlso Me.IsSelected Then
        Me.DrawGrabRect(g, rectf)
    End If
    ' ResetTransform sets the Graphics back to identity, dropping any transform the caller had
    ' applied.
    g.ResetTransform()
End Sub

Public Overrides Function IsEmpty() As Boolean
    ' Text made only of whitespace counts as empty.
    Return Me.Text.Trim = ""
End Function

Public Overrides Sub NewPoint(ByVal X As Integer, ByVal Y As Integer)
    ' The second corner follows the drag until Draw replaces X2 and Y2 from the measured text.
    Me.X2 = X
    Me.Y2 = Y
End Sub

Public Overrides Sub GetObjectData(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    ' Writes the key set read by the private constructor. Text is saved as it stood after the last
    ' Draw, so non-Fixed fields store their resolved value.
    Info.AddValue("X1", Me.X1, GetType(System.Single))
    Info.AddValue("X2", Me.X2, GetType(System.Single))
    Info.AddValue("Y1", Me.Y1, GetType(System.Single))
    Info.AddValue("Y2", Me.Y2, GetType(System.Single))
    Info.AddValue("LineWidth", Me.LineWidth, GetType(System.Int32))
    Info.AddValue("Text", Me.Text, GetType(System.String))
    Info.AddValue("FontColorArgb", FontColorArgb, GetType(System.Int32))
    Info.AddValue("FontToBase64", Me.FontToBase64, GetType(System.String))
    With Info
        ' ContentType is written as its name, which the reading constructor matches
        ' case-insensitively.
        .AddValue("ContentType", Me.ContentType.ToString, GetType(String))
        .AddValue("FillColorArgb", Me.FillColorArgb, GetType(System.Int32))
        .AddValue("ForeColorArgb", Me.ForeColorArgb, GetType(System.Int32))
        .AddValue("Rotation", Me.Rotation, GetType(System.Single))
        .AddValue("WordWrap", Me.WordWrap, GetType(System.Boolean))
        .AddValue("MaxWidth", Me.MaxWidth, GetType(System.Single))
    End With
End Sub
End Class
