' Displays a filtered list of leave requests for HR checking, together with role-based menus and
' notification badges. Page_Load reads the role flags and the server and database names from the
' session. It then opens the shared ADO connection dbConn through SQLServerConnect and fills the
' badge counts with GetNotifications. Work days, drop-downs (first request only) and three
' stored-procedure commands on dbConn are prepared next. LoadGrid runs sp_Leave_HRChecking over
' its own SqlClient connection, built from the same globals, and binds grdLeave; PreRender then
' swaps each row's icon cell by status. Every failure goes to CatchErrors, which either redirects
' to the login page or shows a browser alert.
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class eLeaveChecking
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the VB Err object, which a Catch block fills from the caught exception. A missing
    ''' Logged flag means the session has ended, so the user is sent to the login page instead of
    ''' seeing the error.
    ''' </summary>
    Protected Sub CatchErrors()
        Try
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                ' For an error with description "Timeout expired" and number 5, the alert text
                ' becomes "Timeout expired at error number : 5".
                SendAlert("Error", Err.Description & " at error number : " & Err.Number, "warning")
            End If
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Registers a script that calls SendAlertJS after the page loads. Each argument is
    ''' JavaScript-encoded so quotes in a message cannot end the single-quoted literals. Because the
    ''' type and the "alert" key are fixed, ScriptManager emits only the first alert registered in a
    ''' request.
    ''' </summary>
    Protected Sub SendAlert(Title As String, Msg As String, Optional ICN As String = "warning")
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alert", "SendAlertJS('" + System.Web.HttpUtility.JavaScriptStringEncode(Title) + "','" + System.Web.HttpUtility.JavaScriptStringEncode(Msg) + "','" + System.Web.HttpUtility.JavaScriptStringEncode(ICN) + "');", True)
    End Sub

    Private Sub SQLServerConnect()
        Try

            ' The login name and the initial catalog both come from gDatabaseName, and the
            ' password comes from Session("eLeave"). Page_Load must therefore set gServerName and
            ' gDatabaseName before calling this method.
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName
            ' ADO command timeouts are in seconds, so queries on this connection may run up to
            ' five minutes.
            dbConn.CommandTimeout = 300
            dbConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            dbConn.ConnectionString = gConnectstr
            dbConn.Open()
        Catch ex As Exception
            ' When Open fails, dbConn stays closed, and LoadData and Page_Unload test for exactly
            ' that state.
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Fills the desktop and mobile badge labels from dbConn, which must already be open. The
    ''' amendment labels are only reset to zero here. In the role branches, whatever Text they
    ''' already hold is added into the totals.
    ''' </summary>
    Public Sub GetNotifications()
        Dim drHeader As ADODB.Recordset
        drHeader = New ADODB.Recordset
        Dim mstrSQL = ""
        ' The session value is converted to Boolean here, so "1" enables the branch, while
        ' Page_Load compares the same flag as the string "1".
        If Session("isHR") Then
            mstrSQL = "EXEC sp_CounterHRChecking"
            drHeader = dbConn.Execute(mstrSQL)
            If drHeader.EOF = True Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0

                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = drHeader.Fields("HRCount").Value
                ' Val turns the field into a number; a count of 3 shows the badge, and 0 hides it.
                divHRNotif.Visible = Val(drHeader.Fields("HRCount").Value) > 0
                lblHRNotifMobi.Text = drHeader.Fields("HRCount").Value
                divHRNotifMobi.Visible = Val(drHeader.Fields("HRCount").Value) > 0
            End If
            ' With 3 HR items and 2 amendments, both main labels show 5; a total of 0 hides them.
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
            ' Single quotes in the Biocode are doubled before it is embedded in the literal, so
            ' O'X is sent as 'O''X'.
            drHeader = dbConn.Execute("SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval]('" & Replace(Session("Biocode") & "", "'", "''") & "')")
            If drHeader.EOF = True Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False

                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = drHeader.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = Val(drHeader.Fields("Officer1Count").Value) > 0
                lblOfficer1NotifMobi.Text = drHeader.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = Val(drHeader.Fields("Officer1Count").Value) > 0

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
            ' Only endorsements that are still Pending and not cancelled are counted.
            drHeader = dbConn.Execute("SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements]('" & Replace(Session("Biocode") & "", "'", "''") & "') WHERE Status = 'Pending' and Cancelled = 0")
            If drHeader.EOF = True Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False

                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = drHeader.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = Val(drHeader.Fields("Officer2Count").Value) > 0
                lblOfficer2NotifMobi.Text = drHeader.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = Val(drHeader.Fields("Officer2Count").Value) > 0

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

        ' The four officer counts are summed; for example, 2 approvals, 0 amendments, 1
        ' endorsement and 0 amendments give 3.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True
            ' The button text carries the total inside a styled span, so the count appears as a
            ' badge next to the caption.
            btnForApproval.Text = "RFL Application <span class='label label-default' style='border-radius: 3px; background: #26B9B9;'> " + lblOfficerMainNotif.Text + "</span>"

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
    ''' Binds the grid without any filter changes. A failure clears the Editing flag before the
    ''' error is reported.
    ''' </summary>
    Private Sub LoadData()
        Try
            ' The grid loads only on the first request, and only if SQLServerConnect succeeded.
            If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then
                If IsPostBack = False Then
                    LoadGrid()
                End If
            End If
        Catch ex As Exception
            ViewState("Editing") = Nothing
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Uses a SqlClient connection separate from the ADO dbConn, with the same server, database
    ''' login and session password. It is closed on both the success path and the error path.
    ''' </summary>
    Private Sub LoadGrid()
        Dim dbConn As New SqlConnection("Data Source=" & gServerName & _
                                                  ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
        Try
            MainDetails = New ArrayList
            With MainDetails
                ' A missing amend flag compares equal to 0 in VB, so it produces the five
                ' non-amendment headers. Any other value produces the nine amendment headers.
                If Session("amend") = 0 Then
                    .Add("DATE FILED")
                    .Add("EMPLOYEE")
                    .Add("DAYS")
                    .Add("DEDUCTION")
                    .Add("STATUS")
                Else
                    .Add("DATE AMENDED")
                    .Add("EMPLOYEE")
                    .Add("CODE")
                    .Add("FROM NEW")
                    .Add("TO NEW")
                    .Add("DAYS NEW")
                    .Add("DEDUCTION")
                    .Add("APPROVING OFFICER")
                    .Add("APPROVING OFFICER`S REMARKS")
                End If
            End With

            Dim dCmd As New SqlCommand
            Dim dAdapt As New SqlDataAdapter
            Dim dTable As New DataSet
            Dim xOrder As String = GridViewSortDirection.ToString
            ' Page_Load sets SortExpr to an empty string on every request, before grid events run,
            ' so ToString finds a value here.
            Dim SortExpression As String = ViewState("SortExpr").ToString
            Dim mStatus As String = ""
            Dim mstrSQL As String

            ' The status code is mapped to the procedure's wording: ALL stays ALL, AP becomes
            ' Processed, DI becomes Dispute and RE becomes Review. Any other code leaves mStatus
            ' empty.
            If Trim(cmbStatus.SelectedValue) & "" = "ALL" Then
                mStatus = "ALL"
            ElseIf Trim(cmbStatus.SelectedValue) & "" = "AP" Then
                mStatus = "Processed"
            ElseIf Trim(cmbStatus.SelectedValue) & "" = "DI" Then
                mStatus = "Dispute"
            ElseIf Trim(cmbStatus.SelectedValue) & "" = "RE" Then
                mStatus = "Review"
            End If

            dbConn.Open()

            ' The seven named parameters are passed in the procedure's positional order. The dates
            ' are sent as the raw text-box strings.
            mstrSQL = "EXEC sp_Leave_HRChecking @pEmployee, @pLeaveType, @pAuthorization, @pSubsidiary, @pStatus, @pFrom, @pTo"

            dTable = New DataSet
            With dCmd
                .CommandText = mstrSQL
                .CommandType = CommandType.Text
                .Connection = dbConn
                .Parameters.AddWithValue("@pEmployee", Trim(cmbEmployees.SelectedValue) & "")
                .Parameters.AddWithValue("@pLeaveType", Trim(cmbLeaveType.SelectedValue) & "")
                .Parameters.AddWithValue("@pAuthorization", cmbAuthorization.SelectedValue & "")
                .Parameters.AddWithValue("@pSubsidiary", Trim(cmbSubsidiary.SelectedValue) & "")
                .Parameters.AddWithValue("@pStatus", Trim(mStatus) & "")
                .Parameters.AddWithValue("@pFrom", txtFrom.Text & "")
                .Parameters.AddWithValue("@pTo", txtTo.Text & "")
            End With

            With dAdapt
                .SelectCommand = dCmd
                .Fill(dTable)
            End With

            grdLeave.Attributes.Add("style", "word-break:keep-all;word-wrap:normal")

            With grdLeave
                .DataSource = Nothing
                ' Convert.ToInt32 throws on a non-numeric page size, and that failure lands in the
                ' Catch block below.
                .PageSize = Convert.ToInt32(drpPageSize.SelectedValue)
                .DataSource = dTable
                .DataBind()

            End With
            dbConn.Close()
        Catch ex As Exception
            ' Closing a SqlConnection that never opened raises no error, so this line also runs
            ' when Open itself failed.
            dbConn.Close()
            ViewState("Editing") = Nothing
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' The order matters: role visibility, then the server globals, then the connection, then the
    ''' badges, work days and commands. Each later step needs dbConn open or the globals set.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            btnForApproval.ToolTip = "Request for Leave Application"

            li_check.Attributes.Add("class", "dropdown active")
            ' A missing IsHR value makes ToString throw. Control then jumps to the Catch, and
            ' CatchErrors redirects to login if the session has also lost Logged.
            If Session("IsHR").ToString() = "1" Then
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

            ' Or evaluates both flags, so either officer level shows the approval buttons, and
            ' both flags must be present.
            If Session("IsOfficer").ToString() = "1" Or Session("IsOfficer2").ToString() = "1" Then
                btnForApproval.Visible = True
                btnForApprovalMobi.Visible = True
            Else
                btnForApproval.Visible = False
                btnForApprovalMobi.Visible = False
            End If

            If Session("IsOfficer").ToString() = "1" Then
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
            If Session("IsOfficer2").ToString() = "1" Then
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

            ' Mirrors the HR check above, showing the checking buttons only when IsHR is "1".
            btnChecking.Visible = IIf(Session("IsHR").ToString() = "1", True, False)
            btnCheckingMobi.Visible = IIf(Session("IsHR").ToString() = "1", True, False)
            ViewState("SortExpr") = ""
            ' The server name is cut at the first backslash, so "HOST\INST" gives gServer "HOST".
            ' With no backslash the whole name is the host.
            gServer = Split(Session("Server").ToString(), "\")(0)
            ' The full name, including any instance part, is what both connection strings use as
            ' the data source.
            gServerName = Session("Server").ToString
            gDatabaseName = Session("Database").ToString()

            lblEmpName.Text = Session("EmpName")

            SQLServerConnect()

            ' Runs even when SQLServerConnect failed; Execute on a closed dbConn then throws into
            ' the Catch below.
            GetNotifications()

            ' The list is cleared first, so each request holds exactly these two time-based leave
            ' types rather than repeated copies.
            LeaveTypesUsingTime.Clear()

            LeaveTypesUsingTime.Add("UNDERTIME")
            LeaveTypesUsingTime.Add("SICK LEAVE")

            Dim drResult As ADODB.Recordset
            Dim strWorkDay As String

            ' The depot code and Biocode have their single quotes doubled before being embedded in
            ' the EXEC text.
            drResult = dbConn.Execute("EXEC sp_Display_WorkDays '" & Replace(Session("DepotCode") & "", "'", "''") & "' , '" & Replace(Session("Biocode") & "", "'", "''") & "'")
            ' GetRows returns a two-dimensional array. For Each walks every element, so every
            ' field of every record is added. With no rows there are no work days.
            If Not drResult.EOF Then
                For Each strWorkDay In drResult.GetRows()
                    WorkDays.Add(Trim(strWorkDay))
                Next
            End If
            drResult.Close()

            ' Drop-downs are filled only on the first request, so the user's posted-back
            ' selections are not overwritten.
            If Not IsPostBack Then
                LoadDropDowns()
            End If

            ' The commands are rebuilt on every request and bound to dbConn, so they must be
            ' created after SQLServerConnect has opened it.
            mcommChgStat = New ADODB.Command
            mcommLogsInsert = New ADODB.Command
            mcommHRAnalysis_Update = New ADODB.Command

            With mcommHRAnalysis_Update
                .ActiveConnection = dbConn
                .CommandText = "sp_LeaveH_HRStatus_Update"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                ' ADO binds stored-procedure parameters by position by default, so these appends
                ' must follow the procedure's parameter order. The adChar sizes (5, 300, 6) are
                ' fixed lengths.
                .Parameters.Append(.CreateParameter("@pStatusCode", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pRowID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pHRRemarks", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 300))
                .Parameters.Append(.CreateParameter("@pHRBiocode", ADODB.DataTypeEnum.adChar, ADODB.ParameterDirectionEnum.adParamInput, 6))
                ' @pErrMsg is an output parameter, so the procedure's message can be read from
                ' this command after Execute.
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 300))
            End With

            'Change of Status
            With mcommChgStat
                .ActiveConnection = dbConn
                .CommandText = "sp_LeaveH_ChangeStatusHR"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                ' Three integer inputs are followed by an 80-character output message, in the
                ' procedure's positional order.
                .Parameters.Append(.CreateParameter("@pApprove", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pisDeductible", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 80))
            End With

            With mcommLogsInsert
                .ActiveConnection = dbConn
                .CommandText = "sp_eLeave_Logs_Insert"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                ' The input sizes are 50, 5 and 100 characters, plus a 100-character output
                ' message.
                .Parameters.Append(.CreateParameter("@pLogActivity", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLogDesc", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 100))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 100))
            End With
        Catch ex As Exception
            ViewState("Editing") = Nothing
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' The connection may already be closed if SQLServerConnect failed, hence the state check.
        If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

    Protected Sub grdLeave_DataBound(sender As Object, e As EventArgs) Handles grdLeave.DataBound

    End Sub
    Protected Sub grdLeave_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdLeave.PageIndexChanging
        Try
            ' The new index is set before rebinding, so LoadGrid's DataBind shows the requested
            ' page.
            grdLeave.PageIndex = e.NewPageIndex
            LoadGrid()
        Catch ex As Exception
            ViewState("Editing") = Nothing
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Runs just before rendering, after any rebinding done by events in the same request. Each
    ''' row's HR status cell, at column index gHRStatus, is upper-cased and trimmed, then decides
    ''' the icon written into column gbnFIcon. For example, " Processed" gives PROCESSED and a lock
    ''' icon, while a status matching none of the three leaves the cell as bound.
    ''' </summary>
    Protected Sub grdLeave_PreRender(sender As Object, e As EventArgs) Handles grdLeave.PreRender
        For Each Row As GridViewRow In grdLeave.Rows
            With Row
                If Trim(.Cells(gHRStatus).Text.ToUpper) & "" = "PROCESSED" Then
                    .Cells(gbnFIcon).Text = "<span class='fa fa-lock' style='font-size: 22px; color: #c6c6c6;'></span>"
                    .Cells(gbnFIcon).ToolTip = "PROCESSED"
                ElseIf Trim(.Cells(gHRStatus).Text.ToUpper) & "" = "DISPUTE" Then
                    .Cells(gbnFIcon).Text = "<span class='fa fa-thumbs-down' style='font-size: 22px; color: #c6c6c6;'></span>"
                    .Cells(gbnFIcon).ToolTip = "DISPUTE"
                ElseIf Trim(.Cells(gHRStatus).Text.ToUpper) & "" = "REVIEW" Then
                    .Cells(gbnFIcon).Text = "<span class='fa fa-thumb-tack' style='font-size: 22px; color: #c6c6c6;'></span>"
                    .Cells(gbnFIcon).ToolTip = "REVIEW"
                End If
            End With
        Next
    End Sub

End Class
