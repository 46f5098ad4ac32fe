''' <summary>
''' Test-mode control. Unlike the V1 and V2 classes, it keeps the demand, the regulation mode and
''' the run state itself, and it sends the demand with Go.
''' </summary>
Public Class MotorControlTM
    Inherits MotorControl

    Private _demand As Single = 0
    Private _maxAirflow As Int16 = 0
    ''' <summary>
    ''' Starts as -1, which matches no mode, so the first demand call of any kind always sends
    ''' SetRegModeTM. The cache is updated only after a switch succeeds, so a failed switch is tried
    ''' again on the next call.
    ''' </summary>
    Private _regMode As SyvaRa.UserMemory.RegulationMode = CType(-1, SyvaRa.UserMemory.RegulationMode)
    ''' <summary>
    ''' Set to True only after a successful Go and to False only after a successful stop. The demand
    ''' setters use it to decide whether to resend Go.
    ''' </summary>
    Private _isStarted As Boolean = False

    Protected Sub New()
        'No arg constructor for inheritors to call.
    End Sub
    Public Sub New(commManager As CommManager)
        MyBase.New(commManager)
    End Sub
    Public Overrides Function Initialize() As Boolean
        Dim success As Boolean = False
        ' Initialization succeeds only when DisableTestModeFlag reports success.
        If CommMgr.DisableTestModeFlag() Then
            success = True
        End If
        Return success
    End Function

    Public Overrides ReadOnly Property Protocol() As CommManager.MotorProtocols
        Get
            Return CommManager.MotorProtocols.TEST_MODE
        End Get
    End Property
    Public Overrides Function StartMotor() As Boolean
        Dim success As Boolean = CommMgr.Go(_demand, False)
        If success Then _isStarted = True
        Return success
    End Function
    Public Overrides Function StopMotor() As Boolean
        Dim success As Boolean = CommMgr.StopMotor(True)
        If success Then _isStarted = False
        Return success
    End Function
    Public Overrides Function SetRotation(Rotation As CommManager.RotDirs) As Boolean
        Return CommMgr.SetRotation(Rotation)
    End Function
    Public Overrides Function SetCutbackSlope(Slope As CommManager.PercentCutBackSlope) As Boolean
        Return CommMgr.SetCutbackSlopeTM(Slope)
    End Function
    Public Overrides Function SetMaxAirFlow(maxAirFlow As Short) As Boolean
        'Disabled In TM
        _maxAirflow = maxAirFlow
        ' Nothing is sent to the motor. The value only scales SetAirFlowDemand, and this call
        ' always succeeds.
        Return True
    End Function
    Public Overrides Function SetCutbackSpeed(CutbackSpeed As Integer) As Boolean
        Return CommMgr.SetCutbackSpeedTM(CutbackSpeed)
    End Function
    Public Overrides Function SetSlewRate(Slewvalue As CommManager.Slewrate) As Boolean
        Return CommMgr.SetSlewRateTM(Slewvalue)
    End Function
    Public Overrides Function SetBlowerConstants(A1 As Double, A2 As Double, A3 As Double, A4 As Double) As Boolean
        Return CommMgr.SetBlowerConstantsTM(A1, A2, A3, A4)
    End Function

    Public Overrides Function SetBlowerConstants(K0 As Single, K1 As Single, K2 As Single, K3 As Single, K4 As Single, K5 As Single, K6 As Single, Mpt As String) As Boolean

        Return CommMgr.SetBlowerConstantsTM(K0, K1, K2, K3, K4, K5, K6, Mpt)

    End Function
    Public Function IsCCFM2Supported() As Boolean

        Return CommMgr.IsCCFM2Supported()
    End Function
    Public Overrides Function SetSpeedLoopConstants(KP As Byte, KI As Byte, KD As Byte) As Boolean
        Return CommMgr.SetSpeedLoopConstantsTM(KP, KI, KD)
    End Function
    Public Overrides Function SetSpeedDemand(RPM As Single) As Boolean
        '1. Put the motor in speed regulation mode.
        If _regMode <> SyvaRa.UserMemory.RegulationMode.Speed Then
            If Not CommMgr.SetRegModeTM(SyvaRa.UserMemory.RegulationMode.Speed) Then Return False
            _regMode = SyvaRa.UserMemory.RegulationMode.Speed
        End If
        '2. Limit the range of rpm demand
        If RPM < 0 Then RPM = 0
        ' Int(65535 / 22) is 2978. The percent below is RPM * 22 / 65535 * 100, so 2978 RPM gives
        ' about 99.97 and 1489 RPM gives about 49.99.
        If RPM > Int(65535 / 22) Then
            RPM = Int(65535 / 22)
        End If
        '3. Convert RPM to a percent of the max test mode RPM value.
        _demand = Convert.ToSingle(RPM * 22 / 65535 * 100)
        '5. If the motor was already running, the new demand needs to be 
        ' started.  
        If _isStarted Then
            ' A new demand reaches the motor only through Go. A running motor is sent Go again
            ' here, while a stopped motor keeps the value until StartMotor.
            Return StartMotor()
        End If
        Return True
    End Function

    Public Overrides Function SetTorqueDemand(PercentMaxTorque As Single) As Boolean
        '1. Put the motor in torque regulation mode.
        If _regMode <> SyvaRa.UserMemory.RegulationMode.Torque Then
            If Not CommMgr.SetRegModeTM(SyvaRa.UserMemory.RegulationMode.Torque) Then Return False
            _regMode = SyvaRa.UserMemory.RegulationMode.Torque
        End If
        '2. Set the torque demand as a percent of the max torque.
        _demand = PercentMaxTorque
        '3. If the motor was already running, the new demand needs to be 
        ' started.  
        If _isStarted Then
            Return StartMotor()
        End If
        Return True
    End Function
    Public Overrides Function SetAirFlowDemand(CFMValue As Short) As Boolean
        '1. Put the motor in airflow regulation mode.
        If _regMode <> SyvaRa.UserMemory.RegulationMode.CFM Then
            If Not CommMgr.SetRegModeTM(SyvaRa.UserMemory.RegulationMode.CFM) Then Return False
            _regMode = SyvaRa.UserMemory.RegulationMode.CFM
        End If

        '2. Convert CFM to a percent of the max cfm value.
        If CFMValue <= _maxAirflow Then
            ' Percent of the stored maximum: 600 CFM against a maximum of 1200 gives 50.
            ' _maxAirflow starts at 0, so until SetMaxAirFlow runs, any positive CFM takes the
            ' Else branch and yields 0.
            _demand = Convert.ToSingle((CFMValue / _maxAirflow) * 100)
        Else
            _demand = If(_maxAirflow > 0, 100, 0)
        End If

        '3. If the motor was already running, the new demand needs to be 
        ' started.
        If _isStarted Then
            Return StartMotor()
        End If
        Return True
    End Function
    Public Overrides Function RequestControllerRevision() As Integer
        Dim switchRev As Single = -1
        CommMgr.RequestControlRev(switchRev, False)
        Return CInt(switchRev)
    End Function
    Public Overrides Function RequestSpeed() As Integer
        Dim RPM As Single = 0
        ' -1 means the request failed. Convert.ToInt32 rounds halves to even, so 1500.5 gives
        ' 1500.
        If Not CommMgr.RequestSpeed(RPM, False) Then Return -1
        Return Convert.ToInt32(RPM)
    End Function
    Public Overrides Function RequestTorque() As Single
        Return CommMgr.RequestTorqueTM()
    End Function
    Public Overrides Function RequestStatus() As Integer
        Return CommMgr.RequestStatusContinuousTM()
    End Function
End Class
