''' <summary>
''' Fits one size inside another while keeping the width-to-height ratio.
''' </summary>
Public Class Scaling
    ''' <summary>
    ''' Only the fitted size is returned, and the position is dropped.
    ''' </summary>
    Public Shared Function ProportionalScale(ByVal OrigSize As Size, ByVal DestSize As Size) As Size
        Dim OrigRect As Rectangle = New Rectangle(0, 0, OrigSize.Width, OrigSize.Height)
        Dim DestRect As Rectangle = New Rectangle(0, 0, DestSize.Width, DestSize.Height)

        Dim retRect As Rectangle = ProportionalScale(OrigRect, DestRect)
        Return New Size(retRect.Width, retRect.Height)
    End Function

    ''' <summary>
    ''' The result starts at DestRect's origin and fills one of its dimensions. For example, Orig
    ''' 200x100 in Dest 100x100 gives ratio 2 &gt; 1, so the height becomes 100*100/200 = 50, giving
    ''' 100x50.
    ''' </summary>
    Public Shared Function ProportionalScale(ByVal OrigRect As Rectangle, ByVal DestRect As Rectangle, Optional ByVal CenterH As Boolean = False, Optional ByVal CenterV As Boolean = False) As Rectangle
        Dim result As Rectangle = New Rectangle(DestRect.X, DestRect.Y, DestRect.Width, DestRect.Height)
        Dim srcAspect As Single = CSng(OrigRect.Width / OrigRect.Height)
        Dim targetAspect As Single = CSng(DestRect.Width / DestRect.Height)

        ' The ratios are compared exactly as Single, so a tiny difference takes one of the
        ' shrinking branches.
        If srcAspect = targetAspect Then
            ' Exactly same ratio - fill the dest rectangle
            result = DestRect
        ElseIf srcAspect > targetAspect Then
            ' Source is proportionally wider than the target
            ' ( use all space horizontally and shrink the height )
            result.Height = CInt((DestRect.Width * OrigRect.Height) / OrigRect.Width)
        Else
            ' Source is proportionally taller than the target
            ' (use all space vertically and shrink the width)
            result.Width = CInt((DestRect.Height * OrigRect.Width) / OrigRect.Height)
        End If

        ' Only one axis is centered. CenterV is ignored whenever the CenterH branch runs.
        If CenterH AndAlso (DestRect.Width > result.Width) Then
            result.X = CInt(result.X + (Math.Abs((DestRect.Width - result.Width) / 2)))
        ElseIf CenterV AndAlso (DestRect.Height > result.Height) Then
            result.Y = CInt(result.Y + (Math.Abs((DestRect.Height - result.Height) / 2)))
        End If

        Return result
    End Function

    Public Shared Function ProportionalScale(ByVal OrigRect As RectangleF, ByVal DestRect As RectangleF, Optional ByVal CenterH As Boolean = False, Optional ByVal CenterV As Boolean = False) As RectangleF
        Dim result As RectangleF = New RectangleF(DestRect.X, DestRect.Y, DestRect.Width, DestRect.Height)
        Dim srcAspect As Single = OrigRect.Width / OrigRect.Height
        Dim targetAspect As Single = DestRect.Width / DestRect.Height

        If srcAspect = targetAspect Then
            ' Exactly same ratio - fill the dest rectangle
            result = DestRect
        ElseIf srcAspect > targetAspect Then
            ' Source is proportionally wider than the target
            ' ( use all space horizontally and shrink the height )
            result.Height = DestRect.Width * OrigRect.Height / OrigRect.Width
        Else
            ' Source is proportionally taller than the target
            ' (use all space vertically and shrink the width)
            result.Width = DestRect.Height * OrigRect.Width / OrigRect.Height
        End If

        If CenterH AndAlso (DestRect.Width > result.Width) Then
            ' Example: DestRect 100 wide with a result 50 wide shifts X by 25.
            result.X = result.X + (Math.Abs((DestRect.Width - result.Width) / 2))
        ElseIf CenterV AndAlso (DestRect.Height > result.Height) Then
            result.Y = result.Y + (Math.Abs((DestRect.Height - result.Height) / 2))
        End If
        Return result
    End Function

    ''' <summary>
    ''' The caller owns the returned bitmap, and the original is left untouched. The copy is never
    ''' enlarged: Orig 400x200 into 100x100 gives 100x50, but Orig 50x25 gives a 50x25 copy.
    ''' </summary>
    Public Shared Function ProportionalScale(ByVal OriginalBitmap As Bitmap, ByVal DestSize As Size) As Bitmap
        Dim ReturnBitmap As Bitmap = Nothing
        Dim OrigSize As Size = OriginalBitmap.Size

        Dim OrigRect As Rectangle = New Rectangle(0, 0, OrigSize.Width, OrigSize.Height)
        Dim DestRect As Rectangle = New Rectangle(0, 0, DestSize.Width, DestSize.Height)

        Dim retRect As Rectangle = ProportionalScale(OrigRect, DestRect)

        If (retRect.Width > 0) AndAlso (retRect.Height > 0) Then

            If (retRect.Width < OrigRect.Width) OrElse (retRect.Height < OrigRect.Height) Then
                ReturnBitmap = New Bitmap(retRect.Width, retRect.Height)
                Dim g As Graphics = Graphics.FromImage(ReturnBitmap)
                g.DrawImage(OriginalBitmap, retRect)
                g.Dispose()
            Else
                ReturnBitmap = New Bitmap(OrigRect.Width, OrigRect.Height)
                Dim g As Graphics = Graphics.FromImage(ReturnBitmap)
                g.DrawImage(OriginalBitmap, OrigRect)
                g.Dispose()
            End If
        Else
            ' An empty fitted size still returns a 1x1 bitmap, so callers never get Nothing.
            ReturnBitmap = New Bitmap(1, 1)
        End If

        Return ReturnBitmap
    End Function

End Class
