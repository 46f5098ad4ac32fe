Imports SyvaRa
Imports ECM_Toolbox_Exception_Lib
Imports ComPortLogControl
Imports ECM_Logger

''' <summary>
''' Programs or restores one motor at a time through refCommManager. Results come back through
''' Status_Code and Status_String as well as the Boolean return. Each step keeps its state in the
''' members below, so one instance must not run two operations at once.
''' </summary>
Public Class ECMProgramMgr

#Region "Members"

    ''' <summary>
    ''' Public field behind ComPort; AutoDetectCom writes it directly.
    ''' </summary>
    Public g_ComPort As Short

    ' Holds error code from last function.
    Friend m_Status_Code As Short

    ' Hold error string.
    Friend m_Status_String As String

    ' Property to update Recovery Path
    Friend m_RecoveryPath As String

    ' Property to update setting options
    Friend m_SetOptions As Integer

    ''' <summary>
    ''' Empty until a memory map has been applied; it also names the recovery file.
    ''' </summary>
    Friend m_SerialNumber As String = ""

    ''' <summary>
    ''' Read-back buffer for writeMemMap, resized to numMemoryBytes before each read.
    ''' </summary>
    Friend rdByteArray(10) As Byte

    ''' <summary>
    ''' Memory image: read from the motor, changed by the map, saved as the recovery copy and
    ''' written back. CheckControl, CheckECM23Control and RecoverMotor each resize it to
    ''' numMemoryBytes.
    ''' </summary>
    Friend myByteArray(10) As Byte

    ' Return array of file
    Friend m_StringArray() As String

    ' Return array of Header value row
    Friend m_HeaderValueArray() As String

    ' Return array of Memory Map rows
    Friend m_MemoryMapArray() As String

    ' Return array of rows for settings 
    Friend m_SetArray() As String

    ' Return array of Error code
    Friend m_ErrorCodeArray() As String

    ' Return array of Character position
    Friend m_CharPositionArray() As String

    ' Return array of BlakBox
    Friend m_BlakBoxArray() As String

    ' Return array of Set Address
    Friend m_SetAddrArray() As String

    ' Return array of Error Code Address
    Friend m_ErrorCodeAddrArray() As String

    Friend m_EE As UserMemory

    ' Index of the memory map type (ECM, shipped, shipping, and field)
    Friend m_MapTypeIndex As Integer = 0

    ' Version of the stream loaded from ECM
    Friend m_ByteStreamVersion As Integer = 0

    ' Mtn type MPT determined
    Private m_MPT As UserMemory.ProductTypes = UserMemory.ProductTypes.ILLEGAL_TYPE

    ' Mtn type Rev determined
    Private m_Rev As Short = 0

    ' Mtn type Type determined
    Private m_Type As Short = 0

    ' Index on line to look at in array.
    Private m_Offset As Integer = 0

    ''' <summary>
    ''' Separates the header fields, in ByteStream order, and the rows of the memory map and BlakBox
    ''' lines.
    ''' </summary>
    Private m_DelimCharMain As Char = Convert.ToChar("|")

    ''' <summary>
    ''' Separates the alternatives inside one field, one per set, MPT set or map type.
    ''' </summary>
    Private m_DelimCharSet As Char = Convert.ToChar(",")

    ''' <summary>
    ''' Separates a value from the status code reported when no alternative matches, as in
    ''' "value;code".
    ''' </summary>
    Private m_DelimCharErrorCode As Char = Convert.ToChar(";")

    ''' <summary>
    ''' Same character as m_DelimCharErrorCode. ProgMemoryMap splits the checksum fields with either
    ''' one, and VerifyChecksums splits them with this one, so changing only one character changes
    ''' how those fields split.
    ''' </summary>
    Private m_DelimCharCrossProgramming As Char = Convert.ToChar(";")

    ''' <summary>
    ''' Separates the parts of one entry. These are the high and low halves of an address, the bits
    ''' of a pattern, or address, mask and value in a map row.
    ''' </summary>
    Private m_DelimCharPosition As Char = Convert.ToChar(":")

    ''' <summary>
    ''' Separates the lines of the byte stream. FileLine gives their order: header, memory map, then
    ''' an optional BlakBox line.
    ''' </summary>
    Private m_DelimCharNewLine As Char = Convert.ToChar("*")

    ' Holds number of memory bytes passed in from ECM
    Private numMemoryBytes As Short

    ' Holds base memory address high passed in from ECM
    Private baseMemHigh As Byte

    ' Holds base memory address low passed in from ECM
    Private baseMemLow As Byte

    ' Motor version number
    Private mtrVersion As Integer = 0

    ' Dictionary containing valid base36 serial number characters.
    Private MotorTypeDictionary As New MotorProductTypes

    ' Flag to indicate if the mapping type is blakbox
    Friend m_BlakBox As Boolean

    ' Set default file path to the same folder as us
    Private ErrorFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory

    ' Set default file path to the same folder as us
    Private ProgFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory

    ' Communication class from ECM_Toolbox
    Private refCommManager As New CommManager

    ' ECM exception class
    Private ProgrammingError As MELVAVELErrorMessage = Nothing

    ' Constant for programming by
    Private Const ProgBy As Byte = 8

    ''' <summary>
    ''' Map type reported by the motor; its position in the MemoryMapType field becomes
    ''' m_MapTypeIndex.
    ''' </summary>
    Private Memory_Map_Type As Integer = 0

    Private BlakBoxType As Byte = 255
#End Region

#Region "Properties"

    ''' <summary>
    ''' Setting this does not update refCommManager. CheckControl copies the value there before
    ''' talking to the motor, while MotorConnected and RecoverMotor use refCommManager's port as it
    ''' stands.
    ''' </summary>
    Public Property ComPort() As Short
        Get
            Return g_ComPort
        End Get
        Set(ByVal Value As Short)
            g_ComPort = Value
        End Set
    End Property

    Public Property SetOptions() As Integer
        Get
            Return m_SetOptions
        End Get
        Set(ByVal Value As Integer)
            m_SetOptions = Value
        End Set
    End Property

    Public Property Status_Code() As Short
        Get
            Return m_Status_Code
        End Get
        Set(ByVal Value As Short)
            m_Status_Code = Value
        End Set
    End Property

    Public Property Serial_Number() As String
        Get
            Return m_SerialNumber
        End Get
        Set(ByVal Value As String)
            m_SerialNumber = Value
        End Set
    End Property

    Public Property Status_String() As String
        Get
            Return m_Status_String
        End Get
        Set(ByVal Value As String)
            m_Status_String = Value
        End Set
    End Property

    ''' <summary>
    ''' A trailing '\' is added unless the value already ends in '\' or '/', because the serial
    ''' number is appended directly to form the file name. The value must not be empty or Nothing.
    ''' </summary>
    Public Property RecoveryPath() As String
        Set(ByVal Value As String)
            If Value.Chars(Value.Length - 1) = "\" Or Value.Chars(Value.Length - 1) = "/" Then
                m_RecoveryPath = Value
            Else
                m_RecoveryPath = Value & "\"
            End If
        End Set
        Get
            Return m_RecoveryPath
        End Get
    End Property

#End Region

