''' <summary>
''' Drives the running site through Browser to check that a failed login leaves the session
''' unauthenticated and that the report pages still load when the database server setting names no
''' instance. The second test edits the site's web.config on disk, which every other test also
''' depends on. It waits for the site to restart after each write and restores the saved text in
''' Finally.
''' </summary>
Public Class LoginTests
    <Fact>
    Public Sub WrongPasswordStaysOnLoginPage()
        Dim b As New Browser
        b.Login("10004", "wrong")
        Assert.Contains("Login.aspx", b.Url.AbsolutePath)
        Assert.Contains("Wrong biocode or password.", b.Html)
        ' A protected page requested after the failure must send the browser back to the login
        ' page.
        b.Get("eLeaveFiling.aspx")
        Assert.Contains("Login.aspx", b.Url.AbsolutePath)
    End Sub

    ''' <summary>With a server setting of no named instance (HOST,PORT), the pages that cut the instance off still
    ''' open without an error.</summary>
    <Fact>
    Public Sub PagesOpenWithAServerNameWithoutInstance()
        Dim config = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/web.config"))
        Dim kept = IO.File.ReadAllText(config)
        IO.File.WriteAllText(config, kept.Replace("127.0.0.1\SQLEXPRESS,14330", "127.0.0.1,14330"))
        Try
            Threading.Thread.Sleep(2000)                               ' the site restarts with the new settings
            Dim b As New Browser
            b.Login("10001", "hr123")
            For Each page In {"eLeaveChecking.aspx", "Leave_History.aspx", "myAttendance.aspx", "eLeaveMaintenance.aspx"}
                b.Get(page)
                Assert.EndsWith(page, b.Url.AbsolutePath)
                Assert.DoesNotContain("Error occured", b.Html)
                Assert.DoesNotContain("SendAlertJS('Error'", b.Html)
                Assert.StartsWith("Reyes, Helen", b.Text("lblEmpName"))
            Next
        Finally
            IO.File.WriteAllText(config, kept)
            Threading.Thread.Sleep(2000)
        End Try
    End Sub
End Class
