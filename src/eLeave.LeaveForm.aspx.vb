' Re-checks the leave filing form each time one of its inputs changes. Every error label and
' applied count is first reset and the balances redisplayed. Dates, times, leave type, day limits
' and late filing are then checked, and three stored procedures are called: one tests the time
' range, one works out per-day consumption and deduction, and one picks an optional panel to show.
' Results go to labels, and the per-day lists go to Session. The submit button is switched on or
' off along the way, and Exit Try stops at the first blocking error while still reopening the
' dialog.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports VB = Microsoft.VisualBasic
Imports AjaxControlToolkit
Imports System.Math

Partial Class eLeave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each run rebuilds the form state from the current inputs, so a value left from an earlier
    ''' selection shows only if this pass sets it again.
    ''' </summary>
    Protected Sub LeaveFormInput_Changed(sender As Object, e As EventArgs)
        Try

            ' One recordset variable is reused for several queries in turn, and it is closed
            ' before each new query is assigned to it.
            Dim objRs2 As New ADODB.Recordset
            Dim strSQLqueryString As String = ""
            Dim DateFiled As Date
            Dim DateFrom As String = ""
            Dim DateTo As String = ""
            Dim dtfrom As String = ""
            Dim dtTo As String = ""
            Dim TF As String = ""
            Dim TT As String = ""

            ' All warnings are hidden first, so the page shows only the problems found in this
            ' pass.
            lblLateFiling.Visible = False
            lblerrTypesOfLeaves.Visible = False
            lblDuplicateTypesOfLeaves.Visible = False
            lblNoRemainingBalance.Visible = False
            lblInvalidMLMinDays.Visible = False
            lblInvalidMLMaxDays.Visible = False
            lblInvalidUTDay.Visible = False
            lblInvalidEMLLDays.Visible = False
            lblInvalidTimeTo.Visible = False
            lblInvalidTimeFrom.Visible = False
            lblInvalidMCWMaxDays.Visible = False

            lblWeekendDateFrom.Visible = False
            lblWeekendDateTo.Visible = False
            lblInvalidExtension.Visible = False
            lblReqFileUpload.Visible = False
            lblLimitFileUpload.Visible = False
            lblUploadedFile.Visible = False


            'Date From
            lblerrDateFrom.Visible = False
            lblInvalidDateFrom.Visible = False

            'Time To
            lblerrTimeTo.Visible = False

            'Date To
            lblerrDateTo.Visible = False
            lblInvalidDateTo.Visible = False

            'Reason
            lblerrReason.Visible = False

            'Electric Break
            lblerrdvElecBreakTime.Visible = False

            'Employee Remarks
            lblerrEmpRemarks.Visible = False

            dvWithLunchBreak.Visible = False
            dvElecBreakTime.Visible = False
            dvChargeToVL.Visible = False
            dvAttach.Visible = False
            ' These are reset before any check, so an early exit leaves zeros rather than figures
            ' from an earlier range or leave type.
            lblDeductible.Text = "0"

            btnSubmit.Enabled = True

            lblAppliedVL.Text = 0
            lblAppliedSL.Text = 0
            lblAppliedML.Text = 0
            lblAppliedPL.Text = 0
            lblAppliedSPL.Text = 0
            lblAppliedEMLL.Text = 0
            lblAppliedMCW.Text = 0

            ' This runs before any validation, so it happens even when a later check exits early.
            DisplayLeaveBalance()

            ' Validation runs only when AddFile is 1. Otherwise submit is disabled and Exit Sub
            ' also skips the script that reopens the dialog.
            If AddFile.Value = 1 Then

                If txtDateFrom.Text = "" Then
                    lblerrDateFrom.Visible = True
                    btnSubmit.Enabled = False
                    ' Exit Try jumps past End Try, so the dialog is still reopened with the error
                    ' label showing.
                    Exit Try
                Else
                    lblerrDateFrom.Visible = False
                End If

                If txtDateTo.Text = "" Then
                    lblerrDateTo.Visible = True
                    btnSubmit.Enabled = False
                    Exit Try
                Else
                    lblerrDateTo.Visible = False
                End If

                ' The two dates are compared as dates.
                If CDate(txtDateFrom.Text) > CDate(txtDateTo.Text) Then
                    lblInvalidDateTo.Visible = True
                    ' The inline display style is set together with Visible, and set to none when
                    ' hidden.
                    lblInvalidDateTo.Style.Add("display", "inline")
                    btnSubmit.Enabled = False
                    Exit Try
                Else
                    lblInvalidDateTo.Visible = False
                    lblInvalidDateTo.Style.Add("display", "none")
                End If

                Dim firstDay As Date
                Dim lastDay As Date

                ' Weekend warnings apply only to types other than ML, PL, EMLL and MCW, and only
                ' when the employee has no flexible working hour row. The warnings do not disable
                ' submit.
                If drpTypesOfLeaves.SelectedValue <> "ML" And drpTypesOfLeaves.SelectedValue <> "PL" And drpTypesOfLeaves.SelectedValue <> "EMLL" And drpTypesOfLeaves.SelectedValue <> "MCW" Then
                    strSQLqueryString = "SELECT * FROM fn_Employee_FlexibleWorkingHour () WHERE BioCode = ?"
                    objRs2 = ExecuteCommand(strSQLqueryString, Session("Biocode"))
                    If objRs2.EOF Then
                        firstDay = CDate(txtDateFrom.Text)
                        If firstDay.DayOfWeek = DayOfWeek.Saturday Or CDate(txtDateFrom.Text).DayOfWeek = DayOfWeek.Sunday Then
                            lblWeekendDateFrom.Visible = True
                        End If
                        lastDay = CDate(txtDateTo.Text)
                        If lastDay.DayOfWeek = DayOfWeek.Saturday Or lastDay.DayOfWeek = DayOfWeek.Sunday Then
                            lblWeekendDateTo.Visible = True
                        End If
                    End If
                    objRs2.Close()

                End If

                ' For day-shift employees, hour 18 turns off its minute list, so 18 can only be
                ' chosen on the hour.
                If Session("NightShift") = False Then

                    If drpFHours.SelectedValue = "18" Then
                        drpFMinutes.Enabled = False
                    Else
                        drpFMinutes.Enabled = True
                    End If

                    If drpTHours.SelectedValue = "18" Then
                        drpTMinutes.Enabled = False
                    Else
                        drpTMinutes.Enabled = True
                    End If

                End If

                ' Times become "HH:MM" strings that are compared as text below. That matches time
                ' order only when the values are zero-padded to two digits, like the "08" used
                ' further down.
                TF = drpFHours.SelectedValue & ":" & drpFMinutes.SelectedValue
                TT = drpTHours.SelectedValue & ":" & drpTMinutes.SelectedValue
                Dim NoOfDates As Integer
                Dim appDateFrom As Date
                Dim appDateTo As Date

                ' Each date is formatted with Session("dtFormat") and converted back to Date, so
                ' only whole days count. For example, the 3rd to the 5th gives NoOfDates = 2, and
                ' a single day gives 0.
                appDateFrom = CDate(txtDateFrom.Text).ToString(Session("dtFormat"))
                appDateTo = CDate(txtDateTo.Text).ToString(Session("dtFormat"))
                NoOfDates = DateDiff(DateInterval.Day, appDateFrom, appDateTo, VB.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                ' Only a same-day range needs the start time before the end time. Ranges over
                ' several days are left to sp_ComputeTime.
                If TF >= TT And NoOfDates = 0 Then
                    lblInvalidTimeFrom.Visible = True
                    lblInvalidTimeTo.Visible = True
                    btnSubmit.Enabled = False
                    Exit Try
                Else
                    lblInvalidTimeFrom.Visible = False
                    lblInvalidTimeTo.Visible = False
                End If

                '----------------------->Display Leave Type<-----------------------
                If drpTypesOfLeaves.SelectedValue = "" Then
                    lblerrTypesOfLeaves.Visible = True
                    btnSubmit.Enabled = False
                    Exit Try
                Else
                    lblerrTypesOfLeaves.Visible = False
                End If

                ' The charge-to-VL option applies only to EL and UT. For any other type it is
                ' unchecked and hidden, so its value cannot reach the deduction call.
                Select Case drpTypesOfLeaves.SelectedValue
                    Case "EL", "UT"
                        dvChargeToVL.Visible = True
                    Case Else
                        chkChargeToVL.Checked = False
                        dvChargeToVL.Visible = False
                        lblChargeToVLNoCredit.Visible = False
                End Select

                '--------------Avoid plotting Dateto for UT
                If drpTypesOfLeaves.SelectedValue = "UT" And txtDateFrom.Text <> "" And txtDateTo.Text <> "" Then
                    txtDateTo.Enabled = False
                    txtDateTo.Text = txtDateFrom.Text
                Else
                    txtDateTo.Enabled = True
                End If

                ' CheckMLOnGridview returns "MaxDays", "MinDays" or another value meaning valid.
                ' Whatever the result, the end hour is then forced to 18.
                If drpTypesOfLeaves.SelectedValue = "ML" Or drpTypesOfLeaves.SelectedValue = "EMLL" Or drpTypesOfLeaves.SelectedValue = "MCW" Then
                    Dim checkIfValid As String = CheckMLOnGridview()

                    If checkIfValid = "MaxDays" Then
                        If drpTypesOfLeaves.SelectedValue = "EMLL" Then
                            lblInvalidEMLLDays.Visible = True
                        ElseIf drpTypesOfLeaves.SelectedValue = "MCW" Then
                            lblInvalidMCWMaxDays.Visible = True
                        Else
                            lblInvalidMLMaxDays.Visible = True
                            lblInvalidMLMinDays.Visible = False
                        End If


                        btnSubmit.Enabled = False
                        ' Resetting the reason to its first entry makes the reason check at the
                        ' end show its error and keep submit disabled.
                        drpReason.SelectedIndex = 0
                    ElseIf checkIfValid = "MinDays" Then
                        If drpTypesOfLeaves.SelectedValue = "EMLL" Then
                            lblInvalidEMLLDays.Visible = True
                        Else
                            lblInvalidMLMaxDays.Visible = False
                            lblInvalidMLMinDays.Visible = True
                        End If

                        btnSubmit.Enabled = False
                        drpReason.SelectedIndex = 0
                    Else
                        If drpTypesOfLeaves.SelectedValue = "EMLL" Then
                            lblInvalidEMLLDays.Visible = False
                        Else
                            lblInvalidMLMaxDays.Visible = False
                            lblInvalidMLMinDays.Visible = False
                        End If

                        btnSubmit.Enabled = True
                    End If
                    drpTHours.SelectedValue = 18
                End If

                fleUpload.Enabled = True
                btnFileUpload.Enabled = True
                dvAttach.Visible = True

                If drpTypesOfLeaves.SelectedValue <> "" Then

                    lblerrTypesOfLeaves.Visible = False
                    drpReason.Enabled = True

                Else
                    drpReason.Enabled = False
                End If

                ' Late filing is judged from the start date. A result of 1 only shows a warning
                ' and does not block submit.
                DateFiled = CDate(txtDateFrom.Text)

                If checkLateFiling(Trim(drpTypesOfLeaves.SelectedValue) & "", DateFiled, "") = 1 Then
                    lblLateFiling.Visible = True

                Else

                    lblLateFiling.Visible = False
                End If

                DateFrom = CDate(txtDateFrom.Text).ToString(Session("dtFormat"))
                DateTo = CDate(txtDateTo.Text).ToString(Session("dtFormat"))

                LoadGrdDetails3(DateFrom, DateTo, grdLeaveDetails3)
                LoadDropDownReason(drpReason, drpTypesOfLeaves.SelectedValue)
                ' These date strings are joined with TF and TT, giving "date HH:MM" values that
                ' are passed to each procedure below.
                dtfrom = Convert.ToDateTime(CDate(txtDateFrom.Text).ToString(Session("dtFormat")))
                dtTo = Convert.ToDateTime(CDate(txtDateTo.Text).ToString(Session("dtFormat")))

                strSQLqueryString = "EXEC sp_ComputeTime ?, ?"
                objRs2 = ExecuteCommand(strSQLqueryString, dtfrom & " " & TF, dtTo & " " & TT)

                ' A true InvalidTime flag means the computed range is not acceptable, so submit is
                ' blocked.
                If objRs2.Fields("InvalidTime").Value Then
                    lblInvalidTimeTo.Visible = True
                    lblInvalidTimeFrom.Visible = True

                    btnSubmit.Enabled = False
                    Exit Try
                End If

                strSQLqueryString = "EXEC [sp_ComputeLeaveDeduction] ?, ?, ?, ?, ?, ?, ?"
                objRs2.Close()
                ' The charge-to-VL flag is sent as the text of a Boolean. The lunch break and
                ' break-time selections are also sent even when their panels are hidden.
                objRs2 = ExecuteCommand(strSQLqueryString, Session("Biocode"), dtfrom & " " & TF, dtTo & " " & TT, drpTypesOfLeaves.SelectedValue.ToString(), chkChargeToVL.Checked.ToString(), drpWithLunchBreak.SelectedValue, drpElecBreakTime.SelectedValue)

                Dim PerDayDeductible As ArrayList = New ArrayList
                Dim PerDayConsumed As ArrayList = New ArrayList
                Dim TimeFrom As ArrayList = New ArrayList
                Dim TimeTo As ArrayList = New ArrayList

                ' Each returned row is one day. Its consumed and deductible values and its times
                ' are collected in order into lists, which are stored in Session for later use.
                If objRs2.EOF = False Then
                    Do Until objRs2.EOF
                        PerDayConsumed.Add(objRs2.Fields("PerDayConsumed").Value)
                        PerDayDeductible.Add(objRs2.Fields("PerDayDeductible").Value)
                        TimeFrom.Add(objRs2.Fields("TimeFrom").Value)
                        TimeTo.Add(objRs2.Fields("TimeTo").Value)
                        objRs2.MoveNext()
                    Loop
                    ' After the loop the cursor is past the end, so MovePrevious returns it to the
                    ' last row, where the totals and balances are read. This needs a cursor that
                    ' can move backwards.
                    objRs2.MovePrevious()

                    lblLeaveConsumed.Text = objRs2.Fields("TotalConsumed").Value
                    Session("PerDayConsumed") = PerDayConsumed
                    AvailCreditBalance = objRs2.Fields("AvailableBalance").Value
                    lblDeductible.Text = objRs2.Fields("TotalDeductible").Value
                    Session("PerDayDeductible") = PerDayDeductible
                    lblNoRemainingBalance.Visible = False
                    Session("TimeFrom") = TimeFrom
                    Session("TimeTo") = TimeTo

                    Select Case drpTypesOfLeaves.SelectedValue
                        Case "VL", "SL", "ML", "PL", "SPL", "EMLL", "MCW"
                            ' The balance is rounded to 2 places before the check. For example, a
                            ' balance of 1.004 becomes 1.00, and 1.00 - 1.5 < 0 blocks submit. A
                            ' zero balance blocks submit even when nothing is consumed. EL and UT
                            ' are not in this list, so they get no balance check here.
                            If Round(AvailCreditBalance, 2) - lblLeaveConsumed.Text < 0 Or Round(AvailCreditBalance, 2) = 0 Then
                                ' For every type except SL, the times are reset to 08:00–18:00
                                ' when the balance is short.
                                If drpTypesOfLeaves.SelectedValue <> "SL" Then
                                    drpFHours.SelectedValue = "08"
                                    drpFMinutes.SelectedIndex = 0
                                    drpTHours.SelectedValue = "18"
                                    drpTMinutes.SelectedIndex = 0
                                End If

                                lblNoRemainingBalance.Visible = True
                                btnSubmit.Enabled = False

                            Else

                                btnSubmit.Enabled = True
                            End If

                    End Select
                    ' If charge-to-VL is ticked but nothing is consumed, it is cleared and a
                    ' no-credit note is shown.
                    If lblLeaveConsumed.Text <= 0 And chkChargeToVL.Checked = True Then
                        chkChargeToVL.Checked = False
                        lblChargeToVLNoCredit.Visible = True
                    End If

                    lblAppliedVL.Text = 0.0
                    lblAppliedSL.Text = 0.0
                    lblAppliedML.Text = 0.0
                    lblAppliedPL.Text = 0.0
                    lblAppliedSPL.Text = 0.0
                    lblAppliedEMLL.Text = 0.0
                    lblAppliedMCW.Text = 0.0

                    ' Only one leave type's applied and remaining labels are filled. With
                    ' charge-to-VL, EL or UT figures go to the VL labels. The email labels copy
                    ' the remaining balance.
                    If Trim(drpTypesOfLeaves.SelectedValue) & "" = "VL" Or chkChargeToVL.Checked = True Then

                        lblAppliedVL.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainVL.Text = objRs2.Fields("RemainingBalance").Value

                        lblEmailVL.Text = objRs2.Fields("RemainingBalance").Value


                    ElseIf Trim(drpTypesOfLeaves.SelectedValue) & "" = "SL" Then

                        lblAppliedSL.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainSL.Text = objRs2.Fields("RemainingBalance").Value

                        lblEmailSL.Text = objRs2.Fields("RemainingBalance").Value


                    ElseIf Trim(drpTypesOfLeaves.SelectedValue) & "" = "ML" Then

                        lblAppliedML.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainML.Text = objRs2.Fields("RemainingBalance").Value

                        lblEmailML.Text = objRs2.Fields("RemainingBalance").Value


                    ElseIf Trim(drpTypesOfLeaves.SelectedValue) & "" = "PL" Then

                        lblAppliedPL.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainPL.Text = objRs2.Fields("RemainingBalance").Value

                        lblEmailPL.Text = objRs2.Fields("RemainingBalance").Value


                    ElseIf Trim(drpTypesOfLeaves.SelectedValue) & "" = "SPL" Then

                        lblAppliedSPL.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainSPL.Text = objRs2.Fields("RemainingBalance").Value

                        lblEmailSPL.Text = objRs2.Fields("RemainingBalance").Value


                    ElseIf Trim(drpTypesOfLeaves.SelectedValue) & "" = "EMLL" Then

                        lblAppliedEMLL.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainEMLL.Text = objRs2.Fields("RemainingBalance").Value

                        lblEmailEMLL.Text = objRs2.Fields("RemainingBalance").Value

                    ElseIf Trim(drpTypesOfLeaves.SelectedValue) & "" = "MCW" Then

                        lblAppliedMCW.Text = objRs2.Fields("TotalConsumed").Value
                        lblRemainMCW.Text = objRs2.Fields("RemainingBalance").Value
                        lblEmailMCW.Text = objRs2.Fields("RemainingBalance").Value

                    End If

                    strSQLqueryString = "EXEC sp_Display_dvDropDown ?, ?, ?, ?"
                    objRs2.Close()
                    ' The result names one optional panel, lunch break or break time, and says
                    ' whether to show it. Only the first row is read.
                    objRs2 = ExecuteCommand(strSQLqueryString, Session("Biocode"), dtfrom & " " & TF, dtTo & " " & TT, drpTypesOfLeaves.SelectedValue.ToString())

                    If Not objRs2.EOF Then

                        Dim DIV = objRs2.Fields("dropdown").Value

                        If DIV = "dvWithLunchBreak" Then

                            dvWithLunchBreak.Visible = objRs2.Fields("Enabled").Value

                        ElseIf DIV = "dvElecBreakTime" Then

                            dvElecBreakTime.Visible = objRs2.Fields("Enabled").Value


                        End If


                    End If
                    objRs2.Close()
                Else

                    ' When no rows come back, the Session entries hold 0 instead of lists, so code
                    ' that reads them has to handle both forms.
                    lblLeaveConsumed.Text = 0
                    Session("PerDayConsumed") = 0
                    AvailCreditBalance = 0.0

                    lblDeductible.Text = 0
                    Session("PerDayDeductible") = 0
                End If

                ' The first reason entry is a placeholder, so a reason must be picked before
                ' submit is enabled.
                If drpReason.SelectedIndex = 0 Then
                    lblerrReason.Visible = True
                    btnSubmit.Enabled = False
                    Exit Try
                Else
                    lblerrReason.Visible = False
                    ' This runs after the balance check above, so a short balance keeps submit
                    ' disabled, and so does the SL rule below.
                    btnSubmit.Enabled = Not lblNoRemainingBalance.Visible

                    If drpTypesOfLeaves.SelectedValue = "SL" Then

                        ' SL can be submitted only when exactly one of deductible and consumed is
                        ' positive. For example, 1 and 0 is allowed, while 1 and 1 or 0 and 0
                        ' keeps submit disabled.
                        If (lblDeductible.Text > 0 And lblLeaveConsumed.Text = 0) Or (lblDeductible.Text = 0 And lblLeaveConsumed.Text > 0) Then

                            btnSubmit.Enabled = Not lblNoRemainingBalance.Visible

                        Else
                            btnSubmit.Enabled = False

                        End If

                    End If

                End If
            Else
                btnSubmit.Enabled = False
                Exit Sub
            End If

        Catch ex As Exception
            ' Any exception in the checks goes to CatchErrors, and the dialog is still reopened
            ' afterwards.
            CatchErrors()

        End Try

        ' The postback closes the client-side dialog, so this script reopens it with the updated
        ' state.
        ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")

    End Sub

End Class
