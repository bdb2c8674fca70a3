' Prepares the leave-filing page on every request and builds the database commands its handlers
' use. Page_Load first sets menu and button visibility from session role flags and calls
' SQLServerConnect before anything touches dbConn. It then loads notifications and reads the
' employee's work days from a stored procedure, and on first load only fills headers, grid and
' dropdowns. Every request then builds fresh insert, delete, cancel, detail, upload and log
' commands on the shared dbConn and carries the chosen upload file across postbacks in session.
' Page_Unload closes dbConn, btnReset reloads the form and reopens its modal, and
' sendMail_SendCompleted reports how an asynchronous mail send ended.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Web.Services.WebService
Imports System.Web.Web_Reference
Imports eleave.Email
Imports System.Net.Dns

Partial Public Class eLeave
    Inherits System.Web.UI.Page


   
    ''' <summary>
    ''' Runs on first load and on every postback, and only the header, grid and dropdown setup is
    ''' limited to first load. The session keys amend, Server, Database, IsHR, IsOfficer and
    ''' IsOfficer2 must be present, because calling ToString on a missing entry throws and sends
    ''' control to CatchErrors, skipping every later step including the command setup.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Dim rsTemp As ADODB.Recordset
            Dim DateHolder As String

            ' Selecting a file calls the client-side UploadFile function with the input element.
            fleUpload.Attributes("onchange") = "UploadFile(this)"
            li_myprofile.Attributes.Add("class", "dropdown active")
            ' The sort expression is cleared on every request, postbacks included.
            Session("SortExpr") = ""


            ' The add section is hidden only when amend equals 1; any other value, such as 0 or 2,
            ' leaves it visible.
            If Session("amend") = 1 Then
                divbtnAdd.Visible = False
            Else
                divbtnAdd.Visible = True
            End If

            ' The button is enabled only for the exact string "0", so amend = 2 shows the section
            ' but keeps the button disabled.
            btnAdd.Enabled = IIf(Session("amend").ToString = "0", True, False)

            ' Both globals are assigned before SQLServerConnect is called further down.
            gServerName = Session("Server").ToString
            gDatabaseName = Session("Database").ToString
            lblEmpName.Text = Session("EmpName")

            ' Only the value "1" shows the reports, checking and maintenance entries, in both the
            ' desktop and mobile menus; any other value hides them.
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
            ' Or evaluates both sides, so IsOfficer2 is read even when IsOfficer is "1". The
            ' approval entry shows if either flag is "1".
            If Session("IsOfficer").ToString = "1" Or Session("IsOfficer2").ToString = "1" Then
                btnForApproval.Visible = True
                btnForApprovalMobi.Visible = True
            Else
                btnForApproval.Visible = False
                btnForApprovalMobi.Visible = False
            End If
            ' IsOfficer controls the application and amendment approval entries, and IsOfficer2
            ' below controls the endorsed ones, so a user with both flags sees both sets.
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

            ' Must come before GetNotifications and before any command is bound to dbConn.
            SQLServerConnect()
            GetNotifications()

            ' Cleared before refilling so repeated loads keep exactly the two codes UT and SL.
            LeaveTypesUsingTime.Clear()
            LeaveTypesUsingTime.Add("UT")
            LeaveTypesUsingTime.Add("SL")

            Dim cmdWorkDays As New ADODB.Command
            ' Appending "" turns a missing session value into an empty string, so Len returns 0
            ' and the parameter size becomes 1 instead of failing; "D01" gives size 4.
            Dim DepotCode As String = Session("DepotCode") & ""
            Dim EmpBiocode As String = Session("Biocode") & ""
            With cmdWorkDays
                .ActiveConnection = dbConn
                ' As a text command, the ? markers are filled in append order, depot code first,
                ' then biocode.
                .CommandText = "EXEC sp_Display_WorkDays ?, ?"
                .CommandType = CommandTypeEnum.adCmdText
                .Parameters.Append(.CreateParameter("@pDepotCode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Len(DepotCode) + 1, DepotCode))
                .Parameters.Append(.CreateParameter("@pBiocode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Len(EmpBiocode) + 1, EmpBiocode))
            End With
            rsTemp = cmdWorkDays.Execute()

            ' For Each walks every element of the 2D array GetRows returns, so every field of
            ' every row is added. The procedure is expected to return one column of dates; with
            ' no rows there are no work days.
            If Not rsTemp.EOF Then
                For Each DateHolder In rsTemp.GetRows
                    WorkDays.Add(Trim(DateHolder))
                Next
            End If
            ' The recordset is closed before the connection is reused by the commands below.
            rsTemp.Close()
            ' The header labels are added in the order the ten grid columns are listed, before
            ' LoadGrid and LoadDropDowns run; postbacks skip this block.
            If Not IsPostBack Then
                panEmailMsg.Style.Add("display", "none")
                With ArrHeaderText
                    .Add("Date")
                    .Add("Authorize")
                    .Add("Leave")
                    .Add("Reason")
                    .Add("Time")
                    .Add("Deduct")
                    .Add("Approve")
                    .Add("Employee Remarks")
                    .Add("Manager Remark")
                    .Add("Cancelled")
                End With
                divStatus.Visible = False
                LoadGrid(False)
                LoadDropDowns()
                InitObjs()
            End If


            ' Fresh commands are built on every request, so each starts with an empty parameter
            ' list; appending to reused commands would duplicate every parameter.
            mcommInsert = New ADODB.Command
            mcommDelete = New ADODB.Command
            mcommCancel = New ADODB.Command
            mcommInsertDetails = New ADODB.Command
            mcommInsertUploadFiles = New ADODB.Command
            mcommLogsInsert = New ADODB.Command

            With mcommInsert
                .ActiveConnection = dbConn
                .CommandText = "sp_LeaveH_Insert"
                .CommandType = CommandTypeEnum.adCmdStoredProc

                ' ADO binds stored procedure parameters by position here, so the Append order must
                ' match the procedure's parameter order.
                .Parameters.Append(.CreateParameter("@pEmpCode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pLeaveCode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pLeaveDateFrom", DataTypeEnum.adDate, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pLeaveDateTo", DataTypeEnum.adDate, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pAMPMFrom", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 2))
                .Parameters.Append(.CreateParameter("@pAMPMTo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 2))
                .Parameters.Append(.CreateParameter("@pLeaveHrsFrom", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLeaveHrsTo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLeaveConsumed", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pDaysDeductible", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pOfficer", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pOfficerEmail", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pOfficer2", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pOfficerEmail2", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pOtherEmail", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 150))
                .Parameters.Append(.CreateParameter("@pRemarks", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 300))
                .Parameters.Append(.CreateParameter("@pEmpRemarks", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 300))
                .Parameters.Append(.CreateParameter("@pFileLoc", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 100))
                .Parameters.Append(.CreateParameter("@pChargeToVL", DataTypeEnum.adBoolean, ParameterDirectionEnum.adParamInput))

                ' The two output parameters follow the 19 inputs, the error text capped at 300
                ' characters and the new row id as an integer.
                .Parameters.Append(.CreateParameter("@pErrMsg", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamOutput, 300))
                .Parameters.Append(.CreateParameter("@pRowID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamOutput))
            End With

            With mcommDelete
                .ActiveConnection = dbConn
                .CommandText = "sp_LeaveH_Delete"
                .CommandType = CommandTypeEnum.adCmdStoredProc

                ' Delete takes only the row id and returns an error text of at most 80 characters.
                .Parameters.Append(.CreateParameter("@pID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput))

                .Parameters.Append(.CreateParameter("@pErrMsg", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamOutput, 80))
            End With

            With mcommCancel
                .ActiveConnection = dbConn
                .CommandText = "sp_LeaveH_Cancel"
                .CommandType = CommandTypeEnum.adCmdStoredProc

                ' Cancel remarks come before the id, so this order must match sp_LeaveH_Cancel.
                .Parameters.Append(.CreateParameter("@pCancelRemarks", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 300))
                .Parameters.Append(.CreateParameter("@pID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput))

                .Parameters.Append(.CreateParameter("@pErrMsg", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamOutput, 80))
            End With

            With mcommInsertDetails
                .ActiveConnection = dbConn
                .CommandText = "sp_LeaveD_Insert"
                .CommandType = CommandTypeEnum.adCmdStoredProc

                .Parameters.Append(.CreateParameter("@pEmpCode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pLeaveCode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pRemarks", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 300))
                .Parameters.Append(.CreateParameter("@pDate", DataTypeEnum.adDate, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pTimeFrom", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pTimeTo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pDeduct", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pApprove", DataTypeEnum.adBoolean, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pReason", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 1000))
                .Parameters.Append(.CreateParameter("@pLateFiling", DataTypeEnum.adBoolean, ParameterDirectionEnum.adParamInput))
                ' The size argument does not apply to a fixed-length integer parameter.
                .Parameters.Append(.CreateParameter("@pLeaveHID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0))


                .Parameters.Append(.CreateParameter("@pBiocode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pPerDayConsumed", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pErrMsg", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamOutput, 300))
            End With

            ' Records an uploaded file's name, size and covered date range for a biocode.
            With mcommInsertUploadFiles
                .ActiveConnection = dbConn
                .CommandText = "sp_UploadFiles_Insert"
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .Parameters.Append(.CreateParameter("@pBiocode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pFileName", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 300))
                .Parameters.Append(.CreateParameter("@pSize", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 10))
                .Parameters.Append(.CreateParameter("@pFrom", DataTypeEnum.adDate, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pTo", DataTypeEnum.adDate, ParameterDirectionEnum.adParamInput))
                .Parameters.Append(.CreateParameter("@pErrMsg", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamOutput, 300))
            End With

            'add logs
            With mcommLogsInsert
                ' Logs use the same connection as the leave commands.
                .ActiveConnection = Me.dbConn
                .CommandText = "sp_eLeave_Logs_Insert"
                .CommandType = CommandTypeEnum.adCmdStoredProc

                .Parameters.Append(.CreateParameter("@pLogActivity", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50))
                .Parameters.Append(.CreateParameter("@pBioCode", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 5))
                .Parameters.Append(.CreateParameter("@pLogDesc", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 100))

                .Parameters.Append(.CreateParameter("@pErrMsg", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamOutput, 100))
            End With

            ' On the first post with a file, the control is kept in session. On a later postback
            ' without a new file, the stored control is restored, so its file name survives. A
            ' newly chosen file replaces the stored one. And evaluates both sides, but each side
            ' is a plain check.
            If Session("FileUpload1") Is Nothing And fleUpload.HasFile = True Then
                Session("FileUpload1") = fleUpload
                lblFileUploaded.Text = fleUpload.FileName
            ElseIf Not Session("FileUpload1") Is Nothing And fleUpload.HasFile = False Then
                fleUpload = CType(Session("FileUpload1"), FileUpload)
                lblFileUploaded.Text = fleUpload.FileName
            ElseIf fleUpload.HasFile = True Then
                Session("FileUpload1") = fleUpload
                lblFileUploaded.Text = fleUpload.FileName
            End If
            ' Overrides the branches above so the label always matches the current control, which
            ' is empty when no file was chosen and nothing is stored.
            lblFileUploaded.Text = fleUpload.FileName

            ' Registered on every response so the client function showbtnRemove runs after each
            ' postback as well as on first load.
            ClientScript.RegisterStartupScript(Me.GetType(), "ShowAttch", "<script> showbtnRemove();</script>")

        Catch ex As Exception
            ' Any exception above ends the load here, and the steps after the failing one do not
            ' run.
            CatchErrors()
        End Try

    End Sub

    ''' <summary>
    ''' The connection opened in Page_Load is closed when the page is done with the request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' Closes only an open connection, so a load that failed before connecting does not raise a
        ' second error here.
        If dbConn.State = ObjectStateEnum.adStateOpen Then dbConn.Close()
    End Sub

    ''' <summary>
    ''' The signature matches an asynchronous mail completion handler. A non-null e.Error means the
    ''' send failed, and the alert then shows the full exception text.
    ''' </summary>
    Private Sub sendMail_SendCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

        If (e.Error IsNot Nothing) Then
            SendAlert("Error", "Email not sent - " + e.Error.ToString, "warning")
        Else
            SendAlert("Success", "Email sent!", "success")
        End If

    End Sub

    ''' <summary>
    ''' Reloads the grid with the flag True, unlike the first-load call with False, and resets the
    ''' form fields.
    ''' </summary>
    Protected Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click

        Try
            LoadGrid(True)
            InitObjs()
            ' The postback would otherwise close the modModal dialog, so it is reopened with the
            ' jQuery modal call once the page renders.
            ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modFileLeave').modal('show');</script>")
        Catch ex As Exception
            CatchErrors()
        End Try

    End Sub
  
End Class
