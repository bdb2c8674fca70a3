' Code-behind for a leave-request page: it fills the leave history grid, loads the signed-in
' employee's name, superior and leave balances into labels, and resets the filing form to an
' editable, empty state. LoadGrid queries through ADO.NET, while InitObjs runs its lookups one
' after another through ExecuteWithParam on the page's ADODB connection, closing each recordset
' before the variable is reused. Session values (EmpCode, Biocode, SortExpr, amend, empEmail) key
' every query, and superior details pass through the page-level gSuprCode, gSuprName and
' gSuprEmail fields. Errors in either loader are passed to CatchErrors instead of being rethrown.
Imports System.Data
Imports ADODB
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class eLeave
    Inherits System.Web.UI.Page

    'Load Gridview
    Protected Sub LoadGrid(Optional PostBackRestore As Boolean = False)

        Dim Conn As SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdapter As New SqlDataAdapter
        Dim strsqlClock As String = Nothing
        Dim dtsData As New DataSet

        ' This holds the sort direction, not the column. Only its first letter
        ' is checked below: anything starting with "D" or "d" sorts descending, and everything
        ' else sorts ascending.
        Dim vGridSortDirection As String = GridViewSortDirection.ToString
        Dim vSortDirection As String
        Dim vSortBy As String = Session("SortExpr").ToString

        Try

            ' A new connection is built on every call. SqlDataAdapter.Fill opens a closed
            ' connection itself and closes it again afterwards, so no explicit Open is needed.
            Conn = New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)

            ' A query is built and @EmpCode is added only when the session's amend value is "0".
            ' Both query texts use the same single parameter.
            If Session("amend") = "0" Then
                ' With no sort expression, the newest rows come first, by RowID descending.
                If vSortBy = "" Then
                    strsqlClock = "Select * from fn_ViewLeave(@EmpCode) " & _
                    " Order By RowID Desc"
                Else

                    If UCase(Left(vGridSortDirection, 1)) = "D" Then
                        vSortDirection = " DESC"
                    Else
                        vSortDirection = " ASC"
                    End If

                    ' The sort column cannot be a parameter, so it is bracket-quoted with each "]"
                    ' doubled. For example, Date]x becomes [Date]]x], which keeps the name a
                    ' single identifier. With a direction of "Desc", the query ends in " DESC".
                    strsqlClock = "Select * from fn_ViewLeave(@EmpCode) " & _
                    " Order By [" & Replace(vSortBy, "]", "]]") & "]" & vSortDirection

                End If
                sqlComm.Parameters.AddWithValue("@EmpCode", Session("EmpCode").ToString)
            End If

            With sqlComm

                .CommandText = strsqlClock
                .CommandType = CommandType.Text
                .Connection = Conn

            End With

            With sqlAdapter

                .SelectCommand = sqlComm
                .Fill(dtsData)

            End With

            ' Keeps whole words from being split across lines in the rendered grid cells.
            grdLeave.Attributes.Add("style", "word-break:keep-all;word-wrap:normal")

            grdLeave.DataSource = Nothing

            grdLeave.DataSource = dtsData

            grdLeave.DataBind() 'Bind to the gridview.

            Conn.Close()

        Catch ex As Exception

            CatchErrors()

        End Try

    End Sub


    Private Sub InitObjs()

        Dim rs As ADODB.Recordset
        Dim sqlstr, LeaveStr As String

        Try

            sqlstr = "Select RTrim(LTrim(EmpLName)) + ', ' + RTrim(LTrim(EmpFName)) + ' ' + RTrim(LTrim(EmpMName)) " & _
                     "As EmpName, SuperiorCode From fn_Employees () Where EmpCode = ?"


            ' Reads the display name as "Last, First Middle" with each part trimmed, plus the
            ' superior's code.
            rs = ExecuteWithParam(sqlstr, Session("EmpCode").ToString)


            gEmpName = rs.Fields("EmpName").Value
            ' A NULL SuperiorCode becomes "". In VB, "" equals Nothing, so the superior lookup
            ' below is skipped in that case.
            gSuprCode = IIf(IsDBNull(rs.Fields("SuperiorCode").Value), "", rs.Fields("SuperiorCode").Value)

            If gSuprCode <> Nothing Then
                sqlstr = "Select RTrim(LTrim(EmpLName)) + ', ' + RTrim(LTrim(EmpFName)) + ' ' + RTrim(LTrim(EmpMName)) " & _
                    "As EmpName, EmailAdd From fn_Employees () Where biocode = ?"

                rs.Close()
                ' The superior is matched on biocode, not EmpCode. Name and email default to ""
                ' when NULL, and are left unchanged if no row is found.
                rs = ExecuteWithParam(sqlstr, gSuprCode)

                If Not rs.EOF Then
                    gSuprName = IIf(IsDBNull(rs.Fields("EmpName").Value), "", rs.Fields("EmpName").Value)
                    gSuprEmail = IIf(IsDBNull(rs.Fields("EmailAdd").Value), "", rs.Fields("EmailAdd").Value)
                End If
            End If


            sqlstr = "EXEC [sp_BalanceStatus] ?"
            rs.Close()
            ' Balances are first requested by Session("Biocode"). If that returns no row, the
            ' fallback below queries fn_LeaveBalanceComplete by EmpCode, keeping only the row
            ' whose stat is 'BAL'.
            rs = ExecuteWithParam(sqlstr, Session("Biocode"))


            ' Applied counts are reset to zero on every initialisation. The integer is converted
            ' to the text "0".
            lblAppliedVL.Text = 0
            lblAppliedSL.Text = 0
            lblAppliedML.Text = 0
            lblAppliedPL.Text = 0
            lblAppliedSPL.Text = 0
            lblAppliedEMLL.Text = 0
            lblAppliedMCW.Text = 0

            If Not rs.EOF Then

                ' Each of the seven balance columns (VL, SL, ML, PL, SPL, EMLL, MCW) is copied
                ' into three label groups, the plain, Remain and Email labels, so all three start
                ' with the same value.
                lblVL.Text = rs.Fields("VL").Value
                lblSL.Text = rs.Fields("SL").Value
                lblML.Text = rs.Fields("ML").Value
                lblPL.Text = rs.Fields("PL").Value
                lblSPL.Text = rs.Fields("SPL").Value
                lblEMLL.Text = rs.Fields("EMLL").Value
                lblMCW.Text = rs.Fields("MCW").Value

                lblRemainVL.Text = rs.Fields("VL").Value
                lblRemainSL.Text = rs.Fields("SL").Value
                lblRemainML.Text = rs.Fields("ML").Value
                lblRemainPL.Text = rs.Fields("PL").Value
                lblRemainSPL.Text = rs.Fields("SPL").Value
                lblRemainEMLL.Text = rs.Fields("EMLL").Value
                lblRemainMCW.Text = rs.Fields("MCW").Value

                lblEmailVL.Text = rs.Fields("VL").Value
                lblEmailSL.Text = rs.Fields("SL").Value
                lblEmailML.Text = rs.Fields("ML").Value
                lblEmailPL.Text = rs.Fields("PL").Value
                lblEmailSPL.Text = rs.Fields("SPL").Value
                lblEmailEMLL.Text = rs.Fields("EMLL").Value
                lblEmailMCW.Text = rs.Fields("MCW").Value
            Else

                ' This fallback fills the same three label groups from the same column names. If
                ' it also returns no row, the balance labels keep whatever text they already had.
                sqlstr = "Select * from fn_LeaveBalanceComplete(?) where stat = 'BAL'"

                rs.Close()
                rs = ExecuteWithParam(sqlstr, Session("EmpCode").ToString)

                If Not rs.EOF Then
                    lblVL.Text = rs.Fields("VL").Value
                    lblSL.Text = rs.Fields("SL").Value
                    lblML.Text = rs.Fields("ML").Value
                    lblPL.Text = rs.Fields("PL").Value
                    lblSPL.Text = rs.Fields("SPL").Value
                    lblEMLL.Text = rs.Fields("EMLL").Value
                    lblMCW.Text = rs.Fields("MCW").Value

                    lblRemainVL.Text = rs.Fields("VL").Value
                    lblRemainSL.Text = rs.Fields("SL").Value
                    lblRemainML.Text = rs.Fields("ML").Value
                    lblRemainPL.Text = rs.Fields("PL").Value
                    lblRemainSPL.Text = rs.Fields("SPL").Value
                    lblRemainEMLL.Text = rs.Fields("EMLL").Value
                    lblRemainMCW.Text = rs.Fields("MCW").Value

                    lblEmailVL.Text = rs.Fields("VL").Value
                    lblEmailSL.Text = rs.Fields("SL").Value
                    lblEmailML.Text = rs.Fields("ML").Value
                    lblEmailPL.Text = rs.Fields("PL").Value
                    lblEmailSPL.Text = rs.Fields("SPL").Value
                    lblEmailEMLL.Text = rs.Fields("EMLL").Value
                    lblEmailMCW.Text = rs.Fields("MCW").Value

                End If

            End If

            sqlstr = "EXEC sp_GetLeaveCodes ?"
            rs.Close()
            rs = ExecuteWithParam(sqlstr, Session("EmpCode").ToString)

            ' Each leave code the procedure returns turns on its matching labels and spans. Only
            ' ML, PL, SPL, EMLL and MCW are recognised; other codes are ignored. Nothing here sets
            ' Visible to False, so codes that are not returned keep their current visibility.
            While Not rs.EOF
                LeaveStr = Trim(rs.Fields("LeaveCode").Value) & ""

                If (LeaveStr = "ML") Then
                    lblML.Visible = True
                    spanML.Visible = True
                    lblAppliedML.Visible = True
                    lblRemainML.Visible = True

                    spanEmailML.Visible = True
                    lblEmailML.Visible = True

                ElseIf (LeaveStr = "PL") Then
                    lblPL.Visible = True
                    spanPL.Visible = True
                    lblAppliedPL.Visible = True
                    lblRemainPL.Visible = True

                    spanEmailPL.Visible = True
                    lblEmailPL.Visible = True

                ElseIf (LeaveStr = "SPL") Then
                    lblSPL.Visible = True
                    spanSPL.Visible = True
                    lblAppliedSPL.Visible = True
                    lblRemainSPL.Visible = True

                    spanEmailSPL.Visible = True
                    lblEmailSPL.Visible = True

                ElseIf (LeaveStr = "EMLL") Then
                    lblEMLL.Visible = True
                    spanEMLL.Visible = True
                    lblAppliedEMLL.Visible = True
                    lblRemainEMLL.Visible = True

                    spanEmailEMLL.Visible = True
                    lblEmailEMLL.Visible = True

                ElseIf (LeaveStr = "MCW") Then
                    lblMCW.Visible = True
                    spanMCW.Visible = True
                    lblAppliedMCW.Visible = True
                    lblRemainMCW.Visible = True

                    spanEmailMCW.Visible = True
                    lblEmailMCW.Visible = True
                End If

                rs.MoveNext()
            End While

            ' Resets the filing form: the upload is cleared from the session, error labels are
            ' hidden, and the date, reason, remarks and email inputs are cleared and made editable
            ' again.
            fleUpload.Visible = True

            lblFileUploaded.Text = ""
            Session("FileUpload1") = Nothing

            lblerrFileUpload.Visible = False
            lblerrDateFrom.Visible = False
            lblerrDateTo.Visible = False
            lblerrTimeTo.Visible = False

            lblerrRemarks.Visible = False

            txtDateTo.Enabled = True : txtDateTo.Text = "" : dtpTo.Visible = True

            lblPanelReason.InnerHtml = "Reason"
            txtReason.Value = "" : txtReason.Disabled = False
            txtEmpRemarks.Disabled = False : txtEmpRemarks.Value = ""

            'Change Approver Link
            txtOfficer.Enabled = True

            txtOtherEmail.Text = "" : txtOtherEmail.ReadOnly = False
            ' gSuprEmail is assigned above only when a superior row is found. Otherwise it keeps
            ' its prior value.
            txtSuprEmail.Text = gSuprEmail

            lblActiveEmailAdd.Text = Session("empEmail")
            cmdEmails.Enabled = True

            divStatus.Visible = True
            lblLateFiling.Visible = False

            btnSubmit.CssClass = "btn btn-primary"
            btnReset.Enabled = True
            btnReset.Enabled = True
            btnSend.Enabled = True

            ' Calls the leave-type dropdown's change handler directly, passing the dropdown as
            ' sender and Nothing as the event args, so the handler must not rely on e.
            Call cmbLeave_SelectedIndexChanged(drpTypesOfLeaves, Nothing)

            rs.Close()

            rs = Nothing

        Catch ex As Exception
            CatchErrors()
        End Try

    End Sub

    ''' <summary>
    ''' Runs SQL containing exactly one positional "?" on the page-level dbConn and returns the open
    ''' recordset, which the caller must close.
    ''' </summary>
    Private Function ExecuteWithParam(ByVal sqlstr As String, ByVal value As Object) As ADODB.Recordset
        Dim cmd As New ADODB.Command
        ' Nothing is sent as an empty string rather than NULL.
        Dim strValue As String = If(value Is Nothing, "", value.ToString)
        cmd.ActiveConnection = dbConn
        cmd.CommandText = sqlstr
        cmd.CommandType = CommandTypeEnum.adCmdText
        ' ADO needs a positive size for variable-length parameters, so the size is the text length
        ' with a minimum of 1. A 6-character value gives size 6, and "" gives size 1 with an empty
        ' value.
        cmd.Parameters.Append(cmd.CreateParameter("p1", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(strValue)), strValue))
        Return cmd.Execute()
    End Function

    ''' <summary>
    ''' Title, Msg and ICN are placed inside single-quoted script literals, each JavaScript-encoded.
    ''' SendAlertJS must exist on the page.
    ''' </summary>
    Protected Sub SendAlert(ByVal Title As String, ByVal Msg As String, Optional ByVal ICN As String = "warning")
        ' The fixed key "alert" means only the first alert registered during a request is emitted,
        ' because later registrations with the same type and key are ignored. The final True makes
        ' the framework add the script tags.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alert", "SendAlertJS('" & HttpUtility.JavaScriptStringEncode(Title) & "','" & HttpUtility.JavaScriptStringEncode(Msg) & "','" & HttpUtility.JavaScriptStringEncode(ICN) & "');", True)
    End Sub


End Class
