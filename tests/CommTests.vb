' Jobs of ECM_ComPort_IO_Lib.CommManager, called as the program calls them, against the device
' stand-in (stubs/Device) on COM71 of the test's working directory. CommManager's port is Shared,
' so every test that talks through it runs in the one "Device" collection.

Imports System.IO
Imports ECM_ComPort_IO_Lib
Imports SyvaRa
Imports Xunit

<Collection("Device")>
Public Class CommTests
    Implements IDisposable

    Private Const PORT As Integer = 71

    Private ReadOnly m_device As New DeviceFixture
    Private ReadOnly m_cm As New CommManager()
    Private ReadOnly m_files As New List(Of String)

    Public Sub New()
        m_cm.PortNo = PORT
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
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
        Assert.Contains("COM" & PORT, CommManager.ComPorts(True))
    End Sub

    <Fact>
    Public Sub ConnectsToTheInterfaceAndReadsItsVersion()
        m_device.Start("X13", PORT)
        m_cm.ConnectToPI()
        Assert.True(m_cm.Connected, m_cm.ErrorMessage)
        Assert.Equal(25, m_cm.ReportTIBVersion())
    End Sub

    <Fact>
    Public Sub MissingPortFailsWithInvalidPortError()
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
        Assert.Equal(connected, m_cm.TestCableConnections(64, CType(-1, UserMemory.ProductTypes)))
        Assert.Equal(connected, m_cm.ErrorMessage = "")
    End Sub

    <Theory>
    <InlineData("X13", UserMemory.ProductTypes.X13, 2, "01.05.00")>
    <InlineData("ECM_5_0", UserMemory.ProductTypes.ECM_5_0, 5, "05.02.03")>
    Public Sub IdentifiesTheMotorInTestMode(ByVal product As String, ByVal mpt As UserMemory.ProductTypes, ByVal mapType As Integer, ByVal firmware As String)
        m_device.Start(product, PORT)
        Assert.True(m_cm.EnterPIPassthroughMode(False), m_cm.ErrorMessage)
        Assert.True(m_cm.EnterX13TestMode(), m_cm.ErrorMessage)

        Dim version As String = Nothing
        Assert.True(m_cm.ReadFirmwareVersion(version, False), m_cm.ErrorMessage)
        Assert.Equal(firmware, version)

        Dim found As UserMemory.ProductTypes
        Dim rev, type As Short
        Assert.True(m_cm.DetermineMPT(found, rev, type, False), m_cm.ErrorMessage)
        Assert.Equal(mpt, found)

        Dim map As Integer
        Dim blakBox As Byte
        Assert.True(m_cm.RequestMemoryMapType(map, blakBox, False), m_cm.ErrorMessage)
        Assert.Equal(mapType, map)

        Dim ok As Boolean
        Dim l, h, lh, hh As Byte
        Assert.True(m_cm.RequestMemoryChecksumVerification(CommManager.MemorySectionNumber.application_settings, ok, l, h, lh, hh, False), m_cm.ErrorMessage)
        Assert.True(ok)
    End Sub

    <Theory>
    <InlineData("X13", UserMemory.ProductTypes.X13)>
    <InlineData("ECM_5_0", UserMemory.ProductTypes.ECM_5_0)>
    Public Sub ReadsPrimaryMemory(ByVal product As String, ByVal mpt As UserMemory.ProductTypes)
        Dim inMotor As UserMemory = Image(mpt, 3)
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
        Const OFFSET As Integer = &HAD
        Const LENGTH As Integer = 31
        For i As Integer = OFFSET To OFFSET + LENGTH - 1
            ee.ByteValueAt(CShort(i)) = CByte(i And &HFF)
        Next
        Assert.True(m_cm.WriteSecondaryMemory(ee, OFFSET, LENGTH), m_cm.ErrorMessage)

        Dim readBack As SecondaryUserMemory = NewSecondaryMemory(mpt)
        Assert.True(m_cm.ReadUserMemory(readBack, "", OFFSET, 0, LENGTH), m_cm.ErrorMessage)
        For i As Integer = OFFSET To OFFSET + LENGTH - 1
            Assert.Equal(ee.ByteValueAt(CShort(i)), readBack.ByteValueAt(CShort(i)))
        Next
    End Sub

    <Fact>
    Public Sub RunsTheMotorAndStopsIt()
        m_device.Start("X13", PORT)
        Dim rpm As Single
        Assert.True(m_cm.SetRotation(CommManager.RotDirs.CW), m_cm.ErrorMessage)
        Assert.True(m_cm.Go(50, False), m_cm.ErrorMessage)
        Assert.True(m_cm.RequestSpeed(rpm, False), m_cm.ErrorMessage)
        Assert.True(rpm > 0)
        Assert.True(m_cm.StopMotor(False), m_cm.ErrorMessage)
        Assert.True(m_cm.RequestSpeed(rpm, False), m_cm.ErrorMessage)
        Assert.Equal(0.0F, rpm)
    End Sub

End Class
