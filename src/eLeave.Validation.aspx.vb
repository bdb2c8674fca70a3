' Validates the leave filing form and supports it. CheckFields runs its checks in order (dates,
' then signature, then leave type, then times for SL and UT, then reason) and stops at the first
' failure. It shows that check's label, reloads the grid and reopens the modal. btnSelectEmailList
' copies ticked addresses into the other-email box. checkLateFiling compares a day count up to a
' leave's end date against Session("AllowCancelAfterDays"), and IsTime checks an hour:minute
' string.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Text.RegularExpressions

Partial Class eLeave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True only when every check passes. Each failure sets its own label's InnerHtml or
    ''' Visible, and the date checks form one ElseIf chain, so at most one date error shows at a
    ''' time.
    ''' </summary>
    Private Function CheckFields() As Boolean
        Try
            CheckFields = True
            Dim msg As String = "<span class='fa fa-exclamation-circle'></span>&nbsp;"

            If txtDateFrom.Text = "" Then
                lblerrDateFrom.InnerHtml = msg & "REQUIRED FIELD"
                lblerrDateFrom.Visible = True
                CheckFields = False
            ElseIf Not IsDate(txtDateFrom.Text) Then
                lblerrDateFrom.InnerHtml = msg & "INVALID DATE FORMAT"
                lblerrDateFrom.Visible = True
                CheckFields = False
            ElseIf txtDateTo.Text = "" Then
                lblerrDateTo.InnerHtml = msg & "REQUIRED FIELD"
                lblerrDateTo.Visible = True
                CheckFields = False
            ElseIf Not IsDate(txtDateTo.Text) Then
                lblerrDateTo.InnerHtml = msg & "INVALID DATE FORMAT"
                lblerrDateTo.Visible = True
                CheckFields = False
            ElseIf (txtDateFrom.Text <> "" And txtDateTo.Text <> "") AndAlso (IsDate(txtDateFrom.Text) And IsDate(txtDateTo.Text)) AndAlso CDate(txtDateTo.Text) < CDate(txtDateFrom.Text) Then
                lblerrDateFrom.Visible = True
                lblerrDateTo.Visible = True
                lblerrDateFrom.InnerHtml = msg & "DATE IS GREATER THAN TO DATE"
                lblerrDateTo.InnerHtml = msg & "DATE IS LESS THAN FROM DATE"
                CheckFields = False
            Else
                ' These labels are hidden only on the path where both dates pass.
                lblLateFiling.Visible = False
                lblerrTypesOfLeaves.Visible = False
                lblDuplicateTypesOfLeaves.Visible = False
                lblNoRemainingBalance.Visible = False
                lblInvalidMLMinDays.Visible = False
                lblInvalidMLMaxDays.Visible = False

                ' Filing continues only if SignaturePADConvertPNG returns True for
                ' SystemDirectory\Filling\<Biocode>.png, built from the session's Biocode.
                Dim SigPath As String = SystemDirectory
                SigPath += "\Filling\" & Session("Biocode") & ".png"

                If Not SignaturePADConvertPNG(SigPath, True) Then
                    lblReqSignFileUpload.Visible = True
                    CheckFields = False
                Else
                    lblReqSignFileUpload.Visible = False
                    ' Resets the result after the signature passes, so the later checks start from
                    ' True.
                    CheckFields = True
                    If drpTypesOfLeaves.SelectedValue = "" Then
                        lblerrTypesOfLeaves.InnerHtml = msg & "REQUIRED FIELD"
                        lblerrTypesOfLeaves.Visible = True
                        CheckFields = False
                    Else
                        If drpTypesOfLeaves.SelectedValue = "SL" Or drpTypesOfLeaves.SelectedValue = "UT" Then
                            ' An empty or invalid time, including one with only the hour or only
                            ' the minutes chosen, shows the label of its side.
                            If drpFHours.SelectedValue = "" And drpFMinutes.SelectedValue = "" Then
                                lblInvalidTimeFrom.Visible = True
                                CheckFields = False
                            ElseIf Not IsTime(drpFHours.SelectedValue & ":" & drpFMinutes.SelectedValue) Then
                                lblInvalidTimeFrom.Visible = True
                                CheckFields = False
                            ElseIf drpTHours.SelectedValue = "" And drpTMinutes.SelectedValue = "" Then
                                lblerrTimeTo.Visible = True
                                CheckFields = False
                            ElseIf Not IsTime(drpTHours.SelectedValue & ":" & drpTMinutes.SelectedValue) Then
                                lblerrTimeTo.Visible = True
                                CheckFields = False
                            End If
                        End If

                        ' The reason is checked only if the time checks left the result True.
                        If CheckFields Then
                            If drpReason.SelectedItem.Text = "" Then
                                lblerrReason.InnerHtml = msg & "REQUIRED FIELD"
                                lblerrReason.Visible = True
                                CheckFields = False
                            Else
                                lblerrReason.Visible = False
                            End If
                        End If
                    End If
                End If
            End If

            ' On failure the modal is reopened through startup scripts and the grid reloaded, so
            ' the user sees the error labels. ShowHideAttach receives the selected leave type's
            ' text.
            If Not CheckFields Then
                LoadGrid(True)
                ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
                ClientScript.RegisterStartupScript(Me.GetType(), "ShowHideAttach", "<script> ShowHideAttach('" & drpTypesOfLeaves.SelectedItem.Text & "');</script>")
            End If
        Catch ex As Exception
            ' Any exception counts as a failed validation.
            CheckFields = False
            CatchErrors()
        End Try
    End Function


    ''' <summary>
    ''' Builds a string such as "a@x; b@x; " with a trailing separator. With nothing ticked, the box
    ''' is overwritten with an empty string.
    ''' </summary>
    Protected Sub btnSelectEmailList_Click(sender As Object, e As EventArgs) Handles btnSelectEmailList.Click
        Dim selectedValue As String
        Try
            selectedValue = ""
            Dim li As ListItem
            For Each li In chkEmailList.Items
                If li.Selected Then
                    selectedValue += li.Value + "; "
                End If
            Next
            txtOtherEmail.Text = selectedValue

            ''LOAD GRID ""
            ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
            LoadGrid(True)
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub



    Protected Sub TimeFrom_TextChanged(sender As Object, e As EventArgs)

    End Sub


    ''' <summary>
    ''' Returns 1 when the counted days are fewer than Session("AllowCancelAfterDays"), and 0
    ''' otherwise. For other leave types, or after an exception, the function's default of 0 is
    ''' returned. The start is TransferDate if given, else now, round-tripped through
    ''' Session("dtFormat").
    ''' </summary>
    Private Function checkLateFiling(ByVal LeaveType As String, ByVal DateTo As String, Optional ByVal TransferDate As String = "") As Double
        Try
            Dim dteFrom As Date = CDate(Format(CDate(IIf(TransferDate <> "", TransferDate, Now())), Session("dtFormat")))
            Dim rs As ADODB.Recordset

            If LeaveType.ToUpper = "VL" Then
                xDays = 0
                Dim date1 As Date, date2 As Date
                date1 = dteFrom
                date2 = CDate(DateTo)

                ' Counts days from the start date up to, but not including, DateTo, and only those
                ' whose English weekday name (for example "Monday") is in WorkDays and that are not
                ' holidays. With Mon–Fri work days, Monday to Thursday counts 3.
                While date1 <> date2
                    If Not WorkDays.Contains(date1.DayOfWeek.ToString) Then
                    Else
                        ' Each counted workday is looked up in fn_Holidays by its MM/dd/yyyy text.
                        ' Any matching row means the day is not counted.
                        rs = dbConn.Execute("SELECT RowID From fn_Holidays () WHERE CONVERT(VARCHAR(10), HolidayDate, 101) = '" & Format(date1, "MM/dd/yyyy") & "'")

                        If rs.EOF Then
                            xDays += 1
                        End If
                        rs.Close()
                    End If

                    ' When the start is after DateTo, the loop would never reach it, so it exits
                    ' after the first day. At most one day is counted in that case.
                    If date1 > date2 Then
                        Exit While
                    End If
                    date1 = DateAdd(DateInterval.Day, 1, date1)
                End While

                If xDays < CInt(Session("AllowCancelAfterDays")) Then
                    checkLateFiling = 1
                Else
                    checkLateFiling = 0
                End If

            ElseIf LeaveType.ToUpper = "NEL" Or LeaveType.ToUpper = "PL" Then
                ' NEL and PL use plain calendar days, so weekends and holidays count. For example,
                ' from the 1st to the 4th gives 3.
                If DateDiff(DateInterval.Day, dteFrom, CDate(DateTo)) < CInt(Session("AllowCancelAfterDays")) Then
                    checkLateFiling = 1
                Else
                    checkLateFiling = 0
                End If

            End If

        Catch ex As Exception
            CatchErrors()
        End Try
    End Function

    Private Function IsTime(ByVal varTime As String) As Boolean
        ' Accepts hours 0–23 with one or two digits and exactly two minute digits. "7:05" and
        ' "23:59" match; "24:00" and "7:5" do not.
        Dim time As Regex = New Regex("^([0-9]|0[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$")

        IsTime = time.IsMatch(varTime)
    End Function

End Class
