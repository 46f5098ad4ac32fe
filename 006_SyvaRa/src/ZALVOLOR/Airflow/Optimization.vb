Imports EcmMath.ZALVOLOR.Math

Namespace ZALVOLOR.Airflow
    ''' <summary>
    ''' This is the main class for the Optimization classes.  It interfaces via the high-level
    ''' OptimizationInput and OptimizationOutput classes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Optimization

#Region "Program Variables"
        ''' <summary>
        ''' Specifies the solution method that should be used to find the best-fit airflow curve.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum SolutionMethodOptions
            ''' <summary>
            ''' Kfix can provide exact curve fits when three points are used.  If more than three point 
            ''' is used, it will still fit the first three points and then use percent error to compute 
            ''' the best-fit equation to match the other points.
            ''' </summary>
            ''' <remarks></remarks>
            Kfix = 0
            ''' <summary>
            ''' LinearRegression2 is the standard method used by the ECM.
            ''' </summary>
            ''' <remarks></remarks>
            LinearRegression2 = 3
        End Enum

        Private _solutionMethod As SolutionMethodOptions = SolutionMethodOptions.LinearRegression2

        ''' <summary>
        ''' Gets or sets the solution method used to find the best-fit airflow curve.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SolutionMethod As SolutionMethodOptions
            Get
                Return _solutionMethod
            End Get
            Set(value As SolutionMethodOptions)
                _solutionMethod = value
            End Set
        End Property

        ''' <summary>
        ''' Specifies the best-fit method to be used when selecting final curve coefficient constants.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum BestFitOptions
            ''' <summary>
            ''' Constants are selected based on the percent error, averaged for all points.
            ''' </summary>
            ''' <remarks></remarks>
            PercentageOffset = 0
            ''' <summary>
            ''' Constants are selected based on the R2 Error values.
            ''' </summary>
            ''' <remarks></remarks>
            RSquaredOffset = 1
        End Enum

        Private _bestFitMethod As BestFitOptions = BestFitOptions.RSquaredOffset

        ''' <summary>
        ''' Gets or sets the best-fit method used when selecting final curve coefficient constants.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BestFitMethod As BestFitOptions
            Get
                Return _bestFitMethod
            End Get
            Set(value As BestFitOptions)
                _bestFitMethod = value
            End Set
        End Property

        ''' <summary>
        ''' Specifies how to interpret the Constants and CalcConstants in the Optimization.Input object.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum CalculationModeOptions
            ''' <summary>
            ''' The Constants object defines the input curve in Optimization.Input.  The CalcConstants 
            ''' object defines the starting constant values.
            ''' </summary>
            ''' <remarks></remarks>
            Manual = 0
            ''' <summary>
            ''' In Regression mode, calculate best-fit curve constants based on the objective
            ''' points in Optimization.Input.Points.  Use the previous constant set defined in the 
            ''' Constants object to run this calculation and begin the regression calculation.
            ''' </summary>
            ''' <remarks></remarks>
            Regression = 1
        End Enum

        ''' <summary>
        ''' Overwritten by every Calculate call. The engine runs read it to choose between Manual
        ''' and Regression.
        ''' </summary>
        Private _calculationMode As CalculationModeOptions = CalculationModeOptions.Regression

        ''' <summary>
        ''' Only the LR2 run passes this to its engine; the Kfix run does not read it.
        ''' </summary>
        Private _minSolutionDeterminant As Single = 1.0

        ''' <summary>
        ''' Gets or sets the minimum solution determinant.  Used when solving for the curve constants 
        ''' in a system of equations.  If this value is outside the tolerance, then the system of 
        ''' equations cannot rely on a solution for the constants, and is considered invalid.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MinSolutionDeterminant As Single
            Get
                MinSolutionDeterminant = _minSolutionDeterminant
            End Get
            Set(value As Single)
                _minSolutionDeterminant = value
            End Set
        End Property


        ''' <summary>
        ''' Read only by the Kfix run, which passes it to Kfix.A4Limit; it has no effect with
        ''' LinearRegression2.
        ''' </summary>
        Private _a4Limit108 As Boolean = False

        ''' <summary>
        ''' Specifies that the A4 constant should not exceed 108.0 during optimization.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A4Limit108 As Boolean
            Get
                A4Limit108 = _a4Limit108
            End Get
            Set(value As Boolean)
                _a4Limit108 = value
            End Set
        End Property

        ''' <summary>
        ''' The default factors give a High point three times the weight of a Low point (1.5 against
        ''' 0.5). The setters accept any value, and GetWeightFactor returns whatever is stored.
        ''' </summary>
        Private _weightFactorHigh As Double = 1.5
        Private _weightFactorNormal As Double = 1.0
        Private _weightFactorLow As Double = 0.5

        ''' <summary>
        ''' Gets or sets the factor to be used for a High weight point.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property WeightFactorHigh() As Double
            Get
                Return _weightFactorHigh
            End Get
            Set(ByVal value As Double)
                _weightFactorHigh = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the factor to be used for a Normal weight point.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property WeightFactorNormal() As Double
            Get
                Return _weightFactorNormal
            End Get
            Set(ByVal value As Double)
                _weightFactorNormal = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the factor to be used for a Low weight point.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property WeightFactorLow() As Double
            Get
                Return _weightFactorLow
            End Get
            Set(ByVal value As Double)
                _weightFactorLow = value
            End Set
        End Property

#End Region

#Region "Input and Output"

        Dim _input As OptimizationInput
        ''' <summary>
        ''' Contains all the input needed by the Optimization class.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Input() As OptimizationInput
            Get
                Input = _input
            End Get
            Set(value As OptimizationInput)
                _input = value

                ' A new input invalidates any earlier result: Output goes to Nothing and
                ' IsComplete to false before anything is calculated.
                ResetOutput()
            End Set
        End Property


        Dim _output As OptimizationOutput
        ''' <summary>
        ''' Contains all the output calculated by the Optimization class.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Output() As OptimizationOutput
            Get
                Return _output
            End Get
            Set(ByVal value As OptimizationOutput)
                _output = value
            End Set
        End Property

        Private _isComplete As Boolean = False
        ''' <summary>
        ''' Use to determine if the Optimization calculations were completed successfully.  
        ''' The Output object will only be valid if IsComplete is true.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsComplete As Boolean
            Get
                Return _isComplete
            End Get
        End Property


        ''' <summary>
        ''' ErrorMessage and WarningMessage are only ever assigned, not cleared, so after a later
        ''' successful run they can still hold text from an earlier one. Check IsComplete rather
        ''' than these strings.
        ''' </summary>
        Private _errorMessage As String = ""
        ''' <summary>
        ''' If an error occurs, this variable will be non-nullstring ("") and
        ''' contain the error.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ErrorMessage As String
            Get
                Return _errorMessage
            End Get
        End Property

        Private _WarningMessage As String = ""
        ''' <summary>
        ''' If a warning occurs, this variable will contain a non-nullstring ("") the warning.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property WarningMessage() As String
            Get
                Return _WarningMessage
            End Get
        End Property
