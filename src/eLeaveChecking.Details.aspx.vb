' Shows an HR reviewer the full details of a leave request picked from the leave grid, and
' prepares the controls used to process it. The selection handler stores the picked row's key
' cells in session state and decides whether one or two authorization levels apply. It then fills
' the detail fields, attachments, leave codes, remaining credits and signature images from the
' database, using both an ADODB connection and SqlClient adapters, and opens a client-side modal.
' LoadGridViews builds a one-row summary from the controls the handler filled, so it needs the
' handler to have run first. DateFiled formats the filed range for that summary, and
' CheckExistSignature decides whether each signature image is shown.
Imports ADODB
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Drawing

Partial Public Class eLeaveChecking
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs when HR selects a leave row; the session values and the ViewState SuperiorLevel set
    ''' here drive both this handler and LoadGridViews.
    ''' </summary>
    Protected Sub grdLeave_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grdLeave.SelectedIndexChanged
        Try
            Dim row As System.Web.UI.WebControls.GridViewRow = grdLeave.Rows(grdLeave.SelectedRow.RowIndex)
            ' Appending an empty string after Trim keeps each stored session value a string, even
            ' for a blank cell.
            Session("intLeaveHID") = Trim(row.Cells(gRowID).Text) & ""
            Session("EmpBiocode") = Trim(row.Cells(gBiocode).Text) & ""
            Session("EmpCode") = Trim(row.Cells(gEmpCode).Text) & ""
            Session("DateFiled") = Trim(row.Cells(gDateFiled).Text) & ""
            Session("HRStatus") = Trim(row.Cells(gHRStatus).Text) & ""
            Session("HRStatusCode") = Trim(row.Cells(gHRStatusCode).Text) & ""

            Dim SQL As String
            Dim rs As ADODB.Recordset
            Dim WithSupervisor As Boolean

            ' Single quotes in the biocode are doubled so the value stays inside the SQL string
            ' literal.
            SQL = "SELECT * FROM [fn_CheckEmpWithSupervisor] ('" & Replace(Session("EmpBiocode"), "'", "''") & "')"

            rs = dbConn.Execute(SQL)

            ' If the function returns no row, Session("WithSupervisor") keeps its earlier value
            ' and SuperiorLevel is not set here, so the authorization block further down may take
            ' neither branch.
            If rs.EOF = False Then

                Session("WithSupervisor") = CBool(rs.Fields("WithSupervisor").Value)

                ' One level applies when the session endorsement setting is 1 or the employee has
                ' no supervisor; for example, endorsements 2 with a supervisor gives level 2.
                If Session("endorsements") = 1 Or Not Session("WithSupervisor") Then
                    Me.ViewState("SuperiorLevel") = 1
                Else
                    Me.ViewState("SuperiorLevel") = 2
                End If

            End If

            ' Val turns the stored header id into a number, so non-numeric text becomes 0; the
            ' authorization and leave-type dropdown values are passed as quoted filters.
            SQL = "EXEC sp_LeaveDetails_HRChecking '" & Replace(Session("EmpCode"), "'", "''") & "', " & Val(Session("intLeaveHID")) & ", '" & Replace(Trim(cmbAuthorization.SelectedValue), "'", "''") & "" & "', '" & Replace(Trim(cmbLeaveType.SelectedValue), "'", "''") & "" & "'"

            ' Used by the SqlDataAdapter calls below, and Fill opens and closes this connection
            ' itself.
            Dim cn As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName & "")

            rs.Close()
            rs = dbConn.Execute(SQL)

            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet
            Dim dt As New DataTable

            ' RowIndex keeps the leave header id; it names the signature files and becomes the
            ' constant column of the attachments table.
            RowIndex = Session("intLeaveHID")

            With cmd
                .CommandText = SQL
                .CommandType = Data.CommandType.Text
                .Connection = cn
            End With
            da.SelectCommand = cmd
            da.Fill(ds)

            ' The first record gives the start date and days consumed, and MoveLast then gives the
            ' end date and the remaining text fields, so the rows are read as a range from first
            ' to last.
            txtFiledDateFrom.Text = rs.Fields("Date").Value
            txtFiledDays.Text = rs.Fields("LeaveConsumed").Value

            rs.MoveLast()

            txtFiledDateTo.Text = rs.Fields("Date").Value
            txtFiledTime.Text = Trim(rs.Fields("Time").Value) & ""
            txtFiledReason.Text = Trim(rs.Fields("Reason").Value) & ""
            txtFiledEmployee.Text = Trim(rs.Fields("Employee Remarks").Value) & ""
            txtFiledLeaveType.Text = Trim(rs.Fields("Leave").Value) & ""
            txtFiledManager.Text = Trim(rs.Fields("Manager Remarks").Value) & ""

            lblDateFiled.Text = "Date Filed : " & Session("DateFiled")

            txtHRRemarks.Text = Trim(rs.Fields("HRRemarks").Value) & ""
            ' A ChargeToVL of zero shows "No"; any other value shows "Yes".
            txtChargeToVL.Text = IIf(rs.Fields("ChargeToVL").Value = 0, "No", "Yes")

            ' Reading a field the result does not contain throws, so the catch hides the
            ' supervisor block rather than failing the whole handler.
            Try
                txtFiledSupervisor.Text = Trim(rs.Fields("Supervisor Remarks").Value) & ""

                dvFiledAuthorized.Attributes.Add("class", "col-md-12")
                dvfileSupervisor.Visible = True
            Catch ex As Exception
                dvfileSupervisor.Visible = False
            End Try

            If Session("HRStatus") = "Processed" Then
                cmbHRStatus.Visible = False
                lblHRStatus.Visible = True
                txtHRRemarks.ReadOnly = True
                btnProceed.Visible = False
            Else
                ' For unprocessed requests, status code 1 selects list position 3 and any other
                ' code is used directly as the index; for example, code 2 selects index 2.
                cmbHRStatus.SelectedIndex = Trim(IIf(Session("HRStatusCode") = 1, 3, Session("HRStatusCode"))) & ""

                cmbHRStatus.Enabled = True
                cmbHRStatus.Visible = True
                lblHRStatus.Visible = False
                txtHRRemarks.ReadOnly = False
                btnProceed.Visible = True
            End If

            ' At level 1, the single Authorize value fills the first dropdown and the second is
            ' hidden. At level 2, Authorize goes to the second dropdown and Authorize2 goes to the
            ' first.
            If Me.ViewState("SuperiorLevel") = 1 Then
                drpfiledAuthorize.SelectedValue = Trim(rs.Fields("Authorize").Value) & ""

                drpfiledAuthorize2.Visible = False

                dvFiledAuthorized.Attributes.Add("class", "col-md-12")
            ElseIf Me.ViewState("SuperiorLevel") = 2 Then
                drpfiledAuthorize2.Visible = True

                dvFiledAuthorized.Attributes.Add("class", "col-md-12")
                txtFiledSupervisor.Text = Trim(rs.Fields("Supervisor Remarks").Value) & ""
                drpfiledAuthorize2.SelectedValue = Trim(rs.Fields("Authorize").Value) & ""
                drpfiledAuthorize.SelectedValue = Trim(rs.Fields("Authorize2").Value) & ""

            End If

            Dim LeaveType As String = Trim(txtFiledLeaveType.Text) & ""

            ' The charge-to-VL block shows only when the leave type text is exactly EL or UT.
            If LeaveType = "EL" Or LeaveType = "UT" Then
                dvFiledChargeToVL.Visible = True
            Else
                dvFiledChargeToVL.Visible = False
            End If

            ' Attachments are looked up by biocode and by the start and end dates just shown, so
            ' the date fields must be filled before this call.
            SQL = "EXEC [sp_UploadFiles] '" & Replace(Session("EmpBiocode"), "'", "''") & "', '', 0, '" & Replace(txtFiledDateFrom.Text, "'", "''") & "', '" & Replace(txtFiledDateTo.Text, "'", "''") & "'"

            dt = New DataTable

            With cmd
                .CommandText = SQL
                .CommandType = Data.CommandType.Text
                .Connection = cn
            End With
            da.SelectCommand = cmd
            da.Fill(dt)

            ' The third DataColumn argument is an expression, so a header id of 57 gives every
            ' attachment row the constant value 57 in RowIndex.
            dt.Columns.Add(New DataColumn("RowIndex", GetType(System.Int32), RowIndex))

            ' The attachment area is hidden when the procedure returns no files.
            If dt.Rows.Count > 0 Then
                dvattachments.Style.Add("display", "inline")
            Else
                dvattachments.Style.Add("display", "none")
            End If

            With grdLeaveDetails3
                .DataSource = Nothing
                .DataSource = dt
                .DataBind()
            End With

            ' Each leave code of the employee is appended to MainDetails; nothing here empties it
            ' first.
            SQL = "EXEC sp_GetLeaveCodes '" & Replace(Session("EmpCode"), "'", "''") & "'"

            rs.Close()
            rs = New ADODB.Recordset

            rs = dbConn.Execute(SQL)

            Do While rs.EOF = False
                MainDetails.Add(rs.Fields("LeaveCode").Value)
                rs.MoveNext()
            Loop

            rs.Close()
            rs = New ADODB.Recordset

            ds = New DataSet

            ' The same procedure runs through ADODB and through the adapter; only the adapter's
            ' DataSet feeds the remaining-balance grid.
            SQL = "EXEC sp_ListRemainingCredits_HR " & Val(Session("intLeaveHID"))

            rs = dbConn.Execute(SQL)

            With cmd
                .CommandText = SQL
                .CommandType = Data.CommandType.Text
                .Connection = cn
            End With
            da.SelectCommand = cmd
            da.Fill(ds)

            With grdRemainingBalance
                .DataSource = Nothing
                .DataSource = ds
                .DataBind()
            End With

            ' All signature controls are reset first, so images and names from a previously
            ' selected request do not stay on screen when this request lacks them.
            ImgSignatureFiller.ImageUrl = Nothing
            ImgSignatureEndorsed.ImageUrl = Nothing
            ImgSignatureApproved.ImageUrl = Nothing
            ImgSignatureFiller.Visible = False
            ImgSignatureEndorsed.Visible = False
            ImgSignatureApproved.Visible = False
            lblFillerSignatures.Visible = False
            lblEndorserSignatures.Visible = False
            lblApproverSignatures.Visible = False
            dvFillerSignatures.Visible = False
            dvEndorserSignatures.Visible = False
            dvApprovedSignatures.Visible = False

            ' The supervisor check is repeated to fill the local WithSupervisor, which only gates
            ' the endorsement signature below.
            SQL = "Select * FROM [fn_CheckEmpWithSupervisor] ('" & Replace(Session("EmpBiocode"), "'", "''") & "')"

            rs.Close()
            rs = dbConn.Execute(SQL)

            If rs.EOF = False Then

                WithSupervisor = CBool(rs.Fields("WithSupervisor").Value)

                SQL = "EXEC sp_SignaturesName_Display '" & Replace(Session("EmpBiocode"), "'", "''") & "'"

                rs.Close()
                rs = dbConn.Execute(SQL)

                If rs.EOF = False Then

                    ' Signature files are named by leave header id in the Filling, Endorsement and
                    ' Approval folders under SystemDirectory, and served from the matching
                    ' ~/images/Signature paths; for example, id 57 checks Filling\57.png.
                    If CheckExistSignature(SystemDirectory & "\Filling\" & RowIndex & ".png") = True Then
                        dvFillerSignatures.Visible = True
                        lblFillerSignatures.Visible = True
                        ImgSignatureFiller.Visible = True
                        lblFillerSignatures.Text = rs.Fields("Filler").Value
                        ImgSignatureFiller.ImageUrl = "~/images/Signature/Filling/" & RowIndex & ".png"
                    End If

                    If WithSupervisor AndAlso CheckExistSignature(SystemDirectory & "\Endorsement\" & RowIndex & ".png") = True Then

                        dvEndorserSignatures.Visible = True
                        lblEndorserSignatures.Visible = True
                        ImgSignatureEndorsed.Visible = True


                        lblEndorserSignatures.Text = rs.Fields("Endorser").Value
                        ImgSignatureEndorsed.ImageUrl = "~/images/Signature/Endorsement/" & RowIndex & ".png"

                    End If

                    If CheckExistSignature(SystemDirectory & "\Approval\" & RowIndex & ".png") = True Then
                        dvApprovedSignatures.Visible = True
                        lblApproverSignatures.Visible = True
                        ImgSignatureApproved.Visible = True
                        lblApproverSignatures.Text = rs.Fields("Approver").Value
                        ImgSignatureApproved.ImageUrl = "~/images/Signature/Approval/" & RowIndex & ".png"
                    End If

                End If
            End If
            rs.Close()

            lblerrHRRemarks.Visible = False
            lblerrHRStatus.Visible = False
            lblMsg.Visible = False
            ' Limits the HR remarks box to 300 characters in the browser.
            txtHRRemarks.Attributes.Add("maxlength", "300")

            ' The modal is registered last, so it opens only if every earlier step succeeded.
            ClientScript.RegisterStartupScript(Me.GetType(), "modDetailsFiledLeave", "<script> $('#modDetailsFiledLeave').modal('show');</script>")

        Catch ex As Exception
            ' On any exception the modal is never registered and CatchErrors handles the failure.
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-row table for grdLeaveApprove. Only Status comes from the query; every other
    ''' value is read from the detail controls the selection handler filled.
    ''' </summary>
    Protected Sub LoadGridViews()
        Dim dt As New DataTable
        Dim newRow As DataRow = Nothing
        Dim rs As ADODB.Recordset
        Dim SQL As String

        dt = New DataTable
        newRow = dt.NewRow()

        With dt  'CREATING COLUMNS
            .Columns.Add(New DataColumn("Status", GetType(System.String)))
            .Columns.Add(New DataColumn("Authorization", GetType(System.String)))
            .Columns.Add(New DataColumn("Date", GetType(System.String)))
            .Columns.Add(New DataColumn("Leave Type", GetType(System.String)))
            .Columns.Add(New DataColumn("From", GetType(System.String)))
            .Columns.Add(New DataColumn("To", GetType(System.String)))
            .Columns.Add(New DataColumn("No. of Days", GetType(System.String)))
            .Columns.Add(New DataColumn("Reason", GetType(System.String)))
            .Columns.Add(New DataColumn("Emp. Remarks", GetType(System.String)))

            ' With a supervisor and endorsements 1, only Supervisor Remarks is added; with a
            ' supervisor and any other setting, both remark columns are added; without a
            ' supervisor, only Manager Remarks is added. The row-filling code below must follow
            ' the same branches, because writing to a column that was not created throws.
            If Session("WithSupervisor") Then

                If Session("endorsements") = 1 Then

                    .Columns.Add(New DataColumn("Supervisor Remarks", GetType(System.String)))

                Else

                    .Columns.Add(New DataColumn("Supervisor Remarks", GetType(System.String)))

                    .Columns.Add(New DataColumn("Manager Remarks", GetType(System.String)))

                End If

            Else
                .Columns.Add(New DataColumn("Manager Remarks", GetType(System.String)))
            End If

            .Columns.Add(New DataColumn("HR Remarks", GetType(System.String)))

        End With

        SQL = ""

        rs = New ADODB.Recordset

        ' Val makes a non-numeric header id 0, and the ROWID filter limits the result to the one
        ' request.
        SQL = "SELECT * FROM [fn_ViewLeave]('" & Replace(Session("EmpCode"), "'", "''") & "') WHERE ROWID = " & Val(Session("intLeaveHID")) & ""

        rs = dbConn.Execute(SQL)

        ' When no row matches, the grid is not rebound and keeps its previous content.
        If rs.EOF = False Then
            newRow("Status") = Trim(rs.Fields("Status").Value) & ""
            newRow("Authorization") = drpfiledAuthorize.SelectedItem.Text
            newRow("Date") = DateFiled("")
            newRow("Leave Type") = Trim(txtFiledLeaveType.Text) & ""
            ' The time text is split on the hyphen; for example, "8:00 AM - 5:00 PM" gives From
            ' "8:00 AM" and To "5:00 PM". Text without a hyphen makes index 1 throw.
            newRow("From") = Trim(txtFiledTime.Text.Split("-").ToList(0)) & ""
            newRow("To") = Trim(txtFiledTime.Text.Split("-").ToList(1)) & ""
            newRow("No. of Days") = Trim(txtFiledDays.Text) & ""
            newRow("Reason") = Trim(txtFiledReason.Text) & ""
            newRow("Emp. Remarks") = Trim(txtFiledEmployee.Text) & ""
            If Session("WithSupervisor") Then

                If Session("endorsements") = 1 Then

                    newRow("Supervisor Remarks") = Trim(txtFiledSupervisor.Text) & ""

                Else

                    newRow("Supervisor Remarks") = Trim(txtFiledSupervisor.Text) & ""

                    newRow("Manager Remarks") = Trim(txtFiledManager.Text) & ""

                End If

            Else
                newRow("Manager Remarks") = Trim(txtFiledManager.Text) & ""
            End If

            newRow("HR Remarks") = Trim(txtHRRemarks.Text) & ""

            dt.Rows.Add(newRow)

            With grdLeaveApprove
                .Style.Remove("display")
                .DataSource = Nothing
                .DataSource = dt
                .DataBind()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Counts work days from the start date up to, but not including, the end date. A count of zero
    ''' returns only the start date; otherwise it returns "start to end". For example, Monday to
    ''' Wednesday with Monday and Tuesday in WorkDays counts 2 and returns the range, while a
    ''' same-day request counts 0.
    ''' </summary>
    Protected Function DateFiled(Optional Mode As String = "") As String
        Dim dtWorkDays As String = ""
        Dim NewStatusDateFrom As DateTime, NewStatusDateTo As DateTime
        Dim LeaveConsumed As Integer = 0

        ' Each date is parsed, formatted with the session date format and parsed again, so a
        ' format that Convert.ToDateTime cannot read back throws here.
        NewStatusDateFrom = Convert.ToDateTime(CDate(txtFiledDateFrom.Text).ToString(Session("dtFormat")))
        NewStatusDateTo = Convert.ToDateTime(CDate(txtFiledDateTo.Text).ToString(Session("dtFormat")))


        While NewStatusDateFrom < NewStatusDateTo
            ' WorkDays is matched against English day names from DayOfWeek.ToString, such as
            ' "Monday".
            If WorkDays.Contains(NewStatusDateFrom.DayOfWeek.ToString()) Then
                LeaveConsumed += 1
            End If
            NewStatusDateFrom = NewStatusDateFrom.AddDays(1)
        End While

        If LeaveConsumed = 0 Then
            dtWorkDays = CDate(txtFiledDateFrom.Text).ToString("MMM dd, yyyy")
        Else
            dtWorkDays = CDate(txtFiledDateFrom.Text).ToString("MMM dd, yyyy") + " to " + CDate(txtFiledDateTo.Text).ToString("MMM dd, yyyy")
        End If

        Return dtWorkDays
    End Function

    ''' <summary>
    ''' Returns the File.Exists result, which is also False for an invalid path or one the process
    ''' cannot check.
    ''' </summary>
    Protected Function CheckExistSignature(Path As String) As Boolean
        If File.Exists(Path) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
