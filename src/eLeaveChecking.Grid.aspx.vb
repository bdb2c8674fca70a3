' Code-behind for the leave-checking page: it shapes the rows of the grdLeave grid, fills a nested
' file grid from a stored procedure, loads the filter drop-downs and keeps the sort direction
' across postbacks. Each data row of grdLeave becomes clickable and posts back a grid Select
' command. A nested details grid is filled by looking up an employee's Biocode and running
' sp_UploadFiles for that Biocode and leave date. LoadDropDowns runs four sp_HRLoadDropDown calls
' in turn over a single shared connection and command.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class eLeaveChecking
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs once for each row as grdLeave binds. Only data and header rows are changed, so footer
    ''' and pager rows keep their default look.
    ''' </summary>
    Protected Sub grdLeave_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdLeave.RowDataBound
        Dim row As GridViewRow = e.Row
        If row.RowType = DataControlRowType.DataRow Or row.RowType = DataControlRowType.Header Then
            ' The header row gets the same hidden cells as the data rows (not the click handler), so
            ' header cells stay lined up with the data cells below them.
            If row.RowType = DataControlRowType.DataRow Then row.Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(grdLeave, "Select$" & e.Row.RowIndex)
            row.Attributes("style") = "cursor:pointer"
            row.ToolTip = "Click to show other details."

            ''Format column cell
            With row.Cells(glblDateFiled)
                .CssClass = "tcell-center"
                .Font.Size = 9
            End With

            With row.Cells(glblEmpFullName)
                .CssClass = "tcell-center"
                .Font.Size = 9
            End With

            With row.Cells(glblDays)
                .CssClass = "tcell-center"
                .Font.Size = 9
            End With

            With row.Cells(glblDeduction)
                .CssClass = "tcell-center"
                .Font.Size = 9
            End With

            With row.Cells(glblStatus)
                .CssClass = "tcell-center"
                .Font.Size = 9
            End With

            ''Hide those unused
            row.Cells(gDateFiled).Visible = False
            row.Cells(gEmpCode).Visible = False
            row.Cells(gEmpFullName).Visible = False
            row.Cells(gLate).Visible = False
            row.Cells(gDays).Visible = False
            row.Cells(gDeduction).Visible = False
            row.Cells(gAuth).Visible = False
            row.Cells(gDedn).Visible = False
            row.Cells(gSent).Visible = False
            row.Cells(gCancelled).Visible = False
            row.Cells(gCP).Visible = False
            row.Cells(gRowID).Visible = False
            row.Cells(gOfficerCode).Visible = False
            row.Cells(gApprovingOfficer).Visible = False
            row.Cells(gApprove).Visible = False
            row.Cells(gApprove2).Visible = False
            row.Cells(gOfficer2).Visible = False
            row.Cells(gAuthorize).Visible = False
            row.Cells(gHRStatus).Visible = False
            row.Cells(gHRStatusCode).Visible = False
            row.Cells(gLeaveCode).Visible = False
            row.Cells(gCompCode).Visible = False
            row.Cells(gBiocode).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Fills a nested file-list grid. The sender must be that GridView, and LeaveDate is passed as
    ''' text to the stored procedure. RowIndex defaults to 0 and EmpCode to an empty string when
    ''' they are left out. Any exception is passed to CatchErrors, so the grid keeps whatever it
    ''' showed before.
    ''' </summary>
    Protected Sub LoadgrdDetails3(ByVal sender As Object, ByVal LeaveDate As String, Optional ByVal RowIndex As Integer = 0, Optional ByVal EmpCode As String = "")
        Try
            Dim BioCode As String
            Dim row As DataRow
            Dim dtFiles As DataTable
            Dim gvDisplayDetails As GridView
            Dim rowDisplayDetails As GridViewRow
            gvDisplayDetails = sender
            rowDisplayDetails = gvDisplayDetails.NamingContainer

            Dim rs As ADODB.Recordset = Nothing
            ' Single quotes in the trimmed EmpCode are doubled so that the string literal stays
            ' closed. Only the first returned row's Biocode is used.
            rs = dbConn.Execute("SELECT Biocode FROM [HR].dbo.Employees WHERE Empcode = '" & Replace(Trim(EmpCode), "'", "''") & "'")
            If rs.EOF = False Then
                BioCode = Trim(rs("Biocode").Value) & ""
            End If
            rs.Close()

            ' Fill opens and closes this connection itself, so no explicit Open or Close is needed
            ' here.
            Dim myConnection As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
            Dim query As String = "EXEC sp_UploadFiles @BioCode, @LeaveDate"
            Dim myCommand As New SqlCommand
            Dim myDA_GIS As New SqlDataAdapter

            Dim dt As New DataTable
            With myCommand
                .CommandText = query
                .CommandType = System.Data.CommandType.Text
                .Connection = myConnection
                ' Appending an empty string turns Nothing into an empty string before the value is
                ' handed to AddWithValue.
                .Parameters.AddWithValue("@BioCode", BioCode & "")
                .Parameters.AddWithValue("@LeaveDate", LeaveDate & "")
            End With
            With myDA_GIS
                .SelectCommand = myCommand
                .Fill(dt)
            End With

            dtFiles = New DataTable

            With dtFiles.Columns
                .Add(New DataColumn("FileName", GetType(String)))
                .Add(New DataColumn("Size", GetType(String)))
                .Add(New DataColumn("RowID", GetType(Integer)))
                .Add(New DataColumn("Biocode", GetType(String)))
                .Add(New DataColumn("RowIndex", GetType(Integer)))
                .Add(New DataColumn("LeaveDate", GetType(String)))
            End With

            ' Result columns are copied by position, not by name. Columns 0 to 3 of sp_UploadFiles
            ' must come back in the order file name, size, row id, biocode, or the values land in
            ' the wrong fields. Each row also carries the RowIndex and LeaveDate given by the
            ' caller.
            For i As Integer = 0 To dt.Rows.Count - 1
                With dt.Rows
                    row = dtFiles.NewRow
                    row("FileName") = .Item(i).ItemArray(0)
                    row("Size") = .Item(i).ItemArray(1)
                    row("RowID") = .Item(i).ItemArray(2)
                    row("Biocode") = .Item(i).ItemArray(3)
                    row("RowIndex") = RowIndex
                    row("LeaveDate") = LeaveDate
                    dtFiles.Rows.Add(row)
                End With
            Next
            With gvDisplayDetails
                ' The data source is cleared first so the grid is rebound to the new table rather
                ' than keeping a stale source.
                .DataSource = Nothing
                .DataSource = dtFiles
                .DataBind()
            End With
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened before the Try block, so the Finally clause only closes a
    ''' connection that actually opened. The single command object is reused, so the 1000-second
    ''' timeout set on the first query also applies to the three later queries.
    ''' </summary>
    Private Sub LoadDropDowns()
        Dim sdr As SqlDataReader
        Dim sqlSelect As String
        Dim myConnection As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
        Dim myCommand As New SqlCommand
        Dim cnt As Integer

        myConnection.Open()
        Try
            '' EMPLOYEES
            sqlSelect = "EXEC sp_HRLoadDropDown 'cmbEmployees'"

            With myCommand
                .CommandText = sqlSelect
                .CommandType = CommandType.Text
                .Connection = myConnection
                .CommandTimeout = 1000
            End With

            ' Each reader is closed before the next ExecuteReader on the same connection, because
            ' a plain connection allows only one open reader at a time.
            sdr = myCommand.ExecuteReader()
            ' When a query returns no rows, the list is not rebound and keeps whatever items it
            ' already had.
            If sdr.HasRows Then
                With cmbEmployees
                    .DataSource = sdr
                    .DataValueField = "EmpCode"
                    .DataTextField = "Employee"
                    .DataBind()
                End With
            End If
            sdr.Close()

            '' LEAVE TYPE
            sqlSelect = "EXEC sp_HRLoadDropDown 'cmbLeaveType'"

            With myCommand
                .CommandText = sqlSelect
                .CommandType = CommandType.Text
                .Connection = myConnection
            End With

            sdr = myCommand.ExecuteReader()
            If sdr.HasRows Then
                With cmbLeaveType
                    .DataSource = sdr
                    .DataValueField = "LeaveCode"
                    .DataTextField = "LeaveDesc"
                    .DataBind()
                End With
            End If
            sdr.Close()

            'HR STATUS
            sqlSelect = "EXEC sp_HRLoadDropDown 'cmbStatus'"
            With myCommand
                .CommandText = sqlSelect
                .CommandType = CommandType.Text
                .Connection = myConnection
            End With
            sdr = myCommand.ExecuteReader()

            ' Both status lists are built by hand. cmbStatus gets a blank item at index 0 and
            ' "ALL" at index 1, then the database rows from index 2 on. cmbHRStatus gets only a
            ' blank item first. For the first row read, cnt is 2, so the row goes to index 1 in
            ' cmbHRStatus and index 2 in cmbStatus.
            If sdr.HasRows Then
                cmbStatus.Items.Clear()
                cmbHRStatus.Items.Clear()
                cmbStatus.Items.Insert(0, New ListItem("", ""))
                cmbStatus.Items.Insert(1, New ListItem("ALL", "ALL"))
                cmbHRStatus.Items.Insert(0, New ListItem(" ", ""))
                cnt = 2
                While sdr.Read
                    cmbHRStatus.Items.Insert(cnt - 1, (New ListItem(sdr("Description"), sdr("HRStatusCode"))))
                    cmbStatus.Items.Insert(cnt, (New ListItem(sdr("Description"), sdr("HRStatusCode"))))
                    cnt = cnt + 1
                End While
            End If
            sdr.Close()

            ''Company
            sqlSelect = "EXEC sp_HRLoadDropDown 'cmbSubsidiary'"
            With myCommand
                .CommandText = sqlSelect
                .CommandType = CommandType.Text
                .Connection = myConnection
            End With
            sdr = myCommand.ExecuteReader()
            If sdr.HasRows Then
                With cmbSubsidiary
                    .DataSource = sdr
                    .DataValueField = "compcode"
                    .DataTextField = "compname"
                    .DataBind()
                End With
            End If
            sdr.Close()
        Finally
            myConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler for an asynchronous send. A non-null e.Error means the send failed, and
    ''' its text is shown in a warning alert.
    ''' </summary>
    Private Sub sendMail_SendCompleted(sender As Object, e As ComponentModel.AsyncCompletedEventArgs)
        If Not e.Error Is Nothing Then
            SendAlert("Error", "Email not sent - " & e.Error.ToString(), "warning")
        Else
            SendAlert("Success", "Email sent!", "success")
        End If
    End Sub

    ''' <summary>
    ''' Kept in ViewState so the direction survives postbacks. The first read, with nothing stored
    ''' yet, saves and returns Ascending.
    ''' </summary>
    Public Property GridViewSortDirection() As Web.UI.WebControls.SortDirection
        Get
            If ViewState("sortDirection") Is Nothing Then
                ViewState("sortDirection") = Web.UI.WebControls.SortDirection.Ascending
            End If
            Return DirectCast(ViewState("sortDirection"), Web.UI.WebControls.SortDirection)
        End Get
        Set(ByVal value As Web.UI.WebControls.SortDirection)
            ViewState("sortDirection") = value
        End Set
    End Property
End Class