#End Region

#Region "Events"
        Public Event Progress(sender As Optimization, completeUnits As Integer, totalUnits As Integer, progressUnit As String)
#End Region

#Region "Class Methods"
        ''' <summary>
        ''' Instantiates a new instance of the Optimization class.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Instantiates a new instance of the Optimization class.
        ''' </summary>
        ''' <param name="Input">Input object to define the Input property.</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef Input As OptimizationInput)
            Me.Input = Input
        End Sub

        ''' <summary>
        ''' Calculates the best-fit curve constants.
        ''' </summary>
        ''' <param name="Input">Input object to define the Input property.</param>
        ''' <param name="Mode">Calculation mode.</param>
        ''' <returns>Output.</returns>
        ''' <remarks></remarks>
        Public Function Calculate(Input As OptimizationInput, Mode As CalculationModeOptions) As OptimizationOutput
            Me.Input = Input

            Calculate(Mode)

            ' Nothing when the run failed, because assigning Input above cleared Output before the
            ' run.
            Return _output
        End Function

        ''' <summary>
        ''' Calculates the best-fit curve constants.
        ''' </summary>
        ''' <param name="Mode">Calculation mode.</param>
        ''' <returns>Returns true if the calculations are successfully completed.  You can also check 
        ''' IsComplete to determine if optimization is complete.</returns>
        ''' <remarks></remarks>
        Public Function Calculate(Optional ByVal Mode As CalculationModeOptions = CalculationModeOptions.Regression) As Boolean
            Dim Complete As Boolean = True

            _calculationMode = Mode

            Select Case SolutionMethod
                Case SolutionMethodOptions.Kfix
                    Complete = RunKfix()
                Case SolutionMethodOptions.LinearRegression2
                    Complete = RunLR2()
            End Select

            ' Calculate(Mode) without a new Input keeps the previous Output when the run fails;
            ' only IsComplete shows that it is not current.
            _isComplete = Complete

            Return Complete
        End Function

        ''' <summary>
        ''' Runs the Kfix optimization engine.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function RunKfix() As Boolean
            Dim Complete As Boolean = True

            'Convert enhanced Kfix call
            Dim Kfix As New EcmMath.ZALVOLOR.Math.Kfix
            AddHandler Kfix.Progress, AddressOf Kfix_Progress
            ' CInt rounds to the nearest integer, with halves going to the even value (1200.5
            ' becomes 1200, 1201.5 becomes 1202). It throws OverflowException outside the Int32
            ' range. This line sits outside the Try below, so that exception reaches the caller.
            ' The LR2 run passes the value as Single without rounding.
            Kfix.MaxCFM = CInt(Me.Input.MaxAirflow)
            Kfix.A4Limit = A4Limit108

            '''''''''''''''''''''''''''''''''''''''''
            'for Kfix only
            '''''''''''''''''''''''''''''''''''''''''
            Select Case Input.PointsType
                Case OptimizationInput.PointsTypeOptions.Torque
                    ' For objective airflow input the TrqPt slots below hold airflow instead of
                    ' torque, and the InData flag set here tells Kfix which it is getting. This
                    ' Select and the one in the point loop must stay in step.
                    Kfix.Fmode.InData = "T"c
                Case OptimizationInput.PointsTypeOptions.ObjectiveAirflow
                    Kfix.Fmode.InData = "C"c
            End Select

            '''''''''''''''''''''''''''''''''''''''''
            'Input points
            '''''''''''''''''''''''''''''''''''''''''
            Kfix.NumPts = 0
            ' Kfix arrays are filled from index 1: NumPts is incremented before each write, so the
            ' first enabled point goes to slot 1. Disabled points are skipped entirely, so slot
            ' numbers count enabled points only.
            For Each pt As Point In Input.Points
                If pt.Enabled Then
                    'for point
                    Kfix.NumPts += 1
                    ' CSng narrows each value to Single, which keeps about seven significant
                    ' digits.
                    Kfix.RpmPt(Kfix.NumPts) = CSng(pt.Speed)
                    Select Case Input.PointsType
                        Case OptimizationInput.PointsTypeOptions.Torque
                            Kfix.TrqPt(Kfix.NumPts) = CSng(pt.Torque)
                        Case OptimizationInput.PointsTypeOptions.ObjectiveAirflow
                            Kfix.TrqPt(Kfix.NumPts) = CSng(pt.ObjectiveAirflow)
                    End Select
                    Kfix.ActCFM(Kfix.NumPts) = CSng(pt.ActualAirflow)
                    Kfix.ColrPt(Kfix.NumPts) = 1
                    Kfix.WeightPts(Kfix.NumPts) = GetWeightFactor(pt.Weight)
                End If
            Next

            '''''''''''''''''''''''''''''''''''''''''
            'Input constants
            '''''''''''''''''''''''''''''''''''''''''
            Kfix.CoefficientLimits(1).Old = CSng(Input.Constants.A1)
            Kfix.CoefficientLimits(2).Old = CSng(Input.Constants.A2)
            Kfix.CoefficientLimits(3).Old = CSng(Input.Constants.A3)
            Kfix.CoefficientLimits(4).Old = CSng(Input.Constants.A4)

            ' True means Manual. In Manual mode Input.CalcConstants must be set, or reading it
            ' throws NullReferenceException. In Regression mode the search starts from
            ' Input.Constants, which also supplies the Old values in both modes.
            Dim isManualMode As Boolean = _calculationMode = CalculationModeOptions.Manual
            If Not isManualMode Then
                '''''''''''''''''''''''''''''''''''''''''
                'Regression Mode
                '''''''''''''''''''''''''''''''''''''''''
                Kfix.CoefficientLimits(1).NewK = CSng(Input.Constants.A1)
                Kfix.CoefficientLimits(2).NewK = CSng(Input.Constants.A2)
                Kfix.CoefficientLimits(3).NewK = CSng(Input.Constants.A3)
                Kfix.CoefficientLimits(4).NewK = CSng(Input.Constants.A4)
            Else
                '''''''''''''''''''''''''''''''''''''''''
                'CalcMode
                '''''''''''''''''''''''''''''''''''''''''
                Kfix.CoefficientLimits(1).NewK = CSng(Input.CalcConstants.A1)
                Kfix.CoefficientLimits(2).NewK = CSng(Input.CalcConstants.A2)
                Kfix.CoefficientLimits(3).NewK = CSng(Input.CalcConstants.A3)
                Kfix.CoefficientLimits(4).NewK = CSng(Input.CalcConstants.A4)
            End If

            ' Only RegressKs is guarded. On failure the message comes from Kfix.RegressErr rather
            ' than from the exception, and Output is left as it was.
            Try
                '''''''''''''''''''''''''''''''''''''''''
                'Do Kfix
                '''''''''''''''''''''''''''''''''''''''''
                Kfix.RegressKs(isManualMode)
                Complete = True
            Catch ex As Exception
                Complete = False
                Me._errorMessage = Kfix.RegressErr
            End Try

            If Complete Then

                Me.Output = New OptimizationOutput
                Me.Output.Points = CType(Me.Input.Points.Clone(), PointCollection)

                ' Kfix produces no R-squared figure, so NaN marks it as absent. Code reading
                ' R2ErrorAmount must allow for NaN.
                Me.Output.R2ErrorAmount = Double.NaN
                Me.Output.PercentErrorAmount = Kfix.ERSum

                ' Only A1 to A4 come back from Kfix; this overload leaves A0, A5 and A6 at 0.0.
                Me.Output.Constants = New AirflowConstants(Kfix.CoefficientLimits(1).NewK, Kfix.CoefficientLimits(2).NewK, Kfix.CoefficientLimits(3).NewK, Kfix.CoefficientLimits(4).NewK)

                ' i walks the 1-based Kfix arrays and advances only on enabled points, matching
                ' the fill loop above. index walks Input.Points, which Output.Points mirrors
                ' position for position because it is cloned from it. Reordering or re-filtering
                ' either loop breaks this pairing.
                Dim i As Integer = 1
                Dim index As Integer = 0
                For Each pt As Point In Me.Output.Points
                    Dim ogPoint As Point = Me.Input.Points(index)
                    If pt.Enabled Then
                        ' Each enabled input point is linked to its calculated copy. A disabled
                        ' one has its link set to Nothing, so no result from an earlier run stays
                        ' attached.
                        ogPoint.CalculatedPoint = pt
                        ' Kfix torque is rescaled by 65535 here, while the LR2 run stores
                        ' CalculatedTorque unchanged. A change to either engine's torque scale has
                        ' to be matched in its own output loop.
                        pt.Torque = Kfix.NewTorque(i) / 65535.0
                        ' The linear error goes into the first and third slots and zero into the
                        ' second. The LR2 run fills the same slots with zero first.
                        Dim pre As New PointRegressionError(CSng(Kfix.PointLinearError(i)), 0.0, CSng(Kfix.PointLinearError(i)))
                        pt.RegressionError = pre
                        i += 1
                    Else
                        ogPoint.CalculatedPoint = Nothing
                    End If
                    index += 1
                Next

            End If

            Return Complete

        End Function

        ''' <summary>
        ''' Runs the LR2 optimization engine.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function RunLR2() As Boolean
            Dim Complete As Boolean = True

            Dim lr2 As New EcmMath.ZALVOLOR.Math.LinearRegression2
            AddHandler lr2.Progress, AddressOf LR2_Progress
            lr2.MaxAirflow = CSng(Me.Input.MaxAirflow)
            lr2.MinSolutionDeterminant = Me.MinSolutionDeterminant

            '''''''''''''''''''''''''''''''''''''''''
            'for LR2 only
            '''''''''''''''''''''''''''''''''''''''''
            Select Case Input.PointsType
                Case OptimizationInput.PointsTypeOptions.Torque
                    lr2.CalculationMode = LinearRegression2.CalculationModeOptions.Torque
                Case OptimizationInput.PointsTypeOptions.ObjectiveAirflow
                    lr2.CalculationMode = LinearRegression2.CalculationModeOptions.Airflow
            End Select

            '''''''''''''''''''''''''''''''''''''''''
            'Input points
            '''''''''''''''''''''''''''''''''''''''''
            For Each pt As Point In Input.Points
                If pt.Enabled Then
                    ' Enabled points are added in input order, which the output loop below relies
                    ' on.
                    Dim cp As CurvePoint = pt.ToCurvePoint
                    cp.ErrorWeight = Me.GetWeightFactor(pt.Weight)
                    lr2.CurvePoints.Add(cp)
                End If
            Next

            '''''''''''''''''''''''''''''''''''''''''
            'Input constants
            '''''''''''''''''''''''''''''''''''''''''
            lr2.Constants = Input.Constants.ToCurveConstants

            ' In Manual mode lr2 starts from Input.CalcConstants, which must then be non-null. In
            ' Regression mode CalcConstants is left unset and lr2 works from Constants alone.
            Dim isManualMode As Boolean = _calculationMode = CalculationModeOptions.Manual
            If isManualMode Then
                lr2.CalcConstants = Input.CalcConstants.ToCurveConstants
            End If

            '''''''''''''''''''''''''''''''''''''''''
            'Do LR2
            '''''''''''''''''''''''''''''''''''''''''
            lr2.Calculate(isManualMode)

            '''''''''''''''''''''''''''''''''''''''''
            'Output
            '''''''''''''''''''''''''''''''''''''''''
            If lr2.RegressionResult Is Nothing Then
                ' A missing result and an invalid one are handled alike: no Output is built and
                ' any previous Output is kept.
                Complete = False
                Me._errorMessage = lr2.ErrorMessage
            ElseIf lr2.RegressionResult.IsInvalid Then
                Complete = False
                Me._errorMessage = lr2.ErrorMessage
            Else
                Me._WarningMessage = lr2.WarningMessage
                Complete = True

                Me.Output = New OptimizationOutput
                Me.Output.Points = CType(Me.Input.Points.Clone(), PointCollection)

                ' The R2 figures are scaled by 1000 both here and in each point's third error
                ' slot, so the average and the per-point values stay on the same scale. For
                ' example, an average of 0.0042 is reported as 4.2.
                Me.Output.R2ErrorAmount = lr2.RegressionResult.R2ErrorAverage * 1000.0
                Me.Output.PercentErrorAmount = lr2.RegressionResult.PercentErrorAverage

                ' The result is read from lr2.CalcConstants, not lr2.Constants, and only A1 to A4
                ' are kept; A0, A5 and A6 stay 0.0.
                Me.Output.Constants = New AirflowConstants(lr2.CalcConstants.A1, lr2.CalcConstants.A2, lr2.CalcConstants.A3, lr2.CalcConstants.A4)

                ' i is zero-based here because lr2.CurvePoints is filled by Add, unlike the
                ' 1-based Kfix arrays. It advances only on enabled points, in the same order they
                ' were added.
                Dim i As Integer = 0
                Dim index As Integer = 0
                For Each pt As Point In Me.Output.Points
                    Dim ogPoint As Point = Me.Input.Points(index)
                    If pt.Enabled Then
                        ogPoint.CalculatedPoint = pt
                        Dim cp As CurvePoint = CType(lr2.CurvePoints(i), CurvePoint)
                        pt.Torque = cp.CalculatedTorque
                        Dim pre As New PointRegressionError(0.0, CSng(cp.R2Error), CSng(cp.R2Error * 1000.0))
                        pt.RegressionError = pre
                        i += 1
                    Else
                        ogPoint.CalculatedPoint = Nothing
                    End If
                    index += 1
                Next

            End If

            Return Complete

        End Function

        ''' <summary>
        ''' Resets output to null and IsComplete to false.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetOutput()
            _output = Nothing
            _isComplete = False
        End Sub


        Private Sub Kfix_Progress(sender As EcmMath.ZALVOLOR.Math.Kfix, completeUnits As Integer, totalUnits As Integer, progressUnit As String)
            ' The engine is replaced by Me as sender, so subscribers only ever see the
            ' Optimization object.
            RaiseEvent Progress(Me, completeUnits, totalUnits, progressUnit)
        End Sub

        Private Sub LR2_Progress(sender As EcmMath.ZALVOLOR.Math.LinearRegression2, completeUnits As Integer, totalUnits As Integer, progressUnit As String)
            RaiseEvent Progress(Me, completeUnits, totalUnits, progressUnit)
        End Sub
