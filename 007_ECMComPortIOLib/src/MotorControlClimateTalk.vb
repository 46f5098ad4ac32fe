''' <summary>
''' Control for motors whose protocol request reports the ECM2_5 memory map. Each override forwards
''' to the matching ClimateTalk request on CommMgr. Start, stop, set and profile commands keep the
''' base defaults of False or 0.
''' </summary>
Public Class MotorControlClimateTalk
    Inherits MotorControl

    ''' <summary>
    ''' Leaves CommMgr as Nothing, so the forwarding members would throw NullReferenceException.
    ''' </summary>
    Protected Sub New()
    End Sub     ' Protected Sub New()

    Public Sub New(ByVal commManager As CommManager)
        MyBase.New(commManager)
    End Sub     ' Sub New()

    Public Overrides ReadOnly Property Protocol() As ECM_ComPort_IO_Lib.CommManager.MotorProtocols
        Get
            Return CommManager.MotorProtocols.ClimateTalk
        End Get
    End Property     ' Public Overrides ReadOnly Property Protocol() As CommManager.MotorProtocols

    Public Overrides Function RequestSpeed() As Integer
        Return CommMgr.RequestSpeedClimateTalk()
    End Function     ' Public Overrides Function RequestSpeed() As Integer

    Public Overrides Function RequestControllerRevision() As Integer
        Return CommMgr.RequestControllerRevisionClimateTalk()
    End Function     ' Public Overrides Function RequestControllerRevision() As Integer

    Public Overrides Function RequestControllerType() As Integer
        Return CommMgr.RequestControllerTypeClimateTalk()
    End Function     ' Public Overrides Function RequestControllerType() As Integer

    Public Overrides Function RequestSerialNumber() As String
        Return CommMgr.RequestSerialNumberClimateTalk()
    End Function     ' Public Overrides Function RequestSerialNumber() As String
    Public Overrides Function IsRBCECMMotor(ByVal txtControlRev As String, ByVal txtSerialNum As String, ByVal txtControlType As String) As Boolean
        Return CommMgr.IsRBCECMMotorClimateTalk(txtControlRev, txtSerialNum, txtControlType)
    End Function
    Public Overrides Function RequestMotorProgramVersion() As Integer
        Return CommMgr.RequestMotorProgramVersionClimateTalk()
    End Function
    Public Overrides Function RequestOptPoint() As CommManager.MultipleReadings
        Return CommMgr.RequestOptPointClimateTalk()
    End Function     ' Public Overrides Function RequestOptPoint() As CommManager.MultipleReadings

    Public Overrides Function RequestSoftwareVersion() As Integer
        Return CommMgr.RequestSoftwareVersionClimateTalk()
    End Function
End Class     ' Public Class MotorControlClimateTalk
