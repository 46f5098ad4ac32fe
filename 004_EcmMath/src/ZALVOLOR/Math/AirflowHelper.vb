Namespace ZALVOLOR.Math
    ''' <summary>
    ''' The blower model in the controller's units, the same as Kfix.QfnNew: speed x22, torque and
    ''' airflow on a 16-bit (65535) full scale.
    ''' Torque16 = A2*(22*RPM) + A3*(22*RPM)^A4*(65535*Q)^A1, Q the airflow over max airflow.
    ''' </summary>
    Public Class AirflowHelper
        ' Original code TorqueMult = 22
        Private Const SPEEDMULTIPLIER As Integer = 22
        Private Const TORQUEMULTIPLIER As Integer = 65535
        Private Const AIRFLOWMULTIPLIER As Integer = 65535

        ''' <summary>
        ''' Torque (fraction of full scale) at a speed (RPM) and normalized airflow (0 to 1).
        ''' </summary>
        Public Shared Function AirflowToTorque(ByVal speed As Double, ByVal Qnormalized As Double, ByVal constants As CurveConstants) As Double
            Dim n As Double = SpeedToMicro(speed)
            Dim t As Double = constants.A2 * n + constants.A3 * n ^ constants.A4 * (Qnormalized * AIRFLOWMULTIPLIER) ^ constants.A1
            Return t / TORQUEMULTIPLIER
        End Function

        Public Shared Function TorqueToMicro(ByVal torque As Double) As Double
            Return torque * TORQUEMULTIPLIER
        End Function

        Public Shared Function AirflowToMicro(ByVal airflow As Double, ByVal maxAirflow As Double) As Double
            Return airflow / maxAirflow * AIRFLOWMULTIPLIER
        End Function

        Public Shared Function SpeedToMicro(ByVal speed As Double) As Double
            Return speed * SPEEDMULTIPLIER
        End Function
    End Class
End Namespace
