' Code-behind event handlers for a leave-checking page where an HR reviewer tags a filed leave
' with a status and remarks. UpdateRecord writes the status inside a database transaction and logs
' it through eLeaveLogs. btnProceed_Click then, for a DISPUTE status, emails the employee and up
' to two officers by rendering panEmailMsg to HTML through MailMessenger. Grid handlers hide
' helper columns, build attachment download links and choose which leave-balance columns show. The
' navigation buttons set Session flags and redirect to other pages. Sorting and filter buttons
' store state in ViewState and rebuild the grid through LoadGrid.
Imports System.IO
Imports System.Text
Imports System.Net.Mail
Imports System.Net
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class eLeaveChecking
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Hides bookkeeping columns in both header and data rows so the two stay aligned. Hidden cells
    ''' still keep their Text on the server, so the data-row branch can read them to build the
    ''' download path.
    ''' </summary>
    Protected Sub Attachments_RowDataBound(sender As Object, e As GridViewRowEventArgs)
        Try
            Dim row As GridViewRow = e.Row
            If ((row.RowType = DataControlRowType.DataRow) Or (row.RowType = DataControlRowType.Header)) Then
                row.Cells.Item(AtchBiocode).Visible = False
                row.Cells.Item(AtchUploaddate).Visible = False
                row.Cells.Item(AtchRowID).Visible = False
                row.Cells.Item(AtchFrom).Visible = False
                row.Cells.Item(7).Visible = False
                row.Cells.Item(AtchRowIndex).Visible = False
            End If
            If (row.RowType = DataControlRowType.DataRow) Then
                ' Builds a client click that calls SaveToDisk with 'js/UploadFiles/<trimmed
                ' biocode>/<cell 7 parsed as a date and formatted with Session dtFormat>/<trimmed
                ' file name>', then returns false so the click causes no postback. If cell 7 is
                ' not a valid date, CDate throws and the Catch hands the error to CatchErrors.
                row.Cells.Item(AtchView).Attributes.Add("onClick", "SaveToDisk('js/UploadFiles/" & Trim(row.Cells.Item(AtchBiocode).Text) & "" & "" & "/" & CDate(e.Row.Cells.Item(7).Text).ToString(Session("dtFormat")) & "/" & Trim(row.Cells.Item(AtchFileName).Text) & "');return false")
            End If
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the index of the first header cell whose trimmed text matches HeaderName, ignoring
    ''' case. For non-header rows, for no match, or after an exception, the function falls through
    ''' and returns Integer's default of 0. A missing header therefore maps to column 0.
    ''' </summary>
    Protected Function GetConstant(HeaderName As String, e As GridViewRowEventArgs) As Integer
        Try
            Dim row As GridViewRow = e.Row
            If (row.RowType = DataControlRowType.Header) Then
                For iCount As Integer = 0 To e.Row.Cells.Count - 1
                    If Trim(HeaderName.ToUpper) = Trim(row.Cells.Item(iCount).Text.ToUpper) Then
                        Return iCount
                    End If
                Next
            End If
        Catch ex As Exception
            CatchErrors()
        End Try
    End Function
    ''' <summary>
    ''' Both ViewState keys get the sort column wrapped in square brackets, so a column such as
    ''' Leave Type becomes [Leave Type]. Each sort click flips the stored direction before the grid
    ''' is rebuilt, so clicking twice returns to the first order.
    ''' </summary>
    Protected Sub grdLeave_Sorting(sender As Object, e As GridViewSortEventArgs) Handles grdLeave.Sorting
        Try
            ViewState("SortExpr") = "[" & e.SortExpression & "]"
            ViewState("SortExpression") = "[" & e.SortExpression & "]"

            If GridViewSortDirection = SortDirection.Ascending Then
                GridViewSortDirection = SortDirection.Descending
            Else
                GridViewSortDirection = SortDirection.Ascending
            End If

            LoadGrid()
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Accepts 24-hour H:MM or HH:MM. For example, 9:30, 09:30 and 23:59 match, while 24:00, 9:5
    ''' and 12:60 fail.
    ''' </summary>
    Private Function IsTime(ByVal varTime As String) As Boolean
        'Create a regular expression to check the time
        Dim lobjRegExp As New System.Text.RegularExpressions.Regex("^([0-9]|0[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$")
        'Return if regular expression says time is valid or not
        Return lobjRegExp.IsMatch(varTime)
    End Function
    Private Function checkLateFiling() As Double
        checkLateFiling = 0
    End Function
    ''' <summary>
    ''' Rebuilds the grid using whatever sort and quick filter are already held in ViewState.
    ''' </summary>
    Protected Sub btnForChecking_Click(sender As Object, e As System.EventArgs) Handles btnForChecking.Click
        LoadGrid()
    End Sub

    Sub eLeaveLogs(ByVal LogActivity As String, ByVal BioCode As String, ByVal LogDesc As String)
        Try
            Dim ErrMsg As String = ""

            With mcommLogsInsert
                .Parameters("@pLogActivity").Value = LogActivity
                .Parameters("@pBioCode").Value = BioCode
                .Parameters("@pLogDesc").Value = LogDesc
                .Execute()

                ErrMsg = .Parameters("@pErrMsg").Value & ""
                If Trim(ErrMsg & "") <> "" Then
                    dbConn.RollbackTrans()
                    Exit Sub
                End If
            End With
        Catch ex As Exception
            dbConn.RollbackTrans()
        End Try

    End Sub

    ''' <summary>
    ''' The logout is logged before Session.RemoveAll, because the log call still needs Session
    ''' Biocode.
    ''' </summary>
    Protected Sub btnLogoff_Click(sender As Object, e As EventArgs) Handles btnLogoff.Click
        eLeaveLogs("Logout", Session.Item("Biocode"), "")
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub
    ''' <summary>
    ''' The amend, endorsements and EMLL flags are stored in Session for the target page to read.
    ''' The query string carries only the user name.
    ''' </summary>
    Protected Sub btnamend_Click(sender As Object, e As EventArgs) Handles btnamend.Click
        Session.Item("amend") = 1
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub
    Protected Sub btnCheckamend_Click(sender As Object, e As EventArgs) Handles btnCheckamend.Click
        Session.Item("amend") = 1
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub
    ''' <summary>
    ''' The four approval buttons all redirect to the same page and differ only in the flag pair
    ''' (amend, endorsements): this one sends (0,1), the endorsed-amend button (1,1), the amendment
    ''' button (1,0) and the leave button (0,0).
    ''' </summary>
    Protected Sub btnApproveEndorsed_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsed.Click
        Session.Item("amend") = 0
        Session.Item("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub
    Sub btnApproveEndorsedAmend_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsedAmend.Click
        Session.Item("amend") = 1
        Session.Item("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub
    Sub btnApproveAmendment_Click(sender As Object, e As EventArgs) Handles btnApproveAmendment.Click
        Session.Item("amend") = 1
        Session.Item("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub
    Protected Sub btnApproveLeave_Click(sender As Object, e As EventArgs) Handles btnApproveLeave.Click
        Session.Item("amend") = 0
        Session.Item("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub
    Protected Sub btnLeave_Click(sender As Object, e As EventArgs) Handles btnLeave.Click
        Session.Item("amend") = 0
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub
    ''' <summary>
    ''' LoadGrid runs first, but the redirect then reloads this page from scratch with amend
    ''' cleared.
    ''' </summary>
    Protected Sub btnChecking_Click(sender As Object, e As EventArgs) Handles btnChecking.Click
        LoadGrid()

        Session.Item("amend") = 0
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub
    Protected Sub btnEMLL_Click(sender As Object, e As EventArgs) Handles btnEMLL.Click
        Session.Item("EMLL") = 1
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub
    Protected Sub btnLeaveSetting_Click(sender As Object, e As EventArgs) Handles btnLeaveSetting.Click
        Session.Item("EMLL") = 0
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub
    Protected Sub btnOpenCancellation_Click(sender As Object, e As EventArgs)
        Session.Item("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' The request thread blocks for 1500 ms before the grid is rebuilt.
    ''' </summary>
    Protected Sub cmdFilters_Click(sender As Object, e As EventArgs) Handles cmdFilters.Click
        Try
            Threading.Thread.Sleep(1500)
            LoadGrid()
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub
    Protected Sub btnFilterCancelled_Click(sender As Object, e As EventArgs) Handles btnFilterCancelled.Click
        ' The quick filter is stored as a raw SQL condition on alias A. Because it lives in
        ' ViewState, it survives postbacks on this page until btnUnfilter_Click clears it.
        ViewState("QuickFilter") = " A.Cancelled = 'True' "
        LoadGrid()
    End Sub
    Protected Sub btnFilterUnchecked_Click(sender As Object, e As EventArgs) Handles btnFilterUnchecked.Click
        ViewState("QuickFilter") = " A.Sent = 'False' "
        LoadGrid()
    End Sub
    Protected Sub btnUnfilter_Click(sender As Object, e As EventArgs) Handles btnUnfilter.Click
        ViewState("QuickFilter") = Nothing
        LoadGrid()
    End Sub
    ''' <summary>
    ''' Validates, updates and logs a single leave header, which is identified by Session
    ''' intLeaveHID. Returns True only after a commit. Returns False on validation failure, on a
    ''' stored-procedure error message or on an exception.
    ''' </summary>
    Private Function UpdateRecord() As Boolean
        UpdateRecord = True

        Try
            Dim pStatusCode As String
            Dim ErrMsg As String

            '-----------------------validation---------------------'
            If Trim(cmbHRStatus.SelectedValue & "") = "" Then
                lblerrHRStatus.Visible = True
                UpdateRecord = False
                Exit Function
            Else
                lblerrHRStatus.Visible = False
            End If
            If Trim(txtHRRemarks.Text & "") = "" Then
                lblerrHRRemarks.Visible = True
                UpdateRecord = False
                Exit Function
            Else
                lblerrHRRemarks.Visible = False
            End If
            '-----------------------------------------------------'
            pStatusCode = Trim(cmbHRStatus.SelectedValue & "")

            ' The update and the audit log share this transaction. It is committed only when
            ' @pErrMsg is empty and the log call did not roll back.
            dbConn.BeginTrans()
            With mcommHRAnalysis_Update
                .Parameters("@pStatusCode").Value = pStatusCode
                .Parameters("@pRowID").Value = Session("intLeaveHID")
                .Parameters("@pHRRemarks").Value = Trim(txtHRRemarks.Text & "")
                .Parameters("@pHRBiocode").Value = Trim(Session("Biocode") & "")
                .Execute()
                ErrMsg = .Parameters("@pErrMsg").Value & ""
            End With

            If Trim(ErrMsg & "") <> "" Then
                dbConn.RollbackTrans()
                lblMsg.Text = Trim(ErrMsg & "")
                lblMsg.Visible = True
                Return False
            Else
                ' The audit text combines the filed leave type, the employee's biocode, the chosen
                ' status in upper case, the reviewer's biocode and the header row ID.
                eLeaveLogs("HRDAO Checking", Session.Item("Biocode"), "" & Trim(txtFiledLeaveType.Text & "") & " application of " & Session("EmpBiocode") & " was " & Trim(cmbHRStatus.SelectedItem.Text.ToUpper) & "" & " by HRDAO " & Session.Item("Biocode") & ". HRowID : " & Session.Item("intLeaveHID"))
            End If
            dbConn.CommitTrans()
        Catch ex As Exception
            UpdateRecord = False
            dbConn.RollbackTrans()
        End Try
    End Function
    ''' <summary>
    ''' After a successful update, a DISPUTE status triggers notification emails, and any other
    ''' status only shows a success alert. On validation or update failure, the details modal is
    ''' reopened so the user can see the error labels.
    ''' </summary>
    Protected Sub btnProceed_Click(sender As Object, e As EventArgs) Handles btnProceed.Click
        Try
            If UpdateRecord() Then
                Dim vEmpName As String
                Dim vEmpEmail As String
                Dim vSubject As String
                Dim vSendTo As String
                Dim vOfficerName As String
                Dim vOfficerName2 As String
                Dim vOfficerEmail As String
                Dim vOfficerEmail2 As String
                vEmpEmail = ""
                vSubject = ""
                vSendTo = ""
                vEmpName = ""
                vOfficerName = ""
                vOfficerEmail = ""
                vOfficerName2 = ""
                vOfficerEmail2 = ""

                ' The status is compared by its displayed text in upper case, not by its value.
                If Trim(cmbHRStatus.SelectedItem.Text.ToUpper & "") = "DISPUTE" Then
                    Dim eRecordset = New ADODB.Recordset
                    Dim cmdSend As New ADODB.Command
                    cmdSend.ActiveConnection = dbConn
                    ' sp_SendPanelToEmail is called with the header row ID and a literal 0. It
                    ' returns one row of employee and officer names and emails. If no row comes
                    ' back, no mail is sent, but the success alert still says "sent".
                    cmdSend.CommandText = "EXEC [sp_SendPanelToEmail] ?, 0"
                    cmdSend.Parameters.Append(cmdSend.CreateParameter("@pRowID", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Session("intLeaveHID") & "")))
                    eRecordset = cmdSend.Execute()
                    If eRecordset.EOF = False Then
                        ' LoadGridViews runs before any mail is sent, because MailMessenger
                        ' renders panEmailMsg, and therefore any grids inside it, exactly as they
                        ' are at call time.
                        LoadGridViews()
                        vEmpName = Trim(eRecordset.Fields("Employee").Value)
                        vEmpEmail = Trim(eRecordset.Fields("EmailAdd").Value)
                        vOfficerName = GetOfficerName(eRecordset.Fields("Officer").Value)
                        vOfficerName2 = GetOfficerName(eRecordset.Fields("Officer2").Value)
                        vOfficerEmail = eRecordset.Fields("OfficerEmail").Value
                        vOfficerEmail2 = eRecordset.Fields("OfficerEmail2").Value

                        vSubject = "APPLICATION STATUS OF " & vEmpName
                        lblAddress.Text = "Dear " & vEmpName & ","
                        lblBody.Text = "Your leave application has been tagged as <span style='font-family: Calibri; font-size: 11pt; font-weight:bold'>" & Trim(cmbHRStatus.SelectedItem.Text.ToUpper) & "</span> by HRDAO. Details are as follows:"
                        vSendTo = vEmpEmail
                        ' The second paragraph appears only when the status list's SelectedIndex
                        ' is 2, and the employee receives its own wording. The body and paragraph
                        ' labels are rewritten before the officer mails, so the employee mail must
                        ' be sent first.
                        lblSecondParagraph.Text = IIf(cmbHRStatus.SelectedIndex = 2, "To close this ticket, please submit the lacking requirements to your Immediate Officer.", "")
                        MailMessenger(vSubject, vSendTo)
                        lblSecondParagraph.Text = IIf(cmbHRStatus.SelectedIndex = 2, "To close this ticket, please communicate compliance or action to HRDAO thru email at <a href='mailto:hrd@hr-office.example'>hrd@hr-office.example</a>.", "")
                        lblBody.Text = "The leave application of " & vEmpName & " has been tagged as <span style='font-family: Calibri; font-size: 11pt; font-weight:bold'>" & Trim(cmbHRStatus.SelectedItem.Text.ToUpper) & "</span> by HRDAO. Details are as follows:"


                        ' Each officer mail is sent only when both the name and the email are
                        ' non-empty. GetOfficerName returns an empty string for an unknown
                        ' biocode, which skips that officer.
                        If vOfficerEmail <> "" And vOfficerName <> "" Then
                            lblAddress.Text = "Dear " & vOfficerName & ","
                            vSendTo = vOfficerEmail
                            MailMessenger(vSubject, vSendTo)
                        End If

                        If vOfficerEmail2 <> "" And vOfficerName2 <> "" Then
                            lblAddress.Text = "Dear " & vOfficerName2 & ","
                            vSendTo = vOfficerEmail2
                            MailMessenger(vSubject, vSendTo)
                        End If

                    End If
                    eRecordset.Close()
                    SendAlert("Success", "Leave has been processed and sent.", "success")
                Else
                    SendAlert("Success", "Leave has been processed.", "success")
                End If

                ' The form is reset only after a successful update, so that on failure the user's
                ' entries stay in place for correction.
                GetNotifications()
                LoadGrid()
                cmbHRStatus.SelectedIndex = -1
                txtHRRemarks.Text = ""
            Else
                ClientScript.RegisterStartupScript(Me.GetType(), "modDetailsFiledLeave", "<script> $('#modDetailsFiledLeave').modal('show');</script>")
            End If
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Looks up an employee name for a biocode through sp_GetEmployeeInfo. It returns an empty
    ''' string without querying when the biocode is empty, and also when the lookup returns no rows.
    ''' </summary>
    Protected Function GetOfficerName(ByVal Officer As String) As String
        Dim OfficerName As String = ""
        If Officer <> String.Empty Then
            Dim strOfficerName As String = Nothing

            Dim eRecordset = New ADODB.Recordset
            Dim cmdInfo As New ADODB.Command
            cmdInfo.ActiveConnection = dbConn
            cmdInfo.CommandText = "EXEC [sp_GetEmployeeInfo] ?"
            cmdInfo.Parameters.Append(cmdInfo.CreateParameter("@pBiocode", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Officer))
            eRecordset = cmdInfo.Execute()
            If eRecordset.EOF = True Then
                eRecordset.Close()
                Return ""
            Else
                strOfficerName = eRecordset.Fields("EmpName").Value
                eRecordset.Close()
                Return strOfficerName
            End If
        End If
        Return OfficerName
    End Function
    ''' <summary>
    ''' Left empty so that MailMessenger can call RenderControl on the panel without ASP.NET raising
    ''' its check that server controls must sit inside a server form.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub
    ''' <summary>
    ''' Renders panEmailMsg to an HTML string, appends Session SystemSignature and sends the result
    ''' as a single high-priority message. The sender, credentials, server and ports all come from
    ''' Session. A blank recipient skips sending entirely.
    ''' </summary>
    Private Sub MailMessenger(ByVal gEmailSubj As String, ByVal SendToEmail As String)
        Dim sb As New StringBuilder()
        Dim sw As New StringWriter(sb)
        Dim htw As New HtmlTextWriter(sw)

        With panEmailMsg
            ' Removing the display style makes the panel render visibly in the email body, even if
            ' it is hidden on the page.
            .Style.Remove("display")
            .RenderControl(htw)
        End With
        Dim emailbody As String = sw.ToString()

        If Trim(SendToEmail & "") <> "" Then
            Dim objNetworkCredential As NetworkCredential
            Dim mailMsg As New MailMessage()
            mailMsg.IsBodyHtml = True
            mailMsg.Subject = gEmailSubj
            mailMsg.Body = emailbody & Session("SystemSignature")
            mailMsg.From = New MailAddress(Session("MailFrom").ToString())

            mailMsg.IsBodyHtml = True
            mailMsg.Priority = MailPriority.High
            mailMsg.[To].Add(SendToEmail)
            objNetworkCredential = New NetworkCredential()
            objNetworkCredential.UserName = Session("MailFrom").ToString()
            objNetworkCredential.Password = Session("MailPass").ToString()
            'Create a new instance of System.Net.Mail.SMTPClient
            Dim objSmtpClient As SmtpClient

            Dim MailsPorts() As String

            ' MailPorts is a semicolon-separated list that is tried in order. For example,
            ' "587;25" tries port 587 and falls back to 25 only if the send throws. Empty entries
            ' such as the one after "25;" are skipped. Val turns a non-numeric entry into port 0.
            MailsPorts = Session("MailPorts").ToString.Split(Convert.ToChar(";"))

            Dim vMailPort As String = Nothing
            Dim i As Integer

            objSmtpClient = New SmtpClient(Session("EmailSVR").ToString())
            objSmtpClient.UseDefaultCredentials = False
            objSmtpClient.Credentials = objNetworkCredential
            objSmtpClient.DeliveryMethod = SmtpDeliveryMethod.Network
            For i = 0 To UBound(MailsPorts)
                vMailPort = MailsPorts(i)
                If Trim(vMailPort) <> "" Then
                    Try
                        objSmtpClient.Port = Val(vMailPort)

                        AddHandler objSmtpClient.SendCompleted, AddressOf sendMail_SendCompleted

                        ' Send is synchronous. A success reaches Exit For and stops the loop. A
                        ' failure is passed to CatchErrors, and the loop continues with the next
                        ' port, so if every port fails, no exception reaches the caller.
                        objSmtpClient.Send(mailMsg)

                    Catch ex As Exception
                        CatchErrors()
                        Continue For
                    End Try
                    Exit For
                End If
            Next
            objSmtpClient.Dispose()
            mailMsg.Dispose()
        End If
    End Sub

    Protected Sub grdRemainingBalance_DataBound(sender As Object, e As EventArgs) Handles grdRemainingBalance.DataBound
    End Sub
    ''' <summary>
    ''' The header row is bound before any data row. It computes column indices and visibility flags
    ''' into page fields, and the later data rows reuse those fields, so header and data cells hide
    ''' and show in step.
    ''' </summary>
    Protected Sub grdRemainingBalance_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grdRemainingBalance.RowDataBound
        Dim row As GridViewRow = e.Row

        If (row.RowType = DataControlRowType.Header) Then
            ' Each index is found by header text. A header that is absent resolves to column 0, so
            ' that column receives the corresponding visibility and width settings.
            pRemainingVL = GetConstant("VL", e)
            pRemainingSL = GetConstant("SL", e)
            pRemainingML = GetConstant("ML", e)
            pRemainingPL = GetConstant("PL", e)
            pRemainingSPL = GetConstant("SPL", e)
            pRemainingEMLL = GetConstant("EMLL", e)
            pRemainingMCW = GetConstant("MCW", e)

            ' Each flag is simply whether MainDetails contains the header text in upper case. For
            ' example, a VL header shows only if MainDetails contains "VL".
            RemainingVL = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingVL).Text.ToUpper)) = False, False, True)
            RemainingSL = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingSL).Text.ToUpper)) = False, False, True)
            RemainingML = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingML).Text.ToUpper)) = False, False, True)
            RemainingPL = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingPL).Text.ToUpper)) = False, False, True)
            RemainingSPL = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingSPL).Text.ToUpper)) = False, False, True)
            RemainingEMLL = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingEMLL).Text.ToUpper)) = False, False, True)
            RemainingMCW = IIf(MainDetails.Contains(Trim(row.Cells.Item(pRemainingMCW).Text.ToUpper)) = False, False, True)

        End If

        If (row.RowType = DataControlRowType.Header) Or (row.RowType = DataControlRowType.DataRow) Then
            row.Cells.Item(pRemainingVL).Visible = RemainingVL
            row.Cells.Item(pRemainingSL).Visible = RemainingSL
            row.Cells.Item(pRemainingML).Visible = RemainingML
            row.Cells.Item(pRemainingPL).Visible = RemainingPL
            row.Cells.Item(pRemainingSPL).Visible = RemainingSPL
            row.Cells.Item(pRemainingEMLL).Visible = RemainingEMLL
            row.Cells.Item(pRemainingMCW).Visible = RemainingMCW

            ' All seven balance columns are given the same width of 60, whether or not they are
            ' visible.
            row.Cells.Item(pRemainingVL).Width = 60
            row.Cells.Item(pRemainingSL).Width = 60
            row.Cells.Item(pRemainingML).Width = 60
            row.Cells.Item(pRemainingPL).Width = 60
            row.Cells.Item(pRemainingSPL).Width = 60
            row.Cells.Item(pRemainingEMLL).Width = 60
            row.Cells.Item(pRemainingMCW).Width = 60


        End If
    End Sub
End Class
