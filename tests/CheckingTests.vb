''' <summary>
''' The HR checking page (eLeaveChecking.aspx) driven as HR user 10001 does: filter, open a leave, mark it.
''' Each test files its own leaves on days of a random far-off week, so the date filter isolates them.
''' </summary>
Public Class CheckingTests
    ''' <summary>
    ''' One generator is shared, so tests within a run draw different weeks.
    ''' </summary>
    Private Shared ReadOnly Rnd As New Random()
    Private Shared ReadOnly SiteRoot As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../src"))

    Private Shared Function Week() As Date
        ' Adds 0 to 4999 whole weeks to 4 January 2100; for example, 3 gives 25 January 2100. Each
        ' test then files only inside those seven days.
        Return New Date(2100, 1, 4).AddDays(7 * Rnd.Next(0, 5000))
    End Function

    ''' <summary>A filed leave (header and day rows) of the employee, first officer approved; returns its RowID.</summary>
    Private Shared Function NewLeave(empCode As String, leaveCode As String, from As Date, days As Integer, remarks As String) As Integer
        Dim id = CInt(Db.Scalar(
            "INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, LeaveConsumed, Remarks, EmpRemarks, Officer, OfficerEmail," &
            " Officer2, OfficerEmail2, Status, ApproverRemarks, LeaveHrsFrom, LeaveHrsTo)" &
            " SELECT e.EmpCode, @p2, @p3, @p3 + (@p4 - 1) * interval '1 day', @p4, 'Reason ' || @p5, @p5, e.SuperiorCode, s.EmailAdd," &
            " e.Superior2Code, s2.EmailAdd, 'Approved', 'Supervisor ok', '08:00', '17:00' FROM hr.Employees e" &
            " LEFT JOIN hr.Employees s ON s.BioCode = e.SuperiorCode LEFT JOIN hr.Employees s2 ON s2.BioCode = e.Superior2Code" &
            " WHERE e.EmpCode = @p1 RETURNING RowID", empCode, leaveCode, from, days, remarks))
        ' Writes one LeaveD row per day from LeaveDateFrom to LeaveDateTo, each 08:00–17:00 and
        ' consuming one day.
        Db.Scalar("INSERT INTO LeaveD (LeaveHID, EmpCode, BioCode, LeaveCode, LeaveDate, TimeFrom, TimeTo, PerDayConsumed, Reason)" &
                  " SELECT h.RowID, h.EmpCode, e.BioCode, h.LeaveCode, d, '08:00', '17:00', 1, h.Remarks FROM LeaveH h" &
                  " JOIN hr.Employees e ON e.EmpCode = h.EmpCode, generate_series(h.LeaveDateFrom, h.LeaveDateTo, interval '1 day') d" &
                  " WHERE h.RowID = @p1", id)
        Return id
    End Function

    Private Shared Function OpenChecking() As Browser
        Dim b As New Browser
        b.Login("10001", "hr123")
        b.Get("eLeaveChecking.aspx")
        Return b
    End Function

    ''' <summary>Clicks Filter with the leave dates of the week (status ALL unless given) and the other filters.</summary>
    Private Shared Sub Filter(b As Browser, week As Date, Optional status As String = "ALL", Optional more As Dictionary(Of String, String) = Nothing)
        ' The To date is six days later, so the filter spans exactly the seven days of the week.
        Dim v As New Dictionary(Of String, String) From {
            {"cmbStatus", status}, {"txtFrom", week.ToString("MM/dd/yyyy")}, {"txtTo", week.AddDays(6).ToString("MM/dd/yyyy")}}
        If more IsNot Nothing Then
            ' Entries in more replace the defaults of the same key.
            For Each kv In more : v(kv.Key) = kv.Value : Next
        End If
        b.Post("", v, "cmdFilters")
    End Sub

    ''' <summary>The data rows of the leave grid (their inner HTML).</summary>
    Private Shared Function GridRows(b As Browser) As List(Of String)
        ' A row counts when its tr attributes carry a Select$n postback. Singleline lets the lazy
        ' .*? cross lines while stopping at that row's own </tr>.
        Return Regex.Matches(b.Html, "<tr[^>]*Select\$\d+[^>]*>(.*?)</tr>", RegexOptions.Singleline).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Private Shared Function Selected(b As Browser, id As String) As String
        Dim sel = Regex.Match(b.Html, "<select[^>]*id=""" & id & """.*?</select>", RegexOptions.Singleline).Value
        ' This needs selected before value in the option tag, and it gives an empty string when no
        ' option is selected.
        Return Regex.Match(sel, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function Shown(b As Browser, id As String) As Boolean
        ' A control the page does not render leaves no id in the HTML.
        Return Regex.IsMatch(b.Html, "id=""" & id & """")
    End Function

    ''' <summary>Filters to the week and clicks the (only) leave, then marks it with the status and remarks.</summary>
    Private Shared Sub Mark(b As Browser, week As Date, status As String, remarks As String)
        Filter(b, week)
        ' Select$0 only picks the intended leave because the week holds just one.
        b.Post("", Nothing, "grdLeave", "Select$0")
        b.Post("btnProceed", New Dictionary(Of String, String) From {{"cmbHRStatus", status}, {"txtHRRemarks", remarks}})
    End Sub

    <Fact>
    Public Sub FilterListsMatchingLeavesAndPages()
        Dim w = Week(), tag = Guid.NewGuid().ToString("N")
        ' The four leaves are: E0004 with a 2-day VL and a 1-day SL; E0005 with a 1-day VL and a
        ' 1-day SL, which is then marked Review.
        NewLeave("E0004", "VL", w, 2, tag)
        NewLeave("E0004", "SL", w.AddDays(1), 1, tag)
        NewLeave("E0005", "VL", w.AddDays(2), 1, tag)
        Dim reviewed = NewLeave("E0005", "SL", w.AddDays(3), 1, tag)
        Db.Scalar("UPDATE LeaveH SET HRStatus = 'Review' WHERE RowID = @p1", reviewed)
        Dim b = OpenChecking()

        Filter(b, w, more:=New Dictionary(Of String, String) From {{"cmbEmployees", "E0004"}, {"cmbLeaveType", "VL"}, {"cmbSubsidiary", "C01"}})
        Dim rows = GridRows(b)
        Assert.Single(rows)
        Assert.Contains("Garcia, Emil D", rows(0))
        ' The days cell of the E0004 VL must show 2.
        Assert.Matches(">\s*2\s*<", rows(0))

        Filter(b, w, "", New Dictionary(Of String, String) From {{"cmbEmployees", ""}, {"cmbLeaveType", ""}, {"cmbSubsidiary", "C02"}})
        Assert.Single(GridRows(b))                       ' blank status: Lim's unchecked leave, not the reviewed one
        ' "RE" lists only the leave marked Review, which shows the thumb-tack icon.
        Filter(b, w, "RE")
        Assert.Single(GridRows(b))
        Assert.Contains("fa-thumb-tack", GridRows(b)(0))
        Filter(b, w, "ALL", New Dictionary(Of String, String) From {{"cmbSubsidiary", ""}})
        ' Status ALL with no subsidiary lists all four leaves.
        Assert.Equal(4, GridRows(b).Count)

        ' Eight more one-day VL leaves on w + 4 bring the week to 12, which is 10 on page 1 and 2
        ' on page 2.
        Db.Scalar("INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, LeaveConsumed, Remarks)" &
                  " SELECT 'E0005', 'VL', @p1, @p1, 1, @p2 FROM generate_series(1, 8)", w.AddDays(4), tag)
        Filter(b, w)
        Assert.Equal(10, GridRows(b).Count)
        b.Post("", Nothing, "grdLeave", "Page$2")
        Assert.Equal(2, GridRows(b).Count)
    End Sub

    <Fact>
    Public Sub ClickedLeaveShowsItsDetails()
        Dim w = Week(), tag = Guid.NewGuid().ToString("N")
        Dim id = NewLeave("E0004", "VL", w, 2, tag)
        Dim folder = w.ToString("MM/dd/yyyy")
        ' Registers an upload for biocode 10004 dated over the leave's two days.
        Db.Scalar("INSERT INTO UploadFiles (Biocode, FileName, Size, ""from"", ""to"") VALUES ('10004', @p1, '1 KB', @p2, @p3)", tag & ".txt", w, w.AddDays(1))
        Dim file = IO.Path.Combine(SiteRoot, "js/UploadFiles/10004", folder, tag & ".txt")
        Dim sig = IO.Path.Combine(SiteRoot, "images/Signature/Filling", id & ".png")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file)) : IO.File.WriteAllText(file, tag)
        ' A small file at images/Signature/Filling/<id>.png is enough for the page to show the
        ' filer's signature link.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sig)) : IO.File.WriteAllBytes(sig, {137, 80, 78, 71})
        Try
            Dim b = OpenChecking()
            Filter(b, w)
            b.Post("", Nothing, "grdLeave", "Select$0")
            Assert.Contains("modDetailsFiledLeave').modal('show')", b.Html)
            Dim f = b.FormValues()
            Assert.Equal("VL", f("txtFiledLeaveType"))
            Assert.Equal(folder, f("txtFiledDateFrom"))
            Assert.Equal(w.AddDays(1).ToString("MM/dd/yyyy"), f("txtFiledDateTo"))
            Assert.Equal("2", f("txtFiledDays"))
            Assert.Equal("08:00 - 17:00", f("txtFiledTime"))
            Assert.Equal("Reason " & tag, f("txtFiledReason"))
            Assert.Equal(tag, f("txtFiledEmployee"))
            Assert.Equal("Supervisor ok", f("txtFiledSupervisor"))
            Assert.Equal("Approved", Selected(b, "drpfiledAuthorize2"))
            ' drpfiledAuthorize2 reflects the Approved status NewLeave set, while
            ' drpfiledAuthorize shows Pending.
            Assert.Equal("Pending", Selected(b, "drpfiledAuthorize"))

            Dim credits = Regex.Match(b.Html, "id=""grdRemainingBalance"".*?</table>", RegexOptions.Singleline).Value
            ' The expected VL is the BAL row of fn_LeaveBalanceComplete, written as CDbl formats
            ' it.
            Dim vl = CDbl(Db.Scalar("SELECT VL FROM fn_LeaveBalanceComplete('E0004') WHERE stat = 'BAL'"))
            Assert.Contains(">VL</th>", credits)
            Assert.Contains(">" & vl & "</td>", credits)

            Assert.Equal("Garcia, Emil D", b.Text("lblFillerSignatures"))
            Assert.Contains("images/Signature/Filling/" & id & ".png", b.Html)
            Assert.False(Shown(b, "ImgSignatureApproved"))

            ' The path sits inside SaveToDisk with HTML-encoded quotes (&#39;). Fetching it must
            ' return the file's text, the tag.
            Dim link = Regex.Match(b.Html, "SaveToDisk\(&#39;(js/UploadFiles/[^&]*" & tag & "\.txt)&#39;\)").Groups(1).Value
            Assert.Equal("js/UploadFiles/10004/" & folder & "/" & tag & ".txt", link)
            Assert.Equal(tag, b.Get(link))
        Finally
            ' This runs even when an assert fails, so the files never outlive the test.
            IO.File.Delete(file) : IO.File.Delete(sig)
        End Try
    End Sub

    <Fact>
    Public Sub ProcessedChangesStatusBadgeAndLog()
        Dim w = Week(), tag = Guid.NewGuid().ToString("N")
        Dim id = NewLeave("E0004", "VL", w, 1, tag)
        Dim b = OpenChecking()
        ' The HR badge count must drop by one once the new leave is processed.
        Dim before = CInt(b.Text("lblHRNotif"))
        Mark(b, w, "AP", "Checked " & tag)
        Assert.Contains("Leave has been processed.", b.Html)
        Assert.Equal(before - 1, CInt(b.Text("lblHRNotif")))
        ' Code AP is stored as the word Processed, with HR's remarks and HR's biocode as
        ' HRCheckedBy.
        Assert.Equal("Processed|Checked " & tag & "|10001", CStr(Db.Scalar("SELECT HRStatus || '|' || HRRemarks || '|' || HRCheckedBy FROM LeaveH WHERE RowID = @p1", id)))
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'HRDAO Checking' AND BioCode = '10001' AND LogDesc = @p1",
                                   "VL application of 10004 was PROCESSED by HRDAO 10001. HRowID : " & id))
    End Sub

    <Fact>
    Public Sub ProceedWithoutStatusOrRemarksChangesNothing()
        Dim w = Week(), tag = Guid.NewGuid().ToString("N")
        Dim id = NewLeave("E0005", "SL", w, 1, tag)
        Dim b = OpenChecking()
        Filter(b, w)
        b.Post("", Nothing, "grdLeave", "Select$0")
        b.Post("btnProceed", New Dictionary(Of String, String) From {{"cmbHRStatus", ""}, {"txtHRRemarks", "x"}})
        Assert.Equal("Please select a status.", b.Text("lblerrHRStatus"))
        ' A single space counts as no remarks.
        b.Post("btnProceed", New Dictionary(Of String, String) From {{"cmbHRStatus", "AP"}, {"txtHRRemarks", " "}})
        Assert.Equal("Please enter your remarks.", b.Text("lblerrHRRemarks"))
        Assert.Contains("modDetailsFiledLeave').modal('show')", b.Html)
        ' 301 characters still pass the page's checks but fail on save, so the modal stays open,
        ' HRStatus stays null and no log is written.
        b.Post("btnProceed", New Dictionary(Of String, String) From {{"cmbHRStatus", "AP"}, {"txtHRRemarks", New String("x"c, 301)}})
        Assert.DoesNotContain("Leave has been processed", b.Html)                     ' too long for the column: the update failed
        Assert.Contains("modDetailsFiledLeave').modal('show')", b.Html)
        Assert.Equal(DBNull.Value, Db.Scalar("SELECT HRStatus FROM LeaveH WHERE RowID = @p1", id))
        Assert.Equal(0L, Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogDesc LIKE @p1", "%HRowID : " & id))
    End Sub

    <Fact>
    Public Sub DisputeMailsEmployeeAndOfficers()
        Dim w = Week(), tag = Guid.NewGuid().ToString("N")
        NewLeave("E0004", "VL", w, 1, tag)
        Dim b = OpenChecking()
        Mark(b, w, "DI", "Lacking " & tag)
        Assert.Contains("Leave has been processed and sent.", b.Html)
        ' The unique tag picks only this test's mails: one to the employee and one to each
        ' officer.
        Dim mails = Mail.Messages().Where(Function(m) m.Contains("Lacking " & tag)).ToList()
        Assert.Equal(3, mails.Count)
        For Each who In {"employee@eleave.test|Dear Garcia, Emil D,|submit the lacking requirements",
                         "officer1@eleave.test|Dear Cruz, Olivia C,|The leave application of Garcia, Emil D",
                         "officer2@eleave.test|Dear Santos, Oscar B,|The leave application of Garcia, Emil D"}
            ' Each entry reads address|greeting|phrase.
            Dim p = who.Split("|"c)
            Dim m = mails.Single(Function(x) x.Contains("To: " & p(0)))
            Assert.Contains("Subject: APPLICATION STATUS OF Garcia, Emil D", m)
            Assert.Contains(p(1), m)
            Assert.Contains(p(2), m)
            Assert.Contains(">DISPUTE<", m)
            ' Every mail carries the leave date as MMM dd, yyyy, the type, the times, the reason
            ' and the supervisor's remark.
            For Each detail In {w.ToString("MMM dd, yyyy"), ">VL<", ">08:00<", ">17:00<", "Reason " & tag, "Supervisor ok"}
                Assert.Contains(detail, m)
            Next
        Next
    End Sub

    ''' <summary>The status rules: each status is stored and shown; Processed locks the leave, Dispute and Review
    ''' reopen with their status chosen; only Dispute mails.</summary>
    <Theory>
    <InlineData("AP", "Processed", "fa-lock")>
    <InlineData("DI", "Dispute", "fa-thumbs-down")>
    <InlineData("RE", "Review", "fa-thumb-tack")>
    Public Sub StatusRules(code As String, status As String, icon As String)
        Dim w = Week(), tag = Guid.NewGuid().ToString("N")
        Dim id = NewLeave("E0004", "SL", w, 1, tag)
        Dim b = OpenChecking()
        Mark(b, w, code, "Rule " & tag)
        Assert.Equal(status, CStr(Db.Scalar("SELECT HRStatus FROM LeaveH WHERE RowID = @p1", id)))
        Assert.Contains(icon, GridRows(b).Single())
        ' Only Dispute sends mail, three messages; the other statuses send none.
        Assert.Equal(If(code = "DI", 3, 0), Mail.Messages().Where(Function(m) m.Contains("Rule " & tag)).Count())

        b.Post("", Nothing, "grdLeave", "Select$0")
        Assert.Equal("Rule " & tag, b.FormValues()("txtHRRemarks"))
        ' Processed locks the leave: the button and combo are gone and only lblHRStatus shows the
        ' status. Dispute and Review keep the combo with their code selected.
        Assert.Equal(code <> "AP", Shown(b, "btnProceed"))
        Assert.Equal(code <> "AP", Shown(b, "cmbHRStatus"))
        If code = "AP" Then
            Assert.Equal("Processed", b.Text("lblHRStatus"))
        Else
            Assert.Equal(code, Selected(b, "cmbHRStatus"))
        End If
    End Sub
End Class
