' Fits blower curve constants to measured curve points, or scores given calculated constants
' against them. Calculate validates inputs, then GetRegressionData turns each point into
' log-scaled speed, airflow and torque values, deriving torque from ObjectiveAirflow and the input
' Constants in Airflow mode. Fitting builds a 3x3 normal matrix from those logs, tries 256 values
' of A2 from 0 to 1 and keeps the candidate with the lowest R2Error; scoring passes CalcConstants
' to GetR2Fit. On success both paths write calculated torque and per-point error back into the
' CurvePoint objects and store the outcome in RegressionResult, and each may raise MaxAirflow.
Namespace ZALVOLOR.Math
Partial Public Class LinearRegression2
    ''' <summary>
    ''' Raised once per A2 step with completeUnits 0 through 255 and totalUnits 255, so the first
    ''' report is 0 of 255 and the last is 255 of 255.
    ''' </summary>
    Public Event Progress(sender As LinearRegression2, ByVal completeUnits As Integer, ByVal totalUnits As Integer, ByVal progressUnit As String)

#Region "Declarations and Properties"
    ''' <summary>
    ''' RunRegression tries A2 = k / 255 for k = 0 to 255, giving 256 evenly spaced values from 0 to
    ''' 1 in steps of about 0.00392, and RegressionResults has one slot per step.
    ''' </summary>
    Private Const A2_STEP_RESOLUTION As Integer = 255
    Private Const LOGRESULTS As Boolean = False
    Private sbSummary As System.Text.StringBuilder
    Private sbDetail As System.Text.StringBuilder
    Public summaryFileName As String = "C:\LR2_summary.csv"
    Public detailFileName As String = "C:\LR2_detail.csv"

    ''' <summary>
    ''' Input constants; in Airflow mode they turn each point's ObjectiveAirflow into its reference
    ''' torque, and validation fails while they are Nothing.
    ''' </summary>
    Private _Constants As CurveConstants
    Public Property Constants() As CurveConstants
        Get
            Return Me._Constants
        End Get
        Set(ByVal value As CurveConstants)
            Me._Constants = value
        End Set
    End Property

    ''' <summary>
    ''' Constants scored by Calculate(True), which returns Nothing while this is Nothing; a
    ''' successful fit replaces it with a new object built from the fitted values and the average R2
    ''' error.
    ''' </summary>
    Private _CalcConstants As CurveConstants
    Public Property CalcConstants() As CurveConstants
        Get
            Return Me._CalcConstants
        End Get
        Set(ByVal value As CurveConstants)
            Me._CalcConstants = value
        End Set
    End Property

    ''' <summary>
    ''' Per-point working values, built by GetRegressionData in CurvePoints order so index i in both
    ''' refers to the same point; GetR2Fit later fills Tcalc, percentError and r2Error.
    ''' </summary>
    Private Structure RegressionData
        Public TorqueValue As Double 'torque
        Public MicroTorque As Double 'torque in Newton-micrometers
        Public Tcalc As Double
        Public NormalizedAirflow As Double 'normalized airflow
        Public MicroAirflow As Double 'airflow in liters-per-microsecond
        Public LogMicroAirflow As Double
        Public Speed As Double 'wheel speed in RPM
        Public MicroSpeed As Double 'wheel speed in Radians/Sec
        Public LogMicroSpeed As Double
        Public r2Weight As Double
        Public r2Error As Double
        Public percentError As Double
    End Structure

    ''' <summary>
    ''' Every item must be a CurvePoint, because each pass casts items with CType and any other type
    ''' raises InvalidCastException. Calculations also write into these points: Torque in Airflow
    ''' mode, CalculatedTorque and R2Error on success.
    ''' </summary>
    Private _CurvePoints As System.Collections.ArrayList = New System.Collections.ArrayList
    Public ReadOnly Property CurvePoints() As System.Collections.ArrayList
        Get
            Return Me._CurvePoints
        End Get
    End Property

    ''' <summary>
    ''' Outcome of one fit or scoring pass: the constants used, the summed weighted log error and
    ''' weighted absolute percent error, and both sums divided by the point count. IsInvalid marks a
    ''' fit that found no usable candidate; its Constants are then Nothing.
    ''' </summary>
    Public Class RegressionResultData
        Public Constants As CurveConstants
        Public R2Error As Double
        Public R2ErrorAverage As Double
        Public PercentError As Double
        Public PercentErrorAverage As Double
        Public IsInvalid As Boolean = False
        Sub New(ByVal constants As CurveConstants, Optional ByVal isInvalid As Boolean = False)
            Me.Constants = constants
            Me.IsInvalid = isInvalid
        End Sub
    End Class

    ''' <summary>
    ''' Divisor for every normalized airflow. Validation requires it above zero, and each pass
    ''' raises it to the largest point Airflow, so it never shrinks on its own; for example, set to
    ''' 400 with a point at 500, it becomes 500 and a point at 100 normalizes to 0.2.
    ''' </summary>
    Private _MaxAirflow As Single = 0
    Public Property MaxAirflow() As Single
        Get
            Return Me._MaxAirflow
        End Get
        Set(ByVal value As Single)
            Me._MaxAirflow = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the torque source: Airflow derives it from each point's ObjectiveAirflow and the
    ''' input Constants, Torque uses the point's own Torque; NotSpecified fails validation.
    ''' </summary>
    Public Enum CalculationModeOptions
        NotSpecified = 0
        Airflow = 1
        Torque = 2
    End Enum

    Private _CalculationMode As CalculationModeOptions = CalculationModeOptions.NotSpecified
    Public Property CalculationMode() As CalculationModeOptions
        Get
            Return Me._CalculationMode
        End Get
        Set(ByVal value As CalculationModeOptions)
            Me._CalculationMode = value
        End Set
    End Property

    ''' <summary>
    ''' Only decides whether WarningMessage is set when the normal matrix determinant falls below
    ''' it; the fit still runs. Defaults to 1.
    ''' </summary>
    Private _MinSolutionDeterminant As Single = 1
    Public Property MinSolutionDeterminant() As Single
        Get
            Return Me._MinSolutionDeterminant
        End Get
        Set(ByVal value As Single)
            Me._MinSolutionDeterminant = value
        End Set
    End Property


    Private _a4Limit108 As Boolean = False
    Public Property A4Limit108() As Boolean
        Get
            Return Me._a4Limit108
        End Get
        Set(ByVal value As Boolean)
            Me._a4Limit108 = value
        End Set
    End Property

    ''' <summary>
    ''' Last result stored by either path, including the invalid result of a fit that found nothing;
    ''' a validation failure returns Nothing and leaves this unchanged.
    ''' </summary>
    Private _regressionResult As RegressionResultData
    Public ReadOnly Property RegressionResult() As RegressionResultData
        Get
            Return Me._regressionResult
        End Get
    End Property

    ''' <summary>
    ''' One entry per A2 step, 256 in all, replaced by each fit; an entry is Nothing wherever
    ''' Regress returned Nothing for that step.
    ''' </summary>
    Private _regressionResults As RegressionResultData()
    Public ReadOnly Property RegressionResults() As RegressionResultData()
        Get
            Return Me._regressionResults
        End Get
    End Property

    ''' <summary>
    ''' Cleared at the start of each validation, which appends one vbCrLf-terminated line per failed
    ''' check so several problems are reported together; a fit that finds no candidate replaces it
    ''' with a single message.
    ''' </summary>
    Private _ErrorMessage As String = ""
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return Me._ErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Reset only by RunRegression, so the last fit's warning stays visible through later
    ''' torque-only runs.
    ''' </summary>
    Private _WarningMessage As String = ""
    Public ReadOnly Property WarningMessage() As String
        Get
            Return Me._WarningMessage
        End Get
    End Property
#End Region

#Region "Calculate"
    ''' <summary>
    ''' With CalcTorqueOnly the existing CalcConstants are scored and Nothing is returned if they
    ''' are unset; otherwise new constants are fitted. Both paths return Nothing when validation
    ''' fails, leaving the reasons in ErrorMessage.
    ''' </summary>
    Public Function Calculate(Optional ByVal CalcTorqueOnly As Boolean = False) As RegressionResultData
        If CalcTorqueOnly = True Then
            If Me._CalcConstants Is Nothing Then Return Nothing
            Return CalculateTorqueValues()
        Else
            Return CalculateConstants()
        End If
    End Function
