' Renders a leave-history report page. Page_Load reads the server, database and role flags from
' the session, opens an ADODB connection with SQLServerConnect, fills the menu notification badges
' through GetNotifications, and on the first request fills the leave-type and employee lists. The
' filter button checks the date boxes and calls LoadGrid, which runs sp_RepLeaveHistory through
' ADO.NET and binds the result to grdLeave; paging rebinds the same way. grdLeave_RowDataBound
' then styles the display columns and hides the raw columns by fixed cell position. The download
' button rebinds every row with full remarks and sends the rendered grid as an Excel attachment,
' while the menu buttons set session flags and redirect to other pages.
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Security
Imports System.Data.Odbc

Partial Class RepLeaveHistory
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Opened by SQLServerConnect on every request and closed in Page_Unload; GetNotifications
    ''' reads through it, so it must be open before that call.
    ''' </summary>
    Dim dbConn As New ADODB.Connection
    Dim dbConnTK As New ADODB.Connection

    ''' <summary>
    ''' Filled by Page_Load from the ServerTK and DatabaseTK session entries.
    ''' </summary>
    Dim gServerNameTK As String
    Dim gDatabaseNameTK As String
    Dim gConnectstrTK As String


    ''' <summary>
    ''' gServer keeps only the host part of the server name, while gServerName keeps the full value
    ''' that goes into every connection string.
    ''' </summary>
    Dim gServer As String
    Dim gServerName As String
    Dim gDatabaseName As String
    Dim gEmpName As String
    Dim empCode As String
    Dim gConnectstr As String


    ''' <summary>
    ''' Cell positions 0 to 18 in each grdLeave row for the display columns that
    ''' grdLeave_RowDataBound styles; a result whose columns arrive in a different order would style
    ''' the wrong cells.
    ''' </summary>
    Dim glblCompanyName As Integer = 0
    Dim glblEmpCode As Integer = 1
    Dim glblDateFiled As Integer = 2
    Dim glblEmpFullName As Integer = 3
    Dim glblLeaveType As Integer = 4
    Dim glblFrom As Integer = 5
    Dim glblTo As Integer = 6
    Dim glblDays As Integer = 7
    Dim glblDeduction As Integer = 8
    Dim glblReason As Integer = 9
    Dim glblApprovingOfficer As Integer = 10
    Dim glblRemarks As Integer = 11
    Dim glblRemarks2 As Integer = 12
    Dim glblAuth As Integer = 13
    Dim glblDedn As Integer = 14
    Dim glblCancelled As Integer = 15
    Dim glblChargeToVL As Integer = 16
    Dim glblHRProcessedBy As Integer = 17
    Dim glblHRRemarks As Integer = 18

    ''' <summary>
    ''' Cell positions 19 to 38 for the raw columns after the display columns; RowDataBound hides
    ''' all of them, and gRemarks is the source of the shortened text in the glblRemarks2 cell, so a
    ''' row needs at least 39 cells.
    ''' </summary>
    Dim gCompanyName As Integer = 19
    Dim gEmpCode As Integer = 20
    Dim gDateFiled As Integer = 21
    Dim gEmpFullName As Integer = 22
    Dim gLeaveType As Integer = 23
    Dim gFrom As Integer = 24
    Dim gTo As Integer = 25
    Dim gDays As Integer = 26
    Dim gDeduction As Integer = 27
    Dim gReason As Integer = 28
    Dim gApprovingOfficer As Integer = 29
    Dim gRemarks As Integer = 30
    Dim gAuth As Integer = 31
    Dim gDedn As Integer = 32
    Dim gCancelled As Integer = 33
    Dim gChargeToVL As Integer = 34
    Dim gHRProcessedBy As Integer = 35
    Dim gHRRemarks As Integer = 36
    Dim gIOsRemarks As Integer = 37
    Dim gManagersRemarks As Integer = 38


    Private Sub SQLServerConnect()
        Try
            ' gDatabaseName serves as both the login name and the catalog, and the password comes
            ' from the eLeave session entry, so Page_Load must set gServerName and gDatabaseName
            ' before this runs.
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName

            dbConn.CommandTimeout = 300

            ' A client-side cursor makes ADO fetch each recordset's rows to the web server, which
            ' the EOF checks and field reads in GetNotifications work on.
            dbConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            dbConn.ConnectionString = gConnectstr

            dbConn.Open()

        Catch ex As Exception
            ' With no Logged session entry the failure is treated as an expired session and the
            ' user is sent to the login page; otherwise the full exception text is shown in the
            ' error popup. The other handlers below repeat this pattern.
            ViewState("Editing") = Nothing
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = "Error occured! " & ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the HR, first-officer and second-officer counters and their desktop and mobile badges
    ''' from the open dbConn, then sums them into the main badges; each role branch either queries a
    ''' count or zeroes and hides that role's labels.
    ''' </summary>
    Sub GetNotifications()
        Dim rs As New ADODB.Recordset
        Dim sSQL As String = ""

        'get counter for HR
        If Session("isHR") Then
            'get checking  counter
            sSQL = "EXEC sp_CounterHRChecking"

            rs = dbConn.Execute(sSQL)
            ' No row back means nothing pending: the badge is hidden and its label set to zero.
            If rs.EOF Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0

                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = rs.Fields("HRCount").Value
                ' Val turns the count into a number, so the badge shows only when the count is
                ' above zero.
                divHRNotif.Visible = Val(rs.Fields("HRCount").Value) > 0

                lblHRNotifMobi.Text = rs.Fields("HRCount").Value
                divHRNotifMobi.Visible = Val(rs.Fields("HRCount").Value) > 0
            End If
            rs.Close()

            ' The HR main badge adds the checking count to lblHRNotif_Amend, which this branch
            ' does not set, so that label keeps the value it already holds; for example 3 checks
            ' plus 0 amendments shows 3.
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
            ' Users without the HR flag get every HR counter, the amendment one included, zeroed
            ' and hidden.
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

        'get counter for Approval - 1st Approving Officer
        If Session("isOfficer") = "1" Then
            Dim cmdOfficer1 As New ADODB.Command
            ' Concatenating with "" turns a missing Biocode entry into an empty string rather than
            ' Nothing.
            Dim biocode1 As String = "" & Session("Biocode")
            cmdOfficer1.ActiveConnection = dbConn
            cmdOfficer1.CommandType = ADODB.CommandTypeEnum.adCmdText
            cmdOfficer1.CommandText = "SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval](?)" 'pending approvals
            ' The declared size is kept at least 1, so an empty biocode still gives the adVarWChar
            ' parameter a positive length.
            cmdOfficer1.Parameters.Append(cmdOfficer1.CreateParameter("Biocode", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(biocode1)), biocode1))

            rs = cmdOfficer1.Execute()
            If rs.EOF Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False
                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = rs.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = Val(rs.Fields("Officer1Count").Value) > 0
                lblOfficer1NotifMobi.Text = rs.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = Val(rs.Fields("Officer1Count").Value) > 0
            End If
            rs.Close()
        Else
            ' Users without the first-officer flag get both the approval and amendment counters
            ' zeroed, so the sum below counts nothing for that role.
            lblOfficer1Notif.Text = 0
            divOfficer1Notif.Visible = False
            lblOfficer1NotifMobi.Text = 0
            divOfficer1NotifMobi.Visible = False

            lblOfficer1Notif_Amend.Text = 0
            divOfficer1Notif_Amend.Visible = False
        End If

        'get counter for Approval - 2nd Approving Officer
        If Session("isOfficer2") = "1" Then
            Dim cmdOfficer2 As New ADODB.Command
            Dim biocode2 As String = "" & Session("Biocode")
            cmdOfficer2.ActiveConnection = dbConn
            cmdOfficer2.CommandType = ADODB.CommandTypeEnum.adCmdText
            ' Only rows still Pending and not cancelled are counted for endorsements, whereas the
            ' first-officer count takes every row its function returns.
            cmdOfficer2.CommandText = "SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements](?) WHERE Status = 'Pending' and Cancelled = 0" 'pending endorsements
            cmdOfficer2.Parameters.Append(cmdOfficer2.CreateParameter("Biocode", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(biocode2)), biocode2))

            rs = cmdOfficer2.Execute()
            If rs.EOF Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False
                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = rs.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = Val(rs.Fields("Officer2Count").Value) > 0
                lblOfficer2NotifMobi.Text = rs.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = Val(rs.Fields("Officer2Count").Value) > 0
            End If
            rs.Close()
        Else
            lblOfficer2Notif.Text = 0
            divOfficer2Notif.Visible = False
            lblOfficer2NotifMobi.Text = 0
            divOfficer2NotifMobi.Visible = False

            lblOfficer2Notif_Amend.Text = 0
            divOfficer2Notif_Amend.Visible = False
        End If

        btnForApproval.ToolTip = "Request for Leave Application"

        ' The main officer badge sums four counters; for example 2 approvals, 0 amendments, 1
        ' endorsement and 0 endorsement amendments give 3.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True

            ' The button text carries an HTML span so the summed count appears as a coloured label
            ' inside the button.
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

    Protected Sub btnLogoff_Click(sender As Object, e As EventArgs) Handles btnLogoff.Click
        ' Clearing every session entry means later pages find no Logged entry and treat the user
        ' as signed out.
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub

    Protected Sub btnamend_Click(sender As Object, e As EventArgs) Handles btnamend.Click
        Session("amend") = 1
        ' Each navigation handler stores flags in the session before redirecting; the target page
        ' reads them, and the current user's name travels in the User query value.
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnCheckamend_Click(sender As Object, e As EventArgs) Handles btnCheckamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' The four approval buttons cover every pairing of amend and endorsements on the same approval
    ''' page: leave 0/0, amendment 1/0, endorsed 0/1 and endorsed amendment 1/1.
    ''' </summary>
    Protected Sub btnApproveEndorsed_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsed.Click
        Session("amend") = 0
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Sub btnApproveEndorsedAmend_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsedAmend.Click
        Session("amend") = 1
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Sub btnApproveAmendment_Click(sender As Object, e As EventArgs) Handles btnApproveAmendment.Click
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

    Protected Sub btnEMLL_Click(sender As Object, e As EventArgs) Handles btnEMLL.Click
        Session("EMLL") = 1
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeaveSetting_Click(sender As Object, e As EventArgs) Handles btnLeaveSetting.Click
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub
    ''' <summary>
    ''' With no Handles clause this runs only when the markup wires it to a control event.
    ''' </summary>
    Protected Sub btnOpenCancellation_Click(sender As Object, e As EventArgs)
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' Fills cmbStatus with leave codes and cmbEmployees with the employees listed for the current
    ''' biocode, using one SqlCommand and one connection for both queries; the Finally closes the
    ''' connection even when a query throws.
    ''' </summary>
    Sub LoadDropDowns()
        Dim sSQL As String
        Dim rs As SqlDataReader
        Dim cmd As New SqlCommand
        Dim conn As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)

        conn.Open()
        Try
            sSQL = "sp_GetLeaveCodes ''"

            With cmd
                .CommandText = sSQL
                .CommandType = CommandType.Text
                .Connection = conn
            End With

            rs = cmd.ExecuteReader

            With cmbStatus
                ' A list is bound only when its query returns rows; "ALL" is added ahead of
                ' binding the leave codes.
                If rs.HasRows Then
                    .Items.Add("ALL")
                    .DataSource = rs
                    .DataValueField = "LeaveCode"
                    .DataTextField = "LeaveDesc"
                    .DataBind()
                End If
            End With

            ' The first reader must be closed before the same command runs again, because a
            ' SqlConnection allows one open reader at a time by default.
            rs.Close()

            sSQL = "EXEC sp_List_Employees @Biocode"

            With cmd
                .CommandText = sSQL
                .CommandType = CommandType.Text
                .Connection = conn
                ' The parameter goes onto the shared command only after the leave-code query has
                ' run, so only this second query carries it.
                .Parameters.AddWithValue("@Biocode", "" & Session("Biocode"))
            End With

            rs = cmd.ExecuteReader

            With cmbEmployees
                If rs.HasRows Then

                    .DataSource = rs
                    .DataValueField = "EmpCode"
                    .DataTextField = "Employee"
                    .DataBind()
                End If
            End With

            rs.Close()
        Finally
            conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Kept in view state so the direction survives postbacks; the first read stores and returns
    ''' Ascending.
    ''' </summary>
    Public Property GridViewSortDirection() As SortDirection
        Get
            If ViewState("sortDirection") Is Nothing Then
                ViewState("sortDirection") = SortDirection.Ascending
            End If
            Return DirectCast(ViewState("sortDirection"), SortDirection)
        End Get
        Set(value As SortDirection)
            ViewState("sortDirection") = value
        End Set
    End Property

    Protected Sub grdLeave_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdLeave.DataBound
    End Sub


    ''' <summary>
    ''' The grid's data is not kept between requests, so changing page sets the new index and
    ''' queries again with the current filters.
    ''' </summary>
    Protected Sub grdLeave_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdLeave.PageIndexChanging
        Try
            ViewState("Mode") = ""

            grdLeave.PageIndex = e.NewPageIndex
            Call LoadGrid()
        Catch ex As Exception
            ViewState("Editing") = Nothing
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = "Error occured! " & ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs sp_RepLeaveHistory for the selected employee, leave code and date range and binds the
    ''' result; passing True, as the download does, shows the full remarks column, while the default
    ''' False shows the shortened one.
    ''' </summary>
    Private Sub LoadGrid(Optional isOrigRemarks As Boolean = False)
        Try
            Dim sqlConn As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
            Dim sdscmd As New SqlCommand
            Dim sda As New SqlDataAdapter
            Dim ds As New DataSet
            Dim SortDirection As String = GridViewSortDirection.ToString
            ' Page_Load sets SortExpr to an empty string on every request, so ToString here never
            ' meets Nothing.
            Dim SortExpression As String = ViewState("SortExpr").ToString
            Dim sSQL As String

            ' CDate parses the box text under the current culture and the result is rewritten as a
            ' month/day/year string; text that is not a date throws and ends in the error handling
            ' below.
            Dim fromDate As String = CDate(txtFromDate.Text).ToString("MM/dd/yyyy")
            Dim toDate As String = CDate(txtToDate.Text).ToString("MM/dd/yyyy")

            sSQL = "EXEC sp_RepLeaveHistory @EmpCode, @Status, @FromDate, @ToDate"

            With sdscmd
                .CommandText = sSQL
                .CommandType = CommandType.Text
                .Connection = sqlConn
                .Parameters.AddWithValue("@EmpCode", cmbEmployees.SelectedValue)
                ' The status value is a leave code from sp_GetLeaveCodes, or "ALL" when that entry
                ' is selected.
                .Parameters.AddWithValue("@Status", cmbStatus.SelectedValue)
                .Parameters.AddWithValue("@FromDate", fromDate)
                .Parameters.AddWithValue("@ToDate", toDate)
            End With

            With sda
                .SelectCommand = sdscmd
                ' Fill opens the closed connection for the query and closes it again when done.
                .Fill(ds)
            End With

            grdLeave.Attributes.Add("style", "word-break:keep-all;word-wrap:normal")

            ' Stored before DataBind because grdLeave_RowDataBound reads it while each row is
            ' bound.
            ViewState("isOrigRemarks") = isOrigRemarks

            With grdLeave
                .DataSource = Nothing
                ' The page size comes from drpPageSize; a value that is not a whole number makes
                ' Convert throw into the handler below.
                .PageSize = Convert.ToInt32(drpPageSize.SelectedValue)
                .DataSource = ds
                .DataBind()

            End With

            sqlConn.Close()

        Catch ex As Exception
            ViewState("Editing") = Nothing
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = "Error occured! " & ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a WHERE fragment from the two lists: a chosen employee adds an EmpCode test, "ALL"
    ''' status adds approved-and-not-disapproved, and each listed code adds a Code test joined by
    ''' And. For example employee 1001 with status SL gives " A.EmpCode = '1001' And A.Code = 'SL'";
    ''' a status outside the cases adds nothing, and an empty result means no condition.
    ''' </summary>
    Private Function GetFilters() As String
        GetFilters = ""

        Try
            Dim strFilters As String = ""

            If cmbEmployees.SelectedValue <> "ALL" And cmbEmployees.SelectedValue <> "" Then
                strFilters = " A.EmpCode = '" & Trim(cmbEmployees.SelectedValue) & "'"
            Else
                strFilters = ""
            End If

            Select Case cmbStatus.SelectedValue
                Case "ALL"
                    If strFilters <> "" Then strFilters = strFilters & " And (A.Approved = 1 and A.Disapproved = 0)" Else strFilters = " (A.Approved = 1 and A.Disapproved = 0)"
                Case "EL"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'EL'" Else strFilters = " A.Code = 'EL'"
                Case "ML"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'ML'" Else strFilters = " A.Code = 'ML'"
                Case "NEL"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'NEL'" Else strFilters = " A.Code = 'NEL'"
                Case "PL"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'PL'" Else strFilters = " A.Code = 'PL'"
                Case "SL"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'SL'" Else strFilters = " A.Code = 'SL'"
                Case "SPL"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'SPL'" Else strFilters = " A.Code = 'SPL'"
                Case "VL"
                    If strFilters <> "" Then strFilters = strFilters & " And A.Code = 'VL'" Else strFilters = " A.Code = 'VL'"
            End Select

            GetFilters = strFilters
        Catch ex As Exception
            ' Unlike the other handlers this one shows the exception text without the "Error
            ' occured!" prefix and leaves Editing as it was.
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sets menu visibility from the role flags in the session, loads connection settings,
    ''' connects, refreshes notification counts on every request and fills the filter lists only on
    ''' the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.li_reports.Attributes.Add("class", "dropdown active")

            ' ToString throws when the IsHR entry is missing, as after a session timeout; the
            ' Catch then finds no Logged entry and sends the user to the login page.
            If Session("IsHR").ToString = "1" Then
                Me.btnReports.Visible = True
                Me.btnReportsMobi.Visible = True

                Me.li_check.Visible = True
                Me.btnForCheckingMobi.Visible = True

                Me.li_Maintenance.Visible = True
                Me.btnForMaintenance.Visible = True
            Else
                Me.btnReports.Visible = False
                Me.btnReportsMobi.Visible = False

                Me.li_check.Visible = False
                Me.btnForCheckingMobi.Visible = False

                Me.li_Maintenance.Visible = False
                Me.btnForMaintenance.Visible = False
            End If

            ' The approval menu shows for either officer role, while the blocks below show each
            ' role's own buttons.
            If Session("IsOfficer").ToString = "1" Or Session("IsOfficer2").ToString = "1" Then
                btnForApproval.Visible = True
                btnForApprovalMobi.Visible = True
            Else
                btnForApproval.Visible = False
                btnForApprovalMobi.Visible = False
            End If

            If Session("IsOfficer").ToString = "1" Then
                Me.leaveapps.Visible = True
                Me.leaveappsdivider.Visible = True
                Me.btnApproveLeave.Visible = True
                Me.btnApproveLeaveMobi.Visible = True

                Me.btnApproveAmendment.Visible = True

            Else
                Me.leaveapps.Visible = False
                Me.leaveappsdivider.Visible = False
                Me.btnApproveLeave.Visible = False
                Me.btnApproveLeaveMobi.Visible = False

                Me.btnApproveAmendment.Visible = False

            End If


            If Session("IsOfficer2").ToString = "1" Then
                Me.leaveendorse.Visible = True
                Me.leaveendorsedivider.Visible = True
                Me.btnApproveEndorsed.Visible = True
                Me.btnApproveEndorsedMobi.Visible = True

                Me.btnApproveEndorsedAmend.Visible = True
            Else
                Me.leaveendorse.Visible = False
                Me.leaveendorsedivider.Visible = False
                Me.btnApproveEndorsed.Visible = False
                Me.btnApproveEndorsedMobi.Visible = False

                Me.btnApproveEndorsedAmend.Visible = False
            End If

            ' Reset on every request so LoadGrid always reads a string from this entry.
            ViewState("SortExpr") = ""

            ' Keeps the part of the server name before the first backslash, so "HOST\INST" gives
            ' "HOST". With no backslash the whole name is the host.
            gServer = Split(Session("Server").ToString, "\")(0)
            gServerName = Session("Server").ToString()
            gDatabaseName = Session("Database").ToString

            gServerNameTK = Session("ServerTK").ToString()
            gDatabaseNameTK = Session("DatabaseTK").ToString

            lblEmpName.Text = Session("EmpName")

            ' Connecting and counting run on postbacks too, so the badges are recomputed after
            ' every click.
            Call SQLServerConnect()

            Call GetNotifications()

            ' The lists are filled only on the first request; on postbacks they keep their items
            ' and selections through view state, so the user's choices are not overwritten.
            If Not IsPostBack Then
                Session("amend") = 0
                Call LoadDropDowns()
            End If

        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = "Error occured! " & ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

    Protected Sub cmdFilters_Click(sender As Object, e As EventArgs) Handles cmdFilters.Click
        Threading.Thread.Sleep(1500)

        ' An empty or unparseable date box returns without querying, leaving the grid as it was.
        If txtFromDate.Text = "" Or txtToDate.Text = "" Then
            Exit Sub
        Else
            If Not IsDate(txtFromDate.Text) Or Not IsDate(txtToDate.Text) Then
                Exit Sub
            End If
        End If

        Call LoadGrid()
    End Sub


    Protected Sub cmdDownload_Click(sender As Object, e As EventArgs) Handles cmdDownload.Click
        Threading.Thread.Sleep(1500)

        ' Counts the rows on the grid's current page; with none, nothing is downloaded and the
        ' page renders normally.
        If grdLeave.Rows.Count = 0 Then
            Exit Sub

        End If

        Dim sTableStart As String

        ' The headers make the browser save the response as LeaveHistory.xls; the body is an HTML
        ' table, which Excel opens.
        Response.Clear()
        Response.Buffer = True
        Response.AddHeader("content-disposition", "attachment;filename=LeaveHistory.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.ms-excel"

        Using sw As New StringWriter()
            Dim hw As New HtmlTextWriter(sw)
            Dim cell As TableCell

            ' Paging is turned off before rebinding so the export holds every row, not just the
            ' current page, and LoadGrid(True) switches to the full remarks column.
            grdLeave.AllowPaging = False

            Call LoadGrid(True)

            grdLeave.HeaderRow.BackColor = System.Drawing.Color.White

            For Each cell In grdLeave.HeaderRow.Cells
                cell.BackColor = grdLeave.HeaderStyle.BackColor
            Next

            Dim i As Integer = 0

            For Each row As GridViewRow In grdLeave.Rows
                row.BackColor = System.Drawing.Color.White

                For Each cell In row.Cells
                    ' Rows with an even RowIndex get grey E6E6E6 and odd ones white, so the first,
                    ' third and fifth data rows are shaded.
                    If row.RowIndex Mod 2 = 0 Then
                        cell.BackColor = System.Drawing.Color.FromArgb(&HE6, &HE6, &HE6)
                    Else
                        cell.BackColor = System.Drawing.Color.White
                    End If

                    ' Replaces the tcell-center class set during binding with tcenter, which the
                    ' style block written below defines.
                    cell.CssClass = "tcenter"
                Next
            Next

            ' Rendering the grid outside the page's form depends on the empty
            ' VerifyRenderingInServerForm override.
            grdLeave.RenderControl(hw)

            sTableStart = "<style> .tleft { text-align: left !important; vertical-align: middle; } " & _
                          ".tcenter { text-align: center !important; vertical-align: middle; } </style>"

            Response.Write(sTableStart)

            Response.Output.Write(sw.ToString())
            Response.Flush()
            ' Ending the response stops the page so nothing else is appended after the exported
            ' table.
            Response.End()
        End Using
    End Sub

    ''' <summary>
    ''' Left empty so the page does not throw when cmdDownload renders grdLeave on its own, outside
    ''' the server form.
    ''' </summary>
    Overrides Sub VerifyRenderingInServerForm(control As Control)

    End Sub

    ''' <summary>
    ''' Runs for every row the grid creates, header included. Any exception, such as a row with
    ''' fewer than 39 cells, is caught and ignored, leaving that row styled only up to the failing
    ''' cell.
    ''' </summary>
    Private Sub grdLeave_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grdLeave.RowDataBound
        Try
            Dim row As GridViewRow = e.Row
            Dim cell As TableCell

            row.Font.Size = 9

            cell = row.Cells(glblCompanyName)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblEmpCode)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblDateFiled)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblEmpFullName)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblLeaveType)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblFrom)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblTo)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblDays)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblDeduction)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblReason)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblApprovingOfficer)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            ' Only the header row styles both remark cells here; data rows style just glblRemarks2
            ' further down.
            If row.RowType = DataControlRowType.Header Then
                cell = row.Cells(glblRemarks)
                cell.CssClass = "tcell-center"
                cell.Wrap = False

                cell = row.Cells(glblRemarks2)
                cell.CssClass = "tcell-center"
                cell.Wrap = False

            End If

            ' The full remarks cell shows only when LoadGrid was called with True, and the
            ' shortened one only otherwise, so exactly one remarks column appears.
            cell = row.Cells(glblRemarks)
            cell.Visible = ViewState("isOrigRemarks")

            cell = row.Cells(glblRemarks2)
            cell.Visible = (ViewState("isOrigRemarks") = False)


            If row.RowType = DataControlRowType.DataRow Then
                cell = row.Cells(glblRemarks2)
                cell.CssClass = "tcell-center"
                cell.Wrap = False
                ' Shortens the hidden gRemarks text: when its trimmed length is over 100, the
                ' first 100 characters, trimmed, plus "..." are shown; a 150-character note gives
                ' at most 100 characters and "...", while an 80-character note is copied
                ' unchanged.
                cell.Text = If(e.Row.Cells(gRemarks).Text.Trim.Length > 100, Trim(e.Row.Cells(gRemarks).Text.Substring(0, 100)) & "...", e.Row.Cells(gRemarks).Text)
            End If

            cell = row.Cells(glblAuth)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblDedn)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblCancelled)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblChargeToVL)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(glblHRProcessedBy)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            ' These two raw cells are styled here but hidden further down, so the Visible settings
            ' there decide what appears.
            cell = row.Cells(gIOsRemarks)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            cell = row.Cells(gManagersRemarks)
            cell.CssClass = "tcell-center"
            cell.Wrap = False

            ' Every raw cell from 19 to 38 is hidden on every row, header included; the cell text
            ' stays readable during binding, as the remarks shortening above uses.
            cell = row.Cells(gCompanyName)
            cell.Visible = False

            cell = row.Cells(gEmpCode)
            cell.Visible = False

            cell = row.Cells(gDateFiled)
            cell.Visible = False

            cell = row.Cells(gEmpFullName)
            cell.Visible = False

            cell = row.Cells(gLeaveType)
            cell.Visible = False

            cell = row.Cells(gFrom)
            cell.Visible = False

            cell = row.Cells(gTo)
            cell.Visible = False

            cell = row.Cells(gDays)
            cell.Visible = False

            cell = row.Cells(gDeduction)
            cell.Visible = False

            cell = row.Cells(gReason)
            cell.Visible = False

            cell = row.Cells(gApprovingOfficer)
            cell.Visible = False

            cell = row.Cells(gRemarks)
            cell.Visible = False

            cell = row.Cells(gAuth)
            cell.Visible = False

            cell = row.Cells(gDedn)
            cell.Visible = False

            cell = row.Cells(gCancelled)
            cell.Visible = False

            cell = row.Cells(gChargeToVL)
            cell.Visible = False

            cell = row.Cells(gHRProcessedBy)
            cell.Visible = False

            cell = row.Cells(gHRRemarks)
            cell.Visible = False

            cell = row.Cells(gIOsRemarks)
            cell.Visible = False

            cell = row.Cells(gManagersRemarks)
            cell.Visible = False
        Catch ex As Exception

        End Try
    End Sub
End Class
