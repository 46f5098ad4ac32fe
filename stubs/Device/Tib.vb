' Stand-in for the TIB and motor: the programming interface (TIB/PI). In command mode it
' answers its own commands; after "r" it passes the bytes through to the motor until the host
' resets it with an RTS pulse. The motors are plugged onto it one at a time.

Friend Class Tib

    Private Const CR As Byte = &HD
    Private Const SW_SENSED As Byte = &H40

    Private ReadOnly m_motors As List(Of Motor)
    Private m_motor As Motor
    Private m_plugged As Integer
    Private ReadOnly m_version As Byte
    Private ReadOnly m_cableConnected As Boolean

    Private m_passthrough As Boolean
    Private m_sammMode As Boolean
    Private m_power As Byte = Asc("0")
    Private m_switches As Byte
    Private m_pwmMode As Byte
    Private m_pwmAmplitude As Byte

    Public Sub New(ByVal motors As List(Of Motor), ByVal version As Byte, ByVal cableConnected As Boolean)
        m_motors = motors
        m_motor = motors(0)
        m_version = version
        m_cableConnected = cableConnected
    End Sub

    Public ReadOnly Property Passthrough As Boolean
        Get
            Return m_passthrough
        End Get
    End Property

    ''' <summary>
    ''' The operator's hand: takes the motor off the interface (it loses power and leaves its
    ''' modes) or, when none is on, plugs the next one on. Returns True when a motor is on.
    ''' </summary>
    Public Function SwapMotor() As Boolean
        If m_motor IsNot Nothing Then
            m_motor.TestMode = False
            m_motor.FlashMode = False
            m_motor.Running = False
            m_motor = Nothing
        Else
            m_plugged = (m_plugged + 1) Mod m_motors.Count
            m_motor = m_motors(m_plugged)
        End If
        Return m_motor IsNot Nothing
    End Function

    ''' <summary>
    ''' The end of the RTS reset pulse: the interface restarts in command mode with its outputs
    ''' off and announces itself with six bytes: "PI ", its version as two digits, CR.
    ''' </summary>
    Public Function Reset() As Byte()
        m_passthrough = False
        m_sammMode = False
        m_power = Asc("0")
        m_switches = 0
        m_pwmMode = 0
        m_pwmAmplitude = 0
        Return Text.Encoding.ASCII.GetBytes("PI " & (m_version Mod 100).ToString("00") & ChrW(CR))
    End Function

    ''' <summary>
    ''' Takes one command (or, in passthrough, one motor frame) from the front of buffer and adds
    ''' its replies. Returns False when buffer holds no complete command yet.
    ''' </summary>
    Public Function Take(ByVal buffer As List(Of Byte), ByVal replies As List(Of Reply)) As Boolean
        If buffer.Count = 0 Then Return False
        If m_passthrough Then Return TakeMotorFrame(buffer, replies)

        Dim need As Integer
        Select Case buffer(0)
            Case Asc("n"), Asc("C")
                need = 2
            Case Asc("P"), Asc("d"), Asc("w")
                need = 3
            Case Asc("N")
                need = 4
            Case Asc("r")
                ' "r" CR for standard passthrough, "r" 01/03 CR for the SAMM modes.
                If buffer.Count < 2 Then Return False
                need = If(buffer(1) = CR, 2, 3)
            Case Else
                ' A command this interface does not serve: dropped up to its CR.
                Dim endAt As Integer = buffer.IndexOf(CR)
                If endAt < 0 Then Return False
                buffer.RemoveRange(0, endAt + 1)
                Return True
        End Select
        If buffer.Count < need Then Return False
        Dim cmd() As Byte = buffer.GetRange(0, need).ToArray()
        buffer.RemoveRange(0, need)
        If cmd(need - 1) <> CR Then Return True

        Select Case cmd(0)
            Case Asc("n")
                replies.Add(New Reply(0, {cmd(0), m_version, CR}))
            Case Asc("P")
                m_power = cmd(1)
                replies.Add(New Reply(0, {cmd(0), m_power, CR}))
            Case Asc("d")
                ' SAMM pin selection; takes effect with the following "r".
            Case Asc("r")
                m_passthrough = True
                m_sammMode = (need = 3)
            Case Asc("w")
                m_switches = cmd(1)
                replies.Add(New Reply(0, {cmd(0), m_switches, CR}))
            Case Asc("N")
                m_pwmMode = cmd(1)
                m_pwmAmplitude = cmd(2)
                replies.Add(New Reply(0, {cmd(0), m_pwmMode, m_pwmAmplitude, CR}))
            Case Asc("C")
                ' The SW line reads back high only when the cable carries the full PWM level.
                Dim sensed As Boolean = m_cableConnected AndAlso m_motor IsNot Nothing AndAlso m_pwmAmplitude = &HFF
                replies.Add(New Reply(0, {cmd(0), m_switches, If(sensed, SW_SENSED, CByte(0)), m_pwmAmplitude, CR}))
        End Select
        Return True
    End Function

    Private Function TakeMotorFrame(ByVal buffer As List(Of Byte), ByVal replies As List(Of Reply)) As Boolean
        ' With no motor on the interface the bytes reach no one.
        If m_motor Is Nothing Then
            buffer.Clear()
            Return True
        End If
        Dim n As Integer = m_motor.FrameLength(buffer)
        If n < 0 Then Return False
        If n = 0 Then
            buffer.RemoveAt(0)
            Return True
        End If
        Dim frame() As Byte = buffer.GetRange(0, n).ToArray()
        buffer.RemoveRange(0, n)
        ' A standard (non-SAMM) motor does not hear the interface in the SAMM modes.
        If Not m_sammMode Then replies.AddRange(m_motor.Handle(frame))
        Return True
    End Function

End Class
