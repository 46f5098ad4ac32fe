' Stores a two-dimensional Double array and performs products, transposition, determinants and
' inversion on it. Public members wrap private array-level routines: Transpose() and Inverse()
' replace the held array, while MultiplyArray, MultiplyScalar and Inverse(mA) return new Matrix
' objects. Determinants use recursive cofactor expansion along row zero, and inversion divides the
' adjugate built by Adjunct by that determinant, both relying on ColumnMinor to drop one row and
' column. Invalid input raises dedicated exception types for null or 1x1 arrays, non-conformable
' products, non-square matrices and exactly singular matrices.
Namespace ZALVOLOR.Math
Public Class Matrix

#Region "Declarations and Properties"

    Private Const USE_KFIX_INVERSE As Boolean = False

    Private _array(,) As Double
    ''' <summary>
    ''' The setter stores the array reference itself, rejects a 1x1 array with
    ''' MatrixInvalidException and accepts Nothing; Multiply, Transpose and the private Inverse then
    ''' throw MatrixInvalidException, while Rows and Columns report 0.
    ''' </summary>
    Public Property Array() As Double(,)
        Get
            Return Me._array
        End Get
        Set(ByVal value As Double(,))
            If value IsNot Nothing Then
                If value.GetUpperBound(0) = 0 And value.GetUpperBound(1) = 0 Then
                    Throw New MatrixInvalidException
                End If
            End If
            Me._array = value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so m(i, j) reads and writes the held array directly; an index outside the
    ''' bounds throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property ArrayValue(ByVal i As Integer, ByVal j As Integer) As Double
        Get
            Return Me.Array(i, j)
        End Get
        Set(ByVal value As Double)
            Me.Array(i, j) = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal array(,) As Double)
        Me.Array = array
    End Sub

#End Region

#Region "Read only functions"
    ''' <summary>
    ''' Counts are upper bound plus one, so a 3x1 array gives 3 rows and 1 column.
    ''' </summary>
    Public Function Rows() As Integer
        Dim rowCount As Integer = 0
        If Me._array IsNot Nothing Then rowCount = Me._array.GetUpperBound(0) + 1
        Return rowCount
    End Function

    Public Function Columns() As Integer
        Dim columnCount As Integer = 0
        If Me._array IsNot Nothing Then
            columnCount = Me._array.GetUpperBound(1) + 1
        End If
        Return columnCount
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Computes Me x B into a new Matrix; for example, 2x2 times 2x1 gives 2x1. A product that
    ''' comes out 1x1, such as 1x2 times 2x1, is rejected by the Array setter with
    ''' MatrixInvalidException.
    ''' </summary>
    Public Function MultiplyArray(ByVal B As Matrix) As Matrix
        Dim ret As New Matrix
        ret.Array = Me.Multiply(Me._array, B.Array)
        Return ret
    End Function

    ''' <summary>
    ''' Returns a new matrix with every element scaled by s; the held array is not changed.
    ''' </summary>
    Public Function MultiplyScalar(ByVal s As Double) As Matrix

        Dim ret As New Matrix
        ret.Array = Me.Multiply(s, Me._array)
        Return ret
    End Function

    ''' <summary>
    ''' Replaces the held array with a new transposed one, so a 2x3 matrix becomes 3x2.
    ''' </summary>
    Public Sub Transpose()
        Me.Array = Me.Transpose(Me.Array)
    End Sub

    Public Function Determinant() As Double
        Return Me.Determinant(Me.Array)
    End Function

    ''' <summary>
    ''' Replaces the held array with its inverse; non-square or exactly singular arrays throw
    ''' instead.
    ''' </summary>
    Public Sub Inverse()
        Me.Array = Me.Inverse(Me.Array)
    End Sub

    ''' <summary>
    ''' Ignores the instance it is called on and returns the inverse of a copy of mA's array; the
    ''' elements are Doubles, so Clone copies all values and mA is left unchanged.
    ''' </summary>
    Public Function Inverse(ByVal mA As Matrix) As Matrix

        Dim b As New Matrix(CType(mA.Array.Clone, Double(,)))
        b.Inverse()
        Return b
    End Function

