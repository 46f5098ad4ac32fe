Option Explicit On

Namespace ZALVOLOR.Math

    Partial Public Class Kfix

        ''' <summary>
        ''' Fits K1..K4 to the points at indices 1 to NumPts whose ColrPt is nonzero. K2 is stepped
        ''' over its 256 EEPROM codes; for each step ln(T - K2*N) = ln(K3) + K4*ln(N) + K1*ln(Q)
        ''' (N = 22*RPM, Q = 655.35*percent airflow) is solved by least squares (Regress2, Ndim = 3),
        ''' the set is clipped to what the EEPROM stores (ClipKs) and scored (DetermineErrorInFit).
        ''' The set with the least mean percent error goes to Ab().NewK. With calculateTorqueOnly
        ''' the NewK set is only scored. Fmode.InData "C" means TrqPt holds objective airflow, which
        ''' the Old set turns into the target torque.
        ''' </summary>
        Public Sub RegressKs(ByVal Ab() As Kvars, ByVal RpmPt() As Single, ByVal TrqPt() As Single, ByVal ActCFM() As Single, _
                             ByVal ColrPt() As Integer, ByVal Fit As Single, ByVal calculateTorqueOnly As Boolean)
            Dim I As Integer
            RegressErr = ""

            ReDim Pcfm(NumPts), Torque(NumPts), NewTorque(NumPts), PointLinearError(NumPts), PointR2Error(NumPts)
            ReDim LPcfm(NumPts), Lrpm(NumPts)
            For PointIndex = 1 To NumPts
                Pcfm(PointIndex) = ActCFM(PointIndex) / MaxCFM * 100
                If Fmode.InData = "C"c Then
                    Torque(PointIndex) = CLng(QfnOld(RpmPt(PointIndex), TrqPt(PointIndex) / MaxCFM * 100, Ab))
                Else
                    Torque(PointIndex) = CLng(TrqPt(PointIndex) * 65535)
                End If
                Lrpm(PointIndex) = System.Math.Log(RpmPt(PointIndex) * 22)
                LPcfm(PointIndex) = System.Math.Log(Pcfm(PointIndex) * 655.35)
            Next

            If calculateTorqueOnly Then
                For I = 1 To 4
                    Abtemp(I) = Ab(I)
                Next
                DetermineErrorInFit()
                Return
            End If

            Ndim = 3
            Dim Ka(4) As Single
            Dim bestK(4) As Single
            Dim bestErr As Single = Single.MaxValue
            Dim found As Boolean = False
            ERPeak = 0
            For SecondKIndex = 0 To 255
                Dim K2 As Single = SecondKIndex / 255.0F
                ReDim Ap(Ndim, Ndim), B(Ndim, Ndim), C(Ndim, 1), D(Ndim, 1)
                Ier = 0
                For PointIndex = 1 To NumPts
                    If ColrPt(PointIndex) <> 0 Then
                        ' K2 at or above a point's torque over speed leaves no curve through it.
                        Dim rest As Double = Torque(PointIndex) - K2 * RpmPt(PointIndex) * 22
                        If rest <= 0 Then
                            Ier = 1
                            Exit For
                        End If
                        Dim X() As Double = {0, 1, Lrpm(PointIndex), LPcfm(PointIndex)}
                        Dim Y As Double = System.Math.Log(rest)
                        For row As Integer = 1 To Ndim
                            For col As Integer = 1 To Ndim
                                Ap(row, col) += X(row) * X(col)
                            Next
                            C(row, 1) += X(row) * Y
                        Next
                    End If
                Next
                If Ier = 0 Then Regress2()
                If Ier = 0 Then
                    Ka(1) = CSng(D(3, 1))
                    Ka(2) = K2
                    Ka(3) = CSng(System.Math.Exp(D(1, 1)))
                    Ka(4) = CSng(D(2, 1))
                    ClipKs(Ka, Clip)
                    For I = 1 To 4
                        Abtemp(I).NewK = Ka(I)
                    Next
                    DetermineErrorInFit()
                    If ERSum > ERPeak Then ERPeak = ERSum
                    If ERSum < bestErr Then
                        bestErr = ERSum
                        bestK = CType(Ka.Clone(), Single())
                        found = True
                    End If
                Else
                    ERSum = ERPeak + 100
                End If
                ErrArry(SecondKIndex) = ERSum
                RaiseEvent Progress(Me, SecondKIndex, 255, "Steps")
            Next

            If Not found Then
                RegressErr = "No set of constants can be calculated for the supplied data points."
                Throw New ApplicationException(RegressErr)
            End If
            For I = 1 To 4
                Ab(I).NewK = bestK(I)
                Abtemp(I).NewK = bestK(I)
                NewK(I) = bestK(I)
            Next
            ' Leaves NewTorque, PointLinearError and ERSum of the kept set.
            DetermineErrorInFit()
        End Sub

        ''' <summary>
        ''' Gauss-Jordan inverse of the n by n matrix in A (indices 1 to n) into B; A is not
        ''' changed. Ier is 1 when A is singular, else 0.
        ''' </summary>
        Friend Shared Sub Inverse(ByVal n As Integer, ByVal A(,) As Double, ByVal B(,) As Double, ByRef Ier As Integer)
            Dim W(,) As Double = CType(A.Clone(), Double(,))
            Dim r As Integer, c As Integer, p As Integer
            For r = 1 To n
                For c = 1 To n
                    B(r, c) = If(r = c, 1.0, 0.0)
                Next
            Next
            Ier = 0
            For c = 1 To n
                p = c
                For r = c + 1 To n
                    If System.Math.Abs(W(r, c)) > System.Math.Abs(W(p, c)) Then p = r
                Next
                If System.Math.Abs(W(p, c)) < 1.0E-12 Then
                    Ier = 1
                    Return
                End If
                For k As Integer = 1 To n
                    Dim t As Double = W(c, k) : W(c, k) = W(p, k) : W(p, k) = t
                    t = B(c, k) : B(c, k) = B(p, k) : B(p, k) = t
                Next
                Dim pivot As Double = W(c, c)
                For k As Integer = 1 To n
                    W(c, k) /= pivot
                    B(c, k) /= pivot
                Next
                For r = 1 To n
                    If r <> c Then
                        Dim f As Double = W(r, c)
                        For k As Integer = 1 To n
                            W(r, k) -= f * W(c, k)
                            B(r, k) -= f * B(c, k)
                        Next
                    End If
                Next
            Next
        End Sub

    End Class
End Namespace
