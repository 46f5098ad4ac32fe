Imports System.IO
Imports Xunit

Public Class LoggerTests

    <Fact>
    Public Sub TraceLineReachesItsLogFile()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ecmlog_" & Guid.NewGuid().ToString("N"))
        ECM_Logger.Log.LogFolder = dir
        Try
            ECM_Logger.Log.Trace("ZZZ-line one", "Serial")
            Dim lines() As String = File.ReadAllLines(Path.Combine(dir, "Serial.log"))
            Assert.Single(lines)
            Assert.EndsWith(ControlChars.Tab & "ZZZ-line one", lines(0))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub EncryptedTextFileRoundTrips()
        Dim plain As String = Path.GetTempFileName()
        Dim enc As String = plain & ".bin1"
        Dim back As String = enc & ".txt"
        Try
            File.WriteAllText(plain, "Parameter,Offset_Dec" & Environment.NewLine & "Demand,12")
            ECM_Logger.Encryption.EncryptTextFile(plain, enc)
            Assert.DoesNotContain("Demand", File.ReadAllText(enc))
            ECM_Logger.Encryption.DecryptTextFile(enc, back)
            Assert.Equal(File.ReadAllText(plain), File.ReadAllText(back))
        Finally
            File.Delete(plain) : File.Delete(enc) : File.Delete(back)
        End Try
    End Sub

End Class
