' Adapts MotorControl to the V2 protocol, which is address-based, by forwarding each call to the
' matching V2-suffixed method on CommMgr. The fixed-signature overrides pass a trailing 0, the
' same value the optional device_Addr parameters default to. The multi-motor members (profiles,
' scripts, pulse scaling) let the caller choose the address. Motor discovery and addressing go
' through EnumerateMotors, PingMotor and the SetAddress family. The class holds no state, so every
' result, and every failure, comes straight from CommMgr.
Imports SyvaRa.SyvaRa
Imports SyvaRa.ECMConstants
''' <summary>
''' Callers that need a motor other than the one at the default address must use the members that
''' take device_Addr. The inherited single-motor overrides cannot reach it.
''' </summary>
Public Class MotorControlV2
    Inherits MotorControl

    Protected Sub New()
        'No arg constructor for inheritors to call.
    End Sub
    Public Sub New(commManager As CommManager)
        MyBase.New(commManager)
    End Sub
    Public Overrides ReadOnly Property Protocol() As CommManager.MotorProtocols
        Get
            Return CommManager.MotorProtocols.V2
        End Get
    End Property
    ''' <summary>
    ''' The 0 argument matches the default device_Addr used elsewhere in this class, so start, stop
    ''' and the settings below all go to the same motor.
    ''' </summary>
    Public Overrides Function StartMotor() As Boolean
        Return CommMgr.StartMotorV2(0)
    End Function
    Public Overrides Function StopMotor() As Boolean
        Return CommMgr.StopMotorV2(0)
    End Function
    Public Overrides Function SetBrake(Brake As CommManager.BrakeSetting) As Boolean
        Return CommMgr.SetBrakeV2(Brake, 0)
    End Function
    Public Overrides Function SetRotation(Rotation As CommManager.RotDirs) As Boolean
        Return CommMgr.SetRotationV2(Rotation, 0)
    End Function
    Public Overrides Function SetCutbackSlope(Slope As CommManager.PercentCutBackSlope) As Boolean
        Return CommMgr.SetCutbackSlopeV2(Slope, 0)
    End Function
    Public Overrides Function SetMaxAirFlow(MaxAirFlow As Short) As Boolean
        Return CommMgr.SetMaxAirFlowV2(MaxAirFlow, 0)
    End Function
    Public Overrides Function SetCutbackSpeed(CutbackSpeed As Integer) As Boolean
        Return CommMgr.SetCutbackSpeedV2(CutbackSpeed, 0)
    End Function
    Public Overrides Function SetSlewRate(Slewvalue As CommManager.Slewrate) As Boolean
        ' Convert.ToInt16 turns the enum into its numeric value before sending. It throws
        ' OverflowException if that value does not fit in Int16.
        Return CommMgr.SetSlewRateV2(Convert.ToInt16(Slewvalue), 0)
    End Function
    Public Overrides Function SetBlowerConstants(A1 As Double, A2 As Double, A3 As Double, A4 As Double) As Boolean
        Return CommMgr.SetBlowerConstantsV2(A1, A2, A3, A4, 0)
    End Function
    Public Overrides Function SetSpeedLoopConstants(KP As Byte, KI As Byte, KD As Byte) As Boolean
        Return CommMgr.SetSpeedLoopConstantsV2(KP, KI, KD, 0)
    End Function
    Public Overrides Function SetSpeedDemand(RPM As Single) As Boolean
        Return CommMgr.SetSpeedDemandV2(RPM, 0)
    End Function
    Public Overrides Function SetTorqueDemand(PercentMaxTorque As Single) As Boolean
        Return CommMgr.SetTorqueDemandV2(PercentMaxTorque, 0)
    End Function
    Public Overrides Function SetAirFlowDemand(CFMValue As Short) As Boolean
        Return CommMgr.SetAirFlowDemandV2(CFMValue, 0)
    End Function
    Public Overrides Function RequestSpeed() As Integer
        Return CommMgr.RequestSpeedV2(0)
    End Function
    Public Overrides Function RequestControllerRevision() As Integer
        Return CommMgr.RequestControllerRevisionV2(0)
    End Function
    Public Overrides Function RequestControllerType() As Integer
        ' The product type is always the ProductTypes value cast from 7, so the caller cannot
        ' choose which product type is asked for.
        Return CommMgr.RequestControllerTypeV2(0, CType(7, SyvaRa.UserMemory.ProductTypes))
    End Function
    Public Overrides Function RequestStatus() As Integer
        Return CommMgr.RequestStatusV2(0)
    End Function
    Public Overrides Function RequestHistory() As Integer
        Return CommMgr.RequestHistoryV2(0)
    End Function
    Public Overrides Function RequestTorque() As Single
        Return CommMgr.RequestTorqueV2(0)
    End Function
    Public Overrides Function RequestSerialNumber() As String
        Return CommMgr.RequestSerialNumberV2(0)
    End Function
    Public Overrides Function RequestTemperature() As Single
        Return CommMgr.RequestTemperatureV2(0)
    End Function
    Public Overrides Function RequestVoltage() As Single
        Return CommMgr.RequestVoltageV2(0)
    End Function
    Public Overrides Function RequestMultReadings() As CommManager.MultipleReadings
        Return CommMgr.RequestMultReadingsV2(0)
    End Function
    Public Overrides Function IsRBCECMMotor(txtControlRev As String, txtSerialNum As String, txtControlType As String) As Boolean
        Return CommMgr.IsRBCECMMotorV2(txtControlRev, txtSerialNum, txtControlType, 0)

    End Function
	Public Overrides Function RequestMotorProgramVersion() As Integer
        Return CommMgr.RequestMotorProgramVersionV2(0)
	End Function
    ''' <summary>
    ''' The sixteen bytes reach CommMgr in the same order, Bt0 first and Bt15 last. The caller is
    ''' responsible for laying out the page contents.
    ''' </summary>
    Public Overrides Function StoreProfileInBufferPage(Bt0 As Byte, Bt1 As Byte, Bt2 As Byte, Bt3 As Byte, Bt4 As Byte, Bt5 As Byte, Bt6 As Byte, Bt7 As Byte, Bt8 As Byte, Bt9 As Byte, Bt10 As Byte, Bt11 As Byte, Bt12 As Byte, Bt13 As Byte, Bt14 As Byte, Bt15 As Byte, Optional ByVal device_Addr As Byte = 0) As Boolean
        Return CommMgr.StoreProfileInBufferPageV2(Bt0, Bt1, Bt2, Bt3, Bt4, Bt5, Bt6, Bt7, Bt8, Bt9, Bt10, Bt11, Bt12, Bt13, Bt14, Bt15, device_Addr)
    End Function
    ''' <summary>
    ''' The profile number is passed unchanged. What counts as a valid number is left to CommMgr and
    ''' the motor.
    ''' </summary>
    Public Overrides Function LoadAndExecuteProfile(ProfileNumber As Byte, Optional device_addr As Byte = 0) As Boolean
        Return CommMgr.LoadAndExecuteProfileV2(ProfileNumber, device_addr)
    End Function
    Public Overrides Function ExecuteScriptCommand(Optional ByVal device_Addr As Byte = 0) As Boolean
        Return CommMgr.ExecuteScriptCommandV2(device_Addr)
    End Function
    ''' <summary>
    ''' By default the search expects one motor and stops at address 254. The collection returned is
    ''' whatever CommMgr builds.
    ''' </summary>
    Public Overrides Function EnumerateMotors(Optional ByVal ExpectedNumberOfMotors As Int16 = 1, Optional UpperLimit As Short = 254) As SyvaRa.MotorCollection

        Return CommMgr.EnumerateMotorsV2(ExpectedNumberOfMotors, UpperLimit)

    End Function
    ''' <summary>
    ''' Mtr is passed ByRef through to CommMgr, so the caller's Motor variable may be replaced or
    ''' updated by the ping.
    ''' </summary>
    Public Overrides Function PingMotor(ByRef Mtr As SyvaRa.Motor) As Boolean
        Return CommMgr.PingMotorV2(Mtr)

    End Function
    ''' <summary>
    ''' Old and new addresses pass through as Short values. Because this and the next two methods
    ''' name a motor by address rather than device_Addr, they can move a motor off the default
    ''' address used above.
    ''' </summary>
    Public Overrides Function SetAddress(OldAddress As Short, NewAddress As Short) As Boolean
        Return CommMgr.SetAddressV2(OldAddress, NewAddress)

    End Function
    ''' <summary>
    ''' Same arguments as SetAddress. The difference between the two lies entirely in CommMgr's V2
    ''' handling.
    ''' </summary>
    Public Overrides Function SetAddressConditional(OldAddress As Short, NewAddress As Short) As Boolean
        Return CommMgr.SetAddressConditionalV2(OldAddress, NewAddress)

    End Function
    Public Overrides Function ReAddressMotor(OldAddress As Short) As Boolean
        Return CommMgr.ReAddressMotorV2(OldAddress)

    End Function

    ''' <summary>
    ''' Both pulse scaling setters take an optional address, defaulting to 0 like the other
    ''' multi-motor members.
    ''' </summary>
    Public Overrides Function SetPulseTimeScale(TimeScale As Byte, Optional ByVal device_addr As Byte = 0) As Boolean
        Return CommMgr.SetPulseTimeScaleV2(TimeScale, device_addr)
    End Function
    Public Overrides Function SetPulseAmplitudeScale(Scale As Integer, Optional device_Addr As Byte = 0) As Boolean
        Return CommMgr.SetPulseAmplitudeScaleV2(Scale, device_Addr)
    End Function
    ''' <summary>
    ''' The profile count, or whatever CommMgr reports, comes back as a Single, not an integer.
    ''' </summary>
    Public Overrides Function EnumerateMotorProfiles(Optional ByVal device_Addr As Byte = 0) As Single
        Return CommMgr.EnumerateMotorProfilesV2(device_Addr)
    End Function
End Class
