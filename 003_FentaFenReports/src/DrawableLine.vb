#Region "Imports Statement"

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Serialization

#End Region

''' <summary>
''' A straight line from (X1,Y1) to (X2,Y2) in pixels at 96 per inch. The direction is kept, and the
''' inch properties read through Min and Max.
''' </summary>
<Serializable()> _
Public Class DrawableLine
    Inherits Drawable

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The default end points (0,0) to (1,1) make a new line non-empty.
    ''' </summary>
    Public Sub New(ByVal foreColor As Color, Optional lineWidth As Integer = 0, Optional X1 As Single = 0, Optional Y1 As Single = 0, Optional X2 As Single = 1, Optional Y2 As Single = 1)
        MyBase.New(foreColor, Nothing, lineWidth)
        Me.X1 = X1
        Me.Y1 = Y1
        Me.X2 = X2
        Me.Y2 = Y2
    End Sub

    ''' <summary>
    ''' The thickness of the line in pixels.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("The thickness of the line in pixels.")> _
    Public Property LineThickness As Integer
        Get
            Return LineWidth
        End Get
        Set(value As Integer)
            ' The thickness is clamped to 0..30 pixels and stored as the base LineWidth.
            If value > 30 Then
                value = 30
            ElseIf value < 0 Then
                value = 0
            End If

            LineWidth = value
        End Set
    End Property

    ''' <summary>
    ''' The color of the line.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("The color of the line.")> _
    Public Property LineColor As Color
        Get
            ' LineColor shares ForeColor, which is saved as ForeColorArgb.
            Return ForeColor
        End Get
        Set(value As Color)
            ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' The left position of the line in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The left position of the line in inches.")> _
    Public Property Left As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round(Math.Min(X1, X2) / 96, 4)
        End Get
        Set(value As Double)
            ' Only the current leftmost end moves, so the length changes. For example, with X1=96,
            ' X2=288 and Left=0.5, X1 becomes 48 and X2 stays put.
            If X1 < X2 Then 'The line is left to right
                X1 = value * 96
            ElseIf X2 < X1 Then
                X2 = value * 96
            ElseIf X2 = X1 Then
                X1 = value * 96
                X2 = value * 96
            End If
        End Set
    End Property

    ''' <summary>
    ''' The right position of the line in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The right position of the line in inches.")> _
    Public Property Right As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round(Math.Max(X1, X2) / 96, 4)
        End Get
        Set(value As Double)
            ' Only the current rightmost end moves. A value left of the other end reverses the
            ' line's direction.
            If X1 > X2 Then 'the line is right to left
                X1 = value * 96
            ElseIf X2 > X1 Then
                X2 = value * 96
            ElseIf X1 = X2 Then
                X1 = value * 96
                X2 = value * 96
            End If
        End Set
    End Property

    ''' <summary>
    ''' The top position of the line in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The top position of the line in inches.")> _
    Public Property Top As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round(Math.Min(Y1, Y2) / 96, 4)
        End Get
        Set(value As Double)
            ' Only the current top end moves, as in Left.
            If Y1 < Y2 Then 'The line is top to bottom
                Y1 = value * 96
            ElseIf Y2 < Y1 Then
                Y2 = value * 96
            ElseIf Y1 = Y2 Then
                Y1 = value * 96
                Y2 = value * 96
            End If
        End Set
    End Property

    ''' <summary>
    ''' The bottom position of the line in inches
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property is not serialized</remarks>
    <System.Xml.Serialization.XmlIgnore()> _
    <System.ComponentModel.Category("Layout")> _
    <System.ComponentModel.Description("The bottom position of the line in inches.")> _
    Public Property Bottom As Double
        Get
            'Convert from pixels to inches - there are 96 pixels in an inch
            Return Math.Round(Math.Max(Y1, Y2) / 96, 4)
        End Get
        Set(value As Double)
            ' Only the current bottom end moves, as in Right.
            If Y1 > Y2 Then 'the line is bottom to top
                Y1 = value * 96
            ElseIf Y2 > Y1 Then
                Y2 = value * 96
            ElseIf Y1 = Y2 Then
                Y1 = value * 96
                Y2 = value * 96
            End If
        End Set
    End Property

    ''' <summary>
    ''' The far end is given relative to X1,Y1 because the frame is translated there and rotated by
    ''' Rotation.
    ''' </summary>
    Public Overrides Sub Draw(g As Graphics, Optional DrawScale As Single = 1)
        Dim p As New Pen(ForeColor, LineWidth)

        g.TranslateTransform(Me.X1, Me.Y1)
        g.RotateTransform(Me.Rotation)
        g.DrawLine(p, 0, 0, X2 - X1, Y2 - Y1)

        p.Dispose()

        If EditMode AndAlso IsSelected Then
            ' Handles are rebuilt on each draw, so only the two current ends can be grabbed. Each
            ' is drawn in the translated frame but tagged with its absolute coordinates.
            ClearGrabHandles()
            DrawGrabHandle(g, 0, 0, GrabHandle.OrientationOption.NONE, GrabHandle.DragModeHandle.A, X1, Y1)
            DrawGrabHandle(g, X2 - X1, Y2 - Y1, GrabHandle.OrientationOption.NONE, GrabHandle.DragModeHandle.C, X2, Y2)
        End If

        g.ResetTransform()
    End Sub

    ''' <summary>
    ''' The ends are rotated the same way Draw rotates them, so a hit test matches what is on
    ''' screen.
    ''' </summary>
    Public Overrides Function IsAt(targetX As Integer, targetY As Integer) As Boolean
        'first translate relative to the rotation
        Dim p1 As PointF = RotatedPointF(New PointF(X1, Y1))
        Dim p2 As PointF = RotatedPointF(New PointF(X2, Y2))

        ' Coordinates are rounded to whole pixels, and a tolerance of 2 is passed for the nearness
        ' test.
        Return Geometry.PointNearSegment(targetX, targetY, CInt(p1.X), CInt(p1.Y), CInt(p2.X), CInt(p2.Y), 2)
    End Function

    ''' <summary>
    ''' Only the second end follows the mouse. X1,Y1 stay where the drag began.
    ''' </summary>
    Public Overrides Sub NewPoint(targetX As Integer, targetY As Integer)
        X2 = targetX
        Y2 = targetY
    End Sub

    Public Overrides Function IsEmpty() As Boolean
        Return (X1 = X2 AndAlso Y1 = Y2)
    End Function

    ''' <summary>
    ''' Key names and types must stay in step with GetObjectData.
    ''' </summary>
    Private Sub New(Info As SerializationInfo, Context As StreamingContext)
        With Info
            Me.X1 = .GetValue("X1", GetType(Single))
            Me.X2 = .GetValue("X2", GetType(Single))
            Me.Y1 = .GetValue("Y1", GetType(Single))
            Me.Y2 = .GetValue("Y2", GetType(Single))
            Me.LineWidth = .GetValue("LineWidth", GetType(Integer))
            Me.FillColorArgb = .GetValue("FillColorArgb", GetType(Integer))
            Me.ForeColorArgb = .GetValue("ForeColorArgb", GetType(Integer))
            Me.Rotation = .GetValue("Rotation", GetType(Single))
        End With
    End Sub

    Public Overrides Sub GetObjectData(Info As SerializationInfo, Context As StreamingContext)
        With Info
            .AddValue("X1", Me.X1, GetType(Single))
            .AddValue("X2", Me.X2, GetType(Single))
            .AddValue("Y1", Me.Y1, GetType(Single))
            .AddValue("Y2", Me.Y2, GetType(Single))
            .AddValue("LineWidth", Me.LineWidth, GetType(Integer))
            .AddValue("FillColorArgb", Me.FillColorArgb, GetType(Integer))
            .AddValue("ForeColorArgb", Me.ForeColorArgb, GetType(Integer))
            .AddValue("Rotation", Me.Rotation, GetType(Single))
        End With
    End Sub
End Class