#Region "Public Method"
    ''' <summary>
    '''     This function will determine what port the motor is connected on.
    ''' </summary>
    ''' <returns>Port           -Number for com port. Return 0 if there is any error.        </returns>
    ''' <remarks>
    ''' Call this function with no parameter to return a value for the current com port.
    ''' <para>
    ''' Print MyProgMgr.AutoDetectCom
    ''' </para>
    ''' </remarks>
    Public Function AutoDetectCom() As Short

        ' Clear error variables.
        m_Status_Code = 0
        m_Status_String = "Getting list of all COM ports"

        ' Clear port
        g_ComPort = 0

        ' Port names are taken as three characters followed by the number, so "COM7" gives 7. Any
        ' other form makes CShort throw out of this method.
        Dim strPorts() As String = CommManager.ComPorts(False)

        ' Loop thru list of com ports
        For Each item In strPorts

            ' Look at number
            Dim intPort As Short = CShort(item.Remove(0, 3))

            ' Select port
            CommMngr.PortNo = intPort
            ' The probe uses the separate CommMngr; only the winning port is copied to g_ComPort
            ' and refCommManager, which every other method uses. The first port in list order that
            ' answers is taken.
            If (CommMngr.TestPort()) Then
                ' if successful then return port number
                g_ComPort = intPort
                refCommManager.PortNo = intPort
                m_Status_String = "Setting to port: " & intPort.ToString
                Return intPort
            End If
        Next

        ' Return no port detected.
        m_Status_Code = 310
        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
        m_Status_String = ProgrammingError.LinkModeDescription
        ' if there is a problem then retrieval of the description use this message instead.
        If (m_Status_String = String.Empty) Then
            m_Status_String = "Could not auto-detect COM port."
        End If
        ' 0 means no port was found, and g_ComPort stays 0 as well.
        Return 0
    End Function

    ''' <summary>
    ''' Uses refCommManager's current port, which AutoDetectCom or CheckControl sets; setting
    ''' ComPort alone does not change it.
    ''' </summary>
    Public Function MotorConnected() As Boolean
        ' Make cable connection check
        Return refCommManager.TestCableConnections(64, UserMemory.ProductTypes.ILLEGAL_TYPE)
    End Function

    ''' <summary>
    '''     Calls other functions to do all the work to program a motor
    ''' </summary>
    ''' <param name="myByteStream"></param>
    ''' <returns>   True        -Motor was successfully programmed. 
    '''             False       -Motor program is not successful.      </returns>
    ''' <remarks>  
    ''' 
    ''' </remarks>
    Public Function ProgramMotor(ByVal myByteStream As String) As Boolean
        ' Function return value.
        Dim booReturnValue As Boolean = True
        ' Cleared first, so a failed run does not report the serial number of the previously
        ' programmed motor.
        m_SerialNumber = ""

        ' Make sure we have something to work from.
        If (myByteStream.Length = 0) Then
            m_Status_Code = 360
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Byte stream was not sent. Motor was not programmed."
            End If
            Return False
        End If

        ' Stream layout: lines split by '*' (header, memory map, optional BlakBox), and header
        ' fields split by '|' in ByteStream order. Returns inside this Try during parsing happen
        ' before anything is sent, and they skip the disconnect below. Every later path reaches
        ' it.
        Try

            ' Split up the byte stream
            m_StringArray = myByteStream.Split(CChar(m_DelimCharNewLine))

            ' The header and memory map lines are required; a missing BlakBox line is allowed.
            If (m_StringArray.Length < 2) Then
                booReturnValue = False
            End If

            ' Decode the header
            If (booReturnValue) Then
                If (m_StringArray(0).Length > 0) Then
                    If (DecodeLine(m_StringArray(0), m_HeaderValueArray, m_DelimCharMain)) Then
                    Else
                        ' Cannot decode do not continue
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If
                Else
                    booReturnValue = False
                End If
            End If

            ' Decode the memory map
            If (booReturnValue) Then
                If (m_StringArray(FileLine.Memory).Length > 0) Then
                    If (DecodeLine(m_StringArray(FileLine.Memory), m_MemoryMapArray, m_DelimCharMain)) Then
                    Else
                        ' Cannot decode do not continue
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If
                Else
                    booReturnValue = False
                End If
            End If

            ' Decode the BlakBox
            If (m_StringArray.Length > 2) Then
                If (m_StringArray(FileLine.BlakBox).Length > 0) Then
                    If (DecodeLine(m_StringArray(FileLine.BlakBox), m_BlakBoxArray, m_DelimCharMain)) Then
                    Else
                        ' Cannot decode do not continue
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If
                End If
            End If

            ' Did everything decode?
            If (Not booReturnValue) Then
                ' No.
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' Only "N" (trimmed, any case) takes the X13 path; any other value, empty included,
            ' takes the 2.3 path.
            If (m_HeaderValueArray(ByteStream.ECM23).ToString.Trim.ToUpper = ("N")) Then
                ' Now let's try it to do the checks and programs for the X13
                ' Check if the ECM can program the motor
                If (Not CheckControl()) Then
                    booReturnValue = False

                Else
                    ' Program memory map
                    If (Not ProgMemoryMap()) Then
                        booReturnValue = False
                    Else
                        ' Program BlakBox
                        If Not ProgBlakBox() Then
                            ' Only reached after ProgMemoryMap wrote and verified the map, so a
                            ' failure here leaves the new map in the motor.
                            booReturnValue = False
                        End If
                    End If
                End If
            Else
                ' NOW LET'S TRY IT TO DO THE CHECK AND PROGRAM FOR ECM23

                ' Check if the ECM can program the motor
                If (Not CheckECM23Control()) Then

                    booReturnValue = False

                Else

                    ' Program memory map                        
                    If (Not Prog23MemoryMap()) Then
                        booReturnValue = False

                    End If
                End If
            End If
        Catch ex As Exception

            ' Create error variables.
            m_Status_Code = 350
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "General error: "
            End If
            m_Status_String &= ex.ToString
            Console.WriteLine("The process failed: {0}.", ex.ToString())

            booReturnValue = False

        End Try

        ' small sleep so that the cursor does not
        ' mess up since this function might have been called from a timer function
        System.Threading.Thread.Sleep(100)

        ' disconnect our connection to PI
        Try
            ' Errors from Disconnect are ignored so they cannot replace the programming result.
            refCommManager.Disconnect(True)
        Catch ex As Exception
        End Try

        ' Return error code.
        Return booReturnValue

    End Function

    ''' <summary>
    '''     Calls other functions to do all the work to program a motor
    ''' </summary>
    ''' <param name="MtrSerialNumber"></param>
    ''' <returns>True        -Motor was successfully programmed. 
    '''          False       -Motor program is not successful.</returns>
    ''' <remarks>  
    ''' 
    ''' </remarks>
    Public Function RecoverMotor(ByVal MtrSerialNumber As String) As Boolean
        ' Function return value.
        Dim booReturnValue As Boolean = False

        ' The recovery file is m_RecoveryPath plus the serial number, as saved by ProgMemoryMap or
        ' Prog23MemoryMap. No control check runs: the saved image is written as is, with the count
        ' and base address it was saved with. The file is deleted only after a verified write.
        If MtrSerialNumber.Length > 0 Then

            ' init local strings
            Dim myFileLine As String
            Dim programVersion As String
            Dim myFileStream As String = m_RecoveryPath & MtrSerialNumber
            Dim counter As Integer

            ' Check if the file exist
            If (System.IO.File.Exists(myFileStream)) Then
                ' read information from the file
                Try
                    m_Status_Code = 0
                    m_Status_String = "Reading recovery program file."
                    ' Only IOException is caught here; a malformed number in the file makes
                    ' Convert throw out to the caller.
                    Using objReader As New System.IO.StreamReader(myFileStream)
                    myFileLine = objReader.ReadLine()
                    programVersion = myFileLine
                    ' Get the memory structure information
                    myFileLine = objReader.ReadLine()
                    ' Count and base address are decimal text, as the save wrote them, not the hex
                    ' used in the stream.
                    numMemoryBytes = Convert.ToInt16(myFileLine)
                    myFileLine = objReader.ReadLine()
                    baseMemHigh = Convert.ToByte(myFileLine)
                    myFileLine = objReader.ReadLine()
                    baseMemLow = Convert.ToByte(myFileLine)

                    ' Exactly numMemoryBytes byte lines are read. In a file with fewer lines,
                    ' ReadLine returns Nothing and Convert.ToByte turns Nothing into 0, so the
                    ' missing bytes become 0.
                    ReDim myByteArray(numMemoryBytes - 1)
                    ' Read each byte
                    While (counter <> myByteArray.Length)
                        myFileLine = objReader.ReadLine()
                        myByteArray(counter) = Convert.ToByte(myFileLine)
                        counter = counter + 1
                    End While
                    objReader.Close()
                    End Using
                Catch ex As System.IO.IOException
                    ' Create error variables.
                    m_Status_Code = 350
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "General error: "
                    End If
                    m_Status_String &= ex.ToString
                    Return False
                End Try

                ' if using the 2.3 program file or the X13 program file depending on what we found
                If (programVersion = "2.3") Then

                    ' Write to motor (we always want to write to user memory)
                    m_Status_Code = 0
                    m_Status_String = "Attempting to write program to motor."
                    ' Write to motor
                    refCommManager.ConnectToPI(True, False)
                    If (write23MemMap()) Then
                        ' remove the recovery file
                        If System.IO.File.Exists(myFileStream) Then
                            ' A failed write keeps the file so the recovery can be tried again.
                            System.IO.File.Delete(myFileStream)
                        End If
                        m_Status_Code = 0
                        m_Status_String = "Program written to motor successfully."
                        booReturnValue = True
                    End If

                Else
                    ' Write to motor (we always want to write to user memory)
                    m_Status_Code = 0
                    m_Status_String = "Attempting to write program to motor."
                    ' Write to motor
                    refCommManager.ConnectToPI(True, False)
                    If (writeMemMap()) Then
                        ' remove the recovery file
                        If System.IO.File.Exists(myFileStream) Then
                            System.IO.File.Delete(myFileStream)
                        End If
                        m_Status_Code = 0
                        m_Status_String = "Program written to motor successfully."
                        booReturnValue = True
                    End If

                End If

            Else
                ' Recovery file is missing
                m_Status_Code = 370
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Error: Cannot find the recovery file."
                End If
                Return False
            End If

        Else
            ' Serial number is blank
            m_Status_Code = 380
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Cannot program motor. Motor serial number is blank."
            End If
        End If
        ' small sleep so that the cursor does not
        ' mess up since this function might have been called from a timer function
        System.Threading.Thread.Sleep(100)

        ' disconnect our connection to PI
        Try
            refCommManager.Disconnect(True)
        Catch ex As Exception
        End Try

        ' Return error code.
        Return booReturnValue

    End Function

    ''' <summary>
    ''' Recovery files default to the application base directory. This assignment bypasses the
    ''' RecoveryPath setter, so the separator rule is not applied here.
    ''' </summary>
    Public Sub New()
        g_ComPort = 0
        m_SerialNumber = ""
        m_SetOptions = 0
        m_Status_Code = 0
        m_Status_String = ""
        m_RecoveryPath = ProgFilePath
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    '''     This function resets the pointers and calls a utility function to convert from base 36.
    ''' </summary>
    ''' <param name="Snum">         -This is a string containing a valid serial number.
    ''' <param name="MSbyte">       -Most significant returned in the upper 8 bits of VBHex.
    ''' <param name="M2byte">       -2nd returned in the next 8 bits of VBHex.
    ''' <param name="L2byte">       -3rd returned in the next 8 bits of VBHex.
    ''' <param name="LSbyte">       -Least significant in the last 8 bits of VBHex.    </param>
    ''' <remarks>  
    '''     This function converts a serial number from base 36 to hex on the PC. 
    ''' </remarks>

    Private Sub Base36toHex(ByVal Snum As String, ByRef MSbyte As Integer, ByRef M2byte As Integer, ByRef L2byte As Integer, ByRef LSbyte As Integer)
        Dim i As Integer
        Dim c As Integer
        Dim h(5) As Integer
        Dim ovflow As Integer

        ' Shorter input is left-padded with "0"; longer input keeps only its rightmost six
        ' characters. Example: "1Z" becomes "00001Z", whose digits 1 and 35 give LSbyte = 36 + 35
        ' = 71 and 0 in the other three bytes.
        Snum = Right("000000" + Snum, 6)
        For i = 0 To 5
            c = AscW(Mid(Snum, 6 - i, 1))
            ' Characters below ':' are taken as digits 0..9 and all others as c - 55. Only
            ' 'A'..'Z' therefore land in 10..35; lower case letters and other symbols give values
            ' outside a base 36 digit.
            If c < 58 Then
                h(i) = c - 48
            Else
                h(i) = c - 55
            End If
        Next i

        ' Each factor is a power of 36 written in base 256 digits. 36 sits in the low byte. 36^2 =
        ' 1296 = 5 * 256 + 16. 36^3 = 46656 = 182 * 256 + 64. 36^4 = 25 * 65536 + 161 * 256. 36^5
        ' = 3 * 2^24 + 154 * 65536 + 164 * 256. Each byte column is summed first, and the carries
        ' below move the excess upward.
        MSbyte = h(5) * 3
        M2byte = h(5) * 154 + h(4) * 25
        L2byte = h(5) * 164 + h(4) * 161 + h(3) * 182 + h(2) * 5
        LSbyte = h(3) * 64 + h(2) * 16 + h(1) * 36 + h(0)
        ovflow = Convert.ToInt32(Int(LSbyte / 256))
        LSbyte = LSbyte Mod 256
        L2byte = L2byte + ovflow
        ovflow = Convert.ToInt32(Int(L2byte / 256))
        L2byte = L2byte Mod 256
        M2byte = M2byte + ovflow
        ovflow = Convert.ToInt32(Int(M2byte / 256))
        M2byte = M2byte Mod 256
        MSbyte = MSbyte + ovflow
        ' Six digits reach at most 36^6 - 1 = 2,176,782,335, which is below 2^32, so this last
        ' ovflow is always 0 and all four bytes stay in 0..255.
        ovflow = Convert.ToInt32(Int(MSbyte / 256))
        MSbyte = MSbyte Mod 256
    End Sub

    ''' <summary>
    '''     Description: Internal error handler
    ''' </summary>
    ''' <param name="shtStatusCode">            Error code 
    ''' <param name="objErrorMessageCategory">  Error code category
    ''' <param name="strStatusMessage">         Error message      </param>
    ''' <remarks>  
    '''         Sets the status code and looks up its description. If no description is found
    '''         the message passed in is used instead.
    ''' </remarks>
    Private Sub SetProgrammingError(ByVal shtStatusCode As Short, ByVal objErrorMessageCategory As MELVAVELErrorMessage.ErrorMessageCategory, ByVal strStatusMessage As String)

        ' Create error variables.
        m_Status_Code = shtStatusCode
        ' Same steps as the inline blocks elsewhere in this class: the looked-up description wins,
        ' and strStatusMessage is used only when the lookup returns an empty string.
        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, objErrorMessageCategory)
        m_Status_String = ProgrammingError.LinkModeDescription
        ' if there is a problem then retrieval of the description use this message instead.
        If (m_Status_String = String.Empty) Then
            m_Status_String = strStatusMessage
        End If

    End Sub

    ''' <summary>
    '''     This function checks the interface, cable, firmware, mechanical revs and voltage of the connected motor.
    ''' </summary>
    ''' <returns>   Returns  a boolean value - 
    '''              True     -Connected motor passed all control checks.        
    '''              False    -Connected motor failed at least one control check.      </returns>
    ''' <remarks>
    '''     This function sends a series of commands to the connected motor or an integrated detent module 
    '''     to collect current specifications and configuration data. It first reads the specifications don't change
    '''     during the life of the product like product line, voltage, and firmware version and then compares those
    '''     members to the ECM upgrade definition. If the connected motor does not meet the designated control 
    '''     requirements in the specified tool then the ECM upgrade definition will not be written to the connected 
    '''     motor. The second part of this function reads specifications that need to be increased such as signal level conditions, torque setting accuracy
    '''     range information, etc, and compares it to the control check program to ensure that the connected motor has the proper
    '''     specifications. If the connected motor does not meet the designated control requirements in the program
    '''     then the program will not be written to the connected motor.
    '''
    '''     This is a private function to be called from ProgramController.
    '''
    ''' </remarks>
    Private Function CheckControl() As Boolean

        ' X13 control check, and the order matters. The cable and firmware tests talk to the motor
        ' first. m_MapTypeIndex is chosen before MemLength, MemBaseAddress and every CheckMemValue
        ' call, since all of them select entries by it. The image is read and its checksums
        ' verified before any field is compared against it. Each parse step overwrites the shared
        ' m_SetArray, m_CharPositionArray and m_ErrorCodeArray. Any exception, including bad
        ' numbers or missing entries in the stream, ends as status 350.
        Dim strGenesisPT3() As String = Nothing

        ' Set the port
        refCommManager.PortNo = g_ComPort

        Try  ' to check the interface

            ' Set up some initial states
            Dim blnSkipToLookAtControlTypeNumber As Boolean = False

            ' Get information about motor stored in motor
            m_ByteStreamVersion = 0
            ' A header without a Version field, or with an empty one, gives version 0. That skips
            ' the map type and BlakBox selection below and keeps index 0.
            If (UBound(m_HeaderValueArray) >= ByteStream.Version) Then
                If (m_HeaderValueArray(ByteStream.Version).ToString.Trim.Length > 0) Then m_ByteStreamVersion = Convert.ToInt32(m_HeaderValueArray(ByteStream.Version))
            End If

            ' Look at first two characters of sets
            If m_HeaderValueArray(ByteStream.CableTest).ToString.Trim.Length > 0 Then

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.CableTest).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' Loop through each connection set
                For intTemp As Integer = 0 To m_SetArray.Count - 1

                    ' Decode set of error code and error info
                    If (DecodeLine(m_SetArray(intTemp).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If

                    ' Decode line positions
                    If (DecodeLine(m_ErrorCodeArray(0).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If


                    ' Set up cable test value
                    Dim bytCableArray As Byte = 0
                    ' Cable sets are a ',' list of "pattern;status code", each pattern a ':' list
                    ' read from bit 7 down, where "1" sets that bit. Example: "1:0:1" gives 0xA0.
                    Dim intPowerCount As Integer = 7
                    For intTemp2 As Integer = 0 To CInt(m_CharPositionArray.Count) - 1
                        If m_CharPositionArray(intTemp2).ToString.Trim = "1" Then
                            bytCableArray = CByte(bytCableArray Or CByte(2 ^ intPowerCount))
                        End If
                        intPowerCount -= 1
                    Next

                    ' Did we pass the cable test
                    If (refCommManager.TestCableConnections(bytCableArray, UserMemory.ProductTypes.ILLEGAL_TYPE)) Then
                        ' Yes.
                        blnSkipToLookAtControlTypeNumber = True
                        ' The first set the motor passes ends the test, and passing any one set is
                        ' enough.
                        Exit For
                    End If
                Next

                ' If we did not pass the cable test then skip check everything was successful.
                If (Not blnSkipToLookAtControlTypeNumber) Then
                    ' No.
                    If (refCommManager.ErrorMessage.Length > 0 _
                    AndAlso refCommManager.ErrorMessage.IndexOf("cable_connections_failure", 1) < 0) Then
                        ' Reached when the comm manager reported an error that is not a cable
                        ' connection failure; its own message is shown with status 99. IndexOf
                        ' starts at the second character. AndAlso keeps it from running on an
                        ' empty message, where a start index of 1 would throw.
                        m_Status_Code = 99
                        m_Status_String = refCommManager.ErrorMessage
                        Return False
                    End If
                    ' m_ErrorCodeArray holds the last set decoded, so that set's status code is
                    ' reported. A non-numeric code throws and ends as 350.
                    m_Status_Code = CShort(m_ErrorCodeArray(1))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Did not pass cable test."
                    End If
                    Return False
                End If

            End If

            ' Check to see if the firmware for the motor is allowed to have this control program

            ' Did we just see if we could talk to the motor?
            If (m_HeaderValueArray(ByteStream.FirmwareRev).ToString.Length > 0) Then
                ' Let's compare the firmware information of the control file to what is actually in the motor

                ' Read motor firmware version
                Dim strFirmwareVersion As String = ""
                If (Not refCommManager.ReadFirmwareVersion(strFirmwareVersion, True)) Then
                    m_Status_Code = 40
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not read Firmware Version"
                    End If
                    Return False
                End If

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.FirmwareRev).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' Lets loop thru each firmware set
                blnSkipToLookAtControlTypeNumber = False
                ' Firmware sets are "version;status code". The motor's version must equal one of
                ' them exactly, ignoring case, and on no match the last set's code is reported.
                ' Unlike CableTest, the field is checked without Trim, so a field of only spaces
                ' still runs this test.
                For iFirmVer As Integer = 0 To m_SetArray.Count - 1

                    ' Decode set of error code and error info
                    If (DecodeLine(m_SetArray(iFirmVer).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If

                    ' Did the serial number interface revision in the list match the current serial number's interface revision?
                    If (m_ErrorCodeArray(0).ToString.ToUpper() = strFirmwareVersion.ToUpper()) Then
                        ' Yes.
                        blnSkipToLookAtControlTypeNumber = True
                        Exit For
                    End If
                Next

                ' If we did not pass the serial number test then skip the check everything was successful.
                If (Not blnSkipToLookAtControlTypeNumber) Then
                    ' No.
                    m_Status_Code = CShort(m_ErrorCodeArray(1))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Did not pass test for Firmware Version"
                    End If
                    Return False
                End If

            End If

            ' Memory map exist in this version?

            ' Initialize to the first one
            m_MapTypeIndex = 0
            ' Reset on every check, so ProgBlakBox writes only when this run found a supported
            ' BlakBox type.
            m_BlakBox = False

            ' If the byte stream has a version number then do the following check, otherwise just read in the first map
            If m_ByteStreamVersion > 0 Then

                ' Retrieve map type from motor
                If refCommManager.RequestMemoryMapType(Memory_Map_Type, BlakBoxType, True) Then

                    ' Does this byte stream have a memory location to support this b?
                    If m_HeaderValueArray(ByteStream.MemoryMapType).ToString.Trim.Length > 0 Then

                        ' Yes, lets decode the line
                        If (DecodeLine(m_HeaderValueArray(ByteStream.MemoryMapType).ToString.Trim(), m_CharPositionArray, m_DelimCharSet)) Then

                            ' Loop through and look for a memory map type
                            For iNumMap As Integer = 0 To CInt(m_CharPositionArray.Count) - 1
                                ' The MemoryMapType field is a ',' list of decimal map types, and
                                ' the position of the type the motor reported becomes
                                ' m_MapTypeIndex. A type not in the list, or a failed request,
                                ' leaves index 0.
                                If Convert.ToInt32(m_CharPositionArray(iNumMap)) = Memory_Map_Type Then
                                    ' we found one so set the index 
                                    m_MapTypeIndex = iNumMap
                                    Exit For
                                End If
                            Next

                        End If
                    End If

                    ' Now lets check if we have blakBox and that we support it
                    If m_HeaderValueArray(ByteStream.BlakBoxType).ToString.Trim.Length > 0 Then

                        ' Yes, lets decode the line
                        If (DecodeLine(m_HeaderValueArray(ByteStream.BlakBoxType).ToString.Trim(), m_CharPositionArray, m_DelimCharSet)) Then

                            ' Loop through and look for a memory map type
                            For iNumMap As Integer = 0 To CInt(m_CharPositionArray.Count) - 1
                                ' A reported type of 255, the initial value of BlakBoxType,
                                ' matches without turning BlakBox on.
                                If Convert.ToByte(m_CharPositionArray(iNumMap)) = BlakBoxType Then
                                    ' we found one so set the index 
                                    If BlakBoxType = 255 Then
                                        Exit For
                                    Else
                                        m_BlakBox = True
                                        Exit For
                                    End If
                                End If
                            Next

                        End If
                    End If
                End If
            End If

            ' Did not find the MPT in the list
            If (Not refCommManager.DetermineMPT(m_MPT, m_Rev, m_Type, True)) Then
                ' No.
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' Find what offset number the genesis_PT is in.
            strGenesisPT3 = Split(m_HeaderValueArray(ByteStream.MPT).ToString.Trim(), CStr(m_DelimCharSet))
            ' The MPT field is a ',' list of sets whose first ';' part is a decimal MPT. The
            ' position of the motor's MPT becomes m_Offset, which picks the column in map rows and
            ' in the ProgByOffset, ChecksumOffset, ChecksumBlockStartAddress and SerialNumOffset
            ' fields. It is separate from m_MapTypeIndex. m_Offset is not reset here, so with no
            ' match it keeps the value from the last run on this instance, 0 at first.
            For iGen As Integer = 0 To CInt(strGenesisPT3.Count) - 1
                Dim strTestGen() As String = Split(strGenesisPT3(iGen), m_DelimCharErrorCode)
                If (CInt(strTestGen(0)) = m_MPT) Then
                    ' found what set GenesisPT is in
                    m_Offset = iGen
                    Exit For
                End If
            Next

            ' Decode line
            If (DecodeLine(m_HeaderValueArray(ByteStream.MemLength).ToString.Trim(), m_CharPositionArray, m_DelimCharSet)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If
            Dim iTemp As Integer = 0
            If CInt(m_CharPositionArray.Count) > 1 Then iTemp = m_MapTypeIndex
            ' A single MemLength entry applies to every map type; otherwise the entry at
            ' m_MapTypeIndex is used. The value is decimal.
            numMemoryBytes = Convert.ToInt16(m_CharPositionArray(iTemp))

            ' Now we need the base address dependent on which structure we got back
            If (DecodeLine(m_HeaderValueArray(ByteStream.MemBaseAddress).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            iTemp = 0
            ' Get the correct base address since we have a structure back now
            If CInt(m_SetArray.Count) > 1 Then iTemp = m_MapTypeIndex

            ' Decode line
            If (DecodeLine(m_SetArray(iTemp).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' The base address halves are hex: "01:F4" gives high 0x01 and low 0xF4. Recovery
            ' files store them as decimal.
            baseMemHigh = Convert.ToByte(m_CharPositionArray(0), 16)
            baseMemLow = Convert.ToByte(m_CharPositionArray(1), 16)

            ' allocate space for byte array
            ReDim myByteArray(numMemoryBytes - 1)
            ' reset bool
            If (Not refCommManager.ReadMultipleByteMem(myByteArray, baseMemLow, baseMemHigh, numMemoryBytes)) Then
                ' Get the error code
                m_Status_Code = 50
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Unable to read data from connected motor." & vbCrLf & _
                                      "Failed to get appropriate response when reading user memory."
                End If
                Return False
            End If

            ' Check if all the data islegit
            If All_Fs_or_0s(0, numMemoryBytes) Then Return False

            ' Are there checksums to check?
            If (Not VerifyChecksums()) Then
                ' Checksums are verified before any field is compared, so the checks below only
                ' read an image whose blocks add up. Every False from VerifyChecksums is reported
                ' here as status 20, including its parse failures and blank-block result.
                m_Status_Code = 20
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Checksum error in data retrieved from motor." & vbCrLf & _
                                      "Cannot continue with motor programming operation."
                End If
                Return False
            End If

            ' Assume not a GenesisPT until proven otherwise
            Dim blnIsGenesisPT As Boolean = False

            ' Is there an MPT to look at?
            If (m_HeaderValueArray(ByteStream.MPT).ToString.Length > 0) Then
                ' Yes. Then maybe we can talk to this motor

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.MPTOffset).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If
                ' Now check if anything is there
                iTemp = 0
                If (CInt(m_SetArray.Count) > 1) Then
                    iTemp = m_MapTypeIndex
                End If
                ' Decode set of positions
                If (DecodeLine(m_SetArray(iTemp).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' An empty first address part skips the MPT test, leaving blnIsGenesisPT False.
                If (m_CharPositionArray(0) <> "") Then
                    ' A failed match here is not an error; it only means the control rev check
                    ' below still runs. Any status it set is replaced later by another check or by
                    ' the success status.
                    If CheckMemValue(ByteStream.MPT, ByteStream.MPTOffset) Then
                        blnIsGenesisPT = True
                    End If
                End If
            End If

            ' Let's compare the control rev information of the control file to what is actually in the motor

            ' A GenesisPT doesn't have a control rev value so skip the check
            If (m_HeaderValueArray(ByteStream.ControlRev).ToString.Length > 0 And Not blnIsGenesisPT) Then
                ' Compare the revision number
                If (Not CheckMemValue(ByteStream.ControlRev, ByteStream.ControlRevOffset)) Then
                    m_Status_Code = 250
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Control Rev Mismatch"
                    End If
                    Return False
                End If
            End If
            ' Compare the type number
            If (m_HeaderValueArray(ByteStream.ControlType).ToString.Length > 0) Then
                If (Not CheckMemValue(ByteStream.ControlType, ByteStream.ControlTypeOffset)) Then
                    m_Status_Code = 260
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Control Type Mismatch"
                    End If
                    Return False
                End If
            End If
            If (m_HeaderValueArray(ByteStream.VoltBits).ToString.Length > 0) Then
                ' Compare voltage LED value
                If (Not CheckMemValueBits(ByteStream.VoltBits, ByteStream.VoltageBitsOffset)) Then
                    m_Status_Code = 30
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Voltage mismatch"
                    End If
                    Return False
                End If
            End If
            ' Check the mech type
            If (m_HeaderValueArray(ByteStream.MechType).ToString.Length > 0) Then
                If (Not CheckMemValue(ByteStream.MechType, ByteStream.MechTypeOffset)) Then
                    m_Status_Code = 270
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Mechanical Type is incorrect"
                    End If
                    Return False
                End If
            End If
            ' An older tool revision limit has been exceeded so the program can't be used.
            If (m_HeaderValueArray(ByteStream.ToolRevLim).ToString.Length > 0) Then
                ' Passes when the motor byte is less than or equal to a listed limit, with the
                ' motor byte as the left operand.
                If (Not CheckMemValue(ByteStream.ToolRevLim, ByteStream.ToolRevLimOffset, "<=")) Then
                    m_Status_Code = 180
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Tool rev. limit exceeded. Software upgrade needed."
                    End If
                    Return False
                End If
            End If
            ' Check the feature set 1
            If (m_HeaderValueArray(ByteStream.FeatureSet1).ToString.Length > 0) Then
                If (Not CheckMemValueBits(ByteStream.FeatureSet1, ByteStream.FeatureSet1Offset)) Then
                    m_Status_Code = 280
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error ECM program is for a different FeatureSet1 than the motor being programmed."
                    End If
                    Return False
                End If
            End If
            ' Check the feature set 2
            If (m_HeaderValueArray(ByteStream.FeatureSet2).ToString.Length > 0) Then
                If (Not CheckMemValueBits(ByteStream.FeatureSet2, ByteStream.FeatureSet2Offset)) Then
                    m_Status_Code = 290
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error ECM program is for a different FeatureSet2 than the motor being programmed."
                    End If
                    Return False
                End If
            End If
            ' Check the Customer Letters
            If (m_HeaderValueArray(ByteStream.CustLetters).ToString.Length > 0) Then
                If (Not CheckMemValueChars(ByteStream.CustLetters, ByteStream.CustLettersOffset)) Then
                    m_Status_Code = 300
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error ECM program is for a different Customer than the motor being programmed."
                    End If
                    Return False
                End If
            End If

            m_Status_Code = 0
            m_Status_String = "Control check passed."
            Return True

        Catch ex As Exception

            ' Create error variables.
            m_Status_Code = 350
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "General error: "
            End If
            m_Status_String &= ex.ToString
            Console.WriteLine("The process failed: {0}.", ex.ToString())

            Return False

        End Try

    End Function

    ''' <summary>
    '''     Decode line from stream into string array.
    ''' </summary>
    ''' <param name="myString">             -String to be processed.
    ''' <param name="myArray">              -String to be processed.
    ''' <param name="DelimChar">            -Delimiter character to use to seperate the items in line.
    ''' <returns>   Returns  a boolean value - 
    '''              True        -Decode was successful.        
    '''              False       -Decode failed.      </returns>
    ''' <remarks>
    '''     Normal usage of this fucntion is to decode a string and place it into an array so that each gap is it's own member.
    '''     Pass in a line from the data stream. 
    ''' </remarks>
    Private Function DecodeLine(ByVal myString As String, ByRef myArray() As String, ByVal DelimChar As Char) As Boolean

        ' myArray is replaced, and most callers pass the shared m_SetArray, m_CharPositionArray or
        ' m_ErrorCodeArray, so each decode discards what the previous one left there. An empty
        ' string splits into one empty element, so callers test for empty fields themselves.
        ' Nothing throws.
        myArray = myString.Split(DelimChar)
        ' Should have filled in more than one field.
        If (myArray.Length > 0) Then
            ' Yes.
            ' Good to go.
            DecodeLine = True
        Else
            ' No.
            ' Bad news.
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse program byte string."
            End If
            DecodeLine = False
        End If

    End Function

    ''' <summary>
    '''     This function programs the ECM HEADER offset datat into the motor.
    ''' </summary>
    ''' <returns>   Returns a boolean value - 
    '''             True         -Connected motor was successfully updated.        
    '''             False        -Connected motor was not successfully updated.      </returns>
    ''' <remarks>
    '''     This function sends a sequence of commands to the connected motor. It sends the internal representation of the 
    '''     data to be changed in to the motor.
    ''' </remarks>
    Private Function ProgMemoryMap() As Boolean

        ' In progress
        Dim chk0 As Byte
        ' Steps run in this order: apply the map rows to myByteArray, set the programmed-by byte,
        ' recompute the checksums, read the serial number, save the recovery file, write and
        ' verify, then delete the recovery file. The recovery file is saved before anything is
        ' sent, so a write that fails after the erase can be restored with RecoverMotor. With a
        ' memory map line of one row or fewer, nothing is written and False is returned with the
        ' status CheckControl left.
        Dim chk1 As Byte
        Dim strMapSets() As String = Nothing
        Dim My235MemoryMap() As String = Nothing

        Dim strErrorInString As String = ""

        ' Change the memory map
        Try

            ' Did we find a memory map
            If m_MemoryMapArray.Length > 1 Then
                ' Find the part of the Memory Map that is in our interest
                ' m_MemoryMapArray(0) Header row So from 1 to GenesisPtMap.length -1
                ' ex:                 012,Shipped,Obsolete,ECM Set,Field,M3,LMR,IMR
                For intMap As Integer = 0 To m_MemoryMapArray.Count - 1
                    ' Decode line
                    If (DecodeLine(m_MemoryMapArray(intMap).ToString.Trim(), strMapSets, m_DelimCharSet)) Then
                    Else
                        ' Bad news.
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse Memory Map values passed in."
                        End If
                        Return False
                    End If

                    ' Got the section of the genesis pt memory map
                    If strMapSets.Length > m_Offset Then

                        ' Decode set of positions
                        If (DecodeLine(strMapSets(m_Offset).ToString.Trim(), m_SetArray, m_DelimCharPosition)) Then
                        Else
                            m_Status_Code = 320
                            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                            m_Status_String = ProgrammingError.LinkModeDescription
                            ' if there is a problem then retrieval of the description use this message instead.
                            If (m_Status_String = String.Empty) Then
                                m_Status_String = "Could not parse byte string passed in."
                            End If
                            Return False
                        End If
                        ' Each memory map row is a ',' list with one entry per MPT set, and entry
                        ' m_Offset is "hh:ll:mask:value", all hex. The address is the two halves
                        ' joined as text, so "01:F4" gives 0x01F4 = 500, used as an index into
                        ' myByteArray. A low half written with one digit shifts the value: "01:4"
                        ' gives 0x014. An index past the image throws and ends as status 350.
                        Dim tmpPtr As Short = Convert.ToInt16(m_SetArray(0) & m_SetArray(1), 16)
                        Dim setMask As Byte = Convert.ToByte(m_SetArray(2), 16)
                        Dim tmpValue As Byte = Convert.ToByte(m_SetArray(3), 16)
                        ' Only bits inside the mask change. Example: byte 0xB3 with mask 0x0F and
                        ' value 0x05 becomes (0xB3 And 0xF0) Or 0x05 = 0xB5. Value bits outside
                        ' the mask are dropped.
                        Dim ClrByte As Integer = myByteArray(tmpPtr) And Not setMask
                        Dim setByte As Byte = tmpValue And setMask
                        Dim xByte As Byte = ClrByte Or setByte
                        ' Rows are applied in stream order, starting from row 0, and a later row
                        ' that touches the same bits wins. A row with no entry at m_Offset is
                        ' skipped.
                        myByteArray(tmpPtr) = xByte

                    End If
                Next
                ' strErrorInString collects the steps reached so far; the Catch at the end puts it
                ' in front of the error text.
                strErrorInString = ("Memory Map Finished" & vbCr)

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.ProgByOffset).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' Decode set of positions
                If (DecodeLine(m_SetArray(m_Offset).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' change the programmed by value
                Dim tmpPtr2 As Short
                tmpPtr2 = Convert.ToInt16(m_CharPositionArray(0) & m_CharPositionArray(1), 16)
                ' ProgBy is set before the checksums below are computed, so any checksum whose
                ' block holds this byte includes the new value.
                myByteArray(tmpPtr2) = ProgBy
                strErrorInString &= "Programmed By Updated" & vbCr
                strErrorInString &= m_HeaderValueArray(ByteStream.ChecksumOffset).ToString.Trim & vbCr

                ' Calculate the checksum(s) and update it in the memory array; otherwise we will have the wrong checksum(s)
                ' for our updated memory array

                ' ex:                    023;022,022,019,023,023
                Dim CrossProgrammingArray() As String = Nothing
                ' ex:                    001ff,005c0
                Dim ChkSumStartAddrArray() As String = Nothing
                ' ex:                    01f4,01fc
                Dim ChkSumBlockStartAddrArray() As String = Nothing

                ' Decode the offset
                If (DecodeLine(m_HeaderValueArray(ByteStream.ChecksumBlockStartAddress).ToString.Trim(), CrossProgrammingArray, m_DelimCharCrossProgramming)) Then
                Else
                    ' Bad news.
                    SetProgrammingError(320, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse Checksum Block Start Addresses from byte stream data.")
                    Return False
                End If

                ' Decode the checksum start address offset
                If (DecodeLine(m_HeaderValueArray(ByteStream.ChecksumOffset).ToString.Trim(), My235MemoryMap, m_DelimCharErrorCode)) Then
                Else
                    ' Bad news.
                    SetProgrammingError(320, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse Memory Map values passed in.")
                    Return False
                End If

                ' Decode the checksum pair locations from the Cross Programming Array
                If (DecodeLine(CrossProgrammingArray(m_Offset).ToString.Trim, ChkSumStartAddrArray, m_DelimCharSet)) Then
                Else
                    ' Bad news.
                    SetProgrammingError(460, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse Checksum Block Start Addresses from cross programming data in byte stream.")
                    Return False
                End If

                ' Decode the checksum locations
                If (DecodeLine(My235MemoryMap(m_Offset).ToString.Trim, m_SetArray, m_DelimCharSet)) Then
                Else
                    SetProgrammingError(460, MELVAVELErrorMessage.ErrorMessageCategory.None, "Byte stream does not include memory locations for the checksums")
                    Return False
                End If

                ' Loop through and decode checksum block start addresses and checksum addresses
                For intSet2 As Integer = 0 To m_SetArray.Count - 1

                    ' Decode the Checksum Block Start Address
                    If (DecodeLine(ChkSumStartAddrArray(intSet2), ChkSumBlockStartAddrArray, m_DelimCharPosition)) Then
                    Else
                        SetProgrammingError(460, MELVAVELErrorMessage.ErrorMessageCategory.None, "Error decoding Checksum Block Start Address for checksum" & intSet2.ToString & " from byte stream.")
                        Return False
                    End If

                    ' Decode the checksum locations
                    If (DecodeLine(m_SetArray(intSet2).ToString.Trim, m_CharPositionArray, m_DelimCharPosition)) Then
                    Else
                        SetProgrammingError(460, MELVAVELErrorMessage.ErrorMessageCategory.None, "Byte stream does not include memory locations for the checksums")
                        Return False
                    End If

                    ' Convert to appropriate data types for checksum function.
                    Dim myBlockStartAddr As Short = Convert.ToInt16(ChkSumBlockStartAddrArray(0) & ChkSumBlockStartAddrArray(1), 16)
                    ' Checksum fields: ChecksumBlockStartAddress and ChecksumOffset each hold ';'
                    ' groups, and each group holds ',' entries of "hh:ll". Here
                    ' CrossProgrammingArray holds the block start groups and My235MemoryMap the
                    ' checksum location groups, with the group picked by m_Offset. The number of
                    ' checksums is the entry count of the location group, and the start group
                    ' needs at least that many entries.
                    Dim myChkSumAddr As Short = Convert.ToInt16(m_CharPositionArray(0) & m_CharPositionArray(1), 16)

                    ' Checksums are recomputed only after every map row and the programmed-by byte
                    ' have been applied. A byte in a block that changed after this point would
                    ' leave a stored pair that VerifyChecksums rejects on the next read. Each
                    ' block runs from its start to the byte before its location, and the pair goes
                    ' at the location and the byte after it.
                    Checksum(myByteArray, myBlockStartAddr, CShort(myChkSumAddr - 1), chk0, chk1)

                    ' Update flash checksum record.
                    myByteArray(myChkSumAddr) = chk0
                    myByteArray(myChkSumAddr + 1) = chk1

                Next

                ' Checksums updated
                strErrorInString &= "Checksums Updated" & vbCr

                ' Now let's take the serial number and get the location of the Serial Number in memory and save it
                ' so we can show it to the user later.

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.SerialNumOffset).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 400
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Byte stream does not include the memory location for the Serial number"
                    End If
                    Return False
                End If

                ' Decode set of positions
                If (DecodeLine(m_SetArray(m_Offset).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
                Else
                    m_Status_Code = 400
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Byte stream does not include the memory location for the Serial number"
                    End If
                    Return False
                End If

                ' Now let's grab the serial number so we can save it for the user
                Dim port_ptr As Short
                Dim serialNumberLong As Long
                port_ptr = Convert.ToInt16(m_CharPositionArray(0) & m_CharPositionArray(1), 16)
                ' X13 images hold the serial number least significant byte first at the
                ' SerialNumOffset address. Bytes 0x47, 0, 0, 0 give 71, shown as "00001Z". The 2.3
                ' image stores it the other way round.
                serialNumberLong = (Convert.ToInt64(myByteArray(port_ptr + 3)) << 24) + (Convert.ToInt64(myByteArray(port_ptr + 2)) << 16) + (Convert.ToInt64(myByteArray(port_ptr + 1)) << 8) + Convert.ToInt64(myByteArray(port_ptr))

                m_SerialNumber = Me.HextoBase36(serialNumberLong)
                strErrorInString &= "Serial Number Updated" & vbCr

                ' The serial number, with no extension, names the recovery file, the same name
                ' RecoverMotor looks for. An existing file blocks programming unless its creation
                ' time plus 30 days is before midnight today, so a recent recovery copy is never
                ' overwritten. Example: a file created at 10:00 is still kept on the 30th day
                ' after and replaced from the 31st day on.
                Dim myFileStream As String = m_RecoveryPath & m_SerialNumber

                ' Check if the file exist
                If (System.IO.File.Exists(myFileStream)) Then
                    ' Did it expire (30 days)?
                    If (System.IO.File.GetCreationTime(myFileStream).AddDays(30) < Today) Then
                        ' Yes.
                        ' Remove it.
                        System.IO.File.Delete(myFileStream)
                    Else
                        ' No.
                        ' Then move on.
                        m_Status_Code = 330
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Cannot save program file. File already exists."
                        End If
                        Return False
                    End If
                End If

                strErrorInString &= ("File Saved" & vbCr)

                ' write the stream to the file
                Try

                    ' Recovery file format, read back by RecoverMotor: a version line ("X13"
                    ' here), the byte count, the base address high and low, then one decimal value
                    ' per image byte. StreamWriter replaces any file of that name.
                    Using objWriter As New System.IO.StreamWriter(myFileStream)
                    ' Write the program version
                    objWriter.WriteLine("X13")
                    ' Let's now write the number of memory bytes 
                    objWriter.WriteLine(numMemoryBytes.ToString)
                    ' Let's now write the base memory address high
                    objWriter.WriteLine(baseMemHigh.ToString)
                    ' Let's now write the base memory address low
                    objWriter.WriteLine(baseMemLow.ToString)

                    ' Write each byte
                    Dim counter As Integer
                    While (counter <> myByteArray.Length)
                        objWriter.WriteLine(CInt(myByteArray(counter)))
                        counter = counter + 1
                    End While
                    objWriter.Close()
                    End Using

                    ' memory updated
                    strErrorInString &= "Program Memory Map Finished" & vbCr

                Catch ex As System.IO.IOException
                    ' Create error variables.
                    m_Status_Code = 350
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "General error: "
                    End If
                    m_Status_String &= ex.ToString
                    Return False
                End Try

                ' Write to motor (we always want to write to user memory)
                ' Write to motor
                If (writeMemMap()) Then
                    ' remove the recovery file
                    If System.IO.File.Exists(myFileStream) Then
                        ' The file is deleted only after writeMemMap verified every byte. On
                        ' failure it stays on disk for RecoverMotor.
                        System.IO.File.Delete(myFileStream)
                    End If
                    m_Status_Code = 0
                    m_Status_String = "Program written to motor successfully."
                    Return True
                End If

                ' Reached when writeMemMap failed; its status and message are kept.
                Return False
            End If

        Catch ex As Exception
            ' Create error variables.
            m_Status_Code = 350
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            ' Every exception in this method ends here as status 350, including index errors from
            ' short stream fields.
            m_Status_String = strErrorInString & vbCr & ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = strErrorInString & vbCr & "General error: "
            End If
            m_Status_String &= ex.ToString
            Return False
        End Try

        ' Should have not gotten here
        Return False

    End Function

    ''' <summary>
    '''     This function writes the memory array to the user memory of the motor and verifies it.
    ''' </summary>
    ''' <returns>   Returns a boolean value - 
    '''              True         -Memory was written and verified.
    '''              False        -Memory could not be written or verified. </returns>
    ''' <remarks>
    '''     Each step is retried up to three times before giving up.
    ''' </remarks>
    Private Function writeMemMap() As Boolean

        ' One counter is shared by all steps, so there are at most three attempts in total, not
        ' three per step. The status reported is the one from the step that failed last. Each
        ' retry starts over with data flash mode, the erase and the full write. Only retries call
        ' EnterPIPassthroughMode first, and if that call fails the method ends with no further
        ' attempt.
        Dim Counter As Integer = 0

Write_Mem:

        ' Did we fail before 
        If (Counter > 0) Then
            ' Yes.
            ' Then we need to re-establish our connection
            If (Not refCommManager.EnterPIPassthroughMode(True, True)) Then
                ' No.
                m_Status_Code = 150
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Unable to get Programming Interface Module to enter passthrough mode."
                End If
                Return False
            End If

            ' Let's let the tool get in process
            System.Threading.Thread.Sleep(100)
        End If

        ' Get into data flash mode (inc tib firmware check)
        If (refCommManager.EnterDataFlashMode() = False) Then

            Counter += 1

            ' should we try again
            If (Counter < 3) Then
                GoTo Write_Mem
            End If

            m_Status_Code = 70
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Motor failed to enter data flash mode."
            End If
            Return False
        End If

        ' erase the section that we want to write to
        If (refCommManager.EraseDataFlashMemory(CommManager.DataMemoryBlock.EEDataBlock, False, False) = False) Then

            Counter += 1

            ' should we try again
            If (Counter < 3) Then
                GoTo Write_Mem
            End If

            m_Status_Code = 100
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Motor erase failure."
            End If
            Return False
        End If

        ' Write the entire buffer
        If (refCommManager.WriteMultipleByteMem(myByteArray, baseMemLow, baseMemHigh, numMemoryBytes) = False) Then

            Counter += 1

            ' should we try again
            If (Counter < 3) Then
                GoTo Write_Mem
            End If

            m_Status_Code = 80
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Write to motor failure."
            End If
            Return False
        End If

        'Verify the data
        refCommManager.ExitDataFlashMode(False)

        ' The read-back goes into a separate buffer, so myByteArray is still the intended image if
        ' another attempt is needed.
        ReDim rdByteArray(numMemoryBytes - 1)

        ' Now that we wrote all the data then let read back all the bytes
        If refCommManager.ReadMultipleByteMem(rdByteArray, baseMemLow, baseMemHigh, numMemoryBytes) = False Then

            Counter += 1

            ' should we try again
            If (Counter < 3) Then
                GoTo Write_Mem
            End If

            m_Status_Code = 55
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Cannot read motor after programming"
            End If

            Return False
        End If

        ' Make sure all our bytes are the same now
        For intByteCounter As Integer = 0 To numMemoryBytes - 1
            ' Any differing byte repeats the whole sequence, erase included.
            If (myByteArray(intByteCounter) <> rdByteArray(intByteCounter)) Then

                Counter += 1

                ' should we try again
                If (Counter < 3) Then
                    GoTo Write_Mem
                End If

                ' Show the missmatch
                m_Status_Code = 200
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Validation of data written to motor failure."
                End If

                Return False

            End If
        Next

        ' We must return true
        Return True

    End Function

    ''' <summary>
    '''     This function programs the ECM2.3
    ''' </summary>
    ''' <returns>   Returns a boolean value - 
    '''              True         -Connected motor was successfully updated.        
    '''              False        -Connected motor was not successfully updated.      </returns>
    ''' <remarks>
    '''     This function sends a sequence of commands to the connected motor. It sends the internal representation of the 
    '''     data to be changed in to the motor.
    ''' </remarks>
    Private Function Prog23MemoryMap() As Boolean

        ' 2.3 map rows are not split per MPT set: each row is "hh:ll:mask:value" in hex, applied
        ' with the same mask rule as ProgMemoryMap. The image must hold at least 128 bytes for the
        ' fixed offsets below. Order: map rows, forced bits, check pairs and Xor bytes, serial
        ' number, recovery file, write23MemMap, then deleting the file.
        Try

            ' Did we have a memory map?
            If m_MemoryMapArray.Length > 1 Then
                ' Yes. Address memory gaps and then update.
                ' Find the part of the Memory Map that is in our interest
                ' m_MemoryMapArray(0) Header row So from 1 to GenesisPtMap.length -1
                ' ex:                 012,Shipped,Obsolete,ECM Set,Field,M3,LMR,IMR

                For intMap As Integer = 0 To m_MemoryMapArray.Count - 1

                    ' Decode line
                    If (DecodeLine(m_MemoryMapArray(intMap).ToString.Trim(), m_SetArray, m_DelimCharPosition)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If

                    ' Get address, setmask, value
                    Dim tmpPtr As Short = Convert.ToInt16(m_SetArray(0) & m_SetArray(1), 16)
                    Dim setMask As Byte = Convert.ToByte(m_SetArray(2), 16)
                    Dim tmpValue As Byte = Convert.ToByte(m_SetArray(3), 16)
                    Dim ClrByte As Integer = myByteArray(tmpPtr) And Not setMask
                    Dim setByte As Byte = tmpValue And setMask
                    Dim xByte As Byte = ClrByte Or setByte
                    myByteArray(tmpPtr) = xByte

                Next

                ' Set the bit in memory 
                ' PB5 of PortB is associated with ECM2.3
                Dim portAddr1 As Short = 76
                ' These two bytes are forced after the map rows, so no row can change bit 7 of
                ' byte 76 or 77. They are forced before the sums, which cover both bytes.
                myByteArray(portAddr1) = Convert.ToByte(myByteArray(portAddr1) Or &H80)
                myByteArray(portAddr1 + 1) = Convert.ToByte(myByteArray(portAddr1 + 1) And &H7F)

                ' Legacy 2.3 image layout, written here and checked by ReadEELegacy. Bytes 0..37
                ' are data and 38..39 their check pair. Bytes 40..77 are the spare copy and 78..79
                ' its pair. Bytes 80..119 hold data Xor spare, byte for byte, including the pairs
                ' at 118..119. Bytes 120..127 are outside every sum, and the serial number at
                ' 124..127 lies there.
                Dim loopCount As Integer
                Dim chksumHighByte As Short
                Dim chksumLowByte As Short
                Dim chksumHighByteSum As Short
                Dim chksumLowByteSum As Short
                chksumHighByte = 0
                chksumLowByte = 0
                chksumHighByteSum = 0
                chksumLowByteSum = 0
                ' chksumHighByte is the running sum and chksumLowByte the sum of sums, both Mod
                ' 256, over 19 byte pairs. The loop therefore covers 0..37 and 40..77 and writes
                ' Xor bytes 80..117. The pair bytes are set after the loop, so they are not part
                ' of these sums.
                For intCounter As Integer = 0 To 18

                    ' now do both checksums
                    For loopCount = 0 To 1

                        ' add and mod data bytes
                        chksumHighByte = Convert.ToInt16((chksumHighByte + myByteArray((2 * intCounter) + loopCount)) Mod 256)

                        chksumLowByte = Convert.ToInt16((chksumLowByte + chksumHighByte) Mod 256)

                        ' add and mod spare bytes
                        chksumHighByteSum = Convert.ToInt16((chksumHighByteSum + myByteArray(2 * intCounter + 40 + loopCount)) Mod 256)
                        chksumLowByteSum = Convert.ToInt16((chksumLowByteSum + chksumHighByteSum) Mod 256)

                        ' XOR Data Memory with Spare Memory
                        myByteArray(2 * intCounter + 80 + loopCount) = myByteArray(2 * intCounter + loopCount) Xor myByteArray(2 * intCounter + 40 + loopCount)

                    Next
                Next

                ' Determine the Lower Byte of first Pair of Checksums Bytes
                myByteArray(38) = Convert.ToByte((256 - CShort((chksumHighByte + chksumLowByte)) Mod 256) Mod 256)
                ' Determine the Lower Byte of second Pair of Checksum Bytes
                myByteArray(78) = Convert.ToByte((256 - CShort((chksumHighByteSum + chksumLowByteSum)) Mod 256) Mod 256)

                ' Determine the High Byte of first Pair of Checksum Bytes
                myByteArray(39) = Convert.ToByte((chksumLowByte))
                ' Determine the High Byte of second Pair of Checksum Bytes
                myByteArray(79) = Convert.ToByte((chksumLowByteSum))

                ' XOR Data Memory Sum with Spare Memory
                myByteArray(118) = myByteArray(38) Xor myByteArray(78)
                ' The Xor of the check pairs must come after both pairs are final. Moved above the
                ' pair assignments, these two lines would store the Xor of the old bytes.
                myByteArray(119) = myByteArray(39) Xor myByteArray(79)

                ' Now let's take the serial number and get the location of the Serial Number in memory and save it
                ' so we can show it to the user later.

                ' Now let's grab the serial number so we can save it for the user
                Dim port_ptr As Short
                ' The 2.3 serial number is read most significant byte first from 124..127: 0, 0,
                ' 0, 0x47 gives 71, shown as "00001Z".
                port_ptr = 124

                Dim SerNum As Long
                SerNum = (Convert.ToInt64(myByteArray(port_ptr)) << 24) + (Convert.ToInt64(myByteArray(port_ptr + 1)) << 16) + (Convert.ToInt64(myByteArray(port_ptr + 2)) << 8) + Convert.ToInt64(myByteArray(port_ptr + 3))

                m_SerialNumber = Me.HextoBase36(SerNum)

                ' Same naming, expiry and file format rules as ProgMemoryMap. The version line
                ' "2.3" makes RecoverMotor use write23MemMap. The count and base address saved are
                ' those decoded by CheckECM23Control, while the legacy write always sends 0x80
                ' bytes from address 0.
                Dim myFileStream As String = m_RecoveryPath & m_SerialNumber

                ' Check if the file exist
                If (System.IO.File.Exists(myFileStream)) Then
                    ' Did it expire (30 days)?
                    If (System.IO.File.GetCreationTime(myFileStream).AddDays(30) < Today) Then
                        ' Yes.
                        ' Remove it.
                        System.IO.File.Delete(myFileStream)
                    Else
                        ' No.
                        ' Then move on.
                        m_Status_Code = 330
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Cannot save program file. File already exists."
                        End If
                        Return False
                    End If
                End If

                ' let's now write the program
                Try
                    Using objWriter As New System.IO.StreamWriter(myFileStream)
                    ' Write the program version
                    objWriter.WriteLine("2.3")
                    ' Let's now write the number of memory bytes 
                    objWriter.WriteLine(numMemoryBytes.ToString)
                    ' Let's now write the base memory address high
                    objWriter.WriteLine(baseMemHigh.ToString)
                    ' Let's now write the base memory address low
                    objWriter.WriteLine(baseMemLow.ToString)

                    ' Write each byte
                    Dim counter As Integer
                    While (counter <> myByteArray.Length)
                        objWriter.WriteLine(CInt(myByteArray(counter)))
                        counter = counter + 1
                    End While
                    objWriter.Close()
                    End Using
                Catch ex As System.IO.IOException
                    ' Create error variables.
                    m_Status_Code = 350
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "General error: "
                    End If
                    m_Status_String &= ex.ToString
                    Return False
                End Try

                ' Write to motor (we always want to write to user memory)
                ' Write to motor
                If (write23MemMap()) Then

                    ' remove the recovery file
                    If System.IO.File.Exists(myFileStream) Then
                        System.IO.File.Delete(myFileStream)
                    End If
                    m_Status_Code = 0
                    m_Status_String = "Program written to motor successfully."
                    Return True
                End If

                Return False

            End If

        Catch ex As Exception
            ' Create error variables.
            m_Status_Code = 350
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "General error: "
            End If
            m_Status_String &= ex.ToString
            Return False
        End Try

        ' should have not gotten here
        Return False
    End Function

    ''' <summary>
    '''     This function programs the ECM memory in user memory of the motor. Also updates the serial number.
    ''' </summary>
    ''' <returns>   Returns a boolean value - 
    '''              True        -Program was loaded into the motor successfully.        
    '''              False       -Program was not loaded into the motor successfully.      </returns>
    ''' <remarks>
    '''     The 2.3x tools use an old start-up procedure. This is why it requires
    '''     a different way of writing to memory. This whole procedure is implemented using the same algorithm as the
    '''     legacy tools.
    ''' </remarks>
    Private Function write23MemMap() As Boolean

        ' Check if we wrote the data successfully
        Dim Counter As Integer = 0
        ' WriteEELegacy writes m_Status_String directly through its message argument, so each
        ' attempt replaces the previous text. After three failed attempts, an empty message means
        ' no step gave a reason and status 80 is looked up. Otherwise statusCode from the last
        ' attempt is kept along with its message.
        Dim statusCode As Short = 0
        Do
            If (WriteEELegacy(myByteArray, m_Status_String, statusCode)) Then
                Return True
            End If
            Counter += 1
        Loop While (Counter < 3)

        ' Did the write give us a message?
        If (m_Status_String = String.Empty) Then

            m_Status_Code = 80
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
        Else
            ' Use the new error code
            m_Status_Code = statusCode
        End If

        ' if there is a problem then retrieval of the description use this message instead.
        If (m_Status_String = String.Empty) Then
            m_Status_String = "Write to motor failure."
        End If
        Return False

    End Function

    ''' <summary>
    '''     This function programs the BlakBox
    ''' </summary>
    ''' <returns>   Returns a boolean value - 
    '''             True         -Connected motor was successfully updated.        
    '''             False        -Connected motor was not successfully updated.      </returns>
    ''' <remarks>
    '''     This function sends a sequence of commands to the connected motor. It sends the internal representation of the 
    '''     data to be changed in to the motor.
    ''' </remarks>
    Private Function ProgBlakBox() As Boolean

        ' Runs after the main memory was written and verified, so a failure here returns False
        ' with the new map already in the motor. It returns True without writing when m_BlakBox is
        ' False, when the stream has no third line, or when that line has one row or fewer. Each
        ' row is a ',' list per map type. The chosen entry holds six hex parts, joined in pairs
        ' into a 16 bit address, value and mask: "00:10:00:01:00:FF" gives 0x0010, 0x0001 and
        ' 0x00FF.
        Dim My235MemoryMap() As String = Nothing
        Dim iTemp As Integer = 0
        Try

            ProgBlakBox = True

            ' Did we have a BlakBox?
            If m_BlakBox = False Then Return True

            ' Did we have a BlakBox?
            If m_StringArray.Length > 2 Then

                'Did we find any data?
                If m_BlakBoxArray.Length > 1 Then

                    ' Loop thru all blakbox data
                    For intMap As Integer = 0 To m_BlakBoxArray.Count - 1

                        ' Decode line
                        If (DecodeLine(m_BlakBoxArray(intMap).ToString.Trim(), My235MemoryMap, m_DelimCharSet)) Then
                        Else
                            ' Cannot decode do not continue
                            m_Status_Code = 320
                            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                            m_Status_String = ProgrammingError.LinkModeDescription
                            ' if there is a problem then retrieval of the description use this message instead.
                            If (m_Status_String = String.Empty) Then
                                m_Status_String = "Could not parse BlakBox data passed in."
                            End If
                            Return False
                        End If

                        ' A row with a single entry applies to every map type.
                        If My235MemoryMap.Count > 1 Then iTemp = m_MapTypeIndex Else iTemp = 0

                        ' Decode line
                        If (DecodeLine(My235MemoryMap(iTemp).ToString.Trim(), m_SetArray, m_DelimCharPosition)) Then
                        Else
                            ' Cannot decode do not continue
                            m_Status_Code = 320
                            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                            m_Status_String = ProgrammingError.LinkModeDescription
                            ' if there is a problem then retrieval of the description use this message instead.
                            If (m_Status_String = String.Empty) Then
                                m_Status_String = "Could not parse byte string passed in."
                            End If
                            Return False
                        End If

                        ' Get Address, Value, and Mask 
                        Dim AddressValue As Short = Convert.ToInt16(m_SetArray(0) & m_SetArray(1), 16)
                        Dim ValueShift As Short = Convert.ToInt16(m_SetArray(2) & m_SetArray(3), 16)
                        Dim MaskShift As Short = Convert.ToInt16(m_SetArray(4) & m_SetArray(5), 16)

                        If Not refCommManager.WriteSecondaryMemory(myByteArray, AddressValue, ValueShift, MaskShift) Then
                            ' No, then we will abort
                            m_Status_Code = 340
                            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                            m_Status_String = ProgrammingError.LinkModeDescription
                            ' if there is a problem then retrieval of the description use this message instead.
                            If (m_Status_String = String.Empty) Then
                                m_Status_String = "Could not update BlakBox memory."
                            End If
                            Return False
                        End If

                    Next

                    'memory is written
                    m_Status_Code = 0
                    m_Status_String = "BlakBox memory written successfully."
                    Return True

                End If
            End If

        Catch ex As Exception
            ' Create error variables.
            m_Status_Code = 350
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "General error: "
            End If
            m_Status_String &= ex.ToString
            Return False
        End Try

    End Function

    ''' <summary>
    '''     This function checks the interface, cable, firmware and voltage of the connected motor.
    ''' </summary>
    ''' <returns>   Returns  a boolean value - 
    '''              True     -Connected motor passed all control checks.        
    '''              False    -Connected motor failed at least one control check.      </returns>
    ''' <remarks>
    '''     This function sends a series of commands to the connected motor or an integrated detent module 
    '''     to collect current specifications and configuration data. It first reads the specifications don't change
    '''     during the life of the product like product line, voltage, and firmware version and then compares those
    '''     members to the ECM upgrade definition. If the connected motor does not meet the designated control 
    '''     requirements in the specified tool then the ECM upgrade definition will not be written to the connected 
    '''     motor. The second part of this function reads specifications that need to be increased such as signal level conditions, torque setting accuracy
    '''     range information, etc, and compares it to the control check program to ensure that the connected motor has the proper
    '''     specifications. If the connected motor does not meet the designated control requirements in the program
    '''     then the program will not be written to the connected motor.
    '''
    '''     This is a private function to be called from ProgramController.
    '''
    ''' </remarks>
    Private Function CheckECM23Control() As Boolean

        ' Same cable and firmware tests as CheckControl, then the 2.3 differences. There is no map
        ' type, MPT or BlakBox selection. MemLength and MemBaseAddress are ':' lists of decimal
        ' numbers. The memory read and its checksum test are done by ReadEELegacy. m_MapTypeIndex
        ' is not set here, so CheckMemValue uses whatever this instance holds, 0 until an X13
        ' check changes it. blnIsGenesisPT stays False, so a non-empty ControlRev field is always
        ' compared.
        Try  ' to check the interface

            ' Set up some initial states
            Dim blnSkipToLookAtControlTypeNumber As Boolean = False

            ' Look at first two characters of sets
            If m_HeaderValueArray(ByteStream.CableTest).ToString.Trim.Length > 0 Then

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.CableTest).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' Loop through each connection set
                For intTemp As Integer = 0 To m_SetArray.Count - 1

                    ' Decode set of error code and error info
                    If (DecodeLine(m_SetArray(intTemp).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If

                    ' Decode line positions
                    If (DecodeLine(m_ErrorCodeArray(0).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If


                    ' Set up cable test value
                    Dim bytCableArray As Byte = 0
                    Dim intPowerCount As Integer = 7
                    For intTemp2 As Integer = 0 To CInt(m_CharPositionArray.Count) - 1
                        If m_CharPositionArray(intTemp2).ToString.Trim = "1" Then
                            bytCableArray = CByte(bytCableArray Or CByte(2 ^ intPowerCount))
                        End If
                        intPowerCount -= 1
                    Next

                    ' Did we pass the cable test
                    If (refCommManager.TestCableConnections(bytCableArray, UserMemory.ProductTypes.ILLEGAL_TYPE)) Then
                        ' Yes.
                        blnSkipToLookAtControlTypeNumber = True
                        Exit For
                    End If
                Next

                ' If we did not pass the cable test then skip check everything was successful.
                If (Not blnSkipToLookAtControlTypeNumber) Then
                    ' No.
                    If (refCommManager.ErrorMessage.Length > 0 _
                    AndAlso refCommManager.ErrorMessage.IndexOf("cable_connections_failure", 1) < 0) Then
                        m_Status_Code = 99
                        m_Status_String = refCommManager.ErrorMessage
                        Return False
                    End If
                    m_Status_Code = CShort(m_ErrorCodeArray(1))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Did not pass cable test."
                    End If
                    Return False
                End If

            End If

            ' Check to see if the firmware for the motor is allowed to have this control program

            ' Did we just see if we could talk to the motor?
            If (m_HeaderValueArray(ByteStream.FirmwareRev).ToString.Length > 0) Then

                ' Read motor firmware version
                Dim strFirmwareVersion As String = ""
                If (Not refCommManager.ReadFirmwareVersion(strFirmwareVersion, True)) Then
                    m_Status_Code = 40
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Unable to read data from connected motor." & vbCrLf & _
                                          "Failed to get appropriate response when fetching controller firmware version information."
                    End If
                    Return False
                End If

                ' Decode line
                If (DecodeLine(m_HeaderValueArray(ByteStream.FirmwareRev).ToString.Trim(), m_SetArray, m_DelimCharSet)) Then
                Else
                    m_Status_Code = 320
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Could not parse byte string passed in."
                    End If
                    Return False
                End If

                ' Lets loop thru each firmware set
                blnSkipToLookAtControlTypeNumber = False
                For iFirmVer As Integer = 0 To m_SetArray.Count - 1

                    ' Loop thru to see the FirmwareRev contain what offset
                    If (DecodeLine(m_SetArray(iFirmVer).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
                    Else
                        m_Status_Code = 320
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Could not parse byte string passed in."
                        End If
                        Return False
                    End If

                    ' Was the serial number interface revision in the list equal to the current serial number's interface revision?
                    If (m_ErrorCodeArray(0).ToString.ToUpper() = strFirmwareVersion.ToUpper()) Then
                        ' Yes.
                        blnSkipToLookAtControlTypeNumber = True
                        Exit For
                    End If
                Next

                ' If we did not pass the serial number test then skip the check everything was successful.
                If (Not blnSkipToLookAtControlTypeNumber) Then
                    ' No.
                    m_Status_Code = CShort(m_ErrorCodeArray(1))
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Did not pass test for Firmware Version"
                    End If
                    Return False
                End If

            End If

            ' Decode line
            If (DecodeLine(m_HeaderValueArray(ByteStream.MemLength).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If
            ' Only the first entry is used as the byte count, and ReadEELegacy needs it to be at
            ' least 128.
            numMemoryBytes = Convert.ToInt16(m_CharPositionArray(0))

            ' Now we need the base address dependent on which structure we got back
            If (DecodeLine(m_HeaderValueArray(ByteStream.MemBaseAddress).ToString.Trim(), m_CharPositionArray, m_DelimCharPosition)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If
            ' Decimal here, unlike the hex base address in the X13 path. These two values are only
            ' saved into the recovery file; the legacy read and write always use address 0 and
            ' 0x80 bytes.
            baseMemHigh = Convert.ToByte(m_CharPositionArray(0))
            baseMemLow = Convert.ToByte(m_CharPositionArray(1))

            ' allocate space for byte array
            ReDim myByteArray(numMemoryBytes - 1)
            ' ReadEELegacy fills myByteArray in place and reports through m_Status_String. On
            ' failure its own code (20, 24 or 25) is kept, unless it left no message, in which
            ' case status 50 is looked up instead.
            Dim shtCheckSumResults As Short = 0
            ' reset bool
            If (Not ReadEELegacy(myByteArray, m_Status_String, shtCheckSumResults)) Then
                ' No.
                If (m_Status_String = String.Empty) Then
                    ' No.
                    ' Get the error code
                    m_Status_Code = 50
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                Else
                    ' Use the code returned by the read
                    m_Status_Code = shtCheckSumResults
                End If
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Unable to read data from connected motor." & vbCrLf & _
                                      "Failed to get appropriate response when reading user memory."
                End If

                Return False
            End If


            ' Assume not a GenesisPT until proven otherwise
            Dim blnIsGenesisPT As Boolean = False

            ' A GenesisPT doesn't have a control rev value so skip the check
            If (m_HeaderValueArray(ByteStream.ControlRev).ToString.Length > 0 And Not blnIsGenesisPT) Then
                ' Compare the revision number
                If (Not CheckMemValue(ByteStream.ControlRev, ByteStream.ControlRevOffset)) Then
                    m_Status_Code = 250
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Control Rev Mismatch"
                    End If
                    Return False
                End If
            End If
            ' Compare the type number
            If (m_HeaderValueArray(ByteStream.ControlType).ToString.Length > 0) Then
                If (Not CheckMemValue(ByteStream.ControlType, ByteStream.ControlTypeOffset)) Then
                    m_Status_Code = 260
                    ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                    m_Status_String = ProgrammingError.LinkModeDescription
                    ' if there is a problem then retrieval of the description use this message instead.
                    If (m_Status_String = String.Empty) Then
                        m_Status_String = "Error Control Type Mismatch"
                    End If
                    Return False
                End If
            End If
            ' CustLetters is optional in 2.3 streams, so the header may end before this field.
            If (m_HeaderValueArray.Length > ByteStream.CustLetters) Then
                If m_HeaderValueArray(ByteStream.CustLetters).Length > 0 Then
                    ' Check the Customer Letters
                    If (Not CheckMemValueChars(ByteStream.CustLetters, ByteStream.CustLettersOffset)) Then
                        m_Status_Code = 300
                        ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                        m_Status_String = ProgrammingError.LinkModeDescription
                        ' if there is a problem then retrieval of the description use this message instead.
                        If (m_Status_String = String.Empty) Then
                            m_Status_String = "Error ECM program is for a different Customer than the motor being programmed."
                        End If
                        Return False
                    End If
                End If
            End If

            m_Status_Code = 0
            m_Status_String = "Control check passed."
            Return True

        Catch ex As Exception

            ' Create error variables.
            Console.WriteLine("The process failed: {0}.", ex.ToString())
            m_Status_Code = 350
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "General error: "
            End If
            m_Status_String &= ex.ToString
            Return False

        End Try

    End Function

    ''' <summary>
    '''     Check if data matches offset 
    ''' </summary>
    ''' <param name="valuePtr">         Offset pointer of value in the stream.
    ''' <param name="memPtr">           -Offset pointer of memory address in the stream.
    ''' <param name="strOperation">     -Operation to use to check the values.   </param>
    ''' <returns></returns>
    ''' <remarks>
    '''     This function looks in the stream and compares the values according to the strOperation 
    '''     and then returns a true if it matched. 
    ''' </remarks>
    Private Function CheckMemValue(ByVal valuePtr As ByteStream, ByVal memPtr As ByteStream, Optional ByVal strOperation As String = "=") As Boolean
        ' valuePtr's field is a ',' list of "decimal value;status code" sets. memPtr's field gives
        ' the "hh:ll" address of the byte in myByteArray. The check passes when the byte meets
        ' strOperation against any set, with the motor byte on the left: "<=" with value 5 passes
        ' for bytes 0..5. Operators not listed fall to Case Else and compare for equality. On no
        ' match the last set's code is reported, and a non-numeric code makes CShort throw.
        CheckMemValue = False
        ' assume pass
        Dim MtrTypeFound As Boolean = False
        If m_HeaderValueArray(CInt(memPtr)).ToString.Trim.Length = 0 Then
            ' problem in program file since there is no memory address
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If

        ' Decode set
        If (DecodeLine(m_HeaderValueArray(CInt(memPtr)).ToString.Trim, m_SetArray, m_DelimCharSet)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If

        ' Find what set pointer we are talking about
        Dim intLineForPosition As Integer = 0
        ' The address field has one entry per map type. With several entries, the one at
        ' m_MapTypeIndex is used. With fewer than m_MapTypeIndex + 1 entries the check passes
        ' without comparing, and that includes a single entry once m_MapTypeIndex is 1 or more. A
        ' single entry is only read while m_MapTypeIndex is 0.
        If m_SetArray.Count > 1 AndAlso m_SetArray.Count > m_MapTypeIndex Then
            intLineForPosition = m_MapTypeIndex
        ElseIf m_SetArray.Count <= m_MapTypeIndex Then
            ' No map type found then its a pass
            Return True
        End If

        ' Decode set of positions
        If (DecodeLine(m_SetArray(intLineForPosition).ToString.Trim, m_CharPositionArray, m_DelimCharPosition)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If

        ' Look up value in the ECM file
        Dim port_ptr As Short = Convert.ToInt16(m_CharPositionArray(0) & m_CharPositionArray(1), 16)

        ' Decode set
        If (DecodeLine(m_HeaderValueArray(CInt(valuePtr)).ToString.Trim, m_SetArray, m_DelimCharSet)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If

        ' Loop thru the values in from the file
        For intTemp As Integer = 0 To m_SetArray.Count - 1

            ' Decode set of error code and error info
            If (DecodeLine(m_SetArray(intTemp).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' Compare according to the operation asked for
            Dim Operator_Value As String = strOperation
            Select Case Operator_Value
                Case "<"
                    ' Less than
                    If (myByteArray(CInt(port_ptr)) < Convert.ToDouble(m_ErrorCodeArray(0))) Then
                        MtrTypeFound = True
                    Else
                        ' Only for the MPT check: a motor byte of 0 stops at the first set that
                        ' does not match and returns False without setting a status, rather than
                        ' trying the remaining sets.
                        If (memPtr = ByteStream.MPTOffset AndAlso myByteArray(CInt(port_ptr)) = 0) Then
                            Return False
                        End If
                    End If
                Case ">"
                    ' Greater than
                    If (myByteArray(CInt(port_ptr)) > Convert.ToDouble(m_ErrorCodeArray(0))) Then
                        MtrTypeFound = True
                    Else
                        If (memPtr = ByteStream.MPTOffset AndAlso myByteArray(CInt(port_ptr)) = 0) Then
                            Return False
                        End If
                    End If
                Case "<="
                    ' Less than or equal to
                    If (myByteArray(CInt(port_ptr)) <= Convert.ToDouble(m_ErrorCodeArray(0))) Then
                        MtrTypeFound = True
                    Else
                        If (memPtr = ByteStream.MPTOffset AndAlso myByteArray(CInt(port_ptr)) = 0) Then
                            Return False
                        End If
                    End If
                Case ">="
                    ' Greater than or equal to
                    If (myByteArray(CInt(port_ptr)) >= Convert.ToDouble(m_ErrorCodeArray(0))) Then
                        MtrTypeFound = True
                    Else
                        If (memPtr = ByteStream.MPTOffset AndAlso myByteArray(CInt(port_ptr)) = 0) Then
                            Return False
                        End If
                    End If
                Case "<>"
                    ' Not equal. 
                    If (myByteArray(CInt(port_ptr)) <> Convert.ToDouble(m_ErrorCodeArray(0))) Then
                        MtrTypeFound = True
                    Else
                        If (memPtr = ByteStream.MPTOffset AndAlso myByteArray(CInt(port_ptr)) = 0) Then
                            Return False
                        End If
                    End If
                Case Else
                    ' Equals
                    If (Convert.ToDouble(m_ErrorCodeArray(0)) = myByteArray(CInt(port_ptr))) Then
                        MtrTypeFound = True
                    Else
                        If (memPtr = ByteStream.MPTOffset AndAlso myByteArray(CInt(port_ptr)) = 0) Then
                            Return False
                        End If
                    End If
            End Select

            ' Did we find a match?
            If (MtrTypeFound) Then
                Exit For
            End If
        Next

        ' Did we find a match?
        If (Not MtrTypeFound) Then
            ' Bad news.
            m_Status_Code = CShort(m_ErrorCodeArray(1))
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            Return False
        End If

        ' Good to go.
        Return True

    End Function

    ''' <summary>
    '''     Check to see if the program matches of that bit offset.
    ''' </summary>
    ''' <param name="valuePtr">     Offset value in the datastream.
    ''' <param name="memPtr">       Offset memory value in the datastream.    </param>
    ''' <returns></returns>
    ''' <remarks>
    '''     This function compares a bit and returns a true if bit is on.
    ''' </remarks>
    Private Function CheckMemValueBits(ByVal valuePtr As ByteStream, ByVal memPtr As ByteStream) As Boolean

        ' valuePtr's field is a ',' list of "pattern;status code" sets, each pattern a ':' list
        ' read from bit 7 down. "1" entries must be set and "0" entries clear in the motor byte;
        ' any other entry, an empty one included, is not checked. Example: "1:0:x" needs bit 7 set
        ' and bit 6 clear, giving a set mask of 0x80 and a clear mask of 0x40. The first set
        ' meeting both masks passes; otherwise the last set's code is reported.
        CheckMemValueBits = False
        ' assume pass
        Dim MtrTypeFound As Boolean = False
        If m_HeaderValueArray(CInt(memPtr)).ToString.Trim.Length = 0 Then
            ' problem in program file since there is no memory address
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in. (Voltage Bits)"
            End If
            Return False
        End If

        ' Decode set
        If (DecodeLine(m_HeaderValueArray(CInt(memPtr)).ToString.Trim, m_SetArray, m_DelimCharSet)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in. (Voltage Bits)"
            End If
            Return False
        End If

        ' Find what set pointer we are talking about
        Dim intLineForPosition As Integer = 0
        ' A single address entry applies to every map type. With more than one, the entry at
        ' m_MapTypeIndex is used.
        If m_SetArray.Count > 1 Then
            intLineForPosition = m_MapTypeIndex
        End If

        ' Decode set of positions
        If (DecodeLine(m_SetArray(intLineForPosition).ToString.Trim, m_CharPositionArray, m_DelimCharPosition)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in. (Voltage Bits)"
            End If
            Return False
        End If

        ' Look up value in the ECM file
        Dim port_ptr As Short = Convert.ToInt16(m_CharPositionArray(0) & m_CharPositionArray(1), 16)

        ' Decode set
        If (DecodeLine(m_HeaderValueArray(CInt(valuePtr)).ToString.Trim, m_SetArray, m_DelimCharSet)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If

        ' Loop thru each voltage set
        For intSet As Integer = 0 To m_SetArray.Count - 1

            ' Decode set of error code and error info
            If (DecodeLine(m_SetArray(intSet).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' Decode set of positions
            If (DecodeLine(m_ErrorCodeArray(0).ToString.Trim, m_CharPositionArray, m_DelimCharPosition)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' Set up bit mask of the bits that must be set
            Dim bytCableArray As Byte = 0
            ' Eight entries fill bits 7..0. Fewer entries leave the low bits out of both masks, so
            ' those bits are never checked.
            Dim intPowerCount As Integer = 7
            For intTemp2 As Integer = 0 To CInt(m_CharPositionArray.Count) - 1
                If m_CharPositionArray(intTemp2).ToString.Trim = "1" Then
                    bytCableArray = CByte(bytCableArray Or CByte(2 ^ intPowerCount))
                End If
                intPowerCount -= 1
            Next

            ' Check to see if all the bits are set
            If (bs.IsBitSet(myByteArray(port_ptr), bytCableArray)) Then

                ' Set up bit mask of the bits that must be reset
                bytCableArray = 0
                ' Rebuilt from the same pattern, this time for the bits that must be clear in the
                ' same byte.
                intPowerCount = 7
                For intTemp2 As Integer = 0 To CInt(m_CharPositionArray.Count) - 1
                    If m_CharPositionArray(intTemp2).ToString.Trim = "0" Then
                        bytCableArray = CByte(bytCableArray Or CByte(2 ^ intPowerCount))
                    End If
                    intPowerCount -= 1
                Next

                ' Check to see if all the bits are reset
                If (bs.IsBitReset(myByteArray(port_ptr), bytCableArray)) Then
                    ' Yes. Looks like a match.
                    MtrTypeFound = True
                    Exit For
                End If
            End If
            If (MtrTypeFound) Then Exit For
        Next

        ' Did we find a match?
        If (Not MtrTypeFound) Then
            ' Bad news.
            m_Status_Code = CShort(m_ErrorCodeArray(1))
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            Return False
        End If

        ' Good to go.
        Return True

    End Function

    ''' <summary>
    '''     This function check the memory value in the form of a character
    ''' </summary>
    ''' <param name="valuePtr">         Offset value in the datastream
    ''' <param name="memPtr">           Offset memory value in the datastream.    </param>
    ''' <returns>            Returns  a boolean value - 
    '''                      True     -Value read corresponds to the ECM Header specified characters.
    '''                      False    -Value read does not correspond to the ECM Header specified characters.      </returns>
    ''' <remarks>
    '''     Each character in the header is compared with the consecutive memory bytes starting at the
    '''     memory address. Empty characters in the header are not compared.
    ''' </remarks>
    Private Function CheckMemValueChars(ByVal valuePtr As ByteStream, ByVal memPtr As ByteStream) As Boolean

        ' memPtr's field is a single "hh:ll" start address. valuePtr's field is a ',' list of
        ' "character;status code" sets, compared with consecutive bytes, one set per byte. Bit 7
        ' of each motor byte is dropped before comparing. An empty character skips its byte but
        ' still advances to the next. Example: "A;n,,B;n" checks 'A' at the address and 'B' two
        ' bytes on. The first mismatch fails with that set's code.
        CheckMemValueChars = True
        ' decode the memory values in the header
        If (DecodeLine(m_HeaderValueArray(CInt(memPtr)).ToString.Trim, m_CharPositionArray, m_DelimCharPosition)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If
        ' get the address the value is in
        Dim port_ptr As Short = Convert.ToInt16(m_CharPositionArray(0) & m_CharPositionArray(1), 16)

        ' decode the value in the header
        If (DecodeLine(m_HeaderValueArray(CInt(valuePtr)).ToString.Trim, m_SetArray, m_DelimCharSet)) Then
        Else
            m_Status_Code = 320
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            ' if there is a problem then retrieval of the description use this message instead.
            If (m_Status_String = String.Empty) Then
                m_Status_String = "Could not parse byte string passed in."
            End If
            Return False
        End If

        ' Loop for each character set
        For intSet As Integer = 0 To m_SetArray.Count - 1

            ' Decode set of error code and error info
            If (DecodeLine(m_SetArray(intSet).ToString.Trim(), m_ErrorCodeArray, m_DelimCharErrorCode)) Then
            Else
                m_Status_Code = 320
                ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
                m_Status_String = ProgrammingError.LinkModeDescription
                ' if there is a problem then retrieval of the description use this message instead.
                If (m_Status_String = String.Empty) Then
                    m_Status_String = "Could not parse byte string passed in."
                End If
                Return False
            End If

            ' compare the customer letters in memory to what the program expects in the header
            If ((m_ErrorCodeArray(0).Length > 0) AndAlso (m_ErrorCodeArray(0) <> Convert.ToChar(myByteArray(CInt(port_ptr)) And &H7F))) Then
                ' An entry of more than one character never equals the single character made from
                ' the byte, so it always fails.
                CheckMemValueChars = False
                Exit For
            End If

            ' Advances once per set, so set i is always compared with the byte i places after the
            ' start.
            port_ptr += 1
        Next

        ' Was there a match
        If (Not CheckMemValueChars) Then
            ' No.
            m_Status_Code = CShort(m_ErrorCodeArray(1))
            ProgrammingError = New MELVAVELErrorMessage(ErrorFilePath, m_Status_Code, MELVAVELErrorMessage.ErrorMessageCategory.None)
            m_Status_String = ProgrammingError.LinkModeDescription
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    '''     Function to return a checksum for the memory block in the array passed in 
    ''' </summary>
    ''' <param name="arrBytes">         -Byte array to checksum.
    ''' <param name="shtBlockStart">    -Start of memory to checksum.
    ''' <param name="shtBlockEnd">      -End of memory to checksum.
    ''' <param name="ChkLow">           -Low array value for the array element.
    ''' <param name="ChkHigh">          -High array value for the array element.
    ''' <returns>        Returns  the value of the checksum        </returns>
    ''' <remarks>
    '''     This function will calculate a checksum for the byte array has passed in.
    '''     This function will start at the shtBlockStart member for the array. It will also calculate the checksum at the shtBlockEnd
    '''	    value. The checksum is assumed to reside at the byte location of shtBlockEnd and shtBlockEnd+1 in the array.
    ''' </remarks>
    Private Function Checksum(ByVal arrBytes() As Byte, _
                              ByVal shtBlockStart As Short, _
                              ByVal shtBlockEnd As Short, _
                              ByRef ChkLow As Byte, _
                              ByRef ChkHigh As Byte) As Integer

        ' Fletcher-16 style sum with modulus 255. chksumLowByte is the running sum and
        ' chksumHighByte the sum of those sums, taken over shtBlockStart..shtBlockEnd inclusive.
        ' The two check bytes are chosen so that summing the block followed by ChkLow and ChkHigh
        ' ends with both sums at 0. Example: a block holding only the byte 1 gives sums 1 and 1,
        ' so ChkLow = 255 - 2 = 253 and ChkHigh = 255 - (1 + 253) Mod 255 = 1; summing 1, 253, 1
        ' then gives 0 and 0. Callers pass the byte before the checksum location as shtBlockEnd,
        ' so the stored pair is not part of its own block.
        Dim chksumLowByte As Integer = 0
        Dim chksumHighByte As Integer = 0

        ' This loop does the actually checksum calculation
        For intCounter As Integer = shtBlockStart To shtBlockEnd
            ' Mod 255 keeps both sums in 0..254, so 255 minus either one stays in 1..255 and fits
            ' a Byte. The 2.3 image in Prog23MemoryMap uses Mod 256 sums with a different pair
            ' formula, so the two schemes cannot be swapped.
            chksumLowByte = (chksumLowByte + arrBytes(intCounter)) Mod 255
            chksumHighByte = (((chksumLowByte) + (chksumHighByte))) Mod 255
        Next

        ' Set low
        ChkLow = Convert.ToByte((255 - (chksumLowByte + chksumHighByte) Mod 255))
        ' Set high
        ChkHigh = Convert.ToByte((255 - (chksumLowByte + Convert.ToInt16(ChkLow)) Mod 255))

        ' Return results as a short    
        Return (Convert.ToInt32(ChkHigh) << 8 Or Convert.ToInt32(ChkLow))

    End Function

    ''' <summary>
    '''     Verify checksum(s) in stream from header. 
    ''' </summary>
    ''' <returns>   Returns  a Boolean value - 
    '''              True         -checksum(s) were correct.             
    '''              False        -error code for what failed.      </returns>
    ''' <remarks>
    ''' </remarks>
    Private Function VerifyChecksums() As Boolean

        ' The checksum count comes from UserMemoryX13.NumberOfChecksums, not from the stream, so
        ' each selected group needs at least that many entries. CrossProgrammingArray and
        ' MemoryMapArray hold the checksum locations; ChkSumStartAddrArray and ChkSumAddrArray
        ' hold the block starts. No exception is caught here, so a missing entry throws out to
        ' CheckControl and ends as status 350.
        Dim chk0 As Byte
        Dim chk1 As Byte
        Dim MemoryMapArray() As String = Nothing
        Dim CrossProgrammingArray() As String = Nothing
        Dim ChkSumStartAddrArray() As String = Nothing
        Dim ChkSumAddrArray() As String = Nothing

        Dim BlockStart, BlockEnd As Short

        ' Build an ecm file from raw data
        Dim Rslts As UserMemory = New UserMemoryX13("")

        ' Retrieve all the addresses and starting address pairs.  Check to see that all the decodes work.
        ' ex:                    023;022,022,019,023,023
        If (DecodeLine(m_HeaderValueArray(ByteStream.ChecksumOffset).ToString.Trim(), CrossProgrammingArray, m_DelimCharCrossProgramming)) Then
        Else
            ' Bad news.
            SetProgrammingError(320, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse checksum address data from byte stream.")
            Return False
        End If
        ' Retrieve block start addresses.
        If (DecodeLine(m_HeaderValueArray(ByteStream.ChecksumBlockStartAddress).ToString.Trim(), ChkSumStartAddrArray, m_DelimCharCrossProgramming)) Then
        Else
            ' Bad news.
            SetProgrammingError(320, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse checksum block start address data from byte stream.")
            Return False
        End If
        ' Decode the checksum addresses and block start addresses for the memory map type in use.

        Dim intMapTypeIndex As Integer
        ' Here the group is picked by m_MapTypeIndex, or group 0 when only one exists.
        ' ProgMemoryMap picks its group by m_Offset. A motor that is reprogrammed and later
        ' verified only passes when both indexes lead to the same addresses.
        intMapTypeIndex = 0
        ' Decode the checksum pair locations from the Cross Programming Array

        If CInt(CrossProgrammingArray.Count) > 1 Then intMapTypeIndex = m_MapTypeIndex
        If (DecodeLine(CrossProgrammingArray(intMapTypeIndex), MemoryMapArray, m_DelimCharSet)) Then
        Else
            ' Bad news.
            SetProgrammingError(320, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse checksum addresses from checksum address data in the byte stream.")
            Return False
        End If
        ' Decode the checksum block start addresses from the CheckSumStartAddress Array
        If (DecodeLine(ChkSumStartAddrArray(intMapTypeIndex), ChkSumAddrArray, m_DelimCharSet)) Then
        Else
            ' Bad news.
            SetProgrammingError(320, MELVAVELErrorMessage.ErrorMessageCategory.None, "Could not parse checksum block start addresses from checksum block start address data in the byte stream.")
            Return False
        End If

        ' Loop through and decode checksum block start addresses and checksum addresses
        Dim TempIntArray() As String = Nothing
        For intSet2 As Integer = 0 To Rslts.NumberOfChecksums() - 1

            ' Decode the Checksum Block Start Address
            TempIntArray = Split(ChkSumAddrArray(intSet2), CStr(m_DelimCharPosition))
            ' Each block is tested for all 0x00 or all 0xFF before its checksum, from BlockStart
            ' up to but not including BlockEnd. The stored pair is therefore left out of that test
            ' too.
            BlockStart = Convert.ToInt16(TempIntArray(0) & TempIntArray(1), 16)

            ' Decode the checksum locations
            TempIntArray = Split(MemoryMapArray(intSet2), CStr(m_DelimCharPosition))
            BlockEnd = Convert.ToInt16(TempIntArray(0) & TempIntArray(1), 16)

            ' Check if all the data is legit
            If (All_Fs_or_0s(BlockStart, BlockEnd)) Then Return False

            ' Checksum the data block(s)
            Checksum(myByteArray, BlockStart, CShort(BlockEnd - 1), chk0, chk1)

            ' Does the stored checksum match the calculated one?
            If myByteArray(BlockEnd) <> chk0 OrElse myByteArray(BlockEnd + 1) <> chk1 Then Return False

        Next
        ' Made it all the way through the for loop so the data must be legit
        Return True

    End Function

    ''' <summary>
    '''     This function checks for all Fs or 0s and returns a True if all of either is found.
    ''' </summary>
    ''' <param name="intStartingIndex">     -starting index of the byte array.
    ''' <param name="intEndingIndex">       -to see its last index of the byte array.    </param>
    ''' <returns>      Returns  a boolean variable 
    '''                True         -Data is corrupt.
    '''                False        -Data doesn't have all Fs or 0s.      </returns>
    ''' <remarks>  
    ''' </remarks>
    Private Function All_Fs_or_0s(ByVal intStartingIndex As Integer, ByVal intEndingIndex As Integer) As Boolean

        ' Start off assuming we will find a match
        Dim bytData As Byte = 0

        ' The range runs from the start up to but not including the end. The result is True only
        ' when every byte is the same and that byte is 0x00 or 0xFF, and this method then sets
        ' status 120 itself. An empty range, where start is not below end, also returns True.
        For intIndex As Integer = intStartingIndex To intEndingIndex - 1
            Dim bytCompareData As Byte = myByteArray(intIndex)

            ' Is this our first time through this loop?
            If (intIndex = intStartingIndex) Then
                ' Yes.
                ' Then initialize the data variable.
                bytData = bytCompareData
            End If

            ' Does the byte to compare to the data in question contain the same data?
            If (bytCompareData = bytData) Then
                ' Yes.
                ' Then check if it's empty or full of bad data.
                Select Case bytData
                    ' 0x00 and 0xFF fall through and the scan goes on; any other value shows the
                    ' block holds data.
                    Case 0
                    Case &HFF
                    Case Else
                        ' No match to an empty or bad memory block.
                        ' Then we're good.
                        All_Fs_or_0s = False
                        Exit Function
                End Select
            Else
                ' No.
                ' Then the data varies and we're good.
                All_Fs_or_0s = False
                Exit Function
            End If

            bytData = bytCompareData
        Next

        ' Initial failure at verification that the data contained in memory
        ' is valid.
        SetProgrammingError(120, MELVAVELErrorMessage.ErrorMessageCategory.None, "Connected motor contains invalid data. Unable to salvage. Programming operation will be aborted.")
        Return True

    End Function

    ''' <summary>
    '''     This function changes the number passed in to a Base 36 string of alphanumeric characters using
    '''     A-Z and 0-9. Only uppercase letters are used.
    ''' </summary>
    ''' <param name="Hexval">          -This is a long value containing binary data to be converted to a string.        </param>
    ''' <returns>       Returns  a string of - 
    '''                 String         -This is the alphanumeric string that is returned.      </returns>
    ''' <remarks>  
    '''     This function converts a number from binary to a base 36 alphanumeric string on the PC. 
    ''' </remarks>
    Friend Function HextoBase36(ByVal Hexval As Long) As String

        ' Inverse of Base36toHex for a 32 bit value. It gives "00001Z" for 71 and "000074" for 256
        ' (7 * 36 + 4). The result is always six characters, upper case, most significant digit
        ' first.
        Dim strReturnValue As String
        Dim h(5) As Integer
        Try

            Dim i As Short
            Dim j As Byte
            Dim c As Byte
            strReturnValue = ""

            '++++++++++++++++
            '  Hex to Base 36
            '++++++++++++++++
            Dim MSByte As Byte
            ' A negative Hexval is treated as a sign-extended 32 bit value. The top seven bits are
            ' masked and 128 is added back, so bit 31 of the original reappears in MSByte.
            If Hexval < 0 Then
                MSByte = Convert.ToByte((Hexval And &H7F000000) / &H1000000L + 128)
            Else
                MSByte = Convert.ToByte((Hexval And &H7F000000) / &H1000000L)
            End If
            Dim M2Byte As Byte = Convert.ToByte((Hexval And &HFF0000) / &H10000)
            Dim L2Byte As Byte = Convert.ToByte((Hexval And &HFF00) / &H100)
            Dim LSByte As Byte = Convert.ToByte(Hexval And &HFF)

            ' Spread each byte over the base 36 digits (256^n written in base 36) - high digit first
            h(4) = MSByte * 9
            ' These factors are the base 36 digits of each byte weight. 256 = 7 * 36 + 4. 65536 =
            ' 1 * 36^3 + 14 * 36^2 + 20 * 36 + 16. 2^24 = 9 * 36^4 + 35 * 36^3 + 21 * 36^2 + 13 *
            ' 36 + 28.
            h(3) = MSByte * 35 + M2Byte * 1
            h(2) = MSByte * 21 + M2Byte * 14
            h(1) = MSByte * 13 + M2Byte * 20 + L2Byte * 7
            h(0) = MSByte * 28 + M2Byte * 16 + L2Byte * 4 + LSByte

            ' Carry the overflow of each digit into the next one
            j = 0
            ' Carries run from h(0) up to h(5). h(5) takes a carry but is never reduced Mod 36, so
            ' six valid digits need Hexval in 0..36^6 - 1 (2,176,782,335).
            For i = 0 To 5 - 1
                j = Convert.ToByte(Int(h(i) / 36))
                h(i) = h(i) Mod 36
                h(i + 1) = h(i + 1) + j
            Next i

            ' Build the string, highest digit first
            For i = 5 To 0 Step -1
                ' Digits 0..9 become '0'..'9' (48..57). Digits 10..35 skip the seven characters
                ' between '9' and 'A' and land on 'A'..'Z'.
                c = Convert.ToByte(h(i) + 48)
                If c > 57 Then c = Convert.ToByte(c + 7)
                strReturnValue = strReturnValue + Chr(c)
            Next i
        Catch ex As Exception
            ' Any conversion failure returns "000000". Callers then use that text as the serial
            ' number and as the recovery file name.
            strReturnValue = "000000"
        End Try
        Return strReturnValue

    End Function

    ''' <summary>
    ''' Legacy read of the 128-byte image through the TIB: reset, 'A' for test mode, 'H' for
    ''' read/write mode, then 'R' for 0x80 bytes from 0. The reply carries three bytes before the
    ''' data. It returns True only if the image is not blank and its sums and Xor bytes check.
    ''' Codes: 24 for all 0x00 or all 0xFF, 20 for a sum or Xor error, 25 for a TIB error. byArray
    ''' must hold at least 128 bytes and is filled in place.
    ''' </summary>
    Friend Function ReadEELegacy(ByVal byArray() As Byte, ByRef sErrMsg As String, ByRef sERRstrg As Short) As Boolean

        ' Any runtime error, such as a reply shorter than 131 bytes, jumps to ErrorCheck and ends
        ' as code 25.
        On Error GoTo ErrorCheck

        Dim readReply As Byte()

        Dim j As Integer
        Dim k As Integer

        Dim mySumCheck As Short
        Dim mySumCheckHigh As Short
        Dim spareSumCheck As Short
        Dim spareSumCheckHigh As Short
        Dim xorMismatch As Short

        Dim replyIndex As Integer

        Dim blnOn As Boolean = False

        ReadEELegacy = False

        sERRstrg = 0
        sErrMsg = ""

        If (Not refCommManager.ResetTIB()) Then
            ' No.
            sErrMsg = "Cannot reset TIB"
        End If

        If sErrMsg = "" Then

TEST_MODE:
            sErrMsg = ""
            If (Not refCommManager.TIB_Uppercase_A_Command()) Then
                ' No
                sErrMsg = "Cannot enter test mode"
            End If
            If sErrMsg = "" Then
            Else

                ' Test mode gets one reset and retry, and blnOn marks that the retry was used.
                If blnOn = True Then GoTo ErrorCheck
                sErrMsg = ""
                blnOn = True
                If (Not refCommManager.ResetTIB()) Then
                    ' No.
                    sErrMsg = "Cannot reset TIB"
                End If

                If sErrMsg <> "" Then GoTo ErrorCheck
                GoTo TEST_MODE

            End If

            ' Write out an h byte to enter read/write mode
            If sErrMsg = "No connection to ECM" Then GoTo leave

WRONG_MODE:
            ' Don't call OutByte because the test mode also calls Outbyte and trashes sErrMsg

            If sErrMsg = "" Then
                blnOn = False
CONT_MODE1:
                sErrMsg = ""
                If (Not refCommManager.TIB_Uppercase_H_Command()) Then
                    ' No.
                    sErrMsg = "Cannot change to read/write mode"
                End If

                If sErrMsg = "" Then
                    GoTo CONT_MODE2
                Else

                    If blnOn = True Then GoTo ErrorCheck
                    blnOn = True
                    If (Not refCommManager.ResetTIB()) Then
                        ' No.
                        sErrMsg = "Cannot reset TIB"
                    End If

                    If sErrMsg = "" Then GoTo CONT_MODE1
                    GoTo ErrorCheck
                End If
            End If

            If sErrMsg = "" Then
CONT_MODE2:
                sErrMsg = ""
                readReply = refCommManager.TIB_Uppercase_R_Command(0, &H80)
                If (readReply Is Nothing) Then
                    ' No.
                    sErrMsg = "Cannot change to read mode"
                End If
                blnOn = False

                If sErrMsg = "" Then
                Else
                    If blnOn = True Then GoTo ErrorCheck
                    blnOn = True
                    If (Not refCommManager.ResetTIB()) Then

                        sErrMsg = "Cannot reset TIB"
                    End If

                    If sErrMsg = "" Then

                    Else
                        GoTo ErrorCheck
                    End If
                End If
            End If
        End If

        sERRstrg = 0

        Dim bAllFF As Boolean = True
        Dim bAll00 As Boolean = True

        ' Copies reply bytes 3..130 and, in the same pass, notes whether all of them are 0x00 or
        ' all are 0xFF.
        For j = 0 To 127
            replyIndex = j + 3
            byArray(j) = readReply(replyIndex)

            If byArray(j) <> 0 Then bAll00 = False
            If byArray(j) <> 255 Then bAllFF = False

        Next j


        If bAllFF = True Or bAll00 = True Then
            sErrMsg = "Error memory erased, no program in motor."
            sERRstrg = 24
            GoTo leave
        End If


        mySumCheck = 0
        mySumCheckHigh = 0
        spareSumCheck = 0
        spareSumCheckHigh = 0
        xorMismatch = 0
        ' j runs to 19, so unlike the write loop this one also sums the check pairs at 38..39 and
        ' 78..79 and checks the Xor bytes at 118..119.
        For j = 0 To 19
            For k = 0 To 1
                mySumCheck = Convert.ToInt16((mySumCheck + byArray(2 * j + k)) Mod 256)
                mySumCheckHigh = Convert.ToInt16((mySumCheckHigh + mySumCheck) Mod 256)
                spareSumCheck = Convert.ToInt16((spareSumCheck + byArray(2 * j + 40 + k)) Mod 256)
                spareSumCheckHigh = Convert.ToInt16((spareSumCheckHigh + spareSumCheck) Mod 256)
                If ((byArray(2 * j + k)) Xor byArray(2 * j + 40 + k)) <> byArray(2 * j + 80 + k) Then
                    xorMismatch = 1
                End If
            Next k

        Next j

        ' Each of the four sums lies in 0..255 and xorMismatch in 0..1, so the total is 0 only
        ' when every term is 0. That means both running sums, over 0..39 and over 40..79, end at 0
        ' Mod 256, and every Xor byte matched. Prog23MemoryMap meets this by storing byte 38 =
        ' (256 - (A + B) Mod 256) Mod 256 and byte 39 = B. Example: with A = 10 and B = 20 after
        ' byte 37, byte 38 = 226 and byte 39 = 20. A becomes 10 + 226 + 20 = 256, that is 0, and B
        ' becomes 20 + 236 + 0 = 256, also 0.
        If (mySumCheck + mySumCheckHigh + spareSumCheck + spareSumCheckHigh + xorMismatch) <> 0 Then

            sERRstrg = 20
            sErrMsg = "Checksums are not correct."
            GoTo leave

        End If

        If sErrMsg = "" Then
            sERRstrg = 0
            ReadEELegacy = True
            GoTo leave

        End If

ErrorCheck:
        sERRstrg = 25
        If sErrMsg = "" Then sErrMsg = "TIB response error"

leave:
        ' Sent on every path that reaches leave or ErrorCheck, success included. A failure here
        ' changes only the message, not the result.
        If (Not refCommManager.TIB_Uppercase_P_Command(&H30)) Then
            ' No.
            sErrMsg = "Cannot power off TIB"
        End If

    End Function

    ''' <summary>
    ''' Legacy write: reset, 'A' for test mode (one reset and retry), 'H' for read/write mode, 'J'
    ''' to erase, 'W' for 0x80 bytes from 0, then 'R' to read back and compare all 128 bytes past
    ''' the three leading reply bytes. Codes: 0 on success, 30 with the list of differing indexes,
    ''' 25 for a TIB error, 13 for no connection, 31 for a runtime error from the erase onward.
    ''' </summary>
    Friend Function WriteEELegacy(ByVal byArray() As Byte, ByRef sErrMsg As String, ByRef sERRstrg As Short) As Boolean

        On Error GoTo ErrorCheck

        Dim readReply As Byte()

        Dim j As Integer
        Dim k As Integer
        Dim vspos As Integer

        Dim sTestArray As String

        Dim sVerifyEE As Boolean
        Dim blnOn As Boolean = False

        ' Power the tib on indirectly through passthrough mode
        WriteEELegacy = False

        sERRstrg = 0
        sErrMsg = ""
        If Not refCommManager.ResetTIB() Then sErrMsg = "Cannot reset TIB"

        If sErrMsg = "" Then
TEST_MODE:
            sErrMsg = ""
            'Write A byte to start test mode
            If (Not refCommManager.TIB_Uppercase_A_Command()) Then
                ' No.
                sErrMsg = "Cannot enter test mode"
            End If

            If sErrMsg = "" Then
            Else

                If blnOn = True Then GoTo ResponseError
                sErrMsg = ""
                blnOn = True
                If (Not refCommManager.ResetTIB()) Then
                    ' No.
                    sErrMsg = "Cannot reset TIB"
                End If

                If sErrMsg <> "" Then GoTo ResponseError
                GoTo TEST_MODE

            End If
            blnOn = False

            ' Write out an h byte to enter read/write mode
            If sErrMsg = "No connection to ECM" Then GoTo NoConnection
            If sErrMsg <> "" Then Exit Function

CONT_MODE1:
            sErrMsg = ""
            If (Not refCommManager.TIB_Uppercase_H_Command()) Then
                ' No.
                sErrMsg = "Cannot change to read/write mode"
            End If
            If sErrMsg = "" Then blnOn = False

            If sErrMsg <> "" Then

                If blnOn = True Then GoTo ResponseError
                blnOn = True
                If (Not refCommManager.ResetTIB()) Then
                    ' No.
                    sErrMsg = "Cannot reset TIB"
                End If

                If sErrMsg = "" Then GoTo CONT_MODE1
                GoTo ResponseError
            End If

            ' Erase EEPROM using command bytes
            blnOn = False
            ' From here on a runtime error reports 31 instead of 25, which separates failures from
            ' the erase onward from those before it.
            sVerifyEE = True
            sErrMsg = ""
            If (Not refCommManager.TIB_Uppercase_J_Command()) Then
                ' No.
                sErrMsg = "Error sending erase command"
            End If
            If sErrMsg <> "" Then GoTo ResponseError
            'Write EEPROM data, Checksums included in byes 80-115
            sErrMsg = ""
            If (Not refCommManager.TIB_Uppercase_W_Command(0, &H80, byArray)) Then
                ' No.
                sErrMsg = "Error sending write command"
            End If
            If sErrMsg <> "" Then GoTo ResponseError


            'Verify the EEPROM data.
            sErrMsg = ""
            readReply = refCommManager.TIB_Uppercase_R_Command(0, &H80)
            If (readReply Is Nothing) Then
                ' No
                sErrMsg = "Error sending read command to verify memory write"
            End If
            If sErrMsg <> "" Then GoTo ResponseError

            'Make sure the memory verifies, if not report the error.
            sErrMsg = ""
            For j = 0 To 127
                k = j + 3 'localindex
                If byArray(j) <> readReply(k) Then
                    sTestArray = "(" + LTrim(Str(j)) + "," + LTrim(Str(vspos)) + "), "
                    sErrMsg = sErrMsg + sTestArray
                End If
            Next j

            If sErrMsg = "" Then
                sERRstrg = 0
                sVerifyEE = False
                WriteEELegacy = True
                Exit Function
            Else
                sErrMsg = "Verify failed, " + sErrMsg
                sERRstrg = 30
                Exit Function
            End If

NoConnection:
            sERRstrg = 13
            Exit Function
        End If

ResponseError:
        sERRstrg = 25
        If sErrMsg = "" Then sErrMsg = "TIB response error"
        Exit Function

ErrorCheck:
        If Not sVerifyEE Then GoTo ResponseError
        sERRstrg = 31
        sErrMsg = "Unexpected system error"

    End Function

#End Region

#Region "Members"

    ''' <summary>
    ''' Used only by AutoDetectCom to probe ports; programming goes through refCommManager.
    ''' </summary>
    Private CommMngr As New CommManager

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Positions of the '*'-separated lines in the byte stream.
    ''' </summary>
    Friend Enum FileLine As Integer
        Header = 0
        Memory = 1
        BlakBox = 2
    End Enum

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Positions of the '|'-separated header fields. The numbers are the stream's field order, so
    ''' renumbering them breaks every existing stream. Fields 3 to 11 each pair with the address
    ''' field 11 places later (MPT with MPTOffset up to CustLetters with CustLettersOffset).
    ''' MemoryMapType and BlakBoxType are read only when Version is above 0.
    ''' </summary>
    Friend Enum ByteStream As Integer
        ECM23 = 0
        CableTest = 1
        FirmwareRev = 2
        MPT = 3
        ControlRev = 4
        ControlType = 5
        VoltBits = 6
        MechType = 7
        ToolRevLim = 8
        FeatureSet1 = 9
        FeatureSet2 = 10
        CustLetters = 11
        MemBaseAddress = 12
        MemLength = 13
        MPTOffset = 14
        ControlRevOffset = 15
        ControlTypeOffset = 16
        VoltageBitsOffset = 17
        MechTypeOffset = 18
        ToolRevLimOffset = 19
        FeatureSet1Offset = 20
        FeatureSet2Offset = 21
        CustLettersOffset = 22
        ChecksumBlockStartAddress = 23
        ChecksumOffset = 24
        SerialNumOffset = 25
        ProgByOffset = 26
        MemoryMapType = 27
        Version = 28
        BlakBoxType = 29
    End Enum

#End Region

End Class
