Namespace ZALVOLOR.Airflow
    ''' <summary>
    ''' Output object for the Optimization class.  Contains a complete definition of both
    ''' an updated AirflowCurve, points that came from that updated curve, and other info
    ''' required to justify the updated curve.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OptimizationOutput

        ''' <summary>
        ''' Holds every input point, enabled or not, in input order. Only enabled points get a
        ''' calculated torque and regression error; the rest keep the values cloned from the input.
        ''' </summary>
        Private _points As PointCollection
        ''' <summary>
        ''' Points that came from the updated curve, including the predicted 
        ''' torque for the predicted airflow values.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Points As PointCollection
            Get
                Return _points
            End Get
            Set(value As PointCollection)
                _points = value
            End Set
        End Property


        ''' <summary>
        ''' Optimization fills only A1 to A4, so A0, A5 and A6 are 0.0.
        ''' </summary>
        Private _constants As AirflowConstants
        ''' <summary>
        ''' Gets or sets the updated best-fit curve constants.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Constants() As AirflowConstants
            Get
                Constants = _constants
            End Get
            Set(value As AirflowConstants)
                _constants = value
            End Set
        End Property

        ''' <summary>
        ''' Set to NaN by a Kfix run. A LinearRegression2 run stores its average R2 error scaled by
        ''' 1000.
        ''' </summary>
        Private _r2ErrorAmount As Double
        ''' <summary>
        ''' Gets or sets the average (or maximum) R2Error value.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property R2ErrorAmount() As Double
            Get
                Return _r2ErrorAmount
            End Get
            Set(value As Double)
                _r2ErrorAmount = value
            End Set
        End Property

        ''' <summary>
        ''' From a Kfix run this is Kfix.ERSum; from a LinearRegression2 run it is the engine's
        ''' PercentErrorAverage.
        ''' </summary>
        Private _percentErrorAmount As Double
        ''' <summary>
        ''' Gets or sets the average percent error value.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PercentErrorAmount() As Double
            Get
                Return _percentErrorAmount
            End Get
            Set(value As Double)
                _percentErrorAmount = value
            End Set
        End Property


        ''' <summary>
        ''' Creates a new instance of the OptimizationOutput class.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a new instance of the OptimizationOutput class.
        ''' </summary>
        ''' <param name="points">Points as output by the Optimization class.</param>
        ''' <param name="constants">Updated curve constants.</param>
        ''' <remarks></remarks>
        Public Sub New(points As PointCollection, constants As AirflowConstants)
            Me.Points = points
            Me.Constants = constants
        End Sub

        ''' <summary>
        ''' Creates a new instance of the OptimizationOutput class.
        ''' </summary>
        ''' <param name="points">Points as output by the Optimization class.</param>
        ''' <param name="constants">Updated curve constants.</param>
        ''' <param name="r2ErrorAmount">Average (or maximum) R2Error value.</param>
        ''' <param name="r2ErrorGraph">Points to represent an R2ErrorGraph.</param>
        ''' <remarks></remarks>
        Public Sub New(points As PointCollection, constants As AirflowConstants, r2ErrorAmount As Double, r2ErrorGraph As Double())
            ' PercentErrorAmount is not set here and stays 0.0.
            Me.Points = points
            Me.Constants = constants
            Me.R2ErrorAmount = r2ErrorAmount
        End Sub
    End Class
End Namespace
