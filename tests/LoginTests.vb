Public Class LoginTests
    <Fact>
    Public Sub WrongPasswordStaysOnLoginPage()
        Dim b As New Browser
        b.Login("10004", "wrong")
        Assert.Contains("Login.aspx", b.Url.AbsolutePath)
        Assert.Contains("Wrong biocode or password.", b.Html)
        b.Get("eLeaveFiling.aspx")
        Assert.Contains("Login.aspx", b.Url.AbsolutePath)
    End Sub
End Class
