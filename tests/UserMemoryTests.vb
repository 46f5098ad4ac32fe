Imports System.IO
Imports SyvaRa
Imports Xunit

''' <summary>
''' The memory images of SyvaRa (UserMemory family): default images from the shipped memory maps,
''' settings written through the properties, section checksums, Motorola S-record files and the
''' map encryptor, on images and files of the tests' own.
''' </summary>
Public Class UserMemoryTests

    ''' <summary>
    ''' A default 5.0 image is checked by name and by address: the lookup through the memory map and
    ''' a direct offset read must give the same byte, the product type byte must hold the ECM_5_0
    ''' code, and an unknown name must throw.
    ''' </summary>
    <Fact>
    Public Sub DefaultImageReadsBackByNameAndByAddress()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_5_0)

        Assert.IsType(Of UserMemory5P0)(ee)
        ' OffsetOfParameter answers -1 for a name the map lacks, as the encryptor test shows, so a
        ' value of 0 or more proves _nvMPT is in the shipped map.
        Dim offset As Integer = ee.EEMap.OffsetOfParameter("_nvMPT")
        Assert.True(offset >= 0)
        Assert.Equal(ee.ByteValueAt("_nvMPT"), ee.ByteValueAt(offset))
        Assert.Equal(CByte(UserMemory.ProductTypes.ECM_5_0), ee.ByteValueAt("_nvMPT"))
        Assert.Equal(UserMemory.HP.ThreeQuarter, ee.Horsepower)
        Assert.Equal(UserMemory.OperatingMode.TSTAT, ee.OpMode)
        ' An unknown parameter raises UserMemoryException rather than giving back a default byte.
        Assert.Throws(Of ECM_Toolbox_Exception_Lib.UserMemoryException)(Function() ee.ByteValueAt("_nvNoSuchParameter"))
    End Sub

    <Fact>
    Public Sub PropertiesWriteTheirBytes()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.X13)
        ' The GUID is captured before any write so the last assertion can show that the property
        ' writes replaced it.
        Dim guidBefore As Guid = ee.GUID_ee

        ' Demand of a tap is stored as its raw byte, so 200 reads back from _nvSpd1 unchanged.
        ee.Demand(UserMemory.Tap.T1) = 200
        ' CW sets bit 0 of _nvDelFlg1, and CCW later clears it, so rotation owns only that bit.
        ee.Rotation(UserMemory.Tap.T1) = UserMemory.Rotation_Direction.CW
        ee.OpMode = UserMemory.OperatingMode.PWM
        ee.Constant_CFM_Mode = True

        Assert.Equal(200, ee.ByteValueAt("_nvSpd1"))
        Assert.Equal(1, ee.ByteValueAt("_nvDelFlg1") And 1)
        Assert.Equal(UserMemory.OperatingMode.PWM, ee.OpMode)
        ' After these writes the bits under mask &H18 of _nvFlg1 read 8: bit 3 is set and bit 4 is
        ' clear.
        Assert.Equal(8, ee.ByteValueAt("_nvFlg1") And &H18)
        Assert.Equal(UserMemory.RegulationMode.CFM, ee.RegMode)
        Assert.NotEqual(guidBefore, ee.GUID_ee)

        ee.Rotation(UserMemory.Tap.T1) = UserMemory.Rotation_Direction.CCW
        Assert.Equal(0, ee.ByteValueAt("_nvDelFlg1") And 1)
        ' 256 does not fit a byte, and the setter throws instead of wrapping it to 0.
        Assert.Throws(Of ECM_Toolbox_Exception_Lib.UserMemoryException)(Sub() ee.Demand(UserMemory.Tap.T1) = 256)
    End Sub

    <Fact>
    Public Sub RecalculatedChecksumsVerifyAndAChangedByteFails()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_CR142_ICE)
        ' The CR142 ICE map has three checksum sections, and the loop below walks each of them.
        Assert.Equal(3, ee.NumberOfChecksums())

        ee.Demand(UserMemory.Tap.T2) = 77
        ' The demand write changes a byte that a checksum covers, so the stored sums must be
        ' recalculated before Checksums_OK can hold.
        ee.RecalculateStoredChecksums()
        Assert.True(ee.Checksums_OK)

        ' A changed byte would otherwise also stamp a new GUID into the image.
        ee.GUIDAutoUpdateAllowed = False
        ' For each section, the first byte of its block is XORed with &H5A, which always changes
        ' the byte, and the check must fail. A second XOR with the same mask restores the exact
        ' byte, and the check must pass again.
        For section As Integer = 0 To ee.NumberOfChecksums() - 1
            Dim at As Integer = ee.ChecksumBlockStartAddress(ee.MemoryMapType, section)
            ee.ByteValueAt(at) = CByte(ee.ByteValueAt(at) Xor &H5A)
            Assert.False(ee.Checksums_OK)
            ee.ByteValueAt(at) = CByte(ee.ByteValueAt(at) Xor &H5A)
            Assert.True(ee.Checksums_OK)
        Next
    End Sub

    <Fact>
    Public Sub AirflowConstantBetween8And16KeepsItsHalfStep()
        ' The cast gives access to AirflowConstant_CCFM2 through the UserMemory5P0 type.
        Dim ee As UserMemory5P0 = CType(Globals.NewUserMemory(UserMemory.ProductTypes.ECM_5_0), UserMemory5P0)
        ' 12.3 * 2^-15 is a half of exponent -12, whose step is 2^-22, so 12.3 comes back to the
        ' nearest 2^-7.
        ee.AirflowConstant_CCFM2(UserMemory.ConstantLetter.A1) = 12.3
        ' 12.3 * 128 = 1574.4 rounds to 1574, and 1574 / 128 = 12.296875.
        Assert.Equal(12.296875, ee.AirflowConstant_CCFM2(UserMemory.ConstantLetter.A1))
    End Sub

    ''' <summary>
    ''' An image saved as S-records loads back into a fresh image with the same bytes and valid
    ''' checksums. A file with one altered digit is refused, and the failed load leaves the target
    ''' image as it was.
    ''' </summary>
    <Fact>
    Public Sub MotorolaFileRoundTripsAndACorruptFileIsRefused()
        Dim file As String = Path.Combine(ModelTests.NewFolder(), "AB_000001.mot")
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_5_0)
        ee.Demand(UserMemory.Tap.TA) = 123
        ' The checksums are recalculated before saving so that the reloaded image passes
        ' Checksums_OK.
        ee.RecalculateStoredChecksums()
        ee.SaveToMotorolaHexFile(file)

        Dim back As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_5_0)
        back.LoadFromMotorolaHexFile(file)
        ' Only the first UserMemoryBytesToReadWrite bytes are compared, the range that is written
        ' and read.
        Assert.Equal(ee.vEE.Take(ee.UserMemoryBytesToReadWrite), back.vEE.Take(ee.UserMemoryBytesToReadWrite))
        Assert.True(back.Checksums_OK)

        Dim lines() As String = IO.File.ReadAllLines(file)
        ' Character 10 of the third line becomes '1' if it was '0' and '0' otherwise, so it always
        ' differs from the saved digit.
        lines(2) = lines(2).Substring(0, 10) & If(lines(2)(10) = "0"c, "1", "0") & lines(2).Substring(11)
        IO.File.WriteAllLines(file, lines)
        Dim fresh As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_5_0)
        ' A copy is taken before the load so that the load can be shown to change nothing when it
        ' fails.
        Dim image() As Byte = CType(fresh.vEE.Clone(), Byte())
        Assert.Throws(Of ECM_Toolbox_Exception_Lib.UserMemoryException)(Sub() fresh.LoadFromMotorolaHexFile(file))
        Assert.Equal(image, fresh.vEE)
    End Sub

    ''' <summary>
    ''' A two-entry XML map is encrypted by MMEncryptor.exe into vEEDef.bin1 beside it. The
    ''' parameter names must not appear in that file as plain text, and MemoryMap must still read
    ''' offsets, sizes and defaults from the folder.
    ''' </summary>
    <Fact>
    Public Sub EncryptedMapSourceLoadsThroughMemoryMap()
        Dim folder As String = ModelTests.NewFolder()
        Dim source As String = Path.Combine(folder, "vEEDef.xml")
        IO.File.WriteAllText(source,
            "<?xml version=""1.0"" standalone=""yes""?><MemoryMap>" &
            "<vEEDef ID=""1"" Parameter=""_nvSpd1"" Offset_Dec=""7"" Parameter_Size=""B"" Parameter_Default=""9"" Tester_Final_Write=""replace"" GUI_Customer=""Y"" GUI_Lab=""Y"" />" &
            "<vEEDef ID=""2"" Parameter=""_nvMaxCFM"" Offset_Dec=""8"" Parameter_Size=""W"" Parameter_Default=""1200"" Tester_Final_Write=""keep"" GUI_Customer=""N"" GUI_Lab=""Y"" />" &
            "</MemoryMap>")

        Dim tool As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MMEncryptor.exe")
        Dim start As New ProcessStartInfo()
        ' Under Mono the executable is run through the mono host with the tool path as its first
        ' argument; elsewhere it is started directly.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            start.FileName = "mono"
            start.Arguments = """" & tool & """ -e """ & source & """"
        Else
            start.FileName = tool
            start.Arguments = "-e """ & source & """"
        End If
        ' Redirecting the standard streams requires UseShellExecute to be False.
        start.UseShellExecute = False
        start.RedirectStandardInput = True
        start.RedirectStandardOutput = True
        Using p As Process = Process.Start(start)
            ' Closing standard input keeps the tool from waiting for input. Reading the output to
            ' its end before WaitForExit keeps a full output pipe from blocking both processes.
            p.StandardInput.Close()
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using

        Assert.True(IO.File.Exists(Path.Combine(folder, "vEEDef.bin1")))
        Assert.DoesNotContain("_nvMaxCFM", IO.File.ReadAllText(Path.Combine(folder, "vEEDef.bin1")))
        Dim map As New MemoryMap(UserMemory.ProductTypes.X13, folder)
        Assert.Equal(8S, map.OffsetOfParameter("_nvMaxCFM"))
        Assert.Equal("W", map.SizeOfParameter("_nvMaxCFM"))
        Assert.Equal(9S, map.ParameterDefault("_nvSpd1"))
        ' A parameter missing from the map gives offset -1 rather than throwing.
        Assert.Equal(-1S, map.OffsetOfParameter("_nvSpd2"))
    End Sub

    <Fact>
    Public Sub SlewOffKeepsTheSlewOnOfItsByte()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_WD)
        ee.SlewOn(UserMemory.Tap.T1) = UserMemory.Slew_Rate.S5
        ' SlewOff is set after SlewOn, and SlewOn must still read S5, so the off setter changes
        ' only its own part of the byte.
        ee.SlewOff(UserMemory.Tap.T1) = UserMemory.Slew_Rate.S3

        Assert.Equal(UserMemory.Slew_Rate.S5, ee.SlewOn(UserMemory.Tap.T1))
        Assert.Equal(UserMemory.Slew_Rate.S3, ee.SlewOff(UserMemory.Tap.T1))
    End Sub

    <Fact>
    Public Sub DSITimeoutReadsBackAsSet()
        Dim ee As UserMemory59 = CType(Globals.NewUserMemory(UserMemory.ProductTypes.ECM_59), UserMemory59)
        ' DSITimeoutState is set and read back on two product types.
        ee.DSITimeoutState = UserMemory.Timeout_Mode.Timeout_ON
        Assert.Equal(UserMemory.Timeout_Mode.Timeout_ON, ee.DSITimeoutState)

        Dim cr59 As UserMemoryCR59ICE = CType(Globals.NewUserMemory(UserMemory.ProductTypes.ECM_CR59_ICE), UserMemoryCR59ICE)
        cr59.DSITimeoutState = UserMemory.Timeout_Mode.Timeout_ON
        Assert.Equal(UserMemory.Timeout_Mode.Timeout_ON, cr59.DSITimeoutState)
    End Sub

    <Fact>
    Public Sub LeapfrogOperatingModeReadsAsThermostat()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.LEAPFROG)
        ' A default LEAPFROG image reads as thermostat mode.
        Assert.Equal(UserMemory.OperatingMode.TSTAT, ee.OpMode)
        ' With no mode bit set the fallback answers.
        ee.ByteValueAt("_nvFlg1") = 0
        Assert.Equal(UserMemory.OperatingMode.TSTAT, ee.OpMode)
    End Sub

    <Fact>
    Public Sub LeapfrogInfineonIGBTThermalModelCanBeSelected()
        Dim ee As UserMemoryLeapfrog = CType(Globals.NewUserMemory(UserMemory.ProductTypes.LEAPFROG), UserMemoryLeapfrog)
        ee.SelectInfineonIGBTThermalModel = True
        Assert.True(ee.SelectInfineonIGBTThermalModel)
        ee.SelectInfineonIGBTThermalModel = False
        Assert.False(ee.SelectInfineonIGBTThermalModel)
    End Sub

    <Fact>
    Public Sub OffDelaysOfASmallMaximumReadBackAsSet()
        Dim symax As UserMemorySyMAXi56 = CType(Globals.NewUserMemory(UserMemory.ProductTypes.SYMAX_I56), UserMemorySyMAXi56)
        ' The maximum is written straight into _nvDelMax, and every code listed by GetOffDelays
        ' must then read back as set.
        symax.ByteValueAt("_nvDelMax") = 20
        For Each delay As String In symax.GetOffDelays().Split("|"c)
            symax.OffDelay(UserMemory.Tap.T1) = Short.Parse(delay)
            Assert.Equal(Short.Parse(delay), symax.OffDelay(UserMemory.Tap.T1))
        Next
        ' A zero maximum still accepts a zero delay, and the delay reads back as 0.
        symax.ByteValueAt("_nvDelMax") = 0
        symax.OffDelay(UserMemory.Tap.T1) = 0
        Assert.Equal(0S, symax.OffDelay(UserMemory.Tap.T1))

        ' Code 1 with a maximum of 20 reads 5 * 20 * 0.1 / 4 = 2.5, rounded to 2.
        Dim mpt29 As UserMemory_MPT_29 = CType(Globals.NewUserMemory(UserMemory.ProductTypes.MPT_29), UserMemory_MPT_29)
        mpt29.MaxOffDelay = 20
        mpt29.OffDelay(UserMemory.Tap.T1) = 2
        Assert.Equal(2S, mpt29.OffDelay(UserMemory.Tap.T1))
    End Sub

    <Fact>
    Public Sub MotorInfoLeavesTheDemandUnits()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.MPT_35)
        ' GetMotorInfo must leave a DemandUnits value that was chosen before the call.
        ee.DemandUnits = UserMemory.UnitsType.Percent
        ee.GetMotorInfo()
        Assert.Equal(UserMemory.UnitsType.Percent, ee.DemandUnits)
    End Sub

    ''' <summary>
    ''' The L suffix makes &amp;H80000000 a Long, 2147483648; without it, it would be a negative
    ''' Integer. The base-36 digits are 35, 18, 20, 0, 35 and 20.
    ''' </summary>
    <Fact>
    Public Sub SerialWithTheTopBitSetKeepsItInBase36()
        ' 2^31 is ZIK0ZK in base 36.
        Assert.Equal("ZIK0ZK", SecondaryUserMemory.HextoBase36(&H80000000L))
    End Sub

    <Fact>
    Public Sub TorqueDemandRoundsToTheNearestByte()
        Dim ee As UserMemoryEnduraPro = CType(Globals.NewUserMemory(UserMemory.ProductTypes.ENDURA_PRO), UserMemoryEnduraPro)
        ' The torque conversion is checked with horsepower One and with both the CFM and the speed
        ' modes off.
        ee.Horsepower = UserMemory.HP.One
        ee.Constant_CFM_Mode = False
        ee.Constant_Speed_Mode = False
        ' 1 of 80 full-scale torque is 255 / 80 = 3.19, stored as 3.
        Assert.Equal(3S, ee.TorqueInByte(1S))
    End Sub

    <Fact>
    Public Sub OneHorsepower42frTorqueByteScalesToItsFullOutput()
        Dim ee As UserMemory = Globals.NewUserMemory(UserMemory.ProductTypes.ECM_42fr)
        ' Read with the next test, one horsepower puts the full-scale torque at 80 both for the
        ' Endura Pro byte conversion and for the 42fr reading.
        ee.Horsepower = UserMemory.HP.One
        ' A full byte is the full output torque of one horsepower, 80.
        Assert.Equal(80.0, ee.TorqueInOzFt(255S))
    End Sub

End Class
