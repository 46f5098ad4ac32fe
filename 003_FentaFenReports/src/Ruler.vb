''' <summary>
''' An inch ruler along the top or the left of the canvas. The page's 0 lies StartOffset pixels in
''' from the ruler's own 0, and RulerScale is drawing pixels per screen pixel, as the canvas zoom.
''' </summary>
Public Class Ruler
    Inherits UserControl

    Public Enum RulerDirectionMode
        Horizontal
        Vertical
    End Enum

    Private _RulerDirection As RulerDirectionMode = RulerDirectionMode.Horizontal
    Private _DecorationColor As Color = Color.Black
    Private _DecorationFont As Font = New Font("Tahoma", 8.0!)
    Private _DecorationHieght As Integer = 20
    Private _RulerScale As Single = 1.0!
    Private _StartOffset As Point = New Point(0, 0)

    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        Me.BackColor = Color.White
    End Sub

    Public Property RulerDirection() As RulerDirectionMode
        Get
            Return _RulerDirection
        End Get
        Set(ByVal value As RulerDirectionMode)
            _RulerDirection = value
            Invalidate()
        End Set
    End Property

    Public Property DecorationColor() As Color
        Get
            Return _DecorationColor
        End Get
        Set(ByVal value As Color)
            _DecorationColor = value
            Invalidate()
        End Set
    End Property

    Public Property DecorationFont() As Font
        Get
            Return _DecorationFont
        End Get
        Set(ByVal value As Font)
            _DecorationFont = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The length of the inch marks in pixels; half, quarter and eighth marks are shorter.
    ''' </summary>
    Public Property DecorationHieght() As Integer
        Get
            Return _DecorationHieght
        End Get
        Set(ByVal value As Integer)
            _DecorationHieght = value
            Invalidate()
        End Set
    End Property

    Public Property RulerScale() As Single
        Get
            Return _RulerScale
        End Get
        Set(ByVal value As Single)
            ' Unlike the other setters, this one does not invalidate, so a new scale shows only
            ' after Draw or another repaint.
            _RulerScale = value
        End Set
    End Property

    Public Property StartOffset() As Point
        Get
            Return _StartOffset
        End Get
        Set(ByVal value As Point)
            _StartOffset = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Requests a repaint. This is how a change made through RulerScale becomes visible.
    ''' </summary>
    Public Sub Draw()
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' A zero or negative scale returns before drawing, so the division below never runs on it.
        If _RulerScale <= 0 Then Return
        Dim g As Graphics = e.Graphics
        Dim horizontal As Boolean = (_RulerDirection = RulerDirectionMode.Horizontal)
        ' The screen pixels per eighth of an inch at the current zoom. For example, at 96 dpi and
        ' scale 2, this is 96 / 2 / 8 = 6 pixels.
        Dim eighth As Single = CSng(IIf(horizontal, g.DpiX, g.DpiY)) / _RulerScale / 8
        Dim origin As Integer = CInt(IIf(horizontal, _StartOffset.X, _StartOffset.Y))
        Dim length As Integer = CInt(IIf(horizontal, Width, Height))
        Dim depth As Integer = CInt(IIf(horizontal, Height, Width))
        Using p As New Pen(_DecorationColor), b As New SolidBrush(_DecorationColor)
            Dim i As Integer = 0
            ' Marks go from the page's 0 forward until they pass the far end of the ruler. Nothing
            ' is drawn before the page's 0, because i starts at 0.
            While origin + i * eighth < length
                Dim at As Single = origin + i * eighth
                ' Whole inches get the full DecorationHieght, halves a half, quarters a third and
                ' eighths a quarter. With 20, that gives 20, 10, about 6.7 and 5 pixels.
                Dim mark As Single = _DecorationHieght / CSng(IIf(i Mod 8 = 0, 1, IIf(i Mod 4 = 0, 2, IIf(i Mod 2 = 0, 3, 4))))
                If horizontal Then
                    ' Marks hang from the edge that faces the canvas: the bottom of a horizontal
                    ' ruler and the right of a vertical one.
                    g.DrawLine(p, at, depth - mark, at, depth)
                    ' Each whole inch gets its number, i \ 8, one pixel past the mark along the
                    ' outer edge. For example, i = 16 is labelled 2.
                    If i Mod 8 = 0 Then g.DrawString(CStr(i \ 8), _DecorationFont, b, at + 1, 0)
                Else
                    g.DrawLine(p, depth - mark, at, depth, at)
                    If i Mod 8 = 0 Then g.DrawString(CStr(i \ 8), _DecorationFont, b, 0, at + 1)
                End If
                i += 1
            End While
        End Using
    End Sub

End Class
