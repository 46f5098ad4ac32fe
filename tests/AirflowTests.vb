Imports System.IO
Imports SyvaRa.ZALVOLOR.Airflow
Imports Xunit

''' <summary>
''' Every test here builds its points from the EcmMathTests tables, except the K-fix import, which
''' writes its own file, so changing those tables moves the expectations of the other two tests.
''' </summary>
Public Class AirflowTests

    ' The ten test points of EcmMathTests' blower (A1..A4 = its K1..K4): speed (RPM), torque
    ' (fraction of full scale), actual airflow out of a maximum of 1000.
    Private Shared Function TestPoints() As PointCollection
        Dim pts As New PointCollection()
        For i As Integer = 0 To EcmMathTests.Speeds.Length - 1
            Dim p As New Point()
            ' Each point's torque is taken from EcmMathTests.ModelTorque at that point's own speed
            ' and airflow, with Color.Empty as its colour.
            p.NewTorque(EcmMathTests.ModelTorque(EcmMathTests.Speeds(i), EcmMathTests.Airflows(i)), EcmMathTests.Speeds(i), EcmMathTests.Airflows(i), System.Drawing.Color.Empty)
            pts.Add(p)
        Next
        Return pts
    End Function

    <Fact>
    Public Sub OptimizationFitsConstantsToThePoints()
        Dim pts As PointCollection = TestPoints()
        ' Starting guesses for A1..A4; the fit has to move A2 from 0.5 to within 0.02 of
        ' EcmMathTests.K(2).
        Dim start As New AirflowConstants(1.5, 0.5, 0.000001, 1.0)
        ' Both solution methods get the same points and the same start, and each must meet the
        ' same tolerances.
        For Each method As Optimization.SolutionMethodOptions In {Optimization.SolutionMethodOptions.LinearRegression2, Optimization.SolutionMethodOptions.Kfix}
            Dim opt As New Optimization()
            opt.SolutionMethod = method
            Dim out As OptimizationOutput = opt.Calculate(New OptimizationInput(pts, start, 1000, OptimizationInput.PointsTypeOptions.Torque), Optimization.CalculationModeOptions.Regression)

            ' The method name leads the message, so a failure shows which solver stopped and its
            ' ErrorMessage.
            Assert.True(opt.IsComplete, method.ToString() & ": " & opt.ErrorMessage)
            Assert.InRange(out.PercentErrorAmount, 0.0, 1.0)
            Assert.InRange(out.Constants.A2, EcmMathTests.K(2) - 0.02, EcmMathTests.K(2) + 0.02)
            ' Point 4 is checked one by one: its calculated torque must lie within 2% of the input
            ' torque.
            Assert.InRange(out.Points(4).Torque / pts(4).Torque, 0.98, 1.02)
            ' The input point must hold the very object that the output list holds, compared by
            ' reference.
            Assert.Same(out.Points(4), pts(4).CalculatedPoint)
        Next
    End Sub

    <Fact>
    Public Sub SessionFileSavesAndLoads()
        ' A GUID without dashes makes the directory new for each run; the Finally deletes it with
        ' all its contents.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "afsession_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim s As New Session()
            s.Info.Name = "Blower 1"
            s.Info.Horsepower = SessionInfo.HorsepowerOptions.OneHalf
            Dim st As New SessionStep(SessionStep.OperatingModeOptions.Torque, 1000)
            st.OriginalPoints = TestPoints()
            st.OriginalConstants = New AirflowConstants(1.5, 0.5, 0.000001, 1.0)
            s.SessionSteps.Add(st)
            Dim fm As New SessionFileManager()
            fm.Save(s, dir)

            Dim infos As ArrayList = fm.GetSessionInfos(dir)
            ' The directory holds only the one saved session, so exactly one SessionInfo is
            ' expected.
            Assert.Single(infos)
            Dim loaded As Session = fm.Load(CType(infos(0), SessionInfo), dir)
            Assert.Equal(SessionInfo.HorsepowerOptions.OneHalf, loaded.Info.Horsepower)
            Assert.Equal(10, loaded.SessionSteps(0).OriginalPoints.Count)
            Assert.Equal(st.OriginalPoints(3).Torque, loaded.SessionSteps(0).OriginalPoints(3).Torque)
            ' Exact equality on a value as small as 0.000001 shows that A3 survives the save and
            ' load unchanged.
            Assert.Equal(0.000001, loaded.SessionSteps(0).OriginalConstants.A3)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub KFixFileImportsItsConstantsAndPoints()
        Dim file As String = Path.GetTempFileName()
        Try
            ' The file holds a name, 1000, all four constants on one line, a header row, then two
            ' points; the second point has no colour field.
            IO.File.WriteAllLines(file, {"Blower 1", "1000", "A1 = 1.5 A2 = 0.5 A3 = 0.25 A4 = 1.0", "RPM, Torque, CFM, Color", "800, 0.5, 600, 12", "900, 0.6, 705"})

            Dim st As SessionStep = New SessionFileManager().Import_KFixFile(file).SessionSteps(0)

            Assert.Equal(1.5, st.OriginalConstants.A1)
            Assert.Equal(2, st.OriginalPoints.Count)
            Assert.Equal(705.0, st.OriginalPoints(1).ActualAirflow)
            ' The point with no colour comes back black; the colours are compared by ARGB because
            ' Color equality also compares the colour's name.
            Assert.Equal(System.Drawing.Color.Black.ToArgb(), st.OriginalPoints(1).Color.ToArgb())
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
