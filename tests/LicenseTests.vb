Imports System.IO
Imports Xunit

Public Class LicenseTests

    ' No licence file is made here: only a missing file and an empty file are read.
    <Fact>
    Public Sub MissingOrEmptyFileIsNoLicense()
        Dim missing As String = Path.Combine(Path.GetTempPath(), "ECM_License_missing_" & Guid.NewGuid().ToString("N") & ".dat")
        Assert.True(Motors.LicenseManager.License.LoadFromFile(missing).LicenseFileNotFound)

        Dim empty As String = Path.GetTempFileName()
        Try
            Assert.True(Motors.LicenseManager.License.LoadFromFile(empty).LicenseFileNotFound)
        Finally
            File.Delete(empty)
        End Try
    End Sub

End Class
