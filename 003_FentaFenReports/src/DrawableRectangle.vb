' Exposes a rectangle shape whose border, colours and position are edited as properties, each
' mapped onto the inherited corner, colour and line-width members. Coordinates are stored as two
' corners, X1,Y1 and X2,Y2, in pixels. The Layout properties divide by 96 and round to four places
' to report inches, and their setters multiply back. Draw enforces a minimum size, then paints the
' fill and border under a translate-and-rotate transform. GetObjectData and the private
' constructor are a matched pair that write and read the same eight keys.
Imports System.Xml.Serialization

<Serializable()> _
Public Class DrawableRectangle
    Inherits Drawable

#Region "Properties"

<XmlIgnore()> _
<System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("The border width of the rectangle in pixels.")> _
Public Property BorderWidth() As Integer
    Get
        Return LineWidth
    End Get
    Set(ByVal value As Integer)
        ' Out-of-range widths are clamped rather than rejected, so setting 45 stores 30 and
        ' setting -2 stores 0.
        If value > 30 Then
            value = 30
        ElseIf value < 0 Then
            value = 0
        End If

        LineWidth = value
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("The border color of the rectangle.")> _
Public Property BorderColor() As Color
    Get
        Return ForeColor
    End Get
    Set(ByVal value As Color)
        ForeColor = value
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("The background color of the rectangle.")> _
Public Property BackColor() As Color
    Get
        Return FillColor
    End Get
    Set(ByVal value As Color)
        FillColor = value
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Layout")> _
<System.ComponentModel.Description("The left position of the rectangle in inches.")> _
Public Overloads Property Left() As Double
    Get
        ' Takes the smaller X so the result is the left edge whichever corner was dragged first;
        ' X1 = 288 and X2 = 96 gives 1.0.
        Return Math.Round(Math.Min(Me.X1, Me.X2) / 96, 4)
    End Get
    Set(ByVal value As Double)
        ' The width is captured in inches before either corner moves, so the far corner can be put
        ' back the same distance away. With X1 = 96 and X2 = 288, setting Left to 0.5 gives X1 =
        ' 48 and X2 = 240.
        Dim width As Double = Me.Width
        If Me.X1 < Me.X2 Then
            Me.X1 = value * 96
            Me.X2 = Me.X1 + (width * 96)
        ElseIf Me.X2 < Me.X1 Then
            Me.X2 = value * 96
            Me.X1 = Me.X2 + (width * 96)
        ElseIf Me.X2 = Me.X1 Then
            Me.X1 = value * 96
            Me.X2 = value * 96
        End If
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Layout")> _
<System.ComponentModel.Description("The top position of the rectangle in inches.")> _
Public Overloads Property Top() As Double
    Get
        Return Math.Round(Math.Min(Me.Y1, Me.Y2) / 96, 4)
    End Get
    Set(ByVal value As Double)
        ' Follows the same scheme as Left: the height is taken before anything moves, and
        ' whichever corner is higher is set to the new top.
        Dim height As Double = Me.Height
        If Me.Y1 < Me.Y2 Then
            Me.Y1 = value * 96
            Me.Y2 = Me.Y1 + (height * 96)
        ElseIf Me.Y2 < Me.Y1 Then
            Me.Y2 = value * 96
            Me.Y1 = Me.Y2 + (height * 96)
        ElseIf Me.Y1 = Me.Y2 Then
            Me.Y1 = value * 96
            Me.Y2 = value * 96
        End If
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Layout")> _
<System.ComponentModel.Description("The width of the rectangle in inches.")> _
Public Overloads Property Width() As Double
    Get
        Return Math.Round((Math.Max(Me.X1, Me.X2) - Math.Min(Me.X1, Me.X2)) / 96, 4)
    End Get
    Set(ByVal value As Double)
        ' Negative input is made positive, and the left corner stays put while the right one
        ' moves. With X1 = 96 and X2 = 48, setting Width to 1 moves X1 to 144.
        value = Math.Abs(value)
        If Me.X1 <= Me.X2 Then
            Me.X2 = Me.X1 + (value * 96)
        ElseIf Me.X1 > Me.X2 Then
            Me.X1 = Me.X2 + (value * 96)
        End If
    End Set
End Property

<XmlIgnore()> _
<System.ComponentModel.Category("Layout")> _
<System.ComponentModel.Description("The height of the rectangle in inches.")> _
Public Overloads Property Height() As Double
    Get
        Return Math.Round((Math.Max(Me.Y1, Me.Y2) - Math.Min(Me.Y1, Me.Y2)) / 96, 4)
    End Get
    Set(ByVal value As Double)
        value = Math.Abs(value)
        If Me.Y1 <= Me.Y2 Then
            Me.Y2 = Me.Y1 + (value * 96)
        ElseIf Me.Y1 > Me.Y2 Then
            Me.Y1 = Me.Y2 + (value * 96)
        End If
    End Set
