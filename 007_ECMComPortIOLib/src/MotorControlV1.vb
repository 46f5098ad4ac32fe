''' <summary>
''' Adapts MotorControl to the V1 protocol by forwarding each call to the matching V1-suffixed
''' method on CommMgr. Arguments pass through unchanged, and each result comes straight back from
''' CommMgr. The class keeps no state of its own, so success values, error values and timing are
''' whatever CommManager produces. Unlike the V2 adapter, no device address is passed, so every
''' command goes to the one motor CommMgr is talking to. Protocol reports MotorProtocols.V1, which
''' tells this adapter apart from the other MotorControl subclasses.
''' </summary>
Public Class MotorControlV1
    Inherits MotorControl

    ''' <summary>
    ''' VB implicitly calls the base class's parameterless constructor here, so CommMgr holds a
    ''' manager only if that constructor or the subclass sets one before any command is sent.
    ''' </summary>
    Protected Sub New()
        'No arg constructor for inheritors to call.
    End Sub
    ''' <summary>
    ''' The manager is handed to the base class, and every command here reaches it through CommMgr.
    ''' </summary>
    Public Sub New(commManager As CommManager)
        MyBase.New(commManager)
    End Sub
    Public Overrides ReadOnly Property Protocol() As CommManager.MotorProtocols
        Get
            Return CommManager.MotorProtocols.V1
        End Get
    End Property
    ''' <summary>
    ''' Start and stop take no address or demand here, so whatever demand was last sent to the motor
    ''' is the one that runs.
    ''' </summary>
    Public Overrides Function StartMotor() As Boolean
        Return CommMgr.StartMotorV1()
    End Function
    Public Overrides Function StopMotor() As Boolean
        Return CommMgr.StopMotorV1()
    End Function
    Public Overrides Function SetBrake(Brake As CommManager.BrakeSetting) As Boolean
        Return CommMgr.SetBrakeV1(Brake)
    End Function
    Public Overrides Function SetRotation(Rotation As CommManager.RotDirs) As Boolean
        Return CommMgr.SetRotationV1(Rotation)
    End Function
    Public Overrides Function SetCutbackSlope(Slope As CommManager.PercentCutBackSlope) As Boolean
        Return CommMgr.SetCutbackSlopeV1(Slope)
    End Function
    ''' <summary>
    ''' The maximum airflow is sent to the motor. MotorControlTM, by contrast, only stores this
    ''' value locally for its own percent conversion.
    ''' </summary>
    Public Overrides Function SetMaxAirFlow(MaxAirFlow As Short) As Boolean
        Return CommMgr.SetMaxAirFlowV1(MaxAirFlow)
    End Function
    Public Overrides Function SetCutbackSpeed(CutbackSpeed As Integer) As Boolean
        Return CommMgr.SetCutbackSpeedV1(CutbackSpeed)
    End Function
    Public Overrides Function SetSlewRate(Slewvalue As CommManager.Slewrate) As Boolean
        Return CommMgr.SetSlewRateV1(Slewvalue)
    End Function
    Public Overrides Function SetBlowerConstants(A1 As Double, A2 As Double, A3 As Double, A4 As Double) As Boolean
        Return CommMgr.SetBlowerConstantsV1(A1, A2, A3, A4)
    End Function
    Public Overrides Function SetSpeedLoopConstants(KP As Byte, KI As Byte, KD As Byte) As Boolean
        Return CommMgr.SetSpeedLoopConstantsV1(KP, KI, KD)
    End Function
    ''' <summary>
    ''' The demand goes out raw. No clamping or percent conversion is done here, unlike
    ''' MotorControlTM, which limits RPM and scales it before sending.
    ''' </summary>
    Public Overrides Function SetSpeedDemand(RPM As Single) As Boolean
        Return CommMgr.SetSpeedDemandV1(RPM)
    End Function
    Public Overrides Function SetTorqueDemand(PercentMaxTorque As Single) As Boolean
        Return CommMgr.SetTorqueDemandV1(PercentMaxTorque)
    End Function
    Public Overrides Function SetAirFlowDemand(CFMValue As Short) As Boolean
        Return CommMgr.SetAirFlowDemandV1(CFMValue)
    End Function
    ''' <summary>
    ''' Request results are returned exactly as CommMgr gives them, so any failure value it uses
    ''' reaches the caller unchanged.
    ''' </summary>
    Public Overrides Function RequestSpeed() As Integer
        Return CommMgr.RequestSpeedV1()
    End Function
    Public Overrides Function RequestControllerRevision() As Integer
        Return CommMgr.RequestControllerRevisionV1()
    End Function
    Public Overrides Function RequestControllerType() As Integer
        Return CommMgr.RequestControllerTypeV1()
    End Function
    Public Overrides Function RequestStatus() As Integer
        Return CommMgr.RequestStatusV1()
    End Function
    Public Overrides Function RequestHistory() As Integer
        Return CommMgr.RequestHistoryV1()
    End Function
    Public Overrides Function RequestTorque() As Single
        Return CommMgr.RequestTorqueV1()
    End Function
    Public Overrides Function RequestSerialNumber() As String
        Return CommMgr.RequestSerialNumberV1()
    End Function
    Public Overrides Function RequestTemperature() As Single
        Return CommMgr.RequestTemperatureV1()
    End Function
    Public Overrides Function RequestVoltage() As Single
        Return CommMgr.RequestVoltageV1()
    End Function
    Public Overrides Function RequestMultReadings() As CommManager.MultipleReadings
        Return CommMgr.RequestMultReadingsV1()
    End Function
    Public Overrides Function IsRBCECMMotor(txtControlRev As String, txtSerialNum As String, txtControlType As String) As Boolean
        Return CommMgr.IsRBCECMMotorV1(txtControlRev, txtSerialNum, txtControlType)

    End Function
	Public Overrides Function RequestMotorProgramVersion() As Integer
        Return CommMgr.RequestMotorProgramVersionV1()
	End Function
End Class
