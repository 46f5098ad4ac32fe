Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

''' <summary>
''' The base of every shape on a label. X1,Y1 and X2,Y2 are two corners in pixels at 96 per inch,
''' in either order. A shape is drawn in a frame moved to X1,Y1 and turned by Rotation degrees about
''' that corner. In XML the members below are attributes, in this order: LineWidth, X1, Y1, X2, Y2,
''' Rotation, BarcodeRotation, IsSelected, IsReadOnly, ForeColor and BackColor (the fill color),
''' the colors as ARGB integers.
''' </summary>
<Serializable()> _
<CLSCompliant(True)> _
Public Class Drawable
    Implements ISerializable

    ''' <summary>
    ''' The side of a grab handle in drawing pixels.
    ''' </summary>
    Private Const GrabHandleSize As Single = 8.0!

#Region "Properties"
    <XmlAttribute()> Public LineWidth As Integer = 0
    <XmlAttribute()> Public X1 As Single = 0
    <XmlAttribute()> Public Y1 As Single = 0
    <XmlAttribute()> Public X2 As Single = 0
    <XmlAttribute()> Public Y2 As Single = 0
    <XmlAttribute()> Public Rotation As Single = 0
    ''' <summary>
    ''' Barcodes turn their image by this, in steps of 90 degrees, instead of by Rotation.
    ''' </summary>
    <XmlAttribute()> Public BarcodeRotation As Single = 0
    <XmlAttribute()> Public IsSelected As Boolean = False
    <XmlAttribute()> Public IsReadOnly As Boolean = False

    <XmlIgnore()> Public ForeColor As Color = Color.Black
    <XmlIgnore()> Public FillColor As Color

    <XmlAttribute("ForeColor"), System.ComponentModel.Browsable(False)> _
    Public Property ForeColorArgb() As Integer
        Get
            Return ForeColor.ToArgb()
        End Get
        Set(ByVal value As Integer)
            ForeColor = Color.FromArgb(value)
        End Set
    End Property

    <XmlAttribute("BackColor"), System.ComponentModel.Browsable(False)> _
    Public Property FillColorArgb() As Integer
        Get
            Return FillColor.ToArgb()
        End Get
        Set(ByVal value As Integer)
            FillColor = Color.FromArgb(value)
        End Set
    End Property

    ''' <summary>
    ''' True in the designer: data-bound content shows its field name and a selected shape shows
    ''' its grab handles.
    ''' </summary>
    <XmlIgnore()> Public EditMode As Boolean = False
    <XmlIgnore()> Public PrintMode As Boolean = False
    <XmlIgnore()> Public WasDragged As Boolean = False
    ''' <summary>
    ''' The row whose columns fill the data-bound content types when the label is drawn.
    ''' </summary>
    <XmlIgnore()> Public ReportData As DataRow

    ''' <summary>
    ''' The handles drawn with the shape the last time it was drawn selected, in drawing pixels.
    ''' </summary>
    <XmlIgnore(), System.ComponentModel.Browsable(False)> Public ReadOnly Property GrabHandles() As List(Of GrabHandle)
        Get
            Return _GrabHandles
        End Get
    End Property
    <NonSerialized()> Private _GrabHandles As New List(Of GrabHandle)

    <XmlIgnore(), System.ComponentModel.Browsable(False)> Public SelectedGrabHandle As GrabHandle

    ''' <summary>
    ''' Moves the shape so that its top-left corner lies at the point, keeping its size.
    ''' </summary>
    <XmlIgnore(), System.ComponentModel.Browsable(False)> Public Property TopLeft() As Point
        Get
            Return GetBounds().Location
        End Get
        Set(ByVal value As Point)
            Dim dx As Single = value.X - Math.Min(X1, X2)
            Dim dy As Single = value.Y - Math.Min(Y1, Y2)
            X1 += dx
            X2 += dx
            Y1 += dy
            Y2 += dy
        End Set
    End Property
#End Region

#Region "Construction"
    Public Sub New()
    End Sub

    Public Sub New(ByVal foreColor As Color, ByVal fillColor As Color, ByVal lineWidth As Integer)
        Me.ForeColor = foreColor
        Me.FillColor = fillColor
        Me.LineWidth = lineWidth
    End Sub
#End Region

