''' <summary>Issue 9: the HR leave calendar (eLeaveCalendarHR.aspx) and leave maintenance (eLeaveMaintenance.aspx).</summary>
Public Class CalMaintTests
    ' Test employees of their own: CMT01 (company C02) and CMT02..CMT06 (C01), with fresh credits each run.
    Private Shared Sub Setup()
        ' Seeds six employees from generate_series, where i runs 1..6: EmpCode 'CMT0' || i and
        ' BioCode '9010' || i, so i = 2 gives CMT02 with biocode 90102, the biocode SelectEmployee
        ' later filters on. Only CMT01 gets company C02. ON CONFLICT DO NOTHING keeps reruns from
        ' failing on existing employees. The LeaveBal upsert resets every run to VL 10, SL 8, PL 7
        ' and EMLL 3, clears the cut-off and switches off the ML, SPL and MCW flags. Leaves of any
        ' CMT0 code, including CMT07, are deleted, so each test starts with no leaves.
        Db.Scalar("INSERT INTO hr.Employees (EmpCode, BioCode, EmpLName, EmpFName, EmpMName, CompCode, Position, Password, DateHired)
                   SELECT 'CMT0' || i, '9010' || i, 'Calmaint', (ARRAY['Tess','Carl','Dina','Eric','Fay','Gus'])[i], 'T',
                          CASE i WHEN 1 THEN 'C02' ELSE 'C01' END, 'Clerk', 'cm123', '2020-01-06'
                   FROM generate_series(1, 6) i ON CONFLICT DO NOTHING;
                   INSERT INTO LeaveBal (EmpCode, VL, SL, PL, EMLL, blnVL, blnSL, blnPL)
                   SELECT 'CMT0' || i, 10, 8, 7, 3, true, true, true FROM generate_series(1, 6) i
                   ON CONFLICT (EmpCode) DO UPDATE SET VL = 10, SL = 8, PL = 7, EMLL = 3, EMLLCutOff = NULL,
                     blnVL = true, blnSL = true, blnPL = true, blnML = false, blnSPL = false, blnMCW = false;
                   DELETE FROM LeaveH WHERE EmpCode LIKE 'CMT0%'")
    End Sub

    Private Shared Sub AddLeave(empCode As String, leaveCode As String, dateFrom As Date, dateTo As Date)
        ' LeaveConsumed is the inclusive day count: from the 3rd to the 4th gives 4 - 3 + 1 = 2.
        ' DateFiled is set five days before the start.
        Db.Scalar("INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, LeaveConsumed, DateFiled)
                   VALUES (@p1, @p2, @p3, @p4, @p4::date - @p3::date + 1, @p3 - interval '5 days')", empCode, leaveCode, dateFrom, dateTo)
    End Sub

    Private Shared Function HR() As Browser
        Dim b As New Browser
        ' Every test here acts as HR user 10001.
        b.Login("10001", "hr123")
        Return b
    End Function

    ' The events the page hands to InitializeCalendar(month0, year, csv).
    Private Shared Function Calendar(b As Browser) As Match
        Dim m = Regex.Match(b.Html, "InitializeCalendar\((\d+), (\d+), '([^']*)'\);")
        Assert.True(m.Success, "no InitializeCalendar call")
        Return m
    End Function

    Private Shared Function GridNames(b As Browser) As List(Of String)
        ' Each grid row's name is the HTML-decoded, trimmed text of its tcell-left cell, so the
        ' list's count stands for the row count.
        Return Regex.Matches(b.Html, "<td[^>]*class=""tcell-left""[^>]*>([^<]*)</td>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value).Trim()).ToList()
    End Function

    Private Shared Function Menu(b As Browser, button As String) As Browser
        b.Get("eLeaveCalendarHR.aspx")
        ' Opening the calendar first makes the posted menu button a postback from that page. The
        ' assert then checks that it landed on the maintenance page.
        b.Post("", Nothing, button)
        Assert.Contains("eLeaveMaintenance.aspx", b.Url.AbsolutePath)
        Return b
    End Function

    Private Shared Sub SelectEmployee(b As Browser, biocode As String)
        ' The biocode filter must leave exactly one row, so Select$0 picks that employee. The
        ' update modal must be open before callers read or post the edit fields.
        b.Post("", New Dictionary(Of String, String) From {{"cmbEmployees", biocode}}, "cmdFilters")
        Assert.Equal(1, GridNames(b).Count)
        b.Post("", Nothing, "grdLeave", "Select$0")
        Assert.Contains("$('#modUpdateRecord').modal('show')", b.Html)
    End Sub

    <Fact>
    Public Sub CalendarShowsMonthAndFollowsFilters()
        Setup()
        ' This name holds an apostrophe and a comma, the two characters that could break the
        ' quoted, comma-separated event text.
        Db.Scalar("INSERT INTO hr.Employees (EmpCode, BioCode, EmpLName, EmpFName, EmpMName, CompCode, Password) " &
                  "VALUES ('CMT07', '90107', 'O''Neil, Jr', 'Ann', 'T', 'C01', 'cm123') ON CONFLICT DO NOTHING")
        Dim today = Date.Today
        ' The leaves on days 12, 3–4 and 10 of the current month must appear in the default view.
        ' The March 2024 leave must not.
        AddLeave("CMT07", "VL", New Date(today.Year, today.Month, 12), New Date(today.Year, today.Month, 12))
        AddLeave("CMT01", "VL", New Date(today.Year, today.Month, 3), New Date(today.Year, today.Month, 4))
        AddLeave("CMT02", "SL", New Date(today.Year, today.Month, 10), New Date(today.Year, today.Month, 10))
        AddLeave("CMT01", "SL", New Date(2024, 3, 5), New Date(2024, 3, 6))
        Dim b = HR()
        b.Get("eLeaveCalendarHR.aspx")
        Dim m = Calendar(b)
        Assert.Equal((today.Month - 1).ToString(), m.Groups(1).Value)
        ' Each event is from-date, to-date, then first and last name with the leave type's name,
        ' and each one ends with a comma.
        Assert.Contains($"{today:yyyy-MM}-03,{today:yyyy-MM}-04,Tess Calmaint - Vacation Leave,", m.Groups(3).Value)
        Assert.Contains("Carl Calmaint - Sick Leave", m.Groups(3).Value)
        ' The comma in the name becomes a space, so "O'Neil, Jr" shows with two spaces and cannot
        ' split the event into extra fields.
        Assert.Contains($"{today:yyyy-MM}-12,{today:yyyy-MM}-12,Ann O'Neil  Jr - Vacation Leave,", Regex.Unescape(m.Groups(3).Value))  ' a name's quote and comma
        Assert.DoesNotContain("2024-03-05", m.Groups(3).Value)

        ' drpMonth is zero-based, so "2" with 2024 shows March 2024, where only the C02 employee's
        ' 5–6 March sick leave lies.
        b.Post("", New Dictionary(Of String, String) From {{"drpMonth", "2"}, {"drpYear", "2024"}}, "btnGo")
        m = Calendar(b)
        Assert.Equal("2, 2024", m.Groups(1).Value & ", " & m.Groups(2).Value)
        Assert.Contains("2024-03-05,2024-03-06,Tess Calmaint - Sick Leave,", m.Groups(3).Value)
        Assert.DoesNotContain("Carl Calmaint", m.Groups(3).Value)

        ' Company C02 (Tess) unchecked, back in the current month: only Carl's leave is left.
        b.Post("", New Dictionary(Of String, String) From {{"drpMonth", (today.Month - 1).ToString()}, {"drpYear", today.Year.ToString()}, {"chkC02", Nothing}}, "btnGo")
        m = Calendar(b)
        Assert.DoesNotContain("Tess Calmaint", m.Groups(3).Value)
        Assert.Contains("Carl Calmaint - Sick Leave", m.Groups(3).Value)
    End Sub

    <Fact>
    Public Sub ReportDownloadsLeavesOfRange()
        Setup()
        AddLeave("CMT02", "VL", New Date(2023, 2, 6), New Date(2023, 2, 8))
        ' The database clock is read before the download, so only log rows written after this
        ' point are counted.
        Dim t0 = Db.Scalar("SELECT localtimestamp")
        Dim b = HR()
        b.Get("eLeaveCalendarHR.aspx")
        ' btnGo0 opens the report modal. Posting btnConfirmDelete with an MM/dd/yyyy range then
        ' returns the report itself, which starts with <style>, instead of the page.
        b.Post("", Nothing, "btnGo0")
        Assert.Contains("$('#modalGenerateReport').modal('show')", b.Html)
        b.Post("btnConfirmDelete", New Dictionary(Of String, String) From {{"txtFrom", "02/01/2023"}, {"txtTo", "02/28/2023"}})
        Assert.StartsWith("<style>", b.Html.TrimStart())
        Assert.Contains("Calmaint, Carl T", b.Html)
        Assert.Contains("Vacation Leave", b.Html)
        Assert.Contains("February 06, 2023", b.Html)   ' date from
        ' After the to-date come an empty AM/PM cell and the day count with three decimals: 6 to 8
        ' February gives 3.000.
        Assert.Matches("February 08, 2023</td><td[^>]*>&nbsp;</td><td[^>]*>3\.000</td>", b.Html)   ' date to, its AM/PM, days
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'Download Files' AND BioCode = '10001' AND LogDate >= @p1", t0))
    End Sub

    <Fact>
    Public Sub ReportRangeRules()
        ' No Setup is needed here, because each step relies only on validation or on a 1999 range
        ' expected to hold no leaves.
        Dim b = HR()
        b.Get("eLeaveCalendarHR.aspx")
        b.Post("btnConfirmDelete", New Dictionary(Of String, String) From {{"txtFrom", ""}, {"txtTo", ""}})
        ' The pattern allows inner tags between the label and its text.
        Assert.Matches("id=""lblerrDateFrom""[^>]*>(<[^>]*>)*&nbsp;REQUIRED FIELD<", b.Html)
        Assert.Matches("id=""lblerrDateTo""[^>]*>(<[^>]*>)*&nbsp;REQUIRED FIELD<", b.Html)
        ' From after To gives each field its own message.
        b.Post("btnConfirmDelete", New Dictionary(Of String, String) From {{"txtFrom", "03/10/2023"}, {"txtTo", "03/01/2023"}})
        Assert.Matches("id=""lblerrDateFrom""[^>]*>(<[^>]*>)*&nbsp;DATE IS GREATER THAN TO DATE<", b.Html)
        Assert.Matches("id=""lblerrDateTo""[^>]*>(<[^>]*>)*&nbsp;DATE IS LESS THAN FROM DATE<", b.Html)
        b.Post("btnConfirmDelete", New Dictionary(Of String, String) From {{"txtFrom", "01/01/1999"}, {"txtTo", "01/31/1999"}})
        Assert.Equal("There are no leaves filed.", b.Text("lblErrorMsg"))
    End Sub

    <Fact>
    Public Sub LeaveSettingsListFilterPageEditAndSave()
        Setup()
        Dim b = Menu(HR(), "btnLeaveSetting")
        For Each h In {"Full Name", "VL", "SL", "ML", "PL", "SPL", "MCW"}
            Assert.Matches(">\s*" & h & "\s*</th>", b.Html)
        Next
        Assert.DoesNotMatch(">\s*EMLL\s*</th>", b.Html)
        Dim page1 = GridNames(b)
        ' The grid pages at 10 rows, so page 2 exists only with at least 11 employees, and it must
        ' share no name with page 1.
        Assert.Equal(10, page1.Count)
        b.Post("", Nothing, "grdLeave", "Page$2")
        Dim page2 = GridNames(b)
        Assert.NotEmpty(page2)
        Assert.Empty(page2.Intersect(page1))

        SelectEmployee(b, "90102")
        Assert.Equal("Calmaint, Carl T", b.Text("lblFullName"))
        ' The edit boxes start at Setup's VL 10 and SL 8. FormValues is keyed by the control's
        ' full name.
        Assert.Equal("10", b.FormValues()(b.FullName("txtVL")))
        Assert.Equal("8", b.FormValues()(b.FullName("txtSL")))
        b.Post("btnUpdate", New Dictionary(Of String, String) From {{"txtVL", "ten"}})            ' not a number: the error shows, nothing is saved
        ' Captures the alert's single-quoted JavaScript string, backslash escapes included, so
        ' Regex.Unescape can restore the quotes around "ten".
        Dim alert = Regex.Match(b.Html, "SendAlertJS\('Error','((?:[^'\\]|\\.)*)','warning'\);")
        Assert.Contains("""ten""", Regex.Unescape(alert.Groups(1).Value))
        Assert.Equal(10D, CDec(Db.Scalar("SELECT VL FROM LeaveBal WHERE EmpCode = 'CMT02'")))
        b.Post("btnUpdate", New Dictionary(Of String, String) From {{"txtVL", "12.5"}})
        Assert.Contains("Record saved!", b.Html)
        Assert.Equal(12.5D, CDec(Db.Scalar("SELECT VL FROM LeaveBal WHERE EmpCode = 'CMT02'")))
        ' Saving VL must not change the other flags that Setup set.
        Assert.Equal(True, Db.Scalar("SELECT blnVL AND blnSL AND blnPL AND NOT blnML FROM LeaveBal WHERE EmpCode = 'CMT02'"))
        Assert.Matches("<td[^>]*>12\.5</td>", b.Html)
        Dim emp As New Browser
        ' The employee logs in with Setup's biocode and password, and the filing page must already
        ' show the new 12.5 balance.
        emp.Login("90102", "cm123")
        emp.Get("eLeaveFiling.aspx")
        Assert.Equal("12.5", emp.Text("lblVL"))
    End Sub

    <Fact>
    Public Sub EmllCreditsEditSaveAndLog()
        Setup()
        Dim t0 = Db.Scalar("SELECT localtimestamp")
        Dim b = Menu(HR(), "btnEMLL")
        Assert.Matches(">\s*EMLL\s*</th>", b.Html)
        Assert.Matches(">\s*Cut-Off\s*</th>", b.Html)
        Assert.DoesNotMatch(">\s*VL\s*</th>", b.Html)
        SelectEmployee(b, "90103")
        Assert.Equal("3", b.FormValues()(b.FullName("txtEMLL")))
        ' The cut-off is posted as MM/dd/yyyy. The database stores EMLL with three decimals
        ' (4.500) and the date in ISO form.
        b.Post("btnUpdate", New Dictionary(Of String, String) From {{"txtEMLL", "4.5"}, {"txtCutOff", "12/31/2027"}})
        Assert.Contains("Record saved!", b.Html)
        Assert.Equal("4.500 2027-12-31", CStr(Db.Scalar("SELECT EMLL || ' ' || EMLLCutOff FROM LeaveBal WHERE EmpCode = 'CMT03'")))
        Assert.Matches("<td[^>]*>12/31/2027</td>", b.Html)
        ' The log text holds EMLL as entered, 4.5, the cut-off as posted and the LeaveBal RowID.
        ' Joining on that exact text proves one such log was written after t0.
        Assert.Equal(1L, Db.Scalar("SELECT count(*) FROM eLeave_Logs l JOIN LeaveBal b ON l.LogDesc = 'EMLL : 4.5 , Cut-Off: 12/31/2027 , LeaveBal rowID : ' || b.RowID
                                   WHERE b.EmpCode = 'CMT03' AND l.LogActivity = 'Maintenance' AND l.LogDate >= @p1", t0))
    End Sub

    <Fact>
    Public Sub ResetSLCredits()
        Setup()
        Db.Scalar("DELETE FROM SLResets WHERE ResetYear = extract(year FROM current_date); UPDATE LeaveBal SET SL = 2.5 WHERE EmpCode = 'CMT04'")
        Dim b = Menu(HR(), "btnLeaveSetting")
        Assert.Matches("id=""cmdResetSL""[^>]*href=""javascript:__doPostBack", b.Html)
        b.Post("", Nothing, "cmdResetSL")
        Assert.Contains("$('#modConfirmation').modal('show')", b.Html)
        b.Post("", Nothing, "lnkResetSL")
        Assert.Contains("All SL credit of employees has been reset.", b.Html)
        ' After the reset, no active employee with the SL flag set may have an SL that differs
        ' from the yearly SL credit.
        Assert.Equal(0L, Db.Scalar("SELECT count(*) FROM LeaveBal b JOIN hr.Employees e USING (EmpCode), LeaveYearlyCredits y
                                   WHERE y.LeaveCode = 'SL' AND e.Active AND b.blnSL AND b.SL <> y.Credits"))
        SelectEmployee(b, "90104")
        ' The edit box shows the credit as float8 text, so a stored 15.000 would read "15".
        Assert.Equal(CStr(Db.Scalar("SELECT Credits::float8::text FROM LeaveYearlyCredits WHERE LeaveCode = 'SL'")), b.FormValues()(b.FullName("txtSL")))
        b.Get("eLeaveMaintenance.aspx")
        ' With this year's reset done, a fresh load no longer renders the link as a postback.
        Assert.DoesNotMatch("id=""cmdResetSL""[^>]*href=""javascript:__doPostBack", b.Html)
    End Sub
End Class
