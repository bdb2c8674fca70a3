' Sets up the leave page's data access and fills its notification badges and first-load dropdowns.
' The page works against an ADODB connection, dbConn, which SQLServerConnect opens using
' gServerName, gDatabaseName and the password in Session("eLeave"). eLeaveLogs, GetNotifications
' and ExecuteParameterized all run on that connection, so it must be open before they are called,
' while the dropdown loaders open their own SqlClient connections with the same details. Session
' role flags decide which approval counts are queried, and ViewState carries the grid sort
' direction and the second officer's BioCode across postbacks.
Imports ADODB
Imports ConnString.ConnectionString
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Partial Public Class eLeave
    Inherits System.Web.UI.Page

    Private Sub SQLServerConnect()
        Try
            ' The database name serves as both the user ID and the initial catalog, and the
            ' password is read from Session("eLeave"), so that session value must be set before
            ' this runs.
            gConnectstr = "Provider=SQLOLEDB.1;Password=" & Session("eLeave") & ";Persist Security Info=True;User ID=" & gDatabaseName & ";Initial Catalog=" & gDatabaseName & ";Data Source=" & gServerName

            With dbConn
                ' A 300-second timeout gives long-running procedures up to five minutes before ADO
                ' stops waiting.
                .CommandTimeout = 300
                ' A client-side cursor fetches each recordset to the web server, so EOF checks and
                ' field reads work without holding a server cursor.
                .CursorLocation = CursorLocationEnum.adUseClient
                .ConnectionString = gConnectstr
                .Open()
            End With
        Catch ex As Exception
            ' If opening fails, CatchErrors handles the error and dbConn stays closed, which is
            ' why LoadData checks its state before loading.
            CatchErrors()
        End Try
    End Sub

    Public Sub eLeaveLogs(LogActivity As String, BioCode As String, LogDesc As String)
        Dim errMsg As String

        Try
            errMsg = ""

            With mcommLogsInsert
                .Parameters("@pLogActivity").Value = LogActivity
                .Parameters("@pBioCode").Value = BioCode
                .Parameters("@pLogDesc").Value = LogDesc
                .Execute()

                ' Appending "" turns a Null output into an empty string, so the Trim test below
                ' treats Null as success.
                errMsg = .Parameters("@pErrMsg").Value & ""

                If Trim(errMsg & "") <> "" Then
                    dbConn.RollbackTrans()
                End If
            End With

        Catch ex As Exception
            dbConn.RollbackTrans()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-off text command on dbConn with one positional "?" parameter for each value, in
    ''' the order given. Every value is sent as adVarWChar: Nothing becomes "" through
    ''' concatenation, and the size is the string length with a floor of 1. For example, values
    ''' "00123" and Nothing give parameters of size 5 and 1. The open recordset is returned to the
    ''' caller.
    ''' </summary>
    Private Function ExecuteParameterized(sQry As String, ParamArray values() As Object) As Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbConn
        cmd.CommandType = CommandTypeEnum.adCmdText
        cmd.CommandText = sQry
        For Each value As Object In values
            Dim paramValue As String = value & ""
            ' Numbers and other types are sent in their string form, so the SQL side has to accept
            ' or convert text.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, paramValue.Length), paramValue))
        Next
        Return cmd.Execute()
    End Function

    ''' <summary>
    ''' Sets the desktop and mobile badge labels for HR and officer approvals. Each section either
    ''' queries a count or writes 0 and hides its divs. The main totals add the regular labels to
    ''' the _Amend labels with Val, so whatever the _Amend labels currently hold still counts toward
    ''' the totals.
    ''' </summary>
    Public Sub GetNotifications()
        Dim rs As Recordset = New Recordset
        Dim sQry As String
        sQry = ""

        ' Session("isHR") is used directly as a Boolean, whereas the officer flags are compared
        ' with "1"; a missing value converts to False.
        If (Session("isHR")) Then
            sQry = "EXEC sp_CounterHRChecking"
            rs = dbConn.Execute(sQry)

            ' With no row, the badges are hidden, and assigning 0 to Text gives the string "0"
            ' through implicit conversion.
            If rs.EOF Then
                divHRNotif.Visible = False
                lblHRNotif.Text = 0

                divHRNotifMobi.Visible = False
                lblHRNotifMobi.Text = 0
            Else
                lblHRNotif.Text = rs.Fields("HRCount").Value
                ' Val reads a non-numeric or empty count as 0, so a badge shows only for a
                ' positive count.
                divHRNotif.Visible = (Val(rs.Fields("HRCount").Value) > 0)

                lblHRNotifMobi.Text = rs.Fields("HRCount").Value
                divHRNotifMobi.Visible = (Val(rs.Fields("HRCount").Value) > 0)
            End If

            ' Example: an HR count of 3 and an _Amend label of "2" show 5 on both main labels and
            ' make them visible; if both are 0, the labels are hidden and set to 0.
            If Val(lblHRNotif.Text) + Val(lblHRNotif_Amend.Text) > 0 Then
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
            ' Without the HR role, the _Amend label is zeroed as well, so it adds nothing to any
            ' total.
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

        ' COUNT(*) returns one row even when nothing matches, so a user with no pending approvals
        ' gets 0 rather than EOF.
        If (Session("isOfficer") = "1") Then
            sQry = "SELECT COUNT(*) as Officer1Count FROM [fn_Leave_ForApproval](?)"
            ' The signed-in user's Biocode is the only argument to the function.
            rs = ExecuteParameterized(sQry, Session("Biocode"))

            If rs.EOF Then
                lblOfficer1Notif.Text = 0
                divOfficer1Notif.Visible = False

                lblOfficer1NotifMobi.Text = 0
                divOfficer1NotifMobi.Visible = False
            Else
                lblOfficer1Notif.Text = rs.Fields("Officer1Count").Value
                divOfficer1Notif.Visible = (Val(rs.Fields("Officer1Count").Value) > 0)

                lblOfficer1NotifMobi.Text = rs.Fields("Officer1Count").Value
                divOfficer1NotifMobi.Visible = (Val(rs.Fields("Officer1Count").Value) > 0)
            End If
        Else
            lblOfficer1Notif.Text = 0
            divOfficer1Notif.Visible = False

            lblOfficer1NotifMobi.Text = 0
            divOfficer1NotifMobi.Visible = False

            lblOfficer1Notif_Amend.Text = 0
            divOfficer1Notif_Amend.Visible = False
        End If

        If (Session("isOfficer2") = "1") Then
            ' Only endorsements that are pending and not cancelled are counted for the second
            ' level.
            sQry = "SELECT COUNT(*) as Officer2Count FROM [fn_Leave_ForEndorsements](?) WHERE Status = 'Pending' and Cancelled = 0"
            rs = ExecuteParameterized(sQry, Session("Biocode"))

            If rs.EOF Then
                lblOfficer2Notif.Text = 0
                divOfficer2Notif.Visible = False

                lblOfficer2NotifMobi.Text = 0
                divOfficer2NotifMobi.Visible = False
            Else
                lblOfficer2Notif.Text = rs.Fields("Officer2Count").Value
                divOfficer2Notif.Visible = (Val(rs.Fields("Officer2Count").Value) > 0)

                lblOfficer2NotifMobi.Text = rs.Fields("Officer2Count").Value
                divOfficer2NotifMobi.Visible = (Val(rs.Fields("Officer2Count").Value) > 0)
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
        ' Sums all four officer labels. For example, 2 + 0 + 1 + 0 = 3 sets the main labels to 3
        ' and appends a badge span showing 3 to the button text.
        If Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text) > 0 Then
            lblOfficerMainNotif.Text = Val(lblOfficer1Notif.Text) + Val(lblOfficer1Notif_Amend.Text) + Val(lblOfficer2Notif.Text) + Val(lblOfficer2Notif_Amend.Text)
            lblOfficerMainNotif.Visible = True
            ' The badge markup embeds lblOfficerMainNotif.Text, so that label has to be set on the
            ' line above first.
            btnForApproval.Text = "RFL Application " + "<span class='label label-default' style='border-radius: 3px; background: #26B9B9;'> " + lblOfficerMainNotif.Text + "</span>"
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

    Private Sub LoadData()
        Try
            ' The grid loads only when dbConn is open, so after a failed connect the grid is left
            ' untouched; errors from LoadGrid go to CatchErrors.
            If dbConn.State = ADODB.ObjectStateEnum.adStateOpen Then
                LoadGrid(False)
            End If
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    Public Property GridViewSortDirection() As SortDirection
        Get
            ' The first read stores Ascending in ViewState, so the cast below never receives
            ' Nothing and the value persists across postbacks.
            If (ViewState("sortDirection") Is Nothing) Then
                ViewState("sortDirection") = SortDirection.Ascending
            End If
            Return CType(ViewState("sortDirection"), SortDirection)
        End Get
        Set(value As SortDirection)
            ViewState("sortDirection") = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the reasons for a leave code through sp_Reason_Display on a fresh SqlClient connection
    ''' and refills drpReason, unless the list already appears to match. If the procedure returns no
    ''' rows, the dropdown is left as it is.
    ''' </summary>
    Protected Sub LoadDropDownReason(drpReason As DropDownList, LeaveCode As String)
        Dim conn As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
        Dim comm As New SqlCommand
        Dim reader As SqlDataReader
        Dim sQry As String
        Dim reasonRow As DataRow = Nothing

        Dim reasonTable As New DataTable
        conn.Open()

        sQry = "EXEC sp_Reason_Display @LeaveCode"
        With comm
            .CommandText = sQry
            .CommandType = CommandType.Text
            .Connection = conn
            .Parameters.AddWithValue("@LeaveCode", LeaveCode & "")
        End With

        reader = comm.ExecuteReader()
        If reader.HasRows Then
            With reasonTable.Columns
                .Add(New DataColumn("RowID", GetType(Integer)))
                .Add(New DataColumn("Reason", GetType(String)))
            End With
            While reader.Read()
                reasonRow = reasonTable.NewRow()
                reasonRow("RowID") = reader("RowID")
                reasonRow("Reason") = reader("Reason")
                reasonTable.Rows.Add(reasonRow)
            End While

            ' Compares items at indexes 1 to cntr-1 (index 0 is skipped) over the shorter of the
            ' two lists, and returns at the first match, keeping the current items and selection.
            ' Example: 4 reasons and 3 items compare indexes 1 and 2. A single-row result always
            ' rebuilds the list.
            If reasonTable.Rows.Count > 1 Then
                Dim i, cntr As Integer
                cntr = reasonTable.Rows.Count
                If drpReason.Items.Count < reasonTable.Rows.Count Then
                    cntr = drpReason.Items.Count
                End If

                For i = 1 To cntr - 1
                    If drpReason.Items.Item(i).Text = reasonTable.Rows(i)("Reason").ToString() Then
                        ' The early exit closes the reader and connection here because the closing
                        ' lines at the end are skipped.
                        reader.Close()
                        conn.Close()
                        Exit Sub
                    End If
                Next
            End If
            ' Clearing discards the current selection. RowID is read into the table, but the list
            ' items carry only the reason text, as both text and value.
            drpReason.Items.Clear()
            For i As Integer = 0 To reasonTable.Rows.Count - 1
                drpReason.Items.Add(reasonTable.Rows(i)("Reason").ToString())
            Next
        End If
        reader.Close()
        conn.Close()
    End Sub

    ''' <summary>
    ''' On the first request only, fills the leave types and shows the work-credit sections for the
    ''' codes offered. It then loads the level-1 superiors into the email checklist and text boxes,
    ''' the level-2 officer fields, and the break times. Readers use a SqlClient connection, while
    ''' the recordsets go through ExecuteParameterized, so dbConn must be open.
    ''' </summary>
    Private Sub LoadDropDowns()
        If Not IsPostBack Then
            Dim conn As New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
            Dim comm As New SqlCommand
            Dim reader As SqlDataReader
            Dim sQry As String
            Dim rsSuperiorList As Recordset
            conn.Open()
            '============================================================================================'
            ' GET LEAVE CODES
            '============================================================================================'
            sQry = "EXEC sp_GetLeaveCodes @EmpCode"
            With comm
                .CommandText = sQry
                .CommandType = CommandType.Text
                .Connection = conn
                ' ToString on a missing Session("EmpCode") throws, so the employee code must be in
                ' the session.
                .Parameters.AddWithValue("@EmpCode", Session("EmpCode").ToString)
            End With

            reader = comm.ExecuteReader()
            If reader.HasRows Then
                With drpTypesOfLeaves
                    .DataSource = reader
                    .DataValueField = "LeaveCode"
                    .DataTextField = "LeaveCode"
                    .DataBind()
                    ' A blank item is inserted at index 0 after binding so that no leave type is
                    ' preselected; it is added only when codes come back.
                    .Items.Insert(0, New ListItem(""))
                End With
            End If
            reader.Close()

            'TURN ON work credit boxes
            Dim i As Integer
            Dim cLeaveCode As String
            ' The blank item matches none of the codes. Each matching code turns its div on, and
            ' divs whose codes are absent keep their markup visibility.
            For i = 0 To drpTypesOfLeaves.Items.Count - 1
                cLeaveCode = Trim(drpTypesOfLeaves.Items(i).Value.ToUpper)
                If cLeaveCode = "ML" Then
                    divML.Visible = True
                ElseIf cLeaveCode = "PL" Then
                    divPL.Visible = True
                ElseIf cLeaveCode = "SPL" Then
                    divSPL.Visible = True
                ElseIf cLeaveCode = "EMLL" Then
                    divEMLL.Visible = True
                ElseIf cLeaveCode = "MCW" Then
                    divMCW.Visible = True
                End If
            Next i

            'GET OFFICER1
            rsSuperiorList = New Recordset
            sQry = "SELECT * FROM fn_GetSuperiorsList(@EmpCode, @IsOfficer) WHERE SuperiorLevel = 1"
            With comm
                .CommandText = sQry
                .CommandType = CommandType.Text
                .Connection = conn
                ' The same SqlCommand is reused, so the earlier @EmpCode is cleared to avoid a
                ' duplicate parameter name.
                .Parameters.Clear()
                .Parameters.AddWithValue("@EmpCode", Trim(Session("EmpCode")))
                .Parameters.AddWithValue("@IsOfficer", Session("IsOfficer") & "")
            End With

            reader = comm.ExecuteReader()
            If reader.HasRows Then
                With chkEmailList
                    .DataSource = reader
                    .DataValueField = "EmailAdd"
                    .DataTextField = "EmpName"
                    .DataBind()
                End With

            End If
            reader.Close()

            sQry = "SELECT * FROM fn_GetSuperiorsList(?, ?) WHERE SuperiorLevel = 1"
            ' The level-1 query runs again through ADODB to fill the text boxes. When there are
            ' several level-1 superiors, only the first row's name and email are used here, while
            ' the checklist holds them all.
            rsSuperiorList = ExecuteParameterized(sQry, Trim(Session("EmpCode")), Session("IsOfficer"))

            If rsSuperiorList.EOF Then
                txtOfficer.Text = ""
                txtSuprEmail.Text = ""

            Else
                txtSuprEmail.Text = rsSuperiorList.Fields("EmailAdd").Value
                txtOfficer.Text = rsSuperiorList.Fields("EmpName").Value
            End If

            'GET OFFICER2
            sQry = "SELECT * FROM fn_GetSuperiorsList(?, ?) WHERE SuperiorLevel = 2"
            rsSuperiorList = ExecuteParameterized(sQry, Trim(Session("EmpCode")), Session("IsOfficer"))

            ' With no level-2 superior, the officer 2 fields are hidden and blanked, and an empty
            ' BioCode is kept in ViewState for later postbacks.
            If rsSuperiorList.EOF Then
                divOfficer2.Visible = False
                divOfficer2Email.Visible = False
                txtOfficer2.Text = ""
                txtOfficer2Email.Text = ""
                ViewState("Officer2BioCode") = ""
            Else
                ViewState("Officer2BioCode") = rsSuperiorList.Fields("BioCode").Value
                txtOfficer2.Text = rsSuperiorList.Fields("EmpName").Value
                txtOfficer2Email.Text = rsSuperiorList.Fields("EmailAdd").Value

                divOfficer2.Visible = True
                divOfficer2Email.Visible = True
            End If

            sQry = "SELECT * FROM fn_DisplayElecLunchBreak ()"
            With comm
                .CommandText = sQry
                .CommandType = CommandType.Text
                .Connection = conn
                ' Clearing is needed because the break-time function takes no parameters and the
                ' command still holds the superiors query's parameters.
                .Parameters.Clear()
            End With

            reader = comm.ExecuteReader()
            If reader.HasRows Then
                With drpElecBreakTime
                    .DataSource = reader
                    .DataValueField = "BreakTimeID"
                    .DataTextField = "BreakTime"
                    .DataBind()
                End With
            End If

            reader.Close()
            conn.Close()
            ' At this point rsSuperiorList holds the level-2 recordset.
            rsSuperiorList.Close()
            rsSuperiorList = Nothing
        End If
    End Sub
End Class
