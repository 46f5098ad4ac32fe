Namespace ZALVOLOR.Math
    ''' <summary>
    ''' One test point of a blower curve: wheel speed (RPM), torque (fraction of full scale),
    ''' measured and objective airflow, and its weight in the fit. CalculatedTorque and R2Error
    ''' are filled by the regression.
    ''' </summary>
    <Serializable()>
    Public Class CurvePoint
        Public Speed As Double
        Public Torque As Double
        Public Airflow As Double
        Public ObjectiveAirflow As Double
        Public ErrorWeight As Double
        Public CalculatedTorque As Double
        Public R2Error As Double

        Public Sub New(ByVal speed As Double, ByVal torque As Double, ByVal airflow As Double, _
                       ByVal objectiveAirflow As Double, ByVal errorWeight As Double)
            Me.Speed = speed
            Me.Torque = torque
            Me.Airflow = airflow
            Me.ObjectiveAirflow = objectiveAirflow
            Me.ErrorWeight = errorWeight
        End Sub
    End Class
End Namespace
