' An ellipse shape for a report drawing, stored as two corner points X1,Y1 and X2,Y2 in pixels
' that may come in either order. The Layout properties convert between those pixels and inches at
' 96 pixels per inch, rounding reads to four decimals and keeping which corner is the lesser one
' when writing. The Appearance properties are aliases for the base LineWidth, ForeColor and
' FillColor. Draw widens a too-small ellipse before painting it rotated about its top-left corner,
' and the serialization constructor reads back the same eight keys GetObjectData writes.
Imports System.Net.Mime.MediaTypeNames
Imports System.Resources
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

<Serializable()> _
Public Class DrawableEllipse
	Inherits Drawable

#Region " Properties "
	''' <summary>
	''' the width of the border in pixels
	''' </summary>
	<XmlIgnore(), _
		Category("Appearance"), _
		Description("The border width of the ellipse in pixels.")> _
		Public Overloads Property BorderWidth As Integer
		Get
			Return LineWidth
		End Get
		Set	(Value As Integer)
			' The border width is clamped to 0 through 30 before it is stored, so 45 becomes 30
			' and -2 becomes 0.
			If	Value > 30 Then
				Value = 30
			ElseIf	Value < 0 Then
				Value = 0
			End If
			LineWidth = Value
		End Set
	End Property

	''' <summary>
	''' the color of the drawable's border
	''' </summary>
	<XmlIgnore(), _
		Category("Appearance"), _
		Description("The border color of the ellipse.")> _
		Public Overloads Property BorderColor As Color
		Get
			Return ForeColor
		End Get
		Set	(Value As Color)
			ForeColor = Value
		End Set
	End Property

	''' <summary>
	''' The color to fill the ellipse with
	''' </summary>
	<XmlIgnore(), _
		Category("Appearance"), _
		Description("The background color of the ellipse.")> _
		Public Overloads Property BackColor As Color
		Get
			Return FillColor
		End Get
		Set	(Value As Color)
			FillColor = Value
		End Set
	End Property

    <XmlIgnore(), _
        Category("Layout"), _
        Description("The left position of the ellipse in inches.")> _
        Public Overloads Property Left As Double
        Get
            ' Left is the smaller X converted to inches, so X1=240 and X2=48 gives 48/96 = 0.5.
            Return Math.Round((Math.Min(X1, X2) / 96.0F), 4)
        End Get
        Set(value As Double)
            ' The width is read before any corner moves so the setter keeps the size. With X1=48,
            ' X2=240 (2 inches) and a value of 1, X1 becomes 96 and X2 becomes 288. The smaller
            ' corner always takes the new left, so a flipped ellipse stays flipped.
            Dim d As Double = Me.Width

            If X1 < X2 Then
                X1 = 96 * value
                X2 = X1 + (d * 96)
            ElseIf X2 < X1 Then
                X2 = 96 * value
                X1 = X2 + (d * 96)
            ElseIf X2 = X1 Then
                ' When both corners coincide, both move to the new position and the width stays
                ' zero.
                X1 = 96 * value
                X2 = 96 * value
            End If
        End Set
    End Property

    <XmlIgnore(), _
      Category("Layout"), _
      Description("The top position of the ellipse in inches.")> _
      Public Overloads Property Top As Double
        Get
            Return Math.Round((Math.Min(Y1, Y2) / 96.0F), 4)
        End Get
        Set(value As Double)
            ' Same scheme as Left, applied to the Y corners and Height.
            Dim d As Double = Me.Height

            If Y1 < Y2 Then
                Y1 = 96 * value
                Y2 = Y1 + (d * 96)
            ElseIf Y2 < Y1 Then
                Y2 = 96 * value
                Y1 = Y2 + (d * 96)
            ElseIf Y2 = Y1 Then
                Y1 = 96 * value
                Y2 = 96 * value
            End If
        End Set
    End Property

    <XmlIgnore(), _
       Category("Layout"), _
       Description("The width of the ellipse in inches.")> _
       Public Overloads Property Width As Double
        Get
            ' The width is the corner distance in inches, rounded to four places; corners at 0 and
            ' 150 px give 1.5625.
            Return Math.Round(((Math.Max(X1, X2) - Math.Min(X1, X2)) / 96.0F), 4)
        End Get
        Set(ByVal value As Double)
            ' A negative width is taken as its magnitude. Only the larger corner moves (X2 when
            ' the two are equal), so the left edge stays put; X1=100, X2=0 and a value of 0.5 sets
            ' X1 to 0 + 48 = 48.
            value = Math.Abs(value)
            If X1 <= X2 Then
                X2 = X1 + (value * 96)
            ElseIf X1 > X2 Then
                X1 = X2 + (value * 96)
            End If
        End Set
    End Property

    <XmlIgnore()> _
        <Category("Layout"), _
        Description("The height of the ellipse in inches.")> _
        Public Overloads Property Height As Double
        Get
            Return Math.Round(((Math.Max(Y1, Y2) - Math.Min(Y1, Y2)) / 96.0F), 4)
        End Get
        Set(ByVal value As Double)
            ' Same scheme as Width, applied to the Y corners.
            value = Math.Abs(value)
            If Y1 <= Y2 Then
                Y2 = Y1 + (value * 96)
            ElseIf Y1 > Y2 Then
                Y1 = Y2 + (value * 96)
            End If
        End Set
    End Property
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' create a new ellipse
    ''' </summary>
    ''' <param name="foreColor">The border color</param>
    ''' <param name="fillColor">The fill color</param>
    ''' <param name="lineWidth">The width of the border</param>
    Public Sub New (foreColor As Color, _
                    fillColor As Color, _
                    Optional lineWidth As Integer = 0, _
                    Optional X1 As Single = 0.0F, _
                    Optional Y1 As Single = 0.0F, _
                    Optional X2 as Single = 1.0F, _
                    Optional Y2 as Single = 1.0F )
        ' The base receives the colours and border width; with the defaults the corners form a 1
        ' by 1 pixel box at the origin.
        MyBase.New( foreColor, fillColor, lineWidth )
        Me.X1 = X1
		Me.Y1 = Y1
		Me.X2 = X2
		Me.Y2 = Y2
    End Sub

#End Region

#Region " Serialization Constructors "
    ''' <summary>
    ''' deserialize from file
    ''' </summary>
	Private Sub New(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
		' Keys and types must match those written by GetObjectData, since GetValue throws a
		' SerializationException for a missing key.
		With Info
			X1 = CSng(.GetValue("X1", GetType(Single)))
			X2 = CSng(.GetValue("X2", GetType(Single)))
			Y1 = CSng(.GetValue("Y1", GetType(Single)))
			Y2 = CSng(.GetValue("Y2", GetType(Single)))
			LineWidth	= CInt(.GetValue("LineWidth", GetType(Integer)))
			FillColorArgb	= CInt(.GetValue("FillColorArgb", GetType(Integer)))
			ForeColorArgb	= CInt(.GetValue("ForeColorArgb", GetType(Integer)))
			Rotation	= CSng(.GetValue("Rotation", GetType(Single)))
		End With
	End Sub
#End Region

#Region " Methods "
	''' <summary>
	''' Draw the ellipse
	''' </summary>
	Public Overrides Sub Draw( g As Graphics, _
	                           Optional DrawScale As Single = 1.0F )
		' Drawing may rewrite the stored corners. X2 is moved to at least 10 px from X1 on its own
		' side, and likewise Y2, so the corners keep their order and the size is never under 10 px.
		If	Math.Abs(X2 - X1) < 10 Then
			If X2 < X1 Then X2 = X1 - 10 Else X2 = X1 + 10
		End If

		If	Math.Abs(Y2 - Y1) < 10 Then
			If Y2 < Y1 Then Y2 = Y1 - 10 Else Y2 = Y1 + 10
		End If

		' The bounds are read after the 10 px adjustment, so the painted size includes it.
		Dim sngBounds As RectangleF = GetBoundsF()

		Dim sb as New SolidBrush( FillColor )
		' Translating before rotating makes the rotation pivot on the top-left corner, which is why
		' the shape is drawn at 0,0. Swapping the two calls would rotate the offset as well.
		g.TranslateTransform( Math.Min(X1, X2), Math.Min(Y1, Y2) )
		g.RotateTransform( Rotation )
		g.FillEllipse( sb, 0, 0, sngBounds.Width, sngBounds.Height )
		' The brush and pen wrap GDI+ resources and are disposed as soon as each one has been
		' used.
		sb.Dispose()
		Dim p As New Pen( ForeColor, LineWidth )
		g.DrawEllipse( p, 0, 0, sngBounds.Width, sngBounds.Height )
		p.Dispose()
		' Grab handles appear only for a selected ellipse in edit mode, and they are drawn while
		' the transform is still active, so they rotate with the shape.
		If	EditMode = True Then
			If	IsSelected = True Then
				DrawGrabRect( g, sngBounds )
			End If
		End If
		' This clears both the translation and the rotation so later drawing on g starts from the
		' identity transform; any transform the caller had set is dropped as well.
		g.ResetTransform()
	End Sub

	Public Overrides Function IsAt( X As Integer, Y As Integer ) As Boolean
		' Both stored corners pass through RotatedPointF before they go to
		' Geometry.PointNearEllipse along with the click point.
		Dim pt1 As PointF	= RotatedPointF( new PointF( X1, Y1 ) )
		Dim pt2 As PointF	= RotatedPointF( new PointF( X2, Y2 ) )
		Return Geometry.PointNearEllipse( X, Y, pt1.X, pt1.Y, pt2.X, pt2.Y, 0 )
	End Function

	''' <summary>
	''' Update the ellipse based on the mouse's location
	''' </summary>
	Public Overrides Sub NewPoint( X As Integer, Y as Integer )
		' X1,Y1 stays as the anchor and only the second corner follows the mouse, so the corners
		' can end up in either order.
		X2 = X
		Y2 = Y
	End Sub

#End Region

#Region " IsEmpty "
	Public Overrides Function IsEmpty() As Boolean
		' The ellipse is empty only when both corners coincide; a zero width with a nonzero height
		' still counts as not empty.
		Return X1 = X2 AndAlso Y1 = Y2
	End Function
#End Region

#Region " Serialization "
	''' <summary>
	''' save the ellipse's data members
	''' </summary>
	Public Overrides Sub GetObjectData(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
		' The colours are stored as ARGB integers, and these keys must stay in step with the
		' serialization constructor.
		With Info
			.AddValue("X1", X1, GetType(Single))
			.AddValue("X2", X2, GetType(Single))
			.AddValue("Y1", Y1, GetType(Single))
			.AddValue("Y2", Y2, GetType(Single))
			.AddValue("LineWidth", LineWidth, GetType(Integer))
			.AddValue("FillColorArgb", FillColorArgb, GetType(Integer))
			.AddValue("ForeColorArgb", ForeColorArgb, GetType(Integer))
			.AddValue("Rotation", Rotation, GetType(Single))
		End With
	End Sub
#End Region
End Class
