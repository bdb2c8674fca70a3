Partial Public Class eLeave
    Inherits System.Web.UI.Page

    '''<summary>
    '''lblLegendPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendPL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendSPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendSPL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendSPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendSPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendMCW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendMCW As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendMCW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendMCW As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDateFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDateFrom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblerrDateFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrDateFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidDateFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidDateFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblWeekendDateFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWeekendDateFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dtpFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtpFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drpFHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpFHours As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpFMinutes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpFMinutes As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblInvalidTimeFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidTimeFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDateTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDateTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblerrDateTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrDateTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidDateTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidDateTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblWeekendDateTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWeekendDateTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dtpTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dtpTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drpTHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpTHours As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpTMinutes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpTMinutes As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblerrTimeTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrTimeTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidTimeTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidTimeTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drpTypesOfLeaves control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpTypesOfLeaves As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblLateFiling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLateFiling As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblerrTypesOfLeaves control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrTypesOfLeaves As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblDuplicateTypesOfLeaves control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDuplicateTypesOfLeaves As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblNoRemainingBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNoRemainingBalance As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidMLMinDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidMLMinDays As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidMLMaxDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidMLMaxDays As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidMCWMaxDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidMCWMaxDays As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidUTDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidUTDay As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvalidEMLLDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidEMLLDays As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drpReason control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpReason As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblerrReason control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrReason As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drpWithLunchBreak control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpWithLunchBreak As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dvWithLunchBreak control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvWithLunchBreak As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drpElecBreakTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpElecBreakTime As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblerrdvElecBreakTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrdvElecBreakTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dvElecBreakTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvElecBreakTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLeaveConsumed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLeaveConsumed As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkChargeToVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkChargeToVL As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblChargeToVLNoCredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblChargeToVLNoCredit As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''swtApprove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents swtApprove As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dvChargeToVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvChargeToVL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtRemarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRemarks As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblerrEmpRemarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrEmpRemarks As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnFileUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnFileUpload As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''fleUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents fleUpload As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''lblFileUploaded control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFileUploaded As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmdRemoveAttachment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdRemoveAttachment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblInvalidExtension control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInvalidExtension As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblReqFileUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReqFileUpload As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLimitFileUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLimitFileUpload As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblUploadedFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUploadedFile As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dvAttach control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvAttach As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''grdLeaveDetails3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdLeaveDetails3 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''AttchPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AttchPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblPanelReason control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPanelReason As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtReason control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReason As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''lblerrRemarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblerrRemarks As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtEmpRemarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEmpRemarks As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''lblOfficer1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOfficer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOfficer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblOfficer1Email control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer1Email As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtSuprEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSuprEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblOfficer2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOfficer2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOfficer2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblOfficer2Email control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer2Email As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOfficer2Email control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOfficer2Email As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divOfficer2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dvEmailsArea control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvEmailsArea As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''spanVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanVL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblAppliedVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAppliedVL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRemainVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRemainVL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanSL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblAppliedSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAppliedSL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRemainSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRemainSL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanML As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblAppliedML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAppliedML As Global.System.Web.UI.WebControls.Label

End Class
