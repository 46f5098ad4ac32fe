Imports EcmMath.ZALVOLOR.Math

Namespace ZALVOLOR.Airflow
    ''' <summary>
    ''' The constants for a fully optimized airflow curve.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class AirflowConstants
        Implements ICloneable

#Region "Class Constants"
        ''' <summary>
        ''' All seven constants are plain Double fields that start at 0.0, so any constant a
        ''' constructor does not set reads as zero.
        ''' </summary>
        Private _a0 As Double
        ''' <summary>
        ''' This is the constant added with the airflow.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A0() As Double
            Get
                A0 = _a0
            End Get
            Set(value As Double)
                _a0 = value
            End Set
        End Property

        Private _a1 As Double
        ''' <summary>
        ''' The multiplier constant on the Airflow variable.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A1() As Double
            Get
                A1 = _a1
            End Get
            Set(value As Double)
                _a1 = value
            End Set
        End Property

        Private _a2 As Double
        ''' <summary>
        ''' The multiplier constant on the Airflow2 variable.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A2() As Double
            Get
                A2 = _a2
            End Get
            Set(value As Double)
                _a2 = value
            End Set
        End Property

        Private _a3 As Double
        ''' <summary>
        ''' The multiplier constant on the Airflow3 variable.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A3() As Double
            Get
                A3 = _a3
            End Get
            Set(value As Double)
                _a3 = value
            End Set
        End Property

        Private _a4 As Double
        ''' <summary>
        ''' The multiplier constant on the Speed variable.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A4() As Double
            Get
                A4 = _a4
            End Get
            Set(value As Double)
                _a4 = value
            End Set
        End Property

        Private _a5 As Double
        ''' <summary>
        ''' The multiplier constant on the SpeedAirflow2 or TorqueAirflow2 variable.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A5() As Double
            Get
                A5 = _a5
            End Get
            Set(value As Double)
                _a5 = value
            End Set
        End Property

        Private _a6 As Double
        ''' <summary>
        ''' The multiplier constant on the SpeedAirflow3 or TorqueAirflow3 variable.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A6() As Double
            Get
                A6 = _a6
            End Get
            Set(value As Double)
                _a6 = value
            End Set
        End Property
#End Region

#Region "Class Methods"
        ''' <summary>
        ''' Creates a new instance of the AirflowConstants class.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a new instance of the AirflowConstants class.
        ''' </summary>
        ''' <param name="A1">The multiplier constant on the Airflow variable.</param>
        ''' <param name="A2">The multiplier constant on the Airflow2 variable.</param>
        ''' <param name="A3">The multiplier constant on the Airflow3 variable.</param>
        ''' <param name="A4">The multiplier constant on the Speed variable.</param>
        ''' <remarks></remarks>
        Public Sub New(A1 As Double, A2 As Double, A3 As Double, A4 As Double)
            ' This overload sets only A1 to A4, and A0, A5 and A6 stay at 0.0. Both optimization
            ' runs build their output through it, so fitted results never carry those three.
            Me.A1 = A1
            Me.A2 = A2
            Me.A3 = A3
            Me.A4 = A4
        End Sub

        ''' <summary>
        ''' Creates a new instance of the AirflowConstants class.
        ''' </summary>
        ''' <param name="A0">The constant added with the airflow.</param>
        ''' <param name="A1">The multiplier constant on the Airflow variable.</param>
        ''' <param name="A2">The multiplier constant on the Airflow2 variable.</param>
        ''' <param name="A3">The multiplier constant on the Airflow3 variable.</param>
        ''' <param name="A4">The multiplier constant on the Speed variable.</param>
        ''' <param name="A5">The multiplier constant on the SpeedAirflow2 or TorqueAirflow2 variable.</param>
        ''' <param name="A6">The multiplier constant on the SpeedAirflow3 or TorqueAirflow3 variable.</param>
        ''' <remarks></remarks>
        Public Sub New(A0 As Double, A1 As Double, A2 As Double, A3 As Double, A4 As Double, A5 As Double, A6 As Double)
            Me.A0 = A0
            Me.A1 = A1
            Me.A2 = A2
            Me.A3 = A3
            Me.A4 = A4
            Me.A5 = A5
            Me.A6 = A6
        End Sub

        ''' <summary>
        ''' Creates a new instance of the AirflowConstants class.
        ''' </summary>
        ''' <param name="curveConstant">The optimized constants.</param>
        ''' <remarks></remarks>
        Public Sub New(curveConstant As CurveConstants)
            ' Only A1 to A4 are copied from the CurveConstants; A0, A5 and A6 stay at 0.0 whatever
            ' the source holds.
            A1 = curveConstant.A1
            A2 = curveConstant.A2
            A3 = curveConstant.A3
            A4 = curveConstant.A4

        End Sub

        ''' <summary>
        ''' Converts optimized constants to standard curve constants.
        ''' </summary>
        ''' <returns>Fully defined reference curve constants.</returns>
        ''' <remarks></remarks>
        Public Function ToCurveConstants() As CurveConstants
            ' A0, A5 and A6 are not passed on, so a round trip through CurveConstants keeps only
            ' A1 to A4. The torque conversions in Optimization use this method, so those three
            ' never affect a computed torque.
            ToCurveConstants = New CurveConstants(A1, A2, A3, A4, 0.0, False, False)
        End Function

        ''' <summary>
        ''' Creates a copy of the class.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            ' MemberwiseClone copies every field, and all fields are Double values, so the copy
            ' shares nothing with the original and can be changed independently.
            Clone = CType(Me.MemberwiseClone(), AirflowConstants)
        End Function
#End Region

    End Class
End Namespace
