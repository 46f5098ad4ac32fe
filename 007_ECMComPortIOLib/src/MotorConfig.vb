' Reads a connected motor's memory over a CommManager into a SyvaRa user-memory object, and uses
' message boxes to ask the user whenever a step fails or a checksum is bad. MotorConfig holds one
' CommManager, and replacing it through ComManager first disconnects the old one. ReadFromMotor
' runs the whole read. It may first probe the secondary memory size, then connects and enters
' passthrough, verifies three memory-section checksums, and reads the map type and the user
' memory. For spa product types it then unpacks secondary pages into archive fields or profiles
' before disconnecting. Every failure path disconnects and returns Nothing, so callers must test
' the result for Nothing.
Imports System.Windows.Forms

Imports SyvaRa.UserMemory

Imports ECM_ComPort_IO_Lib.CommManager

Imports ECM_Toolbox_Exception_Lib.CommException

Public Class MotorConfig
#Region "Class Level Variables, Objects, and Properties"
    ''' <summary>
    ''' Link that all reads use; Nothing until a manager is assigned, and set back to Nothing by
    ''' ShutDownComm.
    ''' </summary>
    Private _commManager As CommManager = Nothing

    ''' <summary>
    ''' Setting a new manager first disconnects the current one, so an instance never keeps two
    ''' links. Assigning the same instance again still disconnects it before storing it back.
    ''' </summary>
    Public Property ComManager() As CommManager
        Get
            Return _commManager
        End Get
        Set(ByVal value As CommManager)
            If Not _commManager Is Nothing Then
                ShutDownComm()
            End If     ' If Not _commManager Is Nothing Then

            _commManager = value
        End Set

    End Property

#End Region     ' Class Level Variables, Objects, and Properties

#Region "Constructor"
    ''' <summary>
    ''' Goes through the property so the setter's shutdown rule applies; on a new object the field
    ''' is still Nothing, so nothing is disconnected.
    ''' </summary>
    Public Sub New(ByVal commManager As CommManager)
        ComManager = commManager
    End Sub     ' Sub New()

#End Region     ' Constructor

#Region "Private Methods"
    ''' <summary>
    ''' Disconnects and drops the current manager. It returns True in every case, including when no
    ''' manager is set, so the result carries no failure information.
    ''' </summary>
    Private Function ShutDownComm() As Boolean
        If (ComManager Is Nothing) Then
            Return True
        End If

        ComManager.Disconnect(False)
        ' Clears the field directly, because assigning Nothing through the property would call
        ' this method again from the setter and recurse.
        _commManager = Nothing

        Return True
    End Function

#End Region     ' Private Methods

