' Code-behind for the leave filing page: it checks a new or amended request against leave already
' on record, resets the filing modal for a new entry, and moves the user between the leave pages.
' CheckExistingLeave sends the employee code from Session, a cut-off date and a leave code to
' sp_CheckExistingLeave, collects the clashes it returns and shows them in a duplicate-leave
' modal. The navigation handlers set Session flags such as "amend", "endorsements" and "EMLL"
' before redirecting, so the target page can read them when it loads. Errors caught in the
' handlers go to CatchErrors.
Imports System.Data
Imports ADODB
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class eLeave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True when the procedure returns at least one clashing row. Without NewDate, the
    ''' date, times and leave type come from the open filing form; with NewDate, that date and
    ''' ViewState("LeaveCode") are used instead. In delete mode, or when nothing clashes, the result
    ''' is False and nothing is shown.
    ''' </summary>
    Private Function CheckExistingLeave(Optional ByVal NewDate As String = "") As Boolean
        Dim rs As Recordset = Nothing
        Try

            CheckExistingLeave = False
            Dim fromtimeHHmm As String = Nothing
            Dim toTimeHHmm As String = Nothing
            Dim Amendtime As String = Nothing
            Dim Amendtime2 As String = Nothing
            Dim fromtime As String = Nothing
            Dim toTime As String = Nothing

            Dim sql As String
            Dim cutOffDate As String = Nothing

            ' Holds one row per clash. Duplicate rows are removed before binding, further down.
            Dim dt As New DataTable
            Dim dr As DataRow = Nothing
            Dim cols As DataColumnCollection = dt.Columns
            cols.Add(New DataColumn("Date", GetType(String)))
            cols.Add(New DataColumn("Leave", GetType(String)))

            If NewDate = "" Then
                ' The To date, in the Session("dtFormat") layout, is the cut-off sent to the
                ' procedure. A To date that cannot be parsed throws into the Catch.
                cutOffDate = CDate(txtDateTo.Text).ToString(Session("dtFormat"))
                ' Times are built only for leave types listed in LeaveTypesUsingTime. Surrounding
                ' spaces are trimmed and the value is upper-cased before the lookup.
                If LeaveTypesUsingTime.Contains(Trim(drpTypesOfLeaves.SelectedValue.ToString.ToUpper)) Then
                    fromtime = drpFHours.SelectedValue + ":" + drpFMinutes.SelectedValue
                    toTime = drpTHours.SelectedValue + ":" + drpTMinutes.SelectedValue
                    ' The hour is compared with 12, so 09:30 gives "AM" and 13:05
                    ' gives "PM". A From date and time that cannot be parsed throws here, and the
                    ' Catch below sends it to CatchErrors.
                    If Convert.ToDateTime(txtDateFrom.Text + " " + fromtime).Hour < 12 Then
                        Amendtime = "AM"
                    Else
                        Amendtime = "PM"
                    End If
                    ' The To time is paired with the reformatted cut-off date, not with the raw
                    ' text in txtDateTo.
                    If Convert.ToDateTime(cutOffDate + " " + toTime).Hour < 12 Then
                        Amendtime2 = "AM"
                    Else
                        Amendtime2 = "PM"
                    End If
                    ' "HH:mm" is the 24-hour form, so a From time of 1 PM and 05 minutes gives
                    ' "13:05".
                    fromtimeHHmm = Convert.ToDateTime(txtDateFrom.Text + " " + fromtime).ToString("HH:mm")
                    toTimeHHmm = Convert.ToDateTime(cutOffDate + " " + toTime).ToString("HH:mm")
                End If


                Dim strwhere As String = Nothing
                ' Session keys are case-insensitive, so this reads the "amend" flag the navigation
                ' buttons set. When amending, the request's own row (pRowID) is passed to the
                ' procedure, which excludes it so it does not count as a clash with itself.
                If Session("Amend") = 1 Then strwhere = ", " & CInt(ViewState("pRowID"))
                ' Each quoted argument has its single quotes doubled, so a quote inside a value
                ' stays within its SQL string literal.
                sql = "EXEC sp_CheckExistingLeave '" & Replace(Session("Biocode").ToString, "'", "''") & "', '" & Replace(cutOffDate, "'", "''") & "', '" & Replace(drpTypesOfLeaves.SelectedValue, "'", "''") & "'"
                ' When not amending, strwhere is Nothing, which adds no text, so the call keeps
                ' three arguments.
                sql += strwhere
                rs = dbConn.Execute(sql)

                ' In delete mode the query still runs, but no rows are read. The result stays
                ' False and no modal opens.
                If ViewState("Mode") = "delete" Then Exit Try

                While Not rs.EOF
                    dr = dt.NewRow()
                    ' Dates are rewritten in the Session("dtFormat2") layout, so the same day from
                    ' two rows gives equal text for the duplicate removal below.
                    dr("Date") = CDate(rs.Fields("Date").Value).ToString(Session("dtFormat2"))
                    dr("Leave") = rs.Fields("Leave").Value
                    dt.Rows.Add(dr)
                    CheckExistingLeave = True
                    rs.MoveNext()
                End While


            Else
                cutOffDate = NewDate
                ' This branch takes the leave code from ViewState rather than from the dropdown,
                ' and it never passes the amended row's id.
                sql = "EXEC sp_CheckExistingLeave '" & Replace(Session("Biocode").ToString, "'", "''") & "', '" & Replace(cutOffDate, "'", "''") & "', '" & Replace(CStr(ViewState("LeaveCode")), "'", "''") & "'"

                rs = dbConn.Execute(sql)

                If ViewState("Mode") = "delete" Then Exit Try

                While Not rs.EOF
                    dr = dt.NewRow()
                    dr("Date") = CDate(rs.Fields("Date").Value).ToString(Session("dtFormat2"))
                    dr("Leave") = rs.Fields("Leave").Value
                    dt.Rows.Add(dr)
                    CheckExistingLeave = True
                    rs.MoveNext()
                End While

            End If

            If CheckExistingLeave = True Then
                Dim DtTable As DataTable
                ' ToTable(True, ...) keeps only distinct Date/Leave pairs. For example, two rows
                ' for the same day and leave type become one grid line.
                DtTable = dt.DefaultView.ToTable(True, "Date", "Leave")
                With grdDupLeave
                    .DataSource = DtTable
                    .DataBind()
                End With
                lblDupMsg.Text = "You already have an existing leave on the date you are filing: <br />"
                ClientScript.RegisterStartupScript(Me.GetType(), "ShowErrMsg", "<script> $('#modDuplicateLeave').modal('show');</script>")

                ' On the form path the filing modal is opened again, so it stays up behind the
                ' message. A call with NewDate opens only the duplicate modal.
                If NewDate = "" Then
                    ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
                End If
                Exit Try
            End If

        Catch ex As Exception
            CatchErrors()
        End Try
        ' Runs after every path out of the Try, including Exit Try and the Catch. The state check
        ' skips a recordset that was never opened.
        If rs IsNot Nothing AndAlso rs.State = ObjectStateEnum.adStateOpen Then rs.Close()
    End Function

    ''' <summary>
    ''' The date pickers are hidden only when the selected item's text is "UNDERTIME". The check
    ''' reads the item text, not its value. Stale error labels are cleared on every change.
    ''' </summary>
    Protected Sub cmbLeave_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles drpTypesOfLeaves.SelectedIndexChanged
        dtpTo.Visible = (drpTypesOfLeaves.SelectedItem.ToString <> "UNDERTIME")
        dtpFrom.Visible = (drpTypesOfLeaves.SelectedItem.ToString <> "UNDERTIME")
        lblerrDateFrom.Visible = False
        lblerrDateTo.Visible = False
        lblInvalidTimeFrom.Visible = False
        lblerrTimeTo.Visible = False
        lblerrRemarks.Visible = False

    End Sub
    ''' <summary>
    ''' The logout is logged before Session.RemoveAll, because the log reads Biocode from the
    ''' session.
    ''' </summary>
    Protected Sub btnLogoff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogoff.Click
        eLeaveLogs("Logout", Session("Biocode"), "")
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub

    Protected Sub btnamend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnamend.Click
        ' These redirect handlers pair a target page with a flag. "amend" is 1 for amendment
        ' screens and 0 for new filings, and the target page reads it after the redirect.
        Session("amend") = 1
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnCheckamend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCheckamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeave.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnChecking_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChecking.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnEMLL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEMLL.Click
        Session("EMLL") = 1
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeaveSetting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeaveSetting.Click
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnOpenCancellation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenCancellation.Click
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' "endorsements" is 1 here and 0 for the approve-amendment and approve-leave handlers. The
    ''' endorsed-amendment handler leaves it unchanged.
    ''' </summary>
    Protected Sub btnApproveEndorsed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveEndorsed.Click
        Session("amend") = 0
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Public Sub btnApproveEndorsedAmend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveEndorsedAmend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Public Sub btnApproveAmendment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveAmendment.Click
        Session("amend") = 1
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnApproveLeave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApproveLeave.Click
        Session("amend") = 0
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub


    ''' <summary>
    ''' Resets the filing modal for a new request and opens it. LoadDropDowns runs before the leave
    ''' type index is set to 0, so the list already has items to select from.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        Try
            ViewState("Generated") = False
            ViewState("pEdit") = 0
            ' Mode "DtaEntry" also means CheckExistingLeave does not take its delete-mode early
            ' exit.
            ViewState("Mode") = "DtaEntry"
            Session("LeaveStatus") = "PENDING"
            AddFile.Value = "1"
            LoadDropDowns()
            InitObjs()
            lblLateFiling.Visible = False
            lblerrTypesOfLeaves.Visible = False
            lblNoRemainingBalance.Visible = False
            lblInvalidMLMinDays.Visible = False
            lblInvalidMLMaxDays.Visible = False
            lblInvalidExtension.Visible = False
            lblReqFileUpload.Visible = False
            lblLimitFileUpload.Visible = False
            lblUploadedFile.Visible = False
            lblerrDateFrom.Visible = False
            lblInvalidDateFrom.Visible = False
            lblWeekendDateFrom.Visible = False
            lblInvalidTimeFrom.Visible = False
            lblerrDateTo.Visible = False
            lblInvalidDateTo.Visible = False
            lblWeekendDateTo.Visible = False
            lblerrTimeTo.Visible = False
            lblInvalidTimeTo.Visible = False
            lblDuplicateTypesOfLeaves.Visible = False
            lblInvalidMCWMaxDays.Visible = False
            lblInvalidUTDay.Visible = False
            lblInvalidEMLLDays.Visible = False
            lblerrReason.Visible = False
            lblerrdvElecBreakTime.Visible = False
            lblerrEmpRemarks.Visible = False
            dvWithLunchBreak.Visible = False
            dvElecBreakTime.Visible = False
            dvChargeToVL.Visible = False
            dvAttach.Visible = False
            drpTypesOfLeaves.SelectedIndex = 0
            lblLeaveConsumed.Text = 0
            txtDateFrom.Text = ""
            txtDateTo.Text = ""
            lblFileUploaded.Text = ""
            txtRemarks.Text = ""
            dvChargeToVL.Visible = False
            ' Called with both dates empty, since they were just cleared above.
            LoadGrdDetails3(txtDateFrom.Text, txtDateTo.Text, grdLeaveDetails3)

            With drpReason
                .Items.Clear()
                .Enabled = False
            End With
            drpWithLunchBreak.SelectedIndex = 0

            ' With a second officer panel shown, the first officer endorses and the second
            ' approves. With only one, the first is labelled as the approver and the second labels
            ' are blanked.
            If divOfficer2.Visible = True Then
                lblOfficer1.Text = "Endorsing Officer"
                lblOfficer1Email.Text = "Email"

                lblOfficer2.Text = "Approving Officer"
                lblOfficer2Email.Text = "Email"
            Else
                lblOfficer1.Text = "Approving Officer"
                lblOfficer1Email.Text = "Email"

                lblOfficer2.Text = ""
                lblOfficer2Email.Text = ""
            End If

            DisplayLeaveBalance()
            Legend()
            LoadHoursMin()
            txtRemarks.Attributes.Add("maxlength", "300")

            ' The email area is hidden for the one Biocode value compared here and shown for every
            ' other code.
            dvEmailsArea.Visible = If(Session("Biocode") <> "00085", True, False)
            ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")

        Catch ex As Exception
            CatchErrors()

        End Try
    End Sub

    ''' <summary>
    ''' New FileUpload objects replace both the page control and the copy in Session("FileUpload1"),
    ''' so a file chosen earlier is no longer kept. The filing modal is then reopened and the grid
    ''' reloaded.
    ''' </summary>
    Protected Sub cmdRemoveAttachment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemoveAttachment.Click
        lblerrFileUpload.Visible = False
        fleUpload = New FileUpload
        Session("FileUpload1") = New FileUpload
        lblFileUploaded.Text = ""
        ClientScript.RegisterStartupScript(Me.GetType(), "RemoveAttch", "<script> removeAttachment();</script>")
        ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
        LoadGrid(True)
    End Sub

    ''' <summary>
    ''' With no Session("Logged"), the session is marked expired and the user is sent back to login.
    ''' Otherwise the VB Err object, which is filled when a Catch block is entered, supplies the
    ''' text for a warning alert. The empty Catch stops any failure in here from leaving this
    ''' method.
    ''' </summary>
    Protected Sub CatchErrors()
        Try
            If Session("Logged") Is Nothing Then

                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                SendAlert("Error", Err.Description & " at error number : " & Err.Number, "warning")

            End If
        Catch ex As Exception
        Finally
        End Try

    End Sub

End Class
