' Drives the leave list grid and its modals: selecting a row fills a details modal, deleting a row
' opens a cancellation prompt, sorting reloads the grid, and sending saves the leave and emails
' notices. Row selection puts the row's ID, status and filed date into Session and ViewState, and
' LoadDetails reads them back to query stored procedures through the shared dbConn, plus a
' separate SqlClient connection for attachments. btnSend_Click relies on ViewState("Mode") and
' ViewState("pRowID") from earlier postbacks to pick its query and wording. It then has
' MailMessenger render panEmailMsg to HTML once per recipient, changing lblAddress and lblBody
' between calls.
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class eLeave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Nothing is deleted here. It stores mode "delete" and the row's ID in ViewState so a later
    ''' btnSend_Click knows which leave it is cancelling, then asks the browser to open the
    ''' cancellation modal.
    ''' </summary>
    Protected Sub grdLeave_RowDeleting(sender As Object, e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdLeave.RowDeleting
        Try
            Call InitObjs()
            Call LoadGrid(True)
            ViewState("Mode") = "delete"
            ViewState("pEdit") = "1"
            ' CInt throws on non-numeric cell text; CatchErrors then handles it and the modal
            ' script is never registered.
            ViewState("pRowID") = CInt(grdLeave.Rows(e.RowIndex).Cells(gID).Text)
            ViewState("LeaveH") = True
            ViewState("CancelHeader") = True
            lblCancelRemarks.Visible = False
            txtCancelRemarks.Text = ""
            txtCancelRemarks.Focus()
            lblCancelMsg.Text = "Cancel selected leave?"

            ' Startup scripts run once the page loads in the browser, so the jQuery/Bootstrap
            ' modal call fires after the postback response renders.
            ClientScript.RegisterStartupScript(Me.GetType(), "ShowCancellationForm", "<script> $('#modalCancel').modal('show');</script>")

        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub

    Protected Sub grdLeave_RowUpdating(sender As Object, e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grdLeave.RowUpdating
        Try

        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub

    Protected Sub grdLeave_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grdLeave.SelectedIndexChanged
        Try
            If grdLeave.SelectedRow IsNot Nothing Then
                Dim row As GridViewRow = grdLeave.SelectedRow

                ' Status goes into Session because LoadDetails both displays it and uses it to
                ' decide whether cancelling is still allowed.
                Session("LeaveStatus") = row.Cells(gStatus).Text
                ViewState("pRowID") = row.Cells(gID).Text
                ' Substring throws if the date text is shorter than 10. LoadDetails is
                ' then skipped and the error goes to CatchErrors.
                ViewState("DateFiled") = row.Cells(gDateFiled).Text.Substring(0, 10)
                ' LoadDetails takes the header ID from Session, not from the row, so this must be
                ' set before the call below.
                Session("intLeaveHID") = row.Cells(gID).Text
                LoadDetails()
                ' The full cell text is shown here, while DateFiled keeps only the first 10
                ' characters; for example, a 16-character cell is stored cut to 10.
                lblDateFiled.Text = "Date Filed : " + row.Cells(gDateFiled).Text

                'disable sending email to supervisor if hr admin
                dvRemarksIO.Visible = (Session("Biocode") <> "00085")
                ' Both remark panels are hidden only when Biocode equals this exact string; the
                ' comparison is textual, so a value without the leading zeros does not match.
                dvRemarksManager.Visible = (Session("Biocode") <> "00085")
                ClientScript.RegisterStartupScript(Me.GetType(), "modDetailsFiledLeave", "<script> $('#modDetailsFiledLeave').modal('show');</script>")
            End If
        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Loads one leave header's details into the modal: day rows from dbConn, attachments through
    ''' SqlClient, signature images from disk, and the cancellation cut-off flags. CommitTrans is
    ''' reached only when every step succeeds; any exception jumps to CatchErrors instead.
    ''' </summary>
    Protected Sub LoadDetails()
        Try
            dbConn.BeginTrans()
            Dim sSQL As String
            Dim da As SqlClient.SqlDataAdapter
            Dim cmdLeave As SqlClient.SqlCommand
            Dim cnLeave As SqlClient.SqlConnection
            ' This connection is used only by the data adapter below. Its password comes from
            ' Session("eLeave"), so it fails once the session no longer holds that value.
            cnLeave = New SqlClient.SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)

            ' Quotes in EmpCode are doubled for the SQL literal; CInt throws if
            ' Session("intLeaveHID") is not numeric.
            sSQL = "EXEC sp_LeaveD_Display '" & Replace(Session("EmpCode") & "", "'", "''") & "', 1, " & CInt(Session("intLeaveHID")).ToString() & ""
            Dim rsR As ADODB.Recordset = dbConn.Execute(sSQL)
            lblFiledStatus.Text = Session("LeaveStatus")
            ' The first row gives the start date and days consumed; after MoveLast, the last row
            ' gives the end date and the remaining fields. For rows dated D1, D2 and D3, From is
            ' D1 and To is D3. An empty result throws on the first Fields access.
            txtFiledDateFrom.Text = rsR.Fields("Date").Value
            txtFiledDays.Text = rsR.Fields("LeaveConsumed").Value
            rsR.MoveLast()
            txtFiledDateTo.Text = rsR.Fields("Date").Value
            txtFiledLeaveType.Text = rsR.Fields("Leave").Value
            txtFiledAuthorize.Text = rsR.Fields("Authorize").Value
            txtFiledTime.Text = rsR.Fields("Time").Value
            txtFiledReason.Text = rsR.Fields("Reason").Value

            txtFiledEmployee.Text = rsR.Fields("Employee Remarks").Value

            ' IIf evaluates the field as a Boolean, so a Null ChargeToVL throws and the rest of
            ' the load is skipped.
            txtChargeToVL.Text = IIf(rsR.Fields("ChargeToVL").Value, "Yes", "No")
            ' Trimming and upper-casing let " el " match. Only EL and UT show the charge-to-VL
            ' field.
            Select Case (Trim(txtFiledLeaveType.Text)).ToUpper
                Case "EL", "UT"
                    dvFiledChargeToVL.Visible = True
                Case Else
                    dvFiledChargeToVL.Visible = False
            End Select

            ' Assigning a missing or Null Supervisor Remarks throws; the inner Try hides just that
            ' panel instead of aborting the whole load.
            Try
                txtFiledSupervisor.Text = rsR.Fields("Supervisor Remarks").Value
                dvfileSupervisor.Attributes.Add("class", "col-md-12")
                dvfileSupervisor.Visible = True
            Catch ex As Exception
                dvfileSupervisor.Visible = False
            End Try
            ' Unlike the supervisor field, a Null here is not caught locally and ends the load.
            txtFiledManager.Text = rsR.Fields("Manager Remarks").Value
            ' Attachments are found by Biocode and the From/To dates shown above, not by the leave
            ' ID, so both date boxes must already be filled.
            sSQL = "EXEC [sp_UploadFiles] '" & Replace(Session("Biocode") & "", "'", "''") & "', '', 0, '" & Replace(txtFiledDateFrom.Text, "'", "''") & "', '" & Replace(txtFiledDateTo.Text, "'", "''") & "'"
            cmdLeave = New SqlClient.SqlCommand()
            da = New SqlClient.SqlDataAdapter()
            Dim DS As New DataSet()
            With cmdLeave
                .CommandText = sSQL
                .CommandType = CommandType.Text
                .Connection = cnLeave
            End With
            da.SelectCommand = cmdLeave
            ' Fill opens the closed cnLeave itself and closes it again afterwards.
            da.Fill(DS)
            With grdDetailsFiledLeave2
                .DataSource = Nothing
                .DataSource = DS
                .DataBind()
            End With
            ' The attachment section appears only when the procedure returned at least one row.
            If grdDetailsFiledLeave2.Rows.Count > 0 Then
                dvattachments.Style.Add("display", "inline")
            Else
                dvattachments.Style.Add("display", "none")
            End If

            ' Any failure in the signature block is swallowed, leaving those panels as they were,
            ' and loading continues with the cut-off check.
            Try
                Dim rsRSign As ADODB.Recordset = dbConn.Execute("EXEC sp_SignaturesName_Display '" & Replace(Trim(Session("Biocode")) & "", "'", "''") & "'")
                Dim pathFiller As String
                Dim pathApproval As String

                If Not rsRSign.EOF Then
                    ' Each signature is a PNG named by the leave header ID. The disk path under
                    ' SystemDirectory and the image URL use the same subfolder and file name, so
                    ' both must refer to the same file.
                    pathFiller = SystemDirectory & "\Filling\" & Session("intLeaveHID") & ".png"
                    If CheckExistSignature(pathFiller) Then
                        lblFillerSignatures.Text = rsRSign.Fields("Filler").Value

                        ImgSignatureFiller.ImageUrl = "~/images/Signature/Filling/" & Session("intLeaveHID") & ".png"
                        dvFillerSignatures.Visible = True
                    Else
                        dvFillerSignatures.Visible = False
                    End If

                    Dim pathEndorser As String = SystemDirectory & "\Endorsement\" & Session("intLeaveHID") & ".png"
                    If CheckExistSignature(pathEndorser) Then
                        lblEndorserSignatures.Text = rsRSign.Fields("Endorser").Value

                        ImgSignatureEndorsed.ImageUrl = "~/images/Signature/Endorsement/" & Session("intLeaveHID") & ".png"
                        dvEndorserSignatures.Visible = True
                    Else
                        dvEndorserSignatures.Visible = False
                    End If

                    pathApproval = SystemDirectory & "\Approval\" & Session("intLeaveHID") & ".png"
                    If CheckExistSignature(pathApproval) Then
                        lblApproverSignatures.Text = rsRSign.Fields("Approver").Value

                        ImgSignatureApproved.ImageUrl = "~/images/Signature/Approval/" & Session("intLeaveHID") & ".png"
                        dvApprovedSignatures.Visible = True
                    Else
                        dvApprovedSignatures.Visible = False
                    End If
                End If
                ' The signature recordset is closed only when nothing above it threw.
                rsRSign.Close()

            Catch ex As Exception

            End Try

            ' Cancelled leaves always have the cancel link disabled. Otherwise the cut-off
            ' procedure's MsgDisplay and BtnDisplay flags drive the message and the link directly.
            If Session("LeaveStatus") = "Cancelled" Then
                LinkCancel.Enabled = False
                lblerrCancellation.Visible = False
            Else
                'check pag pwede pa macancel
                sSQL = "EXEC sp_CutOff_LeaveCancellation '" & Replace(Session("intLeaveHID") & "", "'", "''") & "'"
                ' The details recordset is closed before rsR is reused; the close after this block
                ' then closes whichever recordset rsR holds.
                rsR.Close()
                rsR = dbConn.Execute(sSQL)
                If Not rsR.EOF Then
                    lblerrCancellation.Visible = rsR.Fields("MsgDisplay").Value
                    LinkCancel.Enabled = rsR.Fields("BtnDisplay").Value
                End If
            End If
            rsR.Close()
            dbConn.CommitTrans()


        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Returns File.Exists as is, which is False for an empty path or one the process cannot
    ''' access.
    ''' </summary>
    Protected Function CheckExistSignature(ByVal Path As String) As Boolean
        If System.IO.File.Exists(Path) Then
            CheckExistSignature = True
        Else
            CheckExistSignature = False
        End If
    End Function
    ''' <summary>
    ''' Returns the index of the header cell whose trimmed, upper-cased text equals HeaderName,
    ''' scanning from cell 4. If "Status" is in cell 6, GetConstant("status", e) returns 6.
    ''' Non-header rows, cells 0–3 and no match all return the Integer default of 0.
    ''' </summary>
    Protected Function GetConstant(ByVal HeaderName As String, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) As Integer
        Try
            Dim row As GridViewRow = e.Row
            Dim i As Integer
            If row.RowType = DataControlRowType.Header Then
                For i = 4 To e.Row.Cells.Count - 1 Step 1
                    If (Trim(HeaderName.ToUpper) = Trim(row.Cells(i).Text.ToUpper)) Then
                        GetConstant = i
                        Exit Function
                    End If
                Next
            End If
        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Function
    ''' <summary>
    ''' The direction flips on every sort, even when the column changes: two clicks on any column
    ''' give the opposite order, then the original. Brackets let expressions with spaces, such as
    ''' "[Date Filed]", be used as column names.
    ''' </summary>
    Protected Sub grdLeave_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdLeave.Sorting
        Try
            Dim SortExpr As String = "[" & e.SortExpression & "]"
            Session("SortExpr") = e.SortExpression
            ViewState("SortExpression") = SortExpr
            If GridViewSortDirection = SortDirection.Ascending Then
                GridViewSortDirection = SortDirection.Descending
            Else
                GridViewSortDirection = SortDirection.Ascending
            End If
            Call LoadGrid(False)

        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub


    Protected Sub btnConfirmDelete_Click(sender As Object, e As EventArgs) Handles btnConfirmDelete.Click
        Try

        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Clearing Mode keeps a later btnSend_Click from treating the leave as a cancellation.
    ''' </summary>
    Protected Sub btnCancelDelete_Click(sender As Object, e As EventArgs) Handles btnCancelDelete.Click
        Try
            ViewState("Mode") = ""
            ClientScript.RegisterStartupScript(Me.GetType(), "ShowDelete", "<script> $('#modalDelete').modal('show');</script>")
        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' The empty override stops the page from throwing when MailMessenger calls RenderControl on
    ''' panEmailMsg outside the normal form render.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub

    ''' <summary>
    ''' Returns the EmpName for an officer code, or "" when the code is empty or the procedure
    ''' returns no row.
    ''' </summary>
    Protected Function GetOfficerName(ByVal Officer As String) As String
        Dim OffName As String = ""
        If Officer <> String.Empty Then
            'GetEmployeeInfo
            Dim rsemp As String = Nothing
            Dim rsR As New ADODB.Recordset
            Dim sSQL As String = "EXEC [sp_GetEmployeeInfo] '" + Replace(Officer, "'", "''") + "'"
            rsR = dbConn.Execute(sSQL)
            If rsR.EOF Then
                rsR.Close()
                OffName = ""
            Else
                rsemp = rsR.Fields("EmpName").Value
                rsR.Close()
                OffName = rsemp
            End If
        End If
        Return OffName
    End Function
    Protected Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        Try
            If SaveRecord() Then
                Dim gApprover As String = ""
                Dim gApprover2 As String = ""
                Dim gApproverMail As String = ""
                Dim gApproverMail2 As String = ""
                Dim gEmailSubj As String
                btnSend.Visible = False
                btnCancelEmail.Visible = False
                lblReminder.Visible = False
                lblAddress.Visible = True
                lblBody.Visible = True
                lblEName.Visible = False
                ' Any mode other than "DtaEntry" passes only the row ID, e.g. pRowID 42 gives
                ' "EXEC sp_SendPanelToEmail 42". "DtaEntry" instead passes 0, 0 and the quoted
                ' Biocode.
                Dim sSQL As String = "EXEC sp_SendPanelToEmail " & If(Me.ViewState("Mode") <> "DtaEntry", CInt(Me.ViewState("pRowID")).ToString(), "0, 0, '" & Replace(Session("Biocode") & "", "'", "''") & "'") & ""
                Dim rsR As ADODB.Recordset = dbConn.Execute(sSQL)
                If rsR.EOF Then
                    SendAlert("Error", "Leave Application not found.", "warning")
                    Exit Sub
                End If
                gEmpName = Trim(rsR.Fields("Employee").Value)
                Dim gEmailfrom As String = Trim(rsR.Fields("EmailAdd").Value)
                gApprover = GetOfficerName(rsR.Fields("Officer").Value)
                gApprover2 = GetOfficerName(rsR.Fields("Officer2").Value)
                gApproverMail = rsR.Fields("OfficerEmail").Value
                gApproverMail2 = rsR.Fields("OfficerEmail2").Value
                Dim gHRmanager = Session("HRMgr").ToString()
                Dim gHRMail = Session("HRStaff").ToString()
                gEmailSubj = ""
                ' This first set of subject and body texts is for the employee's own copy.
                ' ShiftMode is tested as a Boolean, so an unset value counts as False.
                If Me.ViewState("Mode") = "delete" Then
                    gEmailSubj = "CANCELLATION OF YOUR APPLICATION LEAVE"
                    lblBody.Text = "This leave application was CANCELLED and will be sent to your immediate superior. Details are as follows;"
                ElseIf Me.ViewState("Mode") = "DtaEntry" Then
                    gEmailSubj = "YOUR APPLICATION LEAVE"
                    lblBody.Text = "Your leave application with the details below was sent to your immediate officer for endorsement/approval. "
                ElseIf Me.ViewState("ShiftMode") Then
                    gEmailSubj = "MODIFICATION OF YOUR APPLICATION LEAVE"
                    lblBody.Text = "Your leave application with details below was sent to your immediate superior for re-approval/re-endorsement."
                Else
                    gEmailSubj = "APPLICATION LEAVE FROM " & gEmpName
                End If

                'disable sending email to supervisor if hr admin
                If Session("Biocode") = "00085" Then
                    ' For this Biocode, the employee wording replaces whatever the mode chose
                    ' above.
                    gEmailSubj = "YOUR APPLICATION LEAVE"
                    lblBody.Text = "Your leave application with the details below was saved successfully. "
                End If
                DisplayLeaveBalance()

                ' MailMessenger renders the panel at call time, so the address and body labels
                ' must be set before each call.
                lblAddress.Text = "Dear " & Session("EmpName") & ", "

                'Sending of Email to Staff
                MailMessenger(gEmailSubj, gEmailfrom, True)

                ' lblReminder is hidden while the mails render, so this text is only for the page
                ' shown after sending.
                If Session("amend") = 1 Then
                    lblReminder.Text = "Your AMENDED leave application with details below was sent to your immediate manager for re-approval/re-endorsement."
                Else
                    lblReminder.Text = "Your leave application with the details below was sent to your Immediate Officer for endorsement and/or approval."
                End If
                ' The second set of wording is for the approver's mail. When no branch matches,
                ' the subject from the first set is reused.
                If Me.ViewState("Mode") = "delete" Then
                    lblReminder.Text = "Your leave application with the details below was CANCELLED."
                    lblBody.Text = "This leave application was CANCELLED by your staff. Details are as follows;"
                    gEmailSubj = "CANCELLATION OF APPLICATION LEAVE FROM " & gEmpName
                ElseIf Me.ViewState("Mode") = "DtaEntry" Then
                    lblBody.Text = "This leave application is waiting for your endorsement or approval. Details are as follows;"
                    gEmailSubj = "APPLICATION LEAVE FROM " & gEmpName
                ElseIf Me.ViewState("ShiftMode") Then
                    lblBody.Text = "This leave application is waiting for your endorsement and/or approval. Details are as follows;"
                    gEmailSubj = "MODIFICATION OF APPLICATION LEAVE FROM " & gEmpName
                End If

                ' The approver is mailed only when both the looked-up name and the address are
                ' non-empty.
                If gApprover <> "" And gApproverMail <> "" Then
                    lblAddress.Text = "Dear " & gApprover & ", "
                    MailMessenger(gEmailSubj, gApproverMail, False)
                End If


                ' For this Biocode, a copy also goes to the HR staff address in Session, but only
                ' when that address is non-empty.
                If Session("Biocode") = "00085" Then
                    If Session("HRStaff") <> "" Then

                        lblAddress.Text = "Dear " & Session("HRStaffName") & ","
                        lblBody.Text = "The leave application of " & gEmpName & " with the details below was saved successfully."
                        MailMessenger(gEmailSubj, Session("HRStaff"), False)
                    End If
                End If


                ' Restores the visibility that was changed for rendering the mails, so the page
                ' shows the reminder and the buttons again.
                lblReminder.Visible = True
                lblBody.Visible = False
                btnSend.Visible = True
                btnCancelEmail.Visible = True
                lblReminder.Visible = True
                lblAddress.Visible = False
                lblBody.Visible = False
                rsR.Close()
                ' Clearing Mode stops a repeated send from reusing the cancellation or data-entry
                ' wording.
                Me.ViewState("Mode") = ""
                Session("result") = "success"
                Call LoadGrid(False)
                Call InitObjs()
                rsR = Nothing
                panEmailMsg.Style.Add("display", "none")

                dvSignature.Style.Add("display", "inline")
                lblErrHeader.Text = "Result"
                AddFile.Value = 0

                ' The message depends on the raising button's ClientID; CType throws if sender is
                ' not a Button.
                SendAlert("Success", IIf(CType(sender, Button).ClientID = "btnCancelLeave", "Your filed leave has been cancelled.", "Your leave has been successfully filed and awaiting approval."), "success")
            Else
                ' When SaveRecord returns False, the file-leave modal is reopened so the user can
                ' correct the entry.
                ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
            End If
        Catch ex As Exception
            Call CatchErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Renders panEmailMsg with the current label text to HTML, appends the session signature, and
    ''' tries each port in Session("MailPorts") until one Send succeeds.
    ''' </summary>
    Private Sub MailMessenger(ByVal gEmailSubj As String, ByVal SendToEmail As String, Optional isFiller As Boolean = False)
        Dim sb As New StringBuilder()
        Dim sw As New StringWriter(sb)
        Dim s As New HtmlTextWriter(sw)
        With panEmailMsg
            ' Removing display lets the panel render visibly in the mail. Clearing dvSignature's
            ' controls removes them for the rest of this request.
            .Style.Remove("display")
            dvSignature.Style.Add("display", "none")
            dvSignature.Controls.Clear()
            ' The leave balance goes only into non-filler mails; it is hidden again after
            ' rendering.
            If isFiller = False Then
                EmailLeaveBalance.Style.Add("display", "inline")
            End If

            .RenderControl(s)

            Dim sTextDetails As String = sw.ToString

            ' The panel is rendered even when the address is blank; only the sending is skipped.
            If Trim(SendToEmail) & "" <> "" Then
                Dim Mail As New System.Net.Mail.MailMessage
                Mail.IsBodyHtml = True
                Mail.Subject = gEmailSubj
                Mail.Body = sTextDetails & Session("SystemSignature")
                Mail.From = New System.Net.Mail.MailAddress(Session("MailFrom").ToString)
                Mail.IsBodyHtml = True
                Mail.Priority = System.Net.Mail.MailPriority.High
                Mail.To.Add(SendToEmail)

                Dim NetCred As New System.Net.NetworkCredential()
                NetCred.UserName = Session("MailFrom").ToString
                NetCred.Password = Session("MailPass").ToString
                Dim sendMail As System.Net.Mail.SmtpClient
                sendMail = New System.Net.Mail.SmtpClient(Session("EmailSVR").ToString)
                sendMail.UseDefaultCredentials = False
                sendMail.Credentials = NetCred
                sendMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                'ports assigned
                Dim ports As String = Session("MailPorts").ToString
                ' With "587;25", port 587 is tried first, and 25 only if that Send throws. Blank
                ' entries are skipped, and Val turns non-numeric text into 0.
                Dim token() As String = ports.Split(";")
                Dim thePort As String = Nothing
                For i = 0 To UBound(token)
                    thePort = token(i).ToString()
                    If Trim(thePort) <> "" Then
                        Try
                            sendMail.Port = Val(thePort)
                            AddHandler sendMail.SendCompleted, AddressOf sendMail_SendCompleted
                            sendMail.Send(Mail)
                            Exit For
                        Catch ex As Exception
                            ' A send failure with no Logged session redirects to login, which ends
                            ' the response; otherwise an alert is shown and the next port is
                            ' tried.
                            If Session("Logged") Is Nothing Then
                                Session("expired") = "1"
                                Response.Redirect("~/Login.aspx")
                            Else
                                SendAlert("Error", Err.Description, "warning")
                            End If
                        End Try
                    End If
                Next
                sendMail.Dispose()
                Mail.Dispose()
            End If
            EmailLeaveBalance.Style.Add("display", "none")
        End With
    End Sub

End Class
