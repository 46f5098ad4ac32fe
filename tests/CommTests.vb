' Jobs of ECM_ComPort_IO_Lib.CommManager, called as the program calls them, against the device
' stand-in (stubs/Device) on COM71 of the test's working directory. CommManager's port is Shared
' (any CommManager constructed elsewhere replaces it) and Mono's WinForms does not take forms on
' several threads at once, so the test classes run one at a time.

Imports System.IO
Imports ECM_ComPort_IO_Lib
Imports SyvaRa
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own DeviceFixture and
''' CommManager; Dispose disconnects the port, then stops the device, then deletes the files that
''' MotFile made.
''' </summary>
Public Class CommTests
    Implements IDisposable

    ''' <summary>
    ''' Every Start below uses this number, and the constructor points m_cm at it, so the manager
    ''' and the device meet on the same link.
    ''' </summary>
    Private Const PORT As Integer = 71

    Private ReadOnly m_device As New DeviceFixture
    Private ReadOnly m_cm As New CommManager()
    ''' <summary>
    ''' Temporary image files made by MotFile, collected so that Dispose can delete them.
    ''' </summary>
    Private ReadOnly m_files As New List(Of String)

    Public Sub New()
        m_cm.PortNo = PORT
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The port is closed before the device that serves it is stopped.
        m_cm.Disconnect()
        m_device.Dispose()
        For Each f As String In m_files
            File.Delete(f)
        Next
    End Sub

    ''' <summary>An image of mpt's user memory with every byte set from seed.</summary>
    Private Shared Function Image(ByVal mpt As UserMemory.ProductTypes, ByVal seed As Integer) As UserMemory
        Dim um As UserMemory = NewUserMemory(mpt)
        For i As Integer = 0 To um.UserMemoryBytesToReadWrite - 1
            ' Byte i is (i*7 + seed) mod 256: seed 3 gives 3, 10, 17 and so on, seed 11 gives 11,
            ' 18, 25. Two images with different seeds therefore differ at every byte.
            um.ByteValueAt(i) = CByte((i * 7 + seed) And &HFF)
        Next
        Return um
    End Function

    ''' <summary>Saves the image as a Motorola file for the stand-in's data flash.</summary>
    Private Function MotFile(ByVal um As UserMemory) As String
        Dim path As String = IO.Path.GetTempFileName()
        m_files.Add(path)
        um.SaveToMotorolaHexFile(path)
        Return path
    End Function

    <Fact>
    Public Sub ListsTheComPortOfTheInterface()
        m_device.Start("X13", PORT)
        ' The port list must name COM71 once the device runs on it.
        Assert.Contains("COM" & PORT, CommManager.ComPorts(True))
    End Sub

    <Fact>
    Public Sub ConnectsToTheInterfaceAndReadsItsVersion()
        m_device.Start("X13", PORT)
        m_cm.ConnectToPI()
        Assert.True(m_cm.Connected, m_cm.ErrorMessage)
        ' The X13 device reports interface version 25.
        Assert.Equal(25, m_cm.ReportTIBVersion())
    End Sub

    <Fact>
    Public Sub MissingPortFailsWithInvalidPortError()
        ' No device or link exists on 98, so ConnectToPI fails, and its ErrorMessage must equal
        ' ErrString of the invalid-port code.
        m_cm.PortNo = 98
        m_cm.ConnectToPI()
        Assert.False(m_cm.Connected)
        Assert.Equal(m_cm.ErrString(CommManager.ComErr.comport_invalid_failure), m_cm.ErrorMessage)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CableTestSeesWhetherTheCableIsConnected(ByVal connected As Boolean)
        m_device.Start("X13", PORT, cableConnected:=connected)
        ' Both the result and the empty ErrorMessage follow the cableConnected flag; when it is
        ' False, the device was started with --cable-open.
        Assert.Equal(connected, m_cm.TestCableConnections(64, UserMemory.ProductTypes.NONE))
        Assert.Equal(connected, m_cm.ErrorMessage = "")
    End Sub

    <Theory>
    <InlineData("X13", UserMemory.ProductTypes.X13, 2, "01.05.00")>
    <InlineData("ECM_5_0", UserMemory.ProductTypes.ECM_5_0, 5, "05.02.03")>
    Public Sub IdentifiesTheMotorInTestMode(ByVal product As String, ByVal mpt As UserMemory.ProductTypes, ByVal mapType As Integer, ByVal firmware As String)
        m_device.Start(product, PORT)
        ' Passthrough comes first, then test mode, and both are needed before the identification
        ' queries below; the expected firmware and map type depend on the device's product.
        Assert.True(m_cm.EnterPIPassthroughMode(False), m_cm.ErrorMessage)
        Assert.True(m_cm.EnterX13TestMode(), m_cm.ErrorMessage)

        Dim version As String = Nothing
        Assert.True(m_cm.ReadFirmwareVersion(version, False), m_cm.ErrorMessage)
        Assert.Equal(firmware, version)

        Dim found As UserMemory.ProductTypes
        Dim rev, type As Short
        ' Only the product type is checked; rev and type are returned but not compared.
        Assert.True(m_cm.DetermineMPT(found, rev, type, False), m_cm.ErrorMessage)
        Assert.Equal(mpt, found)

        Dim map As Integer
        Dim blakBox As Byte
        Assert.True(m_cm.RequestMemoryMapType(map, blakBox, False), m_cm.ErrorMessage)
        Assert.Equal(mapType, map)

        Dim ok As Boolean
        Dim l, h, lh, hh As Byte
        ' Only the ok flag of the application-settings checksum check is asserted; the four
        ' checksum bytes are ignored.
        Assert.True(m_cm.RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.application_settings, ok, l, h, lh, hh, False), m_cm.ErrorMessage)
        Assert.True(ok)
    End Sub

    <Theory>
    <InlineData("X13", UserMemory.ProductTypes.X13)>
    <InlineData("ECM_5_0", UserMemory.ProductTypes.ECM_5_0)>
    Public Sub ReadsPrimaryMemory(ByVal product As String, ByVal mpt As UserMemory.ProductTypes)
        Dim inMotor As UserMemory = Image(mpt, 3)
        ' The seed-3 image goes into the device's data flash through a Motorola file, so a plain
        ' read must return the same vEE bytes.
        m_device.Start(product, PORT, motFile:=MotFile(inMotor))

        Dim um As UserMemory = NewUserMemory(mpt)
        Assert.True(m_cm.ReadUserMemory(um), m_cm.ErrorMessage)
        Assert.Equal(inMotor.vEE, um.vEE)
    End Sub

    <Theory>
    <InlineData("X13", UserMemory.ProductTypes.X13)>
    <InlineData("ECM_5_0", UserMemory.ProductTypes.ECM_5_0)>
    Public Sub ProgramsPrimaryMemoryAndReadsItBack(ByVal product As String, ByVal mpt As UserMemory.ProductTypes)
        m_device.Start(product, PORT)
        Dim program As UserMemory = Image(mpt, 11)

        ' Order matters: enter data flash mode, erase the EE block, write, and leave data flash
        ' mode before the read-back.
        Assert.True(m_cm.EnterDataFlashMode(), m_cm.ErrorMessage)
        Assert.True(m_cm.EraseDataFlashMemory(CommManager.DataMemoryBlock.EEDataBlock, False, False), m_cm.ErrorMessage)
        Assert.True(m_cm.WriteUserMemory(program), m_cm.ErrorMessage)
        m_cm.ExitDataFlashMode(False)

        Dim readBack As UserMemory = NewUserMemory(mpt)
        Assert.True(m_cm.ReadUserMemory(readBack), m_cm.ErrorMessage)
        Assert.Equal(program.vEE, readBack.vEE)
    End Sub

    <Theory>
    <InlineData("X13", UserMemory.ProductTypes.X13)>
    <InlineData("ECM_5_0", UserMemory.ProductTypes.ECM_5_0)>
    Public Sub WritesAndReadsSecondaryMemory(ByVal product As String, ByVal mpt As UserMemory.ProductTypes)
        m_device.Start(product, PORT)
        Dim ee As SecondaryUserMemory = NewSecondaryMemory(mpt)
        ' &HAD is 173, so bytes 173 to 203 are each given their own index as value; the
        ' single-call write then adds &H5A at 204, and the read covers those 32 bytes.
        Const OFFSET As Integer = &HAD
        Const LENGTH As Integer = 31
        For i As Integer = OFFSET To OFFSET + LENGTH - 1
            ee.ByteValueAt(CShort(i)) = CByte(i And &HFF)
        Next
        Assert.True(m_cm.WriteSecondaryMemory(ee, OFFSET, LENGTH), m_cm.ErrorMessage)
        ' The program's single-call form, once passthrough and test mode are set up.
        ee.ByteValueAt(CShort(OFFSET + LENGTH)) = &H5A
        ' OFFSET + LENGTH is 204, which still fits the Byte parameter.
        Assert.True(m_cm.WriteUserMemory(ee, CByte(OFFSET + LENGTH), 0, 1), m_cm.ErrorMessage)

        Dim readBack As SecondaryUserMemory = NewSecondaryMemory(mpt)
        Assert.True(m_cm.ReadUserMemory(readBack, "", OFFSET, 0, LENGTH + 1), m_cm.ErrorMessage)
        ' The upper bound includes OFFSET + LENGTH, so the byte written by the single call is
        ' checked too.
        For i As Integer = OFFSET To OFFSET + LENGTH
            Assert.Equal(ee.ByteValueAt(CShort(i)), readBack.ByteValueAt(CShort(i)))
        Next
    End Sub

    <Fact>
    Public Sub WritesSecondaryMemoryFromBytesOnceTheWriteCompletes()
        m_device.Start("X13", PORT)
        Dim bytes() As Byte = {1, 2, 3, 4}
        Assert.True(m_cm.WriteSecondaryMemory(bytes, 0, &HAD, 4), m_cm.ErrorMessage)
        ' The completion message was taken by the write, so the next command gets its own reply.
        Dim rpm As Single
        Assert.True(m_cm.RequestSpeed(rpm, False), m_cm.ErrorMessage)
        ' A motor taken off the interface answers nothing.
        m_device.SwapMotor()
        ' A short wait after SwapMotor; with no motor on the interface, the same write must now
        ' return False.
        Threading.Thread.Sleep(500)
        Assert.False(m_cm.WriteSecondaryMemory(bytes, 0, &HAD, 4))
    End Sub

    <Fact>
    Public Sub RunsTheMotorAndStopsIt()
        m_device.Start("X13", PORT)
        Dim rpm As Single
        ' The direction is set before Go; the speed must be above zero while running and exactly 0
        ' after StopMotor.
        Assert.True(m_cm.SetRotation(CommManager.RotDirs.CW), m_cm.ErrorMessage)
        Assert.True(m_cm.Go(50, False), m_cm.ErrorMessage)
        Assert.True(m_cm.RequestSpeed(rpm, False), m_cm.ErrorMessage)
        Assert.True(rpm > 0)
        Assert.True(m_cm.StopMotor(False), m_cm.ErrorMessage)
        Assert.True(m_cm.RequestSpeed(rpm, False), m_cm.ErrorMessage)
        Assert.Equal(0.0F, rpm)
    End Sub

    ''' <summary>
    ''' A program byte stream for the X13 path of ECMProgramMgr: header fields (cable pattern,
    ''' firmware, MPT, base address, length, checksum blocks of the X13 map, serial and
    ''' programmed-by offsets), then map rows "hh:ll:mask:value". With mapTypes, a version 1 stream
    ''' for those memory map types, one base address for each.
    ''' </summary>
    Private Shared Function X13ByteStream(Optional ByVal mapTypes As String = "") As String
        ' Thirty fields, 0 to 29; String.Join writes the unset (Nothing) ones as empty, so every
        ' field keeps its position.
        Dim header(29) As String
        header(0) = "N"
        header(1) = "0:1;10"
        header(2) = "01.05.00;40"
        ' The MPT field holds the enum's integer value.
        header(3) = CInt(UserMemory.ProductTypes.X13).ToString()
        header(12) = "28:00"
        header(13) = "262"
        header(23) = "00:00,00:27,00:4B"
        header(24) = "00:25,00:49,01:04"
        header(25) = "00:10"
        header(26) = "00:16"
        If mapTypes <> "" Then
            ' One "28:00" base address is given for each listed map type, so "5,2" gives
            ' "28:00,28:00"; field 28 set to "1" marks the version 1 form.
            header(12) = String.Join(",", Enumerable.Repeat("28:00", mapTypes.Split(","c).Length))
            header(27) = mapTypes
            header(28) = "1"
        End If
        ' "*" separates the header from the map rows. "00:05:FF:07" sets all of byte 5 to 7.
        ' "00:06:0F:03" sets only the low nibble of byte 6 to 3, which is what the asserts below
        ' check.
        Return String.Join("|", header) & "*00:05:FF:07|00:06:0F:03"
    End Function

    <Fact>
    Public Sub ProgramManagerFindsThePortAndProgramsTheMotor()
        Dim inMotor As UserMemory = Image(UserMemory.ProductTypes.X13, 5)
        ' The stored checksums are made to match the seeded bytes before the image goes into the
        ' device.
        inMotor.RecalculateStoredChecksums()
        m_device.Start("X13", PORT, motFile:=MotFile(inMotor))

        Dim mgr As New ECMProgramMgr()
        mgr.RecoveryPath = Path.GetTempPath()
        CommManager.ComPorts(True)
        Assert.Equal(CShort(PORT), mgr.AutoDetectCom())
        mgr.ComPort = CShort(PORT)
        Assert.True(mgr.ProgramMotor(X13ByteStream()), mgr.Status_String)

        Dim readBack As UserMemory = NewUserMemory(UserMemory.ProductTypes.X13)
        Assert.True(m_cm.ReadUserMemory(readBack), m_cm.ErrorMessage)
        Assert.Equal(7, readBack.ByteValueAt(5))
        ' Example: if byte 6 starts as &H2D, the mask keeps &H20 and ORs in 3, giving &H23.
        Assert.Equal((inMotor.ByteValueAt(6) And &HF0) Or 3, CInt(readBack.ByteValueAt(6)))
        Assert.Equal(8, readBack.ByteValueAt("_nvProgBy"))
        Assert.True(readBack.Checksums_OK)
    End Sub

    <Fact>
    Public Sub ProgramManagerProgramsAMotorOfALaterListedMapType()
        Dim inMotor As UserMemory = Image(UserMemory.ProductTypes.X13, 9)
        inMotor.RecalculateStoredChecksums()
        m_device.Start("X13", PORT, motFile:=MotFile(inMotor))

        ' The motor's map type 2 is listed second; the one MPT offset serves every map type.
        Dim mgr As New ECMProgramMgr()
        mgr.RecoveryPath = Path.GetTempPath()
        mgr.ComPort = CShort(PORT)
        ' The X13 device reports map type 2 (as the identification test expects), and here 2 is
        ' the second entry of the list.
        Assert.True(mgr.ProgramMotor(X13ByteStream("5,2")), mgr.Status_String)
    End Sub

    <Fact>
    Public Sub MotorControlRunsATestModeMotor()
        m_device.Start("X13", PORT)
        Dim control As MotorControl = MotorControl.CreateInstance(m_cm)
        ' For this test-mode motor, the factory returns a MotorControlTM.
        Assert.IsType(Of MotorControlTM)(control)
        Assert.Equal(UserMemory.ProductTypes.X13, control.MotorProductType)
        Assert.True(control.SetRotation(CommManager.RotDirs.CCW), m_cm.ErrorMessage)
        Assert.True(control.StartMotor(), m_cm.ErrorMessage)
        Assert.True(control.StopMotor(), m_cm.ErrorMessage)
    End Sub

    <Fact>
    Public Sub LogWindowShowsTheSerialTraffic()
        m_device.Start("X13", PORT)
        Using log As New ComPortLogControl.ComPortLogControl()
            m_cm.SetLogWindow(log)
            Assert.True(m_cm.EnterPIPassthroughMode(False), m_cm.ErrorMessage)
            Assert.Contains("Enter Test Mode:", log.Text)
            ' The serial frame appears in the log as hex bytes separated by spaces.
            Assert.Contains("71 0A 02 00 A1 53 B8", log.Text)
            ' The log window is detached before Using disposes the control.
            m_cm.SetLogWindow(Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub MotorConfigReadsTheMotor()
        m_device.Start("X13", PORT)
        Dim config As New MotorConfig(m_cm)
        Dim um As UserMemory = Nothing
        ' ReadFromMotor reports a failure in a message box: it runs on a background thread, so that
        ' a failure ends the test instead of holding the run.
        Dim reader As New Threading.Thread(Sub() um = config.ReadFromMotor(UserMemory.ProductTypes.X13))
        ' As a background thread, a thread stuck on a message box cannot keep the process alive;
        ' STA is set because the call may show a form.
        reader.IsBackground = True
        reader.SetApartmentState(Threading.ApartmentState.STA)
        reader.Start()
        ' Join returns False after 60 seconds, and that fails the test with the message shown.
        Assert.True(reader.Join(60000), "ReadFromMotor is showing a message box.")
        Assert.NotNull(um)
        Assert.Equal(2, um.MemoryMapType)
        Assert.True(um.Checksums_OK)
    End Sub

End Class
