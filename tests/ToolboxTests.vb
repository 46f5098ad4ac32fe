Imports ECM_Toolbox_Application
Imports SyvaRa
Imports Xunit

''' <summary>
''' ECM_Toolbox_Application behind the licence check (BehindTheLicenceCheck.vb).
''' </summary>
Public Class ToolboxTests

    <Fact>
    Public Sub InstallDataRoundTripsEncrypted()
        Dim data As New InstallData
        data.Licenses.Add(New LicenseData With {.FileName = "/opt/ecm/ECM_License_A.dat", .UsesRemaining = 5})
        data.Licenses.Add(New LicenseData With {.FileName = "", .UsesRemaining = 0})

        Dim stored As String = InstallData.SerializeAndEncrypt(data)
        ' The stored form must not show the licence path as plain text.
        Assert.DoesNotContain("ECM_License_A", stored)

        ' Order, an empty file name and a zero count must all come back unchanged.
        Dim back As InstallData = InstallData.DecryptAndDeserialize(stored)
        Assert.Equal({"/opt/ecm/ECM_License_A.dat", ""}, back.Licenses.Select(Function(l) l.FileName))
        Assert.Equal({5, 0}, back.Licenses.Select(Function(l) l.UsesRemaining))

        ' A string that decrypts to something other than install data and a string that cannot be
        ' decrypted both give Nothing, not an exception.
        Assert.Null(InstallData.DecryptAndDeserialize(ECM_Logger.Encryption.EncryptString("<Other />")))
        Assert.Null(InstallData.DecryptAndDeserialize("not install data"))
    End Sub

    <Fact>
    Public Sub CheckMPTLetsOnlyCompatibleMotorsBeWritten()
        Dim app As ECMApplication = AppBehindLicenceCheck()

        Dim motor As UserMemory.ProductTypes = UserMemory.ProductTypes.X13
        Assert.True(app.CheckMPT(UserMemory.ProductTypes.X13, motor))

        ' CommManager lets an IonGCM program onto a SuperBee motor.
        motor = UserMemory.ProductTypes.SuperBee
        Assert.True(app.CheckMPT(UserMemory.ProductTypes.IonGCM, motor))

        ' Another type: refused, and with a licence not for internal use no question is asked.
        motor = UserMemory.ProductTypes.MPT_29
        Assert.False(app.CheckMPT(UserMemory.ProductTypes.X13, motor))
        ' After the refusal the variable passed in must still hold MPT_29.
        Assert.Equal(UserMemory.ProductTypes.MPT_29, motor)
    End Sub

    <Fact>
    Public Sub EnsureControlModeRefusesAModeTheMotorDoesNotAllow()
        Dim app As ECMApplication = AppBehindLicenceCheck()
        Dim ee As New UserMemoryX13()
        ee.ByteValueAt("_nvFeatureSet") = &HFF
        ee.OpMode = UserMemory.OperatingMode.PWM
        ' The program's memory image allows every feature and asks for PWM; only the motor's
        ' feature set changes below.
        Dim program As ECM_Model = New ECM_Model_X13(ee)
        Dim motor As UserMemory = New UserMemoryX13()
        Dim msg As String = ""

        motor.ByteValueAt("_nvFeatureSet") = &HFF
        ' With the motor also allowing every feature, the call succeeds and leaves msg empty.
        Assert.True(app.EnsureControlMode(program, motor, , msg))
        Assert.Equal("", msg)

        motor.ByteValueAt("_nvFeatureSet") = &HFE ' all but variable speed (PWM)
        Assert.False(app.EnsureControlMode(program, motor, , msg))
        Assert.StartsWith("Your current application program requires operating in Variable Speed", msg)
    End Sub

    <Fact>
    Public Sub WrittenSettingsReadBack()
        Dim app As ECMApplication = AppBehindLicenceCheck()
        Dim before As Integer = ECMApplication.Settings.CABLE_COUNT
        Try
            ECMApplication.Settings.CABLE_COUNT = before + 7
            app.WriteCurrentConfigData()
            ' Reload reads the stored settings again and drops values held in memory, so the new
            ' count can only come back if WriteCurrentConfigData saved it.
            ECMApplication.Settings.Reload()
            Assert.Equal(before + 7, ECMApplication.Settings.CABLE_COUNT)
            ' A setting left at its default reads back as its default.
            Assert.Equal("LinkModeResults.txt", ECMApplication.Settings.LINK_MODE_OUTPUT_FILE_NAME)
        Finally
            ' Restores and saves the original count, so later runs start from the same stored
            ' value.
            ECMApplication.Settings.CABLE_COUNT = before
            app.WriteCurrentConfigData()
        End Try
    End Sub

End Class
