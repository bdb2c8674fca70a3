Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization


Partial Public Class eLeaveCalendarHR
    Inherits System.Web.UI.Page

#Region "Variable Declaration"
    ''' <summary>
    ''' Shared ADO connection for the page. SQLServerConnect opens it on each request, and every
    ''' query helper, GetNotifications and the log command run through it. Page_Unload closes it.
    ''' </summary>
    Dim dbConn As New ADODB.Connection
    Dim gServerName As String
    Dim gDatabaseName As String
    Dim gEmpName As String
    Dim gSuprCode As String
    Dim gSuprName As String
    Dim gSuprEmail As String
    Dim gConnectstr As String
    ''' <summary>
    ''' Receives the report rows from the SqlDataAdapter in LoadGrid. Table 0 is the source for the
    ''' grid's view.
    ''' </summary>
    Dim dsData As New DataSet
    ''' <summary>
    ''' The view bound to grdLeave. It is sorted by the ViewState sort settings when those exist,
    ''' and is the table's default view otherwise.
    ''' </summary>
    Dim dv As New DataView
    Dim gID As Integer = 12
    Dim mcommChangeStat As ADODB.Command
    ''' <summary>
    ''' Stored-procedure command for audit logging. Page_Load builds it on every request, so
    ''' eLeaveLogs can only run after Page_Load has completed.
    ''' </summary>
    Dim mcommLogsInsert As ADODB.Command
    ''' <summary>
    ''' Maps each company code to a background and text colour, with columns CompCode, BackColor and
    ''' TextColor. InitLegendFilters fills it in legend order, and GetLeaves looks up each calendar
    ''' entry's colours in it.
    ''' </summary>
    Dim CompCodeColors As New DataTable
    ''' <summary>
    ''' Company codes whose legend checkbox is ticked. GetLeaves rebuilds this list and uses it to
    ''' filter calendar rows.
    ''' </summary>
    Dim SelectedCompCode As New ArrayList
    ''' <summary>
    ''' Leave codes whose filter checkbox is ticked. GetLeaves adds to this list and only keeps
    ''' schedule rows whose leave code appears in it.
    ''' </summary>
    Dim SelectedLeaves As New ArrayList


#End Region


#Region "Connection"
    ''' <summary>
    ''' Opens dbConn through the SQL Server OLE DB provider. The server, database and password come
    ''' from session values set at login, and the database name doubles as the login user ID.
    ''' </summary>
    Private Sub SQLServerConnect()
        Try
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName
            ' 1200 seconds, so long report and schedule procedures are not cut off by the default
            ' command timeout.
            dbConn.CommandTimeout = 1200
            ' Client-side cursors let recordsets be read fully, and their field list inspected, as
            ' LoadGrid does before binding.
            dbConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            dbConn.ConnectionString = gConnectstr
            dbConn.Open()
        Catch ex As Exception
            ' A missing "Logged" session value is treated as an expired session: the user is
            ' flagged and sent back to login. Any other failure is shown in the error popup with
            ' the full exception text. Every handler on this page repeats this pattern.
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

#End Region


#Region "Notifications"
    ''' <summary>
    ''' Fills the notification badges in the desktop and mobile menus, then the combined officer
    ''' count on btnForApproval. Each role (HR, first officer, second officer) gets its own count
    ''' query. Roles the user does not hold have their labels zeroed and hidden, so the totals below
    ''' only add counts that apply.
    ''' </summary>
    Public Sub GetNotifications()
        Dim dbFilingRecords As New ADODB.Recordset
        Dim gsnSQL As String = ""
        Dim cmdCount As ADODB.Command

        ' HR count comes from a stored procedure that returns an HRCount column. When it returns
        ' no row, the badges show 0 and are hidden.
        If CBool(Session("isHR")) = True Then

            gsnSQL = "EXEC sp_CounterHRChecking"
            dbFilingRecords = dbConn.Execute(gsnSQL)
            If dbFilingRecords.EOF = True Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0
                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = dbFilingRecords.Fields("HRCount").Value

                ' The badge is hidden when the count is 0 even though a row came back.
                divHRNotif.Visible = Val(dbFilingRecords.Fields("HRCount").Value) > 0

                lblHRNotifMobi.Text = dbFilingRecords.Fields("HRCount").Value
                divHRNotifMobi.Visible = Val(dbFilingRecords.Fields("HRCount").Value) > 0
            End If

            'Combine new and amend
            If Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text) > 0 Then
                ' The main HR badge adds the new-filing count to whatever the amend label
                ' currently holds. Val treats empty text as 0; for example, HRCount 3 and an amend
                ' label of 0 give a badge of 3.
                lblHRMainNotif.Text = Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text)
                lblHRMainNotif.Visible = True
                lblHRMainNotifMobi.Text = Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text)
                lblHRMainNotifMobi.Visible = True
            Else
                lblHRMainNotif.Text = 0
                lblHRMainNotif.Visible = False
                lblHRMainNotifMobi.Text = 0
                lblHRMainNotifMobi.Visible = False
            End If

        Else
            ' Non-HR users get every HR label, including the amend one, reset to 0, so nothing
            ' stale reaches the combined totals.
            divHRNotif.Visible = False
            lblHRNotif.Text = 0
            divHRNotifMobi.Visible = False
            lblHRNotifMobi.Text = 0

            divHRNotif_Amend.Visible = False
            lblHRNotif_Amend.Text = 0

            lblHRMainNotif.Text = 0
            lblHRMainNotif.Visible = False
            lblHRMainNotifMobi.Text = 0
            lblHRMainNotifMobi.Visible = False

        End If

        ' First-officer count: rows of the approval function for this user's biocode.
        If Session("isOfficer") = "1" Then
            gsnSQL = "SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval](?)"
            cmdCount = New ADODB.Command
            cmdCount.let_ActiveConnection(dbConn)
            cmdCount.CommandText = gsnSQL
            cmdCount.CommandType = ADODB.CommandTypeEnum.adCmdText
            ' The biocode is bound to the "?" placeholder. Appending an empty string passes an
            ' empty value when the session has no biocode.
            cmdCount.Parameters.Append(cmdCount.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Session("Biocode") & ""))
            dbFilingRecords = cmdCount.Execute()
            If dbFilingRecords.EOF = True Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False
                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = dbFilingRecords.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = Val(dbFilingRecords.Fields("Officer1Count").Value) > 0
                lblOfficer1NotifMobi.Text = dbFilingRecords.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = Val(dbFilingRecords.Fields("Officer1Count").Value) > 0
            End If
        Else
            lblOfficer1Notif.Text = 0
            divOfficer1Notif.Visible = False
            lblOfficer1NotifMobi.Text = 0
            divOfficer1NotifMobi.Visible = False

            lblOfficer1Notif_Amend.Text = 0
            divOfficer1Notif_Amend.Visible = False
        End If

        If Session("isOfficer2") = "1" Then
            ' Second-officer count only includes endorsements still pending and not cancelled.
            gsnSQL = "SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements](?) WHERE Status = 'Pending' and Cancelled = 0"
            cmdCount = New ADODB.Command
            cmdCount.let_ActiveConnection(dbConn)
            cmdCount.CommandText = gsnSQL
            cmdCount.CommandType = ADODB.CommandTypeEnum.adCmdText
            cmdCount.Parameters.Append(cmdCount.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Session("Biocode") & ""))
            dbFilingRecords = cmdCount.Execute()
            If dbFilingRecords.EOF = True Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False
                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = dbFilingRecords.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = Val(dbFilingRecords.Fields("Officer2Count").Value) > 0
                lblOfficer2NotifMobi.Text = dbFilingRecords.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = Val(dbFilingRecords.Fields("Officer2Count").Value) > 0
            End If
        Else
            lblOfficer2Notif.Text = 0
            divOfficer2Notif.Visible = False
            lblOfficer2NotifMobi.Text = 0
            divOfficer2NotifMobi.Visible = False

            lblOfficer2Notif_Amend.Text = 0
            divOfficer2Notif_Amend.Visible = False
        End If
        btnForApproval.ToolTip = "Request for Leave Application"

        ' The officer total adds four labels: officer 1, officer 1 amend, officer 2 and officer 2
        ' amend. The amend labels keep whatever value the page gives them, or 0 when that role is
        ' absent. For example, 2 + 0 + 1 + 0 = 3 makes the badge visible with 3.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True
            ' The count is embedded as an inline HTML span in the button text. A zero total falls
            ' to the Else branch and leaves plain text.
            btnForApproval.Text = "RFL Application <span class='label label-default' style='border-radius: 3px; background: #26B9B9;'> " & lblOfficerMainNotif.Text & "</span>"
            lblOfficerMainNotifMobi.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotifMobi.Visible = True
        Else
            btnForApproval.Text = "RFL Application "
            lblOfficerMainNotif.Text = 0
            lblOfficerMainNotif.Visible = False
            lblOfficerMainNotifMobi.Text = 0
            lblOfficerMainNotifMobi.Visible = False
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Runs on every request, including postbacks. It sets menu visibility from the role flags,
    ''' opens the connection, rebuilds both dynamic checkbox lists, refreshes the badges and
    ''' prepares the log command. Only the first load fills the year list and draws the calendar for
    ''' the current month; later redraws come from btnGo_Click.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intLoop As Integer

        Try
            btnForApproval.ToolTip = "Request for Leave Application"
            li_check.Attributes.Add("class", "dropdown active")
            ' Role flags are compared as the string "1". The session must hold IsHR, IsOfficer and
            ' IsOfficer2; if one is missing, ToString fails and the Catch treats it as an expired
            ' session.
            If Session("IsHR").ToString = "1" Then
                btnReports.Visible = True
                btnReportsMobi.Visible = True
                li_check.Visible = True
                btnForCheckingMobi.Visible = True
                li_Maintenance.Visible = True
                btnForMaintenance.Visible = True
            Else
                btnReports.Visible = False
                btnReportsMobi.Visible = False
                li_check.Visible = False
                btnForCheckingMobi.Visible = False
                li_Maintenance.Visible = False
                btnForMaintenance.Visible = False
            End If
            ' The approval menu appears for either officer role. The officer 1 and officer 2
            ' sub-items are switched separately below.
            If Session("IsOfficer").ToString = "1" Or Session("IsOfficer2").ToString = "1" Then
                btnForApproval.Visible = True
                btnForApprovalMobi.Visible = True
            Else
                btnForApproval.Visible = False
                btnForApprovalMobi.Visible = False
            End If

            If Session("IsOfficer").ToString = "1" Then
                leaveapps.Visible = True
                leaveappsdivider.Visible = True
                btnApproveLeave.Visible = True
                btnApproveLeaveMobi.Visible = True
                btnApproveAmendment.Visible = True
            Else
                leaveapps.Visible = False
                leaveappsdivider.Visible = False
                btnApproveLeave.Visible = False
                btnApproveLeaveMobi.Visible = False
                btnApproveAmendment.Visible = False
            End If

            If Session("IsOfficer2").ToString = "1" Then
                leaveendorse.Visible = True
                leaveendorsedivider.Visible = True
                btnApproveEndorsed.Visible = True
                btnApproveEndorsedMobi.Visible = True
                btnApproveEndorsedAmend.Visible = True
            Else
                leaveendorse.Visible = False
                leaveendorsedivider.Visible = False
                btnApproveEndorsed.Visible = False
                btnApproveEndorsedMobi.Visible = False
                btnApproveEndorsedAmend.Visible = False
            End If


            ' These must be read before SQLServerConnect, which builds its connection string from
            ' them.
            gServerName = Session("Server").ToString
            gDatabaseName = Session("Database").ToString
            lblEmpName.Text = Session("EmpName")

            ' The connection must be open before the filter builders and GetNotifications run,
            ' because each of them queries dbConn.
            SQLServerConnect()
            InitLegendFilters()
            ' The checkbox lists are rebuilt on postbacks too, with the same IDs. This lets posted
            ' check states be matched back to them before btnGo_Click reads them in GetLeaves.
            InitLeaveFilters()
            GetNotifications()


            ''=================================
            ''  LOGS ADMINISTRATION
            ''=================================

            mcommLogsInsert = New ADODB.Command
            With mcommLogsInsert

                .let_ActiveConnection(dbConn)
                .CommandText = "sp_eLeave_Logs_Insert"
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc

                ' Parameter sizes cap the values: activity 50 characters, biocode 5, description
                ' 100. @pErrMsg is an output of up to 100 characters that eLeaveLogs reads to
                ' decide between commit and rollback.
                .Parameters.Append(.CreateParameter("@pLogActivity", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pBioCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLogDesc", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 100))
                .Parameters.Append(.CreateParameter("@pErrMsg", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamOutput, 100))

            End With


            If Not IsPostBack Then
                ' The year list runs from the current year down to 2010, newest first.
                For intLoop = Date.Now.Year To 2010 Step -1
                    drpYear.Items.Add(intLoop)
                Next

                ' Month values are zero-based, January being 0, so the current month minus one
                ' selects the matching entry. For example, March selects value 2.
                drpMonth.SelectedValue = Date.Now.Month - 1
                drpYear.SelectedValue = Date.Now.Year

                ' GetLeaves receives the zero-based month; the same scale is stored in session and
                ' passed to the client calendar.
                Call GetLeaves(Date.Now.Month - 1, Date.Now.Year)
            End If


        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the leave report for the txtFrom–txtTo range and rebuilds grdLeave with one bound
    ''' column per report field. It returns False and shows a popup when the report has no rows,
    ''' which stops btnConfirmDelete_Click from exporting. CheckFields must have accepted both dates
    ''' first, because CDate is applied to them here.
    ''' </summary>
    Private Function LoadGrid() As Boolean

        Dim bColLink As System.Web.UI.WebControls.BoundField
        Dim dtTable As DataTable
        Dim dbOption As New ADODB.Recordset
        Dim CmdSQL As String
        Dim SqlDa As SqlDataAdapter
        Dim SqlCmd As SqlCommand
        Dim Conn As SqlConnection
        Dim intLoop, intLoop2 As Integer

        Try

            Conn = New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False" & ";User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
            SqlCmd = New SqlCommand
            SqlDa = New SqlDataAdapter
            dtTable = New DataTable

            ' Dates are formatted with the session's date format before being placed in the
            ' procedure call text.
            CmdSQL = "EXEC sp_Leave_Report '" & CDate(txtFrom.Text).ToString(Session("dtFormat")) & "', '" & CDate(txtTo.Text).ToString(Session("dtFormat")) & "'"

            ' The first run, through ADO, only tests for rows and supplies the field names for the
            ' columns. The same text is then run again through ADO.NET to fill dsData for binding.
            dbOption = dbConn.Execute(CmdSQL)

            If dbOption.EOF Then
                lblErrorMsg.Text = "There are no leaves filed."
                Me.ErrMsgPopup.Show()
                LoadGrid = False
                Exit Function
            Else
                LoadGrid = True
            End If

            With SqlCmd
                .CommandText = CmdSQL
                .CommandType = CommandType.Text
                .Connection = Conn
            End With

            SqlDa.SelectCommand = SqlCmd
            ' Fill opens and closes Conn itself when it is not already open.
            SqlDa.Fill(dsData)

            ' Removing index 0 once per original column empties the collection, so columns from an
            ' earlier run are not duplicated.
            If grdLeave.Columns.Count > 0 Then
                For intLoop = 0 To grdLeave.Columns.Count - 1
                    grdLeave.Columns.RemoveAt(0)
                Next intLoop
            End If

            bColLink = New System.Web.UI.WebControls.BoundField

            ' The column set follows the report's field order. grdLeave_RowDataBound relies on
            ' cells 6, 8 and 10 holding dates.
            For intLoop2 = 0 To dbOption.Fields.Count - 1
                bColLink = New System.Web.UI.WebControls.BoundField
                bColLink.DataField = dbOption.Fields(intLoop2).Name
                bColLink.SortExpression = dbOption.Fields(intLoop2).Name
                ' The header is the field name padded with a space on each side; the data field
                ' and sort key use the raw name.
                bColLink.HeaderText = " " & dbOption.Fields(intLoop2).Name & " "
                bColLink.ItemStyle.Wrap = True


                bColLink.HeaderStyle.Font.Name = "Tahoma"
                bColLink.HeaderStyle.Font.Size = 8
                bColLink.ItemStyle.HorizontalAlign = HorizontalAlign.Left
                bColLink.ItemStyle.Font.Name = "Tahoma"
                bColLink.ItemStyle.Font.Size = 8
                grdLeave.Columns.Add(bColLink)
            Next intLoop2

            ' A stored sort expression is combined with its direction, as in "Name ASC".
            ' SortDirection must be set whenever SortExpression is.
            If Not Me.ViewState("SortExpression") = Nothing Then
                dtTable = dsData.Tables(0)
                dv = New DataView(dtTable)
                dv.Sort = Me.ViewState("SortExpression").ToString + " " + Me.ViewState("SortDirection").ToString
            Else
                dv = dsData.Tables(0).DefaultView
            End If

            grdLeave.DataSource = dv
            grdLeave.DataBind()
            dbOption.Close()

            dbOption = Nothing

        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try


    End Function
    ''' <summary>
    ''' Returns a "background-text" pair of hex colours, split on "-" by the caller. Indexes 1 to 9
    ''' each have a distinct pair; 10 and above all share light grey with black text. Index 0 or a
    ''' negative index matches no case and returns Nothing, so callers start counting at 1. For
    ''' example, index 2 gives "#E74C3C-#ffffff": a red background with white text.
    ''' </summary>
    Private Function GenerateColors(colorIndex As Integer) As String

        Dim returncolor As String = Nothing
        If colorIndex < 10 Then
            Select Case colorIndex
                Case 1
                    returncolor = "#0073e6-#ffffff"
                Case 2
                    returncolor = "#E74C3C-#ffffff"
                Case 3
                    returncolor = "#3498DB-#ffffff"
                Case 4
                    returncolor = "#24B9AE-#ffffff"
                Case 5
                    returncolor = "#F6F792-#000000"
                Case 6
                    returncolor = "#77C4D3-#ffffff"
                Case 7
                    returncolor = "#F5A503-#ffffff"
                Case 8
                    returncolor = "#4AD9D9-#000000"
                Case 9
                    returncolor = "#02F26E-#000000"
            End Select
        Else
            ' Every company from the tenth onward shares this grey, so their entries look alike on
            ' the calendar.
            returncolor = "#d9d9d9-#000000"
        End If
        Return returncolor
    End Function
    ''' <summary>
    ''' Adds one checkbox and label per leave type to divLeave, in description order. The checkbox
    ''' ID is "chk" plus the trimmed leave code; GetLeaves strips the three-character prefix to get
    ''' the code back.
    ''' </summary>
    Private Sub InitLeaveFilters()
        Dim rsLeave As ADODB.Recordset
        Dim chkLeave As CheckBox


        rsLeave = dbConn.Execute("SELECT LeaveCode,LeaveDesc FROM Leave ORDER BY LeaveDesc")

        If Not rsLeave.EOF Then
            Do While rsLeave.EOF = False

                chkLeave = New CheckBox
                chkLeave.Style.Add("display", "inline-block")
                chkLeave.Style.Add("vertical-align", "middle")
                chkLeave.CssClass = "checkbox"
                chkLeave.ID = "chk" & Trim(rsLeave.Fields("LeaveCode").Value)

                ' Boxes start ticked only on first load. On postback the posted state decides, so
                ' the user's unticks survive.
                If Not IsPostBack Then
                    chkLeave.Checked = True 'Always Select
                End If

                divLeave.Controls.Add(chkLeave)
                divLeave.Controls.Add(New LiteralControl("<span>" & Trim(rsLeave.Fields("LeaveDesc").Value) & "</span><br />"))


                rsLeave.MoveNext()
            Loop
            rsLeave.Close()


        Else
            lblErrorMsg.Text = "No leave found."
            ErrMsgPopup.Show()
        End If
    End Sub
    ''' <summary>
    ''' Builds the company legend: per company, a checkbox, a colour swatch and the name. It also
    ''' records each company's colours in CompCodeColors. Colours are assigned by position in the
    ''' descending name order, so adding or renaming a company can shift colours for the companies
    ''' that follow it.
    ''' </summary>
    Private Sub InitLegendFilters()
        CompCodeColors = New DataTable
        Dim rsComp As ADODB.Recordset
        Dim intLoop As Integer
        Dim chkComp As CheckBox
        Dim color() As String

        Dim pnlbox As Panel

        ' The order here fixes the colour each company gets, through intLoop below.
        rsComp = dbConn.Execute("SELECT CompCode,CompName FROM fn_Companies() ORDER BY CompName Desc")

        CompCodeColors.Columns.Add("CompCode", GetType(String))
        CompCodeColors.Columns.Add("BackColor", GetType(String))
        CompCodeColors.Columns.Add("TextColor", GetType(String))

        pnlbox = New Panel
        If Not rsComp.EOF Then
            ' Counting starts at 1 because GenerateColors returns Nothing for 0.
            intLoop = 1
            Do While rsComp.EOF = False

                ' Element 0 is the background used for the swatch and the calendar entry; element
                ' 1 is the text colour.
                color = GenerateColors(intLoop).Split("-")

                pnlbox = New Panel
                pnlbox.CssClass = "box-legend"
                pnlbox.BackColor = System.Drawing.ColorTranslator.FromHtml(color(0))

                chkComp = New CheckBox
                chkComp.Style.Add("display", "inline-block")
                chkComp.Style.Add("vertical-align", "middle")
                chkComp.CssClass = "checkbox"
                ' The ID scheme matches the leave checkboxes: "chk" followed by the trimmed code.
                chkComp.ID = "chk" & Trim(rsComp.Fields("CompCode").Value)

                If Not IsPostBack Then
                    chkComp.Checked = True 'Always Select
                End If

                divLegend.Controls.Add(chkComp)
                divLegend.Controls.Add(pnlbox)


                divLegend.Controls.Add(New LiteralControl("<span>" & Trim(rsComp.Fields("CompName").Value) & "</span><br />"))
                ' The code is stored untrimmed here. GetLeaves trims the schedule's code before
                ' comparing, so codes with padding may fail to match and fall back to grey.
                CompCodeColors.Rows.Add(rsComp.Fields("CompCode").Value, color(0), color(1))
                intLoop += 1
                rsComp.MoveNext()
            Loop
            rsComp.Close()


        Else
            lblErrorMsg.Text = "No companies found."
            ErrMsgPopup.Show()
        End If
    End Sub
    ''' <summary>
    ''' Builds the calendar data for a zero-based month and a year, and hands it to the client-side
    ''' InitializeCalendar. It takes the ticked company and leave codes and keeps only matching
    ''' schedule rows. Each kept row is flattened into a comma-separated list with five fields per
    ''' entry: start, end, name, background colour and text colour.
    ''' </summary>
    Private Sub GetLeaves(MM As String, YYYY As String)
        Try
            ''SQL
            Dim rsData As ADODB.Recordset
            Dim strSQL As String
            Dim cs As ClientScriptManager
            Dim dataCal As String
            Dim foundrows() As DataRow

            ' The chk prefix (3 characters) is removed from each ID to recover the code, for
            ' example "chkABC" becomes "ABC".
            SelectedCompCode = New ArrayList
            For Each chk As CheckBox In Me.divLegend.Controls.OfType(Of CheckBox)()
                If chk.Checked Then
                    SelectedCompCode.Add(chk.ID.Substring(3, chk.ID.Length - 3))
                End If
            Next

            For Each chk As CheckBox In Me.divLeave.Controls.OfType(Of CheckBox)()
                If chk.Checked Then
                    SelectedLeaves.Add(chk.ID.Substring(3, chk.ID.Length - 3))
                End If
            Next


            ' The month is stored zero-based, the same scale used by the dropdown and the client
            ' calendar.
            Session("CalendarMonth") = MM
            Session("CalendarYear") = YYYY

            strSQL = "SELECT * FROM fn_Companies() ORDER BY CompName Desc"
            rsData = dbConn.Execute(strSQL)

            ' The procedure expects a one-based month, so 1 is added. For example, a session month
            ' of "2" is added numerically to give '3' for March, and the result is then
            ' concatenated into the call.
            strSQL = "exec sp_Leave_Schedules_All '" & Session("CalendarMonth") + 1 & "','" & Session("CalendarYear").ToString & "'"
            rsData = dbConn.Execute(strSQL)

            'register javascript
            cs = Page.ClientScript
            dataCal = ""
            foundrows = Nothing
            If Not rsData.EOF Then
                dataCal = ""
                Do While rsData.EOF = False
                    ' A row is kept only when both its company and its leave type are ticked.
                    ' Unticking everything in either list gives an empty calendar.
                    If SelectedCompCode.Contains(Trim(rsData.Fields("CompCode").Value.ToString)) And SelectedLeaves.Contains(Trim(rsData.Fields("LeaveCode").Value.ToString)) Then
                        foundrows = CompCodeColors.Select("CompCode = '" & Trim(rsData.Fields("CompCode").Value.ToString) & "'")

                        ' The list has no record separator; the client must read it five values at
                        ' a time. Each record ends with a comma, such as
                        ' "start,end,Name,#0073e6,#ffffff,".
                        dataCal = dataCal & rsData.Fields("start").Value & ","
                        dataCal = dataCal & rsData.Fields("end").Value & ","
                        ' Commas inside the name are replaced with spaces, so the name cannot
                        ' split into extra fields and shift the five-field grouping.
                        dataCal = dataCal & Replace(rsData.Fields("name").Value, ",", " ") & ","

                        ' A company missing from CompCodeColors gets the same grey and black as
                        ' the tenth-and-later companies.
                        If foundrows.Count > 0 Then
                            dataCal = dataCal & foundrows(0).Item("BackColor").ToString & ","
                            dataCal = dataCal & foundrows(0).Item("TextColor").ToString & ","
                        Else
                            dataCal = dataCal & "#d9d9d9" & ","
                            dataCal = dataCal & "#000000" & ","
                        End If

                    End If
                    rsData.MoveNext()
                Loop
            End If

            ' The "OnClick" key is registered once per request, so only the first call in a
            ' request emits the script.
            If cs.IsStartupScriptRegistered(Me.GetType(), "OnClick") = False Then
                ' The data string is JavaScript-encoded because it is placed inside a
                ' single-quoted literal in the script.
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "OnClick", "InitializeCalendar(" & Session("CalendarMonth") & ", " & Session("CalendarYear") & ", '" & HttpUtility.JavaScriptStringEncode(dataCal) & "');", True)
            End If

            rsData.Close()
        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns an opaque colour whose red, green and blue values each range from 0 to 255, since
    ''' Next excludes its upper bound.
    ''' </summary>
    Private Function GenerateRandomColor() As System.Drawing.Color
        Dim randomGen As New Random()
        Return System.Drawing.Color.FromArgb(randomGen.Next(0, 256), randomGen.Next(0, 256), randomGen.Next(0, 256))
    End Function

    ''' <summary>
    ''' Redraws the calendar for the chosen month and year. The dynamic checkboxes rebuilt in
    ''' Page_Load carry the posted tick states that GetLeaves filters on.
    ''' </summary>
    Protected Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click

        Try
            System.Threading.Thread.Sleep(1500)

            ' SelectedIndex is zero-based, the same scale as the month − 1 value Page_Load
            ' selects.
            Session("CalendarMonth") = drpMonth.SelectedIndex
            Session("CalendarYear") = drpYear.SelectedValue

            GetLeaves(Session("CalendarMonth"), Session("CalendarYear"))
        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try
    End Sub


    <System.Web.Services.WebMethod()> _
    Public Function EventLoad(ByVal startDate As String, ByVal endDate As String) As String
        Dim jsonCalendar As String
        Try
            Dim caldto As New List(Of CalendarDTO)

            Dim sdate As Date = FromUnixTimespan(startDate)

            Dim cal As New CalendarDTO
            cal.StartDate = ToUnixTimespan(CDate("05/15/2013"))
            cal.EndDate = ToUnixTimespan(CDate("05/15/2013"))
            cal.title = "Dito dapat pasok nyan!"
            caldto.Add(cal)

            cal = New CalendarDTO
            cal.StartDate = ToUnixTimespan(CDate("05/17/2013"))
            cal.EndDate = ToUnixTimespan(CDate("05/17/2013"))
            cal.title = "Dito din!"
            caldto.Add(cal)

            Dim jss As New JavaScriptSerializer()
            jsonCalendar = jss.Serialize(caldto)


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "Warning")
            Dim jss As New JavaScriptSerializer()
            jsonCalendar = jss.Serialize(Events)
        End Try
        Return jsonCalendar
    End Function

    <System.Web.Services.WebMethod()> _
    Public Function GetParam(ByVal Server As String, ByVal DB As String, ByVal nMon As String, ByVal nYear As String) As String
        Dim jsonCalendar As String
        Dim jss As New JavaScriptSerializer()
        jsonCalendar = jss.Serialize(Events)

        Return jsonCalendar
    End Function

    ''' <summary>
    ''' Converts a date to whole seconds since 1970-01-01 UTC. The value is first converted to UTC,
    ''' and the fractional part of the second is dropped. For example, 90.7 seconds after the epoch
    ''' gives 90.
    ''' </summary>
    Private Function ToUnixTimespan(ByVal d As DateTime) As Long
        Dim ts As New TimeSpan()
        Dim dOrigin As New DateTime(1970, 1, 1, 0, 0, 0)

        ts = d.ToUniversalTime.Subtract(dOrigin)

        Return Math.Truncate(ts.TotalSeconds)
    End Function
    ''' <summary>
    ''' Inverse of ToUnixTimespan for a numeric string: "90" gives 00:01:30 on the epoch day. The
    ''' result is not converted back to local time, and non-numeric text makes CDbl throw.
    ''' </summary>
    Private Function FromUnixTimespan(ByVal s As String) As DateTime
        Dim dOrigin As New DateTime(1970, 1, 1, 0, 0, 0)
        Return dOrigin.AddSeconds(CDbl(s))
    End Function


#Region "ELeave LOGS"
    Public Sub eLeaveLogs(LogActivity As String, BioCode As String, LogDesc As String)
        Dim errMsg As String
        Try
            errMsg = ""
            ' The log row is written in a transaction of its own, so a failed write is rolled back.
            dbConn.BeginTrans()

            With mcommLogsInsert

                .Parameters("@pLogActivity").Value = LogActivity
                .Parameters("@pBioCode").Value = BioCode
                .Parameters("@pLogDesc").Value = LogDesc
                .Execute()

                ' Appending an empty string turns a null output into empty text before the blank
                ' check.
                errMsg = .Parameters("@pErrMsg").Value & ""

                If Trim(errMsg & "") <> "" Then
                    dbConn.RollbackTrans()
                Else
                    dbConn.CommitTrans()
                End If
            End With
        Catch ex As Exception
            ' Any exception, including one from Execute, undoes the open transaction. Logging
            ' failures are swallowed here and never reach the user.
            dbConn.RollbackTrans()

        End Try
    End Sub
#End Region
    Protected Sub btnLogoff_Click(sender As Object, e As EventArgs) Handles btnLogoff.Click
        ' The log is written before the session is cleared, because it reads the biocode from the
        ' session.
        eLeaveLogs("Logout", Session("Biocode"), "")
        Session.RemoveAll()
        Response.Redirect("~/Login.aspx")
    End Sub

    Protected Sub btnGo0_Click(sender As Object, e As EventArgs) Handles btnGo0.Click
        lblerrDateFrom.Visible = False
        lblInvalidDateFrom.Visible = False
        lblerrDateTo.Visible = False
        lblInvalidDateTo.Visible = False
        ' Clears earlier date-validation messages and opens the report dialog with a client-side
        ' jQuery/Bootstrap call.
        ClientScript.RegisterStartupScript(Me.GetType(), "GenerateReport", "<script> $('#modalGenerateReport').modal('show');</script>")
    End Sub

    ''' <summary>
    ''' Report confirmation: the export runs only after the dates pass CheckFields and LoadGrid
    ''' finds rows. Invalid dates reopen the dialog so the error labels appear in it.
    ''' </summary>
    Protected Sub btnConfirmDelete_Click(sender As Object, e As EventArgs) Handles btnConfirmDelete.Click

        If Not CheckFields() Then
            ClientScript.RegisterStartupScript(Me.GetType(), "GenerateReport", "<script> $('#modalGenerateReport').modal('show');</script>")
        Else
            If LoadGrid() = True Then
                downloadExcel()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks both report dates and reports every problem at once instead of stopping at the first.
    ''' Each field may be empty or unparseable. When both parse and To is before From, both fields
    ''' are flagged, overriding any earlier message. For example, a From of the 10th with a To of
    ''' the 1st returns False and marks both.
    ''' </summary>
    Private Function CheckFields() As Boolean
        Dim errMsg As String = "<span class='fa fa-exclamation-circle'></span>&nbsp;"

        CheckFields = True

        lblerrDateFrom.Visible = False
        lblerrDateTo.Visible = False

        If txtFrom.Text = "" Then
            lblerrDateFrom.InnerHtml = errMsg & "REQUIRED FIELD"
            lblerrDateFrom.Visible = True
            CheckFields = False
        Else
            If Not IsDate(txtFrom.Text) Then
                lblerrDateFrom.InnerHtml = errMsg & "INVALID DATE FORMAT"
                lblerrDateFrom.Visible = True
                CheckFields = False
            End If
        End If

        If txtTo.Text = "" Then
            lblerrDateTo.InnerHtml = errMsg & "REQUIRED FIELD"
            lblerrDateTo.Visible = True
            CheckFields = False
        Else
            If Not IsDate(txtTo.Text) Then
                lblerrDateTo.InnerHtml = errMsg & "INVALID DATE FORMAT"
                lblerrDateTo.Visible = True
                CheckFields = False
            End If

        End If

        ' The range check runs only when both fields are non-empty valid dates, so CDate cannot
        ' throw here.
        If txtFrom.Text <> "" And txtTo.Text <> "" Then
            If IsDate(txtFrom.Text) And IsDate(txtTo.Text) Then
                If CDate(txtTo.Text) < CDate(txtFrom.Text) Then
                    lblerrDateFrom.Visible = True
                    lblerrDateTo.Visible = True
                    lblerrDateFrom.InnerHtml = errMsg & "DATE IS GREATER THAN TO DATE"
                    lblerrDateTo.InnerHtml = errMsg & "DATE IS LESS THAN FROM DATE"
                    CheckFields = False
                End If
            End If
        End If

    End Function

    Protected Sub txtTo_TextChanged(sender As Object, e As EventArgs) Handles txtTo.TextChanged

    End Sub
    ''' <summary>
    ''' Sends grdLeave to the browser as an HTML table with an .xls name and the spreadsheet MIME
    ''' type. The response is cleared first, so only the table and its style block are sent, and
    ''' Response.End stops the rest of the page from rendering after the flush.
    ''' </summary>
    Private Sub downloadExcel()
        Try
            Response.Clear()
            Response.Buffer = True

            ' The timestamp uses the server's current culture format.
            Dim fn As String = "LeaveCalendarExport_" & DateTime.Now.ToString & ".xls"

            Response.AddHeader("content-disposition", "attachment;filename=""" & fn & """")
            Response.Charset = ""
            Response.ContentType = "application/vnd.ms-excel"


            Using sw As New System.IO.StringWriter()

                Dim hw As New HtmlTextWriter(sw)
                ' To Export all pages
                grdLeave.AllowPaging = False

                'Change the Header Row back to white color

                grdLeave.HeaderRow.BackColor = Drawing.Color.White

                'Applying stlye to gridview header cells

                For Each cell As TableCell In grdLeave.HeaderRow.Cells

                    ' Header and row cells get explicit colours so the styling survives in the
                    ' exported file, where the page's CSS is absent.
                    cell.BackColor = grdLeave.HeaderStyle.BackColor
                Next

                For Each row As GridViewRow In grdLeave.Rows

                    row.BackColor = Drawing.Color.White

                    For Each cell As TableCell In row.Cells

                        ' Even row indexes get the alternating style and odd ones the normal row
                        ' style.
                        If row.RowIndex Mod 2 = 0 Then

                            cell.BackColor = grdLeave.AlternatingRowStyle.BackColor

                        Else

                            cell.BackColor = grdLeave.RowStyle.BackColor

                        End If

                        ' The textmode class links to the style written below. The
                        ' mso-number-format:\@ rule makes the spreadsheet keep cell values as text
                        ' instead of converting codes or dates into numbers.
                        cell.CssClass = "textmode"

                    Next
                Next

                ' The log description uses the calendar's month and year dropdown text, for
                ' example "March-2024".
                eLeaveLogs("Download Files", Session("Biocode"), drpMonth.SelectedItem.Text & "-" & drpYear.SelectedItem.Text)

                ' Rendering the grid outside the form's own render pass depends on the
                ' VerifyRenderingInServerForm override below.
                grdLeave.RenderControl(hw)


                'style to format numbers to string

                Dim style As String = "<style> .textmode { mso-number-format:\@; } </style>"

                Response.Write(style)
                Response.Output.Write(sw.ToString())
                Response.Flush()

                txtFrom.Text = ""
                txtTo.Text = ""
                Response.End()

            End Using
        Catch ex As Exception
            If Session("Logged") Is Nothing Then
                Session("expired") = "1"
                Response.Redirect("~/Login.aspx")
            Else
                lblErrorMsg.Text = ex.ToString
                ErrMsgPopup.Show()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The base method throws when a server control is rendered outside a server-side form.
    ''' Overriding it with an empty body lets downloadExcel call grdLeave.RenderControl directly.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
        ' Verifies that the control is rendered
    End Sub

#Region "Go To"
    ''' <summary>
    ''' The navigation handlers set session flags that the target page reads to pick its mode, then
    ''' redirect. "amend" picks amendments over new filings; "endorsements" picks the second-officer
    ''' queue over the first.
    ''' </summary>
    Protected Sub btnamend_Click(sender As Object, e As EventArgs) Handles btnamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnCheckamend_Click(sender As Object, e As EventArgs) Handles btnCheckamend.Click
        Session("amend") = 1
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' The four approval entries cover every flag pair: leave (0,0), amendment (1,0), endorsed
    ''' (0,1) and endorsed amendment (1,1).
    ''' </summary>
    Protected Sub btnApproveEndorsed_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsed.Click
        Session("amend") = 0
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub
    Public Sub btnApproveEndorsedAmend_Click(sender As Object, e As EventArgs) Handles btnApproveEndorsedAmend.Click
        Session("amend") = 1
        Session("endorsements") = 1
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub
    Public Sub btnApproveAmendment_Click(sender As Object, e As EventArgs) Handles btnApproveAmendment.Click
        Session("amend") = 1
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnApproveLeave_Click(sender As Object, e As EventArgs) Handles btnApproveLeave.Click
        Session("amend") = 0
        Session("endorsements") = 0
        Response.Redirect("~/eLeaveApproval.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeave_Click(sender As Object, e As EventArgs) Handles btnLeave.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveFiling.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnChecking_Click(sender As Object, e As EventArgs) Handles btnChecking.Click
        Session("amend") = 0
        Response.Redirect("~/eLeaveChecking.aspx?User=" & Session("EmpName"))
    End Sub

    ''' <summary>
    ''' The EMLL flag picks which maintenance view opens: 1 from this button, 0 from the
    ''' leave-setting and cancellation buttons.
    ''' </summary>
    Protected Sub btnEMLL_Click(sender As Object, e As EventArgs) Handles btnEMLL.Click
        Session("EMLL") = 1
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnLeaveSetting_Click(sender As Object, e As EventArgs) Handles btnLeaveSetting.Click
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveMaintenance.aspx?User=" & Session("EmpName"))
    End Sub

    Protected Sub btnOpenCancellation_Click(sender As Object, e As EventArgs)
        Session("EMLL") = 0
        Response.Redirect("~/eLeaveOpenCancellation.aspx?User=" & Session("EmpName"))
    End Sub
#End Region

#Region "RowDataBound"
    ''' <summary>
    ''' Reformats date cells in each data row after binding. It relies on the report's column order
    ''' from LoadGrid, in which cells 6, 8 and 10 must hold text that CDate can parse.
    ''' </summary>
    Protected Sub grdLeave_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grdLeave.RowDataBound
        Dim row As GridViewRow = e.Row

        If row.RowType = DataControlRowType.DataRow Then


            ' Cell 6 keeps the time on a 24-hour clock; cells 8 and 10 show only the date. All
            ' three use the full month name, a two-digit day and a four-digit year.
            row.Cells(6).Text = CDate(row.Cells(6).Text).ToString("MMMM dd, yyyy HH:mm")
            row.Cells(8).Text = CDate(row.Cells(8).Text).ToString("MMMM dd, yyyy")
            row.Cells(10).Text = CDate(row.Cells(10).Text).ToString("MMMM dd, yyyy")

        End If

        row = Nothing
    End Sub
#End Region


End Class
