' Defines the communication manager's status callback signature, its internal state-machine states
' and coded values for baud rate, slew rate, motor run/stop, rotation direction and cut-back
' slope. Separately, it loads an XML error library from the startup folder into a DataSet and
' looks up messages by protocol version and error code. Lookup depends on the constructor's load:
' if loading failed, every lookup returns the not-initialized message.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Windows.Forms
Imports System.IO.Ports
Imports ECM_Toolbox
Imports ECM_Logger
Imports ErrorAndEventHandler
Imports System.IO

Partial Public Class CommManager

    Public Delegate Sub OnStatusEventHandler(sender As CommManager, logclass As ComPortLogControl.ComPortLogControl.LogClass, status As String)

    ' Machine State Options for Communication Manager
    Private Enum cState
        NotActive
        ReadyToSend
        WaitForReply
        WaitForTransmitterReady
    End Enum

    ''' <summary>
    ''' Each value equals its rate in bits per second, so converting to Integer gives the rate
    ''' directly, e.g. b9600 gives 9600.
    ''' </summary>
    Public Enum t_baudrate
        b2400 = 2400
        b4800 = 4800
        b9600 = 9600
        b19200 = 19200
    End Enum

    Public Enum Slewrate
        Nolimit = &H0
        fifteenseconds = 145
        thirtyseconds = 72
        sixtyseconds = 36
    End Enum

    Public Enum RunStop As Byte
        StopMotor = &H0
        RunMotor = &H1
    End Enum

    Public Enum RotDirs As Byte
        CCW = &H0
        CW = &H1
    End Enum

    ''' <summary>
    ''' For the entries from .05 through 2.8, the value is the percentage times 20, e.g. 1.4 gives
    ''' 28.
    ''' </summary>
    Public Enum PercentCutBackSlope As Integer

        '.05
        fivehundredths = &H1

        ' .1 
        onetenth = &H2

        '.15
        fifteenhundredths = &H3

        '.2 
        two10ths = 4

        ' .25 
        twentyfivehundredths = &H5

        '.3
        threetenths = &H6

        '.35
        thirtyfivehundredths = &H7

        ' .4 
        four10ths = &H8

        ' .45 
        fourtyfivehundredths = &H9

        ' .5 
        fivetenths = &HA

        ' .55
        fiftyfivehundredths = &HB

        ' .6 
        sixtenths = &HC

        ' .8 
        eighttenths = 16

        '1 percent 
        onepercent = 20

        ' 1.2 
        onepointtwo = 24

        ' 1.4 
        onepointfour = 28

        ' 1.6 
        onepointsix = 32

        ' 1.8 
        onepointeight = 36

        '2 percent 
        twopercent = 40

        ' 2.2 
        twopointtwo = 44

        ' 2.4 
        twopointfour = 48

        ' 2.6 
        twopointsix = 52

        '2.8 percent 
        twopointeight = 56

        '100 percent 
        onehundred = 60


    End Enum

End Class

Public Class ECMErrorLibraryManager

    ''' <summary>
    ''' Set only after both the file read and the table fetch succeed.
    ''' </summary>
    Private _initialized As Boolean = False
    Private _ds As System.Data.DataSet
    Private _dt As System.Data.DataTable
    Private Const errorLibraryFilename As String = "ECMErrorLibrary.xml"

    Public Sub New()

        Try
            Dim filepath As String
            filepath = System.IO.Path.Combine(Application.StartupPath, errorLibraryFilename)

            _ds = New DataSet("ECMErrorLibrary")
            _ds.ReadXml(filepath)
            _dt = _ds.Tables("Error")

            _initialized = True

        Catch ex As Exception
            ' Any failure, such as a missing file or malformed XML, is swallowed, so construction
            ' still completes.
            _initialized = False
        End Try
    End Sub

    Public Function Lookup(ProtocolVersion As String, ErrorCode As Integer) As String
        Try
            If _initialized = False Then
                Return "Error Library Manager not Initialized"
            End If

            Dim dv As System.Data.DataView = New System.Data.DataView(_ds.Tables("Error"))
            ' ProtocolVersion is quoted as text while ErrorCode is compared as a number, e.g. "2"
            ' and 5 give ProtocolVersion = '2' and ErrorCode = 5.
            dv.RowFilter = "ProtocolVersion = '" & ProtocolVersion & "' and ErrorCode = " & ErrorCode

            ' With duplicate matches, the first row in the view wins.
            If dv.Count > 0 Then
                Return dv(0)("ErrorMessage").ToString()
            End If

            Return "Unidentified protocol version or error code."
        Catch ex As Exception
            ' Filter or column errors produce this fixed message instead of propagating.
            Return "Unexpected error in attempting to cross reference error code."
        End Try

    End Function

End Class
