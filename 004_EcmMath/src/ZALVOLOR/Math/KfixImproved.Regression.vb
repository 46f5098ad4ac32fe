Option Explicit On

Namespace ZALVOLOR.Math

    Partial Public Class KfixImproved

        ''' <summary>
        ''' Fits K1..K4 to the points at indices 1 to NumPts whose ColrPt is nonzero, at the
        ''' resolution the EEPROM stores: K2 runs over its A2STEPRESOLUTION + 1 codes and K4 over its
        ''' codes up to the A4 limit; for each pair ln(T - K2*N) - K4*ln(N) = ln(K3) + K1*ln(Q) is
        ''' solved by least squares (Regress2, Ndim = 2). The set with the least error of BestFitType
        ''' goes to Ab().NewK. With calculateTorqueOnly the NewK set is only scored.
        ''' </summary>
        Public Sub RegressKs(ByVal Ab() As Kvars, ByVal RpmPt() As Double, ByVal TrqPt() As Double, ByVal ActCFM() As Double, _
                             ByVal ColrPt() As Integer, ByVal Fit As Double, ByVal calculateTorqueOnly As Boolean)
            Dim I As Integer
            RegressErr = ""

            ReDim Pcfm(NumPts), Torque(NumPts), NewTorque(NumPts), PointLinearError(NumPts), PointR2Error(NumPts)
            ReDim LPcfm(NumPts), Lrpm(NumPts)
            For PointIndex = 1 To NumPts
                Pcfm(PointIndex) = ActCFM(PointIndex) / MaxCFM * 100
                Torque(PointIndex) = TrqPt(PointIndex) * 65535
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

            Dim best(4) As Double
            Dim bestErr As Double = Double.MaxValue
            Dim found As Boolean = False
            Dim k4Max As Integer = If(A4Limit, 138, 255)
            ERPeak = 0
            For SecondKIndex = 0 To A2STEPRESOLUTION
                Dim K2 As Double = SecondKIndex / A2STEPRESOLUTION
                For k4Code As Integer = 1 To k4Max
                    Dim K4 As Double = k4Code * 2 / 255
                    ReDim Ap(2, 2), B(2, 2), C(2, 1), D(2, 1)
                    Ier = 0
                    For PointIndex = 1 To NumPts
                        If ColrPt(PointIndex) <> 0 Then
                            Dim rest As Double = Torque(PointIndex) - K2 * RpmPt(PointIndex) * 22
                            If rest <= 0 Then
                                Ier = 1
                                Exit For
                            End If
                            Dim Y As Double = System.Math.Log(rest) - K4 * Lrpm(PointIndex)
                            Ap(1, 1) += 1
                            Ap(1, 2) += LPcfm(PointIndex)
                            Ap(2, 2) += LPcfm(PointIndex) ^ 2
                            C(1, 1) += Y
                            C(2, 1) += LPcfm(PointIndex) * Y
                        End If
                    Next
                    ' Every further K2 step only lowers T - K2*N more.
                    If Ier = 1 Then Exit For
                    Ap(2, 1) = Ap(1, 2)
                    Regress2()
                    If Ier = 0 Then
                        Abtemp(1).NewK = D(2, 1)
                        Abtemp(2).NewK = K2
                        Abtemp(3).NewK = System.Math.Exp(D(1, 1))
                        Abtemp(4).NewK = K4
                        LimitKs(Abtemp)
                        DetermineErrorInFit()
                        Dim err As Double = If(BestFitType = FitTypeOptions.LeastErrorPercentage, ERSum, ERResidual)
                        If ERSum > ERPeak Then ERPeak = ERSum
                        If err < bestErr Then
                            bestErr = err
                            For I = 1 To 4
                                best(I) = Abtemp(I).NewK
                            Next
                            found = True
                        End If
                    End If
                Next
                If found Then ErrArry(SecondKIndex) = bestErr
                RaiseEvent Progress(Me, SecondKIndex, A2STEPRESOLUTION, "Steps")
            Next

            If Not found Then
                RegressErr = "No set of constants can be calculated for the supplied data points."
                Throw New ApplicationException(RegressErr)
            End If
            For I = 1 To 4
                Ab(I).NewK = best(I)
                Abtemp(I).NewK = best(I)
                NewK(I) = best(I)
            Next
            DetermineErrorInFit()
        End Sub

        ''' <summary>
        ''' Clamps K1 and K3 to CoefficientLimits and rounds them to their EEPROM codes
        ''' (K1: 1 + code/255; K3: 1/2^(code/4096*2), code a multiple of 16).
        ''' </summary>
        Private Sub LimitKs(ByVal Ka() As Kvars)
            If CLAMPCONSTANTS Then
                For I As Integer = 1 To 3 Step 2
                    Ka(I).NewK = System.Math.Min(System.Math.Max(Ka(I).NewK, CoefficientLimits(I).Min), CoefficientLimits(I).Max)
                Next
            End If
            If CLIPCONSTANTS Then
                Ka(1).NewK = CInt((Ka(1).NewK - 1) * 255) / 255.0 + 1
                Dim k3Code As Integer = ByteRound(CInt(System.Math.Log(1 / Ka(3).NewK) / System.Math.Log(2) / 2 * 4096), 65520)
                Ka(3).NewK = 1 / System.Math.Exp(k3Code / 4096 * 2 * System.Math.Log(2))
            End If
        End Sub

        ''' <summary>
        ''' Model torque, K2*(22*RPM) + K3*(22*RPM)^K4*(655.35*Q)^K1, from the NewK fields, capped at
        ''' 65535.
        ''' </summary>
        Private Function QfnNew(ByVal RPM As Double, ByVal Q As Double, ByVal At() As Kvars) As Double
            Dim qfnTemp As Double = At(2).NewK * RPM * 22 + At(3).NewK * ((RPM * 22) ^ At(4).NewK) * ((Q * 655.35) ^ At(1).NewK)
            If qfnTemp > 65535 Then qfnTemp = 65535
            Return qfnTemp
        End Function

        ''' <summary>
        ''' Scores Abtemp against the points whose ColrPt is nonzero: ERSum is the mean weighted
        ''' absolute percent error, ERResidual the mean weighted squared log error.
        ''' </summary>
        Private Sub DetermineErrorInFit()
            NumEvalPts = 0
            ERSum = 0
            ERResidual = 0
            For PointIndex = 1 To NumPts
                If ColrPt(PointIndex) <> 0 Then
                    NumEvalPts += 1
                    MeasuredTorque = Torque(PointIndex)
                    EstimatedTorque = QfnNew(RpmPt(PointIndex), Pcfm(PointIndex), Abtemp)
                    Errs = 100 * (EstimatedTorque / MeasuredTorque - 1) * WeightPts(PointIndex)
                    ERSum += System.Math.Abs(Errs)
                    NewTorque(PointIndex) = EstimatedTorque
                    PointLinearError(PointIndex) = System.Math.Abs(Errs)
                    PointR2Error(PointIndex) = (System.Math.Log(EstimatedTorque) - System.Math.Log(MeasuredTorque)) ^ 2 * WeightPts(PointIndex)
                    ERResidual += PointR2Error(PointIndex)
                End If
            Next
            ERSum = ERSum / NumEvalPts
            ERResidual = ERResidual / NumEvalPts
        End Sub

        ''' <summary>
        ''' The inverse of the n by n matrix in A into B, as Kfix computes it.
        ''' </summary>
        Private Sub Inverse(ByVal n As Integer, ByVal A(,) As Double, ByVal B(,) As Double, ByRef Ier As Integer)
            Kfix.Inverse(n, A, B, Ier)
        End Sub

    End Class
End Namespace
