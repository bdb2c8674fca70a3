Imports System.Security.Cryptography
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI

Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Configuration.ConfigurationManager

''' <summary>
''' Page class for a leave balance report: it builds the role-based menu and notification badges,
''' fills company and employee filters, shows balances as of a date in a paged grid and exports
''' them. It holds one ADODB connection per request, opened in Page_Load and closed in Page_Unload,
''' alongside short-lived SqlClient connections that use the same server and login.
''' </summary>
Public Class RepLeaveBalances
    Inherits System.Web.UI.Page

    Protected WithEvents lblEmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnChangePass As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents WelcomeNote As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents a_Home As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents li_home As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents a_Profile As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnLeave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnamend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_myprofile As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficerMainNotif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForApproval As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents leaveapps As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents glpOfficer1Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer1Notif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer1Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveLeave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpOfficer1Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer1Notif_Amend As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer1Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveAmendment As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents leaveappsdivider As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents leaveendorse As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents glpOfficer2Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer2Notif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer2Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveEndorsed As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpOfficer2Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer2Notif_Amend As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer2Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveEndorsedAmend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents leaveendorsedivider As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents li_approve As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRMainNotif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForChecking As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpHRNotif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRNotif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHRNotif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnChecking As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpHRNotif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRNotif_Amend As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHRNotif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnCheckamend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_check As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnReports As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_reports As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnMaintenance As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnEMLL As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnLeaveSetting As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnOpenCancellation As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_Maintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnLogoff As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_homeMobi As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents li_myprofileMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficerMainNotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForApprovalMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer1NotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer1NotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveLeaveMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblOfficer2NotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer2NotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveEndorsedMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblHRMainNotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForCheckingMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents glpHRNotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRNotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHRNotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnCheckingMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnReportsMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnForMaintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnMobiEMLL As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnMobiLeaveSetting As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnMobiOpenCancellation As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnLogoffMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ToolkitScriptManager1 As Global.AjaxControlToolkit.ToolkitScriptManager
    Protected WithEvents cmbCompanies As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbFiledEmployees As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAsofDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents drpPageSize As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDownload As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents grdList As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnErrMsg As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ErrMsgPopup As Global.AjaxControlToolkit.ModalPopupExtender
    Protected WithEvents lblErrorMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnErrMsgClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents panError As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared ADODB connection used by ExecuteWithParams, GetNotifications, the log command and its
    ''' transactions; it is usable only after SQLServerConnect has run in Page_Load, and Page_Unload
    ''' closes it.
    ''' </summary>
    Dim dbConn As New ADODB.Connection

    ''' <summary>
    ''' gServerName and gDatabaseName are copied from session in Page_Load and feed every connection
    ''' string; gDatabaseName serves as both the login name and the catalog.
    ''' </summary>
    Dim gServer, gServerName, gDatabaseName, gEmpName, empCode As String
    Dim gConnectstr As String
    ''' <summary>
    ''' Stored-procedure command for activity logging, rebuilt on every Page_Load and bound to
    ''' dbConn; eLeaveLogs only fills in its parameter values and runs it.
    ''' </summary>
    Dim mcommLogsInsert As ADODB.Command

    ''' <summary>
    ''' Shows a client-side alert by registering a startup call to the page's SendAlertJS script;
    ''' each argument is JavaScript-string-encoded so quotes or line breaks in the message stay
    ''' inside the string literals. Because the type and key are always the same, only the first
    ''' alert registered in a request is emitted.
    ''' </summary>
    Protected Sub SendAlert(Title As String, Msg As String, Optional ICN As String = "warning")

        ScriptManager.RegisterStartupScript(Me, Me.GetType, "alert", "SendAlertJS('" & System.Web.HttpUtility.JavaScriptStringEncode(Title) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Msg) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(ICN) & "');", True)

    End Sub

    ''' <summary>
    ''' Error handler called from Catch blocks; it reads the VB Err object, which the enclosing
    ''' Catch has filled, so it has to be called from inside a Catch to report the right error.
    ''' </summary>
    Protected Sub CatchErrors()
        Try
            ' Without a "Logged" session value the user is sent to the login page with an
            ' "expired" flag instead of seeing the error text.
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                SendAlert("Error", "Error occured! " & Err.Description & " at error number : " & Err.Number)
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Opens dbConn through the SQL Server OLE DB provider; gServerName and gDatabaseName must
    ''' already be set, which Page_Load does just before calling this. The password comes from the
    ''' "eLeave" session value and the database name is reused as the user ID.
    ''' </summary>
    Private Sub SQLServerConnect()
        Try
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName

            ' Commands on this connection may run up to 300 seconds before timing out; client-side
            ' cursors load the whole result into the recordset so it can be read without a
            ' server-side cursor.
            dbConn.CommandTimeout = 300
            dbConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            dbConn.ConnectionString = gConnectstr
            dbConn.Open()

        Catch ex As Exception
            ' On failure dbConn stays closed, so later calls in the same request that use it also
            ' fail and land in their own error handlers.
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a text command with positional "?" placeholders, binding each value in order as a
    ''' varchar input, and returns the recordset for the caller to read and close. For example,
    ''' values ("X12", "") become parameters of size 3 and 1: Len of an empty string is 0, and
    ''' Math.Max raises it to 1 so every parameter has a positive size. Appending "" turns a Nothing
    ''' value into an empty string.
    ''' </summary>
    Private Function ExecuteWithParams(ByVal sql As String, ByVal ParamArray values() As String) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.let_ActiveConnection(dbConn)
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each v As String In values
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, _
                ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(v)), v & ""))
        Next
        Return cmd.Execute()
    End Function

    ''' <summary>
    ''' Sets the menu badge counts for HR checking and first- and second-level approvals from the
    ''' user's session role flags, using dbConn, so it has to run after SQLServerConnect. Each count
    ''' is written to both desktop and mobile labels, a badge is shown only when its count is above
    ''' zero, and a role the user lacks has its counts forced to zero and hidden.
    ''' </summary>
    Public Sub GetNotifications()
        'To get the notification of Number of leave ready for approval
        Dim recordSource As New ADODB.Recordset
        Dim sql As String = ""

        If CBool(Session("isHR")) = True Then
            sql = "EXEC sp_CounterHRChecking"
            ' The procedure is expected to return a row with an HRCount column; an empty result is
            ' treated the same as a zero count.
            recordSource = dbConn.Execute(sql)
            If recordSource.EOF = True Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0
                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = recordSource.Fields("HRCount").Value
                divHRNotif.Visible = IIf(Val(recordSource.Fields("HRCount").Value) > 0, True, False)
                lblHRNotifMobi.Text = recordSource.Fields("HRCount").Value
                divHRNotifMobi.Visible = IIf(Val(recordSource.Fields("HRCount").Value) > 0, True, False)
            End If
            recordSource.Close()

            ' The HR main badge adds the checking count to the amendment count; lblHRNotif_Amend
            ' is not assigned in this branch, so whatever text it already holds is summed, and Val
            ' reads non-numeric text as 0.
            If Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text) > 0 Then
                lblHRMainNotif.Text = Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text)
                lblHRMainNotif.Visible = True
                lblHRMainNotifMobi.Text = Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text)
                lblHRMainNotifMobi.Visible = True
            Else
                lblHRMainNotif.Text = 0
                lblHRMainNotif.Visible = False
                lblHRMainNotifMobi.Text = 0
                lblHRMainNotifMobi.Visible = False
            End If
        Else
            divHRNotif.Visible = False
            lblHRNotif.Text = 0
            divHRNotifMobi.Visible = False
            lblHRNotifMobi.Text = 0

            divHRNotif_Amend.Visible = False
            lblHRNotif_Amend.Text = 0

            lblHRMainNotif.Text = 0
            lblHRMainNotif.Visible = False
            lblHRMainNotifMobi.Text = 0
            lblHRMainNotifMobi.Visible = False
        End If

        ' Only the exact string "1" enables the approver count; the user's Biocode is the single
        ' argument of the table-valued function, and an empty string is sent when it is missing.
        If Session("isOfficer") = "1" Then
            sql = "SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval](?)"
            recordSource = ExecuteWithParams(sql, Session("Biocode") & "")
            If recordSource.EOF = True Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False
                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = recordSource.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = IIf(Val(recordSource.Fields("Officer1Count").Value) > 0, True, False)
                lblOfficer1NotifMobi.Text = recordSource.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = IIf(Val(recordSource.Fields("Officer1Count").Value) > 0, True, False)
            End If
            recordSource.Close()

        Else
            lblOfficer1Notif.Text = 0
            divOfficer1Notif.Visible = False
            lblOfficer1NotifMobi.Text = 0
            divOfficer1NotifMobi.Visible = False

            lblOfficer1Notif_Amend.Text = 0
            divOfficer1Notif_Amend.Visible = False
        End If

        If Session("isOfficer2") = "1" Then
            ' Second-level counting includes only endorsements still pending and not cancelled.
            sql = "SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements](?) WHERE Status = 'Pending' and Cancelled = 0"
            recordSource = ExecuteWithParams(sql, Session("Biocode") & "")
            If recordSource.EOF = True Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False
                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = recordSource.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = IIf(Val(recordSource.Fields("Officer2Count").Value) > 0, True, False)
                lblOfficer2NotifMobi.Text = recordSource.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = IIf(Val(recordSource.Fields("Officer2Count").Value) > 0, True, False)
            End If
            recordSource.Close()

        Else
            lblOfficer2Notif.Text = 0
            divOfficer2Notif.Visible = False
            lblOfficer2NotifMobi.Text = 0
            divOfficer2NotifMobi.Visible = False

            lblOfficer2Notif_Amend.Text = 0
            divOfficer2Notif_Amend.Visible = False
        End If

        btnForApproval.ToolTip = "Request for Leave Application"

        ' The officer badge sums all four approval counters, including amendment labels that this
        ' method only resets and never loads. For example, 3 leaves to approve and 2 endorsements
        ' give 5, and the menu link reads "RFL Application" followed by a badge span holding 5;
        ' with a total of 0 the link shows plain text and both badges are hidden.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True
            btnForApproval.Text = "RFL Application <span class='label label-default' style='border-radius: 3px; background: #26B9B9;'> " & lblOfficerMainNotif.Text & "</span>"
            lblOfficerMainNotifMobi.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotifMobi.Visible = True
        Else
            btnForApproval.Text = "RFL Application "
            lblOfficerMainNotif.Text = 0
            lblOfficerMainNotif.Visible = False
            lblOfficerMainNotifMobi.Text = 0
            lblOfficerMainNotifMobi.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Clears every session value before returning to the login page, so the role flags and
    ''' credentials Page_Load reads are gone.
    ''' </summary>
    Protected Sub btnLogoff_Click(sender As Object, e As EventArgs) Handles btnLogoff.Click
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub

    ''' <summary>
    ''' The filing and checking pages read the "amend" session flag to choose between new filings
    ''' (0) and amendments (1); the employee name travels in the User query value.
    ''' </summary>
    Protected Sub btnamend_Click(sender As Object, e As EventArgs) Handles btnamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnCheckamend_Click(sender As Object, e As EventArgs) Handles btnCheckamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' The approval page mode comes from two flags: amend 0 with endorsements 1 here; the other
    ''' approval buttons set 1/1 for endorsed amendments, 1/0 for amendments and 0/0 for first-level
    ''' leave approval.
    ''' </summary>
    Protected Sub btnApproveEndorsed_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsed.Click
        Session("amend") = 0
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Public Sub btnApproveEndorsedAmend_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsedAmend.Click
        Session("amend") = 1
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Public Sub btnApproveAmendment_Click(sender As Object, e As EventArgs) Handles btnApproveAmendment.Click
        Session("amend") = 1
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnApproveLeave_Click(sender As Object, e As EventArgs) Handles btnApproveLeave.Click
        Session("amend") = 0
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeave_Click(sender As Object, e As EventArgs) Handles btnLeave.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))

    End Sub

    Protected Sub btnChecking_Click(sender As Object, e As EventArgs) Handles btnChecking.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' The maintenance page is shared by two menu entries: this one sets the "EMLL" flag to 1 and
    ''' the leave-setting entry sets it to 0.
    ''' </summary>
    Protected Sub btnEMLL_Click(sender As Object, e As EventArgs) Handles btnEMLL.Click
        Session("EMLL") = 1
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeaveSetting_Click(sender As Object, e As EventArgs) Handles btnLeaveSetting.Click
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' Resets the "EMLL" flag to 0 before leaving for the cancellation page.
    ''' </summary>
    Protected Sub btnOpenCancellation_Click(sender As Object, e As EventArgs)
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' Fills the company and employee filters through a separate SqlClient connection with the same
    ''' server, login and password as dbConn. The employee list is loaded for whatever company is
    ''' selected after the blank item is inserted, which in a freshly filled list is that blank
    ''' item, so the employee procedure receives an empty company code after Trim.
    ''' </summary>
    Sub LoadDropDowns()

        'Companies
        Dim oRead As SqlDataReader
        Dim oConn As New SqlClient.SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)

        Try
            Dim qry As String, oCmd As New SqlClient.SqlCommand

            oConn.Open()

            qry = "EXEC sp_List_Companies"

            With oCmd
                .CommandText = qry
                .CommandType = CommandType.Text
                .Connection = oConn
            End With
            oRead = oCmd.ExecuteReader

            With cmbCompanies
                ' Clearing DataSource and items first makes a rebind start from an empty list;
                ' DataBind runs even with no rows, so the list can end up holding only the blank
                ' item.
                .DataSource = Nothing
                .Items.Clear()
                If oRead.HasRows Then
                    .DataSource = oRead
                    .DataValueField = "compcode"
                    .DataTextField = "compname"
                End If
                .DataBind()

                ' Inserted after DataBind so binding does not wipe the blank entry and it stays at
                ' index 0.
                .Items.Insert(0, (New ListItem(" ", " ")))
            End With
            oRead.Close()

            'Employee
            qry = "EXEC sp_List_Employees '', 0, 1, @pCompCode"
            With oCmd
                .CommandText = qry
                .CommandType = CommandType.Text
                .Connection = oConn
                ' The command object is reused from the company query, which had no parameters, so
                ' this is the only one it carries.
                .Parameters.AddWithValue("@pCompCode", Trim(cmbCompanies.SelectedValue))
            End With
            oRead = oCmd.ExecuteReader

            With cmbFiledEmployees
                .DataSource = Nothing
                .Items.Clear()
                cmbFiledEmployees.Items.Clear()

                ' Unlike the company list, the blank entry is added only when employees were
                ' returned, so an empty result leaves the list with no items.
                If oRead.HasRows Then
                    .DataSource = oRead
                    .DataValueField = "Biocode"
                    .DataTextField = "Employee"
                    .DataBind()
                    .Items.Insert(0, (New ListItem(" ", " ")))
                Else
                    .DataBind()
                End If

            End With
            oRead.Close()
            oConn.Close()

        Catch ex As Exception
            ' Closes the connection on any failure before reporting it.
            oConn.Close()
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every request, first load and postback alike: it shows or hides menu entries by
    ''' role, then connects, refreshes badges, fills the filters on the first load only and prepares
    ''' the log command. A missing role or server key in the session makes ToString throw, and
    ''' CatchErrors then redirects to login when "Logged" is also missing.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Marks the reports menu entry as the active one.
            li_reports.Attributes.Add("class", "dropdown active")

            If Session("IsHR").ToString = "1" Then
                btnReports.Visible = True
                btnReportsMobi.Visible = True
                li_check.Visible = True
                btnForCheckingMobi.Visible = True
                li_Maintenance.Visible = True
                btnForMaintenance.Visible = True
            Else
                btnReports.Visible = False
                btnReportsMobi.Visible = False
                li_check.Visible = False
                btnForCheckingMobi.Visible = False
                li_Maintenance.Visible = False
                btnForMaintenance.Visible = False
            End If
            ' The approval menu appears for either approver level; the checks below then show only
            ' the entries for the level the user holds.
            If Session("IsOfficer").ToString = "1" Or Session("IsOfficer2").ToString = "1" Then
                btnForApproval.Visible = True
                btnForApprovalMobi.Visible = True
            Else
                btnForApproval.Visible = False
                btnForApprovalMobi.Visible = False
            End If

            If Session("IsOfficer").ToString = "1" Then
                leaveapps.Visible = True
                leaveappsdivider.Visible = True
                btnApproveLeave.Visible = True
                btnApproveLeaveMobi.Visible = True
                btnApproveAmendment.Visible = True
            Else
                leaveapps.Visible = False
                leaveappsdivider.Visible = False
                btnApproveLeave.Visible = False
                btnApproveLeaveMobi.Visible = False
                btnApproveAmendment.Visible = False
            End If

            If Session("IsOfficer2").ToString = "1" Then
                leaveendorse.Visible = True
                leaveendorsedivider.Visible = True
                btnApproveEndorsed.Visible = True
                btnApproveEndorsedMobi.Visible = True
                btnApproveEndorsedAmend.Visible = True
            Else
                leaveendorse.Visible = False
                leaveendorsedivider.Visible = False
                btnApproveEndorsed.Visible = False
                btnApproveEndorsedMobi.Visible = False
                btnApproveEndorsedAmend.Visible = False
            End If

            ' These must be set before SQLServerConnect and LoadDropDowns, which build their
            ' connection strings from them.
            gServerName = Session("Server").ToString
            gDatabaseName = Session("Database").ToString

            lblEmpName.Text = Session("EmpName")

            SQLServerConnect()
            GetNotifications()
            ' Filters are filled only on the first load so that on postbacks the lists keep the
            ' selections restored from view state.
            If Not IsPostBack Then
                LoadDropDowns()
            End If

            'background activities
            mcommLogsInsert = New ADODB.Command
            ' Parameter sizes cap the values: activity 50, Biocode 5 and description 100
            ' characters; @pErrMsg is an output that eLeaveLogs reads to decide whether to commit.
            With mcommLogsInsert
                .let_ActiveConnection(dbConn)
                .CommandText = "sp_eLeave_Logs_Insert"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc

                .Parameters.Append(.CreateParameter("@pLogActivity", ADODB.DataTypeEnum.adVarChar, _
                    ADODB.ParameterDirectionEnum.adParamInput, 50))

                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, _
                    ADODB.ParameterDirectionEnum.adParamInput, 5))

                .Parameters.Append(.CreateParameter("@pLogDesc", ADODB.DataTypeEnum.adVarChar, _
                    ADODB.ParameterDirectionEnum.adParamInput, 100))

                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, _
                    ADODB.ParameterDirectionEnum.adParamOutput, 100))
            End With

        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' Only an open connection is closed, because closing an already closed ADODB connection
        ' raises an error, as would happen after a failed SQLServerConnect.
        If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

    ''' <summary>
    ''' Fetches leave balances as of the entered date for the selected employee and company and
    ''' binds them to grdList with one column per result field. The procedure runs twice with the
    ''' same three values: once through ExecuteWithParams, whose recordset supplies the emptiness
    ''' check and the column names, and once through SqlClient to fill the DataSet the grid binds
    ''' to.
    ''' </summary>
    Private Sub LoadGrid()
        Try

            Dim oCmd As SqlClient.SqlCommand, oAd As SqlClient.SqlDataAdapter, oDs As DataSet
            Dim dbTest As ADODB.Recordset
            Dim oConn As SqlClient.SqlConnection
            Dim strSQL As String
            Dim cntr As Integer
            Dim iCol As BoundField

            grdList.DataSource = Nothing

            oConn = New SqlClient.SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
            oCmd = New SqlClient.SqlCommand : oAd = New SqlClient.SqlDataAdapter : oDs = New DataSet

            strSQL = "EXEC sp_LeaveBalanceComplete_All @pAsOfDate, @pBioCode, @pCompCode"

            ' Parameter order is as-of date, Biocode, company code, matching the named parameters
            ' below; blank filter items arrive as empty strings after Trim.
            dbTest = ExecuteWithParams("EXEC sp_LeaveBalanceComplete_All ?, ?, ?", txtAsofDate.Text, Trim(cmbFiledEmployees.SelectedValue), Trim(cmbCompanies.SelectedValue))

            ' An empty result leaves DataSource at Nothing, so the bind below clears the grid and
            ' the download link is hidden.
            If dbTest.EOF = False Then
                With oCmd
                    .CommandText = strSQL
                    .CommandType = CommandType.Text
                    .Connection = oConn
                    .Parameters.AddWithValue("@pAsOfDate", txtAsofDate.Text)
                    .Parameters.AddWithValue("@pBioCode", Trim(cmbFiledEmployees.SelectedValue))
                    .Parameters.AddWithValue("@pCompCode", Trim(cmbCompanies.SelectedValue))
                End With
                With oAd
                    .SelectCommand = oCmd
                    .Fill(oDs)
                End With

                ' Removing index 0 once per original column empties the collection; removing at
                ' cntr would skip columns as later ones shift down.
                If grdList.Columns.Count > 0 Then
                    For cntr = 0 To grdList.Columns.Count - 1
                        grdList.Columns.RemoveAt(0)
                    Next
                End If

                iCol = New BoundField

                ' Columns are rebuilt from the recordset's field names on each load, so the grid
                ' follows whatever columns the procedure returns; a field named X becomes a column
                ' headed " X ", bound and sorted on X.
                For cntr = 0 To dbTest.Fields.Count - 1
                    iCol = New BoundField
                    iCol.DataField = dbTest.Fields(cntr).Name
                    iCol.SortExpression = dbTest.Fields(cntr).Name
                    iCol.HeaderText = " " & dbTest.Fields(cntr).Name & " "
                    iCol.ItemStyle.Wrap = True
                    iCol.HeaderStyle.Font.Name = "Calibri"
                    iCol.HeaderStyle.Font.Size = 10
                    iCol.HeaderStyle.Font.Bold = True

                    iCol.HeaderStyle.Height = 25
                    iCol.ItemStyle.HorizontalAlign = HorizontalAlign.Left


                    iCol.ItemStyle.Font.Name = "Calibri"
                    iCol.ItemStyle.Font.Size = 9

                    ' Data cells reuse the header's CSS class.
                    iCol.HeaderStyle.CssClass = "tcell-center"
                    iCol.ItemStyle.CssClass = iCol.HeaderStyle.CssClass

                    grdList.Columns.Add(iCol)
                Next
                grdList.DataSource = oDs

            End If

            ' Page size comes from the dropdown and must be numeric, or Convert.ToInt32 throws
            ' into the Catch below; the download path turns AllowPaging off before calling here,
            ' so then all rows render.
            grdList.PageSize = Convert.ToInt32(drpPageSize.SelectedValue)
            grdList.DataBind()

            ' Closes the check recordset only while it is still open.
            If dbTest.State = ADODB.ObjectStateEnum.adStateOpen Then dbTest.Close() : dbTest = Nothing

            ' The download link is shown only when the bound grid has rows.
            If grdList.Rows.Count > 0 Then cmdDownload.Visible = True Else cmdDownload.Visible = False

        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Waits 1.5 seconds on the request thread, then reloads the grid with the current filters.
    ''' </summary>
    Protected Sub cmdFilters_Click(sender As Object, e As EventArgs) Handles cmdFilters.Click
        System.Threading.Thread.Sleep(1500)
        LoadGrid()
    End Sub

    ''' <summary>
    ''' The grid keeps no data across postbacks, so after moving to the new page index the data is
    ''' fetched and bound again.
    ''' </summary>
    Protected Sub grdList_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grdList.PageIndexChanging
        Try
            grdList.PageIndex = e.NewPageIndex
            LoadGrid()
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Exports the report as HTML served with a spreadsheet content type and an .xls name: the grid
    ''' is reloaded without paging, logged, styled cell by cell, rendered to a string and written to
    ''' a cleared response, which Response.End then stops. The file name embeds the as-of date,
    ''' parsed with CDate and formatted with the session "dtFormat" pattern, so the textbox has to
    ''' hold a date.
    ''' </summary>
    Protected Sub cmdDownload_Click(sender As Object, e As EventArgs) Handles cmdDownload.Click
        ' Nothing is exported unless the grid currently shows rows from an earlier load.
        If grdList.Rows.Count = 0 Then Exit Sub

        Response.Clear()
        Response.Buffer = True
        Response.AddHeader("content-disposition", "attachment;filename=Leave_Credits_AsOf_" & CDate(txtAsofDate.Text).ToString(Session("dtFormat")) & ".xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.ms-excel"
        Using sw As New StringWriter()
            Dim hw As New HtmlTextWriter(sw)

            ' With paging off, the reload binds every row rather than one page.
            grdList.AllowPaging = False

            LoadGrid()
            ' Records the download against the current user, with the as-of date as the
            ' description.
            eLeaveLogs("Download Files", Session("Biocode"), txtAsofDate.Text)

            'Change the Header Row back to white color
            grdList.HeaderRow.BackColor = System.Drawing.Color.White

            'Apply style to Individual Cells
            For Each cell As TableCell In grdList.HeaderRow.Cells
                cell.BackColor = grdList.HeaderStyle.BackColor
            Next

            Dim bFirstColi As Boolean = False

            ' Rows are striped by index: even RowIndex values get light gray (230, 230, 230) and
            ' odd ones white, so rows 0, 2 and 4 are gray. The first cell of each row is tagged
            ' tleft and the rest tcenter, matching the style block written ahead of the table.
            For Each row As GridViewRow In grdList.Rows
                row.BackColor = System.Drawing.Color.White
                bFirstColi = False
                For Each cell As TableCell In row.Cells
                    If row.RowIndex Mod 2 = 0 Then
                        cell.BackColor = System.Drawing.Color.FromArgb(230, 230, 230)
                    Else
                        cell.BackColor = System.Drawing.Color.White
                    End If
                    If bFirstColi = False Then
                        cell.CssClass = "tleft"
                        bFirstColi = True
                    Else
                        cell.CssClass = "tcenter"
                    End If
                Next
            Next


            ' Rendering the grid on its own works only because VerifyRenderingInServerForm is
            ' overridden below to do nothing.
            grdList.RenderControl(hw)

            Dim style As String = "<style> .tleft { text-align: left !important; vertical-align: middle; } .tcenter { text-align: center !important; vertical-align: middle; } </style>"

            ' The style block is written before the table HTML so the tleft and tcenter classes
            ' apply when the file is opened.
            Response.Write(style)
            Response.Output.Write(sw.ToString())
            Response.Flush()
            Response.End()
        End Using


    End Sub

    Public Sub eLeaveLogs(LogActivity As String, BioCode As String, LogDesc As String)
        Try
            Dim ErrMsg As String
            ErrMsg = ""

            'background activities, in a transaction of their own, so a failed log write is rolled back
            dbConn.BeginTrans()
            With mcommLogsInsert
                .Parameters("@pLogActivity").Value = LogActivity
                .Parameters("@pBioCode").Value = BioCode
                .Parameters("@pLogDesc").Value = LogDesc

                .Execute()
                ' Appending "" turns a null output value into an empty string so Trim can test it.
                ErrMsg = .Parameters("@pErrMsg").Value & ""
                If Trim(ErrMsg & "") <> "" Then
                    dbConn.RollbackTrans()
                Else
                    dbConn.CommitTrans()
                End If
            End With
        Catch ex As Exception
            dbConn.RollbackTrans()
        End Try
    End Sub

    ''' <summary>
    ''' Left empty so RenderControl can render grdList by itself during the download; the base
    ''' version throws when a server control is rendered outside a form tag with runat=server.
    ''' </summary>
    Public Overloads Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)

    End Sub

    ''' <summary>
    ''' When a company is picked, the employee list is reloaded for it and the as-of date and grid
    ''' are cleared, unless the selected employee belongs to that company. Index 0 is the blank item
    ''' and index 1 the first listed company; both skip the membership check and go straight to the
    ''' reload.
    ''' </summary>
    Protected Sub cmbCompanies_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            Dim qry As String

            'Employee
            Dim oRead As SqlDataReader
            If (cmbCompanies.SelectedIndex = 0 Or cmbCompanies.SelectedIndex = 1) Then GoTo skipThisCheck
            ' CheckEmpDetails returns False when the company and employee pair exists, so picking
            ' the company of the employee already chosen exits here with the list, date and grid
            ' left as they were.
            If CheckEmpDetails() = False Then Exit Sub

skipThisCheck:

            Dim oConn As New SqlClient.SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName), oCmd As New SqlClient.SqlCommand
            oConn.Open()

            ' Same employee query as LoadDropDowns, with a new command so only this call's company
            ' parameter is bound.
            qry = "EXEC sp_List_Employees '', 0, 1, @pCompCode"
            With oCmd
                .CommandText = qry
                .CommandType = CommandType.Text
                .Connection = oConn
                .Parameters.AddWithValue("@pCompCode", Trim(cmbCompanies.SelectedValue))
            End With
            oRead = oCmd.ExecuteReader

            With cmbFiledEmployees
                .DataSource = Nothing
                .Items.Clear()
                cmbFiledEmployees.Items.Clear()

                If oRead.HasRows Then
                    .DataSource = oRead
                    .DataValueField = "Biocode"
                    .DataTextField = "Employee"
                    .DataBind()
                    .Items.Insert(0, (New ListItem(" ", " ")))
                Else
                    .DataBind()
                End If

            End With
            oRead.Close()
            oConn.Close()

            'reset the Asof Date for a new company to avoid user to use previos data
            txtAsofDate.Text = ""
            ' Unbinding the grid removes balances that belonged to the previous company.
            With grdList
                .DataSource = Nothing : .DataBind()
            End With

        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Picking an employee outside the selected company resets the company filter to the blank
    ''' item; the grid is cleared in both cases. Index 0 (blank) and index 1 (first listed employee)
    ''' return at once, leaving company and grid unchanged.
    ''' </summary>
    Protected Sub cmbFiledEmployees_SelectedIndexChanged(sender As Object, e As EventArgs)
        If (cmbFiledEmployees.SelectedIndex = 0 Or cmbFiledEmployees.SelectedIndex = 1) Then Exit Sub
        If CheckEmpDetails() Then
            cmbCompanies.SelectedIndex = 0
        End If
        With grdList
            .DataSource = Nothing : .DataBind()
        End With
    End Sub

    ''' <summary>
    ''' Returns True when no row in the HR employee view matches the selected company code and
    ''' Biocode, and False when the pair exists, so True means not found. Blank selections are sent
    ''' as empty strings after Trim.
    ''' </summary>
    Protected Function CheckEmpDetails() As Boolean
        Dim recordSource As ADODB.Recordset
        Dim sql As String

        sql = "SELECT * FROM hr.dbo.v_Employees WHERE CompCode = ? AND BioCode = ?"

        recordSource = ExecuteWithParams(sql, Trim(cmbCompanies.SelectedValue), Trim(cmbFiledEmployees.SelectedValue))

        CheckEmpDetails = recordSource.EOF
    End Function

End Class
