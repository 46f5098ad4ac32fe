''' <summary>
''' Hit tests in drawing pixels.
''' </summary>
Public Class Geometry

    ''' <summary>
    ''' True when the point lies no further than tolerance from the segment x1,y1 - x2,y2.
    ''' </summary>
    Public Shared Function PointNearSegment(ByVal x As Single, ByVal y As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal tolerance As Single) As Boolean
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1
        Dim t As Double = 0
        If dx <> 0 OrElse dy <> 0 Then
            ' The foot of the perpendicular, kept on the segment.
            t = Math.Min(1, Math.Max(0, ((x - x1) * dx + (y - y1) * dy) / (dx * dx + dy * dy)))
        End If
        Dim ex As Double = x - (x1 + t * dx)
        Dim ey As Double = y - (y1 + t * dy)
        Return Math.Sqrt(ex * ex + ey * ey) <= tolerance
    End Function

    ''' <summary>
    ''' True when the point lies inside the ellipse that fills the box x1,y1 - x2,y2, grown by
    ''' tolerance on each side.
    ''' </summary>
    Public Shared Function PointNearEllipse(ByVal x As Single, ByVal y As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal tolerance As Single) As Boolean
        Dim a As Double = Math.Abs(x2 - x1) / 2 + tolerance
        Dim b As Double = Math.Abs(y2 - y1) / 2 + tolerance
        If a <= 0 OrElse b <= 0 Then Return False
        Dim cx As Double = (x1 + x2) / 2
        Dim cy As Double = (y1 + y2) / 2
        Return ((x - cx) / a) ^ 2 + ((y - cy) / b) ^ 2 <= 1
    End Function

End Class
