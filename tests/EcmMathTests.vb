' Checks the EcmMath curve fitters and matrix code against cases with known answers. Torque points
' come from ModelTorque with the constants in K at ten speed and airflow pairs, so Kfix,
' KfixImproved and LinearRegression2 must recover those constants within each test's tolerance.
' Other cases give points no curve fits, a determinant threshold that forces a warning, or no
' calculation mode, and expect an error or warning. The matrix tests solve a 3x3 system, check a
' 4x4 determinant and inverse, and reject a singular 2x2.
Imports EcmMath.ZALVOLOR.Math
Imports Xunit

Public Class EcmMathTests

    ' Points of a blower with K1 = 1 + 130/255, K2 = 100/255, K3 = 3.0E-7, K4 = 115*2/255, the
    ' constants on the steps the controller stores. Torque is a fraction of 65535, airflow out of 1000.
    Friend Shared ReadOnly K() As Double = {0, 1 + 130 / 255, 100 / 255, 0.0000003, 115 * 2 / 255}

    ''' <summary>
    ''' Speed is scaled by 22 and airflow into counts of 65535 per MaxCFM of 1000; the sum is
    ''' divided by 65535 to give a torque fraction. For 600 rpm and 900 cfm: 0.392*13200 = 5176,
    ''' plus 3E-7*5207*1.595E7 = 24920, giving 30096/65535, about 0.459.
    ''' </summary>
    Friend Shared Function ModelTorque(ByVal rpm As Double, ByVal cfm As Double) As Double
        Return (K(2) * 22 * rpm + K(3) * (22 * rpm) ^ K(4) * (65535 * cfm / 1000) ^ K(1)) / 65535
    End Function

    ''' <summary>
    ''' Speeds and Airflows are read in pairs by index, and both hold ten entries.
    ''' </summary>
    Friend Shared ReadOnly Speeds() As Double = {600, 750, 900, 1050, 700, 850, 1000, 650, 800, 950}
    Friend Shared ReadOnly Airflows() As Double = {900, 850, 800, 750, 600, 550, 500, 350, 300, 250}

    <Fact>
    Public Sub KfixFitsTheConstantsOfItsPoints()
        Dim kf As New Kfix()
        kf.MaxCFM = 1000
        kf.Fmode.InData = "T"c
        For i As Integer = 0 To Speeds.Length - 1
            ' Kfix keeps its points from index 1, so NumPts is raised before it is used as the
            ' index.
            kf.NumPts += 1
            kf.RpmPt(kf.NumPts) = CSng(Speeds(i))
            kf.TrqPt(kf.NumPts) = CSng(ModelTorque(Speeds(i), Airflows(i)))
            kf.ActCFM(kf.NumPts) = CSng(Airflows(i))
            kf.ColrPt(kf.NumPts) = 1
        Next
        kf.RegressKs()

        ' The kept constants are cut to the digits the controller stores, so the fit is close, not exact.
        Assert.InRange(kf.ERSum, 0.0F, 1.0F)
        Assert.InRange(kf.CoefficientLimits(1).NewK, K(1) - 0.03, K(1) + 0.03)
        Assert.InRange(kf.CoefficientLimits(2).NewK, K(2) - 0.02, K(2) + 0.02)
        Assert.InRange(kf.CoefficientLimits(4).NewK, K(4) - 0.01, K(4) + 0.01)
        ' NewTorque is in counts, as ModelTorque is before its division by 65535, so TrqPt is
        ' scaled back by 65535 to compare.
        Assert.InRange(kf.NewTorque(3) / (kf.TrqPt(3) * 65535), 0.98, 1.02)
    End Sub

    <Fact>
    Public Sub KfixImprovedFitsTheConstantsOfItsPoints()
        Dim kf As New KfixImproved()
        kf.MaxCFM = 1000
        For i As Integer = 0 To Speeds.Length - 1
            kf.NumPts += 1
            kf.RpmPt(kf.NumPts) = Speeds(i)
            kf.TrqPt(kf.NumPts) = ModelTorque(Speeds(i), Airflows(i))
            kf.ActCFM(kf.NumPts) = Airflows(i)
            kf.ColrPt(kf.NumPts) = 1
        Next
        kf.RegressKs()

        ' K1, K2 and K4 lie on stored steps; K3 is rounded to the nearest stored code (steps of 16).
        Assert.Equal(K(1), kf.CoefficientLimits(1).NewK, 6)
        Assert.Equal(K(2), kf.CoefficientLimits(2).NewK, 6)
        Assert.InRange(kf.CoefficientLimits(3).NewK / K(3), 0.995, 1.005)
        Assert.Equal(K(4), kf.CoefficientLimits(4).NewK, 6)
    End Sub

    <Fact>
    Public Sub KfixWithNoCurveThroughThePointsFails()
        Dim kf As New Kfix()
        kf.MaxCFM = 1000
        kf.NumPts = 3
        For i As Integer = 1 To 3
            kf.RpmPt(i) = 800
            kf.ActCFM(i) = 500
            kf.ColrPt(i) = 1
        Next
        ' Zero torque leaves no K2 step with a curve through the points.
        Assert.Throws(Of ApplicationException)(Sub() kf.RegressKs())
        ' The fitter also leaves a message in RegressErr besides throwing.
        Assert.NotEqual("", kf.RegressErr)
    End Sub

    Private Shared Function TorqueRegressionOfTheModelPoints() As LinearRegression2
        Dim lr As New LinearRegression2()
        lr.MaxAirflow = 1000
        lr.CalculationMode = LinearRegression2.CalculationModeOptions.Torque
        lr.Constants = New CurveConstants(1.5, 0.5, 0.000001, 1.0, 0, False, False)
        For i As Integer = 0 To Speeds.Length - 1
            lr.CurvePoints.Add(New CurvePoint(Speeds(i), ModelTorque(Speeds(i), Airflows(i)), Airflows(i), 0, 1))
        Next
        Return lr
    End Function

    <Fact>
    Public Sub LinearRegression2FitsTheConstantsOfItsPoints()
        Dim lr As LinearRegression2 = TorqueRegressionOfTheModelPoints()
        Dim r As LinearRegression2.RegressionResultData = lr.Calculate()

        Assert.False(r.IsInvalid)
        Assert.Equal(K(1), lr.CalcConstants.A1, 3)
        Assert.Equal(K(2), lr.CalcConstants.A2, 3)
        Assert.Equal(K(3), lr.CalcConstants.A3, 9)
        Assert.Equal(K(4), lr.CalcConstants.A4, 3)
        Assert.True(r.PercentErrorAverage < 0.01)
        ' Index 4 is the fifth point, 700 rpm at 600 cfm; the list yields Object, hence the CType.
        Dim p As CurvePoint = CType(lr.CurvePoints(4), CurvePoint)
        Assert.Equal(p.Torque, p.CalculatedTorque, 4)
    End Sub

    <Fact>
    Public Sub LinearRegression2ClearsTheWarningOfAnEarlierFit()
        Dim lr As LinearRegression2 = TorqueRegressionOfTheModelPoints()
        ' No solution determinant can reach Single.MaxValue, so this fit must warn; the next fit,
        ' with the limit at 1, must leave the warning empty rather than keep it.
        lr.MinSolutionDeterminant = Single.MaxValue
        lr.Calculate()
        Assert.NotEqual("", lr.WarningMessage)
        lr.MinSolutionDeterminant = 1
        lr.Calculate()
        Assert.Equal("", lr.WarningMessage)
    End Sub

    <Fact>
    Public Sub LinearRegression2WithoutCalculationModeFails()
        Dim lr As New LinearRegression2()
        lr.MaxAirflow = 1000
        lr.Constants = New CurveConstants(1.5, 0.5, 0.000001, 1.0, 0, False, False)
        lr.CurvePoints.Add(New CurvePoint(800, 0.5, 500, 0, 1))
        ' A missing calculation mode makes Calculate return Nothing and set ErrorMessage instead
        ' of throwing.
        Assert.Null(lr.Calculate())
        Assert.Contains("Calculation Mode", lr.ErrorMessage)
    End Sub

    <Fact>
    Public Sub MatrixSolvesALinearSystem()
        ' 2x + y - z = 8, -3x - y + 2z = -11, -2x + y + 2z = -3 has x = 2, y = 3, z = -1.
        Dim a As New Matrix(New Double(,) {{2, 1, -1}, {-3, -1, 2}, {-2, 1, 2}})
        Dim b As New Matrix(New Double(,) {{8}, {-11}, {-3}})
        ' Expanding along the first row: 2*(-2-2) - 1*(-6+4) - 1*(-3-2) = -8 + 2 + 5 = -1.
        Assert.Equal(-1.0, a.Determinant(), 9)
        ' x is the inverse of a times b.
        Dim x As Matrix = a.Inverse(a).MultiplyArray(b)
        Assert.Equal(2.0, x(0, 0), 9)
        Assert.Equal(3.0, x(1, 0), 9)
        Assert.Equal(-1.0, x(2, 0), 9)
    End Sub

    <Fact>
    Public Sub Matrix4x4HasItsDeterminantAndInverse()
        Dim a As New Matrix(New Double(,) {{2, 1, 0, 0}, {1, 3, 1, 0}, {0, 1, 4, 1}, {0, 0, 1, 5}})
        ' For this tridiagonal matrix the leading minors are 2, 2*3-1 = 5, 4*5-2 = 18 and 5*18-5 =
        ' 85.
        Assert.Equal(85.0, a.Determinant(), 9)
        Dim p As Matrix = a.MultiplyArray(a.Inverse(a))
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                ' a times its inverse must be the identity to nine places.
                Assert.Equal(If(i = j, 1.0, 0.0), p(i, j), 9)
            Next
        Next
    End Sub

    <Fact>
    Public Sub SingularMatrixHasNoInverse()
        Dim a As New Matrix(New Double(,) {{1, 2}, {2, 4}})
        ' The second row is twice the first, so the determinant 1*4 - 2*2 is zero.
        Assert.Throws(Of MatrixSingularException)(Sub() a.Inverse())
    End Sub

End Class
