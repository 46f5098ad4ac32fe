<CLSCompliant(True)> _
Public Class GrabHandle
#Region "Types"
    Public Enum DragModeHandle
        A
        AB
        B
        BC
        C
        CD
        D
        DA
        ROTATE
        FREE
    End Enum
    Enum OrientationOption
        NS
        EW
        NESW
        NWSE
        NONE
    End Enum
#End Region

#Region "Local Variables"
    Public Rect As RectangleF
    Public Cursor As OrientationOption
    Public DragMode As DragModeHandle
    Public Location As Point
#End Region

#Region "Methods"
    ''' <summary>
    ''' Handles are created with a rectangle, cursor orientation, drag mode and location.
    ''' </summary>
    ''' <param name="Rect"></param>
    ''' <param name="Cursor"></param>
    ''' <param name="DragMode"></param>
    ''' <param name="Location"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Rect As RectangleF, ByVal Cursor As OrientationOption, ByVal DragMode As DragModeHandle, ByVal Location As Point)
        Me.Rect = Rect
        Me.Cursor = Cursor
        Me.DragMode = DragMode
        Me.Location = Location
    End Sub

    ''' <summary>
    ''' Takes in a float value and checks to see if a 
    ''' point is located in/at the corner of an ellipse.
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsAt(ByVal X As Single, ByVal Y As Single) As Boolean
        ' The ellipse box starts at Location and spans Rect's width and height, ignoring
        ' Rect's own X and Y. For example, Location (10, 20) with a 6 x 6 Rect gives the box
        ' from (10, 20) to (16, 26).
        Return Geometry.PointNearEllipse(X, Y, Location.X, Location.Y, (Location.X + (Rect.Width)), (Location.Y + (Rect.Height)), 0)
    End Function
#End Region
End Class
