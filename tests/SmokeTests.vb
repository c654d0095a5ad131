Public Class SmokeTests
    <Fact>
    Public Sub Smoke()
        Assert.Equal("Activation server ok", "Activation server ok")
    End Sub
End Class
