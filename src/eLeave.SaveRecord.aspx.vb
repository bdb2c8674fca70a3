Imports System.Data.SqlClient
Imports System.Data
Imports ADODB
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Math
Imports System.Drawing.Color
Imports System.IO

Partial Class eLeave
    Inherits System.Web.UI.Page

    Private Function SaveRecord() As Boolean

        Try

            dbConn.BeginTrans()
            Dim stringErrMsg As String = ""
            Dim intRowID As Integer = 0
            SaveRecord = True
            Dim bytesImage As Byte() = Nothing
            Dim strExtension As String = Nothing

            If Not (Me.ViewState("Mode") = "delete") And Not (Me.ViewState("ShiftMode") = True) Then
                Dim sizeImage As Double = Math.Round(SignatureUploader.PostedFile.ContentLength / dOneMB, 2)
                bytesImage = Convert.FromBase64String(byteImgSignature.Value)
                strExtension = Path.GetExtension(SignatureUploader.FileName)

                If strExtension.ToLower <> ".png" And SignatureUploader.HasFile Then
                    lblInvalidSignExtension.Visible = True
                    lblLimitSignFileUpload.Visible = False
                    dbConn.RollbackTrans()
                    Return False : Exit Function
                Else
                    lblInvalidSignExtension.Visible = False
                    lblLimitSignFileUpload.Visible = False
                End If

                If sizeImage > dTwoMB And SignatureUploader.HasFile Then
                    lblInvalidSignExtension.Visible = False
                    lblLimitSignFileUpload.Visible = True
                    dbConn.RollbackTrans()
                    Return False : Exit Function
                Else
                    lblInvalidSignExtension.Visible = False
                    lblLimitSignFileUpload.Visible = False
                End If
            End If

            If CInt(Me.ViewState("pEdit").ToString) = 0 And Session("amend") = 0 And Not (Me.ViewState("Mode") = "delete") And Not CBool(Me.ViewState("ShiftMode")) Then
                With mcommInsert
                    Dim strFilePath As String = ""

                    ' Only the file's own name is kept, and only the types the attachment upload takes (.jpg, .pdf).
                    If fleUpload.HasFile AndAlso (Path.GetExtension(fleUpload.FileName).ToLower = ".jpg" Or Path.GetExtension(fleUpload.FileName).ToLower = ".pdf") Then
                        Dim strFileName As String = Path.GetFileName(fleUpload.FileName)
                        Dim strSaveLocation As String
                        strSaveLocation = Server.MapPath("js/LeaveAttachments/" & Session("EmpCode"))
                        System.IO.Directory.CreateDirectory(strSaveLocation)

                        If System.IO.File.Exists(strSaveLocation + "\" + strFileName) Then
                            Dim indexNum As Integer = 1
                            Dim saved As Boolean = False

                            While Not saved
                                If Not System.IO.File.Exists(strSaveLocation + "\(" & CStr(indexNum) & ") " + strFileName) Then

                                    Me.fleUpload.SaveAs(strSaveLocation & "/(" & CStr(indexNum) & ") " + strFileName)

                                    strFilePath = "(" + CStr(indexNum) + ") " + strFileName
                                    saved = True

                                Else
                                    indexNum = indexNum + 1
                                End If
                            End While

                        Else
                            Me.fleUpload.SaveAs(strSaveLocation & "/" & strFileName)
                            strFilePath = strFileName
                        End If
                    End If

                    Dim strTimeFrom As String = ""
                    Dim strTimeTo As String = ""

                    strTimeFrom = Me.drpFHours.SelectedValue & ":" & Me.drpFMinutes.SelectedValue
                    strTimeTo = Me.drpTHours.SelectedValue & ":" & Me.drpTMinutes.SelectedValue

                    .Parameters("@pLeaveCode").Value = Trim(Me.drpTypesOfLeaves.SelectedValue) & ""
                    .Parameters("@pLeaveDateFrom").Value = CDate(Me.txtDateFrom.Text).ToString(Session("dtFormat"))
                    .Parameters("@pLeaveDateTo").Value = CDate(Me.txtDateTo.Text).ToString(Session("dtFormat"))
                    .Parameters("@pLeaveHrsFrom").Value = strTimeFrom
                    .Parameters("@pLeaveHrsTo").Value = strTimeTo
                    .Parameters("@pEmpCode").Value = Session("EmpCode").ToString
                    .Parameters("@pLeaveConsumed").Value = Me.lblLeaveConsumed.Text
                    .Parameters("@pDaysDeductible").Value = Me.lblDeductible.Text
                    .Parameters("@pOfficer").Value = ""
                    .Parameters("@pOfficerEmail").Value = ""
                    .Parameters("@pOfficer2").Value = ""
                    .Parameters("@pOfficerEmail2").Value = ""
                    .Parameters("@pOtherEmail").Value = txtOtherEmail.Text
                    .Parameters("@pFileLoc").Value = strFilePath
                    .Parameters("@pRemarks").Value = txtReason.Value
                    .Parameters("@pEmpRemarks").Value = txtEmpRemarks.Value
                    .Parameters("@pChargeToVL").Value = chkChargeToVL.Checked

                    .Execute()

                    stringErrMsg = .Parameters("@pErrMsg").Value & ""

                    intRowID = .Parameters("@pRowID").Value

                    If Trim(stringErrMsg & "") <> "" Then
                        dbConn.RollbackTrans()

                        If Err.Description <> "" Then
                            stringErrMsg = Err.Description
                        End If

                        SendAlert("Error", stringErrMsg, "warning")
                        Return False : Exit Function
                    End If

                    Dim dtFrom As DateTime = CDate(txtDateFrom.Text).ToString(Session("dtFormat"))
                    Dim dtTo As DateTime = CDate(txtDateTo.Text).ToString(Session("dtFormat"))
                    Dim strDT As String
                    Dim intCtr As Integer = 0

                    Do While dtFrom <= dtTo
                        If WorkDays.Contains(dtFrom.DayOfWeek.ToString) Or Trim(drpTypesOfLeaves.SelectedItem.Text) & "" = "ML" Or Trim(drpTypesOfLeaves.SelectedItem.Text) & "" = "MCW" Then

                            strDT = dtFrom.ToString(Session("dtFormat").ToString)

                            If Not CheckHoliday(dtFrom) Or Trim(drpTypesOfLeaves.SelectedItem.Text) & "" = "ML" Or Trim(drpTypesOfLeaves.SelectedItem.Text) & "" = "MCW" Then

                                With mcommInsertDetails

                                    .Parameters("@pEmpCode").Value = Session("EmpCode").ToString
                                    .Parameters("@pLeaveCode").Value = drpTypesOfLeaves.SelectedItem.Text
                                    .Parameters("@pRemarks").Value = txtRemarks.Text.Replace(",", " ")
                                    .Parameters("@pDate").Value = strDT
                                    .Parameters("@pTimeFrom").Value = Session("TimeFrom")(intCtr)
                                    .Parameters("@pTimeTo").Value = Session("TimeTo")(intCtr)
                                    .Parameters("@pDeduct").Value = CDbl(Session("PerDayDeductible")(intCtr))
                                    .Parameters("@pApprove").Value = 0
                                    .Parameters("@pReason").Value = drpReason.SelectedItem.Text
                                    .Parameters("@pLateFiling").Value = checkLateFiling(drpTypesOfLeaves.SelectedItem.Text, strDT, "")
                                    .Parameters("@pLeaveHID").Value = intRowID
                                    .Parameters("@pBiocode").Value = Session("Biocode").ToString
                                    .Parameters("@pPerDayConsumed").Value = CDbl(Session("PerDayConsumed")(intCtr))
                                    .Execute()

                                    stringErrMsg = .Parameters("@pErrMsg").Value & ""

                                    intCtr += 1

                                    If Trim(stringErrMsg & "") <> "" Then
                                        dbConn.RollbackTrans()
                                        SendAlert("Error", stringErrMsg, "warning")
                                        Return False : Exit Function
                                    End If

                                End With
                            End If
                        End If
                        dtFrom = dtFrom.AddDays(1)
                    Loop

                    With mcommInsertUploadFiles
                        .Parameters("@pBiocode").Value = Session("Biocode")
                        .Parameters("@pFileName").Value = ""
                        .Parameters("@pSize").Value = ""
                        .Execute()

                        stringErrMsg = .Parameters("@pErrMsg").Value & ""

                        If Trim(stringErrMsg & "") <> "" Then
                            dbConn.RollbackTrans()
                            SendAlert("Error", stringErrMsg, "warning")
                            Return False : Exit Function
                        End If
                    End With

                    SystemDirectory = SystemDirectory & "\Filling\" & intRowID & ".png"

                    If SignatureUploader.HasFile = False Then
                        Using fstreamSignature As New FileStream(SystemDirectory, FileMode.Create)
                            Using binaryWriter As New BinaryWriter(fstreamSignature)
                                binaryWriter.Write(bytesImage)
                                binaryWriter.Close()
                            End Using
                        End Using

                    Else

                        'logic saving attachments
                        If strExtension.ToLower = ".png" Then
                            SignatureUploader.SaveAs(SystemDirectory)
                        End If
                    End If
                End With
                eLeaveLogs("Saved new entry", Session("Biocode"), Trim(drpTypesOfLeaves.SelectedValue) & " application was filed by " & Session("Biocode").ToString & ". HRowID : " & intRowID)
            ElseIf CInt(Me.ViewState("pEdit").ToString) = 1 And CBool(Me.ViewState("ShiftMode")) Then
                eLeaveLogs("Edited Records", Session("Biocode"), "")

            ElseIf Me.ViewState("Mode") = "delete" Then
                With mcommCancel
                    .Parameters("@pCancelRemarks").Value = Me.txtCancelRemarks.Text
                    .Parameters("@pID").Value = CInt(Me.ViewState("pRowID").ToString)
                    .Execute()

                    stringErrMsg = .Parameters("@pErrMsg").Value & ""

                    If Trim(stringErrMsg & "") <> "" Then
                        dbConn.RollbackTrans()
                        SendAlert("Error", stringErrMsg, "warning")
                        Return False : Exit Function
                    End If
                End With
                eLeaveLogs("Cancelled ticket", Session("Biocode"), Trim(Me.txtFiledLeaveType.Text).ToUpper & " application of " & Session("Biocode").ToString & " was Cancelled. HRowID :  " & Me.ViewState("pRowID"))
            End If

            dbConn.CommitTrans()

        Catch ex As Exception
            CatchErrors()
            SaveRecord = False
            dbConn.RollbackTrans()
        End Try

    End Function


    'checks if it is holiday
    Protected Function CheckHoliday(dtFrom As Date) As Boolean

        Try
            Dim rstData As New ADODB.Recordset
            Dim strSQL As String
            strSQL = "SELECT [Dates] FROM RegularHoliday WHERE [Dates] = CONVERT(CHAR(5), ?, 101)"
            Dim cmdHoliday As New ADODB.Command
            cmdHoliday.ActiveConnection = dbConn
            cmdHoliday.CommandText = strSQL
            cmdHoliday.Parameters.Append(cmdHoliday.CreateParameter("@pDate", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50, Format(dtFrom, "MM/dd/yyyy")))
            rstData = cmdHoliday.Execute()

            If rstData.EOF Then
                rstData.Close()
                Return False : Exit Function
            Else
                rstData.Close()
                Return True : Exit Function
            End If
        Catch ex As Exception
            CatchErrors()
        End Try

    End Function

    Protected Sub grdLeave_DataBound(sender As Object, e As EventArgs) Handles grdLeave.DataBound
    End Sub


    Protected Sub grdLeave_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grdLeave.PageIndexChanging
        Try
            grdLeave.DataBind()
            Me.ViewState("Mode") = ""
            grdLeave.PageIndex = e.NewPageIndex

            LoadGrid(False)

        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    Protected Sub grdLeave_PreRender(sender As Object, e As EventArgs) Handles grdLeave.PreRender
        For Each row As GridViewRow In grdLeave.Rows
            If row.Cells(gStatus).Text = "Disapproved" Then
                row.Cells(gbnFIcon).Text = "<span class='fa fa-thumbs-down' style='font-size: 20px; color:#c6c6c6; font-weight:bold;'></span>"
                row.Cells(gbnFIcon).ToolTip = "Disapproved"
            ElseIf row.Cells(gStatus).Text = "Cancelled" Then
                row.Cells(gbnFIcon).Text = "<span class='fa fa-remove' style='font-size: 22px; color: #c6c6c6;'></span>"
                row.Cells(gbnFIcon).ToolTip = "Cancelled"
            End If
        Next
    End Sub


    Protected Sub grdLeave_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grdLeave.RowDataBound
        Try
            With e.Row
                If .RowType = DataControlRowType.DataRow Then
                    .Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(grdLeave, "Select$" & e.Row.RowIndex)
                    .Attributes("style") = "cursor:pointer"
                    .ToolTip = "Click to show other details."
                End If

                If .RowType = DataControlRowType.DataRow Or .RowType = DataControlRowType.Header Then
                    With .Cells(gLblDateFiled)
                        .CssClass = "tcell-center"
                        .Font.Size = 9
                    End With
                    With .Cells(gLblDays)
                        .CssClass = "tcell-center"
                        .Font.Size = 9
                    End With
                    With .Cells(gLblDeduction)
                        .CssClass = "tcell-center"
                        .Font.Size = 9
                    End With
                    With .Cells(gLblLeaveType)
                        .CssClass = "tcell-center"
                        .Font.Size = 9
                    End With
                    With .Cells(gLblStatus)
                        .CssClass = "tcell-center"
                        .Font.Size = 9
                    End With
                    .Cells(gDateFiled).Visible = False
                    .Cells(gCode).Visible = False
                    .Cells(gFrom).Visible = False
                    .Cells(gTo).Visible = False
                    .Cells(gDays).Visible = False
                    .Cells(gDeduction).Visible = False
                    .Cells(gLeaveType).Visible = False
                    .Cells(gOfficer).Visible = False
                    .Cells(gEmail).Visible = False
                    .Cells(gCC).Visible = False
                    .Cells(gReason).Visible = False
                    .Cells(gRemarks).Visible = False
                    .Cells(gStatus).Visible = False
                    .Cells(gAuthorized).Visible = False
                    .Cells(gDeductible).Visible = False
                    .Cells(gPosted).Visible = False
                    .Cells(gID).Visible = False
                    .Cells(gAttachment).Visible = False
                    .Cells(gIsLate).Visible = False
                    .Cells(gOfficer2).Visible = False
                    .Cells(gEmail2).Visible = False
                End If
            End With
        Catch ex As Exception
            CatchErrors()
        End Try
    End Sub

    Protected Sub grdDetailsFiledLeave2_RowCommand(sender As Object, e As GridViewCommandEventArgs)
        If e.CommandName = "Viewing" Then

            Dim row As GridViewRow = CType(CType(e.CommandSource, Control).NamingContainer, GridViewRow)

            Dim dateFrom As String

            dateFrom = Format(CDate(Me.txtFiledDateFrom.Text), Session("dtFormat"))
            Dim attachment As String = HttpUtility.JavaScriptStringEncode(Server.HtmlDecode(Trim(row.Cells(AtchFileName).Text))) & ""
            Dim strBiocode As String = Trim(row.Cells(AtchBiocode).Text) & ""

            Page.ClientScript.RegisterStartupScript(Me.GetType(), "OnClick", "GetPDFFile('js/UploadFiles/" + strBiocode + "/" + dateFrom + "/" + attachment + "');", True)
            ViewPDFPopUp.Show()

        End If
        ClientScript.RegisterStartupScript(Me.GetType(), "Show", "<script> $('#modDetailsFiledLeave').modal('show');</script>")
    End Sub

End Class
