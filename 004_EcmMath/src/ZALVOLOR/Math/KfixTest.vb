' Runs one KfixImproved regression on a fixed data set. RunTest builds a fresh KfixImproved, whose
' constructor resets the point arrays and coefficient limits. Load4248_2 then seeds the four
' coefficients and appends 35 points, after which the airflow limit is copied across and RegressKs
' runs. AddPoint and SetConstants write straight into that object's public arrays, so they need
' RunTest to have assigned KFix first and throw otherwise.
Option Explicit On


Namespace ZALVOLOR.Math
    Public Class KfixTest

        ''' <summary>
        ''' Replaced on every RunTest call, so points never pile up across runs; its fields can
        ''' still be read after RunTest returns.
        ''' </summary>
        Public KFix As KfixImproved

        Private _calcMode As LinearRegression1.CalcModeOptions = LinearRegression1.CalcModeOptions.Torque
        Private _maxAirflow As Integer = 0

        ''' <summary>
        ''' Sets the mode and airflow limit, seeds the coefficients, then adds seven groups of five
        ''' points that share the second constructor value, stepping from 1.0 down to 0.25.
        ''' </summary>
        Private Sub Load4248_2()
            _calcMode = LinearRegression1.CalcModeOptions.Torque
            _maxAirflow = 1750
            SetConstants(New CurveConstants(1.513, 0.611, 0.000000353, 0.87, 0.0, False, False))
            AddPoint(New CurvePoint(928.0, 1.0, 2185.0, 0.0, 1.0))
            AddPoint(New CurvePoint(977.0, 1.0, 2125.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1054.0, 1.0, 2027.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1114.0, 1.0, 1919.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1159.0, 1.0, 1861.0, 0.0, 1.0))

            AddPoint(New CurvePoint(870.0, 0.85, 2002.0, 0.0, 1.0))
            AddPoint(New CurvePoint(923.0, 0.85, 1956.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1010.0, 0.85, 1815.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1070.0, 0.85, 1764.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1119.0, 0.85, 1679.0, 0.0, 1.0))

            AddPoint(New CurvePoint(830.0, 0.75, 1865.0, 0.0, 1.0))
            AddPoint(New CurvePoint(875.0, 0.75, 1815.0, 0.0, 1.0))
            AddPoint(New CurvePoint(961.0, 0.75, 1705.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1030.0, 0.75, 1606.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1070.0, 0.75, 1533.0, 0.0, 1.0))

            AddPoint(New CurvePoint(745.0, 0.6, 1641.0, 0.0, 1.0))
            AddPoint(New CurvePoint(792.0, 0.6, 1580.0, 0.0, 1.0))
            AddPoint(New CurvePoint(884.0, 0.6, 1432.0, 0.0, 1.0))
            AddPoint(New CurvePoint(962.0, 0.6, 1348.0, 0.0, 1.0))
            AddPoint(New CurvePoint(1018.0, 0.6, 1271.0, 0.0, 1.0))

            AddPoint(New CurvePoint(670.0, 0.5, 1498.0, 0.0, 1.0))
            AddPoint(New CurvePoint(730.0, 0.5, 1418.0, 0.0, 1.0))
            AddPoint(New CurvePoint(830.0, 0.5, 1274.0, 0.0, 1.0))
            AddPoint(New CurvePoint(908.0, 0.5, 1156.0, 0.0, 1.0))
            AddPoint(New CurvePoint(980.0, 0.5, 1061.0, 0.0, 1.0))

            AddPoint(New CurvePoint(578.0, 0.35, 1233.0, 0.0, 1.0))
            AddPoint(New CurvePoint(660.0, 0.35, 1112.0, 0.0, 1.0))
            AddPoint(New CurvePoint(757.0, 0.35, 959.0, 0.0, 1.0))
            AddPoint(New CurvePoint(855.0, 0.35, 808.0, 0.0, 1.0))
            AddPoint(New CurvePoint(922.0, 0.35, 720.0, 0.0, 1.0))

            AddPoint(New CurvePoint(513.0, 0.25, 1000.0, 0.0, 1.0))
            AddPoint(New CurvePoint(597.0, 0.25, 883.0, 0.0, 1.0))
            AddPoint(New CurvePoint(715.0, 0.25, 687.0, 0.0, 1.0))
            AddPoint(New CurvePoint(832.0, 0.25, 518.0, 0.0, 1.0))
            AddPoint(New CurvePoint(894.0, 0.25, 430.0, 0.0, 1.0))
        End Sub

        ''' <summary>
        ''' NumPts goes up before the writes, so points land at indices 1 through NumPts and index 0
        ''' stays unused, which matches the 1-based loops over NumPts in the Kfix error pass. The
        ''' arrays end at MaxPts = 120, so a 121st point would raise an index error. ColrPt is set
        ''' to 1 because that error pass counts only points whose color is nonzero.
        ''' </summary>
        Private Sub AddPoint(ByVal p As CurvePoint)
            If KFix Is Nothing Then Throw New SystemException("No KFix Object Present")
            KFix.NumPts += 1
            KFix.RpmPt(KFix.NumPts) = p.Speed
            KFix.TrqPt(KFix.NumPts) = p.Torque
            KFix.ActCFM(KFix.NumPts) = p.Airflow
            KFix.ColrPt(KFix.NumPts) = 1
        End Sub

        ''' <summary>
        ''' Each constant goes into both Old and NewK, so the old and new curves start out
        ''' identical; index 0 of CoefficientLimits is left alone.
        ''' </summary>
        Private Sub SetConstants(ByVal A As CurveConstants)
            If KFix Is Nothing Then Throw New SystemException("No KFix Object Present")

            KFix.CoefficientLimits(1).Old = A.A1
            KFix.CoefficientLimits(2).Old = A.A2
            KFix.CoefficientLimits(3).Old = A.A3
            KFix.CoefficientLimits(4).Old = A.A4

            KFix.CoefficientLimits(1).NewK = A.A1
            KFix.CoefficientLimits(2).NewK = A.A2
            KFix.CoefficientLimits(3).NewK = A.A3
            KFix.CoefficientLimits(4).NewK = A.A4
        End Sub

        ''' <summary>
        ''' Order matters: Load4248_2 sets _maxAirflow before it is copied to MaxCFM, and the points
        ''' must be in place before RegressKs reads them.
        ''' </summary>
        Public Sub RunTest()

            KFix = New KfixImproved()
            Load4248_2()
            KFix.MaxCFM = _maxAirflow
            KFix.RegressKs()

        End Sub
    End Class
End Namespace
