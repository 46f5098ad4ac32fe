' Talks to a programming module, called the TIB here, over one serial port, and through it to a
' motor. The constructors set the port number and init delay, and ConnectToPI detects the port,
' opens it and resets the TIB. The Y, T and e commands then write short byte commands and check
' that the TIB echoes them back. The port object and the connected flag are Shared, so every
' instance drives the same port. Mode flags record what Disconnect must back out of before it
' closes the port. Errors are not thrown: only the first message since the last ClearErrorMessage
' is kept, in ErrorMessage.
Imports System.IO
Imports System.IO.Ports
Imports System.Windows.Forms
Imports ComPortLogControl
Imports SyvaRa
Imports ECM_Toolbox_Exception_Lib
Imports Motors.ApplicationBlocks.ConfigurationManagement

Partial Public Class CommManager
    ''' <summary>
    ''' Shared by all instances, and each constructor closes and replaces it. Creating a second
    ''' CommManager therefore ends the connection the first one had open.
    ''' </summary>
    Private Shared objPort As SerialPort = New SerialPort


    Public Event OnStatus As OnStatusEventHandler

    Public Event OnErrorStatus As OnErrorStatusEventHandler

    Private configInfo As Hashtable

    ''' <summary>
    ''' Both constructors set this to b4800, but ResetTIB sets the port's Baudrate to 2400 itself
    ''' rather than reading this field.
    ''' </summary>
    Private m_baudrate As t_baudrate = t_baudrate.b4800
    Private m_portno As Integer
    ''' <summary>
    ''' This comes from the MTR_INIT_DELAY setting in the default constructor, and is a fixed 300 in
    ''' the port-number constructor.
    ''' </summary>
    Private m_mtrinitdelay As Integer
    Private m_log As ComPortLogControl.ComPortLogControl

    ''' <summary>
    ''' Both constructors set this to ReadyToSend.
    ''' </summary>
    Private comState As cState

    ''' <summary>
    ''' Disconnect uses these three flags to decide which exit steps to run, then clears all of
    ''' them. ResetTIB clears the passthrough and test mode flags on every call.
    ''' </summary>
    Private PIPassthroughModeActive As Boolean = False

    Private Const c_transmit_timeout As Integer = 200 '(ms) Adjust Later
    Private Const c_message_responsetime As Integer = 60 '(ms) Adjust Later

    ''' <summary>
    ''' Upper bound 4096 gives 4097 bytes. Every command reads its reply into this buffer starting
    ''' at index 0, so each reply overwrites the previous one, and callers must inspect it before
    ''' the next command.
    ''' </summary>
    Private RcvBuf(4096) As Byte
    Private TempRcvBuf(4096) As Byte

    ''' <summary>
    ''' These are instance fields, so the count read by one command is overwritten by the next one.
    ''' </summary>
    Private BytesRead As Integer
    Private BytesWritten As Integer

    ''' <summary>
    ''' Shared like objPort. It becomes True only inside ConnectToPI, after ResetTIB succeeds.
    ''' Close, Disconnect and both constructors set it back to False.
    ''' </summary>
    Private Shared m_connected As Boolean

    Private X13TestModeActive As Boolean = False
    Private DataFlashModeActive As Boolean = False

    ''' <summary>
    ''' Empty means no error has been recorded yet. LogErrorMessage only writes here while it is
    ''' empty, so later failures in the same operation never replace the first message.
    ''' </summary>
    Private FirstErrorMessage As String = ""

    Dim ErrLib As New ECMErrorLibraryManager

    ''' <summary>
    ''' Stays 0 until ConnectToPI calls ReportTIBVersion. It is compared with 20 for the SAMM notice
    ''' and with 24 to pick the Y command length, so before a connection the older, shorter Y form
    ''' is used.
    ''' </summary>
    Private tibVersion As Integer = 0
    Private intLowercase_t_Count As Integer = 0

    'Constants
    Private Const VOLTAGE_FACTOR As Double = 0.4012
    ''' <summary>
    ''' Maps each product type to the other types listed with it. Some groups are symmetric, such as
    ''' HoneyBee, BumbleBee and CarpenterBee, which each list the other two. IonGCMPlus and
    ''' SuperBeeEPA appear only as values, never as keys, so indexing the dictionary with them
    ''' throws KeyNotFoundException.
    ''' </summary>
    Private dicMotorReadAllowed As Dictionary(Of SyvaRa.UserMemory.ProductTypes, SyvaRa.UserMemory.ProductTypes())

    ' Motor Software Versions
    Private Const SW_KEYCONST_L As Integer = 15   '1111b INTERNAL constant used during mode return condition
    Private Const SW_KEYCONST_H As Integer = 67


    ''' <summary>
    ''' Builds the product table, upgrades the stored settings when flagged, replaces the shared
    ''' port, fills the port-name cache, and loads the port number and delay from settings.
    ''' </summary>
    Public Sub New()
        ' Dictionary.Add throws on a duplicate key, so each product type can be a key only once.
        ' Both constructors build this identical table.
        dicMotorReadAllowed = New Dictionary(Of SyvaRa.UserMemory.ProductTypes, SyvaRa.UserMemory.ProductTypes())
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.IonGCM, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.SuperBee, UserMemory.ProductTypes.IonGCMPlus, UserMemory.ProductTypes.KilbyBlueBeeEPA, UserMemory.ProductTypes.SuperBeeEPA})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.SuperBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.IonGCM, UserMemory.ProductTypes.KilbyBlueBeeEPA})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.KilbyBlueBeeEPA, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.IonGCM, UserMemory.ProductTypes.SuperBee, UserMemory.ProductTypes.SuperBeeEPA})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.KilbyBlueBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.GnatBee, UserMemory.ProductTypes.SillBee})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.GnatBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.KilbyBlueBee, UserMemory.ProductTypes.SillBee})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.SillBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.KilbyBlueBee, UserMemory.ProductTypes.GnatBee})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.HoneyBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.BumbleBee, UserMemory.ProductTypes.CarpenterBee})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.BumbleBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.HoneyBee, UserMemory.ProductTypes.CarpenterBee})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.CarpenterBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.HoneyBee, UserMemory.ProductTypes.BumbleBee})

        ' This runs only while the flag is True, because the flag is cleared and saved afterwards.
        ' Upgrade pulls in earlier settings values. A port or delay still at 0 after that gets the
        ' defaults COM1 and 300.
        If My.MySettings.Default.UPGRADE_REQUIRED Then
            Try
                ' The result is discarded. The Try makes sure a missing or unreadable
                ' Communications section cannot stop construction.
                Dim configInfo2 As Hashtable = CType(ConfigurationManager.Read("Communications"), Hashtable)
            Catch ex As Exception
                'Do nothing. Keep these lines in the code to upgrade older versions using the macroEnvironment file.
            End Try
            My.MySettings.Default.Upgrade()
            If My.MySettings.Default.MTR_INIT_DELAY = 0 Then
                My.MySettings.Default.MTR_INIT_DELAY = CType(300, Int32)
            End If
            If My.MySettings.Default.COMMPORT = 0 Then
                My.MySettings.Default.COMMPORT = CType(1, Int32)
            End If
            My.MySettings.Default.UPGRADE_REQUIRED = False
            My.MySettings.Default.Save()
        End If

        'Initialize the port object
        m_connected = False
        ' The port is Shared, so an open port left by another instance is closed here before a
        ' fresh object takes its place.
        If objPort IsNot Nothing AndAlso objPort.IsOpen Then objPort.Close()
        objPort = New SerialPort
        ' Clears the receive buffer of the new port object.
        ClearReceiveBuffer()

        ' Fills the shared port-name cache. The returned array is not used here.
        ComPorts()

        ' Taken from the settings after any upgrade above, so a port left at 0 has already become
        ' 1.
        m_portno = My.MySettings.Default.COMMPORT
        m_mtrinitdelay = My.MySettings.Default.MTR_INIT_DELAY
        m_baudrate = t_baudrate.b4800

        'initialize the com state
        comState = cState.ReadyToSend
    End Sub

    ''' <summary>
    ''' Skips the settings upgrade and the port-list load. It uses the given port number and a fixed
    ''' 300 delay.
    ''' </summary>
    Public Sub New(ByVal PortNumber As Integer)

        dicMotorReadAllowed = New Dictionary(Of SyvaRa.UserMemory.ProductTypes, SyvaRa.UserMemory.ProductTypes())
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.IonGCM, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.SuperBee, UserMemory.ProductTypes.IonGCMPlus, UserMemory.ProductTypes.KilbyBlueBeeEPA, UserMemory.ProductTypes.SuperBeeEPA})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.SuperBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.IonGCM, UserMemory.ProductTypes.KilbyBlueBeeEPA})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.KilbyBlueBeeEPA, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.IonGCM, UserMemory.ProductTypes.SuperBee, UserMemory.ProductTypes.SuperBeeEPA})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.KilbyBlueBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.GnatBee, UserMemory.ProductTypes.SillBee})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.GnatBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.KilbyBlueBee, UserMemory.ProductTypes.SillBee})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.SillBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.KilbyBlueBee, UserMemory.ProductTypes.GnatBee})

        dicMotorReadAllowed.Add(UserMemory.ProductTypes.HoneyBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.BumbleBee, UserMemory.ProductTypes.CarpenterBee})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.BumbleBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.HoneyBee, UserMemory.ProductTypes.CarpenterBee})
        dicMotorReadAllowed.Add(UserMemory.ProductTypes.CarpenterBee, New SyvaRa.UserMemory.ProductTypes() {UserMemory.ProductTypes.HoneyBee, UserMemory.ProductTypes.BumbleBee})

        'Initialize the port object
        m_connected = False
        If objPort IsNot Nothing AndAlso objPort.IsOpen Then objPort.Close()
        ' Like the default constructor, this replaces the port used by every other instance.
        objPort = New SerialPort
        ClearReceiveBuffer()

        m_portno = PortNumber
        m_mtrinitdelay = 300
        m_baudrate = t_baudrate.b4800

        'initialize the com state
        comState = cState.ReadyToSend

    End Sub

    ''' <summary>
    ''' Maps a ComErr code to user-facing text. For none it returns an empty string, which
    ''' ClearErrorMessage and LogErrorMessage rely on as the "no error yet" marker. Codes without a
    ''' case fall through to Else, which appends the enum member name from ToString. The
    ''' open-failure text reads m_portno at call time: with m_portno 3 it reads "Unable to open COM3
    ''' for requested operation."
    ''' </summary>
    Public Function ErrString(ByVal errCode As ComErr) As String
        Select Case errCode
            Case ComErr.none
                Return ""
            Case ComErr.comport_invalid_failure
                Return "Invalid COM port selected. Select a valid port from Setting menu."
            Case ComErr.comport_open_failure
                Return "Unable to open COM" & m_portno.ToString & " for requested operation."
            Case ComErr.tib_init_failure
                Return "Unable to communicate with the Programming Module after attempting to reboot module."
            Case ComErr.enter_test_mode_failure
                Return "Motor failed to respond correctly when attempting to enter Test Mode."
            Case ComErr.read_firmware_failure
                Return "Failed to get appropriate response when fetching controller firmware version information."
            Case ComErr.read_user_memory_failure
                Return "Failed to get appropriate response when reading user memory."
            Case ComErr.read_secondary_user_memory_failure
                Return "Failed to get appropriate response when reading secondary user memory."
            Case ComErr.write_secondary_user_memory_failure
                Return "Failed to get appropriate response when writing to secondary user memory."
            Case ComErr.stop_motor_failure
                Return "Failed to get appropriate response when attempting to stop the motor."
            Case ComErr.start_motor_failure
                Return "Failed to get appropriate response when attempting to start the motor."
            Case ComErr.request_speed_failure
                Return "Failed to get appropriate response when attempting to determine the speed of the motor."
            Case ComErr.request_checksum_failure
                Return "Failed to get appropriate response when attempting to verify the checksums in the motor."
            Case ComErr.enter_data_flash_failure
                Return "Failed to get appropriate response when attempting to enter programming mode for user memory."
            Case ComErr.exit_data_flash_failure
                Return "Failed to get appropriate response when attempting to exit programming mode."
            Case ComErr.erase_data_flash_failure
                Return "Failed to get appropriate response when attempting to erase user memory."
            Case ComErr.write_firmware_failure
                Return "Failed to get appropriate response when writing data to user memory."
            Case ComErr.flash_sequencing_failure
                Return "Flash Erase/Write Mode Not Active. Unable to Execute Erase Command"
            Case ComErr.opto_test_failure
                Return "Failed opto test."
            Case ComErr.checksum_error
                Return "Checksums read from motor were incorrect."
            Case ComErr.motor_program_version_failure
                Return "Failed to get appropriate response when attempting to get motor program version."
            Case ComErr.set_rotation_failure
                Return "Failed to get appropriate response when attempting to set rotation."
            Case ComErr.set_cutback_speed_failure
                Return "Failed to get appropriate response when attempting to set cutback speed."
            Case ComErr.set_cutback_slope_failure
                Return "Failed to get appropriate response when attempting to set cutback slope."
            Case ComErr.set_max_air_flow_failure
                Return "Failed to get appropriate response when attempting to set max air flow."
            Case ComErr.set_slew_rate_failure
                Return "Failed to get appropriate response when attempting to set slew rate."
            Case ComErr.set_blower_constants_failure
                Return "Failed to get appropriate response when attempting to set blower constants."
            Case ComErr.set_speed_demand_failure
                Return "Failed to get appropriate response when attempting to set speed demand."
            Case ComErr.set_torque_demand_failure
                Return "Failed to get appropriate response when attempting to set torque demand."
            Case ComErr.set_airflow_demand_failure
                Return "Failed to get appropriate response when attempting to set air flow demand."
            Case ComErr.request_controller_revision_failure
                Return "Failed to get appropriate response when attempting to determine the controller revision."
            Case ComErr.request_controller_type_failure
                Return "Failed to get appropriate response when attempting to determine the controller type."
            Case ComErr.request_demand_failure
                Return "Failed to get appropriate response when attempting to get the motor demand value."
            Case ComErr.request_horsepower_failure
                Return "Failed to get appropriate response when attempting to determine the motor horsepower."
            Case ComErr.request_protocol_version_failure
                Return "Failed to get appropriate response when attempting to determine the protocol version."
            Case ComErr.request_multiple_readings
                Return "Failed to get appropriate response when attempting to read motor data."
            Case ComErr.request_status_failure
                Return "Failed to get appropriate response when attempting to determine the motor status."
            Case ComErr.request_history_failure
                Return "Failed to get appropriate response when attempting to determine the motor history."
            Case ComErr.request_torque_failure
                Return "Failed to get appropriate response when attempting to determine the motor torque."
            Case ComErr.request_serial_number_failure
                Return "Failed to get appropriate response when attempting to determine the serial number."
            Case ComErr.request_voltage_failure
                Return "Failed to get appropriate response when attempting to determine the voltage."
            Case ComErr.motor_airflow_mode_failure
                Return "Failed to get appropriate response when attempting to change motor to airflow mode."
            Case ComErr.motor_speed_mode_failure
                Return "Failed to get appropriate response when attempting to change motor to speed mode."
            Case ComErr.motor_torque_mode_failure
                Return "Failed to get appropriate response when attempting to change motor to torque mode."
            Case ComErr.zalvolor_motor_validation_failure
                Return "Failed to validate motor is a genuine ZALVOLOR motor."
            Case ComErr.request_software_version_failure
                Return "Failed to get software version of the motor"
            Case ComErr.request_temperature_failure
                Return "Failed to get appropriate response when attempting to determine the temperature."
            Case ComErr.store_profile_in_buffer_failure
                Return "Failed to get appropriate response when attempting to store profile commands within the buffer."
            Case ComErr.execute_buffer_failure
                Return "Failed to get appropriate response when attempting to execute buffer."
            Case ComErr.load_and_execute_profile_failure
                Return "Failed to get appropriate response when attempting to load and execute profile."
            Case ComErr.request_controller_revision_and_type_failure
                Return "Failed to get appropriate response when attempting to determine the controller revision and type."
            Case ComErr.disable_test_mode_failure
                Return "Failed to get appropriate response when attempting to disable the Test Mode Flag."
            Case ComErr.go_failure
                Return "Failed to get appropriate response when attempting to send Go command."
            Case ComErr.comport_purge_failure
                Return "Failed to Purge Port I/O buffer."
            Case Else
                Return "Unknown Communications Error - " & errCode.ToString
        End Select
    End Function

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return FirstErrorMessage
        End Get
    End Property

    Public Sub ClearErrorMessage()
        ' Resetting to empty lets the next LogErrorMessage record a new first error.
        FirstErrorMessage = ErrString(CommManager.ComErr.none)
    End Sub

    ''' <summary>
    ''' Turns the code into text only while no message is stored.
    ''' </summary>
    Private Sub LogErrorMessage(ByVal errCode As ComErr)
        'Just log the first error
        If FirstErrorMessage = "" Then
            FirstErrorMessage = ErrString(errCode)
        End If
    End Sub

    ''' <summary>
    ''' Reports 0 until ConnectToPI has connected at least once.
    ''' </summary>
    Public ReadOnly Property TIB_Version() As Integer
        Get
            Return tibVersion
        End Get
    End Property

    ''' <summary>
    ''' Shared cache of port names used by every instance.
    ''' </summary>
    Private Shared PortList() As String
    ''' <summary>
    ''' Returns the sorted port names, using the cached array when it has entries. ForceComPortsLoad
    ''' empties the shared cache for all callers.
    ''' </summary>
    Public Shared Function ComPorts(Optional ForceComPortsLoad As Boolean = False) As String()
        'returns an array of strings containing serial ports that exist in the system
        'On first call to this function we create an array and sort it. Subsequent
        'calls will return the initialized array unless the array is empty.  If the array
        'is empty we create a new list for the current system.  This will allow us to 
        'handle procesor firestarter cards that register com ports after boot
        If ForceComPortsLoad Then
            PortList = Nothing
        End If

        If (Not IsNothing(PortList)) AndAlso (PortList.Count > 0) Then
            Return (PortList)
        Else
            PortList = SerialPort.GetPortNames
            ' Sorted with ComPortComparer, so callers get the order that comparer defines rather
            ' than the order GetPortNames returns.
            Array.Sort(PortList, New ComPortComparer)
            Return (PortList)
        End If
    End Function

    ''' <summary>
    ''' Runs a full ConnectToPI, with up to three attempts, and on success disconnects straight
    ''' away. Any existing connection is therefore ended, and the port is closed when this returns
    ''' True. The result only shows whether ResetTIB got its 6-byte reply.
    ''' </summary>
    Public Function TestPort() As Boolean
        'trys to detect a TIB connected to the selected port

        Call Me.ConnectToPI()
        If Connected Then
            Disconnect()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The new number is only stored. It takes effect at the next ConnectToPI, which detects and
    ''' opens m_portno.
    ''' </summary>
    Public Property PortNo() As Integer
        Get
            Dim ret As Integer
            ret = m_portno
            Return (ret)
        End Get
        Set(ByVal Value As Integer)
            'set the  port number.  First close any existing connection
            If Connected Then
                Disconnect()
            End If
            m_portno = Value
            ' Closes a port that is open while Connected is False. ConnectToPI leaves the port in
            ' that state when ResetTIB returns False without throwing.
            If objPort.IsOpen() Then
                If Connected Then
                    Disconnect()
                End If
                objPort.Close()
            End If
        End Set
    End Property

    Public ReadOnly Property Connected() As Boolean
        Get
            Return (m_connected)
        End Get
    End Property

    ''' <summary>
    ''' True while the motor is reached through the TIB in passthrough mode.
    ''' </summary>
    Public ReadOnly Property PassthroughModeActive() As Boolean
        Get
            Return PIPassthroughModeActive
        End Get
    End Property

    Public ReadOnly Property TestModeActive() As Boolean
        Get
            Return X13TestModeActive
        End Get
    End Property

    ''' <summary>
    ''' Makes up to three connect attempts, or one when Retry is False. Each attempt detects the
    ''' port, opens it if it is closed, and resets the TIB. Success sets Connected, reads the TIB
    ''' version and leaves the loop. An exception disconnects, so the next attempt reopens the port.
    ''' A ResetTIB that returns False without throwing leaves the port open, and the next attempt
    ''' reuses it. Error messages are logged only on the last attempt.
    ''' </summary>
    Public Sub ConnectToPI(Optional ByVal Retry As Boolean = True, Optional ByVal bolIsSAMM As Boolean = False)
        Dim nTries As Integer = 3
        ' Keeps the SAMM notice to one showing per call.
        Dim bolNotifyModeSelection As Boolean = False
        If Not Retry Then
            nTries = 1
        End If

        'attempt to connect
        For index As Short = 0 To nTries - 1
            If objPort.DetectPort(Convert.ToInt16(m_portno)) Then
                Try
                    If Not objPort.IsOpen Then objPort.Open(Convert.ToInt16(m_portno))
                    Try
                        If ResetTIB() Then
                            m_connected = True
                            ' If this throws, the inner Catch runs Disconnect, which clears the
                            ' Connected flag set just above.
                            tibVersion = ReportTIBVersion()
                            'Issue Notification if needed
                            'Inverted Rx/Tx is not supported in the TIB for version 19 or older
                            If bolNotifyModeSelection = False And bolIsSAMM = True AndAlso tibVersion < 20 Then
                                bolNotifyModeSelection = True
                                MessageBox.Show("The Programming Interface doesn't support communication mode: Inverted Rx/Tx (SAMM 3 pin). Please upgrade the Programming Interface if this mode is needed. Communication mode has been set to standard mode.")
                            End If
                            'Success! Kick out of loop and exit
                            Exit For
                        End If
                    Catch ex As Exception
                        'eat the exceptions, but log a message
                        If index = nTries - 1 Then LogErrorMessage(ComErr.tib_init_failure) 'Only show message on last failure
                        'close the coms
                        Disconnect()
                    End Try
                Catch ex As Exception
                    'Eat the exception and return false
                    If index = nTries - 1 Then LogErrorMessage(ComErr.comport_open_failure)
                    Disconnect()
                End Try
            Else
                ' The port was not detected. The last attempt logs comport_invalid_failure.
                If index = nTries - 1 Then LogErrorMessage(ComErr.comport_invalid_failure)
                Disconnect()
            End If
        Next index


    End Sub

    Public Sub Reset_Lowercase_t_Command()
        intLowercase_t_Count = 0
    End Sub

    ''' <summary>
    ''' Shared, so it closes the port for every instance. It sends no exit commands and leaves the
    ''' mode flags unchanged, unlike Disconnect.
    ''' </summary>
    Public Shared Sub Close()
        If objPort.IsOpen Then objPort.Close()
        m_connected = False
    End Sub

    ''' <summary>
    ''' Leaves data flash mode, then test mode, then resets the TIB for passthrough, and then closes
    ''' the port. ForceExits runs all three steps whatever the flags say. Data flash exit has its
    ''' own Try, so its failure never blocks the others. Test mode exit and the reset share one Try,
    ''' so an exception in the exit skips the reset. All exceptions are swallowed, so the port is
    ''' always closed and the state cleared.
    ''' </summary>
    Public Sub Disconnect(Optional ByVal ForceExits As Boolean = False)

        '1/30/09 - add check for test modes
        'changed to skip executing these commands when the
        'programming module (TIB) is not connected.
        'ref - A-734 5503 0490-002.log 

        Try
            If (Me.DataFlashModeActive Or ForceExits = True) Then
                ExitDataFlashMode(True)
            End If
        Catch ex As Exception

        End Try

        Try
            'check for testmode and exit if necessary
            If (Me.X13TestModeActive Or ForceExits = True) Then
                ExitX13TestMode()
            End If

            'check for passthrough and reset TIB if necessary.
            If (Me.PIPassthroughModeActive Or ForceExits = True) Then
                ' ResetTIB returns False without touching the port if it is already closed.
                ResetTIB()
            End If
        Catch ex As Exception

        End Try

        'close the port
        If objPort.IsOpen Then objPort.Close()

        ''reset connected status
        m_connected = False
        ' These flags are cleared even when the exit commands above failed.
        PIPassthroughModeActive = False
        X13TestModeActive = False
        DataFlashModeActive = False

    End Sub

    ''' <summary>
    ''' Resets the TIB by switching the port to 2400 baud and toggling DTR and RTS. It then expects
    ''' exactly 6 reply bytes and makes up to three attempts. Each attempt sleeps 100+10+100+100 =
    ''' 310 ms before reading, so three failures cost at least 930 ms. The flags are cleared before
    ''' the port check, so a closed port still drops passthrough and test mode.
    ''' </summary>
    Public Function ResetTIB() As Boolean
        PIPassthroughModeActive = False
        X13TestModeActive = False

        ' A closed port returns False at once. No error is logged and no attempt is made.
        If Not objPort.IsOpen Then Return (False)

        'attempt to connect with the port
        For index As Short = 0 To 2
            With objPort
                .Baudrate = 2400

                'clear the com input buffer
                ClearReceiveBuffer()
                Threading.Thread.Sleep(100)
                .DTROn()
                Threading.Thread.Sleep(10)
                .RTSOn()
                Threading.Thread.Sleep(100)
                .RTSOff()
                Threading.Thread.Sleep(100)

                'read the com port response of 'PI'<cr>
                BytesRead = .Read(RcvBuf, 6, 0)
                ' Any count other than 6 counts as a failure, whether fewer or more bytes arrived.
                ' Only the third failure logs tib_init_failure.
                If (BytesRead <> 6) Then
                    If index = 2 Then LogErrorMessage(ComErr.tib_init_failure)
                Else
                    Threading.Thread.Sleep(100)
                    'clear the receive buffer to remove the 'PI' <cr> response
                    ClearReceiveBuffer()
                    Return (True)
                End If
            End With
        Next index
        Return False
    End Function

    ''' <summary>
    ''' Sends a three-byte command. A reply counts as success only when exactly 3 bytes come back
    ''' and the first two match what was sent; the last byte is not compared. This is the only TIB
    ''' command here that connects on its own when the port is closed.
    ''' </summary>
    Public Function TurnOnTIB24VacOutput() As Boolean
        'Special command for TIB. This command turns on the DC output to 12v
        'with the max current draw boosted up to 750mA. This mode only works with
        'pic_rev_dx/Firmware M8_10 and higher. tibVersion set at initial Com Connect
        Dim Command() As Byte = {80, 49, 13}

        ClearReceiveBuffer()
        ' ConnectToPI makes up to three attempts and resets the TIB, which also clears the receive
        ' buffer again.
        If Not objPort.IsOpen Then Call ConnectToPI()
        With objPort
            Log(ComPortLogControl.ComPortLogControl.LogClass.transmission, "TIB P1 (Set 24v On) Command:", Command, Convert.ToInt16(Command.Length), ComPortLogControl.ComPortLogControl.CommandType.tib_turn_on_24v)
            objPort.Write(Command, 3)
            ' A fixed 100 ms pause gives the TIB time to echo before the read. The Y, T and e
            ' commands below use the same pattern.
            Threading.Thread.Sleep(100)
            BytesRead = .Read(RcvBuf, 3, 0)
            Log(ComPortLogControl.ComPortLogControl.LogClass.receive, "Response:", RcvBuf, Convert.ToInt16(BytesRead), ComPortLogControl.ComPortLogControl.CommandType.tib_turn_on_24v)
            'make sure we got a response of 'P('1'/'0')<cr>
            If BytesRead <> 3 OrElse RcvBuf(0) <> Command(0) OrElse RcvBuf(1) <> Command(1) Then
                Return (False)
            End If
        End With
        Return (True)
    End Function

    ''' <summary>
    ''' Mirrors TurnOnTIB24VacOutput, but does not connect first, so it needs a port that is already
    ''' open.
    ''' </summary>
    Public Function TurnOffTIB24VacOutput() As Boolean
        'Special command for TIB. This command turns off the DC output to 12v
        'with the max current draw boosted up to 750mA. This mode only works with
        'pic_rev_dx/Firmware M8_10 and higher. tibVersion set at initial Com Connect
        Dim Command() As Byte = {80, 48, 13}

        ClearReceiveBuffer()
        With objPort
            Log(ComPortLogControl.ComPortLogControl.LogClass.transmission, "TIB P0 (Set 24v Off) Command:", Command, Convert.ToInt16(Command.Length), ComPortLogControl.ComPortLogControl.CommandType.tib_turn_on_24v)
            objPort.Write(Command, 3)
            Threading.Thread.Sleep(100)
            BytesRead = .Read(RcvBuf, 3, 0)
            Log(ComPortLogControl.ComPortLogControl.LogClass.receive, "Response:", RcvBuf, Convert.ToInt16(BytesRead), ComPortLogControl.ComPortLogControl.CommandType.tib_turn_on_24v)
            'make sure we got a response of 'P('1'/'0')<cr>
            If BytesRead <> 3 OrElse RcvBuf(0) <> Command(0) OrElse RcvBuf(1) <> Command(1) Then
                Return (False)
            End If
        End With
        Return (True)
    End Function

    ''' <summary>
    ''' Before sending, it calls SetTIBPositiveMaxVolts and waits 100 ms. TIB version 24 and above
    ''' gets a 4-byte command, and older versions a 3-byte one. The expected reply length equals the
    ''' command length, but only the first two bytes are compared. Example: SignalValue 128 on
    ''' version 24 sends 4 bytes and needs a 4-byte reply that starts with the same two bytes.
    ''' </summary>
    Public Function TIB_Uppercase_Y_Command(ByVal SignalValue As Short) As Boolean
        'start the ECM at the specified speed

        Dim Command() As Byte
        'Reset max voltage limit to 35 before sending Uppercase Y
        Call SetTIBPositiveMaxVolts()
        Threading.Thread.Sleep(100)
        'For Firmware Versions less than 24, use the lower case set PWD.
        'This allows us to run fast speeds on Proto Boards
        If tibVersion >= 24 Then
            ' Convert.ToByte throws OverflowException when SignalValue is outside 0–255, so that
            ' range is a precondition.
            Command = {89, Convert.ToByte(SignalValue), 80, 13}
        Else
            Command = {89, Convert.ToByte(SignalValue), 13}
        End If
        ClearReceiveBuffer()
        With objPort
            Log(ComPortLogControl.ComPortLogControl.LogClass.transmission, "TIB Y (Set Auto PWM) Command:", Command, Convert.ToInt16(Command.Length), ComPortLogControl.ComPortLogControl.CommandType.tib_PWD)
            .Write(Command, Command.Length)
            Threading.Thread.Sleep(100)
            BytesRead = .Read(RcvBuf, Command.Length, 0)
            Log(ComPortLogControl.ComPortLogControl.LogClass.receive, "Response:", RcvBuf, Convert.ToInt16(BytesRead), ComPortLogControl.ComPortLogControl.CommandType.tib_PWD)
            'make sure we got a response that matches what we sent
            If BytesRead <> Command.Length OrElse RcvBuf(0) <> Command(0) OrElse RcvBuf(1) <> Command(1) Then
                Return (False)
            End If
        End With
        Return (True)
    End Function

    ''' <summary>
    ''' The two opto group bytes are sent as given. Success needs exactly 4 reply bytes whose first
    ''' three match the command; the trailing byte is not compared.
    ''' </summary>
    Public Function TIB_Uppercase_T_Command(ByVal optoGroup1 As Byte, ByVal optoGroup2 As Byte) As Boolean
        'Flags the TIB interrupts to read a second optocoupler input

        Dim Command() As Byte = {84, optoGroup1, optoGroup2, 13}

        ClearReceiveBuffer()
        With objPort
            Log(ComPortLogControl.ComPortLogControl.LogClass.transmission, "TIB T (Set Opto Groups) Command:", Command, Convert.ToInt16(Command.Length), ComPortLogControl.ComPortLogControl.CommandType.tib_set_opto_groups)
            .Write(Command, 4)
            Threading.Thread.Sleep(100)
            BytesRead = .Read(RcvBuf, 4, 0)
            Log(ComPortLogControl.ComPortLogControl.LogClass.receive, "Response:", RcvBuf, Convert.ToInt16(BytesRead), ComPortLogControl.ComPortLogControl.CommandType.tib_set_opto_groups)
            'make sure we got a response that matches what we sent
            If BytesRead <> 4 OrElse RcvBuf(0) <> Command(0) OrElse RcvBuf(1) <> Command(1) OrElse _
            RcvBuf(2) <> Command(2) Then
                Return (False)
            End If
        End With
        Return (True)
    End Function

    ''' <summary>
    ''' Sends the frequency and three line bytes in a 6-byte command. Success needs exactly 6 reply
    ''' bytes whose first five match, so any changed parameter byte in the reply makes it return
    ''' False.
    ''' </summary>
    Public Function TIB_Lowercase_e_Command(ByVal Freq As Byte, ByVal Line1 As Byte, ByVal Line2 As Byte, ByVal Line3 As Byte) As Boolean
        'Script function - sets PWM Period and Duty Cycle via software to port directly

        Dim Command() As Byte = {101, Freq, Line1, Line2, Line3, 13}

        ClearReceiveBuffer()
        With objPort
            Log(ComPortLogControl.ComPortLogControl.LogClass.transmission, "TIB e (Set Frequency and Duty Cycle) Command:", Command, Convert.ToInt16(Command.Length), ComPortLogControl.ComPortLogControl.CommandType.tib_set_freq_duty_cycle)
            .Write(Command, 6)
            Threading.Thread.Sleep(100)
            ' A reply shorter than 6 bytes within the wait gives a smaller BytesRead and fails the
            ' check below.
            BytesRead = .Read(RcvBuf, 6, 0)
            Log(ComPortLogControl.ComPortLogControl.LogClass.receive, "Response:", RcvBuf, Convert.ToInt16(BytesRead), ComPortLogControl.ComPortLogControl.CommandType.tib_set_freq_duty_cycle)
            'make sure we got a response that matches what we sent
            If BytesRead <> 6 OrElse RcvBuf(0) <> Command(0) OrElse RcvBuf(1) <> Command(1) OrElse _
            RcvBuf(2) <> Command(2) OrElse RcvBuf(3) <> Command(3) OrElse RcvBuf(4) <> Command(4) Then
                Return (False)
            End If
        End With
        Return (True)
    End Function


End Class
