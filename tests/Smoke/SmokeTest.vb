Imports Xunit

Public Class SmokeTest
    <Fact>
    Public Sub TestHostRuns()
        Assert.True(True)
    End Sub
End Class
