' Manages the leave-filing page's balance display, time pickers, legend and attachment handling,
' working against the shared ADODB connection dbConn and session values such as Biocode, EmpCode
' and dtFormat. Balances are read once and copied into three label sets, and the time pickers are
' filled and defaulted from the employee's shift. Uploads are checked for size, extension and
' duplicates, recorded through mcommInsertUploadFiles inside one transaction, and saved under a
' folder named from Biocode and the formatted start date. The attachment grid's view links rebuild
' that same folder path so the saved files can be opened.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Class eLeave
    Inherits System.Web.UI.Page

#Region "Procedures"


    ''' <summary>
    ''' The same seven balances fill the displayed, remaining and email label sets.
    ''' sp_BalanceStatus, keyed by Biocode, is tried first. If it returns no row,
    ''' fn_LeaveBalanceComplete, keyed by EmpCode and filtered to stat 'BAL', is used instead. If
    ''' neither returns a row, every label keeps its previous text.
    ''' </summary>
    Protected Sub DisplayLeaveBalance()
        Dim rsData As ADODB.Recordset
        Dim strSQL As String = ""
        ' Single quotes are doubled so the session value stays inside the string literal.
        strSQL = "EXEC [sp_BalanceStatus] '" & Replace(CStr(Session("Biocode")), "'", "''") & "'"
        rsData = dbConn.Execute(strSQL)
        If Not rsData.EOF Then
            lblVL.Text = rsData.Fields("VL").Value
            lblSL.Text = rsData.Fields("SL").Value
            lblML.Text = rsData.Fields("ML").Value
            lblPL.Text = rsData.Fields("PL").Value
            lblSPL.Text = rsData.Fields("SPL").Value
            lblEMLL.Text = rsData.Fields("EMLL").Value
            lblMCW.Text = rsData.Fields("MCW").Value

            lblRemainVL.Text = rsData.Fields("VL").Value
            lblRemainSL.Text = rsData.Fields("SL").Value
            lblRemainML.Text = rsData.Fields("ML").Value
            lblRemainPL.Text = rsData.Fields("PL").Value
            lblRemainSPL.Text = rsData.Fields("SPL").Value
            lblRemainEMLL.Text = rsData.Fields("EMLL").Value
            lblRemainMCW.Text = rsData.Fields("MCW").Value

            lblEmailVL.Text = rsData.Fields("VL").Value
            lblEmailSL.Text = rsData.Fields("SL").Value
            lblEmailML.Text = rsData.Fields("ML").Value
            lblEmailPL.Text = rsData.Fields("PL").Value
            lblEmailSPL.Text = rsData.Fields("SPL").Value
            lblEmailEMLL.Text = rsData.Fields("EMLL").Value
            lblEmailMCW.Text = rsData.Fields("MCW").Value
        Else
            strSQL = "Select * from " &
                        "fn_LeaveBalanceComplete('" & Replace(Session("EmpCode").ToString, "'", "''") & "') " &
                        "where stat = 'BAL'"
            rsData = dbConn.Execute(strSQL)
            If Not rsData.EOF Then
                lblVL.Text = rsData.Fields("VL").Value
                lblSL.Text = rsData.Fields("SL").Value
                lblML.Text = rsData.Fields("ML").Value
                lblPL.Text = rsData.Fields("PL").Value
                lblSPL.Text = rsData.Fields("SPL").Value
                lblEMLL.Text = rsData.Fields("EMLL").Value
                lblMCW.Text = rsData.Fields("MCW").Value

                lblRemainVL.Text = rsData.Fields("VL").Value
                lblRemainSL.Text = rsData.Fields("SL").Value
                lblRemainML.Text = rsData.Fields("ML").Value
                lblRemainPL.Text = rsData.Fields("PL").Value
                lblRemainSPL.Text = rsData.Fields("SPL").Value
                lblRemainEMLL.Text = rsData.Fields("EMLL").Value
                lblRemainMCW.Text = rsData.Fields("MCW").Value

                lblEmailVL.Text = rsData.Fields("VL").Value
                lblEmailSL.Text = rsData.Fields("SL").Value
                lblEmailML.Text = rsData.Fields("ML").Value
                lblEmailPL.Text = rsData.Fields("PL").Value
                lblEmailSPL.Text = rsData.Fields("SPL").Value
                lblEmailEMLL.Text = rsData.Fields("EMLL").Value
                lblEmailMCW.Text = rsData.Fields("MCW").Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns "MinDays", "MaxDays" or "" for the selected leave type's span. ML allows 60 to 120
    ''' days and MCW 0 to 60. Any other type must be exactly 98 days, because its minimum and
    ''' maximum are equal.
    ''' </summary>
    Protected Function CheckMLOnGridview() As String
        Dim strResult As String = ""
        Dim spanDays As TimeSpan
        Dim totalDays As Integer
        Dim iMaxDay As Integer
        Dim iMinDay As Integer

        Select Case drpTypesOfLeaves.SelectedValue
            Case "ML"
                iMaxDay = 120
                iMinDay = 60
            Case "MCW"
                iMaxDay = 60
                iMinDay = 0
            Case Else
                iMaxDay = 98
                iMinDay = 98
        End Select
        ' Both dates are round-tripped through the session format, and one day is added so the
        ' count includes both ends. For example, ML from 1 Jan to 10 Mar in a non-leap year gives
        ' 31+28+10 = 69 days, which is within 60–120, so "" is returned.
        spanDays = CDate(CDate(txtDateTo.Text).ToString(Session("dtFormat"))).AddDays(1) - CDate(CDate(txtDateFrom.Text).ToString(Session("dtFormat")))
        totalDays = spanDays.Days

        If totalDays < iMinDay Then
            strResult = "MinDays"
        ElseIf totalDays > iMaxDay Then
            strResult = "MaxDays"
        Else
            strResult = ""
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Makes each legend entry visible only for the leave codes sp_GetLeaveCodes returns for the
    ''' employee. Codes with no matching case are ignored, and legends that are not matched are left
    ''' as they were.
    ''' </summary>
    Protected Sub Legend()
        Dim strSQL As String
        Dim iRow As Integer
        Dim conn As New SqlClient.SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
        Dim rsData As New ADODB.Recordset
        conn.Open()
        strSQL = "EXEC sp_GetLeaveCodes '" & Replace(Session("EmpCode").ToString, "'", "''") & "'"
        rsData = dbConn.Execute(strSQL)
        ' The loop runs RecordCount times and calls MoveNext on each pass, so it depends on the
        ' recordset reporting its row count.
        For iRow = 0 To rsData.RecordCount - 1
            ' Appending "" turns a Null field into a string before the comparison.
            Select Case Trim(rsData.Fields("LeaveCode").Value) & ""
                Case "VL"
                    dvLegendVL.Visible = True
                Case "SL"
                    dvLegendSL.Visible = True
                Case "ML"
                    dvLegendML.Visible = True
                Case "SPL"
                    dvLegendSPL.Visible = True
                Case "EL"
                    dvLegendEL.Visible = True
                Case "NEL"
                    dvLegendNEL.Visible = True
                Case "PL"
                    dvLegendPL.Visible = True
                Case "UT"
                    dvLegendUT.Visible = True
                Case "EMLL"
                    dvLegendEMLL.Visible = True
                Case "MCW"
                    dvLegendMCW.Visible = True
            End Select
            rsData.MoveNext()
        Next
        conn.Close()
    End Sub

    ''' <summary>
    ''' The four pickers are cleared and refilled on each call, so repeated calls do not duplicate
    ''' items.
    ''' </summary>
    Private Sub LoadHoursMin()
        Dim ctr As Integer
        Try
            drpFHours.Items.Clear()
            drpTHours.Items.Clear()
            drpFMinutes.Items.Clear()
            drpTMinutes.Items.Clear()

            Dim strSQL As String = ""
            Dim rs As New ADODB.Recordset
            strSQL = "EXEC [sp_Time] '" & Replace(CStr(Session("Biocode")), "'", "''") & "'"
            rs = dbConn.Execute(strSQL)
            If Not rs.EOF Then
                ' The hour range comes from sp_Time and is zero-padded to two characters; 6
                ' becomes "06" and 15 stays "15". The padded text is what the SelectedValue
                ' assignments below must match.
                For ctr = rs.Fields("From").Value To rs.Fields("To").Value
                    drpFHours.Items.Add(New ListItem(IIf(ctr.ToString.Length <> 2, "0" & ctr, ctr)))
                    drpTHours.Items.Add(New ListItem(IIf(ctr.ToString.Length <> 2, "0" & ctr, ctr)))
                Next
                For ctr = 0 To 59
                    drpFMinutes.Items.Add(New ListItem(IIf(ctr.ToString.Length <> 2, "0" & ctr, ctr)))
                    drpTMinutes.Items.Add(New ListItem(IIf(ctr.ToString.Length <> 2, "0" & ctr, ctr)))
                Next
                ' NightShift is only updated when sp_Time returns a row; otherwise the earlier
                ' session value decides the defaults.
                Session("NightShift") = CBool(rs.Fields("NightShift").Value)
            End If

            ' Night shift defaults to 06:00 until 15:00, or 16:36 when the employee has a
            ' flexible-hour row whose designation is not DES203. Minute index 36 is the item "36".
            ' Any other shift gets 08:00–18:00. Assigning an hour that is outside the loaded range
            ' throws, and the Catch below handles it.
            If Session("NightShift") Then
                strSQL = "SELECT * FROM fn_Employee_FlexibleWorkingHour () WHERE Biocode = '" & Replace(CStr(Session("Biocode")), "'", "''") & "' AND NOT DesigCode = 'DES203'"
                rs = dbConn.Execute(strSQL)
                drpFHours.SelectedValue = "06"
                drpFMinutes.SelectedIndex = 0

                If rs.EOF Then
                    drpTHours.SelectedValue = "15"
                    drpTMinutes.SelectedIndex = 0
                Else
                    drpTHours.SelectedValue = "16"
                    drpTMinutes.SelectedIndex = 36
                End If
            Else
                drpFHours.SelectedValue = "08"
                drpTHours.SelectedValue = "18"
                drpFMinutes.SelectedIndex = 0
                drpTMinutes.SelectedIndex = 0
            End If
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

