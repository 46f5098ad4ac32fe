''' <summary>
''' The drawing canvas: a double-buffered panel that takes the focus, so that key and wheel input
''' reach it.
''' </summary>
Public Class BufferedPanel
    Inherits Panel

    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        Me.TabStop = True
    End Sub

End Class
