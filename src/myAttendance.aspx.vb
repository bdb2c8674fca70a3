Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Code-behind for the attendance inquiry page. It connects with credentials held in session, sets
''' menu visibility and notification badges from the session role flags, and shows the attendance
''' rows for a date range in a grid whose columns are built from the result set. It can also send
''' that grid to the browser as an .xls download.
''' </summary>
Public Class myAttendance
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Controls declared in the page markup. Each desktop menu item or badge has a "Mobi"
    ''' counterpart, and Page_Load and GetNotifications set both in step so the two menus agree.
    ''' </summary>
    Protected WithEvents lblEmpName As Label
    Protected WithEvents btnChangePass As LinkButton
    Protected WithEvents WelcomeNote As HtmlGenericControl
    Protected WithEvents a_Home As HtmlAnchor
    Protected WithEvents li_home As HtmlGenericControl
    Protected WithEvents a_Profile As HtmlAnchor
    Protected WithEvents btnLeave As LinkButton
    Protected WithEvents btnamend As LinkButton
    Protected WithEvents li_myprofile As HtmlGenericControl
    Protected WithEvents lblOfficerMainNotif As Label
    Protected WithEvents btnForApproval As LinkButton
    Protected WithEvents leaveapps As HtmlGenericControl
    Protected WithEvents glpOfficer1Notif As HtmlGenericControl
    Protected WithEvents lblOfficer1Notif As Label
    Protected WithEvents divOfficer1Notif As HtmlGenericControl
    Protected WithEvents btnApproveLeave As LinkButton
    Protected WithEvents glpOfficer1Notif_Amend As HtmlGenericControl
    Protected WithEvents lblOfficer1Notif_Amend As Label
    Protected WithEvents divOfficer1Notif_Amend As HtmlGenericControl
    Protected WithEvents btnApproveAmendment As LinkButton
    Protected WithEvents leaveappsdivider As HtmlGenericControl
    Protected WithEvents leaveendorse As HtmlGenericControl
    Protected WithEvents glpOfficer2Notif As HtmlGenericControl
    Protected WithEvents lblOfficer2Notif As Label
    Protected WithEvents divOfficer2Notif As HtmlGenericControl
    Protected WithEvents btnApproveEndorsed As LinkButton
    Protected WithEvents glpOfficer2Notif_Amend As HtmlGenericControl
    Protected WithEvents lblOfficer2Notif_Amend As Label
    Protected WithEvents divOfficer2Notif_Amend As HtmlGenericControl
    Protected WithEvents btnApproveEndorsedAmend As LinkButton
    Protected WithEvents leaveendorsedivider As HtmlGenericControl
    Protected WithEvents li_approve As HtmlGenericControl
    Protected WithEvents lblHRMainNotif As Label
    Protected WithEvents btnForChecking As LinkButton
    Protected WithEvents glpHRNotif As HtmlGenericControl
    Protected WithEvents lblHRNotif As Label
    Protected WithEvents divHRNotif As HtmlGenericControl
    Protected WithEvents btnChecking As LinkButton
    Protected WithEvents glpHRNotif_Amend As HtmlGenericControl
    Protected WithEvents lblHRNotif_Amend As Label
    Protected WithEvents divHRNotif_Amend As HtmlGenericControl
    Protected WithEvents btnCheckamend As LinkButton
    Protected WithEvents li_check As HtmlGenericControl
    Protected WithEvents btnReports As LinkButton
    Protected WithEvents li_reports As HtmlGenericControl
    Protected WithEvents btnMaintenance As LinkButton
    Protected WithEvents btnEMLL As LinkButton
    Protected WithEvents btnLeaveSetting As LinkButton
    Protected WithEvents btnOpenCancellation As LinkButton
    Protected WithEvents li_Maintenance As HtmlGenericControl
    Protected WithEvents btnLogoff As LinkButton
    Protected WithEvents li_homeMobi As HtmlAnchor
    Protected WithEvents li_myprofileMobi As HtmlGenericControl
    Protected WithEvents lblOfficerMainNotifMobi As Label
    Protected WithEvents btnForApprovalMobi As HtmlGenericControl
    Protected WithEvents lblOfficer1NotifMobi As Label
    Protected WithEvents divOfficer1NotifMobi As HtmlGenericControl
    Protected WithEvents btnApproveLeaveMobi As LinkButton
    Protected WithEvents lblOfficer2NotifMobi As Label
    Protected WithEvents divOfficer2NotifMobi As HtmlGenericControl
    Protected WithEvents btnApproveEndorsedMobi As LinkButton
    Protected WithEvents lblHRMainNotifMobi As Label
    Protected WithEvents btnForCheckingMobi As HtmlGenericControl
    Protected WithEvents glpHRNotifMobi As HtmlGenericControl
    Protected WithEvents lblHRNotifMobi As Label
    Protected WithEvents divHRNotifMobi As HtmlGenericControl
    Protected WithEvents btnCheckingMobi As LinkButton
    Protected WithEvents btnReportsMobi As HtmlGenericControl
    Protected WithEvents btnForMaintenance As HtmlGenericControl
    Protected WithEvents btnMobiEMLL As LinkButton
    Protected WithEvents btnMobiLeaveSetting As LinkButton
    Protected WithEvents btnMobiOpenCancellation As LinkButton
    Protected WithEvents btnLogoffMobi As LinkButton
    Protected WithEvents txtFrom As TextBox
    Protected WithEvents txtTo As TextBox
    Protected WithEvents drpPageSize As DropDownList
    Protected WithEvents Div1 As HtmlGenericControl
    Protected WithEvents cmbEmployees As DropDownList
    Protected WithEvents dvEmployees As HtmlGenericControl
    Protected WithEvents btnGo As LinkButton
    Protected WithEvents btnDownload As LinkButton
    Protected WithEvents grdArchive As GridView
    Protected WithEvents Panel3 As Panel
    Protected WithEvents ToolkitScriptManager1 As AjaxControlToolkit.ToolkitScriptManager
    Protected WithEvents btnErrMsg As Button
    Protected WithEvents lblErrorMsg As Label
    Protected WithEvents btnErrMsgClose As Button
    Protected WithEvents panError As Panel
    Protected WithEvents ErrMsgPopup As AjaxControlToolkit.ModalPopupExtender
    Protected WithEvents panBulletin As Panel
    Protected WithEvents form1 As HtmlForm

    ''' <summary>
    ''' The one ADODB connection for the request. SQLServerConnect opens it in Page_Load, every
    ''' ADODB query and the log command use it, and Page_Unload closes it. Any method that runs
    ''' before Page_Load connects would find it closed.
    ''' </summary>
    Private dbConn As ADODB.Connection = New ADODB.Connection
    ''' <summary>
    ''' Taken from the part of the session "Server" value before the first backslash.
    ''' </summary>
    Dim gServer As String
    Dim gServerName As String
    ''' <summary>
    ''' Used as both the login name and the catalog in the two connection strings.
    ''' </summary>
    Dim gDatabaseName As String
    Dim gConnectstr As String
    ''' <summary>
    ''' Built near the end of each Page_Load and reused by eLeaveLogs, which only sets its parameter
    ''' values.
    ''' </summary>
    Dim mcommLogsInsert As ADODB.Command
    ''' <summary>
    ''' Holiday dates as MM/dd/yyyy strings, filled by LoadGrid and read by grdArchive_RowDataBound.
    ''' It lives for one request only. Calling LoadGrid twice in a request adds duplicate entries,
    ''' which does not change the result of Contains.
    ''' </summary>
    Dim Holidays As ArrayList = New ArrayList

    ''' <summary>
    ''' Builds an OLE DB connection string from the session server, database and password values,
    ''' then opens dbConn. On failure, a session without "Logged" counts as expired and goes to the
    ''' login page. Otherwise the error text appears in the modal popup and dbConn stays closed.
    ''' </summary>
    Private Sub SQLServerConnect()
        Try
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session.Item("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName

            ' Commands may run for up to 300 seconds. A client-side cursor fetches recordsets to
            ' the web server, which GetRows and the EOF checks below rely on.
            dbConn.CommandTimeout = 60 * 5
            dbConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            dbConn.ConnectionString = gConnectstr
            dbConn.Open()
        Catch ex As Exception
            ' The same expiry test appears in every catch block in this page that redirects to
            ' login.
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")

            Else
                lblErrorMsg.Text = "Error occured! " & Err.Description
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the badge counts for three queues: HR checking, first-level officer approval and
    ''' second-level endorsement. It writes each count to the desktop and mobile labels, then sums
    ''' them into the main badges. It must run after SQLServerConnect, because every query uses
    ''' dbConn.
    ''' </summary>
    Public Sub GetNotifications()
        Dim rsHRCount As New ADODB.Recordset
        Dim sSQL As String = ""

        ' CBool turns a missing session value into False and the text "1" into True, so only HR
        ' users run the checking counter.
        If CBool(Session.Item("isHR")) = True Then
            sSQL = "EXEC sp_CounterHRChecking"
            rsHRCount = dbConn.Execute(sSQL)

            ' An empty result counts as zero and hides the badge instead of failing on a missing
            ' field.
            If rsHRCount.EOF Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0
                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = rsHRCount.Fields("HRCount").Value
                ' The count text is shown as returned. The badge container is visible only when
                ' Val of that text is above zero.
                divHRNotif.Visible = Val(rsHRCount.Fields("HRCount").Value) > 0
                lblHRNotifMobi.Text = rsHRCount.Fields("HRCount").Value
                divHRNotifMobi.Visible = Val(rsHRCount.Fields("HRCount").Value) > 0
            End If
            rsHRCount.Close()

            ' The amendment label is assigned only in the non-HR branch below, so here it adds
            ' whatever value the label already holds. For example, 3 items to check plus an
            ' amendment label of 0 shows 3 on the main badge.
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

        ' The role flag is compared with the string "1". Any other value, including a missing one,
        ' takes the branch that zeroes and hides the officer-1 badges.
        If Session.Item("isOfficer") = "1" Then
            Dim cmdOfficer1 As New ADODB.Command
            With cmdOfficer1
                .ActiveConnection = dbConn
                .CommandText = "SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval](?)"
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                ' The ? placeholder is filled by this parameter. Appending "" turns a missing
                ' Biocode into an empty string instead of Nothing.
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, Session.Item("Biocode") & ""))
            End With

            ' The recordset variable from the HR query is reused here. It was closed above, so
            ' only one result is open at a time.
            rsHRCount = cmdOfficer1.Execute()

            If rsHRCount.EOF = True Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False
                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = rsHRCount.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = Val(rsHRCount.Fields("Officer1Count").Value) > 0

                lblOfficer1NotifMobi.Text = rsHRCount.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = Val(rsHRCount.Fields("Officer1Count").Value) > 0
            End If
            rsHRCount.Close()
        Else
            lblOfficer1Notif.Text = 0
            divOfficer1Notif.Visible = False
            lblOfficer1NotifMobi.Text = 0
            divOfficer1NotifMobi.Visible = False

            lblOfficer1Notif_Amend.Text = 0
            divOfficer1Notif_Amend.Visible = False
        End If


        If Session.Item("isOfficer2") = "1" Then
            Dim cmdOfficer2 As New ADODB.Command
            With cmdOfficer2
                .ActiveConnection = dbConn
                ' Only endorsements still Pending and not cancelled are counted.
                .CommandText = "SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements](?) WHERE Status = 'Pending' and Cancelled = 0"
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, Session.Item("Biocode") & ""))
            End With

            rsHRCount = cmdOfficer2.Execute()

            If rsHRCount.EOF = True Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False
                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = rsHRCount.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = Val(rsHRCount.Fields("Officer2Count").Value) > 0
                lblOfficer2NotifMobi.Text = rsHRCount.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = Val(rsHRCount.Fields("Officer2Count").Value) > 0
            End If
            rsHRCount.Close()
        Else
            lblOfficer2Notif.Text = 0
            divOfficer2Notif.Visible = False
            lblOfficer2NotifMobi.Text = 0
            divOfficer2NotifMobi.Visible = False
            lblOfficer2Notif_Amend.Text = 0
            divOfficer2Notif_Amend.Visible = False
        End If

        btnForApproval.ToolTip = "Request for Leave Application"
        ' The main officer badge sums four labels. The two amendment labels are only written in
        ' the else branches above, so for an officer they keep their prior value. For example, 2
        ' approvals, 0 amendments and 1 endorsement give 3.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True
            ' The count is placed inside raw HTML in the button text, so the LinkButton draws it
            ' as a styled badge next to the caption.
            btnForApproval.Text = "RFL Application " & "<span class='label label-default' style='border-radius: 3px; background: #26B9B9;'> " & lblOfficerMainNotif.Text & "</span>"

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
    ''' Loads the attendance grid for the employee and the From/To range. It first reads the
    ''' holidays in that range for row colouring. It then runs the inquiry procedure twice: once
    ''' through ADODB, to decide download visibility and to read the column names, and once through
    ''' SqlClient, to fill the DataSet the grid binds to. Columns are rebuilt on every call, so a
    ''' new result layout is picked up.
    ''' </summary>
    Private Sub LoadGrid()
        Try
            Dim rsHolidays As ADODB.Recordset

            ' CDate parses the "MMMM dd, yyyy" text that Page_Load writes. Text that is not a date
            ' throws, and the catch block handles it. The dates go into the query as MM/dd/yyyy.
            Dim sSQLHoliday As String = "SELECT HolidayDate FROM [dbo].[fn_Holidays]() WHERE HolidayDate BETWEEN '" & CDate(txtFrom.Text).ToString("MM/dd/yyyy") & "' AND '" & CDate(txtTo.Text).ToString("MM/dd/yyyy") & "'"
            rsHolidays = dbConn.Execute(sSQLHoliday)
            If Not rsHolidays.EOF Then
                ' GetRows returns a two-dimensional array and For Each walks every element.
                ' Because only HolidayDate is selected, each element is one date, which is
                ' normalised to MM/dd/yyyy for the comparison with the first grid cell.
                For Each value As String In rsHolidays.GetRows
                    Holidays.Add(CDate(Trim(value) & "").ToString("MM/dd/yyyy"))
                Next
            End If
            rsHolidays.Close()

            Dim adapter As New SqlClient.SqlDataAdapter
            Dim cmd As New SqlClient.SqlCommand
            Dim ds As New DataSet
            ' A second connection with the same server, login and database, used only by the
            ' SqlDataAdapter below.
            Dim conn As New SqlClient.SqlConnection("Data Source=" & gServerName & ";Integrated Security=" & _
            "False" & ";User ID=" & gDatabaseName & ";pwd=" & Session.Item("eLeave") & ";database=" & gDatabaseName)

            Dim sSQL As String
            Dim sEmpCode As String
            Dim cmdArchive As New ADODB.Command
            Dim rsArchive As ADODB.Recordset
            Dim i As Integer
            Dim j As Integer

            ' The employee picked in the dropdown wins; otherwise the session's own BioCode is
            ' used. On the first request LoadGrid runs before LoadDropDowns fills the list, so the
            ' session BioCode is always used then.
            sEmpCode = IIf(Trim(cmbEmployees.SelectedValue) & "" <> "", Trim(cmbEmployees.SelectedValue) & "", Session.Item("BioCode").ToString)
            sSQL = "EXEC sp_TK_Attendance_Inquiry ?, ?, ?"

            With cmdArchive
                .ActiveConnection = dbConn
                .CommandText = sSQL
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .Parameters.Append(.CreateParameter("@pEmpCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, sEmpCode))
                .Parameters.Append(.CreateParameter("@pDateFrom", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, CDate(txtFrom.Text).ToString("MM/dd/yyyy")))
                .Parameters.Append(.CreateParameter("@pDateTo", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, CDate(txtTo.Text).ToString("MM/dd/yyyy")))
            End With

            ' This ADODB result is not bound. It is used only for its EOF state and its field
            ' names and count.
            rsArchive = cmdArchive.Execute()

            If Not rsArchive.EOF Then
                btnDownload.Visible = True
            Else
                btnDownload.Visible = False
            End If

            With cmd
                .CommandText = "EXEC sp_TK_Attendance_Inquiry @EmpCode, @DateFrom, @DateTo"
                .CommandType = CommandType.Text
                .Connection = conn
                .Parameters.AddWithValue("@EmpCode", sEmpCode)
                .Parameters.AddWithValue("@DateFrom", CDate(txtFrom.Text).ToString("MM/dd/yyyy"))
                .Parameters.AddWithValue("@DateTo", CDate(txtTo.Text).ToString("MM/dd/yyyy"))
            End With

            With adapter
                .SelectCommand = cmd
                ' Fill opens the closed SqlConnection itself and closes it again when done.
                .Fill(ds)
            End With

            ' The loop bound is fixed at the starting count and index 0 is removed each time, so
            ' every column goes. For example, 5 columns give 5 removals of the current first
            ' column.
            If grdArchive.Columns.Count > 0 Then
                For i = 0 To grdArchive.Columns.Count - 1
                    grdArchive.Columns.RemoveAt(0)
                Next
            End If

            Dim dControl As BoundField = New BoundField

            ' One BoundField per returned field. The header is the upper-cased field name padded
            ' with a space each side, except names containing IN- or OUT-, which get no padding.
            For j = 0 To rsArchive.Fields.Count - 1
                dControl = New BoundField
                dControl.DataField = rsArchive.Fields(j).Name
                dControl.SortExpression = rsArchive.Fields(j).Name
                dControl.HeaderText = " " & rsArchive.Fields(j).Name.ToUpper() & " "
                If rsArchive.Fields(j).Name.ToUpper().Contains("IN-") Or rsArchive.Fields(j).Name.ToUpper().Contains("OUT-") Then
                    dControl.HeaderText = rsArchive.Fields(j).Name.ToUpper()
                End If
                dControl.HeaderStyle.Font.Name = "Calibri"
                dControl.HeaderStyle.Font.Size = 8
                dControl.ItemStyle.Wrap = False
                dControl.ItemStyle.HorizontalAlign = HorizontalAlign.Left
                dControl.ItemStyle.Font.Name = "Calibri"
                dControl.ItemStyle.Font.Size = 8
                ' Widths and alignment depend on position, not name. With 20 fields, columns 2 to
                ' 13 are 50 wide, columns 18 and 19 are 180 wide, and columns 0, 16 and 17 are
                ' centred.
                If j > 1 And j <= 13 Then
                    dControl.ItemStyle.Width = 50
                End If
                If j >= rsArchive.Fields.Count - 2 Then
                    dControl.ItemStyle.Width = 180
                End If
                If j = 0 Or j = rsArchive.Fields.Count - 3 Or j = rsArchive.Fields.Count - 4 Then
                    dControl.ItemStyle.HorizontalAlign = HorizontalAlign.Center
                End If
                grdArchive.Columns.Add(dControl)
            Next
            rsArchive.Close()

            With grdArchive
                .DataSource = Nothing
                ' The page size comes from the dropdown value. A non-numeric value throws and
                ' reaches the catch block.
                .PageSize = Convert.ToInt32(drpPageSize.SelectedValue)
                .DataSource = ds
                .DataBind()

                ' This re-enables the download link that Page_Load disables on each request, but
                ' only when the bound page has rows.
                If .Rows.Count > 0 Then
                    btnDownload.Enabled = True
                Else
                    btnDownload.Enabled = False
                End If

            End With

        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")

            Else
                lblErrorMsg.Text = "Error occured! " & Err.Description
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Runs on every request. It shows or hides the menu items for the HR, officer and officer-2
    ''' roles, reads the connection settings from session, opens the connection and fills the
    ''' badges. On the first request only, it sets the current month as the range and loads the grid
    ''' and the employee list. It then builds the log command for eLeaveLogs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            li_myprofile.Attributes.Add("class", "dropdown active")

            ' Calling ToString on a missing session value throws. The catch block then sends a
            ' session without "Logged" back to the login page.
            If Session.Item("IsHR").ToString = "1" Then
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

            ' The approval menu appears for either officer level. The two blocks below then show
            ' only the entries for the levels the user holds.
            If Session.Item("IsOfficer").ToString = "1" Or Session.Item("IsOfficer2").ToString = "1" Then
                btnForApproval.Visible = True
                btnForApprovalMobi.Visible = True
            Else
                btnForApproval.Visible = False
                btnForApprovalMobi.Visible = False
            End If

            If Session.Item("IsOfficer").ToString = "1" Then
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

            If Session.Item("IsOfficer2").ToString = "1" Then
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


            gServer = Split(Session.Item("Server").ToString, "\")(0)
            gServerName = Session.Item("Server").ToString
            gDatabaseName = Session.Item("Database").ToString

            lblEmpName.Text = Session.Item("EmpName")

            ' The order matters: GetNotifications queries through dbConn, so the connection must
            ' be open first.
            SQLServerConnect()
            GetNotifications()

            ' LoadGrid turns this back on when it binds rows. A postback whose handler does not
            ' call LoadGrid leaves the link disabled.
            btnDownload.Enabled = False

            If Not IsPostBack Then
                ' The range runs from the first of the current month to that date plus one month
                ' minus one day, which gives the month's last day whether it has 28 or 31 days.
                Dim dtCurrentDate As Date = New Date(Now.Year, Now.Month, 1)

                txtFrom.Text = Format(dtCurrentDate, "MMMM dd, yyyy")
                txtTo.Text = Format(dtCurrentDate.AddMonths(1).AddDays(-1), "MMMM dd, yyyy")

                ' LoadGrid runs before LoadDropDowns, so the first grid is always the logged-in
                ' user's own attendance.
                LoadGrid()
                LoadDropDowns()
            End If

            mcommLogsInsert = New ADODB.Command
            With mcommLogsInsert
                .ActiveConnection = dbConn
                .CommandText = "sp_eLeave_Logs_Insert"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .Parameters.Append(.CreateParameter("@pLogActivity", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                ' The BioCode parameter holds at most 5 characters, unlike the 50 used in the
                ' queries above.
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLogDesc", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 100))
                ' The procedure reports problems through this output value. eLeaveLogs commits
                ' only when it comes back empty.
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 100))
            End With

        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")

            Else
                lblErrorMsg.Text = "Error occured! " & Err.Description
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' The state check lets Unload finish when SQLServerConnect failed and the connection never
        ' opened.
        If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

    ''' <summary>
    ''' Fills the employee dropdown from sp_List_Employees for the session BioCode, with 1 as the
    ''' second argument. Rows are inserted at increasing indexes, so the list keeps the result
    ''' order.
    ''' </summary>
    Private Sub LoadDropDowns()
        Try
            Dim sSQL As String
            sSQL = "EXEC sp_List_Employees ?, 1"

            Dim sel As Integer = 0
            Dim iCtr As Integer = 0
            Dim rsList As New ADODB.Recordset
            Dim cmdList As New ADODB.Command
            With cmdList
                .ActiveConnection = dbConn
                .CommandText = sSQL
                .CommandType = ADODB.CommandTypeEnum.adCmdText
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, Session.Item("Biocode").ToString))
            End With
            rsList = cmdList.Execute()

            With cmbEmployees
                While Not rsList.EOF
                    .Items.Insert(iCtr, New ListItem(rsList.Fields("Employee").Value, rsList.Fields("Empcode").Value))
                    ' The entry matching the user's own code becomes the selection. With no match,
                    ' sel stays 0 and the first employee is selected.
                    If Trim(CStr(rsList.Fields("Empcode").Value)) & "" = Trim(Session.Item("Biocode").ToString) & "" Then sel = iCtr
                    rsList.MoveNext()
                    iCtr = iCtr + 1
                End While
                .SelectedIndex = sel

                ' The picker appears only when the list offers a choice beyond one entry.
                If .Items.Count > 1 Then
                    dvEmployees.Visible = True
                Else
                    dvEmployees.Visible = False
                End If
            End With

        Catch ex As Exception
            ' Unlike the other handlers, this only shows the error and does not check for an
            ' expired session.
            lblErrorMsg.Text = "Error occured! " & Err.Description
            ErrMsgPopup.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Waits 1.5 seconds, then reloads the grid only when both boxes parse as dates. With an
    ''' invalid date nothing is reloaded and no message is shown.
    ''' </summary>
    Protected Sub btnGo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGo.Click
        Try
            System.Threading.Thread.Sleep(1500)

            If IsDate(txtFrom.Text) = True And IsDate(txtTo.Text) = True Then
                LoadGrid()
            End If

        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")

            Else
                lblErrorMsg.Text = "Error occured! " & Err.Description
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the grid as an Excel download. The response is cleared, marked as an attachment named
    ''' myAttendance.xls, and filled with the grid's rendered HTML table.
    ''' </summary>
    Protected Sub btnDownload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDownload.Click
        Response.Clear()
        Response.AddHeader("content-disposition", "attachment;filename=myAttendance.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.xls"
        Dim stringWrite As New StringWriter()
        Dim htmlWrite As New HtmlTextWriter(stringWrite)
        ' Every record goes into the file, not only the page on screen.
        grdArchive.AllowPaging = False
        ' The grid must be bound again here because turning paging off has no effect on rows that
        ' were already bound.
        LoadGrid()
        grdArchive.RenderControl(htmlWrite)
        Response.Write(stringWrite.ToString())
        ' Response.End stops the page, so the normal page markup is not appended to the file.
        Response.End()
    End Sub

    ''' <summary>
    ''' The empty override skips the base check that a control must be inside a server form. Without
    ''' it, RenderControl in btnDownload_Click would throw.
    ''' </summary>
    Public Overloads Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub

    ''' <summary>
    ''' Writes one activity row through mcommLogsInsert. It depends on Page_Load having built that
    ''' command earlier in the same request. Failures are not reported to the user.
    ''' </summary>
    Sub eLeaveLogs(ByVal LogActivity As String, ByVal BioCode As String, ByVal LogDesc As String)
        Try
            Dim sErrMsg As String
            sErrMsg = ""

            ' The log row is written in a transaction of its own, so a failed write is rolled back.
            dbConn.BeginTrans()
            With mcommLogsInsert
                .Parameters("@pLogActivity").Value = LogActivity
                .Parameters("@pBioCode").Value = BioCode
                .Parameters("@pLogDesc").Value = LogDesc

                .Execute()

                ' Appending "" turns a Null output value into an empty string, which counts as
                ' success and commits.
                sErrMsg = .Parameters("@pErrMsg").Value & ""
                If Trim(sErrMsg & "") <> "" Then
                    dbConn.RollbackTrans()
                Else
                    dbConn.CommitTrans()
                End If
            End With
        Catch ex As Exception
            ' Any exception during the write rolls back the transaction opened above.
            dbConn.RollbackTrans()
        End Try
    End Sub

    Protected Sub btnLogoff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogoff.Click
        ' The logout is logged before RemoveAll, because the BioCode is read from session.
        eLeaveLogs("Logout", Session("Biocode"), "")
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub

    Protected Sub btnamend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnamend.Click
        ' The "amend" flag tells the filing page whether to open in amendment mode. btnLeave_Click
        ' sets it to 0 for a normal filing.
        Session("amend") = 1
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Protected Sub btnCheckamend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCheckamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session.Item("EmpName"))
    End Sub

    ''' <summary>
    ''' The four approval buttons send "amend" and "endorsements" to the approval page in all four
    ''' combinations. Approve is 0/0, amendment is 1/0, endorsed is 0/1 and endorsed amendment is
    ''' 1/1.
    ''' </summary>
    Protected Sub btnApproveEndorsed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveEndorsed.Click
        Session("amend") = 0
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session.Item("EmpName"))

    End Sub

    Public Sub btnApproveEndorsedAmend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveEndorsedAmend.Click
        Session("amend") = 1
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Public Sub btnApproveAmendment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveAmendment.Click
        Session("amend") = 1
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Protected Sub btnApproveLeave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveLeave.Click
        Session("amend") = 0
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Protected Sub btnLeave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeave.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Protected Sub btnChecking_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChecking.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Protected Sub btnEMLL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEMLL.Click
        ' "EMLL" selects the maintenance page mode: 1 here, 0 from the leave-setting and
        ' open-cancellation buttons.
        Session("EMLL") = 1
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session.Item("EmpName"))
    End Sub

    Protected Sub btnLeaveSetting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeaveSetting.Click
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session.Item("EmpName"))
    End Sub

    ''' <summary>
    ''' Without a Handles clause, this runs only when it is attached elsewhere, for example through
    ''' the button's OnClick attribute.
    ''' </summary>
    Protected Sub btnOpenCancellation_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session.Item("EmpName"))
    End Sub

    ''' <summary>
    ''' Colours data rows by fixed cell positions from the inquiry result. Cell 14 marks late rows,
    ''' cell 0 is matched against the Holidays list, and cells 15 to 17 mark leave, field tasks or
    ''' trips. A later class replaces an earlier one, so a late row on a holiday ends up as
    ''' Holiday_attd.
    ''' </summary>
    Protected Sub grdArchive_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdArchive.RowDataBound
        With e.Row
            If .RowType = DataControlRowType.DataRow Then
                ' Val of a blank or non-numeric cell is 0, so only a positive value marks the row
                ' as late.
                If Val(.Cells(14).Text) > 0 Then '-------- LATE
                    .CssClass = "late_attd"
                End If

                ' The first cell's text is matched against the MM/dd/yyyy strings LoadGrid put in
                ' Holidays. It only matches when the date column uses the same format.
                If Holidays.Contains(Trim(.Cells(0).Text) & "") Then '-------- HOLIDAY
                    .CssClass = "Holiday_attd"
                ElseIf Val(.Cells(15).Text) > 0 Or _
                    .Cells(16).Text.ToUpper().Contains("LEAVE") Or _
                    (Not .Cells(17).Text.ToUpper() = "&NBSP;" And Not e.Row.Cells(17).Text.ToUpper() = "") Then '======== LEAVE/ON FIELD TASK/BUSINESS TRIP 
                    ' An empty bound cell renders as &nbsp;, so cell 17 counts only when it holds
                    ' real text.
                    .CssClass = "leave_attd"
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' The grid is bound by hand from a DataSet, so changing the page index means setting it and
    ''' calling LoadGrid again to bind the new page.
    ''' </summary>
    Private Sub grdArchive_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdArchive.PageIndexChanging
        Try
            grdArchive.PageIndex = e.NewPageIndex
            LoadGrid()
        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")

            Else
                lblErrorMsg.Text = "Error occured! " & Err.Description
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

End Class