#Region "Public Methods"
#Region "Read Methods"
    ''' <summary>
    ''' Builds an empty memory object for the given product type, fills it from the motor and
    ''' returns it. It returns Nothing when communication fails, any read fails, the user declines a
    ''' checksum warning, or an exception is raised.
    ''' </summary>
    Public Function ReadFromMotor(ByVal mpt As ProductTypes) As SyvaRa.UserMemory
        Dim Memory As SyvaRa.UserMemory = SyvaRa.Globals.NewUserMemory(mpt)
        Dim Is3P0Motor As Boolean = False

        Try
            Memory.GUIDAutoUpdateAllowed = False
            ' SpaPack probes the motor to choose between the small-chip and normal user-area
            ' readers, and TM4 always uses the normal user area. Other types keep
            ' SecondaryUserMemory as NewUserMemory created it. A failed probe throws, and the
            ' Catch below handles it.
            If mpt = ProductTypes.SpaPack Then
                If SecondaryMemoryIsSmall(mpt) Then
                    Memory.SecondaryUserMemory = New SyvaRa.SecondaryUserMemory3P0(SyvaRa.SecondaryUserMemory.ReadType.UserAreaSmallChip, "")
                Else
                    Memory.SecondaryUserMemory = New SyvaRa.SecondaryUserMemory3P0(SyvaRa.SecondaryUserMemory.ReadType.UserArea, "")
                End If     ' If SecondaryMemoryIsSmall(mpt) Then
            ElseIf mpt = ProductTypes.TM4 Then
                Memory.SecondaryUserMemory = New SyvaRa.SecondaryUserMemory3P0(SyvaRa.SecondaryUserMemory.ReadType.UserArea, "")
            End If     ' If mpt = ProductTypes.SpaPack Then

            With ComManager
                .ClearErrorMessage()

                ' Only ECMPump sets the fluid-type flag, and the flag is passed to every connect
                ' and passthrough call in this method.
                Dim mptFluidType As Boolean = False

                If mpt = ProductTypes.ECMPump Then
                    mptFluidType = True
                End If

                ' Failure here is detected through ErrorMessage, which was cleared just before,
                ' and not through return values.
                .ConnectToPI(True, mptFluidType)
                .EnterPIPassthroughMode(False, mptFluidType)
                ' A nonempty ErrorMessage after connect and passthrough means the motor cannot be
                ' reached; the user sees that message and the read stops.
                If .ErrorMessage.Length > 0 Then
                    .Disconnect(False)
                    MessageBox.Show("Unable to establish communications with the motor." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If     ' If .ErrorMessage.Length > 0 Then

                ' The three checksum flags start False and are tested together after all three
                ' requests. The boot address pair is passed to each request and is not read
                ' afterwards.
                Dim motorChecksumOK As Boolean = False
                Dim motorSectionNumber As Byte
                Dim motorNumberOfSections As Byte
                Dim addbooststartaddr As Byte
                Dim addbootendaddr As Byte
                Dim applicationChecksumOK As Boolean = False
                Dim applicationSectionNumber As Byte
                Dim applicationNumberOfSections As Byte
                Dim productionChecksumOK As Boolean = False
                Dim productionSectionNumber As Byte
                Dim productionNumberOfSections As Byte

                ' A False return is treated as no reply from the motor and ends the read. A bad
                ' checksum only affects the flag, and it is judged after all three sections have
                ' been checked.
                If Not .RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.motor_settings, motorChecksumOK, motorSectionNumber, motorNumberOfSections, addbooststartaddr, addbootendaddr, False) Then
                    .Disconnect(False)
                    MessageBox.Show("No response from motor. Check cable." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If     ' If Not .RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.motor_settings, ...) Then

                If Not .RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.application_settings, applicationChecksumOK, applicationSectionNumber, applicationNumberOfSections, addbooststartaddr, addbootendaddr, False) Then
                    .Disconnect(False)
                    MessageBox.Show("No response from motor. Check cable." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If     ' If Not .RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.application_settings, ...) Then

                If Not .RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.production_settings, productionChecksumOK, productionSectionNumber, productionNumberOfSections, addbooststartaddr, addbootendaddr, False) Then
                    .Disconnect(False)
                    MessageBox.Show("No response from motor. Check cable." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If     ' If Not .RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.production_settings, ...) Then

                ' A bad checksum in any one of the three sections triggers the warning. The link
                ' is closed before the dialog opens, and Cancel is the default button, so anything
                ' but an explicit Yes abandons the read.
                If Not (motorChecksumOK And applicationChecksumOK And productionChecksumOK) Then
                    .Disconnect(False)

                    If MessageBox.Show("It appears that application data stored in the motor may be corrupted." & vbLf & "Are you sure that you wish to read this data from the motor?", "Bad Checksum Warning", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3) <> Windows.Forms.DialogResult.Yes Then
                        Return Nothing
                    End If     ' If MessageBox.Show(...) <> Windows.Forms.DialogResult.Yes Then

                    ' Re-establish the connection and passthrough mode:
                    .ConnectToPI(True, mptFluidType)
                    .EnterPIPassthroughMode(False, mptFluidType) ' Always establish Connection with serial motor for reading and Writing
                    ' X13 test mode is entered only on this bad-checksum path, after the
                    ' connection closed above has been reopened.
                    .EnterX13TestMode(False)
                End If     ' If Not (motorChecksumOK And applicationChecksumOK And productionChecksumOK) Then

                ' Discards any message left by the steps above, so the reads that follow start
                ' with an empty ErrorMessage and their failures show only their own text.
                .ClearErrorMessage()

                Dim ControlerRevision As Integer = 0

                ' The map type and the secondary memory's box type are requested before
                ' ReadUserMemory fills the same Memory object.
                If Not (.RequestMemoryMapType(Memory.MemoryMapType, Memory.SecondaryUserMemory.BlakBoxType, False)) Then
                    .Disconnect(False)
                    MessageBox.Show("Error reading data from motor." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If     ' If Not (.RequestMemoryMapType(Memory.MemoryMapType, Memory.SecondaryUserMemory.BlakBoxType, False)) Then

                If Not .ReadUserMemory(Memory) Then
                    .Disconnect(False)
                    MessageBox.Show("Error reading data from motor." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return Nothing
                End If     ' If Not .ReadUserMemory(Memory) Then

                ' ClimateTalkX13 reads a second time based on the controller revision. With
                ' _nvContRev 20, a new UserMemoryX13_HV replaces Memory and the first read is
                ' discarded. With any other revision, for example 19, the same object is read
                ' again.
                ControlerRevision = Memory.ByteValueAt("_nvContRev")
                If mpt = ProductTypes.ClimateTalkX13 And ControlerRevision = 20 Then
                    Memory = New SyvaRa.UserMemoryX13_HV("")            ' used 24v x13 motor as a tm.
                    ' The replacement object needs the flag cleared again, because it was only
                    ' cleared on the discarded object.
                    Memory.GUIDAutoUpdateAllowed = False
                    If Not .ReadUserMemory(Memory) Then
                        .Disconnect(False)
                        MessageBox.Show(ComManager.ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Nothing     ' pass back nothing on failure
                    End If
                ElseIf mpt = ProductTypes.ClimateTalkX13 And ControlerRevision <> 20 Then
                    If Not .ReadUserMemory(Memory) Then
                        .Disconnect(False)
                        MessageBox.Show(ComManager.ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Nothing
                    End If     ' If Not .ReadUserMemory(Memory) Then
                End If

                If mpt = ProductTypes.SpaPack Then

                    ' Fills Memory.SecondaryUserMemory. The loop below then copies its pages, as
                    ' text, into the archive fields of the primary memory.
                    If Not .ReadUserMemory(Memory.SecondaryUserMemory, "", 0, 0, 0) Then
                        .Disconnect(False)
                        MessageBox.Show("Error reading data from motor." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Nothing
                    End If     ' If Not .ReadUserMemory(Memory.SecondaryUserMemory, "", 0, 0, 0) Then

                    Dim fieldIndex As Short
                    Dim byteIndex As Short

                    ' Each archive field gets 16 byte values from the page with the same index.
                    ' Only fields 0 to 63 also get a key, so fields from 64 on keep their existing
                    ' key. Memory must be a UserMemory3P0 here; otherwise the cast throws into the
                    ' Catch.
                    For fieldIndex = 0 To CType(Memory, SyvaRa.UserMemory3P0).ArchiveInfo.FieldCount - 1
                        If fieldIndex < 64 Then
                            CType(Memory, SyvaRa.UserMemory3P0).ArchiveInfoFieldKey(fieldIndex) = CType(Memory, SyvaRa.UserMemory3P0).UserAreaPageKey(fieldIndex).ToString
                        End If     ' If fieldIndex < 64 Then

                        For byteIndex = 0 To 15
                            CType(Memory, SyvaRa.UserMemory3P0).ArchiveInfoFieldValue(fieldIndex, byteIndex) = CType(Memory, SyvaRa.UserMemory3P0).UserAreaPageByte(fieldIndex, byteIndex).ToString
                        Next     ' For byteIndex = 0 To 15
                    Next     ' For fieldIndex = 0 To ArchiveInfo.FieldCount - 1

                ElseIf mpt = ProductTypes.TechSpa Then

                    If Not .ReadUserMemory(Memory.SecondaryUserMemory, "", 0, 0, 0) Then
                        .Disconnect(False)
                        MessageBox.Show("Error reading data from motor." & vbLf & .ErrorMessage, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Nothing
                    End If     ' If Not .ReadUserMemory(Memory.SecondaryUserMemory, "", 0, 0, 0) Then

                    ' Decodes 16-byte pages in which byte 0 is a banner holding the profile
                    ' number; banners 0 and 255 mark pages to skip. The first page with a new
                    ' banner holds the name, and later pages with the same banner hold commands.
                    ' Each command is a length byte, a command byte and then length minus 2
                    ' parameters, and a length of 0 ends the profile, followed by the checksum low
                    ' and high bytes.
                    Dim Profile As SyvaRa.Profile = Nothing
                    Dim Command As SyvaRa.ProfileCommand = Nothing
                    Dim firstPageNumber As Short
                    Dim pageNumber As Short
                    Dim byteNumber As Short
                    Dim byteCount As Short
                    Dim dataLength As Short
                    Dim fieldBanner As Short
                    Dim nameByteNumber As Short
                    Dim nameByte As Short

                    ' Starting at 0 while banner-0 pages are skipped means the first valid page
                    ' always opens a profile before any continuation page uses Profile.
                    firstPageNumber = 0

                    For pageNumber = 0 To CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaLastPageNumber - 1
                        ' Example continuation page: banner 3, then 4, C, P1, P2, 0, L, H. Tracing
                        ' it gives one command C with parameters P1 and P2, CheckSumLow L and
                        ' CheckSumHigh H.
                        fieldBanner = CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, 0)

                        If fieldBanner <> 0 And fieldBanner <> 255 Then
                            If firstPageNumber = fieldBanner Then
                                ' Current field is at least 2nd page
                                While byteNumber <= 15
                                    ' dataLength 1 means the next byte is a length byte. Before
                                    ' reading it, the previous command, if any, is added to
                                    ' Profile.
                                    If dataLength = 1 Then
                                        ' If we are too short (between fields), then get length
                                        If Not Command Is Nothing Then
                                            Profile.Commands.Add(Command)
                                        End If     ' If Not Command Is Nothing Then
                                        Command = New SyvaRa.ProfileCommand
                                        dataLength = CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, byteNumber)
                                        byteCount = 1
                                    End If     ' If dataLength = 1 Then

                                    ' Length 0 is the end marker. The empty command just created
                                    ' is dropped, and the next two bytes are read as the checksum.
                                    If dataLength = 0 Then
                                        Command = Nothing
                                        dataLength = 1

                                        ' Get checksum bytes
                                        byteNumber += 1
                                        ' Running past byte 15 moves to byte 1 of the next page,
                                        ' skipping that page's banner. Because this changes the
                                        ' For counter, pages consumed here are not revisited as
                                        ' new pages. Reaching the last page stops the decoding.
                                        If byteNumber > 15 Then
                                            If pageNumber >= (CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaLastPageNumber - 1) Then
                                                Exit While
                                            End If     ' If pageNumber >= (ProfileUserAreaLastPageNumber - 1) Then
                                            pageNumber += 1
                                            byteNumber = 1
                                        End If     ' If byteNumber > 15 Then
                                        Profile.CheckSumLow = CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, byteNumber)

                                        byteNumber += 1
                                        If byteNumber > 15 Then
                                            If pageNumber >= (CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaLastPageNumber - 1) Then
                                                Exit While
                                            End If     ' If pageNumber >= (ProfileUserAreaLastPageNumber - 1) Then
                                            pageNumber += 1
                                            byteNumber = 1
                                        End If     ' If byteNumber > 15 Then
                                        Profile.CheckSumHigh = CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, byteNumber)

                                        Exit While
                                    Else
                                        ' transfer next byte to command
                                        byteCount += 1

                                        byteNumber += 1
                                        If byteNumber > 15 Then
                                            If pageNumber >= (CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaLastPageNumber - 1) Then
                                                Exit While
                                            End If     ' If pageNumber >= (ProfileUserAreaLastPageNumber - 1) Then
                                            pageNumber += 1
                                            byteNumber = 1
                                        End If     ' If byteNumber > 15 Then
                                        Command.Command = CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, byteNumber)
                                        byteCount += 1

                                        byteNumber += 1
                                        If byteNumber > 15 Then
                                            If pageNumber >= (CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaLastPageNumber - 1) Then
                                                Exit While
                                            End If     ' If pageNumber >= (ProfileUserAreaLastPageNumber - 1) Then
                                            pageNumber += 1
                                            byteNumber = 1
                                        End If     ' If byteNumber > 15 Then
                                        ' byteCount is 3 after the command byte, so a length of 4
                                        ' yields exactly two parameters, and lengths of 1 or 2
                                        ' yield none.
                                        While byteCount <= dataLength
                                            Command.Parameters.Add(CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, byteNumber))
                                            byteCount += 1

                                            byteNumber += 1
                                            If byteNumber > 15 Then
                                                If pageNumber >= (CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaLastPageNumber - 1) Then
                                                    Exit While
                                                End If     ' If pageNumber >= (ProfileUserAreaLastPageNumber - 1) Then
                                                pageNumber += 1
                                                byteNumber = 1
                                            End If     ' If byteNumber > 15 Then
                                        End While
                                        dataLength = 1
                                    End If     ' Else (If dataLength = 0 Then)
                                End While
                            Else
                                '   We are at another "new" profile
                                '   Add existing profile (if it exists)
                                If Not Command Is Nothing And Not Profile Is Nothing Then
                                    Profile.Commands.Add(Command)
                                    Command = Nothing
                                End If     ' If Not Command Is Nothing And Not Profile Is Nothing Then
                                If Not Profile Is Nothing Then CType(Memory, SyvaRa.UserMemorySpa).Profiles.Add(Profile)

                                ' Create a new profile on the new page
                                firstPageNumber = fieldBanner
                                ' Decoding resumes at byte 1 of the next same-banner page,
                                ' expecting a length byte there, because this opening page holds
                                ' only the name.
                                byteCount = 1
                                byteNumber = 1
                                dataLength = 1

                                Profile = New SyvaRa.ProfileSpa()
                                Profile.Number = CByte(firstPageNumber)
                                ' When Is3P0Motor is False, PreLoad is True only for profiles
                                ' whose name page lies before ProfileUserAreaFirstPageNumber.
                                If Is3P0Motor = True Then
                                    Profile.PreLoad = False
                                Else
                                    If pageNumber >= CType(Memory, SyvaRa.UserMemorySpa).ProfileUserAreaFirstPageNumber Then
                                        Profile.PreLoad = False
                                    Else
                                        Profile.PreLoad = True
                                    End If     ' If pageNumber >= ProfileUserAreaFirstPageNumber Then
                                End If

                                ' Get name bytes
                                For nameByteNumber = 1 To 15
                                    ' Each nonzero byte from 1 to 15 adds one character to the
                                    ' name. Zero bytes are skipped, not treated as terminators, so
                                    ' the name can include text that follows a zero byte.
                                    nameByte = CType(Memory, SyvaRa.UserMemorySpa).UserAreaPageByte(pageNumber, nameByteNumber)
                                    If nameByte <> 0 Then
                                        Profile.Name &= CStr(Chr(nameByte))
                                    End If     ' If nameByte <> 0 Then
                                Next     ' For nameByteNumber = 1 To 15
                            End If     ' Else (If firstPageNumber = fieldBanner Then)
                        End If     ' If fieldBanner <> 0 And fieldBanner <> 255 Then
                    Next     ' For pageNumber = 0 To ProfileUserAreaLastPageNumber - 1

                    ' The last command and profile are saved after the scan, because inside the
                    ' loop saving happens only when a new banner or a new length byte is seen.
                    If Not Command Is Nothing And Not Profile Is Nothing Then
                        Profile.Commands.Add(Command)
                        Command = Nothing
                    End If     ' If Not Command Is Nothing And Not Profile Is Nothing Then
                    If Not Profile Is Nothing Then
                        CType(Memory, SyvaRa.UserMemorySpa).Profiles.Add(Profile)
                        Profile = Nothing
                    End If     ' If Not Profile Is Nothing Then
                End If     ' If mpt = ProductTypes.SpaPack Then

                ' On the success path the link is closed here, before the checksum prompt below.
                .Disconnect(False)
            End With

            ' The checksums in the data that was read are checked after disconnecting. Declining
            ' returns Nothing, and accepting returns the data as it was read.
            If Not Memory.Checksums_OK Then
                If MessageBox.Show("Checksum error in data read from connected motor." & vbCrLf & vbCrLf & "Continue with this read operation?", "Checksum Error", MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                    Return Nothing
                End If     ' If MessageBox.Show("Checksum error in data read from connected motor." & vbCrLf & vbCrLf & "Continue with this read operation?", "Checksum Error", MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
            End If

            ' AndAlso keeps the UserMemory5P0 cast from running for any type other than ECM_5_0.
            If Memory.MotorProductType = SyvaRa.UserMemory.ProductTypes.ECM_5_0 AndAlso CType(Memory, SyvaRa.UserMemory5P0).Emulate2P3Airflow = True Then
                CType(Memory, SyvaRa.UserMemory5P0).ImportedFrom2P3 = True
            End If     ' If Memory.MotorProductType = SyvaRa.UserMemory.ProductTypes.ECM_5_0 AndAlso CType(Memory, SyvaRa.UserMemory5P0).Emulate2P3Airflow = True Then
        Catch ex As Exception
            ' Any exception ends up here, including the CommException from SecondaryMemoryIsSmall
            ' and failed casts during spa decoding. The message combines ErrorMessage with the
            ' exception text.
            ComManager.Disconnect(False)
            MessageBox.Show("Error reading data from motor." & vbLf & ComManager.ErrorMessage & vbLf & ex.Message, "Read from Motor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

        ' Reached only when every step succeeded or the user chose to continue past a checksum
        ' warning.
        Return Memory
    End Function     ' Public Function ReadFromMotor(ByVal mpt As ProductTypes) As SyvaRa.UserMemory

    ''' <summary>
    ''' Probes the chip size by writing one test byte at the offset that a DiagnosticInfo
    ''' secondary-memory object gives for this product type. A failed write is read as the small
    ''' chip. The method connects by itself and leaves the link open on success, and ReadFromMotor
    ''' then connects again.
    ''' </summary>
    Private Function SecondaryMemoryIsSmall(ByVal MotorProductType As SyvaRa.UserMemory.ProductTypes) As Boolean
        Dim secondaryMemory As SyvaRa.SecondaryUserMemory = SyvaRa.Globals.NewSecondaryMemory(MotorProductType, SyvaRa.SecondaryUserMemory.ReadType.DiagnosticInfo)

        Try
            With Me.ComManager
                Dim addressLow As Byte = secondaryMemory.TestByteStartingOffsetLow
                Dim addressHigh As Byte = secondaryMemory.TestByteStartingOffsetHigh

                .ClearErrorMessage()

                Dim mptFluidType As Boolean = False
                If MotorProductType = ProductTypes.ECMPump Then
                    mptFluidType = True
                End If

                ' Verify communications:
                .ConnectToPI(True, mptFluidType)
                .EnterPIPassthroughMode(False, mptFluidType)
                ' A nonempty ErrorMessage is raised as a CommException. The Catch below catches it
                ' and wraps it again, so its text follows "Error reading data from motor.".
                If .ErrorMessage.Length > 0 Then
                    secondaryMemory = Nothing
                    Throw New ECM_Toolbox_Exception_Lib.CommException("Unable to establish communications with the motor.")
                End If
                ' The result is the negation of the write: a False return from
                ' WriteSingleByteSecMem gives True, meaning small.
                Dim isSmall As Boolean = Not .WriteSingleByteSecMem(addressLow, addressHigh)

                secondaryMemory = Nothing
                Return isSmall
            End With
        Catch ex As Exception
            ' Every failure disconnects and is thrown again as a CommException, which
            ' ReadFromMotor's Catch turns into a message box and a Nothing result.
            ComManager.Disconnect(False)
            secondaryMemory = Nothing
            Throw New ECM_Toolbox_Exception_Lib.CommException("Error reading data from motor. " & ex.Message)
        End Try
    End Function     ' Private Function SecondaryMemoryIsSmall(ByVal MotorProductType As SyvaRa.UserMemory.ProductTypes) As Boolean
#End Region     ' Read Methods
#End Region     ' Public Methods

End Class     ' Public Class MotorConfig
