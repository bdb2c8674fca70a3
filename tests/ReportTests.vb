''' <summary>Issue 8: the report pages Leave_History.aspx, eLeaveReportsLeaveBalances.aspx and myAttendance.aspx.</summary>
Public Class ReportTests
    ' A test employee of its own: RPT01 / biocode 98101 (company C02, under officer 10003), VL 10 and SL 5 credits,
    ' with no leaves, time logs or test holiday left from an earlier run.
    Private Shared Sub Setup()
        ' Setup resets shared rows before each test. ON CONFLICT DO NOTHING keeps an employee row
        ' left by an earlier run. The LeaveBal upsert forces credits back to VL 10 and SL 5, with
        ' every other kind at 0. The deletes drop the employee's leaves and time logs and the test
        ' holiday, so each test counts only the rows it adds itself.
        Db.Scalar("INSERT INTO hr.Employees (EmpCode, BioCode, EmpLName, EmpFName, EmpMName, CompCode, Position, SuperiorCode, Password, DateHired)
                   VALUES ('RPT01', '98101', 'Report', 'Rita', 'T', 'C02', 'Clerk', '10003', 'rp123', '2020-01-06') ON CONFLICT DO NOTHING;
                   INSERT INTO LeaveBal (EmpCode, VL, SL) VALUES ('RPT01', 10, 5)
                   ON CONFLICT (EmpCode) DO UPDATE SET VL = 10, SL = 5, ML = 0, PL = 0, SPL = 0, EMLL = 0, MCW = 0;
                   DELETE FROM LeaveH WHERE EmpCode = 'RPT01';
                   DELETE FROM TK_Attendance WHERE BioCode = '98101';
                   DELETE FROM Holidays WHERE Description = 'Report test holiday'")
    End Sub

    ' A leave of RPT01 with one LeaveD row (deduction 1) per day from dateFrom to dateTo.
    Private Shared Sub AddLeave(code As String, dateFrom As Date, dateTo As Date, filed As Date, status As String,
                                Optional remarks As String = "", Optional cancelled As Boolean = False,
                                Optional chargeToVL As Boolean = False, Optional status2 As String = "Pending")
        ' One statement inserts the header, takes its RowID through RETURNING and adds one LeaveD
        ' row per day from generate_series, inclusive at both ends. A two-day leave gets
        ' LeaveConsumed 2 and two detail rows. Db.Scalar names parameters by argument position, so
        ' @p9 is status2 even though it sits between @p6 and @p7 in the VALUES list.
        Db.Scalar("WITH h AS (INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, LeaveConsumed, DaysDeductible,
                                                 Officer, EmpRemarks, DateFiled, Status, Status2, Cancelled, ChargeToVL)
                              VALUES ('RPT01', @p1, @p2, @p3, @p3::date - @p2::date + 1, 0,
                                      '10003', @p4, @p5, @p6, @p9, @p7, @p8) RETURNING RowID, LeaveCode, LeaveDateFrom, LeaveDateTo)
                   INSERT INTO LeaveD (LeaveHID, EmpCode, BioCode, LeaveCode, LeaveDate, Deduct, PerDayConsumed, Reason)
                   SELECT RowID, 'RPT01', '98101', LeaveCode, d, 0, 1, 'Report test'
                   FROM h, generate_series(LeaveDateFrom, LeaveDateTo, interval '1 day') d",
                  code, dateFrom, dateTo, remarks, filed, status, cancelled, chargeToVL, status2)
    End Sub

    Private Shared Sub AddTimeLog(day As Date, timeIn As String, timeOut As String, Optional obTrip As String = Nothing)
        ' A Nothing argument becomes DBNull, so the column is stored as NULL; an official-business
        ' day is written with no times at all.
        Db.Scalar("INSERT INTO TK_Attendance (BioCode, AttDate, TimeIn1, TimeOut1, OBTrip) VALUES ('98101', @p1, @p2::time, @p3::time, @p4)",
                  day, If(CObj(timeIn), DBNull.Value), If(CObj(timeOut), DBNull.Value), If(CObj(obTrip), DBNull.Value))
    End Sub

    ''' <summary>
    ''' Asserting the URL here makes a failed login or a redirect back to the login page fail at
    ''' once rather than later on a missing grid.
    ''' </summary>
    Private Shared Function Login(biocode As String, password As String, page As String) As Browser
        Dim b As New Browser
        b.Login(biocode, password)
        b.Get(page)
        Assert.Contains(page, b.Url.AbsolutePath)
        Return b
    End Function

    ''' <summary>
    ''' Arguments alternate key then value. The loop stops at Length - 2, so a trailing key with no
    ''' value is dropped, and a repeated key keeps its last value. Five arguments give i = 0 and 2,
    ''' which is two pairs.
    ''' </summary>
    Private Shared Function Values(ParamArray kv() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To kv.Length - 2 Step 2
            d(kv(i)) = kv(i + 1)
        Next
        Return d
    End Function

    Private Shared Function CellText(html As String) As String
        ' Strips tags, decodes entities and turns the non-breaking space that &nbsp; decodes to
        ' into a plain space before trimming, so an empty grid cell reads as "".
        Return WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]+>", "")).Replace(ChrW(160), " ").Trim()
    End Function

    ' The grid's header texts and its data rows (row class, cell texts), pager rows left out.
    Private Shared Function Grid(html As String, id As String) As (Head As List(Of String), Rows As List(Of (Css As String, Cells As List(Of String))))
        Dim start = html.IndexOf("id=""" & id & """")
        Dim head As New List(Of String), rows As New List(Of (String, List(Of String)))
        ' An absent grid gives empty lists, which the invalid-date check relies on.
        If start < 0 Then Return (head, rows)
        Dim part = html.Substring(start, html.IndexOf("</div>", start) - start)
        For Each m As Match In Regex.Matches(part, "<tr\b([^>]*)>(.*?)</tr>", RegexOptions.Singleline)
            ' A pager row holds a nested table. The lazy match ends at that inner </tr>, so the
            ' match contains <table and is skipped, which keeps pager rows out of Rows.
            If m.Groups(2).Value.Contains("<table") Then Continue For
            If m.Groups(2).Value.Contains("<th") Then
                head = Regex.Matches(m.Groups(2).Value, "<th[^>]*>(.*?)</th>", RegexOptions.Singleline).Select(Function(c) CellText(c.Groups(1).Value)).ToList()
            Else
                Dim css = Regex.Match(m.Groups(1).Value, "class=""([^""]*)""").Groups(1).Value
                rows.Add((css, Regex.Matches(m.Groups(2).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).Select(Function(c) CellText(c.Groups(1).Value)).ToList()))
            End If
        Next
        Return (head, rows)
    End Function

    ' The cells of the row whose cell under header `key` is `value`, by header.
    Private Shared Function RowOf(g As (Head As List(Of String), Rows As List(Of (Css As String, Cells As List(Of String)))), key As String, value As String) As Dictionary(Of String, String)
        ' Single throws when no row or more than one row holds the value, so each lookup also
        ' checks uniqueness. A key missing from the header gives index -1, and the Cells lookup
        ' throws.
        Dim k = g.Head.IndexOf(key)
        Dim row = g.Rows.Single(Function(r) r.Cells(k) = value)
        Return g.Head.Select(Function(h, i) (h, i)).ToDictionary(Function(x) x.h, Function(x) row.Cells(x.i))
    End Function

    ''' <summary>
    ''' Eleven approved VL leaves are filed on consecutive days and taken ten days after filing. A
    ''' pending SL, a disapproved VL and an approved VL filed after the to-date are added as well.
    ''' </summary>
    <Fact>
    Public Sub LeaveHistoryListsPagesAndDownloads()
        Setup()
        ' 12 characters plus 140 gives 152, which is past the 100-character cut.
        Dim longRemark = "Long remark " & New String("r"c, 140)
        For i = 1 To 11
            AddLeave("VL", New Date(2032, 5, i + 10), New Date(2032, 5, i + 10), New Date(2032, 5, i), "Approved", If(i = 1, longRemark, "short " & i))
        Next
        AddLeave("SL", New Date(2032, 5, 25), New Date(2032, 5, 25), New Date(2032, 5, 20), "Pending")
        AddLeave("VL", New Date(2032, 5, 26), New Date(2032, 5, 26), New Date(2032, 5, 21), "Disapproved")
        AddLeave("VL", New Date(2032, 7, 2), New Date(2032, 7, 2), New Date(2032, 7, 1), "Approved")
        Dim b = Login("10001", "hr123", "Leave_History.aspx")

        ' Not a date: nothing is run.
        b.Post("", Values("cmbEmployees", "98101", "cmbStatus", "ALL", "txtFromDate", "not a date", "txtToDate", "05/31/2032"), "cmdFilters")
        Assert.Empty(Grid(b.Html, "grdLeave").Rows)

        ' One leave type: every status.
        b.Post("", Values("cmbStatus", "SL", "txtFromDate", "05/01/2032"), "cmdFilters")
        ' Only the changed controls are posted; Browser.Post carries the rest, such as the
        ' employee and the to-date, over from the previous page.
        Dim g = Grid(b.Html, "grdLeave")
        Assert.Equal("Pending", RowOf(g, "Leave Type", "Sick Leave")("Status"))
        Assert.Single(g.Rows)

        ' ALL: the approved leaves filed in the range, 10 a page, 18 columns shown, remarks cut to 100 characters.
        b.Post("", Values("cmbStatus", "ALL"), "cmdFilters")
        g = Grid(b.Html, "grdLeave")
        ' Of the 14 leaves, only the 11 approved ones filed in range qualify, and the first page
        ' holds 10 of them.
        Assert.Equal(10, g.Rows.Count)
        Assert.Equal(18, g.Head.Count)
        Assert.Contains("Remarks", g.Head) : Assert.DoesNotContain("Full Remarks", g.Head)
        Assert.All(g.Rows, Sub(r) Assert.Equal(18, r.Cells.Count))
        Dim first = RowOf(g, "Date Filed", "05/01/2032")
        Assert.Equal(longRemark.Substring(0, 100) & "...", first("Remarks"))
        Assert.Equal("Report, Rita T", first("Employee")) : Assert.Equal("05/11/2032", first("From"))
        Assert.Equal("Approved", first("Status")) : Assert.Equal("Cruz, Olivia C", first("Approving Officer"))
        ' Posting with the grid as event target and Page$2 as argument does what the pager link
        ' does.
        b.Post("", Nothing, "grdLeave", "Page$2")
        g = Grid(b.Html, "grdLeave")
        ' The one row on page 2 is the leave filed first, so the newest filings are expected on
        ' page 1.
        Assert.Equal("05/11/2032", Assert.Single(g.Rows).Cells(2))

        ' Download: every row, with the full remarks.
        b.Post("", Nothing, "cmdDownload")
        g = Grid(b.Html, "grdLeave")
        ' The download holds all 11 rows instead of one page, and shows Full Remarks in place of
        ' the cut Remarks column.
        Assert.Equal(11, g.Rows.Count)
        Assert.Contains("Full Remarks", g.Head) : Assert.DoesNotContain("Remarks", g.Head)
        Assert.Equal(longRemark, RowOf(g, "Date Filed", "05/01/2032")("Full Remarks"))
        ' With no form element, the response is the exported grid alone, not a page carrying
        ' postback state.
        Assert.DoesNotContain("<form", b.Html)
    End Sub
    <Fact>
    Public Sub LeaveBalancesByCompanyAndDownload()
        Setup()
        ' A two-day approved VL gives VL used 2 and a balance of 10 - 2 = 8, while SL stays at 5
        ' with none used.
        AddLeave("VL", New Date(2033, 1, 10), New Date(2033, 1, 11), New Date(2033, 1, 5), "Approved")
        Dim b = Login("10001", "hr123", "eLeaveReportsLeaveBalances.aspx")
        ' Targeting the company list emulates its auto-postback, which is expected to refill the
        ' employee list for that company.
        b.Post("", Values("cmbCompanies", "C02"), "cmbCompanies")
        Assert.Contains("<option value=""98101"">Report, Rita T</option>", b.Html)
        b.Post("", Values("cmbFiledEmployees", "ALL", "txtAsofDate", "02/01/2033"), "cmdFilters")
        Dim g = Grid(b.Html, "grdList")
        Assert.Equal("Employee", g.Head(0))
        Assert.All(g.Rows, Sub(r) Assert.Equal("Second Company", r.Cells(g.Head.IndexOf("Company"))))
        Dim rita = RowOf(g, "Biocode", "98101")
        Assert.Equal({"Report, Rita T", "10", "2", "8", "5", "0", "5"},
                     {rita("Employee"), rita("VL Credits"), rita("VL Used"), rita("VL Balance"), rita("SL Credits"), rita("SL Used"), rita("SL Balance")})

        b.Post("", Nothing, "cmdDownload")
        Assert.DoesNotContain("<form", b.Html)
        Dim file = Grid(b.Html, "grdList")
        ' The export must match the screen: the same headers, the same row count and the same
        ' values for the test employee.
        Assert.Equal(g.Head, file.Head)
        Assert.Equal(g.Rows.Count, file.Rows.Count)
        Assert.Equal(rita.Values, RowOf(file, "Biocode", "98101").Values)
    End Sub

    ' Used days as of a date: approved, not cancelled leave days from 1 January of that year up to the date;
    ' a leave charged to VL counts as VL.
    <Theory>
    <InlineData("01/09/2033", 0, 0)>
    <InlineData("01/31/2033", 2, 1)>
    <InlineData("March 31, 2033", 3, 1)>
    <InlineData("12/31/2032", 1, 0)>
    Public Sub LeaveBalanceAsOfRule(asOf As String, vlUsed As Integer, slUsed As Integer)
        Setup()
        AddLeave("VL", New Date(2033, 1, 10), New Date(2033, 1, 10), New Date(2033, 1, 3), "Approved")
        ' This leave is filed in January but taken in March, so it counts only for the March as-of
        ' date: the leave date decides, not the filing date.
        AddLeave("VL", New Date(2033, 3, 7), New Date(2033, 3, 7), New Date(2033, 1, 3), "Approved")
        ' This leave is taken in the prior year, so it counts only for the year-end as-of date,
        ' which starts from 1 January of that year.
        AddLeave("VL", New Date(2032, 12, 28), New Date(2032, 12, 28), New Date(2032, 12, 1), "Approved")
        ' Charged to VL, this SL day adds to VL Used, so the January-end as-of gives 1 + 1 = 2 VL
        ' and, with the next SL day, 1 SL.
        AddLeave("SL", New Date(2033, 1, 17), New Date(2033, 1, 17), New Date(2033, 1, 18), "Approved", chargeToVL:=True)
        AddLeave("SL", New Date(2033, 1, 18), New Date(2033, 1, 18), New Date(2033, 1, 18), "Approved")
        ' The cancelled, disapproved, pending and Status2-disapproved leaves never count, even
        ' though all of them fall inside January.
        AddLeave("VL", New Date(2033, 1, 12), New Date(2033, 1, 12), New Date(2033, 1, 3), "Approved", cancelled:=True)
        AddLeave("VL", New Date(2033, 1, 13), New Date(2033, 1, 13), New Date(2033, 1, 3), "Disapproved")
        AddLeave("VL", New Date(2033, 1, 14), New Date(2033, 1, 14), New Date(2033, 1, 3), "Pending")
        AddLeave("VL", New Date(2033, 1, 19), New Date(2033, 1, 19), New Date(2033, 1, 3), "Approved", status2:="Disapproved")
        Dim b = Login("10001", "hr123", "eLeaveReportsLeaveBalances.aspx")
        b.Post("", Values("cmbFiledEmployees", "98101", "txtAsofDate", asOf), "cmdFilters")
        Dim rita = RowOf(Grid(b.Html, "grdList"), "Biocode", "98101")
        ' Each balance is credits minus used, against the 10 VL and 5 SL that Setup sets.
        Assert.Equal({vlUsed, 10 - vlUsed, slUsed, 5 - slUsed},
                     {CInt(rita("VL Used")), CInt(rita("VL Balance")), CInt(rita("SL Used")), CInt(rita("SL Balance"))})
    End Sub

    <Fact>
    Public Sub MyAttendanceMonthOtherEmployeePagesAndDownloads()
        Setup()
        For d = 1 To 31
            AddTimeLog(New Date(2033, 3, d), "07:58", "17:02")
        Next
        ' Officer 10003 is the superior that Setup gives the test employee, so that employee is
        ' expected in the team list.
        Dim b = Login("10003", "off1123", "myAttendance.aspx")
        ' First load: the current month, one row a day, for the user; the list shows the officer's team.
        Dim today = Date.Today, days = Date.DaysInMonth(today.Year, today.Month)
        Dim g = Grid(b.Html, "grdArchive")
        Assert.Equal(Math.Min(days, 31), g.Rows.Count)
        Assert.Equal(New Date(today.Year, today.Month, 1).ToString("MM/dd/yyyy"), g.Rows(0).Cells(0))
        ' The employee list starts on the logged-in officer's own biocode.
        Assert.Contains("<option selected=""selected"" value=""10003"">", b.Html)
        Assert.Contains("<option value=""98101"">Report, Rita T</option>", b.Html)

        ' 31 days at a page size of 10 make pages of 10, 10, 10 and 1, so page 4 holds only the
        ' 31st.
        b.Post("", Values("cmbEmployees", "98101", "txtFrom", "03/01/2033", "txtTo", "03/31/2033", "drpPageSize", "10"), "btnGo")
        g = Grid(b.Html, "grdArchive")
        Assert.Equal(10, g.Rows.Count)
        Assert.Equal({"03/01/2033", "07:58", "17:02"}, {g.Rows(0).Cells(0), g.Rows(0).Cells(g.Head.IndexOf("IN-1")), g.Rows(0).Cells(g.Head.IndexOf("OUT-1"))})
        b.Post("", Nothing, "grdArchive", "Page$4")
        Assert.Equal("03/31/2033", Assert.Single(Grid(b.Html, "grdArchive").Rows).Cells(0))

        b.Post("", Nothing, "btnDownload")
        Assert.DoesNotContain("<form", b.Html)
        Assert.Equal(31, Grid(b.Html, "grdArchive").Rows.Count)              ' every day, not only the page shown
    End Sub

    ' Row colours: late (time in after the schedule), holiday (wins over late), leave (an approved leave day or an
    ' official business/trip, wins over late); a pending leave or an on-time day is not marked.
    <Fact>
    Public Sub MyAttendanceFlags()
        Setup()
        ' The holiday falls on a day that also has a late log, which shows the holiday colour
        ' winning.
        Db.Scalar("INSERT INTO Holidays (HolidayDate, Description) VALUES ('2033-04-06', 'Report test holiday')")
        ' A time in of 08:30 with LATE 30 means an 08:00 start is expected.
        AddTimeLog(New Date(2033, 4, 4), "08:30", "17:00")
        AddTimeLog(New Date(2033, 4, 5), "07:50", "17:00")
        AddTimeLog(New Date(2033, 4, 6), "08:40", "17:00")
        AddLeave("VL", New Date(2033, 4, 7), New Date(2033, 4, 7), New Date(2033, 4, 1), "Approved")
        ' A trip with no times still marks the day as leave.
        AddTimeLog(New Date(2033, 4, 8), Nothing, Nothing, "Client visit")
        AddLeave("VL", New Date(2033, 4, 11), New Date(2033, 4, 11), New Date(2033, 4, 1), "Pending")
        ' A pending leave with an on-time log stays unmarked.
        AddTimeLog(New Date(2033, 4, 11), "07:55", "17:00")
        AddLeave("SL", New Date(2033, 4, 12), New Date(2033, 4, 12), New Date(2033, 4, 1), "Approved")
        ' A time in of 09:00 is late, but the approved SL makes leave win.
        AddTimeLog(New Date(2033, 4, 12), "09:00", "12:00")
        Dim b = Login("98101", "rp123", "myAttendance.aspx")
        Assert.DoesNotContain("id=""cmbEmployees""", b.Html)
        b.Post("", Values("txtFrom", "April 4, 2033", "txtTo", "April 12, 2033"), "btnGo")
        Dim g = Grid(b.Html, "grdArchive")
        ' Rows are keyed by their DATE cell, so a repeated date would make ToDictionary throw.
        Dim css = g.Rows.ToDictionary(Function(r) r.Cells(0), Function(r) r.Css)
        Assert.Equal({"late_attd", "", "Holiday_attd", "leave_attd", "leave_attd", "", "", "", "leave_attd"},
                     {css("04/04/2033"), css("04/05/2033"), css("04/06/2033"), css("04/07/2033"), css("04/08/2033"),
                      css("04/09/2033"), css("04/10/2033"), css("04/11/2033"), css("04/12/2033")})
        Dim row = RowOf(g, "DATE", "04/04/2033")
        Assert.Equal("30", row("LATE"))
        Assert.Equal("Report test holiday", RowOf(g, "DATE", "04/06/2033")("HOLIDAY"))
        Assert.Equal("Sick Leave", RowOf(g, "DATE", "04/12/2033")("LEAVE TYPE"))
    End Sub
End Class
