' Wraps a System.IO.Ports.SerialPort in an interface for opening a numbered COM port, writing
' bytes, reading replies and driving the DTR and RTS lines. When the LOG_SERIAL_TRAFFIC setting is
' on, each action is logged through LogSerialTraffic. Open fixes the framing at 4800 baud, 8 data
' bits, no parity and one stop bit. It also stores the timeout values in MyCommTimeouts, which
' Write reads again on every call, so Open must come before any transfer. Write, both Read
' overloads and EscapeFunction throw CommException when the port is closed. The first Read
' collects a byte count until a deadline, while the second stops once the incoming bytes match one
' of several expected Command byte patterns.
Option Explicit On
Option Strict On

Imports ZALVOLOR.MacroObjects
Imports ECM_Toolbox_Exception_Lib


Public Class SerialPort

	' Useful constants as defined in winbase.h and winnt.h
    Private Const PURGE_TXABORT As Integer = &H1
    Private Const PURGE_RXABORT As Integer = &H2
    Private Const PURGE_TXCLEAR As Integer = &H4
    Private Const PURGE_RXCLEAR As Integer = &H8

    Private Const CTS_HOLD_BIT As Integer = &H1
    Private Const DSR_HOLD_BIT As Integer = &H2
    Private Const RLSD_HOLD_BIT As Integer = &H4
    Private Const XOFF_HOLD_BIT As Integer = &H8
    Private Const XOFF_SENT_BIT As Integer = &H10
    Private Const EOF_BIT As Integer = &H20
    Private Const TRIM_BIT As Integer = &H40

    Private Const CE_RXOVER As Integer = &H1
    Private Const CE_OVERRUN As Integer = &H2
    Private Const CE_RXPARITY As Integer = &H4
    Private Const CE_FRAME As Integer = &H8
    Private Const CE_BREAK As Integer = &H10
    Private Const CE_TXFULL As Integer = &H100
    Private Const CE_IOE As Integer = &H400
    Private Const CE_MODE As Integer = &H8000

    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const OPEN_EXISTING As Integer = 3
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80


    Private Const NOPARITY As Integer = 0
    Private Const ONESTOPBIT As Integer = 0

    Private Const SETXOFF As Integer = 1
    Private Const SETXON As Integer = 2
    Private Const SETRTS As Integer = 3
    Private Const CLRRTS As Integer = 4
    Private Const SETDTR As Integer = 5
    Private Const CLRDTR As Integer = 6

    ''' <summary>
    ''' Chooses which buffers PurgePort discards.
    ''' </summary>
    Public Enum Purge
        transmitOnly = 0
        receiveOnly = 1
        transmitAndReceive = 2
    End Enum


    ''' <summary>
    ''' WithEvents is what lets hSerialPort_DataReceived attach through its Handles clause, and
    ''' every transfer in the class goes through this one instance.
    ''' </summary>
    Private WithEvents hSerialPort As System.IO.Ports.SerialPort
    Private Success As Boolean                'Boolean from Serial API functions
    ''' <summary>
    ''' Open fills BaudRate, ByteSize and fBitFields here, and the Baudrate setter compares against
    ''' BaudRate to decide whether a change is needed.
    ''' </summary>
    Private MyDCB As DCB                      'Device control block
    Private MyCOMMSTAT As COMMSTAT
    Private MyErrs As Integer
    ''' <summary>
    ''' Filled in by Open. Write later sets WriteTimeout to the constant plus the multiplier times
    ''' the byte count, e.g. 200 + 3 × 10 = 230 ms for ten bytes.
    ''' </summary>
    Private MyCommTimeouts As COMMTIMEOUTS
    Private BytesWritten As Integer        'Number of bytes transmitted in last Write operation
    Private BytesRead As Integer           'Number of bytes actually read on last SerialPortRead
    Private m_baudrate As Integer
    Private portName As String
    ''' <summary>
    ''' Set by Open and cleared by Close, but the IsOpen property reports hSerialPort.IsOpen and not
    ''' this flag.
    ''' </summary>
    Private portOpened As Boolean
    Private dataReceived As Boolean = False
    Private tempByte(4096) As Byte
    Private bytesToRead As Integer = 0
    Private receivingData As Boolean = False


    Public Sub New()
        MyBase.New()
        ' The new port starts closed, set to 2400 baud on COM1, and Open later replaces both the
        ' name and the baud rate.
        hSerialPort = New System.IO.Ports.SerialPort()
        hSerialPort.BaudRate = 2400
        hSerialPort.PortName = "COM1"
        hSerialPort.Close()
    End Sub

    Private Sub hSerialPort_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles hSerialPort.DataReceived
        ' The library raises this event on its own thread; the handler only records that data
        ' arrived and performs no reading.
        dataReceived = True
        receivingData = True
        receivingData = False
    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return hSerialPort.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Timeout values in milliseconds. Only ReadTotalTimeoutConstant and the two write fields are
    ''' copied into hSerialPort by the shown code.
    ''' </summary>
    Private Structure COMMTIMEOUTS
        Dim ReadIntervalTimeout As Integer
        Dim ReadTotalTimeoutMultiplier As Integer
        Dim ReadTotalTimeoutConstant As Integer
        Dim WriteTotalTimeoutMultiplier As Integer
        Dim WriteTotalTimeoutConstant As Integer
    End Structure

    Private Structure COMMSTAT
        Dim bitfield As Integer       'Lots of things in this field using bits
        Dim cbInQue As Integer        'Number of bytes pending in the input queue
        Dim cbOutQue As Integer       'Number of bytes pending in the output queue
    End Structure

    Private Structure DCB                 'Device control block data structure
        Dim DCBlength As Integer        'Size of this DCB in bytes set before calling GetCommState
        Dim BaudRate As Integer         'Current baud rate: eg 19200
        Dim fBitFields As Integer       'Contains bitfields c.f control fields below
        Dim wReserved As Short          'reserved - must be 0 
        Dim XonLim As Short             'Minimum number of bytes allowed in input buffer before flow control triggered
        Dim XoffLim As Short            'Minimum number of bytes in input buffer before XOFF character sent
        Dim ByteSize As Byte            'Number of bits in a character: eg 8
        Dim Parity As Byte              'Type of parity to be used
        Dim StopBits As Byte            'Type of stop bits
        Dim XonChar As Byte             'Byte to be used as XON character
        Dim XoffChar As Byte            'Byte to be used as XOFF character
        Dim ErrorChar As Byte           'Byte to be used as error character
        Dim EofChar As Byte             'Byte to be used to signal end of data
        Dim EvtChar As Byte             'Byte to be used to signal an event
        Dim wReserved1 As Short         'Reserved 
    End Structure

	''' <summary>
	''' Cuts the first three characters off each port name and compares the rest as a number, so
	''' "COM12" matches portno 12. A name whose remainder is not numeric makes Convert.ToInt16
	''' throw.
	''' </summary>
	Public Function DetectPort(ByVal portno As Short) As Boolean
        Dim ports() As String
        ports = GetPortNames()

        For Each port As String In ports
            If Convert.ToInt16(port.Remove(0, 3)) = portno Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' The COM ports of this machine. On Windows these are the system's ports; on any other OS
    ''' they are the COM&lt;n&gt; entries of the working directory (links to tty devices), which
    ''' Open reaches by that relative name.
    ''' </summary>
    Public Shared Function GetPortNames() As String()
        ' On Windows the library's own list of system ports is returned unchanged.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            Return System.IO.Ports.SerialPort.GetPortNames
        End If
        Dim names As New List(Of String)
        For Each entry As String In IO.Directory.GetFileSystemEntries(IO.Directory.GetCurrentDirectory(), "COM*")
            Dim name As String = IO.Path.GetFileName(entry)
            Dim n As Short
            ' The round trip keeps only plain names. "COM3" parses to 3 and rebuilds as "COM3", so
            ' it is kept, while "COM03" or "COM+3" parse but rebuild differently and are dropped,
            ' and "COMx" fails to parse.
            If Short.TryParse(name.Substring(3), n) AndAlso name = "COM" & n Then names.Add(name)
        Next
        Return names.ToArray
    End Function

    Public Sub Open(ByVal portNo As Short)
        ' Closing first lets Open be called again to switch to another port number.
        If hSerialPort.IsOpen Then hSerialPort.Close()

        'Com Port no is 1 - 9999
        portName = "COM" & portNo

        ' portName is also used in the exception messages raised by Read and EscapeFunction.
        hSerialPort.PortName = portName
		' The buffer sizes are &H400 (1024) bytes for reading and &H200 (512) for writing. The
		' library only accepts these sizes while the port is closed, so they are set before
		' hSerialPort.Open.
		hSerialPort.ReadBufferSize = CE_IOE
		hSerialPort.WriteBufferSize = &H200

		' These values apply on every Open whatever Baudrate held before, so a different rate must
		' be set after Open.
		MyDCB.BaudRate = 4800
		MyDCB.ByteSize = 8
		MyDCB.Parity = NOPARITY
		MyDCB.StopBits = ONESTOPBIT

		hSerialPort.Parity = IO.Ports.Parity.None
		hSerialPort.DtrEnable = True
        hSerialPort.Handshake = IO.Ports.Handshake.None

        ' Keeps the upper 16 bits of fBitFields and replaces the lower 16 with &H91. The result
        ' stays in MyDCB and is not handed to hSerialPort here.
        MyDCB.fBitFields = (MyDCB.fBitFields And (Not &HFFFF)) Or &H91
        hSerialPort.BaudRate = MyDCB.BaudRate
        hSerialPort.DataBits = MyDCB.ByteSize
        hSerialPort.StopBits = IO.Ports.StopBits.One

		MyCommTimeouts.ReadIntervalTimeout = 0
		MyCommTimeouts.ReadTotalTimeoutConstant = 200
		MyCommTimeouts.ReadTotalTimeoutMultiplier = 0
		MyCommTimeouts.WriteTotalTimeoutConstant = 200
		MyCommTimeouts.WriteTotalTimeoutMultiplier = 3

		hSerialPort.Open()
		LogSerialTraffic(String.Format("{0} Open", hSerialPort.PortName))

		' Timeouts are applied once the port is open. BytesToWrite is normally 0 right after
		' opening, which gives a 200 ms write timeout until Write recomputes it.
		hSerialPort.ReadTimeout = MyCommTimeouts.ReadTotalTimeoutConstant
		hSerialPort.WriteTimeout = MyCommTimeouts.WriteTotalTimeoutConstant + MyCommTimeouts.WriteTotalTimeoutMultiplier * hSerialPort.BytesToWrite
		portOpened = True

    End Sub

	''' <summary>
	''' The close is logged only if the port was open, but portOpened is cleared in every case.
	''' </summary>
	Public Sub Close()
		If hSerialPort.IsOpen Then
			hSerialPort.Close()
			LogSerialTraffic(String.Format("{0} Close", hSerialPort.PortName))
		End If

		portOpened = False

	End Sub

    ''' <summary>
    ''' Discards both the receive and transmit buffers, and does nothing when the port is closed.
    ''' </summary>
    Public Sub ClearErrors()
		If hSerialPort.IsOpen Then
			hSerialPort.DiscardInBuffer()
			LogSerialTraffic(String.Format("InBuffer discard on {0}", hSerialPort.PortName))
			hSerialPort.DiscardOutBuffer()
			LogSerialTraffic(String.Format("OutBuffer discard on {0}", hSerialPort.PortName))
		End If

	End Sub

	Public Property Baudrate() As Integer
		Get
            Return hSerialPort.BaudRate
		End Get
		Set(ByVal Value As Integer)
            ' The value is applied and logged only when MyDCB or the port differs from it. A later
            ' Open still resets the rate to 4800.
            If (MyDCB.BaudRate <> Value) Or (hSerialPort.BaudRate <> Value) Then
                m_baudrate = Value
                MyDCB.BaudRate = m_baudrate
                hSerialPort.BaudRate = MyDCB.BaudRate
                LogSerialTraffic(String.Format("Set {0} baud on {1}", hSerialPort.BaudRate, hSerialPort.PortName))
            End If
        End Set
	End Property

	Public Property ReadTimeout() As Integer
		Get
			Return hSerialPort.ReadTimeout
		End Get
		Set(ByVal Value As Integer)
			hSerialPort.ReadTimeout = Value
		End Set
	End Property

	Public Function Write(ByVal dataBuffer() As Byte, ByVal cntToWrite As Integer) As Integer
		'Write a byte out to the Serial Port

		BytesWritten = 0                        'Set this so we know whethr write was successful

        ' A closed port raises CommException before any timeout or buffer is touched.
        If Not hSerialPort.IsOpen Then Throw New CommException("Write failed. Port Not Open")

        Try
            ' The write deadline grows with the length, e.g. 200 + 3 × 10 = 230 ms for ten bytes.
            hSerialPort.WriteTimeout = MyCommTimeouts.WriteTotalTimeoutConstant + MyCommTimeouts.WriteTotalTimeoutMultiplier * cntToWrite
            ' Discarding pending input first means a Read that follows sees only bytes that
            ' arrived after this write.
            hSerialPort.DiscardInBuffer()
            hSerialPort.Write(dataBuffer, 0, cntToWrite)
            ' dataBuffer must hold at least cntToWrite bytes. Any failure from the library is
            ' rethrown as a new CommException, and the original exception is not attached.
            BytesWritten = cntToWrite
            LogSerialTraffic(String.Format("Send: {0} on {1}", ByteArrayToString(dataBuffer, BytesWritten), hSerialPort.PortName))
            Return BytesWritten
        Catch ex As Exception
            Throw New CommException("Unable to write to ComPort")
        End Try


	End Function

	''' <summary>
	''' A non-zero Timeout replaces ReadTimeout for this call only, and the old value is restored
	''' before returning.
	''' </summary>
	Public Function Read(ByRef dataBuffer() As Byte, ByVal NumBytesToRead As Integer, Optional ByVal Timeout As Integer = 0) As Integer

		Dim TimeoutStart As Date
		Dim TimeoutValue As Double
		Dim origRdTimeout As Integer

		If Timeout <> 0 Then
			origRdTimeout = hSerialPort.ReadTimeout
			hSerialPort.ReadTimeout = Timeout
		End If

		If Not hSerialPort.IsOpen Then Throw New CommException("Read failed. Port Not Open")

		BytesRead = 0
		TimeoutValue = 0

		' The deadline is measured by wall-clock time from here rather than by the library's
		' per-call timeout.
		TimeoutStart = Now

		' The loop ends when NumBytesToRead bytes are in, when elapsed time exceeds ReadTimeout,
		' or when exactly 5 bytes have arrived and the first is "!". So a request for 20 bytes
		' that receives "!" followed by four bytes returns 5.
		Do
			Try
				' Each call appends at offset BytesRead, and a library timeout is swallowed so the
				' elapsed-time check decides. One blocking call can therefore push the total past
				' ReadTimeout by up to one more ReadTimeout.
				BytesRead += hSerialPort.Read(dataBuffer, BytesRead, NumBytesToRead - BytesRead)
			Catch
			End Try
			TimeoutValue = (Now - TimeoutStart).TotalMilliseconds
		Loop Until ((BytesRead = NumBytesToRead) Or (TimeoutValue > hSerialPort.ReadTimeout) Or (dataBuffer(0) = Asc("!") And BytesRead = 5))

		If Timeout <> 0 Then
			hSerialPort.ReadTimeout = origRdTimeout
		End If

		' Zero bytes is logged as a timeout. Callers compare the returned count with what they
		' asked for.
		If BytesRead = 0 Then
			LogSerialTraffic(String.Format("Receive Timeout on {0}", hSerialPort.PortName))
		Else
			LogSerialTraffic(String.Format("Receive: {0} on {1}", ByteArrayToString(dataBuffer, BytesRead), hSerialPort.PortName))
		End If

		Return BytesRead

	End Function

	''' <summary>
	''' Reads one byte at a time and drops any Command whose bytes differ from the received bytes at
	''' positions 0 through ndx. It stops when a remaining candidate matches completely. For
	''' candidates "AB" and "AC" with "AC" arriving, both survive the first byte, "AB" is dropped at
	''' the second, and "AC" ends the read with a count of 2.
	''' </summary>
	Public Function Read(ByRef dataBuffer() As Byte, ByVal expectedResponses() As Command) As Integer

        Dim newChar As Integer = 0
        Dim byteCount As Integer = 0
        Dim ByteReadFromComPort(1) As Byte
        ' The VB bound gives cmpBuf one more element than dataBuffer, and only the first
        ' dataBuffer.Length bytes are copied back.
        Dim cmpBuf(dataBuffer.Length) As Byte
        ' Candidates sit in a list that can be pruned. The inner loop walks a ToArray snapshot, so
        ' removing a candidate does not disturb the iteration.
        Dim prospectiveResponseList As New ArrayList

		For Each responseCmd As Command In expectedResponses
			prospectiveResponseList.Add(responseCmd)
		Next

        If Not hSerialPort.IsOpen Then Throw New CommException("Read failed. Port Not Open")

        Dim ndx As Integer = 0
        Do

            ' If no byte arrives within ReadTimeout, the library's TimeoutException is not caught
            ' here and leaves the method.
            newChar = hSerialPort.Read(ByteReadFromComPort, 0, 1)

            If newChar = 1 Then
                Success = True 'Increment total count
                byteCount += newChar
            Else
                Success = False
            End If

            If Not Success Then Throw New CommException("Unable to read from " & portName)

            cmpBuf(ndx) = ByteReadFromComPort(0)

            'check for possible response match
            For Each possCmd As Command In prospectiveResponseList.ToArray()
                Dim possBuf As Byte() = possCmd.CmdToByteArray
                'check each character versus command buffer
                For bCtr As Integer = 0 To ndx
                    If possBuf(bCtr) <> cmpBuf(bCtr) Then
                        'remove prospect from the list of possibles
                        prospectiveResponseList.Remove(possCmd)
                        Exit For  'Leave inner loop
                    Else
                        'the two bytes matched
                        If possBuf(bCtr) = cmpBuf(bCtr) And bCtr = ndx And ndx = possBuf.Length - 1 Then
                            ' Exit Do leaves both For loops and the Do at once, so reading stops
                            ' as soon as one remaining prospect agrees with every received byte
                            ' from 0 through ndx and ndx is its last byte.
                            Exit Do 'Leave inner AND outer loop
                        End If
                    End If
                Next

            Next

            ' Once every candidate has failed, whatever is still buffered is drained so it cannot
            ' be mistaken for the start of the next reply.
            If prospectiveResponseList.Count = 0 Then 'No match found from command collection
                Dim latebytes(2048) As Byte
                'No command match - this is garbage
                newChar = hSerialPort.Read(latebytes, 0, 2048)
                If newChar > 0 Then 'We have garbage to rid
                    Success = True 'Increment total count
                    byteCount += newChar
                    ' The drained bytes are placed after the byte that broke the match, and
                    ' copying stops when cmpBuf is full. With a 10-byte dataBuffer (11-slot
                    ' cmpBuf) and a mismatch at ndx 2, slots 3 to 10 take the first 8 late bytes.
                    ndx += 1

                    Dim moveCtr As Integer = 0
                    For looper As Integer = ndx To UBound(cmpBuf)
                        cmpBuf(looper) = latebytes(moveCtr)
                        moveCtr += 1
                    Next
                Else
                    Success = False
                End If
                If Not Success Then
                    Throw New CommException("Unable to read from " & portName)
                Else
                    Exit Do
                End If
            End If

            ndx += 1
        Loop

        ' byteCount counts every byte read, including drained ones, so it can exceed the number of
        ' bytes actually copied into dataBuffer.
        For ndx = 0 To UBound(dataBuffer)
            dataBuffer(ndx) = cmpBuf(ndx)
        Next
        BytesRead = byteCount

        Return BytesRead
    End Function

    ''' <summary>
    ''' Returns the length without trailing zero bytes, so {5, 0, 0} gives 1. An all-zero or empty
    ''' array ends with i at -1 and gives 0.
    ''' </summary>
    Private Function GetMessageLength(ByVal message() As Byte) As Integer
        Dim i As Integer     'Length of message not being padded
        For i = message.Length - 1 To 0 Step -1
            If message(i) > 0 Then Exit For
        Next
        GetMessageLength = i + 1
    End Function

    ''' <summary>
    ''' Maps the four line-control constants onto DtrEnable and RtsEnable. Any other value matches
    ''' no case and still returns True, and a closed port or a library failure raises CommException.
    ''' </summary>
    Private Function EscapeFunction(ByVal func As Integer) As Boolean
        If Not hSerialPort.IsOpen Then
			Throw New CommException("Port Not Opened. EscapeCommFunction(" & func & ") Failed. ")
		End If

        Try
            Select Case func
                Case CLRDTR
                    hSerialPort.DtrEnable = False
                    LogSerialTraffic(String.Format("DTR reset on {0}", hSerialPort.PortName))

                Case CLRRTS
                    hSerialPort.RtsEnable = False
                    LogSerialTraffic(String.Format("RTS reset on {0}", hSerialPort.PortName))

                Case SETDTR
                    hSerialPort.DtrEnable = True
                    LogSerialTraffic(String.Format("DTR set on {0}", hSerialPort.PortName))

                Case SETRTS
                    hSerialPort.RtsEnable = True
                    LogSerialTraffic(String.Format("RTS set on {0}", hSerialPort.PortName))


            End Select
        Catch ex As Exception
			Throw New CommException("EscapeCommFunction(" + CStr(func) + ") Failed. " + portName)
		End Try

        Return True
    End Function

    Public Sub RTSOn()
        ' The open check comes first, so on a closed port these helpers do nothing instead of
        ' reaching EscapeFunction's exception.
        If hSerialPort.IsOpen Then EscapeFunction(SETRTS)
    End Sub

    Public Sub RTSOff()
        If hSerialPort.IsOpen Then EscapeFunction(CLRRTS)
    End Sub

    Public Sub DTROn()
        If hSerialPort.IsOpen Then EscapeFunction(SETDTR)
    End Sub

    Public Sub DTROff()
        If hSerialPort.IsOpen Then EscapeFunction(CLRDTR)
    End Sub

    ''' <summary>
    ''' Discards the chosen buffers and checks that they are empty, then discards once more if bytes
    ''' remain. It returns True for a closed port and False after any exception, which is logged
    ''' rather than thrown.
    ''' </summary>
    Public Function PurgePort(ByVal scope As Purge) As Boolean
        Dim result As Boolean = False        'Function return value

        If hSerialPort.IsOpen Then
            Try
                Select Case scope
                    Case Purge.receiveOnly
                        hSerialPort.DiscardInBuffer()
                        LogSerialTraffic(String.Format("InBuffer discard on {0}", hSerialPort.PortName))
                        ' Bytes can arrive between the discard and this check, which is why there
                        ' is a second attempt.
                        If hSerialPort.BytesToRead = 0 Then
                            result = True
                        Else
                            result = False
                            hSerialPort.DiscardInBuffer()
                            If hSerialPort.BytesToRead = 0 Then result = True
                        End If

                    Case Purge.transmitOnly
                        hSerialPort.DiscardOutBuffer()
                        LogSerialTraffic(String.Format("OutBuffer discard on {0}", hSerialPort.PortName))
                        If hSerialPort.BytesToWrite = 0 Then
                            result = True
                        Else
                            result = False
                            hSerialPort.DiscardOutBuffer()
                            LogSerialTraffic(String.Format("OutBuffer discard on {0}", hSerialPort.PortName))
                            If hSerialPort.BytesToWrite = 0 Then result = True
                        End If

                    Case Purge.transmitAndReceive
                        hSerialPort.DiscardInBuffer()
                        LogSerialTraffic(String.Format("InBuffer discard on {0}", hSerialPort.PortName))
                        hSerialPort.DiscardOutBuffer()
                        LogSerialTraffic(String.Format("OutBuffer discard on {0}", hSerialPort.PortName))
                        ' And evaluates both counts, so both buffers must be empty for success.
                        If hSerialPort.BytesToRead = 0 And hSerialPort.BytesToWrite = 0 Then
                            result = True
                        Else
                            result = False
                            hSerialPort.DiscardInBuffer()
                            LogSerialTraffic(String.Format("InBuffer discard on {0}", hSerialPort.PortName))
                            hSerialPort.DiscardOutBuffer()
                            LogSerialTraffic(String.Format("OutBuffer discard on {0}", hSerialPort.PortName))
                            If hSerialPort.BytesToRead = 0 And hSerialPort.BytesToWrite = 0 Then result = True
                        End If
                End Select
            Catch ex As Exception
                result = False
                LogSerialTraffic("Exception thrown while attempting to purge port.")
            End Try


        Else
            result = True
        End If

        Return result
    End Function


    ''' <summary>
    ''' Copies the first length bytes and formats them as space-separated hex pairs, so {&amp;H01,
    ''' &amp;HAB} becomes "01 AB". A length of 0 gives an empty string, and a length beyond the
    ''' array makes Array.Copy throw.
    ''' </summary>
    Private Function ByteArrayToString(ByVal bArray() As Byte, ByVal length As Integer) As String
        Dim byteBuff(length - 1) As Byte
        Array.Copy(bArray, byteBuff, length)
        Return BitConverter.ToString(byteBuff).Replace("-", " ")
    End Function


    Private Sub LogSerialTraffic(ByVal str As String)
        ' Nothing is built or written unless the setting is on. When it is, the message is passed
        ' through EncryptString and traced under the "Serial" category.
        If My.Settings.LOG_SERIAL_TRAFFIC Then
            Dim encStr As String = ECM_Logger.Encryption.EncryptString(str)
            ECM_Logger.Log.Trace("ZZZ-" + encStr, "Serial")
        End If
    End Sub

End Class
