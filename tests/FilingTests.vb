''' <summary>
''' The leave-filing page (eLeaveFiling.aspx) as it opens, its menus, and filing a leave. Each test makes its own
''' employees (password "pw"), so other tests' leaves do not change what it sees.
''' </summary>
Public Class FilingTests
    ''' <summary>
    ''' Invariant culture keeps the slashes and month names fixed whatever the machine's culture.
    ''' </summary>
    Private Shared ReadOnly Us As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>A new employee with credits (VL as given, SL 8, PL 7) under the given officers; returns the biocode.</summary>
    Private Shared Function NewEmployee(Optional sup1 As String = "10003", Optional sup2 As String = "10002", Optional hr As Boolean = False,
                                        Optional off1 As Boolean = False, Optional off2 As Boolean = False, Optional vl As Integer = 10) As String
        Dim bio As String
        Do
            ' Random.Next's upper bound is exclusive, so codes run from 60000 to 99998. The loop
            ' retries while the code is already taken.
            bio = CStr(Random.Shared.Next(60000, 99999))
        Loop While CLng(Db.Scalar("SELECT count(*) FROM hr.Employees WHERE BioCode = @p1", bio)) > 0
        ' EmpCode is 'F' plus the biocode, and the middle name is the biocode, which is why the
        ' shown name is "Test, Filer <bio>". A superior passed as Nothing is stored as NULL.
        Db.Scalar("INSERT INTO hr.Employees (EmpCode, BioCode, EmpLName, EmpFName, EmpMName, EmailAdd, CompCode, DepotCode, SuperiorCode, " &
                  "Superior2Code, IsHR, IsOfficer, IsOfficer2, Password) VALUES ('F' || @p1, @p1, 'Test', 'Filer', @p1, 'f' || @p1 || '@eleave.test', " &
                  "'C01', 'D01', @p2, @p3, @p4, @p5, @p6, 'pw')", bio, If(CObj(sup1), DBNull.Value), If(CObj(sup2), DBNull.Value), hr, off1, off2)
        ' The balance row is keyed by the same 'F' EmpCode; blnPL is set true.
        Db.Scalar("INSERT INTO LeaveBal (EmpCode, VL, SL, PL, blnPL) VALUES ('F' || @p1, @p2, 8, 7, true)", bio, vl)
        Return bio
    End Function

    ''' <summary>A pending leave of the employee, put straight into the tables.</summary>
    Private Shared Function PendingLeave(bio As String, day As Date) As Integer
        ' Only the listed columns are given; status, hours and cancelled are left to the table
        ' defaults. Officer is copied from the employee's SuperiorCode.
        Dim id = CInt(Db.Scalar("INSERT INTO LeaveH (EmpCode, LeaveCode, LeaveDateFrom, LeaveDateTo, LeaveConsumed, Officer) " &
                                "SELECT EmpCode, 'VL', @p2, @p2, 1, SuperiorCode FROM hr.Employees WHERE BioCode = @p1 RETURNING RowID", bio, day))
        Db.Scalar("INSERT INTO LeaveD (LeaveHID, EmpCode, BioCode, LeaveCode, LeaveDate, PerDayConsumed) VALUES (@p1, 'F' || @p2, @p2, 'VL', @p3, 1)", id, bio, day)
        Return id
    End Function

    ''' <summary>A Monday at least two weeks ahead whose week holds no regular holiday.</summary>
    Private Shared Function FreeMonday() As Date
        ' Starts 14 days ahead and moves to the first Monday on or after it.
        Dim d = Date.Today.AddDays(14)
        Do While d.DayOfWeek <> DayOfWeek.Monday : d = d.AddDays(1) : Loop
        ' Checks the MM/DD text of Monday through Sunday against RegularHoliday and skips a whole
        ' week while any match. The Holidays table is not consulted.
        Do While CLng(Db.Scalar("SELECT count(*) FROM RegularHoliday WHERE Dates IN (SELECT to_char(@p1::date + i, 'MM/DD') FROM generate_series(0, 6) i)", d)) > 0
            d = d.AddDays(7)
        Loop
        Return d
    End Function

    Private Shared Function Ds(d As Date) As String
        Return d.ToString("MM/dd/yyyy", Us)
    End Function

    Private Shared Function Login(bio As String) As Browser
        Dim b As New Browser
        b.Login(bio, "pw")
        Return b
    End Function

    ''' <summary>Logs in and opens a new filing (btnAdd).</summary>
    Private Shared Function OpenFiling(bio As String) As Browser
        Dim b = Login(bio)
        b.Post("", Nothing, "btnAdd")
        Return b
    End Function

    ''' <summary>Changes filing inputs; the first one's change posts back (AutoPostBack) and recomputes.</summary>
    Private Shared Sub Change(b As Browser, ParamArray pairs() As String)
        ' pairs are read as name/value couples, and a repeated name keeps its last value. The
        ' event target is pairs(0), so the AutoPostBack control must come first.
        Dim values As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            values(pairs(i)) = pairs(i + 1)
        Next
        b.Post("", values, pairs(0))
    End Sub

    ''' <summary>Whether the page shows the element (controls with Visible = False are not rendered).</summary>
    Private Shared Function Shows(b As Browser, id As String) As Boolean
        ' The closing quote is part of the search, so an id that is a prefix of another id does
        ' not match it.
        Return b.Html.Contains("id=""" & id & """")
    End Function

    Private Shared Function SubmitEnabled(b As Browser) As Boolean
        ' Looks for "disabled" anywhere in the btnSubmit tag. An absent button gives an empty
        ' match and reads as enabled.
        Return Not Regex.Match(b.Html, "<input[^>]*id=""btnSubmit""[^>]*>").Value.Contains("disabled")
    End Function

    Private Shared Sub PostForm(b As Browser, submit As String, values As Dictionary(Of String, String),
                                Optional files As Dictionary(Of String, Tuple(Of String, Byte())) = Nothing)
        ' Every post goes through PostFiles, with an empty file set when none is given.
        b.PostFiles(submit, If(files, New Dictionary(Of String, Tuple(Of String, Byte()))), values)
    End Sub

    ''' <summary>A drawn signature as the pad gives it: bare base64 of a PNG over 2483 bytes.</summary>
    Private Shared ReadOnly Signature As String = Convert.ToBase64String(Enumerable.Range(0, 4000).Select(Function(i) CByte(i Mod 251)).ToArray())

    ' ---------------------------------------------------------------- the page as it opens (issue 4)

    <Fact>
    Public Sub EmployeeSeesOwnLeavesBalancesTypesAndOfficers()
        Dim bio = NewEmployee(vl:=10)
        PendingLeave(bio, FreeMonday())
        Dim b = Login(bio)
        Assert.EndsWith("/eLeaveFiling.aspx", b.Url.AbsolutePath)
        Assert.Equal("Test, Filer " & bio, b.Text("lblEmpName"))
        ' A new employee has one leave, so exactly one row select link is expected.
        Assert.Single(Regex.Matches(b.Html, "Select\$\d"))                                   ' one row: the filed leave
        Assert.Matches(">1</td><td[^>]*>0</td><td[^>]*>VL</td><td[^>]*>Pending</td>", b.Html)  ' days, deductible, type, status
        Assert.Equal("9", b.Text("lblVL"))                              ' 10 credits - 1 day used
        Assert.Equal("7", b.Text("lblPL"))
        Assert.Matches("<option value=""PL"">PL</option>", b.Html)      ' a type this employee may file
        Assert.DoesNotMatch("<option value=""ML"">", b.Html)
        Assert.Equal("Cruz, Olivia C", b.FormValues()("txtOfficer"))
        Assert.Equal("Santos, Oscar B", b.FormValues()("txtOfficer2"))
        ' A plain employee gets none of the HR or officer menus.
        Assert.False(Shows(b, "li_check") Or Shows(b, "btnForApproval") Or Shows(b, "li_Maintenance"))
    End Sub

    <Fact>
    Public Sub HrAndOfficersSeeTheirMenusAndCounts()
        ' Builds a chain: off2 at the top, off1 reporting to off2, and the employee under both.
        Dim off2 = NewEmployee(off2:=True)
        Dim off1 = NewEmployee(sup1:=off2, sup2:=Nothing, off1:=True)
        Dim emp = NewEmployee(sup1:=off1, sup2:=off2)
        Dim monday = FreeMonday()
        ' Two pending leaves, so each officer's badge should read 2.
        PendingLeave(emp, monday) : PendingLeave(emp, monday.AddDays(1))
        Dim b = Login(off1)
        Assert.True(Shows(b, "btnForApproval") And Shows(b, "btnApproveLeave"))
        Assert.Equal("2", b.Text("lblOfficer1Notif"))
        Assert.Matches("RFL Application <span[^>]*> 2</span>", b.Html)                 ' the main badge
        b = Login(off2)
        Assert.Equal("2", b.Text("lblOfficer2Notif"))
        Assert.False(Shows(b, "btnApproveLeave"))
        Dim hr = NewEmployee(hr:=True)
        b = Login(hr)
        Assert.True(Shows(b, "li_check") And Shows(b, "li_Maintenance") And Shows(b, "btnReports"))
        ' The HR badge counts every uncancelled leave with no HR status across all employees, so
        ' it is compared with a live count.
        Assert.Equal(CLng(Db.Scalar("SELECT count(*) FROM LeaveH WHERE NOT Cancelled AND HRStatus IS NULL")), CLng(b.Text("lblHRNotif")))
    End Sub

    <Fact>
    Public Sub LogOffWritesALogAndEndsTheSession()
        Dim bio = NewEmployee()
        Dim b = Login(bio)
        b.Post("", Nothing, "btnLogoff")
        Assert.EndsWith("/Login.aspx", b.Url.AbsolutePath)
        ' The biocode is new, so exactly one Logout log can belong to it.
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'Logout' AND BioCode = @p1", bio)))
        ' After logging off, the filing page sends the browser back to the login page.
        b.Get("eLeaveFiling.aspx")
        Assert.EndsWith("/Login.aspx", b.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub MenuButtonsGoWhereTheCodeSendsThem()
        ' An employee with every role, so every menu button is rendered.
        Dim bio = NewEmployee(hr:=True, off1:=True, off2:=True)
        Dim b = Login(bio)
        For Each kv In {("btnApproveLeave", "/eLeaveApproval.aspx"), ("btnApproveEndorsed", "/eLeaveApproval.aspx"),
                        ("btnChecking", "/eLeaveChecking.aspx"), ("btnEMLL", "/eLeaveMaintenance.aspx"),
                        ("btnOpenCancellation", "/eLeaveOpenCancellation.aspx"), ("btnLeave", "/eLeaveFiling.aspx")}
            ' Each button is posted from a freshly loaded filing page, not from wherever the
            ' previous button led.
            b.Get("eLeaveFiling.aspx")
            b.Post("", Nothing, kv.Item1)
            Assert.Equal(kv.Item2, b.Url.AbsolutePath)
        Next
    End Sub

    ' ---------------------------------------------------------------- filing a leave (issue 5)

    <Fact>
    Public Sub NewFilingOpensWithTypesOfficersBalancesAndHours()
        Dim bio = NewEmployee(vl:=12)
        Dim b = OpenFiling(bio)
        Dim form = b.FormValues()
        ' The hidden AddFile field holds "1" for a new filing.
        Assert.Equal("1", form("AddFile"))
        Assert.Contains("$('#modFileLeave').modal('show')", b.Html)
        ' The first value is the empty placeholder; ML is absent for this employee.
        Assert.Equal({"", "PL", "SL", "UT", "VL"}, Regex.Matches(Regex.Match(b.Html, "id=""drpTypesOfLeaves"".*?</select>", RegexOptions.Singleline).Value,
                                                                  "value=""(\w*)""").Select(Function(m) m.Groups(1).Value).ToArray())
        Assert.Equal("officer1@eleave.test", form("txtSuprEmail"))
        Assert.Equal("12", b.Text("lblRemainVL"))
        ' The default hours run from 08:00 to 18.
        Assert.Equal(("08", "00", "18"), (form("drpFHours"), form("drpFMinutes"), form("drpTHours")))
    End Sub

    ''' <summary>The deduction rules: what the recompute shows for a leave type, dates and hours.</summary>
    <Theory>
    <InlineData("weekend", "VL", 4, 8, "08", "18", "3", "0", "7")>        ' Fri..Tue: Sat and Sun are not deducted
    <InlineData("half day", "VL", 0, 0, "08", "12", "0.5", "0", "9.5")>   ' 08:00-12:00 of an 8-hour day
    <InlineData("undertime", "UT", 2, 2, "15", "18", "0", "0.25", "10")>  ' 15:00 to the day's end (17:00), not charged to VL
    <InlineData("balance", "VL", 0, 4, "08", "18", "5", "0", "-3")>       ' 5 days on 2 credits: the balance message
    <InlineData("holiday", "VL", -1, 1, "08", "18", "2", "0", "8")>       ' a regular holiday mid-week is not deducted
    <InlineData("date order", "VL", 3, 1, "08", "18", "0", "0", "10")>    ' To before From: its error, Submit disabled
    Public Sub RecomputeDeducts(rule As String, code As String, fromDay As Integer, toDay As Integer, fromHour As String, toHour As String,
                                consumed As String, deductible As String, remaining As String)
        ' The balance case gets 2 credits, so 5 deducted days leave 2 - 5 = -3. Every other case
        ' starts at 10.
        Dim bio = NewEmployee(vl:=If(rule = "balance", 2, 10))
        ' Day offsets count from a holiday-free Monday. For example, 4..8 is Friday to Tuesday:
        ' Friday, Monday and Tuesday give 3, leaving 7.
        Dim start = FreeMonday()
        If rule = "holiday" Then        ' the next regular holiday on a Tuesday to Thursday; the range is the day before to the day after
            start = Date.Today.AddDays(1)
            ' Searches day by day from tomorrow for a Tuesday to Thursday whose MM/dd is in
            ' RegularHoliday. Offsets -1..1 then span that holiday.
            Do Until start.DayOfWeek >= DayOfWeek.Tuesday AndAlso start.DayOfWeek <= DayOfWeek.Thursday AndAlso
                     CLng(Db.Scalar("SELECT count(*) FROM RegularHoliday WHERE Dates = @p1", start.ToString("MM/dd", Us))) = 1
                start = start.AddDays(1)
            Loop
        End If
        Dim b = OpenFiling(bio)
        ' All values are posted at once with drpTypesOfLeaves as the event target, so a single
        ' recompute sees the full set.
        Change(b, "drpTypesOfLeaves", code, "txtDateFrom", Ds(start.AddDays(fromDay)), "txtDateTo", Ds(start.AddDays(toDay)),
               "drpFHours", fromHour, "drpTHours", toHour)
        ' [^"]+ skips the empty placeholder, so the first real reason is chosen. Choosing it posts
        ' back and recomputes again.
        Dim reason = Regex.Match(Regex.Match(b.Html, "id=""drpReason"".*?</select>", RegexOptions.Singleline).Value, "<option value=""([^""]+)""").Groups(1).Value
        If reason <> "" Then Change(b, "drpReason", reason)
        Assert.Equal(consumed, b.Text("lblLeaveConsumed"))
        Assert.Equal(deductible, b.Text("lblDeductible"))
        ' Undertime is read from the VL label and is expected to stay at 10.
        Assert.Equal(remaining, b.Text(If(code = "UT", "lblRemainVL", "lblRemain" & code)))
        Assert.Equal(rule = "balance", Shows(b, "lblNoRemainingBalance"))
        Assert.Equal(rule = "date order", Shows(b, "lblInvalidDateTo"))
        Assert.Equal(rule <> "date order" And rule <> "balance", SubmitEnabled(b))     ' a short balance keeps Submit off after a reason
    End Sub

    <Fact>
    Public Sub VacationLeaveIsLateWhenAHolidayLeavesTooFewWorkDays()
        ' The day before which 7 work days (AllowCancelAfterDays) remain, holidays not counted: VL then is not late.
        Dim day = Date.Today, workDays = 0, testHoliday As Date = Nothing
        ' Holidays is a separate date-typed table from RegularHoliday.
        Dim isHoliday = Function(d As Date) CLng(Db.Scalar("SELECT count(*) FROM Holidays WHERE HolidayDate::date = @p1", d)) > 0
        ' Counts weekdays from today that are not in Holidays until 7 are found. day ends one past
        ' the seventh. For example, starting on a holiday-free Monday, the seventh is the next
        ' Tuesday, so day is that Wednesday.
        Do While workDays < 7
            If day.DayOfWeek <> DayOfWeek.Saturday AndAlso day.DayOfWeek <> DayOfWeek.Sunday AndAlso Not isHoliday(day) Then
                workDays += 1
                ' testHoliday is the first work day after today; making it a holiday leaves only 6
                ' work days before day.
                If day > Date.Today AndAlso testHoliday = Nothing Then testHoliday = day
            End If
            day = day.AddDays(1)
        Loop
        Dim b = OpenFiling(NewEmployee())
        Change(b, "drpTypesOfLeaves", "VL", "txtDateFrom", Ds(day), "txtDateTo", Ds(day))
        Assert.False(Shows(b, "lblLateFiling"))
        ' The row is added after the first recompute, so only the second recompute sees it.
        Db.Scalar("INSERT INTO Holidays (HolidayDate, Description) VALUES (@p1, 'Filing test holiday')", testHoliday)
        Try
            Change(b, "txtDateTo", Ds(day.AddDays(1)))                                   ' recomputes the same start
            Assert.True(Shows(b, "lblLateFiling"))                                       ' 6 work days are left
        Finally
            ' The cleanup runs even if the assertion fails and matches the row by its description.
            Db.Scalar("DELETE FROM Holidays WHERE Description = 'Filing test holiday'")
        End Try
    End Sub

    <Fact>
    Public Sub PageOpensAndLogsOffWithNoWorkDays()
        Dim bio = NewEmployee()
        ' Saves every WorkDays row as "DayNo:WorkDay", comma-joined, so it can be rebuilt after
        ' the table is emptied.
        Dim kept = CStr(Db.Scalar("SELECT string_agg(DayNo || ':' || WorkDay, ',') FROM WorkDays"))
        Db.Scalar("DELETE FROM WorkDays")
        Dim b As Browser
        Try
            ' If the login throws, the Finally still restores WorkDays before the failure
            ' surfaces.
            b = Login(bio)
        Finally
            ' Splits the saved text on ',' and ':' to reinsert each day number and its WorkDay
            ' value.
            Db.Scalar("INSERT INTO WorkDays SELECT split_part(d, ':', 1)::int, split_part(d, ':', 2) FROM unnest(string_to_array(@p1, ',')) d", kept)
        End Try
        Assert.DoesNotContain("SendAlertJS('Error'", b.Html)
        b.Post("", Nothing, "btnLogoff")                                                ' the log command was built
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM eLeave_Logs WHERE LogActivity = 'Logout' AND BioCode = @p1", bio)))
    End Sub

    <Fact>
    Public Sub PickedRecipientsGoToTheOtherEmailBox()
        Dim bio = NewEmployee()
        Dim b = OpenFiling(bio)
        Assert.Contains(">Cruz, Olivia C</label>", b.Html)
        ' Ticking checkbox 0 and posting btnSelectEmailList appends that address followed by "; ".
        b.Post("", New Dictionary(Of String, String) From {{"chkEmailList$0", "officer1@eleave.test"}}, "btnSelectEmailList")
        Assert.Equal("officer1@eleave.test; ", b.FormValues()("txtOtherEmail"))
    End Sub

    <Fact>
    Public Sub AttachmentsAreListedDeletedCheckedAndDroppedOnCancel()
        Dim bio = NewEmployee()
        Dim start = FreeMonday()
        ' Ds(start) contains slashes, so the folder is nested as month, day and year under the
        ' biocode, just like the site's upload path.
        Dim folder = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/js/UploadFiles", bio, Ds(start)))
        Dim b = OpenFiling(bio)
        Change(b, "drpTypesOfLeaves", "SL", "txtDateFrom", Ds(start), "txtDateTo", Ds(start))
        ' Each upload posts btnFileUpload with a zero-filled file of the given size.
        Dim upload = Sub(name As String, size As Integer)
                         PostForm(b, "btnFileUpload", New Dictionary(Of String, String),
                                  New Dictionary(Of String, Tuple(Of String, Byte())) From {{"fleUpload", Tuple.Create(name, New Byte(size - 1) {})}})
                     End Sub
        ' The apostrophe in the name exercises HTML and script escaping.
        upload("Ann's note.pdf", 1000) : upload("scan.jpg", 2000)
        Assert.Contains("<td>Ann&#39;s note.pdf</td>", b.Html) : Assert.Contains("<td>scan.jpg</td>", b.Html)
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "Ann's note.pdf")))
        ' HtmlDecode undoes the attribute encoding, and Regex.Unescape then undoes the script's
        ' backslash escaping of the apostrophe.
        Dim open = WebUtility.HtmlDecode(Regex.Match(b.Html, "onClick=""SaveToDisk\(([^""]*)\);return false""").Groups(1).Value)
        Assert.Equal("'js/UploadFiles/" & bio & "/" & Ds(start) & "/Ann's note.pdf'", Regex.Unescape(open))  ' the script opens the saved file
        b.Post("", Nothing, Regex.Match(b.Html, "grdLeaveDetails3\$ctl02\$btnDeleteAttachment").Value)       ' the first row's delete
        Assert.DoesNotContain("Ann&#39;s note.pdf", b.Html) : Assert.Contains("<td>scan.jpg</td>", b.Html)
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "Ann's note.pdf")))
        upload("setup.exe", 100)
        Assert.True(Shows(b, "lblInvalidExtension"))
        ' 2 MiB plus 20 KiB is over the limit, so only scan.jpg stays in UploadFilesTentative,
        ' giving a count of 1.
        upload("big.pdf", 2 * 1024 * 1024 + 20 * 1024)
        Assert.True(Shows(b, "lblLimitFileUpload"))
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM UploadFilesTentative WHERE Biocode = @p1", bio)))
        ' Cancelling the filing removes the tentative rows and their files.
        b.Post("btnCancel")
        Assert.Equal(0L, CLng(Db.Scalar("SELECT count(*) FROM UploadFilesTentative WHERE Biocode = @p1", bio)))
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "scan.jpg")))
    End Sub

    ''' <summary>Opens a filing of VL from Friday to Tuesday (3 days) with a reason chosen.</summary>
    Private Shared Function VlFriToTue(bio As String, start As Date) As Browser
        Dim b = OpenFiling(bio)
        ' Offsets 4 and 8 from a Monday are Friday and Tuesday.
        Change(b, "drpTypesOfLeaves", "VL", "txtDateFrom", Ds(start.AddDays(4)), "txtDateTo", Ds(start.AddDays(8)))
        Change(b, "drpReason", "Vacation")
        Return b
    End Function

    <Fact>
    Public Sub SubmitSavesTheLeaveAndMailsEmployeeAndOfficer()
        Dim off1 = NewEmployee(off1:=True)
        ' The employee has no second officer, so only one officer mail is expected.
        Dim bio = NewEmployee(sup1:=off1, sup2:=Nothing, vl:=10)
        Dim start = FreeMonday()
        Dim b = VlFriToTue(bio, start)
        Assert.True(SubmitEnabled(b))
        PostForm(b, "btnSubmit", New Dictionary(Of String, String) From {{"byteImgSignature", Signature}, {"txtReason", "Family trip"}},
                 New Dictionary(Of String, Tuple(Of String, Byte())) From {{"fleUpload", Tuple.Create("setup.exe", New Byte(99) {})}})
        Assert.Contains("Your leave has been successfully filed", b.Html)
        ' A new employee, so this is the only leave.
        Dim id = CInt(Db.Scalar("SELECT RowID FROM LeaveH WHERE EmpCode = 'F' || @p1", bio))
        Assert.Equal(3D, CDec(Db.Scalar("SELECT LeaveConsumed FROM LeaveH WHERE RowID = @p1", id)))
        Assert.Equal(3L, CLng(Db.Scalar("SELECT count(*) FROM LeaveD WHERE LeaveHID = @p1", id)))
        Assert.Matches(">3</td><td[^>]*>0</td><td[^>]*>VL</td><td[^>]*>Pending</td>", b.Html)  ' the grid shows it
        Assert.Equal("7", b.Text("lblVL"))                                               ' the balance is lowered
        Dim sigFile = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/images/Signature/Filling", id & ".png"))
        ' The saved PNG is as long as the decoded Signature, so the pad's base64 is written as
        ' bytes under Filling/<RowID>.png.
        Assert.Equal(4000L, New IO.FileInfo(sigFile).Length)
        ' From Filling/<id>.png, four levels up is src, so this checks
        ' src/js/LeaveAttachments/F<bio>.
        Assert.False(IO.Directory.Exists(IO.Path.GetFullPath(IO.Path.Combine(sigFile, "../../../../js/LeaveAttachments/F" & bio))))   ' the .exe is not kept
        Dim dates = start.AddDays(4).ToString("MMM dd, yyyy", Us) & " to " & start.AddDays(8).ToString("MMM dd, yyyy", Us)
        ' Filtering on both the date range and the employee's name keeps other tests' mails out.
        Dim mails = Mail.Messages().Where(Function(m) m.Contains(dates) AndAlso m.Contains("Filer " & bio)).ToList()
        Assert.Contains(mails, Function(m) m.Contains("To: f" & bio & "@eleave.test") AndAlso m.Contains("<td>3</td>"))
        Assert.Contains(mails, Function(m) m.Contains("To: f" & off1 & "@eleave.test") AndAlso m.Contains("<td>3</td>"))
        Assert.Equal("1", Login(off1).Text("lblOfficer1Notif"))                          ' the officer's badge counts it
    End Sub

    <Fact>
    Public Sub SubmitLeavesOutARegularHoliday()
        ' A Tuesday of one-digit month and day (as 03/04) made a regular holiday, in a VL from Monday to Wednesday.
        Dim tuesday = FreeMonday().AddDays(1)
        ' Steps a week at a time until the Tuesday has a single-digit month and day and neither
        ' neighbour is a regular holiday.
        Do Until tuesday.Month < 10 AndAlso tuesday.Day < 10 AndAlso CLng(Db.Scalar("SELECT count(*) FROM RegularHoliday WHERE Dates IN (@p1, @p2)",
                                                                                       tuesday.AddDays(-1).ToString("MM/dd", Us), tuesday.AddDays(1).ToString("MM/dd", Us))) = 0
            tuesday = tuesday.AddDays(7)
        Loop
        Dim bio = NewEmployee()
        ' The test holiday is stored as MM/dd, the same text form the lookups use.
        Db.Scalar("INSERT INTO RegularHoliday VALUES (@p1, 'Filing test holiday')", tuesday.ToString("MM/dd", Us))
        Try
            Dim b = OpenFiling(bio)
            Change(b, "drpTypesOfLeaves", "VL", "txtDateFrom", Ds(tuesday.AddDays(-1)), "txtDateTo", Ds(tuesday.AddDays(1)))
            Change(b, "drpReason", "Vacation")
            PostForm(b, "btnSubmit", New Dictionary(Of String, String) From {{"byteImgSignature", Signature}, {"txtReason", "Trip"}})
        Finally
            Db.Scalar("DELETE FROM RegularHoliday WHERE Description = 'Filing test holiday'")
        End Try
        ' Only Monday and Wednesday get detail rows; string_agg orders them by date.
        Assert.Equal(Ds(tuesday.AddDays(-1)) & "," & Ds(tuesday.AddDays(1)),
                     CStr(Db.Scalar("SELECT string_agg(to_char(LeaveDate, 'MM/DD/YYYY'), ',' ORDER BY LeaveDate) FROM LeaveD WHERE BioCode = @p1", bio)))
    End Sub

    <Fact>
    Public Sub SubmitWithoutSignatureOrReasonSavesNothing()
        Dim bio = NewEmployee()
        Dim b = VlFriToTue(bio, FreeMonday())
        ' An empty signature is rejected first.
        PostForm(b, "btnSubmit", New Dictionary(Of String, String) From {{"byteImgSignature", ""}})
        Assert.True(Shows(b, "lblReqSignFileUpload"))
        ' With a signature present but no reason, the reason error shows.
        PostForm(b, "btnSubmit", New Dictionary(Of String, String) From {{"byteImgSignature", Signature}, {"drpReason", ""}})
        Assert.True(Shows(b, "lblerrReason"))
        ' Neither attempt saved a header for this employee.
        Assert.Equal(0L, CLng(Db.Scalar("SELECT count(*) FROM LeaveH WHERE EmpCode = 'F' || @p1", bio)))
    End Sub
End Class
