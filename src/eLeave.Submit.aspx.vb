' Builds the confirmation preview of a leave request that goes to the employee's immediate
' superior, and writes a drawn signature to an image file. The submit handler validates the form,
' reloads the grid, fills the preview through SendPanelToEmail and then calls btnSend_Click
' directly, so the preview is always built before the send runs. SendPanelToEmail picks one of
' three layouts from ViewState: a shift (modification) with the old and new rows in two grids, a
' cancellation, or a new filing read from the form controls. DateFiled supplies the date text for
' the last two layouts. Page state is carried in ViewState and Session, such as ShiftMode, Mode,
' LeaveDate, pRowID and the date formats.
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.IO
Imports System.Threading
Imports System.Net.Mail
Imports System.Text
Imports System.Data.SqlClient

Partial Public Class eLeave
    Inherits System.Web.UI.Page


#Region "Variables"

#End Region

#Region "Controls"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Fills grdLeaveFiled with one leave row and sets the labels and buttons of the send panel.
    ''' The recordset is declared outside the Try so the Catch can close it if it is still open.
    ''' </summary>
    Private Sub SendPanelToEmail()
        Dim rs As ADODB.Recordset = Nothing

        Try
            Dim crRow As DataRow = Nothing
            Dim dt, dtTransfer As New DataTable
            Dim query As String
            Dim superiorName As String

            ' Single quotes in the session code are doubled so the value stays one literal inside
            ' the EXEC text. The first returned row supplies both the employee name and the
            ' superior's name.
            query = "EXEC sp_GetEmployeeInfo '" & Session("BioCode").ToString.Replace("'", "''") & "'"
            rs = dbConn.Execute(query)

            gEmpName = rs("EmpName").Value
            superiorName = rs("Superior Name").Value

            lblAddress.Text = "Dear " & Trim(superiorName) & ","
            lblReminder.Text = "The following message will be sent to your Immediate Superior. You may click <strong style='color: steelblue;'>Send</strong> to continue or <strong style='color: steelblue;'>Cancel</strong> to go back to the previous window."

            ' The shift and delete branches below overwrite this heading, so this text only
            ' remains for a new filing.
            If ViewState("ShiftMode") = True Then
                lblEName.Text = "<span style='font-weight: lighter;'> MODIFICATION OF YOUR LEAVE </span>"
            Else
                lblEName.Text = "<span style='font-weight: lighter;'> Your application leave</span>"
            End If
            lblEName.Visible = True

            ' Every branch below writes these seven column names. All columns are strings, so
            ' dates and times are stored already formatted.
            With dt
                .Columns.Add(New DataColumn("Date", GetType(String)))
                .Columns.Add(New DataColumn("Leave Type", GetType(String)))
                .Columns.Add(New DataColumn("From", GetType(String)))
                .Columns.Add(New DataColumn("To", GetType(String)))
                .Columns.Add(New DataColumn("No. of Days", GetType(String)))
                .Columns.Add(New DataColumn("Reason", GetType(String)))
                .Columns.Add(New DataColumn("Remarks", GetType(String)))
            End With

            ' The signature block starts visible and is hidden in the shift and delete branches,
            ' so only a new filing keeps it.
            dvSignature.Style.Add("display", "inline")

            ' ShiftMode is tested before Mode, so a shift whose Mode is "delete" still takes this
            ' branch.
            If ViewState("ShiftMode") Then
                lblTransferFrom.Visible = True
                lblTransferTo.Visible = True
                lblEName.Text = "<span style='font-weight: lighter;'> Modification of your leave</span>"

                ' Copied before any row is added, so dtTransfer gets the same columns and starts
                ' empty.
                dtTransfer = dt.Copy

                ' dt holds the leave on its current LeaveDate and dtTransfer holds the same leave
                ' on TransferDate, with every other field copied unchanged. LeaveTime must read
                ' "start-end". For example, "08:00 AM-05:00 PM" gives From "08:00 AM" and To
                ' "05:00 PM". Without a hyphen, index 1 throws and the Catch handles it.
                Dim cancelData As DataRow = dt.NewRow
                cancelData("Date") = CDate(ViewState("LeaveDate")).ToString(Session("dtFormat2").ToString)
                ' A non-zero result from checkLateFiling for the leave code and the formatted date
                ' appends " (Late Filing)" to the type.
                cancelData("Leave Type") = ViewState("LeaveCode") & IIf(checkLateFiling(Trim(ViewState("LeaveCode")) & "", CDate(ViewState("LeaveDate")).ToString(Session("dtFormat2").ToString), "") <> 0, " (Late Filing)", "")
                cancelData("From") = CStr(ViewState("LeaveTime")).Trim.Split("-")(0)
                cancelData("To") = CStr(ViewState("LeaveTime")).Trim.Split("-")(1)
                cancelData("No. of Days") = ViewState("LeaveDeduct")
                cancelData("Reason") = ViewState("LeaveReason")
                cancelData("Remarks") = ViewState("LeaveRemarks")

                dt.Rows.Add(cancelData)

                Dim transferData As DataRow = dtTransfer.NewRow
                transferData("Date") = CDate(ViewState("TransferDate")).ToString(Session("dtFormat2").ToString)
                transferData("Leave Type") = ViewState("LeaveCode") & IIf(checkLateFiling(Trim(ViewState("LeaveCode")) & "", CDate(ViewState("TransferDate")).ToString(Session("dtFormat2").ToString), "") <> 0, " (Late Filing)", "")
                transferData("From") = CStr(ViewState("LeaveTime")).Trim.Split("-")(0)
                transferData("To") = CStr(ViewState("LeaveTime")).Trim.Split("-")(1)
                transferData("No. of Days") = ViewState("LeaveDeduct")
                transferData("Reason") = ViewState("LeaveReason")
                transferData("Remarks") = ViewState("LeaveRemarks")

                dtTransfer.Rows.Add(transferData)


                ' Only the shift branch shows the second grid, which holds the new date.
                With grdLeaveFiled2
                    .Visible = True
                    .DataSource = Nothing
                    .DataSource = dtTransfer
                    .DataBind()
                End With

                dvSignature.Style.Add("display", "none")
            ElseIf ViewState("Mode") = "delete" Then

                lblTransferFrom.Visible = False
                lblTransferTo.Visible = False
                lblEName.Text = "<span style='font-weight: lighter;'> Cancellation of your leave</span>"

                ' When CancelHeader is set, the row is read back from the leave detail function by
                ' pRowID. Otherwise it is built from the single leave kept in ViewState.
                If ViewState("CancelHeader") Then
                    query = "SELECT * FROM [dbo].fn_ViewLeaveDetail () WHERE LeaveHID = " & CInt(ViewState("pRowID").ToString)
                    ' The employee recordset is closed before the variable is reused, so only one
                    ' recordset is open at a time.
                    rs.Close()
                    rs = dbConn.Execute(query)

                    ' If the header has no detail rows, dt stays empty and the grid binds with no
                    ' rows.
                    If Not rs.EOF Then
                        crRow = dt.NewRow
                        ' DateFiled("Delete") queries the same pRowID again and returns one date
                        ' or a first-to-last range. The day count comes from txtFiledDays, not
                        ' from the record.
                        crRow("Date") = DateFiled("Delete")
                        crRow("Leave Type") = rs.Fields("Leave").Value & IIf(checkLateFiling(Trim(rs.Fields("Leave").Value) & "", CDate(rs.Fields("Date").Value).ToString(Session("dtFormat2").ToString), "") <> 0, " (Late Filing)", "")
                        crRow("From") = CStr(rs.Fields("Time").Value).Trim.Split("-")(0)
                        crRow("To") = CStr(rs.Fields("Time").Value).Trim.Split("-")(1)
                        crRow("No. of Days") = txtFiledDays.Text
                        crRow("Reason") = rs.Fields("Reason").Value
                        crRow("Remarks") = txtCancelRemarks.Text

                        dt.Rows.Add(crRow)
                    End If
                Else
                    crRow = dt.NewRow
                    crRow("Date") = CDate(ViewState("LeaveDate")).ToString(Session("dtFormat2").ToString)
                    crRow("Leave Type") = ViewState("LeaveCode") & IIf(checkLateFiling(Trim(ViewState("LeaveCode")) & "", CDate(ViewState("LeaveDate")).ToString(Session("dtFormat2").ToString), "") <> 0, " (Late Filing)", "")
                    crRow("From") = CStr(ViewState("LeaveTime")).Trim.Split("-")(0)
                    crRow("To") = CStr(ViewState("LeaveTime")).Trim.Split("-")(1)
                    crRow("No. of Days") = ViewState("LeaveDeduct")
                    crRow("Reason") = ViewState("LeaveReason")
                    crRow("Remarks") = txtCancelRemarks.Text

                    dt.Rows.Add(crRow)
                End If

                ' The second grid is hidden and unbound so that no row left from an earlier shift
                ' preview is shown.
                With grdLeaveFiled2
                    .Visible = False
                    .DataSource = Nothing
                End With

                dvSignature.Style.Add("display", "none")

            Else

                lblTransferFrom.Visible = False
                lblTransferTo.Visible = False

                Dim fromDate As DateTime = Convert.ToDateTime(CDate(txtDateFrom.Text).ToString(Session("dtFormat")))
                Dim toDate As DateTime = Convert.ToDateTime(CDate(txtDateTo.Text).ToString(Session("dtFormat")))

                crRow = dt.NewRow
                crRow("Date") = DateFiled()
                ' For a new filing, late filing is judged on the end date of the range.
                crRow("Leave Type") = drpTypesOfLeaves.SelectedValue & IIf(checkLateFiling(Trim(drpTypesOfLeaves.Text) & "", CDate(txtDateTo.Text).ToString(Session("dtFormat2").ToString), "") <> 0, " (Late Filing)", "")


                ' The hour and minute texts are joined as "H:M", parsed, then reformatted as
                ' 12-hour time. For example, "13" and "30" give "01:30 PM".
                Dim FHour As String = drpFHours.SelectedItem.Text & ":" & drpFMinutes.SelectedItem.Text
                Dim THour As String = drpTHours.SelectedItem.Text & ":" & drpTMinutes.SelectedItem.Text

                crRow("From") = Convert.ToDateTime(FHour).ToString("hh:mm tt")
                crRow("To") = Convert.ToDateTime(THour).ToString("hh:mm tt")
                ' IIf evaluates both arguments, so both labels must parse as numbers. The consumed
                ' value is used when it is positive; for example, consumed 0 and deductible 1.5
                ' give 1.5.
                crRow("No. of Days") = IIf(CDbl(lblLeaveConsumed.Text) > 0, CDbl(lblLeaveConsumed.Text), CDbl(lblDeductible.Text))
                crRow("Reason") = drpReason.SelectedItem.Text
                ' Commas in the remarks are replaced with spaces before display.
                crRow("Remarks") = txtRemarks.Text.Replace(",", " ")

                dt.Rows.Add(crRow)

            End If

            With grdLeaveFiled
                .DataSource = Nothing
                .DataSource = dt
                .DataBind()
            End With

            Me.lblAddress.Visible = False
            Me.lblBody.Visible = False
            Me.btnSend.Visible = True
            Me.btnSend.Enabled = True
            Me.btnCancelEmail.Visible = True

            ' An amend flag of 1 sets the body text. For a plain cancellation, the delete text
            ' below replaces it.
            If Session("amend") = 1 Then
                lblBody.Text = "The following leave application was AMENDED and is waiting for your re-approval:"
            End If

            ' A shift whose Mode is "delete" changes only the reminder and keeps whatever body
            ' text was set above.
            If ViewState("Mode") = "delete" And Not ViewState("ShiftMode") Then
                lblReminder.Text = "This leave application will be CANCELLED and this action cannot be undone. Are you sure you want to continue?"
                lblBody.Text = "The following leave application was CANCELLED:"
            ElseIf ViewState("Mode") = "delete" And ViewState("ShiftMode") Then
                lblReminder.Text = "This leave application will be MODIFIED and this action cannot be undone. Are you sure you want to continue?"
            End If
            ' rs holds either the employee recordset or, after a header cancellation, the detail
            ' recordset, and whichever it holds is closed here.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' The recordset is closed only if it is still open. The panel may be left partly
            ' filled when the error is handled.
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            CatchErrors()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the filed date as one "MMM dd, yyyy" value or as "first to last". Mode is compared
    ''' case-insensitively with "SHIFT" and "DELETE", and any other value reads txtDateFrom and
    ''' txtDateTo.
    ''' </summary>
    Protected Function DateFiled(Optional Mode As String = "") As String
        Dim result As String = ""
        Dim dateFrom As DateTime
        Dim dateTo As DateTime
        Dim numberOfWorkingDays As Integer = 0
        If Mode.ToUpper = "SHIFT" Then
            dateFrom = Convert.ToDateTime(CDate(txtFiledDateFrom.Text).ToString(Session("dtFormat")))
            dateTo = Convert.ToDateTime(CDate(txtFiledDateTo.Text).ToString(Session("dtFormat")))
            ' Counts the days whose DayOfWeek name is in WorkDays, from the start date up to but
            ' not including the end date. With Monday to Friday as work days, Friday to Monday
            ' counts 1 and gives a range. Saturday to Sunday counts 0, so only the start date is
            ' shown.
            While dateFrom < dateTo
                If Me.WorkDays.Contains(dateFrom.DayOfWeek.ToString) Then
                    numberOfWorkingDays += 1
                End If
                dateFrom = dateFrom.AddDays(1)
            End While
            If numberOfWorkingDays = 0 Then
                result = CDate(txtFiledDateFrom.Text).ToString("MMM dd, yyyy")
            Else
                result = CDate(txtFiledDateFrom.Text).ToString("MMM dd, yyyy") & " to " & CDate(txtFiledDateTo.Text).ToString("MMM dd, yyyy")
            End If
        ElseIf Mode.ToUpper = "DELETE" Then
            Dim strLeave As String
            Dim rsDetails As ADODB.Recordset

            strLeave = ""
            strLeave = "SELECT * FROM [dbo].fn_ViewLeaveDetail () WHERE LeaveHID = " & CInt(ViewState("pRowID").ToString)
            rsDetails = dbConn.Execute(strLeave)

            ' Any count of 1 or less, including the -1 that ADO returns when it cannot report a
            ' count, gives only the first row's date.
            numberOfWorkingDays = rsDetails.RecordCount

            If numberOfWorkingDays <= 1 Then
                dateFrom = rsDetails.Fields("Date").Value
                result = dateFrom.ToString("MMM dd, yyyy")
            Else
                dateFrom = rsDetails.Fields("Date").Value
                ' The end of the range is the date on whichever row comes last, so it depends on
                ' the order in which the function returns rows.
                rsDetails.MoveLast()
                dateTo = rsDetails.Fields("Date").Value

                result = dateFrom.ToString("MMM dd, yyyy") & " to " & dateTo.ToString("MMM dd, yyyy")
            End If
            rsDetails.Close()
        Else
            Dim dtFrom As TextBox = txtDateFrom
            Dim dtTo As TextBox = txtDateTo
            dateFrom = Convert.ToDateTime(CDate(dtFrom.Text).ToString(Session("dtFormat")))
            dateTo = Convert.ToDateTime(CDate(dtTo.Text).ToString(Session("dtFormat")))
            ' This loop works the same way as the SHIFT branch, but on the new-filing date boxes.
            While dateFrom < dateTo
                If Me.WorkDays.Contains(dateFrom.DayOfWeek.ToString) Then
                    numberOfWorkingDays += 1
                End If
                dateFrom = dateFrom.AddDays(1)
            End While
            If numberOfWorkingDays = 0 Then
                result = CDate(dtFrom.Text).ToString("MMM dd, yyyy")
            Else
                result = CDate(dtFrom.Text).ToString("MMM dd, yyyy") & " to " & CDate(dtTo.Text).ToString("MMM dd, yyyy")
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Fields are checked after a fixed 1.5-second pause, and a failed check reloads the grid with
    ''' True and stops. When the check passes, the preview is built and btnSend_Click runs straight
    ''' away in the same request.
    ''' </summary>
    Protected Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        Try

            Thread.Sleep(1500)
            If Not CheckFields() Then
                LoadGrid(True)
                Exit Sub
            End If
            LoadGrid(False)
            SendPanelToEmail()
            btnSend_Click(sender, e)
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub



    ''' <summary>
    ''' Runs only when no file was uploaded; with an uploaded file, nothing is written and True is
    ''' returned. It decodes the base64 in the hidden field and writes it to SignatureFilePath,
    ''' replacing any existing file. It returns False for a decoded image of 2483 bytes or fewer, or
    ''' if anything throws.
    ''' </summary>
    Private Function SignaturePADConvertPNG(ByVal SignatureFilePath As String, Optional SignatureValidating As Boolean = False) As Boolean
        Dim SignatureIsValid As Boolean

        Try
            SignatureIsValid = True

            If Not Me.SignatureUploader.HasFile Then
                Dim img() As Byte = Nothing

                ' Text that is not valid base64 throws here, and the Catch then returns False.
                img = System.Convert.FromBase64String(Me.byteImgSignature.Value)

                Using fs As FileStream = New FileStream(SignatureFilePath, System.IO.FileMode.Create)
                    Using bw As BinaryWriter = New BinaryWriter(fs)
                        bw.Write(img)
                        bw.Close()
                        ' The size is checked after the bytes are written, so an undersized image
                        ' stays on disk unless SignatureValidating is set.
                        If img.Length <= 2483 Then
                            SignatureIsValid = False
                        End If
                    End Using
                End Using

                ' In validating mode the file is deleted again, so the call only reports whether
                ' the signature passes the size check.
                If SignatureValidating Then
                    If File.Exists(SignatureFilePath) Then
                        File.Delete(SignatureFilePath)
                    End If
                End If
            End If
        Catch ex As Exception
            SignatureIsValid = False
            CatchErrors()
        End Try

        Return SignatureIsValid

    End Function


#End Region

End Class
