Imports System.Threading
Imports SyvaRa.UserMemory

''' <summary>
''' Base for per-protocol motor control, built through CreateInstance. Each Overridable member here
''' is a default. Return Nothing gives False in a Boolean function and 0 in a numeric one, so a
''' command a subclass does not override reports failure or zero.
''' </summary>
Public Class MotorControl
    Private _motorProductType As SyvaRa.UserMemory.ProductTypes
    Private _isMotorIdentified As Boolean
    Private _is2P5Motor As Boolean
    Private _commManager As CommManager = Nothing

    ''' <summary>
    ''' Detects the motor itself: connects, enters passthrough, gets product type and controller
    ''' revision from DetermineMPT, then builds the matching control. Throws CommException when
    ''' either link step fails.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal commManager As CommManager) As MotorControl
        Dim motorControl As MotorControl = Nothing
        Dim mpt As SyvaRa.UserMemory.ProductTypes = SyvaRa.UserMemory.ProductTypes.NONE
        Dim controllerRevision As Short = 0
        Dim actualControllerRevision As Short = 0

        commManager.ClearErrorMessage()

        ' An existing connection is reused. The second Connected check catches a failed attempt.
        If Not commManager.Connected Then
            commManager.ConnectToPI(True, False)
        End If     ' If Not commManager.Connected Then

        If Not commManager.Connected Then
            Throw New ECM_Toolbox_Exception_Lib.CommException("Unable to communicate with Programming Interface Module." & ControlChars.NewLine & ControlChars.NewLine & commManager.ErrorMessage)
        End If     ' If Not commManager.Connected Then

        If Not commManager.PassthroughModeActive Then
            commManager.EnterPIPassthroughMode(True, True)
        End If     ' If Not commManager.PassthroughModeActive Then

        If Not commManager.PassthroughModeActive Then
            Throw New ECM_Toolbox_Exception_Lib.CommException("Unable to establish communications with the motor." & ControlChars.Lf & commManager.ErrorMessage)
        End If     ' If Not commManager.PassthroughModeActive Then

        ' mpt starts as NONE. The value left after this call picks serial or TM control, and the
        ' revision is passed on so the serial path need not ask again.
        commManager.DetermineMPT(mpt, controllerRevision, actualControllerRevision, False)

        ' Create the appropriate type for the identified motor
        If SyvaRa.Globals.IsSerialMotor(mpt) Then
            motorControl = GetSerialMotorControl(commManager, mpt, controllerRevision)
        Else
            ' Non-serial motors are marked identified with the detected type, without asking the
            ' motor for a protocol.
            motorControl = New MotorControlTM(commManager)
            motorControl._isMotorIdentified = True
            motorControl._motorProductType = mpt
        End If     ' If SyvaRa.Globals.IsSerialMotor(mpt) Then


        Return motorControl
    End Function     ' Function CreateInstance()

    ''' <summary>
    ''' With a known type no detection runs, and NONE falls back to full detection. The serial path
    ''' gets -1 as its revision, which forces a revision request to the motor.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal commManager As CommManager, ByVal mpt As SyvaRa.UserMemory.ProductTypes) As MotorControl
        Dim motorControl As MotorControl = Nothing

        If mpt = SyvaRa.UserMemory.ProductTypes.NONE Then
            Return CreateInstance(commManager)
        End If

        motorControl = Nothing

        If SyvaRa.Globals.IsSerialMotor(mpt) Then
            motorControl = GetSerialMotorControl(commManager, mpt, -1)
        Else
            motorControl = New MotorControlTM(commManager)
            motorControl._isMotorIdentified = True
            motorControl._motorProductType = mpt
        End If     ' If SyvaRa.Globals.IsSerialMotor(mpt) Then

        ' The base Initialize does nothing and returns True. Subclasses may override it.
        motorControl.Initialize()

        Return motorControl
    End Function     ' Function CreateInstance()

    ''' <summary>
    ''' Builds the protocol-specific control for a serial motor. An active connection and
    ''' passthrough mode are reused; otherwise they are set up using the ECMPump fluid-type rule.
    ''' Failure of either step throws CommException.
    ''' </summary>
    Private Shared Function GetSerialMotorControl(ByVal commMgr As CommManager, ByVal mpt As SyvaRa.UserMemory.ProductTypes, Optional ByVal contRev As Short = -1) As MotorControl
        Dim retVal As MotorControl = Nothing

        Dim mptFluidType As Boolean = False
        If mpt = ProductTypes.ECMPump Then
            mptFluidType = True
        End If

        With commMgr
            .ClearErrorMessage()

            If Not .Connected Then
                .ConnectToPI(True, mptFluidType)
            End If     ' If Not .Connected Then

            If Not .Connected Then
                Throw New ECM_Toolbox_Exception_Lib.CommException("Unable to communicate with Programming Interface Module." & ControlChars.NewLine & ControlChars.NewLine & .ErrorMessage)
            End If     ' If Not .Connected Then

            If Not .PassthroughModeActive Then
                .EnterPIPassthroughMode(False, mptFluidType)
            End If     ' If Not .PassthroughModeActive Then

            If Not .PassthroughModeActive Then
                Throw New ECM_Toolbox_Exception_Lib.CommException("Unable to establish communications with the motor." & ControlChars.Lf & .ErrorMessage)
            End If     ' If Not .PassthroughModeActive Then

            ' Waits 1.2 s after passthrough is confirmed and before the first protocol request to
            ' the motor.
            Thread.Sleep(1200)

            ' If the motor is a serial motor, identify the appropriate ProtocolVersion
            Select Case .RequestCommunicationProtocolVersion(0)
                ' The memory map type the motor reports selects the class. Any other answer gets
                ' MotorControlTM.
                Case SyvaRa.UserMemory.MemoryMapTypes.ECM1
                    retVal = New MotorControlV1(commMgr)
                Case SyvaRa.UserMemory.MemoryMapTypes.ECM2
                    retVal = New MotorControlV2(commMgr)
                Case SyvaRa.UserMemory.MemoryMapTypes.ECM2_5
                    retVal = New MotorControlClimateTalk(commMgr)
                Case Else
                    ' Shouldn't ever reach here, but for TM if we do...
                    retVal = New MotorControlTM(commMgr)
            End Select     ' Select Case .RequestCommunicationProtocolVersion(0)

            '---------------------------------------
            ' Set rpmType of generated MotorControl
            '---------------------------------------
            If contRev < 0 Then
                ' A negative revision means unknown. It is then requested through the new object,
                ' so the request uses that object's protocol.
                contRev = CType(retVal.RequestControllerRevision, Short)
            End If     ' If contRev < 0 Then
            ' The product type comes from the revision. The mpt argument only chooses the
            ' fluid-type flag.
            retVal._motorProductType = .DetermineMPTFromRev(contRev)

            ' ECM5 is reported as ECM1.
            If retVal._motorProductType = SyvaRa.UserMemory.ProductTypes.ECM_5_0 Then
                retVal._motorProductType = SyvaRa.UserMemory.ProductTypes.ECM_1_0
            End If

            ' Identified means the revision mapped to a type other than NONE.
            If Not retVal.MotorProductType = ProductTypes.NONE Then
                retVal._isMotorIdentified = True
            Else
                retVal._isMotorIdentified = False
            End If     ' If Not retVal.MotorProductType = ProductTypes.NONE Then

            retVal._is2P5Motor = False     ' The rpmType may not be changed to ECM2P5, do not support that mpt
        End With     ' With commMgr

        Return retVal
    End Function     ' Private Shared Function GetSerialMotorControl() As MotorControl

    ''' <summary>
    ''' Leaves the manager as Nothing. Intended for derived types.
    ''' </summary>
    Protected Sub New()
    End Sub     ' Protected Sub New()

    Public Sub New(ByVal commMgr As CommManager)
        Me._commManager = commMgr
    End Sub     ' Sub New()

    Public Overridable Function Initialize() As Boolean
        Return True
    End Function     ' Public Overridable Function Initialize() As Boolean

    Public ReadOnly Property MotorProductType() As SyvaRa.UserMemory.ProductTypes
        Get
            Return _motorProductType
        End Get
    End Property     ' Public ReadOnly Property MotorProductType() As SyvaRa.UserMemory.ProductTypes

    Public ReadOnly Property IsMotorIdentified() As Boolean
        Get
            Return _isMotorIdentified
        End Get
    End Property     ' Public ReadOnly Property IsMotorIdentified() As Boolean

    Public ReadOnly Property Is2P5Motor() As Boolean
        Get
            Return _is2P5Motor
        End Get
    End Property     ' Public ReadOnly Property Is2P5Motor() As Boolean

    Public Overridable ReadOnly Property Protocol() As CommManager.MotorProtocols
        Get
            Return CommManager.MotorProtocols.NONE
        End Get
    End Property     ' Public Overridable ReadOnly Property Protocol() As CommManager.MotorProtocols

    Public ReadOnly Property CommMgr() As CommManager
        Get
            Return _commManager
        End Get
    End Property     ' Public ReadOnly Property CommMgr() As CommManager
    Public Overridable Function IsRBCECMMotor(ByVal txtControlRev As String, ByVal txtSerialNum As String, ByVal txtControlType As String) As Boolean
        Return False
    End Function
    Public Overridable Function RequestMotorProgramVersion() As Integer
        Return 0
    End Function
    Public Overridable Function StartMotor() As Boolean
        Return Nothing

    End Function     ' Public Overridable Function StartMotor() As Boolean

    Public Overridable Function StopMotor() As Boolean
        Return Nothing

    End Function     ' Public Overridable Function StopMotor() As Boolean

    Public Overridable Function SetBrake(ByVal Brake As CommManager.BrakeSetting) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetBrake(ByVal Brake As CommManager.BrakeSetting) As Boolean

    Public Overridable Function SetRotation(ByVal Rotation As CommManager.RotDirs) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetRotation(ByVal Rotation As CommManager.RotDirs) As Boolean

    Public Overridable Function SetCutbackSlope(ByVal Slope As CommManager.PercentCutBackSlope) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetCutbackSlope(ByVal Slope As CommManager.PercentCutBackSlope) As Boolean

    Public Overridable Function SetMaxAirFlow(ByVal MaxAirFlow As Short) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetMaxAirFlow(ByVal MaxAirFlow As Short) As Boolean

    Public Overridable Function SetCutbackSpeed(ByVal CutbackSpeed As Integer) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetCutbackSpeed(ByVal CutbackSpeed As Integer) As Boolean

    Public Overridable Function SetSlewRate(ByVal Slewvalue As CommManager.Slewrate) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetSlewRate(ByVal Slewvalue As CommManager.Slewrate) As Boolean

    Public Overridable Function SetBlowerConstants(ByVal A1 As Double, ByVal A2 As Double, ByVal A3 As Double, ByVal A4 As Double) As Boolean
        Return Nothing

    End Function     ' Public Sub SetBlowerConstants()
    Public Overridable Function SetBlowerConstants(ByVal K0 As Single, ByVal K1 As Single, ByVal K2 As Single, ByVal K3 As Single, ByVal K4 As Single, ByVal K5 As Single, ByVal K6 As Single, ByVal Mpt As String) As Boolean
        Return Nothing

    End Function     ' Public Sub SetBlowerConstants()
    Public Overridable Function SetSpeedLoopConstants(ByVal KP As Byte, ByVal KI As Byte, ByVal KD As Byte) As Boolean
        Return Nothing

    End Function     ' Public Sub SetSpeedLoopConstants()

    Public Overridable Function SetSpeedDemand(ByVal RPM As Single) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetSpeedDemand(ByVal RPM As Single) As Boolean

    Public Overridable Function SetTorqueDemand(ByVal PercentMaxTorque As Single) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetTorqueDemand(ByVal PercentMaxTorque As Single) As Boolean

    Public Overridable Function SetAirFlowDemand(ByVal CFMValue As Short) As Boolean
        Return Nothing

    End Function     ' Public Overridable Function SetAirFlowDemand(ByVal CFMValue As Short) As Boolean

    Public Overridable Function RequestSpeed() As Integer
        Return Nothing

    End Function     ' Public Overridable Function RequestSpeed() As Integer

    Public Overridable Function RequestControllerRevision() As Integer
        Return Nothing

    End Function     ' Public Overridable Function RequestControllerRevision() As Integer

    Public Overridable Function RequestControllerType() As Integer
        Return Nothing

    End Function     ' Public Overridable Function RequestControllerType() As Integer

    Public Overridable Function RequestStatus() As Integer
        Return Nothing

    End Function     ' Public Overridable Function RequestStatus() As Integer

    Public Overridable Function RequestHistory() As Integer
        Return Nothing

    End Function     ' Public Function RequestHistory() As Integer

    Public Overridable Function RequestTorque() As Single
        Return Nothing

    End Function     ' Public Overridable Function RequestTorque() As Single

    ''' <summary>
    ''' The default serial number is the string "0".
    ''' </summary>
    Public Overridable Function RequestSerialNumber() As String
        Return "0"

    End Function     ' Public Overridable Function RequestSerialNumber() As String

    Public Overridable Function RequestTemperature() As Single
        Return Nothing

    End Function     ' Public Overridable Function RequestTemperature() As Single

    Public Overridable Function RequestVoltage() As Single
        Return Nothing

    End Function     ' Public Overridable Function RequestVoltage() As Single

    ''' <summary>
    ''' Returns an empty readings object rather than Nothing, so callers can read it without a null
    ''' check.
    ''' </summary>
    Public Overridable Function RequestMultReadings() As CommManager.MultipleReadings
        Return New CommManager.MultipleReadings()

    End Function     ' Public Overridable Function RequestMultReadings() As CommManager.MultipleReadings

    ''' <summary>
    ''' Normalizes a page to 16 bytes. A shorter array is padded with zeros; for example, a 10-byte
    ''' array sends bytes 10-15 as 0. Bytes past index 15 are not sent. ReDim Preserve replaces only
    ''' this ByVal reference, so the caller's array keeps its length. A Nothing array throws at
    ''' GetLength.
    ''' </summary>
    Public Overridable Function StoreProfileInBufferPage(ByVal ByteData() As Byte, Optional ByVal device_Addr As Byte = 0) As Boolean
        Dim retError As Boolean = Nothing


        Dim length3 As Short = System.Convert.ToInt16(ByteData.GetLength(0))
        If length3 < 16 Then
            ReDim Preserve ByteData(15)
            For i As Short = length3 To 15
                ByteData(i) = 0
            Next
        End If
        ' Goes to the 16-byte overload, which a protocol subclass overrides to do the store. The
        ' base overload returns False.
        retError = Me.StoreProfileInBufferPage(ByteData(0), ByteData(1), ByteData(2), ByteData(3), ByteData(4), ByteData(5), ByteData(6), ByteData(7), ByteData(8), ByteData(9), ByteData(10), ByteData(11), ByteData(12), ByteData(13), ByteData(14), ByteData(15), device_Addr)

        Return retError

    End Function     ' Public Overridable Function StoreProfileInBufferPage(ByVal ByteData() As Byte) As Boolean

    Public Overridable Function StoreProfileInBufferPage(ByVal Bt0 As Byte, ByVal Bt1 As Byte, ByVal Bt2 As Byte, ByVal Bt3 As Byte, ByVal Bt4 As Byte, ByVal Bt5 As Byte, ByVal Bt6 As Byte, ByVal Bt7 As Byte, ByVal Bt8 As Byte, ByVal Bt9 As Byte, ByVal Bt10 As Byte, ByVal Bt11 As Byte, ByVal Bt12 As Byte, ByVal Bt13 As Byte, ByVal Bt14 As Byte, ByVal Bt15 As Byte, Optional ByVal device_Addr As Byte = 0) As Boolean
        ' Store data into profile buffer Page
        Return Nothing
    End Function     ' Public Overridable Function StoreProfileInBufferPage(ByVal Bt0 As Byte, ByVal Bt1 As Byte, ByVal Bt2 As Byte, ByVal Bt3 As Byte, ByVal Bt4 As Byte, ByVal Bt5 As Byte, ByVal Bt6 As Byte, ByVal Bt7 As Byte, ByVal Bt8 As Byte, ByVal Bt9 As Byte, ByVal Bt10 As Byte, ByVal Bt11 As Byte, ByVal Bt12 As Byte, ByVal Bt13 As Byte, ByVal Bt14 As Byte, ByVal Bt15 As Byte) As Boolean

    Public Overridable Function LoadAndExecuteProfile(ByVal ProfileNumber As Byte, Optional ByVal device_addr As Byte = 0) As Boolean
        ' Load and Execute Profile:
        Return Nothing
    End Function     ' Public Overridable Function LoadAndExecuteProfile(ByVal ProfileNumber As Byte) As Boolean

    Public Overridable Function ExecuteScriptCommand(Optional ByVal device_Addr As Byte = 0) As Boolean
        ' Performs the next scripted command (M3 -- Next Step).
        Return Nothing
    End Function     ' Public Overridable Function ExecuteScriptCommand() As Boolean

    Public Overridable Function EnumerateMotors(Optional ByVal ExpectedNumberOfMotors As Short = 1, Optional ByVal UpperLimit As Short = 254) As SyvaRa.MotorCollection
        Return Nothing
    End Function     ' Public Overridable Function EnumerateMotors() As SyvaRa.MotorCollection

    Public Overridable Function PingMotor(ByRef Mtr As SyvaRa.Motor) As Boolean

        Return Nothing
    End Function     ' Public Overridable Function PingMotor(ByRef Mtr As SyvaRa.Motor) As Boolean

    Public Overridable Function SetAddress(ByVal OldAddress As Short, ByVal NewAddress As Short) As Boolean

        Return Nothing
    End Function     ' Public Overridable Function SetAddress(ByVal OldAddress As Short, ByVal NewAddress As Short) As Boolean

    Public Overridable Function SetAddressConditional(ByVal OldAddress As Short, ByVal NewAddress As Short) As Boolean
        Return Nothing
    End Function     ' Public Overridable Function SetAddressConditional(ByVal OldAddress As Short, ByVal NewAddress As Short) As Boolean

    Public Overridable Function ReAddressMotor(ByVal OldAddress As Short) As Boolean
        Return Nothing
    End Function     ' Public Overridable Function ReAddressMotor(ByVal OldAddress As Short) As Boolean
    '* * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * *
    ' DESCRIPTION:  Sets the pulse time scale factor in motor memory.
    '
    '       INPUTS: ScaleFactor of 0 to 255 corresponds to x8 (-3 dB) to x32 (nominal) to x128 (+12 dB)
    '
    '      RETURNS: Success of operation
    '
    '* * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * *
    Public Overridable Function SetPulseTimeScale(ByVal TimeScale As Byte, Optional ByVal device_addr As Byte = 0) As Boolean
        Return Nothing    ' SetPulseTimeScale
    End Function     ' Public Overridable Function SetPulseTimeScale(ByVal TimeScale As Byte) As Boolean

    '* * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * *
    ' DESCRIPTION:  Sets the pulse amplitude scale factor in motor memory.
    '
    '       INPUTS: Scale factor as a percent
    '
    '      RETURNS: Success of operation
    '
    '* * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * *
    Public Overridable Function SetPulseAmplitudeScale(ByVal Scale As Integer, Optional ByVal device_Addr As Byte = 0) As Boolean
        Return Nothing    ' SetPulseAmplitudeScale
    End Function     ' Public Overridable Function SetPulseAmplitudeScale(ByVal Scale As Integer) As Boolean

    Public Overridable Function EnumerateMotorProfiles(Optional ByVal device_Addr As Byte = 0) As Single
        Return Nothing
    End Function    ' EnumerateMotorProfiles

    Public Overridable Function RequestOptPoint() As CommManager.MultipleReadings
        Return New CommManager.MultipleReadings()
    End Function     ' Public Overridable Function RequestOptPoint() As CommManager.MultipleReadings

    Public Overridable Function RequestSoftwareVersion() As Integer
        Return Nothing
    End Function

End Class     ' Public Class MotorControl
