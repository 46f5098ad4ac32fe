Imports System.Math

Namespace ZALVOLOR.Math
    Partial Public Class LinearRegression1

        ''' <summary>
        ''' Fits the constants to CurvePoints. A2 is stepped over A2STEPRESOLUTION + 1 values
        ''' from 0 to 1; for each, ln(T/N - A2) = ln(A3) + (A4 - 1)*ln(N) + A1*ln(Q) is solved by
        ''' least squares (N, T and Q on the controller scales) and its residual and mean percent
        ''' error are added to A2Residuals and A2Errors. The step with the least residual becomes
        ''' Constants, and each point gets its CalculatedTorque and R2Error. In Airflow mode each
        ''' point's Torque is first set from Constants at its objective airflow.
        ''' </summary>
        Public Sub Regress()
            Dim n As Integer = Me.CurvePoints.Count
            Dim lnN(n - 1) As Double, lnQ(n - 1) As Double, tn(n - 1) As Double
            Dim A(2, 2) As Double
            For i As Integer = 0 To n - 1
                Dim p As CurvePoint = CType(Me.CurvePoints(i), CurvePoint)
                If Me._calcMode = CalcModeOptions.Airflow Then
                    p.Torque = AirflowHelper.AirflowToTorque(p.Speed, p.ObjectiveAirflow / Me._maxAirflow, Me._constants)
                End If
                lnN(i) = Log(p.Speed * SPEEDMULTIPLIER)
                lnQ(i) = Log(p.Airflow / Me._maxAirflow * AIRFLOWMULTIPLIER)
                tn(i) = p.Torque * TORQUEMULTIPLIER / (p.Speed * SPEEDMULTIPLIER)
                Dim x() As Double = {1, lnN(i), lnQ(i)}
                For r As Integer = 0 To 2
                    For c As Integer = 0 To 2
                        A(r, c) += x(r) * x(c)
                    Next
                Next
            Next

            Dim mA As New Matrix(A)
            If mA.Determinant() < MINSOLUTIONDETERMINANT Then
                Throw New ApplicationException("The data points provided are not distributed enough to calculate constants.")
            End If
            Dim mInv As Matrix = mA.Inverse(mA)

            Me._a2Residuals.Clear()
            Me._a2Errors.Clear()
            Dim best As CurveConstants = Nothing
            For k As Integer = 0 To A2STEPRESOLUTION
                Dim a2 As Double = k / A2STEPRESOLUTION
                Dim y(n - 1) As Double
                Dim Y3(2, 0) As Double
                Dim feasible As Boolean = True
                For i As Integer = 0 To n - 1
                    If tn(i) - a2 <= 0 Then
                        feasible = False
                        Exit For
                    End If
                    y(i) = Log(tn(i) - a2)
                    Y3(0, 0) += y(i)
                    Y3(1, 0) += lnN(i) * y(i)
                    Y3(2, 0) += lnQ(i) * y(i)
                Next
                If feasible Then
                    Dim s As Matrix = mInv.MultiplyArray(New Matrix(Y3))
                    Dim residual As Double = 0
                    Dim pctError As Double = 0
                    For i As Integer = 0 To n - 1
                        Dim fit As Double = s(0, 0) + s(1, 0) * lnN(i) + s(2, 0) * lnQ(i)
                        Dim w As Double = CType(Me.CurvePoints(i), CurvePoint).ErrorWeight
                        residual += w * (fit - y(i)) ^ 2
                        pctError += w * Abs(100 * ((Exp(fit) + a2) / tn(i) - 1))
                    Next
                    Me._a2Residuals.Add(New A2ResidualError(a2, residual))
                    Me._a2Errors.Add(New A2ResidualError(a2, pctError / n))
                    If best Is Nothing OrElse residual < best.ErrorValue Then
                        best = New CurveConstants(s(2, 0), a2, Exp(s(0, 0)), s(1, 0) + 1, residual, False, False)
                    End If
                End If
                RaiseEvent Progress(Me, k, A2STEPRESOLUTION, "Steps")
            Next

            If best Is Nothing Then
                Throw New ApplicationException("No set of constants can be calculated for the supplied data points.")
            End If
            Me._constants = best
            For i As Integer = 0 To n - 1
                Dim p As CurvePoint = CType(Me.CurvePoints(i), CurvePoint)
                p.CalculatedTorque = AirflowHelper.AirflowToTorque(p.Speed, p.Airflow / Me._maxAirflow, best)
                p.R2Error = (Log(p.CalculatedTorque / p.Speed * TORQUEMULTIPLIER / SPEEDMULTIPLIER - best.A2) - Log(tn(i) - best.A2)) ^ 2
            Next
        End Sub

    End Class
End Namespace
