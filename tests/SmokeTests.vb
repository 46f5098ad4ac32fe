Imports Xunit

Public Class SmokeTests
    <Fact>
    Public Sub TestRunnerRuns()
        Assert.True(True)
    End Sub
End Class