#End Region

#Region "Shared Methods"

        ''' <summary>
        ''' Converts the actual airflow value in the input point to torque.
        ''' </summary>
        ''' <param name="airflowPoint"></param>
        ''' <param name="airflowConstants"></param>
        ''' <param name="maxAirflow"></param>
        ''' <returns>A point with a torque value that is consistent with the ActualAirflow value.</returns>
        ''' <remarks></remarks>
        Public Shared Function ActualAirflowToTorque(airflowPoint As Point, airflowConstants As AirflowConstants, maxAirflow As Single) As Point
            ' The ratio is a fraction, not a percent: 600 over a maxAirflow of 1200 gives 0.5.
            ' Division with / is floating-point, so a maxAirflow of zero gives Infinity or NaN
            ' rather than an exception.
            Dim actualAirflowPercent As Double = airflowPoint.ActualAirflow / maxAirflow
            airflowPoint.Torque = EcmMath.ZALVOLOR.Math.AirflowHelper.AirflowToTorque(airflowPoint.Speed, actualAirflowPercent, airflowConstants.ToCurveConstants)
            ' The point passed in is changed in place, and the returned reference is that same
            ' point.
            Return airflowPoint
        End Function

        ''' <summary>
        ''' Converts a point collection by setting the torque value of each point to be consistent with 
        ''' the ActualAirflow value of each point in the collection.
        ''' </summary>
        ''' <param name="airflowPoints"></param>
        ''' <param name="airflowConstants"></param>
        ''' <param name="maxAirflow"></param>
        ''' <returns>A PointCollection class containing the originally input points, but now with the 
        ''' torque values set to match the actual airflow values in each point.</returns>
        ''' <remarks></remarks>
        Public Shared Function ActualAirflowToTorque(airflowPoints As PointCollection, airflowConstants As AirflowConstants, maxAirflow As Single) As PointCollection
            ' Each point is changed in place and the same collection is returned, so the caller's
            ' points are overwritten, not copied.
            For Each pt As Point In airflowPoints
                ActualAirflowToTorque(pt, airflowConstants, maxAirflow)
            Next
            Return airflowPoints
        End Function

        ''' <summary>
        ''' Converts the objective airflow value in the input point to torque.
        ''' </summary>
        ''' <param name="airflowPoint"></param>
        ''' <param name="airflowConstants"></param>
        ''' <param name="maxAirflow"></param>
        ''' <returns>A point with a torque value that is consistent with the ObjectiveAirflow value.</returns>
        ''' <remarks></remarks>
        Public Shared Function ObjectiveAirflowToTorque(airflowPoint As Point, airflowConstants As AirflowConstants, maxAirflow As Single) As Point
            ' Same as the actual-airflow version but using ObjectiveAirflow, whatever the local is
            ' called. For example, 900 over 1200 gives 0.75.
            Dim actualAirflowPercent As Double = airflowPoint.ObjectiveAirflow / maxAirflow
            airflowPoint.Torque = EcmMath.ZALVOLOR.Math.AirflowHelper.AirflowToTorque(airflowPoint.Speed, actualAirflowPercent, airflowConstants.ToCurveConstants)
            Return airflowPoint
        End Function

        ''' <summary>
        ''' Converts a point collection by setting the torque value of each point to be consistent with 
        ''' the ObjectiveAirflow value of each point in the collection.
        ''' </summary>
        ''' <param name="airflowPoints"></param>
        ''' <param name="airflowConstants"></param>
        ''' <param name="maxAirflow"></param>
        ''' <returns>A PointCollection class containing the originally input points, but now with the 
        ''' torque values set to match the objective airflow values in each point.</returns>
        ''' <remarks></remarks>
        Public Shared Function ObjectiveAirflowToTorque(airflowPoints As PointCollection, airflowConstants As AirflowConstants, maxAirflow As Single) As PointCollection
            For Each pt As Point In airflowPoints
                ObjectiveAirflowToTorque(pt, airflowConstants, maxAirflow)
            Next
            Return airflowPoints
        End Function
#End Region

#Region "Public Methods"
        Public Function GetWeightFactor(weight As Point.WeightOptions) As Double
            ' Any weight other than Low or High, including values outside the enum, gets the
            ' Normal factor.
            Dim weightFactor As Double = _weightFactorNormal

            Select Case weight
                Case Point.WeightOptions.Low
                    weightFactor = _weightFactorLow
                Case Point.WeightOptions.High
                    weightFactor = _weightFactorHigh
            End Select

            Return weightFactor
        End Function

#End Region
    End Class
End Namespace
