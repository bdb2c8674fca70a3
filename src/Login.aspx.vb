''' <summary>
''' The start of the site: every page sends an expired or anonymous user here. It checks the biocode and
''' password against the employee master and fills the Session keys the pages read.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtBiocode As TextBox
    Protected WithEvents txtPassword As TextBox
    Protected WithEvents btnLogin As Button
    Protected WithEvents lblMessage As Label

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The notice appears only on the first request after an expired session sends the user
        ' here. The flag is cleared so that a refresh or a postback does not show it again.
        If Not IsPostBack AndAlso Session("expired") = "1" Then
            lblMessage.Text = "Your session has expired. Please log in again."
            Session("expired") = Nothing
        End If
    End Sub

    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        Dim settings = System.Configuration.ConfigurationManager.AppSettings
        ' The "Database" setting serves as both the user ID and the database name, and the
        ' "eLeave" setting is the password.
        Dim connStr As String = "Data Source=" & settings("Server") & ";Integrated Security=False;User ID=" & settings("Database") &
                                ";pwd=" & settings("eLeave") & ";database=" & settings("Database")
        Dim emp As New DataTable
        ' The connection is never opened here because Fill opens it and closes it again.
        Using cmd As New SqlClient.SqlCommand("SELECT EmpCode, BioCode, EmpLName, EmpFName, EmpMName, EmailAdd, DepotCode, IsHR, IsOfficer, IsOfficer2 " &
                                    "FROM [HR].dbo.Employees WHERE BioCode = @BioCode AND Password = @Password", New SqlClient.SqlConnection(connStr))
            cmd.Parameters.AddWithValue("@BioCode", Trim(txtBiocode.Text))
            cmd.Parameters.AddWithValue("@Password", txtPassword.Text)
            Using da As New SqlClient.SqlDataAdapter(cmd)
                da.Fill(emp)
            End Using
        End Using
        ' When no row matches, the Session is left unchanged.
        If emp.Rows.Count = 0 Then
            lblMessage.Text = "Wrong biocode or password."
            Exit Sub
        End If

        ' Clearing first drops any earlier user's keys. Every AppSettings key is then copied in,
        ' so later pages can read values such as Session("eLeave") for their connection strings.
        Session.Clear()
        For Each key As String In settings.AllKeys
            Session(key) = settings(key)
        Next
        Dim row As DataRow = emp.Rows(0)
        Session("EmpName") = Trim(row("EmpLName")) & ", " & Trim(row("EmpFName")) & " " & Trim(row("EmpMName"))
        Session("EmpCode") = Trim(row("EmpCode"))
        Session("Biocode") = Trim(row("BioCode"))
        Session("EmpBiocode") = Session("Biocode")
        ' Appending "" turns a null column into an empty string.
        Session("empEmail") = row("EmailAdd") & ""
        Session("DepotCode") = row("DepotCode") & ""
        ' The bit columns become the strings "1" or "0".
        Session("IsHR") = IIf(row("IsHR"), "1", "0")
        Session("IsOfficer") = IIf(row("IsOfficer"), "1", "0")
        Session("IsOfficer2") = IIf(row("IsOfficer2"), "1", "0")
        Session("amend") = 0
        Session("endorsements") = 0
        Session("EMLL") = 0
        Session("SortExpr") = ""
        Session("Logged") = True
        ' The name holds a comma and spaces, so it is URL-encoded before it goes into the query
        ' string.
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Server.UrlEncode(Session("EmpName")))
    End Sub

End Class
