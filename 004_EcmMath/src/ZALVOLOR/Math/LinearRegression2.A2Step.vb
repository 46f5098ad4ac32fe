Namespace ZALVOLOR.Math
Partial Public Class LinearRegression2

    ''' <summary>
    ''' Solves the constants for one A2 value: ln(T/N - A2) = ln(A3) + (A4 - 1)*ln(N) + A1*ln(Q)
    ''' over the points, with mInv the inverse of the normal matrix mA of [1, ln N, ln Q].
    ''' A1 is held to 1..2 and A4 to 0.01..2 (1.08 with A4Limit108); a held constant is fixed and
    ''' the others solved again. Returns Nothing when A2 is at or above some point's T/N.
    ''' </summary>
    Private Function Regress(ByVal a2 As Single, ByVal d() As RegressionData, ByVal mInv As Matrix, ByVal mA As Matrix) As RegressionResultData
        Dim Y(2, 0) As Double
        For k As Integer = 0 To d.Length - 1
            Dim rest As Double = d(k).MicroTorque / d(k).MicroSpeed - a2
            If rest <= 0 Then Return Nothing
            Dim lr As Double = System.Math.Log(rest)
            Y(0, 0) += lr
            Y(1, 0) += d(k).LogMicroSpeed * lr
            Y(2, 0) += d(k).LogMicroAirflow * lr
        Next
        Dim mY As New Matrix(Y)
        Dim x As Matrix = mInv.MultiplyArray(mY)
        Dim c As New CurveConstants(x(2, 0), a2, System.Math.Exp(x(0, 0)), x(1, 0) + 1, 0, True, True)

        Dim a4Max As Double = If(Me.A4Limit108, 1.08, 2.0)
        If c.A1 < 1 OrElse c.A1 > 2 Then
            c.A1 = System.Math.Min(System.Math.Max(c.A1, 1), 2)
            c = SolveA3A4(c, mA, mY)
            If c.A4 < 0.01 OrElse c.A4 > a4Max Then
                c.A4 = System.Math.Min(System.Math.Max(c.A4, 0.01), a4Max)
                c = SolveA3(c, mA, mY)
            End If
        ElseIf c.A4 < 0.01 OrElse c.A4 > a4Max Then
            c.A4 = System.Math.Min(System.Math.Max(c.A4, 0.01), a4Max)
            c = SolveA1A3(c, mA, mY)
            If c.A1 < 1 OrElse c.A1 > 2 Then
                c.A1 = System.Math.Min(System.Math.Max(c.A1, 1), 2)
                c = SolveA3(c, mA, mY)
            End If
        End If

        Return Me.GetR2Fit(d, c)
    End Function

End Class
End Namespace