#Region "Methods"
    Public Overridable Sub Draw(ByVal g As Graphics, Optional ByVal DrawScale As Single = 1.0!)
    End Sub

    ''' <summary>
    ''' Moves the second corner to the mouse while the shape is dragged out.
    ''' </summary>
    Public Overridable Sub NewPoint(ByVal X As Integer, ByVal Y As Integer)
        X2 = X
        Y2 = Y
    End Sub

    Public Overridable Function IsEmpty() As Boolean
        Return X1 = X2 AndAlso Y1 = Y2
    End Function

    ''' <summary>
    ''' True when the point lies inside the shape's bounds as drawn, that is turned by Rotation
    ''' about X1,Y1.
    ''' </summary>
    Public Overridable Function IsAt(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Dim p As PointF = Turn(New PointF(X, Y), -Rotation)
        Return GetBoundsF().Contains(p)
    End Function

    Public Function GetBounds() As Rectangle
        Return Rectangle.Round(GetBoundsF())
    End Function

    Public Function GetBoundsF() As RectangleF
        Return RectangleF.FromLTRB(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Max(X1, X2), Math.Max(Y1, Y2))
    End Function

    ''' <summary>
    ''' Puts X1,Y1 at the top-left corner and X2,Y2 at the bottom-right.
    ''' </summary>
    Public Sub NormalizePoints()
        Dim r As RectangleF = GetBoundsF()
        X1 = r.Left
        Y1 = r.Top
        X2 = r.Right
        Y2 = r.Bottom
    End Sub

    ''' <summary>
    ''' A deep copy made through the shape's own serialization.
    ''' </summary>
    Public Function Clone() As Drawable
        Dim formatter As New BinaryFormatter()
        Using ms As New MemoryStream()
            formatter.Serialize(ms, Me)
            ms.Position = 0
            Return CType(formatter.Deserialize(ms), Drawable)
        End Using
    End Function

    Public Overridable Sub GetObjectData(ByVal Info As SerializationInfo, ByVal Context As StreamingContext) Implements ISerializable.GetObjectData
        ' Every shape writes its own fields and reads them back in its deserialization constructor.
    End Sub

    ''' <summary>
    ''' The point turned by Rotation about X1,Y1, the way Draw turns the shape.
    ''' </summary>
    Protected Function RotatedPointF(ByVal pt As PointF) As PointF
        Return Turn(pt, Rotation)
    End Function

    Private Function Turn(ByVal pt As PointF, ByVal degrees As Single) As PointF
        Dim a As Double = degrees * Math.PI / 180
        Dim dx As Double = pt.X - X1
        Dim dy As Double = pt.Y - Y1
        Return New PointF(CSng(X1 + dx * Math.Cos(a) - dy * Math.Sin(a)), CSng(Y1 + dx * Math.Sin(a) + dy * Math.Cos(a)))
    End Function
#End Region

#Region "Grab handles"
    Protected Sub ClearGrabHandles()
        _GrabHandles.Clear()
    End Sub

    ''' <summary>
    ''' Draws a handle centred on x,y of the current (moved and turned) frame and records it at
    ''' absX,absY in drawing pixels for hit testing.
    ''' </summary>
    Protected Sub DrawGrabHandle(ByVal g As Graphics, ByVal x As Single, ByVal y As Single, ByVal cursor As GrabHandle.OrientationOption, ByVal dragMode As GrabHandle.DragModeHandle, ByVal absX As Single, ByVal absY As Single)
        Dim half As Single = GrabHandleSize / 2
        Dim r As New RectangleF(x - half, y - half, GrabHandleSize, GrabHandleSize)
        g.FillRectangle(Brushes.White, r)
        g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
        _GrabHandles.Add(New GrabHandle(r, cursor, dragMode, New Point(CInt(absX - half), CInt(absY - half))))
    End Sub

    ''' <summary>
    ''' Draws the selection frame and its eight handles for a shape drawn at 0,0 of a frame moved
    ''' to X1,Y1 and turned by Rotation. Bounds gives the size and the untransformed place.
    ''' </summary>
    Protected Sub DrawGrabRect(ByVal g As Graphics, ByVal Bounds As RectangleF)
        DrawFrame(g, New RectangleF(0, 0, Bounds.Width, Bounds.Height), Bounds.Location)
    End Sub

    ''' <summary>
    ''' The same for a barcode, which is drawn untransformed at Bounds.
    ''' </summary>
    Protected Sub DrawBarcodeGrabRect(ByVal g As Graphics, ByVal Bounds As RectangleF)
        DrawFrame(g, Bounds, Bounds.Location)
    End Sub

    Private Sub DrawFrame(ByVal g As Graphics, ByVal r As RectangleF, ByVal origin As PointF)
        ClearGrabHandles()
        Using p As New Pen(Color.Gray, 1.0!)
            p.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
        End Using
        Dim w As Single = r.Width
        Dim h As Single = r.Height
        ' A top-left, B top-right, C bottom-right, D bottom-left; AB, BC, CD and DA the edge middles.
        Dim spots(,) As Single = {{0, 0}, {w, 0}, {w, h}, {0, h}, {w / 2, 0}, {w, h / 2}, {w / 2, h}, {0, h / 2}}
        Dim modes() As GrabHandle.DragModeHandle = {GrabHandle.DragModeHandle.A, GrabHandle.DragModeHandle.B, GrabHandle.DragModeHandle.C, GrabHandle.DragModeHandle.D, GrabHandle.DragModeHandle.AB, GrabHandle.DragModeHandle.BC, GrabHandle.DragModeHandle.CD, GrabHandle.DragModeHandle.DA}
        Dim cursors() As GrabHandle.OrientationOption = {GrabHandle.OrientationOption.NWSE, GrabHandle.OrientationOption.NESW, GrabHandle.OrientationOption.NWSE, GrabHandle.OrientationOption.NESW, GrabHandle.OrientationOption.NS, GrabHandle.OrientationOption.EW, GrabHandle.OrientationOption.NS, GrabHandle.OrientationOption.EW}
        For i As Integer = 0 To modes.Length - 1
            Dim abs As PointF = RotatedPointF(New PointF(origin.X + spots(i, 0), origin.Y + spots(i, 1)))
            DrawGrabHandle(g, r.X + spots(i, 0), r.Y + spots(i, 1), cursors(i), modes(i), abs.X, abs.Y)
        Next
    End Sub
#End Region

End Class
