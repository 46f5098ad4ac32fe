Namespace ZALVOLOR.Airflow
    ''' <summary>
    ''' Input class for the Optimization object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OptimizationInput
        ''' <summary>
        ''' Specifies what each point represents in the input array.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum PointsTypeOptions
            ''' <summary>
            ''' The point contains torque and speed data.
            ''' </summary>
            ''' <remarks></remarks>
            Torque = 0
            ''' <summary>
            ''' The point contains an airflow and speed data.
            ''' </summary>
            ''' <remarks></remarks>
            ObjectiveAirflow = 1
        End Enum

#Region "Class Constants"

        ''' <summary>
        ''' Defaults to 0.0 and must be set before a run. Kfix receives it rounded with CInt and LR2
        ''' receives it as Single. The shared torque conversions divide by the maxAirflow they are
        ''' given.
        ''' </summary>
        Private _maxAirflow As Double = 0.0
        ''' <summary>
        ''' The maximum airflow for which the airflow values are normalized against.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MaxAirflow() As Double
            Get
                Return _maxAirflow
            End Get
            Set(value As Double)
                _maxAirflow = value
            End Set
        End Property


        ''' <summary>
        ''' Optimization reads these by position as well as by For Each, and pairs them with the
        ''' calculated points by that position. Only enabled points are sent to the engines.
        ''' </summary>
        Private _points As PointCollection
        ''' <summary>
        ''' Gets or sets the points to be optimized.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Points As PointCollection
            Get
                Points = _points
            End Get
            Set(value As PointCollection)
                _points = value
            End Set
        End Property


        ''' <summary>
        ''' Used in both modes and must be non-null for any run. In Regression mode it is the
        ''' starting point of the fit, and Kfix always takes its Old values from it.
        ''' </summary>
        Private _constants As AirflowConstants
        ''' <summary>
        ''' Gets or sets the curve constants as well as the starting curve in Manual Optimization mode.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Constants As AirflowConstants
            Get
                Constants = _constants
            End Get
            Set(value As AirflowConstants)
                _constants = value
            End Set
        End Property

        ''' <summary>
        ''' Read only when Calculate runs in Manual mode, where it must be non-null; otherwise it is
        ''' ignored.
        ''' </summary>
        Private _calcConstants As AirflowConstants
        ''' <summary>
        ''' Gets or sets the optional starting AirflowConstants in Manual Optimization mode.  
        ''' Only use this object when Optimization.CalculationMode is set to Manual.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CalcConstants As AirflowConstants
            Get
                CalcConstants = _calcConstants
            End Get
            Set(value As AirflowConstants)
                _calcConstants = value
            End Set
        End Property


        Private _pointsType As PointsTypeOptions = PointsTypeOptions.Torque
        ''' <summary>
        ''' Specifies what each point represents in the input array.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PointsType() As PointsTypeOptions
            Get
                Return _pointsType
            End Get
            Set(value As PointsTypeOptions)
                _pointsType = value
            End Set
        End Property
#End Region

#Region "Class Methods"
        ''' <summary>
        ''' Creates a new instance of the OptimizationInput class.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a new instance of the OptimizationInput class.
        ''' </summary>
        ''' <param name="points">Points to be optimized.</param>
        ''' <param name="constants">Curve constants.</param>
        ''' <param name="maxAirflow">Maximum airflow for which the airflow values are normalized against.</param>
        ''' <param name="pointsType">Specifies what each point represents in the input array.</param>
        ''' <param name="calcConstants">Optional starting AirflowConstants in Manual Optimization mode.  
        ''' Only use this object when Optimization.CalculationMode is set to Manual.</param>
        ''' <remarks></remarks>
        Public Sub New(points As PointCollection, constants As AirflowConstants, maxAirflow As Integer, pointsType As PointsTypeOptions, Optional calcConstants As AirflowConstants = Nothing)
            ' The constructor takes maxAirflow as Integer, so a fractional maximum can only be set
            ' through the property afterwards.
            Me.MaxAirflow = maxAirflow
            Me.Points = points
            Me.Constants = constants
            Me.PointsType = pointsType
            Me.CalcConstants = calcConstants
        End Sub
#End Region
    End Class
End Namespace
