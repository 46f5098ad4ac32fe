Namespace ZALVOLOR.Math
    ''' <summary>
    ''' Each class here only sets a fixed message through the base Exception constructor and carries
    ''' no further data; this one signals a matrix that is undefined or has a single element.
    ''' </summary>
    Public Class MatrixInvalidException
        Inherits Exception
        Public Sub New()
            MyBase.New("The matrix is not defined or has only one element.")
        End Sub
    End Class

    ''' <summary>
    ''' Signals a product whose left column count differs from the right row count, e.g. a 2 by 3
    ''' times a 2 by 1.
    ''' </summary>
    Public Class MatricesNotConformableException
        Inherits Exception
        Public Sub New()
            MyBase.New("The column count of the first matrix differs from the row count of the second.")
        End Sub
    End Class

    Public Class MatrixNotSquareException
        Inherits Exception
        Public Sub New()
            MyBase.New("The matrix is not square.")
        End Sub
    End Class

    ''' <summary>
    ''' A singular matrix has a zero determinant and so no inverse.
    ''' </summary>
    Public Class MatrixSingularException
        Inherits Exception
        Public Sub New()
            MyBase.New("The matrix is singular.")
        End Sub
    End Class
End Namespace
