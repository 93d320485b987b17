Imports Xunit
Public Class SmokeTests
    <Fact>
    Public Sub FormOpens()
        Using f As New Uninstall.Form1()
            Assert.NotNull(f)
        End Using
    End Sub
End Class