End Property
#End Region

#Region "Construction"
Public Sub New()

End Sub

''' <summary>
''' Without coordinates the corners default to (0,0) and (1,1), which Draw later widens to the
''' 10-pixel minimum.
''' </summary>
Public Sub New(ByVal foreColor As System.Drawing.Color, ByVal fillColor As System.Drawing.Color, Optional ByVal lineWidth As Integer = 0, Optional ByVal X1 As Single = 0, Optional ByVal Y1 As Single = 0, Optional ByVal X2 As Single = 1, Optional ByVal Y2 As Single = 1)
    MyBase.New(foreColor, fillColor, lineWidth)
    Me.X1 = X1
    Me.Y1 = Y1
    Me.X2 = X2
    Me.Y2 = Y2
End Sub

Private Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    ' Key names and types must match those written by GetObjectData; SerializationInfo.GetValue
    ' throws when a key is absent.
    With Info
        Me.X1 = .GetValue("X1", GetType(System.Single))
        Me.X2 = .GetValue("X2", GetType(System.Single))
        Me.Y1 = .GetValue("Y1", GetType(System.Single))
        Me.Y2 = .GetValue("Y2", GetType(System.Single))
        Me.LineWidth = .GetValue("LineWidth", GetType(System.Int32))
        Me.FillColorArgb = .GetValue("FillColorArgb", GetType(System.Int32))
        Me.ForeColorArgb = .GetValue("ForeColorArgb", GetType(System.Int32))
        Me.Rotation = .GetValue("Rotation", GetType(System.Single))
    End With
End Sub

#End Region

Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, Optional ByVal DrawScale As Single = 1.0!)
    ' Draw rewrites the stored coordinates so that X2 is at least 10 pixels from X1 and Y2 at
    ' least 10 from Y1, keeping the side of the anchor on which the second corner lies.
    If Math.Abs(Me.X2 - Me.X1) < 10 Then
        Me.X2 = Me.X1 + If(Me.X2 < Me.X1, -10, 10)
    End If

    If Math.Abs(Me.Y2 - Me.Y1) < 10 Then
        Me.Y2 = Me.Y1 + If(Me.Y2 < Me.Y1, -10, 10)
    End If

    ' Bounds are read only after the minimum-size adjustment, so the fill and border match the
    ' corrected corners.
    Dim r As RectangleF = Me.GetBoundsF()
    Dim brush As New SolidBrush(Me.FillColor)

    ' Translating to the top-left corner before rotating makes the rotation pivot on that corner,
    ' and the shape is drawn at the origin.
    g.TranslateTransform(Math.Min(X1, X2), Math.Min(Y1, Y2))
    g.RotateTransform(Me.Rotation)

    ' The fill goes first so that the border is painted over its edge.
    g.FillRectangle(brush, 0, 0, r.Width, r.Height)
    brush.Dispose()

    Dim pen As New Pen(Me.ForeColor, Me.LineWidth)
    g.DrawRectangle(pen, 0, 0, r.Width, r.Height)
    pen.Dispose()

    ' Grab handles are drawn before the transform is reset, so they rotate with the shape.
    If Me.EditMode AndAlso Me.IsSelected Then
        Me.DrawGrabRect(g, r)
    End If

    ' ResetTransform returns the Graphics to identity, which also discards any transform the
    ' caller set before calling Draw.
    g.ResetTransform()
End Sub

Public Overrides Sub NewPoint(ByVal X As Integer, ByVal Y As Integer)
    ' X1,Y1 stays the anchor while a drag moves the second corner. That corner may end up left of
    ' or above the anchor, which the Layout properties handle through Min and Max.
    Me.X2 = X
    Me.Y2 = Y
End Sub

Public Overrides Function IsEmpty() As Boolean
    ' A rectangle with zero width but some height is not treated as empty.
    Return (Me.X1 = Me.X2) AndAlso (Me.Y1 = Me.Y2)
End Function

Public Overrides Sub GetObjectData(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
    ' The coordinates written here include any changes Draw made to enforce the minimum size.
    Info.AddValue("X1", Me.X1, GetType(System.Single))
    Info.AddValue("X2", Me.X2, GetType(System.Single))
    Info.AddValue("Y1", Me.Y1, GetType(System.Single))
    Info.AddValue("Y2", Me.Y2, GetType(System.Single))
    Info.AddValue("LineWidth", Me.LineWidth, GetType(System.Int32))
    Info.AddValue("FillColorArgb", Me.FillColorArgb, GetType(System.Int32))
    Info.AddValue("ForeColorArgb", Me.ForeColorArgb, GetType(System.Int32))
    Info.AddValue("Rotation", Me.Rotation, GetType(System.Single))
End Sub
End Class
