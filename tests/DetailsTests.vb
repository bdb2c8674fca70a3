''' <summary>
''' eLeaveFiling.aspx, a filed leave (issue 6): its details, attachments and signatures, cancelling it (from the grid
''' and from the details), the cancellation cut-off, sorting and paging the grid, resetting the filing form and
''' removing a picked attachment. The leaves are put in straight into LeaveH/LeaveD for employee 10004 (E0004) or
''' 10005 (E0005); the grid lists them newest first, so the last one put in is row 0.
''' </summary>
Public Class DetailsTests
    ''' <summary>
    ''' Resolves four directories up from the test output folder to the site's src folder.
    ''' Attachments and signature images are written under it, and the page then refers to them by a
    ''' path relative to that folder.
    ''' </summary>
    Private Shared ReadOnly Web As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../src"))

    ''' <summary>A filed leave of every day from .. to (one day each), with the officers of the employee.</summary>
    Private Shared Function NewLeave(empCode As String, code As String, from As Date, [to] As Date, reason As String,
                                     Optional status As String = "Pending", Optional cancelled As Boolean = False) As Integer
        ' Runs as one statement with three CTEs. e picks the employee by EmpCode; h inserts the
        ' header, copies both superior codes and looks up their emails by BioCode; d adds one
        ' LeaveD row per day from generate_series over LeaveDateFrom..LeaveDateTo, both ends
        ' included. LeaveConsumed is to - from + 1, so a 30..31 range gives 2. The reason fills
        ' EmpRemarks and every detail row's Reason and Remarks, and the header RowID is returned.
        Return CInt(Db.Scalar(
            "WITH e AS (SELECT * FROM hr.Employees WHERE EmpCode = @p1), " &
            "h AS (INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, LeaveHrsFrom, LeaveHrsTo, LeaveConsumed, " &
            "  Officer, OfficerEmail, Officer2, OfficerEmail2, EmpRemarks, Status, Cancelled) " &
            "  SELECT e.EmpCode, @p2, @p3, @p4, '08:00', '17:00', @p4::date - @p3::date + 1, e.SuperiorCode, " &
            "  (SELECT EmailAdd FROM hr.Employees WHERE BioCode = e.SuperiorCode), e.Superior2Code, " &
            "  (SELECT EmailAdd FROM hr.Employees WHERE BioCode = e.Superior2Code), @p5, @p6, @p7 FROM e RETURNING *), " &
            "d AS (INSERT INTO LeaveD (LeaveHID, EmpCode, BioCode, LeaveCode, LeaveDate, TimeFrom, TimeTo, Deduct, PerDayConsumed, Reason, Remarks) " &
            "  SELECT h.RowID, h.EmpCode, e.BioCode, h.LeaveCode, g, '08:00', '17:00', 1, 1, @p5, @p5 " &
            "  FROM h, e, generate_series(h.LeaveDateFrom, h.LeaveDateTo, interval '1 day') g) " &
            "SELECT RowID FROM h", empCode, code, from, [to], reason, status, cancelled))
    End Function

    ''' <summary>
    ''' Asserting the landing page here makes a failed login fail at once, not at some later lookup.
    ''' </summary>
    Private Shared Function Logged(biocode As String, password As String) As Browser
        Dim b As New Browser
        b.Login(biocode, password)
        Assert.Contains("eLeaveFiling.aspx", b.Url.AbsolutePath)
        Return b
    End Function

    ''' <summary>The value of the input with this id.</summary>
    Private Shared Function InputValue(b As Browser, id As String) As String
        ' Matches the first input tag whose id attribute is exactly id, then HTML-decodes its
        ' value attribute. When the tag or the value is absent, the empty group gives "" and not
        ' Nothing.
        Dim tag = Regex.Match(b.Html, "<input[^>]*id=""" & id & """[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The visible cell texts of grdLeave's data rows (cells 1-5: date filed, days, deductible, type, status).</summary>
    Private Shared Function GridRows(b As Browser) As List(Of String())
        ' The lazy match ends at the first </table> after grdLeave. Only tr elements carrying an
        ' onclick attribute are kept as data rows. In each cell, inner tags are stripped, entities
        ' decoded and whitespace trimmed; cell 0 is kept, which is why status is index 5.
        Dim table = Regex.Match(b.Html, "<table[^>]*id=""grdLeave"".*?</table>", RegexOptions.Singleline).Value
        Dim rows As New List(Of String())
        For Each r As Match In Regex.Matches(table, "<tr[^>]*onclick[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            rows.Add(Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).
                     Select(Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]+>", "")).Trim()).ToArray())
        Next
        Return rows
    End Function

    Private Shared Function CancelMails() As Integer
        ' Every captured message is counted, so callers compare the count before and after an
        ' action, not an absolute number.
        Return Mail.Messages().Where(Function(m) m.Contains("CANCELLATION OF YOUR APPLICATION LEAVE") AndAlso m.Contains("employee@eleave.test")).Count()
    End Function

    Private Shared Function OfficerBadge() As Integer
        ' Uses a fresh browser so the caller's session is untouched; CInt throws if the badge
        ' label is not rendered.
        Dim o = Logged("10003", "off1123")
        Return CInt(o.Text("lblOfficer1Notif"))
    End Function

    <Fact>
    Public Sub ClickingALeaveShowsItsDetailsAttachmentsAndSignatures()
        ' Two days, a month ahead, so the grid shows 2 days and no cancellation cut-off applies.
        Dim from = Date.Today.AddDays(30), [to] = from.AddDays(1)
        ' The random suffix makes the reason unique, so the text checks below cannot match another
        ' test's leave.
        Dim id = NewLeave("E0004", "VL", from, [to], "Details trip " & Guid.NewGuid().ToString("N").Substring(0, 6))
        Dim reason = CStr(Db.Scalar("SELECT EmpRemarks FROM LeaveH WHERE RowID = @p1", id))
        ' from.ToString("MM/dd/yyyy") contains slashes, so Path.Combine makes month, day and year
        ' nested folders under the biocode folder.
        Dim folder = IO.Path.Combine(Web, "js/UploadFiles/10004", from.ToString("MM/dd/yyyy"))
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "ticket" & id & ".pdf"), "%PDF-1.4 ticket " & id)
        ' The UploadFiles row ties the file to biocode 10004 and the leave's from/to dates; the
        ' details grid is then expected to list it.
        Db.Scalar("INSERT INTO UploadFiles (Biocode, FileName, Size, ""from"", ""to"") VALUES ('10004', @p1, '1 KB', @p2, @p3)", "ticket" & id & ".pdf", from, [to])
        Dim sig = IO.Path.Combine(Web, "images/Signature")
        ' Both images are named by the leave's RowID; only the Filling path is checked in the
        ' HTML.
        For Each s In {"Filling", "Approval"}
            IO.Directory.CreateDirectory(IO.Path.Combine(sig, s))
            IO.File.WriteAllBytes(IO.Path.Combine(sig, s, id & ".png"), {137, 80, 78, 71})
        Next
        ' The Finally removes the written files even when an assertion fails. The folders, the
        ' leave and the UploadFiles row stay.
        Try
            Dim b = Logged("10004", "emp123")
            ' Select$0 picks row 0, the newest leave, which is the one just inserted.
            b.Post("", Nothing, "grdLeave", "Select$0")
            Assert.Contains("$('#modDetailsFiledLeave').modal('show')", b.Html)
            Assert.Equal(from, CDate(InputValue(b, "txtFiledDateFrom")))
            Assert.Equal([to], CDate(InputValue(b, "txtFiledDateTo")))
            Assert.Equal("2", InputValue(b, "txtFiledDays"))
            Assert.Equal("VL", InputValue(b, "txtFiledLeaveType"))
            Assert.Equal("08:00 - 17:00", InputValue(b, "txtFiledTime"))
            Assert.Equal(reason, InputValue(b, "txtFiledReason"))
            ' The employee box shows the same text as the reason because NewLeave puts it in both
            ' EmpRemarks and the detail rows.
            Assert.Equal(reason, InputValue(b, "txtFiledEmployee"))
            Assert.Equal("Pending", b.Text("lblFiledStatus"))
            Assert.Contains("ticket" & id & ".pdf", b.Text("grdDetailsFiledLeave2"))
            Assert.Equal("Garcia, Emil D", b.Text("lblFillerSignatures"))
            Assert.Equal("Santos, Oscar B", b.Text("lblApproverSignatures"))
            Assert.Null(b.Text("lblEndorserSignatures"))
            Assert.Contains("images/Signature/Filling/" & id & ".png", b.Html)
            Dim url = "js/UploadFiles/10004/" & from.ToString("MM/dd/yyyy") & "/ticket" & id & ".pdf"
            ' The quote before the path may come raw or HTML-encoded as &#39;, so both are
            ' accepted.
            Assert.Matches("SaveToDisk\((&#39;|')" & Regex.Escape(url), b.Html)

            ' Open the attachment: the viewer popup gets its address, which the site serves.
            Dim row = Regex.Match(b.Html, "<tr((?:(?!</tr>).)*)>ticket" & id & "\.pdf<", RegexOptions.Singleline).Value
            ' The row regex uses a tempered dot to stay inside the single tr whose cell starts
            ' with the file name. From that row the view button's full control name is taken and
            ' posted as the event target.
            Dim view = Regex.Match(row, "(grdDetailsFiledLeave2\$\w+\$btnViewAttachment)").Groups(1).Value
            b.Post("", Nothing, view)
            Assert.Contains("GetPDFFile('" & url & "')", b.Html)
            Assert.Matches("id=""panViewPDF""[^>]*display:\s*block", b.Html)
            ' A new browser with no login fetches the file, so serving it must not depend on the
            ' session.
            Assert.Equal("%PDF-1.4 ticket " & id, New Browser().Get(url))
        Finally
            IO.File.Delete(IO.Path.Combine(folder, "ticket" & id & ".pdf"))
            For Each s In {"Filling", "Approval"}
                IO.File.Delete(IO.Path.Combine(sig, s, id & ".png"))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub CancellingFromTheGridCancelsMailsLogsAndGivesTheBalanceBack()
        ' A two-day VL, so cancelling must give exactly 2 credits back.
        Dim id = NewLeave("E0004", "VL", Date.Today.AddDays(20), Date.Today.AddDays(21), "Grid cancel")
        ' Other tests also add officer counts and mails, so only the change across this cancel is
        ' checked.
        Dim badge = OfficerBadge(), mails = CancelMails()
        Dim b = Logged("10004", "emp123")
        Dim vl = CDbl(b.Text("lblVL"))
        ' The first btnCancelRow in the HTML belongs to row 0, the leave just inserted.
        b.Post("", Nothing, Regex.Match(b.Html, "(grdLeave\$\w+\$btnCancelRow)").Groups(1).Value)
        Assert.Contains("$('#modalCancel').modal('show')", b.Html)
        ' The remarks contain the id, so the CancelRemarks check reads back this test's own text.
        b.Post("btnCancelLeave", New Dictionary(Of String, String) From {{"txtCancelRemarks", "Plans changed " & id}})

        Assert.Contains("Your filed leave has been cancelled.", b.Html)
        Assert.Equal(True, Db.Scalar("SELECT Cancelled FROM LeaveH WHERE RowID = @p1", id))
        Assert.Equal("Plans changed " & id, CStr(Db.Scalar("SELECT CancelRemarks FROM LeaveH WHERE RowID = @p1", id)))
        Assert.Equal("Cancelled", GridRows(b)(0)(5))
        Assert.Equal(vl + 2, CDbl(b.Text("lblVL")))
        ' The LIKE pattern ends in two spaces and the id with no trailing %, so RowID 12 does not
        ' match a log for RowID 112.
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'Cancelled ticket' AND LogDesc LIKE '%HRowID :  ' || @p1", id.ToString()))
        Assert.Equal(badge - 1, OfficerBadge())
        Assert.Equal(mails + 1, CancelMails())
    End Sub

    <Fact>
    Public Sub CancellingFromTheDetailsCancelsTheLeave()
        ' The leave is three days ahead, well inside the cut-off, so no cut-off message is
        ' expected before cancelling.
        Dim id = NewLeave("E0004", "SL", Date.Today.AddDays(3), Date.Today.AddDays(3), "Details cancel")
        Dim mails = CancelMails()
        Dim b = Logged("10004", "emp123")
        b.Post("", Nothing, "grdLeave", "Select$0")
        Assert.Null(b.Text("lblerrCancellation"))
        ' Cancelling from the details opens the same modal as the grid button, with a prompt for
        ' the reason.
        b.Post("", Nothing, "LinkCancel")
        Assert.Contains("$('#modalCancel').modal('show')", b.Html)
        Assert.Contains("Please enter reason for cancellation of leave.", b.Html)
        b.Post("btnCancelLeave", New Dictionary(Of String, String) From {{"txtCancelRemarks", "Not sick after all"}})

        Assert.Contains("Your filed leave has been cancelled.", b.Html)
        Assert.Equal(True, Db.Scalar("SELECT Cancelled FROM LeaveH WHERE RowID = @p1", id))
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'Cancelled ticket' AND LogDesc LIKE '%HRowID :  ' || @p1", id.ToString()))
        Assert.Equal(mails + 1, CancelMails())
    End Sub

    <Fact>
    Public Sub CancellingWithoutAReasonAsksForOneAndChangesNothing()
        Dim id = NewLeave("E0004", "VL", Date.Today.AddDays(15), Date.Today.AddDays(15), "No reason")
        Dim b = Logged("10004", "emp123")
        b.Post("", Nothing, Regex.Match(b.Html, "(grdLeave\$\w+\$btnCancelRow)").Groups(1).Value)
        ' Empty remarks must keep the modal open and leave both the Cancelled flag and the log
        ' untouched.
        b.Post("btnCancelLeave", New Dictionary(Of String, String) From {{"txtCancelRemarks", ""}})
        Assert.Equal("Please enter the reason for cancelling.", b.Text("lblCancelRemarks"))
        Assert.Contains("$('#modalCancel').modal('show')", b.Html)
        Assert.Equal(False, Db.Scalar("SELECT Cancelled FROM LeaveH WHERE RowID = @p1", id))
        Assert.Equal(0L, Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'Cancelled ticket' AND LogDesc LIKE '%HRowID :  ' || @p1", id.ToString()))
    End Sub

    ''' <summary>A leave may be cancelled until 7 days (AllowCancelAfterDays) after its last day; a cancelled or
    ''' disapproved one shows no cancel link and no cut-off message.</summary>
    <Fact>
    Public Sub CancellationCutOff()
        ' With today as t: the leave ending at t-8 is one day past the 7-day limit (message, no
        ' link); the leave ending at t-7 is exactly on the limit and may still be cancelled.
        Dim t = Date.Today
        ' Row order in the grid: the last one put in first.
        NewLeave("E0004", "VL", t.AddDays(-9), t.AddDays(-8), "Past the cut-off")           ' row 4
        NewLeave("E0004", "VL", t.AddDays(-7), t.AddDays(-7), "Last day of the cut-off")    ' row 3
        NewLeave("E0004", "VL", t.AddDays(10), t.AddDays(10), "Ahead")                     ' row 2
        NewLeave("E0004", "VL", t.AddDays(-20), t.AddDays(-20), "Cancelled", cancelled:=True)   ' row 1
        NewLeave("E0004", "SL", t.AddDays(-2), t.AddDays(-2), "Disapproved", status:="Disapproved") ' row 0
        Dim b = Logged("10004", "emp123")
        ' (row, cut-off message shown, cancel link enabled)
        For Each x In {(4, True, False), (3, False, True), (2, False, True), (1, False, False), (0, False, False)}
            ' Each tuple is (row, cut-off message shown, cancel link enabled); all five rows are
            ' selected in turn on one page.
            b.Post("", Nothing, "grdLeave", "Select$" & x.Item1)
            Assert.Equal(x.Item2, b.Text("lblerrCancellation") IsNot Nothing)
            ' A disabled ASP.NET LinkButton renders without href, so the presence of href on
            ' LinkCancel stands for enabled.
            Assert.Equal(x.Item3, Regex.Match(b.Html, "<a[^>]*id=""LinkCancel""[^>]*>").Value.Contains("href="))
        Next
        ' The grid's cancel button is gone for a cancelled or disapproved leave.
        Dim buttons = Regex.Matches(b.Html, "grdLeave\$(\w+)\$btnCancelRow").Cast(Of Match).Select(Function(m) m.Groups(1).Value).Distinct().Count()
        Dim rows = GridRows(b)
        Assert.Equal({"Disapproved", "Cancelled"}, rows.Take(2).Select(Function(r) r(5)))
        ' Earlier tests' leaves for E0004 also appear on the page. The expected button count is
        ' therefore taken from the visible rows, not fixed.
        Assert.Equal(rows.Where(Function(r) r(5) <> "Cancelled" AndAlso r(5) <> "Disapproved").Count(), buttons)
    End Sub

    <Fact>
    Public Sub SortingTheGridByAColumnBothWays()
        ' Using E0005 keeps these rows away from the E0004 tests; the two leaves last 3 days and 1
        ' day.
        NewLeave("E0005", "VL", Date.Today.AddDays(40), Date.Today.AddDays(42), "Sort three")
        NewLeave("E0005", "VL", Date.Today.AddDays(45), Date.Today.AddDays(45), "Sort one")
        Dim b = Logged("10005", "emp223")
        ' The first Sort$Days posting gives descending days, and posting it again flips to
        ' ascending.
        b.Post("", Nothing, "grdLeave", "Sort$Days")
        Dim days = GridRows(b).Select(Function(r) CDbl(r(2))).ToList()
        Assert.True(days.Count >= 2)
        Assert.Equal(days.OrderByDescending(Function(d) d).ToList(), days)
        Dim most = days.First()
        b.Post("", Nothing, "grdLeave", "Sort$Days")
        days = GridRows(b).Select(Function(r) CDbl(r(2))).ToList()
        Assert.Equal(days.OrderBy(Function(d) d).ToList(), days)
        ' The 3-day and 1-day leaves are both present, so the smallest value must be strictly
        ' below the previous largest.
        Assert.True(days.First() < most)
    End Sub

    <Fact>
    Public Sub PagingThroughMoreLeavesThanAPageHolds()
        ' Tops E0005 up to at least 12 leaves. With n = 5, i runs from 5 to 11 and adds 7; with n
        ' of 12 or more, nothing is added. Each leave gets a distinct day, 60 + i days ahead.
        Dim n = CInt(CLng(Db.Scalar("SELECT count(*) FROM LeaveH WHERE EmpCode = 'E0005'")))
        For i = n To 11
            NewLeave("E0005", "SL", Date.Today.AddDays(60 + i), Date.Today.AddDays(60 + i), "Page " & i)
        Next
        Dim total = CInt(CLng(Db.Scalar("SELECT count(*) FROM LeaveH WHERE EmpCode = 'E0005'")))
        Dim b = Logged("10005", "emp223")
        ' The first page holds 10 rows.
        Assert.Equal(10, GridRows(b).Count)
        b.Post("", Nothing, "grdLeave", "Page$2")
        ' Page 2 shows the remainder, capped at 10; for example, a total of 12 leaves 2 rows.
        Assert.Equal(Math.Min(10, total - 10), GridRows(b).Count)
        ' The current page number is rendered as a plain span in the pager, not as a link.
        Assert.Matches("<span>2</span>", Regex.Match(b.Html, "<table[^>]*id=""grdLeave"".*?</table>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub ResetClearsTheFilingForm()
        Dim b = Logged("10004", "emp123")
        b.Post("", Nothing, "btnAdd")
        ' btnReset is posted together with typed values, so the values must not survive the
        ' reset's round trip.
        b.Post("btnReset", New Dictionary(Of String, String) From {
            {"txtDateTo", Date.Today.AddDays(5).ToString("MM/dd/yyyy")}, {"txtReason", "typed then reset"},
            {"txtEmpRemarks", "remarks then reset"}, {"txtOtherEmail", "someone@eleave.test"}})
        Assert.Equal("", InputValue(b, "txtDateTo"))
        Assert.Equal("", InputValue(b, "txtOtherEmail"))
        Assert.DoesNotContain("typed then reset", b.Html)
        Assert.DoesNotContain("remarks then reset", b.Html)
        Assert.Contains("$('#modFileLeave').modal('show')", b.Html)
    End Sub

    <Fact>
    Public Sub RemovingAPickedAttachmentBeforeSubmitting()
        Dim b = Logged("10004", "emp123")
        b.Post("", Nothing, "btnAdd")
        ' (8 - DayOfWeek) Mod 7 is the number of days to the next Monday, 0 when today is Monday.
        ' For example, on a Wednesday it is 5, so the chosen day is 19 days ahead.
        Dim day = Date.Today.AddDays(14 + (8 - CInt(Date.Today.DayOfWeek)) Mod 7).ToString("MM/dd/yyyy")   ' a Monday
        ' Choosing SL posts back through drpTypesOfLeaves, carrying the dates with it.
        b.Post("", New Dictionary(Of String, String) From {{"drpTypesOfLeaves", "SL"}, {"txtDateFrom", day}, {"txtDateTo", day}}, "drpTypesOfLeaves")
        b.PostFiles("", New Dictionary(Of String, Tuple(Of String, Byte())) From {
            {"fleUpload", Tuple.Create("medcert.pdf", Text.Encoding.ASCII.GetBytes("%PDF-1.4 medcert"))}})
        Assert.Equal("medcert.pdf", b.Text("lblFileUploaded"))
        b.Post("", Nothing, "cmdRemoveAttachment")
        Assert.Equal("", b.Text("lblFileUploaded"))
        ' The removeAttachment() script is emitted so the browser-side file input is cleared too.
        Assert.Contains("removeAttachment();", b.Html)
        ' A plain postback with no event target checks that the removed name does not come back;
        ' the If turns a label that is not rendered into "".
        b.Post("", Nothing, "", "")
        Assert.Equal("", If(b.Text("lblFileUploaded"), ""))
    End Sub
End Class