#End Region

#Region "CalculateDirect"
    ''' <summary>
    ''' Builds the point data, sets a reference torque and a torque from CalcConstants for each
    ''' point, then scores CalcConstants with GetR2Fit and copies each point's error back by index.
    ''' </summary>
    Private Function CalculateTorqueValues() As RegressionResultData
        'Validate Data
        If Me.ValidateDataInput() = False Then Return Nothing

        'get max Airflow, if necessary
        For iPoint = 0 To Me.CurvePoints().Count - 1
            Dim p As CurvePoint = CType(Me.CurvePoints()(iPoint), CurvePoint)
            If p.Airflow > Me.MaxAirflow Then Me.MaxAirflow = CType(p.Airflow, Single)
        Next

        'Get Regression Data
        Dim d() As RegressionData = Me.GetRegressionData(Me.Constants)

        'populate Torque results in the curve points matching the RegressionData
        For iPoint = 0 To Me.CurvePoints().Count - 1

            Dim pt As CurvePoint = CType(Me.CurvePoints()(iPoint), CurvePoint)

            Select Case Me.CalculationMode
                ' The reference torque comes from ObjectiveAirflow under the input Constants and
                ' is written into pt.Torque, while the compared torque uses the measured Airflow
                ' under CalcConstants, the same normalized airflow GetR2Fit uses.
                Case CalculationModeOptions.Airflow
                    'get normalized airflow
                    Dim Q As Double = pt.ObjectiveAirflow / Me.MaxAirflow
                    'get torque values
                    d(iPoint).TorqueValue = AirflowHelper.AirflowToTorque(d(iPoint).Speed, Q, Me.Constants)
                    pt.Torque = d(iPoint).TorqueValue
                    'calculate a torque with target constants
                    Dim Qx As Double = pt.Airflow / Me.MaxAirflow
                    d(iPoint).Tcalc = AirflowHelper.AirflowToTorque(d(iPoint).Speed, Qx, Me.CalcConstants)
                    pt.CalculatedTorque = d(iPoint).Tcalc

                ' The point's own Torque stays the reference; only the CalcConstants torque at the
                ' measured Airflow is computed.
                Case CalculationModeOptions.Torque
                    'here we just use the test torque
                    'we will calculate a torque at each point with the original constants and the calculated constants
                    d(iPoint).TorqueValue = pt.Torque
                    Dim Q As Double = pt.Airflow / Me.MaxAirflow
                    d(iPoint).Tcalc = AirflowHelper.AirflowToTorque(d(iPoint).Speed, Q, Me.CalcConstants)
                    pt.CalculatedTorque = d(iPoint).Tcalc
            End Select

            'get the torque in Newton-Micrometers
            d(iPoint).MicroTorque = AirflowHelper.TorqueToMicro(d(iPoint).TorqueValue)
        Next

        'We have the regression data.
        Dim r As RegressionResultData = Me.GetR2Fit(d, Me.CalcConstants)

        'add the R2Errors to the Curve Point Array
        For iPoint = 0 To Me.CurvePoints().Count - 1
            Dim pt As CurvePoint = CType(Me.CurvePoints()(iPoint), CurvePoint)
            ' GetR2Fit wrote r2Error into the elements of d in place, so it is read here by the
            ' same index as the point.
            pt.R2Error = d(iPoint).r2Error
        Next

        'save the result and return it
        Me._regressionResult = r
        Return r
    End Function


    ''' <summary>
    ''' Runs the fit and, when it finds a candidate, installs the fitted values as CalcConstants so
    ''' a later Calculate(True) scores them; an invalid fit leaves CalcConstants unchanged.
    ''' </summary>
    Private Function CalculateConstants() As RegressionResultData
        Dim regressionResult As RegressionResultData = Nothing

        'Validate Data
        If Me.ValidateDataInput() = False Then Return Nothing

        'Get Regression Data
        Dim d() As RegressionData = Me.GetRegressionData(Me.Constants)

        'Do the Regression
        regressionResult = Me.RunRegression()
        Me._regressionResult = regressionResult
        ' An invalid result carries Nothing as its Constants, so it must return before the fitted
        ' values are read below.
        If regressionResult.IsInvalid Then Return regressionResult

        Me.CalcConstants = New CurveConstants(regressionResult.Constants.A1 _
                                              , regressionResult.Constants.A2 _
                                              , regressionResult.Constants.A3 _
                                              , regressionResult.Constants.A4 _
                                              , regressionResult.R2ErrorAverage _
                                              , False _
                                              , False _
                                              )

        Return regressionResult
    End Function

    ''' <summary>
    ''' All four checks run without stopping at the first failure. The MaxAirflow check comes before
    ''' any pass raises it, so the caller must set a positive value even when the points contain
    ''' larger airflows.
    ''' </summary>
    Private Function ValidateDataInput() As Boolean
        Dim result As Boolean = True

        Me._ErrorMessage = ""

        'Verify Calculation Mode Specified
        If Me.CalculationMode = CalculationModeOptions.NotSpecified Then
            Me._ErrorMessage &= "The Calculation Mode must be specified." & vbCrLf
            result = False
        End If

        If Me.MaxAirflow <= 0 Then
            Me._ErrorMessage &= "The Maximum Airflow is not specified or is invalid." & vbCrLf
            result = False
        End If

        'verify that we have input data
        If Me.CurvePoints() Is Nothing OrElse Me.CurvePoints().Count = 0 Then
            Me._ErrorMessage &= "No Input Data Points have been specified." & vbCrLf
            result = False
        End If

        'verify original constants
        If Me.Constants Is Nothing Then
            Me._ErrorMessage &= "The input blower constants are incorrectly initialized." & vbCrLf
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds the normal matrix and its inverse once, then calls Regress for each A2 step with the
    ''' same data and matrices, so only A2 differs between candidates.
    ''' </summary>
    Private Function RunRegression() As RegressionResultData
        'clone the input constants for a working set
        Dim workingConstant As CurveConstants = Me.Constants.Copy(True, True)
        Dim d() As RegressionData = Me.GetRegressionData(workingConstant)

        ' The equation to be solved is:
        '  ln(Tm) = A1*K4 + A2*ln(Nm) + A3*ln(Qm) - K4*ln(Nm) + ln(Nm) + K4
        '   where:  Y = ln(Tm)
        '           K2 = A2 - 1
        '           K4 = A4 - 1
        '           Y = A1*K4 + A2*ln(Nm) + A3*ln(Qm) - K4*ln(Nm) + ln(Nm) + K4
        '           Y = A1*K4 + A3*ln(Qm) + ln(Nm)*(K4 + A2 + 1) + K4

        'therefore: Y = A1*K4 + A3*X1 + X2*K2 + K4
        'If we let:    X3 = K4
        '              X4 = K2
        'then: Y = A1*X3 + A3*X1 + X4*X2 + X3
        'iterate through each A2 step value;
        ' this will solve the restricted linear equation that is left when A2 is specified

        Dim A(,) As Double = New Double(2, 2) {}
        ' Y holds the regressor vector [1, ln speed, ln airflow] for one point at a time; its
        ' first entry stays 1, which makes A(0,0) the point count.
        Dim Y As Double(,) = New Double(2, 0) {}
        Dim mA As Matrix, mInv As Matrix
        Dim i As Integer, j As Integer, k As Integer
        'Calculate the square matrix and the vector
        Y(0, 0) = 1
        ' A starts at zero and only the upper triangle, j >= i, is summed here. Example: two
        ' points with ln speed 1 and 2 and ln airflow 0 and 1 give A(0,0)=2, A(0,1)=3, A(0,2)=1,
        ' A(1,1)=5, A(1,2)=2, A(2,2)=1.
        For k = 0 To d.Length - 1
            Y(1, 0) = d(k).LogMicroSpeed
            Y(2, 0) = d(k).LogMicroAirflow
            i = 0
            Do
                j = i
                Do While (j <= 2)
                    A(i, j) += Y(i, 0) * Y(j, 0)
                    j += 1
                Loop
                i += 1
            Loop While (i <= 2)
        Next
        ' Mirrors the upper triangle into the lower so A is symmetric; SolveA3A4 reads A(1,0),
        ' which is filled only here.
        i = 1
        Do
            j = 0
            Do While (j <= (i - 1))
                A(i, j) = A(j, i)
                j += 1
            Loop
            i += 1
        Loop While (i <= 2)
        mA = New Matrix(A)
        Me._WarningMessage = ""


        ' Only a warning: the fit continues, and only an exactly zero determinant makes the
        ' inversion below throw MatrixSingularException, which is not caught in this method.
        If mA.Determinant() < Me._MinSolutionDeterminant Then
            Me._WarningMessage = "The data points provided are not distributed enough to calculate constants."

        End If
        ' Inverse clones the array, so mA keeps the normal matrix unchanged for Regress.
        mInv = mA.Inverse(mA)
        Dim bestIndex As Integer
        Dim best As RegressionResultData = Nothing
        Dim candidate As RegressionResultData = Nothing
        Me._regressionResults = New RegressionResultData(A2_STEP_RESOLUTION) {}
        For k = 0 To A2_STEP_RESOLUTION
            ' The / operator divides as floating point in Visual Basic, so k = 51 gives 0.2 rather
            ' than 0.
            Dim a2 As Single = CType(k / A2_STEP_RESOLUTION, Single)
            Try
                candidate = Me.Regress(a2, d, mInv, mA)
                Me._regressionResults(k) = candidate
                If candidate IsNot Nothing Then
                    ' Strict less-than keeps the earliest step on ties, and candidates with
                    ' Nothing constants are skipped so best.Constants can be read after the loop.
                    If best Is Nothing OrElse candidate.R2Error < best.R2Error Then
                        If Not candidate.Constants Is Nothing Then
                            best = candidate
                            bestIndex = k
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failing step ends the whole fit, and callers receive a plain Exception
                ' carrying only the inner message, without the step number.
                Throw New Exception("Unhandled program exception in RunRegression: " & vbCrLf & ex.Message)
            End Try
            RaiseEvent Progress(Me, k, A2_STEP_RESOLUTION, "Steps")
        Next


        'finally, we have found the best solution, but we haven't saved the supporting information
        'so now that we have found the best solution, get the supporting information.
        'and update the constants
        If best Is Nothing Then 'We cannot iterate through a single value - return empty result
            ' Reached when no step produced a candidate with constants; the invalid result lets
            ' CalculateConstants return before reading constants.
            Me._ErrorMessage = "No set of constants can be calculated for the supplied data points."
            Me._regressionResult = New RegressionResultData(Nothing, True)
        Else
            Try
                ' Re-runs the winning A2 so the stored result, and any per-point values left in d,
                ' come from that step rather than from the last step tried.
                Me._regressionResult = Me.Regress(CType(best.Constants.A2, Single), d, mInv, mA)

                ' d was built from CurvePoints in order, so the same index addresses the same
                ' point in both.
                For iPoint = 0 To Me.CurvePoints().Count - 1
                    Dim pt As CurvePoint = CType(Me.CurvePoints()(iPoint), CurvePoint)
                    pt.CalculatedTorque = d(iPoint).Tcalc
                    pt.R2Error = d(iPoint).r2Error
                Next
            Catch ex As Exception
                Throw New Exception("Unhandled program exception in RunRegression: " & vbCrLf & ex.Message)
            End Try

        End If
        Return Me._regressionResult

    End Function

    ''' <summary>
    ''' In the normal matrix index 0 is the constant column, 1 is ln speed and 2 is ln airflow. Row
    ''' 0 here is the ln-airflow equation and row 1 the constant equation, with the ln-speed term
    ''' moved to the right side using the fixed A4 - 1. The first solution entry becomes A1 and the
    ''' second is exponentiated into A3; A2 and A4 come from origC, and mY is read as a 3x1 vector
    ''' indexed like the matrix columns.
    ''' </summary>
    Private Function SolveA1A3(ByVal origC As CurveConstants, ByVal mA As Matrix, ByVal mY As Matrix) As CurveConstants
        Dim twoBytwo(1, 1) As Double
        twoBytwo(0, 0) = mA.Array(2, 2)    'A22
        twoBytwo(1, 0) = mA.Array(0, 2)    'A02
        twoBytwo(0, 1) = mA.Array(0, 2)    'A02
        twoBytwo(1, 1) = mA.Array(0, 0)    'A00


        Dim twoByOne(1, 0) As Double
        'Y(2) - K4*ln{Nm)
        twoByOne(0, 0) = mY.Array(2, 0) - (origC.A4 - 1) * mA.Array(1, 2)    'Y2 - K4*A12
        twoByOne(1, 0) = mY.Array(0, 0) - (origC.A4 - 1) * mA.Array(1, 0)    'Y0 - K4*A10

        Dim twoX2 As Matrix = Solve2X2(twoBytwo, twoByOne)

        Dim A1 As Double = twoX2.Array(0, 0)
        Dim A3 As Double = System.Math.Exp(twoX2.Array(1, 0))

        Return New CurveConstants(A1, origC.A2, A3, origC.A4, 0, True, True)

    End Function

    ''' <summary>
    ''' Uses the constant and ln-speed normal equations with A1 times the ln-airflow column moved to
    ''' the right side. The first solution entry is exponentiated into A3 and the second plus 1
    ''' becomes A4, so the system solves for A4 - 1; A1 and A2 come from origC.
    ''' </summary>
    Private Function SolveA3A4(ByVal origC As CurveConstants, ByVal mA As Matrix, ByVal mY As Matrix) As CurveConstants
        Dim twoBytwo(1, 1) As Double
        twoBytwo(0, 0) = mA.Array(0, 0)    'A00
        twoBytwo(1, 0) = mA.Array(1, 0)    'A10
        twoBytwo(0, 1) = mA.Array(1, 0)    'A10
        twoBytwo(1, 1) = mA.Array(1, 1)    'A11


        Dim twoByOne(1, 0) As Double
        twoByOne(0, 0) = mY.Array(0, 0) - origC.A1 * mA.Array(0, 2)    'Y0 - A1*A02
        twoByOne(1, 0) = mY.Array(1, 0) - origC.A1 * mA.Array(1, 2)    'Y1 - A1*A12

        Dim twoX2 As Matrix = Solve2X2(twoBytwo, twoByOne)

        Dim A3 As Double = System.Math.Exp(twoX2.Array(0, 0))
        Dim A4 As Double = twoX2.Array(1, 0) + 1

        Return New CurveConstants(origC.A1, origC.A2, A3, A4, 0, True, True)

    End Function

    ''' <summary>
    ''' Solves the single ln-airflow normal equation for ln A3, subtracting the ln-speed term
    ''' weighted by A4 - 1 and A1 times A(2,2). If the ln airflows sum to zero, A(0,2) is zero and
    ''' the Double division gives an infinite or NaN value instead of an exception.
    ''' </summary>
    Private Function SolveA3(ByVal origC As CurveConstants, ByVal mA As Matrix, ByVal mY As Matrix) As CurveConstants
        Dim A3 As Double = System.Math.Exp((mY.Array(2, 0) - (origC.A4 - 1) * mA.Array(1, 2) - origC.A1 * mA.Array(2, 2)) / mA.Array(0, 2))
        Return New CurveConstants(origC.A1, origC.A2, A3, origC.A4, 0, True, True)

    End Function

    ''' <summary>
    ''' Solves A x = Y using cloned copies, so neither input array changes. Example: A =
    ''' [[4,7],[2,6]] and Y = [[1],[2]] give x = [[-0.8],[0.6]]. An exactly zero determinant throws
    ''' MatrixSingularException, while a near-zero one yields very large values.
    ''' </summary>
    Private Function Solve2X2(ByVal A(,) As Double, ByVal Y(,) As Double) As Matrix
        Dim mA As New Matrix(CType(A.Clone, Double(,)))
        Dim mY As New Matrix(CType(Y.Clone, Double(,)))
        Return mA.Inverse(mA).MultiplyArray(mY)
    End Function

    ''' <summary>
    ''' MaxAirflow is raised across all points before any point is normalized, so every point in one
    ''' pass shares the same divisor.
    ''' </summary>
    Private Function GetRegressionData(ByVal c As CurveConstants) As RegressionData()

        ' An empty point list gives an empty array, though validation rejects empty lists before
        ' this runs.
        Dim d(Me.CurvePoints().Count - 1) As RegressionData

        'get max Airflow, if necessary
        For iPoint = 0 To Me.CurvePoints().Count - 1
            Dim p As CurvePoint = CType(Me.CurvePoints()(iPoint), CurvePoint)
            If p.Airflow > Me.MaxAirflow Then Me.MaxAirflow = CType(p.Airflow, Single)
        Next

        'get the wheel speed normalized and in microns
        For iPoint = 0 To Me.CurvePoints().Count - 1
            Dim p As CurvePoint = CType(Me.CurvePoints()(iPoint), CurvePoint)
            ' A zero airflow or speed is rejected before the logarithms below; the exception names
            ' the zero-based point index and aborts the whole pass, not just that point.
            If p.Airflow = 0 OrElse p.Speed = 0 Then
                Throw New Exception("No airflow or speed data for point " & iPoint)
            End If
            'get the normalized and micron values of airflow and speed
            d(iPoint).NormalizedAirflow = p.Airflow / Me.MaxAirflow
            d(iPoint).MicroAirflow = AirflowHelper.AirflowToMicro(p.Airflow, Me.MaxAirflow)
            d(iPoint).LogMicroAirflow = System.Math.Log(d(iPoint).MicroAirflow)
            d(iPoint).Speed = p.Speed
            d(iPoint).MicroSpeed = AirflowHelper.SpeedToMicro(p.Speed)
            d(iPoint).LogMicroSpeed = System.Math.Log(d(iPoint).MicroSpeed)
            ' The weight scales both error sums in GetR2Fit; a weight of 0 adds nothing for a
            ' point whose error is finite.
            d(iPoint).r2Weight = p.ErrorWeight

            'get the torque (Pound Foot) and torque (Newton Meters)
            Select Case Me.CalculationMode
                ' This overwrites the point's Torque with the value derived from ObjectiveAirflow,
                ' so the input points change as a side effect.
                Case CalculationModeOptions.Airflow
                    'get normalized airflow
                    Dim Q As Double = p.ObjectiveAirflow / Me.MaxAirflow
                    'get torque values
                    d(iPoint).TorqueValue = AirflowHelper.AirflowToTorque(d(iPoint).Speed, Q, Me.Constants)
                    p.Torque = d(iPoint).TorqueValue

                Case CalculationModeOptions.Torque
                    'here we just use the test torque
                    d(iPoint).TorqueValue = p.Torque
            End Select

            'get the torque in Newton-Micrometers
            d(iPoint).MicroTorque = AirflowHelper.TorqueToMicro(d(iPoint).TorqueValue)
        Next

        Return d
    End Function

    ''' <summary>
    ''' For each point, torque is computed at its Speed and NormalizedAirflow, then a weighted
    ''' absolute percent error and a weighted squared log error are added up. data holds structures,
    ''' so assigning data(i) fields changes the caller's array elements, which is how callers read
    ''' r2Error afterwards.
    ''' </summary>
    Private Function GetR2Fit(ByVal data() As RegressionData, ByVal constants As CurveConstants) As RegressionResultData
        '******************************************
        'For all of the CurvePoints get the R2 fit
        '******************************************
        Dim temp As Double
        Dim r As Double
        Dim pe As Double
        For i = 0 To data.Length - 1
            'get the calculated torque at this point
            'Use NEW constants
            Dim calcTorque As Double = AirflowHelper.AirflowToTorque(data(i).Speed, data(i).NormalizedAirflow, constants)
            'and convert it to newtonMeters
            Dim calcMicroTorque As Double = AirflowHelper.TorqueToMicro(calcTorque)
            'get the percentError
            temp = 100 * ((calcMicroTorque / data(i).MicroTorque) - 1)
            ' Example: a calculated value of 105 against a measured 100 gives temp = 5, and a
            ' weight of 2 makes the point's percent error 10; the absolute value is taken after
            ' weighting.
            Dim pointPercentError As Double = System.Math.Abs(temp * data(i).r2Weight)
            pe += pointPercentError

            'get error
            temp = (System.Math.Log(calcMicroTorque / data(i).MicroSpeed - constants.A2) - System.Math.Log(data(i).MicroTorque / data(i).MicroSpeed - constants.A2)) ^ 2
            ' The squared difference just computed compares ln(torque / speed - A2) for calculated
            ' and measured torque; a zero or negative argument gives negative infinity or NaN,
            ' which then carries into the sum.
            temp = temp * data(i).r2Weight
            r += temp

            data(i).Tcalc = calcTorque
            data(i).percentError = pointPercentError
            data(i).r2Error = temp
        Next

        Dim rr As New RegressionResultData(constants)
        rr.R2Error = r
        ' Both averages divide by the point count, not by the sum of the weights.
        rr.R2ErrorAverage = r / data.Length
        rr.PercentError = pe
        rr.PercentErrorAverage = pe / data.Length
        Return rr

    End Function


#End Region


End Class
End Namespace
