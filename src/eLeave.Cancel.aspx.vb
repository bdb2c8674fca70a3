' Handles the attachment and cancellation actions of the leave page: deleting uploaded files on
' disk and in the database, clearing files left from an unfinished filing, and switching between
' the page's modal dialogs. Uploaded files are stored under js/UploadFiles/<Biocode>/<leave start
' date formatted with Session("dtFormat")>, so deletion paths must be built from the same
' formatted date. Database writes go through ExecuteCommand on the shared dbConn, and
' LoadGrdDetails3 rebinds an attachment grid after each change. The flags ViewState "Mode" and
' "LeaveH" are set by the link handlers and read later by the close and cancel-email handlers to
' pick which modal to reopen.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class eLeave
	Inherits System.Web.UI.Page

	Protected Sub Attachments_Deleting(sender As Object, e As System.Web.UI.WebControls.GridViewDeleteEventArgs)
		Dim grdAttachment As GridView = sender
		Dim LeaveDateFrom As String
		Dim LeaveDateTo As String
		Dim CtrlID As Integer
		Dim DataCollected As ADODB.Recordset
		Dim FName As String

		' The dates typed into the filing form take priority; the filed-leave fields are used only
		' when either typed date is empty.
		If txtDateFrom.Text <> "" And txtDateTo.Text <> "" Then
			LeaveDateFrom = CDate(txtDateFrom.Text).ToString(Session("dtFormat"))
			LeaveDateTo = CDate(txtDateTo.Text).ToString(Session("dtFormat"))
		Else
			LeaveDateFrom = CDate(txtFiledDateFrom.Text).ToString(Session("dtFormat"))
			LeaveDateTo = CDate(txtFiledDateTo.Text).ToString(Session("dtFormat"))
		End If

		' The row's hidden ID cell is read as the key for both stored procedure calls, and VB
		' converts the cell text to Integer here.
		CtrlID = grdAttachment.Rows(e.RowIndex).Cells(AtchRowID).Text

		DataCollected = New ADODB.Recordset
		FName = ""

		Dim strBiocode As String
		Dim strServerPath As String
		strBiocode = Trim(Session("Biocode")) & ""
		strServerPath = Server.MapPath("js/UploadFiles/") & strBiocode

		' The lookup, the file removal and the record deletion share one transaction, so a missing
		' record or a thrown error rolls the lookup back without touching the database.
		dbConn.BeginTrans()
		Try
			' Mode 0 of sp_UploadFiles returns the row for this single attachment. Because CtrlID
			' is an Integer, ExecuteCommand binds it as adInteger.
			DataCollected = ExecuteCommand("EXEC sp_UploadFiles ?, ?, 0, ?, ?, ?", strBiocode, LeaveDateFrom, LeaveDateFrom, LeaveDateTo, CtrlID)
			If Not DataCollected.EOF Then
				'////------Remove file from folder----------------------------
				DeleteFolderIfEmpty(strServerPath)
				' The folder name is the formatted start date, which matches where uploaded files
				' are stored.
				strServerPath = Server.MapPath("js/UploadFiles/") & strBiocode & "\" & LeaveDateFrom
				FName = Trim(strServerPath & "\" & DataCollected.Fields("FileName").Value) & ""

				If File.Exists(FName) Then File.Delete(FName)
				'////------Remove file from folder----------------------------

				DataCollected = ExecuteCommand("EXEC sp_UploadFiles_Delete ?, ?", CtrlID, strBiocode)
				dbConn.CommitTrans()

				LoadGrdDetails3(LeaveDateFrom, LeaveDateTo, grdAttachment)
			Else
				dbConn.RollbackTrans()
			End If
		Catch ex As Exception
			dbConn.RollbackTrans()
			CatchErrors()
		End Try
		' Reopens the filing modal after the postback, whether or not anything was deleted.
		ClientScript.RegisterStartupScript(Me.GetType, "Show", "<script> $('#modFileLeave').modal('show');</script>")
	End Sub
	''' <summary>
	''' Lists the attachments for the current Biocode and date range using mode 1 of sp_UploadFiles,
	''' and shows AttchPanel only when the grid gets at least one row.
	''' </summary>
	Protected Sub LoadGrdDetails3(ByVal LeaveDateFrom As String, ByVal LeaveDateTo As String, Optional ByVal GridViewAttachment As GridView = Nothing)
		Try
			'-----------Load attachments-------------------
			Dim ds As Data.DataSet
			Dim sqlstring As String
			Dim da As System.Data.SqlClient.SqlDataAdapter
			Dim cmd As System.Data.SqlClient.SqlCommand
			Dim cn As System.Data.SqlClient.SqlConnection
			dbConn.BeginTrans()
			' Opens a separate SqlClient connection rather than using dbConn. SqlDataAdapter.Fill
			' opens and closes it by itself.
			cn = New SqlConnection("Data Source=" & gServerName & ";Integrated Security=False;User ID=" & gDatabaseName & ";pwd=" & Session("eLeave") & ";database=" & gDatabaseName)
			sqlstring = "EXEC sp_UploadFiles @Biocode, @LeaveDateFrom, 1, @LeaveDateFrom, @LeaveDateTo"
			cmd = New SqlCommand

			da = New SqlDataAdapter
			ds = New DataSet
			With cmd
				.CommandText = sqlstring
				.CommandType = CommandType.Text
				.Connection = cn
				.Parameters.AddWithValue("@Biocode", Session("Biocode") & "")
				.Parameters.AddWithValue("@LeaveDateFrom", LeaveDateFrom & "")
				.Parameters.AddWithValue("@LeaveDateTo", LeaveDateTo & "")
			End With
			With da
				.SelectCommand = cmd
				.Fill(ds)
			End With
			lblFileUploaded.Text = ""
			With GridViewAttachment
				.DataSource = Nothing
				.DataSource = ds
				.DataBind()
			End With
			If GridViewAttachment.Rows.Count > 0 Then
				AttchPanel.Style.Add("display", "inline")
			Else
				AttchPanel.Style.Add("display", "none")
			End If
			dbConn.CommitTrans()
		Catch exc As Exception
			CatchErrors()
		End Try
	End Sub
	''' <summary>
	''' AddFile is reset before the tentative uploads are discarded.
	''' </summary>
	Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
		AddFile.Value = 0
		RemoveAttachedFiles()
	End Sub
	''' <summary>
	''' Discards files uploaded in a filing that was never submitted. It reads the dates from the
	''' first UploadFilesTentative row for this Biocode, empties that date folder, and deletes the
	''' records by passing 0 as the ID.
	''' </summary>
	Protected Sub RemoveAttachedFiles()
		Try
			Dim strBiocode As String
			Dim strServerPath As String
			strBiocode = Trim(Session("Biocode")) & ""
			strServerPath = Server.MapPath("js/UploadFiles/") & strBiocode

			Dim DataCollected As ADODB.Recordset
			Dim SQL As String
			Dim LeaveDateTo As String
			Dim LeaveDateFrom As String
			Dim strFiles As String

			DataCollected = New ADODB.Recordset
			SQL = ""
			LeaveDateFrom = ""
			LeaveDateTo = ""
			strFiles = ""

			SQL = "SELECT * FROM UploadFilesTentative WHERE Biocode = ?"
			DataCollected = ExecuteCommand(SQL, strBiocode)
			If Not DataCollected.EOF Then
				LeaveDateFrom = DataCollected.Fields("From").Value
				LeaveDateTo = DataCollected.Fields("To").Value

				'/////---Remove File-----------------------
				If Not Directory.Exists(strServerPath) Then
					Directory.CreateDirectory(strServerPath)
				End If
				DeleteFolderIfEmpty(strServerPath)
				'/////---Remove File------------------------

				strServerPath = Server.MapPath("js/UploadFiles/") & strBiocode & "\" & CDate(DataCollected.Fields("From").Value).ToString(Session("dtFormat"))

				If Not Directory.Exists(strServerPath) Then
					Directory.CreateDirectory(strServerPath)
				End If

				' Every file in the start-date folder is removed, not only the ones listed in the
				' tentative table.
				For Each strFiles In Directory.GetFiles(strServerPath)
					File.Delete(strFiles)
				Next

				SQL = "EXEC sp_UploadFiles_Delete 0, ?"
				DataCollected = ExecuteCommand(SQL, Session("Biocode") & "")
				LoadGrdDetails3(LeaveDateFrom, LeaveDateTo, grdLeaveDetails3)
			End If

		Catch ex As Exception
			CatchErrors()
		End Try
	End Sub
	''' <summary>
	''' Prunes empty subfolders depth-first but never deletes strFolderLoc itself. For example, with
	''' a\b\c where c is empty and b holds only c, the recursion deletes c first, after which b is
	''' empty and is deleted too. Any I/O error stops the walk silently.
	''' </summary>
	Protected Sub DeleteFolderIfEmpty(ByVal strFolderLoc As String)
		Try
			For Each strSubFolder In Directory.GetDirectories(strFolderLoc)
				DeleteFolderIfEmpty(strSubFolder)

				If Directory.GetFiles(strSubFolder).Length = 0 And _
				   Directory.GetDirectories(strSubFolder).Length = 0 Then
					Directory.Delete(strSubFolder, False)
				End If
			Next strSubFolder
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Cancellation needs a reason: an empty remark keeps the cancel modal open with its warning.
	''' Otherwise Mode is set to "delete" before the email panel and btnSend_Click run.
	''' </summary>
	Protected Sub btnCancelLeave_Click(sender As Object, e As EventArgs) Handles btnCancelLeave.Click
		Try
			If txtCancelRemarks.Text = "" Then
				lblCancelRemarks.Visible = True
				ClientScript.RegisterStartupScript(Me.GetType, "ShowCancellationForm", "<script> $('#modalCancel').modal('show');</script>")
			Else
				Me.ViewState("Mode") = "delete"
				SendPanelToEmail()
				btnSend_Click(sender, e)
			End If
		Catch ex As Exception
			CatchErrors()
		End Try
	End Sub
	Protected Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
		ClientScript.RegisterStartupScript(Me.GetType, "ShowCancellationForm", "<script> $('#modalCancel').modal('hide');</script>")
		' CBool of a missing ViewState entry is False, so the details modal is reshown unless
		' LinkCancel_Click set LeaveH.
		If Not CBool(Me.ViewState("LeaveH")) Then
			ClientScript.RegisterStartupScript(Me.GetType, "modDetailsFiledLeave", "<script> $('#modDetailsFiledLeave').modal('show');</script>")
		End If
	End Sub
	Protected Sub grdDupLeave_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs)
		Try
			grdDupLeave.DataBind()
			' CheckExistingLeave reloads the duplicate-leave grid with the new page index applied.
			grdDupLeave.PageIndex = e.NewPageIndex
			CheckExistingLeave("")
		Catch ex As Exception
			CatchErrors()
		End Try
	End Sub
	Protected Sub btnCancelEmail_Click(sender As Object, e As EventArgs) Handles btnCancelEmail.Click
		panEmailMsg.Style.Add("display", "none")
		panAddNew.Attributes.Add("class", "")
		' Shift edits and cancellations came from the filed-leave details modal, so that modal is
		' reopened for them. Other flows return to the filing modal.
		If CBool(Me.ViewState("ShiftMode")) Or Me.ViewState("Mode") = "delete" Then
			ClientScript.RegisterStartupScript(Me.GetType, "modDetailsFiledLeave", "<script> $('#modDetailsFiledLeave').modal('show');</script>")
		Else
			ClientScript.RegisterStartupScript(Me.GetType, "Show", "<script> $('#modFileLeave').modal('show');</script>")
		End If
	End Sub
	Protected Sub LinkCancel_Click(sender As Object, e As EventArgs) Handles LinkCancel.Click
		Try
			InitObjs()
			LoadGrid(True)

			Me.ViewState("Mode") = "delete"
			Me.ViewState("pEdit") = "1"
			' LeaveH stops btnClose_Click from reopening the details modal when the cancel dialog
			' is closed.
			Me.ViewState("LeaveH") = True
			Me.ViewState("CancelHeader") = True

			lblCancelRemarks.Visible = False
			txtCancelRemarks.Text = ""
			txtCancelRemarks.Focus()
			lblCancelMsg.Text = "Please enter reason for cancellation of leave."
			ClientScript.RegisterStartupScript(Me.GetType, "ShowCancellationForm", "<script> $('#modalCancel').modal('show');</script>")
		Catch ex As Exception
			CatchErrors()
		End Try
	End Sub
	Protected Sub LinkModify_Click(sender As Object, e As EventArgs) Handles LinkModify.Click
		Try
			Dim DateCovered As DateTime
			Dim vBackDateApplication As HtmlGenericControl = Nothing
			Dim DateTo As DateTime

			vBackDateApplication = lblerrTransferNEL

			' "VL" is tested before "NEL", and any other type text is stored trimmed as the code.
			If txtFiledLeaveType.Text.Contains("VL") = True Then
				Me.ViewState("LeaveCode") = "VL"
			ElseIf txtFiledLeaveType.Text.Contains("NEL") = True Then
				Me.ViewState("LeaveCode") = "NEL"
			Else
				Me.ViewState("LeaveCode") = Trim(txtFiledLeaveType.Text) & ""
			End If
			Me.ViewState("LeaveTime") = Trim(txtFiledTime.Text) & ""
			Me.ViewState("LeaveRemarks") = Trim(txtFiledEmployee.Text) & ""
			Me.ViewState("LeaveDeduct") = txtFiledDays.Text
			Me.ViewState("LeaveReason") = Trim(txtFiledReason.Text) & ""

			DateCovered = Convert.ToDateTime(txtFiledDateFrom.Text)
			DateTo = Convert.ToDateTime(txtFiledDateTo.Text)
			' Walks each day from start to end inclusive. A leave from Friday to Monday with only
			' weekdays in WorkDays checks Friday and Monday. Holidays are skipped unless the
			' dropdown selects ML or MCW.
			Do Until DateCovered > DateTo
				If WorkDays.Contains(DateCovered.DayOfWeek.ToString()) = True AndAlso (CheckHoliday(DateCovered) = False Or
				Trim(drpTypesOfLeaves.SelectedValue) & "" = "ML" Or Trim(drpTypesOfLeaves.SelectedValue) & "" = "MCW") Then
					' The first late-filed day shows the back-date message and ends the scan.
					If checkLateFiling(Me.ViewState("LeaveCode"), DateCovered, Me.ViewState("DateFiled")) <> 0 Then
						vBackDateApplication.Visible = True
						Exit Do
					End If
				End If

				DateCovered = DateCovered.AddDays(1)
			Loop
			' The details modal is reopened only when the late-filing message was made visible.
			If vBackDateApplication.Visible = False Then
			Else
				ClientScript.RegisterStartupScript(Me.GetType, "modDetailsFiledLeave", "<script> $('#modDetailsFiledLeave').modal('show');</script>")
			End If
		Catch ex As Exception
			CatchErrors()
		End Try
	End Sub
	Private Sub btnTESTSignature_Click(sender As Object, e As EventArgs) Handles btnTESTSignature.Click
		Try
			'//SignatureUser
			Dim dest As String
			dest = SystemDirectory
			' The signature image is named after the employee's Biocode inside the Filling folder.
			dest += "\Filling\" & Session("Biocode") & ".png"
			If SignaturePADConvertPNG(dest, True) = False Then
				lblReqSignFileUpload.Visible = True
			Else
				lblReqSignFileUpload.Visible = False
			End If
		Catch ex As Exception
			lblReqSignFileUpload.Visible = True
			CatchErrors()
		End Try
	End Sub
	''' <summary>
	''' Binds values in order to the "?" markers of sql on dbConn, so it takes part in any
	''' transaction open on that connection.
	''' </summary>
	Private Function ExecuteCommand(ByVal sql As String, ByVal ParamArray values() As Object) As ADODB.Recordset
		Dim cmd As New ADODB.Command
		Dim paramText As String
		cmd.ActiveConnection = dbConn
		cmd.CommandText = sql
		cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
		For Each paramValue As Object In values
			' Only boxed Integers become adInteger. Every other value, including dates and Session
			' objects, is sent as text.
			If TypeOf paramValue Is Integer Then
				cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, paramValue))
			Else
				paramText = CStr(paramValue) & ""
				' The size is kept at least 1 so that an empty string still gets a valid length
				' for a variable-length parameter.
				cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(paramText.Length, 1), paramText))
			End If
		Next
		Return cmd.Execute()
	End Function

End Class