#End Region

#Region "Private Matrix functions"
    Private Function Multiply(ByVal s As Double, ByVal A(,) As Double) As Double(,)
        If A Is Nothing Then Throw New MatrixInvalidException
        Dim Arows As Integer = A.GetUpperBound(0)
        Dim Acols As Integer = A.GetUpperBound(1)
        Dim C(Arows, Acols) As Double

        For i As Integer = 0 To Arows
            For j As Integer = 0 To Acols
                C(i, j) = A(i, j) * s
            Next
        Next
        Return C
    End Function

    ''' <summary>
    ''' Each entry is a row-by-column sum of products; conformability compares upper bounds, so A's
    ''' column count must equal B's row count.
    ''' </summary>
    Private Function Multiply(ByVal A(,) As Double, ByVal B(,) As Double) As Double(,)
        If A Is Nothing Or B Is Nothing Then Throw New MatrixInvalidException
        Dim Arows As Integer, Acols As Integer, Brows As Integer, Bcols As Integer

        Arows = A.GetUpperBound(0)
        Acols = A.GetUpperBound(1)
        Brows = B.GetUpperBound(0)
        Bcols = B.GetUpperBound(1)

        If Acols <> Brows Then Throw New MatricesNotConformableException

        Dim C(Arows, Bcols) As Double
        Dim result As Double
        Dim i As Integer, j As Integer, k As Integer

        For i = 0 To Arows
            For j = 0 To Bcols
                result = 0
                For k = 0 To Acols
                    result += A(i, k) * B(k, j)
                Next
                C(i, j) = result
            Next
        Next


        Return C
    End Function

    ''' <summary>
    ''' Returns a new array with the dimensions swapped; the input array is not modified.
    ''' </summary>
    Public Function Transpose(ByVal A(,) As Double) As Double(,)
        If A Is Nothing Then Throw New MatrixInvalidException
        Dim Arows As Integer
        Dim Acols As Integer
        Dim C(,) As Double

        Arows = A.GetUpperBound(0)
        Acols = A.GetUpperBound(1)

        ReDim C(Acols, Arows)

        For i As Integer = 0 To Arows
            For j As Integer = 0 To Acols
                C(j, i) = A(i, j)
            Next
        Next
        Return C
    End Function

    ''' <summary>
    ''' Computes adj(A) / det(A). Only an exactly zero determinant is rejected, so nearly singular
    ''' input returns very large entries. Example: [[4,7],[2,6]] has determinant 10 and adjugate
    ''' [[6,-7],[-2,4]], giving [[0.6,-0.7],[-0.2,0.4]].
    ''' </summary>
    Private Function Inverse(ByVal A(,) As Double) As Double(,)
        If A Is Nothing Then Throw New MatrixInvalidException
        Dim B(,) As Double
        Dim Arows As Integer
        Dim Acols As Integer

        Arows = A.GetUpperBound(0)
        Acols = A.GetUpperBound(1)

        'make sure the matrix is square
        If Acols <> Arows Then Throw New MatrixNotSquareException

        'get the determinant
        Dim det As Double = Me.Determinant(A)

        'verify that is isn't a singular matrix
        If det = 0 Then Throw New MatrixSingularException
        'get the adjunct
        Dim adj As Double(,) = Me.Adjunct(A)

        'C = A'/det(A), where A = adj(A)
        B = Me.Multiply(1 / det, adj)

        Return B
    End Function

    ''' <summary>
    ''' Each cofactor is the signed determinant of the minor without row i and column j, stored at
    ''' (j, i) so the result is the transposed cofactor matrix. The sign (-1)^(i+j+2) equals
    ''' (-1)^(i+j): +1 at (0,0), -1 at (0,1). Only A's first bound is read, so A must be square.
    ''' </summary>
    Private Function Adjunct(ByVal A(,) As Double) As Double(,)
        'Creates the adjunct of a matrix

        'the normal approach would be to invert of the transverse of the cofactors

        Dim k As Integer = A.GetUpperBound(0)
        Dim temp(k, k) As Double

        For i As Integer = 0 To k
            For j As Integer = 0 To k
                'get the column minor for this position
                Dim d0(,) As Double = ColumnMinor(A, i, j)
                'if i + j is even the sign is positive (+1), otherwise the sign is negative (-1)
                Dim isign As Integer = CInt(((-1) ^ (i + 1 + j + 1)))
                'and now the determinate
                Dim dd As Double = Determinant(d0)
                'now set value in the new array
                temp(j, i) = isign * dd
            Next
        Next
        Return temp
    End Function


    ''' <summary>
    ''' Expands along row zero as the sum of (-1)^i * A(0,i) * det(minor(0,i)), with sizes 1 and 2
    ''' computed directly to end the recursion. Example: [[2,0,1],[1,3,2],[1,1,2]] gives 2*4 - 0*0 +
    ''' 1*(-2) = 6. The sign argument only multiplies the top-level terms, and every call in this
    ''' class leaves it at 1. The work grows factorially with size.
    ''' </summary>
    Private Function Determinant(ByVal A(,) As Double, Optional ByVal sign As Integer = 1) As Double
        'This implementation of the matrix determinant solution 
        'is a recursive approach. This particular implementation
        'will do a cofactor expansion on row zero so that it can use
        'the nice little temporary value
        Dim returnvalue As Double = 0
        If Not A.GetUpperBound(0) = A.GetUpperBound(1) Then
            Throw New MatrixNotSquareException()
        End If

        Dim count As Integer = A.GetUpperBound(0) + 1
        If count = 1 Then
            returnvalue = A(0, 0)
        ElseIf count = 2 Then
            returnvalue = A(0, 0) * A(1, 1) - A(1, 0) * A(0, 1)
        Else
            For i As Integer = 0 To (count - 1)
                Dim tempvalue As Double = A(0, i)
                Dim temp(,) As Double = Me.ColumnMinor(A, 0, i)
                Dim sign2 As Integer = CInt(sign * ((-1) ^ (i + 2)))
                returnvalue = returnvalue + sign2 * tempvalue * Me.Determinant(temp)
            Next
        End If
        Return returnvalue
    End Function

    Private Function IsSingular(ByVal A(,) As Double) As Boolean
        Return Me.Determinant(A) = 0
    End Function

    ''' <summary>
    ''' Maps each source index to its place in the minor: indices before the removed row or column
    ''' keep their value, later ones shift down by one, and the removed ones map to -1 and are
    ''' skipped. Example: removing row 0 and column 1 from a 3x3 keeps rows 1 and 2 and columns 0
    ''' and 2 as a 2x2. Only the first bound is read, so A must be square.
    ''' </summary>
    Private Function ColumnMinor(ByVal A(,) As Double, ByVal row As Integer, ByVal col As Integer) As Double(,)
        'This method returns the matrix A without the 
        'specified row and column. This is the minor matrix
        'of single element A(row, col)
        'MAKE sure that the minor to be returned is square
        Dim UpperBound As Integer = A.GetUpperBound(0)
        Dim tempArray(UpperBound - 1, UpperBound - 1) As Double

        For i As Integer = 0 To UpperBound
            For j As Integer = 0 To UpperBound
                Dim minorRow As Integer = -1
                If i < row Then
                    minorRow = i
                ElseIf i > row Then
                    minorRow = i - 1
                End If

                Dim minorCol As Integer = -1
                If j < col Then
                    minorCol = j
                ElseIf j > col Then
                    minorCol = j - 1
                End If

                If minorRow > -1 AndAlso minorCol > -1 Then tempArray(minorRow, minorCol) = A(i, j)
            Next
        Next
        Return tempArray
    End Function
#End Region

End Class
End Namespace