#End Region


    Protected Sub btnFileUpload_Click(sender As Object, e As EventArgs)
        Dim filename As String = ""
        Dim ext As String
        Dim size As Decimal
        Dim dtFrom As String = ""
        Dim dtTo As String = ""
        Dim dir As String = ""
        Dim sizeString As String = ""
        Dim savedFiles As New List(Of String)

        Dim rs As New ADODB.Recordset
        Dim strSQL As String = ""

        lblUploadedFile.Visible = False
        lblInvalidExtension.Visible = False
        lblLimitFileUpload.Visible = False
        lblReqFileUpload.Visible = False

        ' The transaction is only opened when a file is present, and it is committed after the
        ' loop unless a stored-procedure error has already rolled it back.
        If fleUpload.HasFile Then
            dbConn.BeginTrans()

            With Request.Files
                For iFile As Integer = 0 To .Count - 1
                    Dim PostedFile As HttpPostedFile = .Item(iFile)
                    filename = System.IO.Path.GetFileName(PostedFile.FileName)

                    ' The first empty file name ends the loop, so later entries in Request.Files
                    ' are not processed.
                    If filename = "" Then Exit For

                    ' The byte length is divided by dOneMB and rounded to two decimals. Files
                    ' whose value exceeds dTwoMB only show lblLimitFileUpload.
                    size = Decimal.Round(PostedFile.ContentLength / dOneMB, 2)
                    If dTwoMB >= size Then
                        ext = System.IO.Path.GetExtension(PostedFile.FileName)

                        ' The extension check is case-insensitive and accepts only .jpg and .pdf.
                        If ext.ToLower = ".jpg" Or ext.ToLower = ".pdf" Then
                            dtFrom = CDate(txtDateFrom.Text).ToString(Session("dtFormat"))
                            dtTo = CDate(txtDateTo.Text).ToString(Session("dtFormat"))

                            dir = Server.MapPath("js/UploadFiles/") & Session("Biocode") & "\" & dtFrom
                            sizeString = size.ToString + " KB"
                            ' A row with the same Biocode, dates and file name counts as a
                            ' duplicate. The file is then skipped and lblUploadedFile is shown.
                            strSQL = "SELECT * FROM UploadFilesTentative WHERE Biocode = '" & Replace(CStr(Session("Biocode")), "'", "''") & "' " &
                                        "AND [From] = '" & Replace(dtFrom, "'", "''") & "' AND [To] = '" & Replace(dtTo, "'", "''") & "' AND [FileName] = '" & Replace(filename, "'", "''") & "'"
                            rs = dbConn.Execute(strSQL)

                            If rs.EOF Then
                                Dim sErr As String = ""
                                With mcommInsertUploadFiles
                                    .Parameters("@pBiocode").Value = Session("Biocode")
                                    .Parameters("@pFileName").Value = filename
                                    .Parameters("@pSize").Value = sizeString
                                    ' The date strings are passed to Date parameters and converted
                                    ' implicitly. GetLeaveDate normalises them into the first and
                                    ' last day of the range.
                                    .Parameters("@pFrom").Value = GetLeaveDate(dtFrom, dtTo)
                                    .Parameters("@pTo").Value = GetLeaveDate(dtFrom, dtTo, True)
                                    .Execute()
                                    sErr = .Parameters("@pErrMsg").Value & ""
                                    ' A non-empty @pErrMsg rolls back the whole transaction, removes
                                    ' the files this request saved, and exits before the grid
                                    ' refresh and modal below.
                                    If Trim(sErr & "") <> "" Then
                                        dbConn.RollbackTrans()
                                        For Each savedFile As String In savedFiles : System.IO.File.Delete(savedFile) : Next
                                        SendAlert("Error", sErr, "warning")
                                        Exit Sub
                                    End If
                                End With

                                ' The row is inserted before the file is written, so a later
                                ' failure can roll back the row and delete only the files listed
                                ' in savedFiles.
                                If Not System.IO.Directory.Exists(dir) Then
                                    System.IO.Directory.CreateDirectory(dir)
                                End If

                                PostedFile.SaveAs(dir & "\" & filename)
                                savedFiles.Add(dir & "\" & filename)
                            Else
                                lblUploadedFile.Visible = True
                            End If
                        Else
                            lblInvalidExtension.Visible = True
                        End If
                    Else
                        lblLimitFileUpload.Visible = True
                    End If
                Next
            End With

            dbConn.CommitTrans()
        Else
            lblReqFileUpload.Visible = True
        End If
        ' The grid is reloaded and the modal reopened even when no file was saved, so the
        ' validation labels stay visible inside the modal.
        LoadGrdDetails3(dtFrom, dtTo, grdLeaveDetails3)
        ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
    End Sub

    ''' <summary>
    ''' Lists every day from LeaveDateFrom to LeaveDateTo as strings in the session format, then
    ''' returns the first or the last entry. For example, 3 May to 5 May yields three rows with ctr
    ''' = 3, and isGetLast returns row 2, which is 5 May. If From is later than To, the table is
    ''' empty, so Rows(0) throws. After CatchErrors runs, the function then returns the default Date
    ''' value.
    ''' </summary>
    Protected Function GetLeaveDate(LeaveDateFrom As Date, LeaveDateTo As Date, Optional isGetLast As Boolean = False) As Date
        Try
            Dim dtFrom As Date = LeaveDateFrom
            Dim dtTo As Date = LeaveDateTo
            Dim dt As New DataTable
            Dim dr As DataRow = Nothing
            Dim ctr As Integer = 0

            With dt
                .Columns.Add(New DataColumn("Date", GetType(String)))
            End With

            While dtFrom <= dtTo
                ' Converting to a session-formatted string and back to Date keeps only the parts
                ' that the format carries.
                dtFrom = dtFrom.ToString(Session("dtFormat").ToString)
                dr = dt.NewRow
                dr("Date") = dtFrom
                dt.Rows.Add(dr)

                ctr += 1
                dtFrom = dtFrom.AddDays(1)
            End While

            If isGetLast Then
                Return CDate(CDate(dt.Rows(ctr - 1).Item("Date")).ToString(Session("dtFormat").ToString))
            Else
                Return CDate(CDate(dt.Rows(0).Item("Date")).ToString(Session("dtFormat").ToString))
            End If

        Catch ex As Exception
            CatchErrors()
        End Try
    End Function

    ''' <summary>
    ''' Columns are hidden in both the header and the data rows so that headings stay aligned with
    ''' the cells.
    ''' </summary>
    Protected Sub Attachments_RowDataBound(sender As Object, e As GridViewRowEventArgs)
        Try
            If e.Row.RowType = DataControlRowType.DataRow Or e.Row.RowType = DataControlRowType.Header Then
                e.Row.Cells(AtchBiocode).Visible = False
                e.Row.Cells(AtchUploaddate).Visible = False
                e.Row.Cells(AtchRowID).Visible = False
                e.Row.Cells(AtchFrom).Visible = False
                e.Row.Cells(8).Visible = False

                ' The delete column is only kept while the leave status is PENDING; the comparison
                ' ignores case.
                If Not CStr(Session("LeaveStatus")).ToUpper = "PENDING" Then
                    e.Row.Cells(AtchDelete).Visible = False
                End If
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then
                ' A hidden cell's Text can still be read on the server. Cell 8 is parsed as a date
                ' and formatted like the upload folder, giving the path
                ' js/UploadFiles/Biocode/date/file. The file name is HTML-decoded from the cell
                ' text and then JavaScript-encoded so it fits inside the quoted script argument.
                e.Row.Cells(AtchView).Attributes.Add("onClick", "SaveToDisk('js/UploadFiles/" & Trim(e.Row.Cells(AtchBiocode).Text) & "" & "" & "/" & CDate(e.Row.Cells(8).Text).ToString(Session("dtFormat")) & "" & "/" & HttpUtility.JavaScriptStringEncode(Server.HtmlDecode(Trim(e.Row.Cells(AtchFileName).Text))) & "" & "');return false")
            End If
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

End Class
