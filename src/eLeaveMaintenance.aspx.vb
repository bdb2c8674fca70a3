Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Web.UI.HtmlControls

''' <summary>
''' Code-behind for the HR leave-maintenance page. Session("EMLL") selects its mode: 1 edits each
''' employee's EMLL credits and cut-off, and 0 edits the VL/SL/ML/PL/SPL/MCW settings. Both modes
''' show employees in grdLeave; clicking a row fills a modal form, and btnUpdate saves that form
''' through a stored procedure inside a transaction.
''' </summary>
Public Class eLeaveMaintenance
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page control fields. Every notification count and visibility change is applied twice, once
    ''' to the desktop control and once to its *Mobi twin, so the two menus show the same state.
    ''' </summary>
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
    ''' <summary>
    ''' Employee filter for the grid. Its values are Biocodes plus a leading "ALL" item, and
    ''' LoadGrid passes the selected value straight to sp_Maintenance_Display.
    ''' </summary>
    Protected WithEvents cmbEmployees As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Its selected value becomes grdLeave.PageSize on every LoadGrid, so each item's value must
    ''' parse as an Int32.
    ''' </summary>
    Protected WithEvents drpPageSize As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdResetSL As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The columns are created in code by LoadGrid rather than declared, so every postback that
    ''' needs the grid must call LoadGrid again.
    ''' </summary>
    Protected WithEvents grdLeave As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents panLeave As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents divbtnAdd As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panMaintenance As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblFullName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEMLL As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCutOff As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents dvEMLL As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtVL As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cbVLAllowed As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents dvVL As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtSL As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cbSLAllowed As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents dvSL As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtML As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cbMLAllowed As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents dvML As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtPL As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cbPLAllowed As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents dvPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblSPLStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cbSPLAllowed As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents dvSPLAllowed As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtSPL As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents uPanel As Global.System.Web.UI.UpdatePanel
    Protected WithEvents txtSPLValidity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents dvSPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtMCW As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cbMCWAllowed As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents dvMCW As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents dvLeaveSetting As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblErrHeader As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblErrorMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkResetSL As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' The one ADO connection used by each query, stored-procedure command and transaction in this
    ''' page. SQLServerConnect opens it on every request and Page_Unload closes it.
    ''' </summary>
    Dim dbConn As New ADODB.Connection
    Dim dbConnTK As New ADODB.Connection
    ''' <summary>
    ''' Filled from Session in Page_Load on every request.
    ''' </summary>
    Dim gServerNameTK As String
    Dim gDatabaseNameTK As String
    Dim gConnectstrTK As String

    Dim gServer As String
    Dim gServerName As String
    Dim gDatabaseName As String
    Dim gEmpName As String
    Dim empCode As String
    Dim gConnectstr As String

    ''' <summary>
    ''' Cell positions in a grid row. They depend on the field order that sp_Maintenance_Display
    ''' returns, because LoadGrid adds one BoundField per field in that order. RowID, Biocode,
    ''' EmpCode and Full Name sit at 0–3 in both modes, and EMLL mode reads EMLL at 4 and cut-off at
    ''' 5.
    ''' </summary>
    Dim gRowID As Integer = 0
    Dim gBiocode As Integer = 1
    Dim gEmpCode As Integer = 2
    Dim gFullName As Integer = 3
    Dim gEMLL As Integer = 4
    Dim gCutOff As Integer = 5

    ''' <summary>
    ''' Leave-setting mode positions. They reuse 4 and 5, which mean EMLL and cut-off in the other
    ''' mode, so Session("EMLL") decides which set of indexes grdLeave_SelectedIndexChanged reads.
    ''' </summary>
    Dim gSettingVL As Integer = 4
    Dim gSettingSL As Integer = 5
    Dim gSettingML As Integer = 6
    Dim gSettingPL As Integer = 7
    Dim gSettingSPL As Integer = 8
    Dim gSettingSPLValidity As Integer = 9
    Dim gSettingMCW As Integer = 10
    Dim gSettingEMLL As Integer = 11
    Dim gSettingCutOff As Integer = 12

    ''' <summary>
    ''' Upper-case header names whose columns stay visible. LoadGrid rebuilds the list before it
    ''' binds, and grdLeave_DataBound reads it during that same bind.
    ''' </summary>
    Dim MainDetails As New System.Collections.ArrayList

    ''' <summary>
    ''' The first three commands are rebuilt in Page_Load on every request, because each request
    ''' gets a new page instance. mcommResetSL is built only when the reset is confirmed.
    ''' </summary>
    Dim mcommMaintenanceUpdate As ADODB.Command
    Dim mcommLeaveBalInsert As ADODB.Command
    Dim mcommLogsInsert As ADODB.Command
    Dim mcommResetSL As ADODB.Command
    ''' <summary>
    ''' Queues a call to the client-side SendAlertJS function. Each argument is
    ''' JavaScript-string-encoded, so quotes in a message can't end the string literal. The key is
    ''' fixed as "alert", and ASP.NET registers only the first script per type and key, so only one
    ''' alert per request reaches the browser.
    ''' </summary>
    Protected Sub SendAlert(ByVal Title As String, ByVal Msg As String, Optional ByVal ICN As String = "warning")
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alert", "SendAlertJS('" & HttpUtility.JavaScriptStringEncode(Title) & "','" & HttpUtility.JavaScriptStringEncode(Msg) & "','" & HttpUtility.JavaScriptStringEncode(ICN) & "');", True)
    End Sub
    ''' <summary>
    ''' Makes a value fit inside a single-quoted T-SQL literal. Concatenating with "" turns Nothing
    ''' into an empty string, and each quote is doubled, so a'b becomes a''b.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return CStr(value & "").Replace("'", "''")
    End Function
    ''' <summary>
    ''' Opens dbConn with the session password and with gDatabaseName as both login and catalog. It
    ''' must run after Page_Load has set gServerName and gDatabaseName. On failure it reports
    ''' through CatchErrors and returns with the connection closed.
    ''' </summary>
    Private Sub SQLServerConnect()
        Try
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName

            ' The 300-second timeout applies to each Execute made on this connection.
            dbConn.CommandTimeout = 300
            dbConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            dbConn.ConnectionString = gConnectstr
            dbConn.Open()
        Catch ex As Exception
            ViewState("Editing") = Nothing
            CatchErrors()
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the navigation badges. It queries only the roles the session holds; for any other
    ''' role it sets the counts to 0 and hides them. The main HR and officer totals add up the
    ''' per-section labels, including the _Amend labels.
    ''' </summary>
    Public Sub GetNotifications()
        Dim rsCheck As New ADODB.Recordset
        Dim spString As String = ""

        ' CBool of an empty session value gives False, so a session without this key takes the
        ' non-HR branch.
        If CBool(Session("isHR")) = True Then
            spString = "EXEC sp_CounterHRChecking"
            rsCheck = dbConn.Execute(spString)
            ' No row back from the procedure means zero items to check, so both badges are hidden.
            If rsCheck.EOF Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0
                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = rsCheck.Fields("HRCount").Value
                ' Val reads the count leniently, and the badge shows only for a positive number.
                divHRNotif.Visible = IIf(Val(rsCheck.Fields("HRCount").Value) > 0, True, False)
                lblHRNotifMobi.Text = rsCheck.Fields("HRCount").Value
                divHRNotifMobi.Visible = IIf(Val(rsCheck.Fields("HRCount").Value) > 0, True, False)
            End If
            ' The HR total adds the checking count and whatever the amendment label holds. This
            ' branch never assigns that label, so empty text counts as 0. For example, 3 and "2"
            ' give a badge of 5.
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
        If Session("isOfficer") = "1" Then
            ' The count of rows returned by the approval function for the logged-in officer. The
            ' Biocode goes in as a quoted literal, escaped by SqlText.
            rsCheck = dbConn.Execute("SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval]('" & SqlText(Session("Biocode")) & "')")
            If rsCheck.EOF Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False
                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = rsCheck.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = IIf(Val(rsCheck.Fields("Officer1Count").Value) > 0, True, False)
                lblOfficer1NotifMobi.Text = rsCheck.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = IIf(Val(rsCheck.Fields("Officer1Count").Value) > 0, True, False)
            End If
        Else
            lblOfficer1Notif.Text = 0
            divOfficer1Notif.Visible = False
            lblOfficer1NotifMobi.Text = 0
            divOfficer1NotifMobi.Visible = False
            lblOfficer1Notif_Amend.Text = 0
            divOfficer1Notif_Amend.Visible = False
        End If
        If Session("isOfficer2") = "1" Then
            ' Only endorsements still Pending and not cancelled are counted.
            rsCheck = dbConn.Execute("SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements]('" & SqlText(Session("Biocode")) & "') WHERE Status = 'Pending' and Cancelled = 0")
            If rsCheck.EOF Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False
                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = rsCheck.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = IIf(Val(rsCheck.Fields("Officer2Count").Value) > 0, True, False)
                lblOfficer2NotifMobi.Text = rsCheck.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = IIf(Val(rsCheck.Fields("Officer2Count").Value) > 0, True, False)
            End If
        Else
            lblOfficer2Notif.Text = 0
            divOfficer2Notif.Visible = False
            lblOfficer2NotifMobi.Text = 0
            divOfficer2NotifMobi.Visible = False
            lblOfficer2Notif_Amend.Text = 0
            divOfficer2Notif_Amend.Visible = False
        End If
        btnForApproval.ToolTip = "Request for Leave Application"
        ' The officer badge is the sum of the four section labels. For example, 2 + 0 + 1 + 0
        ' gives 3, shown both in the label and as an HTML badge inside btnForApproval's text.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True
            ' The link text carries a raw span element, so the badge is drawn inside the menu
            ' entry itself.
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
    ''' Clears every session value before going to the login page, so no role flags carry over.
    ''' </summary>
    Protected Sub btnLogoff_Click(sender As Object, e As EventArgs) Handles btnLogoff.Click
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub
    ''' <summary>
    ''' Amendment filing: the amend flag is set to 1 before redirecting, and the employee name
    ''' travels in the query string.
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
    ''' The four approval handlers differ only in the amend/endorsements pair they store: leave 0/0,
    ''' amendment 1/0, endorsed 0/1 and endorsed amendment 1/1.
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
    ''' The mode switches reload this same page with a fresh GET. Page_Load then takes the
    ''' first-load branch and rebuilds the dropdown and the grid for the new Session("EMLL") value.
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
    ''' There is no Handles clause here, so this runs only if the button's click event is wired to
    ''' it by name.
    ''' </summary>
    Protected Sub btnOpenCancellation_Click(sender As Object, e As EventArgs)
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' Fills cmbEmployees over a separate SqlClient connection. It calls sp_Maintenance_Display for
    ''' 'ALL' in the current mode and binds Biocode as the value and "Full Name" as the text.
    ''' </summary>
    Public Sub LoadDropDowns()

        Dim dReader As SqlDataReader

        Dim sqlstring As String

        Dim sqlConn As SqlConnection
        Dim sqlCmd As SqlCommand

        sqlConn = New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
        sqlCmd = New SqlCommand

        sqlConn.Open()

        'ESS USERS
        sqlstring = "EXEC sp_Maintenance_Display 'ALL', " & Session("EMLL") & ""
        With sqlCmd
            .CommandText = sqlstring
            .CommandType = CommandType.Text
            .Connection = sqlConn
        End With
        ' The reader is forward-only, so DataBind reads it once, and it has to be closed before
        ' its connection.
        dReader = sqlCmd.ExecuteReader

        ' "ALL" is inserted only when rows exist. An empty result leaves the list empty, so
        ' SelectedValue is "" and LoadGrid then passes '' to the procedure.
        If dReader.HasRows Then
            With cmbEmployees
                .DataSource = dReader
                .DataValueField = "Biocode"
                .DataTextField = "Full Name"
                .DataBind()
                .Items.Insert(0, New ListItem("ALL"))
            End With
        End If
        dReader.Close()
        sqlConn.Close()
    End Sub

    ''' <summary>
    ''' The sort direction is kept in ViewState so it survives postbacks. The first read stores
    ''' Ascending as the default.
    ''' </summary>
    Public Property GridViewSortDirection() As System.Web.UI.WebControls.SortDirection

        Get
            If ViewState("sortDirection") Is Nothing Then
                ViewState("sortDirection") = SortDirection.Ascending
            End If
            Return CType(ViewState("sortDirection"), SortDirection)
        End Get
        Set(value As SortDirection)
            ViewState("sortDirection") = value
        End Set
    End Property

    ''' <summary>
    ''' Hides every column whose header is missing from MainDetails. Headers are padded with spaces
    ''' by LoadGrid, hence the Trim. For example, " Biocode " becomes BIOCODE and is hidden, while "
    ''' VL " becomes VL and stays visible in leave-setting mode.
    ''' </summary>
    Protected Sub grdLeave_DataBound(sender As Object, e As EventArgs) Handles grdLeave.DataBound
        For i As Integer = 0 To grdLeave.Columns.Count - 1 Step 1
            If MainDetails.Contains(Trim(grdLeave.Columns(i).HeaderText.ToUpper)) = False Then
                grdLeave.Columns(i).Visible = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Paging has to rebuild the whole grid, because its columns and data are created in code and
    ''' are not reloaded on a postback.
    ''' </summary>
    Protected Sub grdLeave_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grdLeave.PageIndexChanging
        Try
            ViewState("Mode") = ""

            grdLeave.PageIndex = e.NewPageIndex

            LoadGrid()
        Catch ex As Exception
            ViewState("Editing") = Nothing
            CatchErrors()
            Return
        End Try

    End Sub
    ''' <summary>
    ''' Builds grdLeave for the selected employee and the current mode. The same procedure call runs
    ''' twice: once through ADO, whose field names shape the columns, and once through a
    ''' SqlDataAdapter, whose DataSet is bound. DataBind then raises RowDataBound for each row and
    ''' DataBound at the end, and both read state set up here.
    ''' </summary>
    Private Sub LoadGrid()

        Try
            Dim sqlConn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim dataAdapter As SqlDataAdapter
            Dim dataAdapterOle As System.Data.OleDb.OleDbDataAdapter
            Dim recordSet As ADODB.Recordset
            Dim strTemp As String

            Dim dataSet As DataSet
            Dim dataTable As DataTable

            Dim sortDirect As String
            Dim strSortExpr As String

            sqlConn = New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
            sqlCmd = New SqlCommand
            dataAdapter = New SqlDataAdapter
            dataSet = New DataSet

            sortDirect = GridViewSortDirection.ToString
            ' Page_Load sets SortExpr to "" on every request, so this ToString always has a value.
            strSortExpr = ViewState("SortExpr").ToString
            dataTable = New DataTable
            dataAdapterOle = New System.Data.OleDb.OleDbDataAdapter

            ' This must be filled before DataBind, because grdLeave_DataBound reads it during the
            ' bind.
            MainDetails = New System.Collections.ArrayList

            ' Session("EMLL") is converted to Boolean: 1 keeps name, EMLL and cut-off visible, and
            ' 0 keeps name and the six leave types.
            If Session("EMLL") Then
                MainDetails.Add("FULL NAME")
                MainDetails.Add("EMLL")
                MainDetails.Add("CUT-OFF")
            Else
                MainDetails.Add("FULL NAME")
                MainDetails.Add("VL")
                MainDetails.Add("SL")
                MainDetails.Add("ML")
                MainDetails.Add("PL")
                MainDetails.Add("SPL")
                MainDetails.Add("MCW")
            End If

            ' The selected value is either "ALL" or a Biocode, and the EMLL flag is appended
            ' unquoted as the procedure's second argument.
            strTemp = "EXEC sp_Maintenance_Display '" & SqlText(Trim(cmbEmployees.SelectedValue)) & "', " & Session("EMLL") & ""
            recordSet = dbConn.Execute(strTemp)
            ' Only column names are copied into the DataTable. They are used below to choose
            ' column widths, and no rows are loaded into it.
            For i As Integer = 0 To recordSet.Fields.Count - 1 : dataTable.Columns.Add(recordSet.Fields(i).Name) : Next

            sqlCmd.CommandText = strTemp
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.Connection = sqlConn

            dataAdapter.SelectCommand = sqlCmd
            ' Fill opens sqlConn itself and closes it again afterwards, because the connection was
            ' closed when Fill was called.
            dataAdapter.Fill(dataSet)

            Dim ctr As Integer
            ' Removing index 0 once per existing column empties the list. For example, 13 columns
            ' are removed by 13 passes through a loop running 0 to 12.
            If grdLeave.Columns.Count > 0 Then
                For ctr = 0 To grdLeave.Columns.Count - 1
                    grdLeave.Columns.RemoveAt(0)
                Next
            End If

            Dim fld As System.Web.UI.WebControls.BoundField = New System.Web.UI.WebControls.BoundField
            grdLeave.Attributes.Add("style", "word-break:keep-all;word-wrap:normal")

            Dim numCtr As Integer
            For numCtr = 0 To recordSet.Fields.Count - 1 Step 1
                fld = New System.Web.UI.WebControls.BoundField
                fld.DataField = recordSet.Fields(numCtr).Name
                fld.SortExpression = recordSet.Fields(numCtr).Name
                ' The padding spaces around each header are why grdLeave_DataBound trims before
                ' its lookup.
                fld.HeaderText = " " & recordSet.Fields(numCtr).Name & " "
                fld.ItemStyle.Wrap = True
                fld.HeaderStyle.Font.Name = "Calibri"
                fld.HeaderStyle.Font.Size = 10

                ' Only the Full Name position is left-aligned; every other header is centred.
                If numCtr = gFullName Then
                    fld.HeaderStyle.CssClass = "tcell-left"
                Else
                    fld.HeaderStyle.CssClass = "tcell-center"
                End If


                ' ColumnName has no padding, so it matches directly: names, EMLL and CUT-OFF get
                ' 250 and every other column 110.
                Select Case dataTable.Columns(numCtr).ColumnName.ToUpper
                    Case "FULL NAME", "EMLL"
                        fld.ItemStyle.Width = 250
                    Case "CUT-OFF"
                        fld.ItemStyle.Width = 250
                    Case Else
                        fld.ItemStyle.Width = 110
                End Select

                fld.ItemStyle.Font.Name = "Calibri"
                fld.ItemStyle.Font.Size = 11
                ' Body cells take the header's alignment class, so each value lines up under its
                ' heading.
                fld.ItemStyle.CssClass = fld.HeaderStyle.CssClass

                grdLeave.Columns.Add(fld)
            Next

            With grdLeave
                .DataSource = Nothing
                ' PageSize is set before DataBind, so the first bind already pages by the
                ' dropdown's value. Text that is not a number throws here and is reported by the
                ' Catch.
                .PageSize = Convert.ToInt32(drpPageSize.SelectedValue)
                .DataSource = dataSet
                .DataBind()
            End With

            recordSet.Close()
            recordSet = Nothing

        Catch ex As Exception
            ViewState("Editing") = Nothing
            CatchErrors()
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Returns a filter on A.EmpCode for a specific selection, and "" for "ALL" or an empty
    ''' selection. On error it reports the problem and still returns "".
    ''' </summary>
    Private Function GetFilters() As String
        GetFilters = ""
        Try
            Dim gstrFilters As String = ""

            If cmbEmployees.SelectedValue <> "ALL" And cmbEmployees.SelectedValue <> "" Then
                gstrFilters = " A.EmpCode = '" & SqlText(Trim(cmbEmployees.SelectedValue)) & "'"
            Else
                gstrFilters = ""
            End If

            GetFilters = gstrFilters
        Catch ex As Exception
            CatchErrors()
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Runs on every request. It sets menu visibility from the role flags, reads the connection
    ''' settings from Session, opens dbConn, refreshes the badges, sets the SL-reset button and
    ''' builds the save commands. Click handlers run after Load, so they rely on everything prepared
    ''' here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            btnForApproval.ToolTip = "Request for Leave Application"
            li_Maintenance.Attributes.Add("class", "dropdown active")
            ' A missing IsHR session value makes ToString throw. CatchErrors then sees no Logged
            ' value and sends the user to the login page.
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
            ' The approval menu shows if either officer role is held. The two blocks below then
            ' choose which of its sections appear.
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
            ' Resetting on every request keeps LoadGrid's ToString call safe.
            ViewState("SortExpr") = ""

            ' gServer keeps the part before any backslash, so "A\B" gives "A".
            gServer = Split(Session("Server").ToString(), "\")(0)
            gServerName = Session("Server").ToString()
            gDatabaseName = Session("Database").ToString()

            gServerNameTK = Session("ServerTK").ToString()
            gDatabaseNameTK = Session("DatabaseTK").ToString()

            lblEmpName.Text = Session("EmpName")

            ' The connection must be open before the badge queries and before any other query on
            ' dbConn.
            SQLServerConnect()
            GetNotifications()

            Dim rsCheck As ADODB.Recordset
            Dim spString As String
            ' The procedure sets the reset button's Enabled state and tooltip. An empty result
            ' leaves the button as declared.
            spString = "EXEC sp_Enable_ResetSL"
            rsCheck = dbConn.Execute(spString)
            If rsCheck.EOF Then
            Else
                cmdResetSL.Enabled = rsCheck.Fields("Enabled").Value
                cmdResetSL.ToolTip = rsCheck.Fields("ToolTip").Value
            End If
            ' Only the first GET loads the list and the grid. On postbacks the handlers that need
            ' fresh data call LoadGrid themselves.
            If (Not IsPostBack) Then
                Session("amend") = 0
                LoadDropDowns()
                LoadGrid()
            End If
            ' Used in EMLL mode to save one row's EMLL value and cut-off. The procedure returns
            ' any error text through @pErrMsg.
            mcommMaintenanceUpdate = New ADODB.Command
            With mcommMaintenanceUpdate
                .ActiveConnection = dbConn
                .CommandText = "sp_Maintenance_Update"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .Parameters.Append(.CreateParameter("@pRowID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pEMLL", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pCutOff", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 300))
            End With
            ' ADO passes stored-procedure parameters by position unless NamedParameters is set, so
            ' the order of these Append calls must match the procedure's parameter list.
            mcommLeaveBalInsert = New ADODB.Command
            With mcommLeaveBalInsert
                .ActiveConnection = dbConn
                .CommandText = "sp_BO_Employees_Insert_LeaveBal"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .Parameters.Append(.CreateParameter("@pempcode", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 10))
                ' These doubles are later given trimmed textbox text, and ADO converts that text
                ' when the command executes.
                .Parameters.Append(.CreateParameter("@pVL", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pSL", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pML", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pPL", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pSPL", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pEMLL", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pblnVL", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pblnSL", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pblnML", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pblnPL", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pblnSPL", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@puser", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 20))
                .Parameters.Append(.CreateParameter("@pblnMCW", ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pMCW", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0))
                .Parameters.Append(.CreateParameter("@pEMLLCutOff", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pSPLValidity", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 300))
            End With
            ' The log command used by eLeaveLogs. BioCode is limited to 5 characters and the
            ' description to 100.
            mcommLogsInsert = New ADODB.Command
            With mcommLogsInsert
                .ActiveConnection = dbConn
                .CommandText = "sp_eLeave_Logs_Insert"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .Parameters.Append(.CreateParameter("@pLogActivity", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLogDesc", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 100))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 100))
            End With

        Catch ex As Exception
            CatchErrors()
            Return
        End Try
    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

    ''' <summary>
    ''' Holds the request for 1.5 seconds, then rebuilds the grid with the current filter and page
    ''' size.
    ''' </summary>
    Protected Sub cmdFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilters.Click
        System.Threading.Thread.Sleep(1500)

        LoadGrid()
    End Sub

    ''' <summary>
    ''' The empty override turns off the framework check that a control is rendered inside a
    ''' server-side form, so the grid can be rendered outside one without an exception.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)

    End Sub

    ''' <summary>
    ''' On each data row it adds the click-to-select behaviour and hides the Biocode cell. The value
    ''' stays in the row for grdLeave_SelectedIndexChanged to read.
    ''' </summary>
    Protected Sub grdLeave_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdLeave.RowDataBound

        Try
            With e.Row
                If (e.Row.RowType = DataControlRowType.DataRow) Then
                    Call grdLeave_RowDataBound_Cursor(sender, e)

                    .Cells(gBiocode).Visible = False
                End If
            End With
        Catch ex As Exception
            CatchErrors()
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Makes every cell from the Biocode position to the last column post back "Select$" plus the
    ''' row index, which the GridView turns into SelectedIndexChanged. For example, the fifth row on
    ''' a page posts Select$4. Cell 0 gets no handler, and grids with two columns or fewer get none
    ''' at all.
    ''' </summary>
    Protected Sub grdLeave_RowDataBound_Cursor(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim intctr As Integer

        With e.Row
            If e.Row.RowType = DataControlRowType.DataRow Then
                If grdLeave.Columns.Count > 2 Then

                    For intctr = gBiocode To grdLeave.Columns.Count - 1 Step 1
                        .Cells(intctr).Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(grdLeave, "Select$" & e.Row.RowIndex)
                        .Cells(intctr).Attributes("style") = "cursor:pointer"
                        .Cells(intctr).ToolTip = "Click to show other details."
                    Next
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Reports the current error. VB fills the Err object when a Catch block is entered, so this
    ''' must be called from inside one. If the session has lost Logged, it marks the session expired
    ''' and goes to the login page instead of alerting.
    ''' </summary>
    Protected Sub CatchErrors()
        Try
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                SendAlert("Error", "Error occured! " & Err.Description & " at error number : " & Err.Number, "warning")
            End If
        Catch ex As Exception

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Opens the edit modal for the clicked row. It keeps the row's keys in ViewState for
    ''' SaveRecords, fills the fields for the current mode, and shows only the leave types the
    ''' employee's leave codes include.
    ''' </summary>
    Protected Sub grdLeave_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grdLeave.SelectedIndexChanged
        Try
            Dim spString As String = ""
            Dim rsCheck As New ADODB.Recordset
            If grdLeave.SelectedRow IsNot Nothing Then

                With grdLeave.SelectedRow

                    ' RowID, Biocode and EmpCode come from cells at fixed positions, so a change
                    ' in the procedure's column order changes what is saved.
                    ViewState("pRowID") = .Cells(gRowID).Text
                    ViewState("pSelectedBiocode") = .Cells(gBiocode).Text
                    ViewState("pSelectedEmpCode") = .Cells(gEmpCode).Text
                    lblFullName.Text = .Cells(gFullName).Text
                    If Session("EMLL") = 1 Then
                        txtEMLL.Text = .Cells(gEMLL).Text
                        ' An empty cell renders as "&nbsp;". HtmlDecode turns it into a
                        ' non-breaking space, and String.Trim removes that, giving "".
                        txtCutOff.Text = Server.HtmlDecode(.Cells(gCutOff).Text).Trim()

                        dvLeaveSetting.Visible = False
                        dvEMLL.Visible = True

                    Else
                        txtVL.Text = .Cells(gSettingVL).Text
                        txtSL.Text = .Cells(gSettingSL).Text
                        txtML.Text = .Cells(gSettingML).Text
                        txtPL.Text = .Cells(gSettingPL).Text
                        txtSPL.Text = .Cells(gSettingSPL).Text
                        ' A cell that doesn't parse as a date, including an empty "&nbsp;" cell,
                        ' leaves the validity box blank. A date is shown in the session's
                        ' dtFormat2 pattern.
                        txtSPLValidity.Text = If(IsDate(.Cells(gSettingSPLValidity).Text), CDate(.Cells(gSettingSPLValidity).Text).ToString(Session("dtFormat2")), "")
                        txtMCW.Text = .Cells(gSettingMCW).Text
                        ' The EMLL values are kept in Session rather than shown, so the
                        ' leave-setting save can send them back to the procedure exactly as they
                        ' were.
                        Session("EMLLCredits") = .Cells(gSettingEMLL).Text
                        Session("EMLLCutOff") = .Cells(gSettingCutOff).Text
                        dvLeaveSetting.Visible = True
                        dvEMLL.Visible = False

                        'Check if SPL has filed is validity

                        spString = "SELECT TOP 1 * FROM fn_Check_SPL_Validity ('" & SqlText(ViewState("pSelectedBiocode")) & "') ORDER BY RowID DESC"
                        rsCheck = dbConn.Execute(spString)
                        ' Any row from the validity check ticks the SPL box; no row clears it.
                        If rsCheck.EOF Then
                            cbSPLAllowed.Checked = False
                        Else
                            cbSPLAllowed.Checked = True
                        End If
                    End If

                    spString = "EXEC sp_GetLeaveCodes '" & SqlText(ViewState("pSelectedEmpCode")) & "'"
                    rsCheck = dbConn.Execute(spString)

                    ' All sections are hidden first, so only codes returned for this employee
                    ' reappear. A code that matches no case is ignored.
                    dvVL.Visible = False
                    dvSL.Visible = False
                    dvML.Visible = False
                    dvPL.Visible = False
                    dvSPL.Visible = False
                    dvMCW.Visible = False

                    Do While Not rsCheck.EOF
                        Select Case Trim(rsCheck.Fields("LeaveCode").Value) & ""
                            Case "VL"
                                dvVL.Visible = True
                            Case "SL"
                                dvSL.Visible = True
                            Case "ML"
                                dvML.Visible = True
                            Case "PL"
                                dvPL.Visible = True
                            Case "SPL"
                                dvSPL.Visible = True
                            Case "MCW"
                                dvMCW.Visible = True
                        End Select

                        rsCheck.MoveNext()
                    Loop
                    ' Each Allowed box mirrors its section's visibility. SPL is left out here
                    ' because the validity check above has already set it.
                    cbVLAllowed.Checked = dvVL.Visible : cbSLAllowed.Checked = dvSL.Visible : cbMLAllowed.Checked = dvML.Visible : cbPLAllowed.Checked = dvPL.Visible : cbMCWAllowed.Checked = dvMCW.Visible

                    ' The modal is opened by a startup script after the postback renders.
                    ClientScript.RegisterStartupScript(Me.GetType(), "modDetailsFiledLeave", "<script> $('#modUpdateRecord').modal('show');</script>")

                End With
            End If

        Catch ex As Exception
            CatchErrors()
            Return
        End Try

    End Sub
    ''' <summary>
    ''' Saves the modal. The outcome is logged only in EMLL mode and only after SaveRecords has
    ''' committed. A failed save has already shown its own alert, so nothing more happens here.
    ''' </summary>
    Protected Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Try
            If SaveRecords() = True Then
                If CBool(Session("EMLL")) = True Then
                    ' CDbl normalises the logged number, so "5.50" is logged as 5.5. eLeaveLogs
                    ' catches its own errors, so a failed log write does not stop the grid reload.
                    eLeaveLogs("Maintenance", Session("Biocode"), "EMLL : " & CStr(CDbl(txtEMLL.Text)) & " , Cut-Off: " & Trim(txtCutOff.Text) & "" & " , LeaveBal rowID : " & ViewState("pRowID"))
                End If
                LoadGrid()
                SendAlert("Success", "Record saved!", "success")
            End If
        Catch ex As Exception
            CatchErrors()
            Return
        End Try
    End Sub

    Private Function SaveRecords() As Boolean
        Try
            dbConn.BeginTrans()

            Dim pErrMsg As String
            pErrMsg = ""
            If CBool(Session("EMLL")) = True Then
                With mcommMaintenanceUpdate
                    ' The row ID comes from ViewState, saved when the row was clicked, so it
                    ' survives the postback from the modal.
                    .Parameters("@pRowID").Value = ViewState("pRowID")
                    .Parameters("@pEMLL").Value = txtEMLL.Text
                    .Parameters("@pCutOff").Value = txtCutOff.Text
                    .Execute()
                    pErrMsg = .Parameters("@pErrMsg").Value & ""
                End With
            Else
                With mcommLeaveBalInsert
                    .Parameters("@pempcode").Value = ViewState("pSelectedEmpCode")
                    .Parameters("@pVL").Value = Trim(txtVL.Text) & ""
                    .Parameters("@pSL").Value = Trim(txtSL.Text) & ""
                    .Parameters("@pML").Value = Trim(txtML.Text) & ""
                    .Parameters("@pPL").Value = Trim(txtPL.Text) & ""
                    .Parameters("@pSPL").Value = Trim(txtSPL.Text) & ""
                    .Parameters("@pEMLL").Value = Trim(Session("EMLLCredits")) & ""
                    .Parameters("@pblnVL").Value = cbVLAllowed.Checked
                    .Parameters("@pblnSL").Value = cbSLAllowed.Checked
                    .Parameters("@pblnML").Value = cbMLAllowed.Checked
                    .Parameters("@pblnPL").Value = cbPLAllowed.Checked
                    .Parameters("@pblnSPL").Value = cbSPLAllowed.Checked
                    ' The logged-in HR user is recorded as the user making the change.
                    .Parameters("@puser").Value = Session("Biocode")
                    .Parameters("@pblnMCW").Value = cbMCWAllowed.Checked
                    .Parameters("@pMCW").Value = Trim(txtMCW.Text) & ""
                    .Parameters("@pEMLLCutOff").Value = Trim(Session("EMLLCutOff")) & ""
                    .Parameters("@pSPLValidity").Value = Trim(txtSPLValidity.Text) & ""
                    .Execute()
                    pErrMsg = .Parameters("@pErrMsg").Value & ""
                End With
            End If

            ' Any non-blank error text from the procedure counts as a failure, even though the
            ' procedure itself raised no exception.
            If Trim(pErrMsg & "") <> "" Then
                dbConn.RollbackTrans()

                SendAlert("Error", pErrMsg)
                SaveRecords = False
                Exit Function
            End If

            dbConn.CommitTrans()
            SaveRecords = True
        Catch ex As Exception
            dbConn.RollbackTrans()
            CatchErrors()
            Exit Function
        End Try
    End Function
    Public Sub eLeaveLogs(ByVal LogActivity As String, ByVal BioCode As String, ByVal LogDesc As String)
        Dim pErrMsg As String
        pErrMsg = ""
        Try
            ' The log row is written in a transaction of its own, so a failed write is rolled back.
            dbConn.BeginTrans()
            With mcommLogsInsert
                .Parameters("@pLogActivity").Value = LogActivity
                .Parameters("@pBioCode").Value = BioCode
                .Parameters("@pLogDesc").Value = LogDesc
                .Execute()
                pErrMsg = .Parameters("@pErrMsg").Value & ""
            End With
            ' A non-blank message from the log procedure rolls back silently: no alert is shown
            ' and nothing is returned to the caller.
            If Trim(pErrMsg & "") <> "" Then
                dbConn.RollbackTrans()
            Else
                dbConn.CommitTrans()
            End If
        Catch ex As Exception
            ' Exceptions end here without an alert, so logging never interrupts the save that came
            ' before it.
            dbConn.RollbackTrans()
        End Try
    End Sub

    ''' <summary>
    ''' Only opens the confirmation modal. The reset itself runs in lnkResetSL_Click.
    ''' </summary>
    Private Sub cmdResetSL_Click(sender As Object, e As EventArgs) Handles cmdResetSL.Click
        ClientScript.RegisterStartupScript(Me.GetType(), "ShowErrMsg", "<script> $('#modConfirmation').modal('show');</script>")
    End Sub
    Private Sub lnkResetSL_Click(sender As Object, e As EventArgs) Handles lnkResetSL.Click
        Try
            dbConn.BeginTrans()

            ' Built here rather than in Page_Load, so it exists only for requests that confirm the
            ' reset.
            mcommResetSL = New ADODB.Command
            With mcommResetSL
                .ActiveConnection = dbConn
                .CommandText = "sp_ResetSL_Credits"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .Parameters.Append(.CreateParameter("@pHRDBiocode", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pBiocode", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 300))
            End With

            Dim pErrMsg As String
            pErrMsg = ""

            With mcommResetSL
                .Parameters("@pHRDBiocode").Value = Session("Biocode")
                .Execute()
                pErrMsg = .Parameters("@pErrMsg").Value & ""
            End With

            If Trim(pErrMsg & "") <> "" Then
                dbConn.RollbackTrans()

                SendAlert("Error", pErrMsg)
                Exit Sub
            End If

            dbConn.CommitTrans()

            SendAlert("Success", "All SL credit of employees has been reset.", "success")

            LoadGrid()

        Catch ex As Exception
            dbConn.RollbackTrans()
            CatchErrors()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Sets the SPL days to 7 whichever state the box is in. The change arrives as a postback, so
    ''' the modal is opened again with the same script key used when a row is selected.
    ''' </summary>
    Private Sub cbSPLAllowed_CheckedChanged(sender As Object, e As EventArgs) Handles cbSPLAllowed.CheckedChanged
        txtSPL.Text = IIf(cbSPLAllowed.Checked, 7, 7)
        ClientScript.RegisterStartupScript(Me.GetType(), "modDetailsFiledLeave", "<script> $('#modUpdateRecord').modal('show');</script>")
    End Sub

End Class
