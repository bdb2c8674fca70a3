Option Strict On
Option Explicit On


Partial Public Class eLeaveChecking
    Inherits System.Web.UI.Page

    '''<summary>
    '''WelcomeNote control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WelcomeNote As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''a_Home control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents a_Home As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''li_home control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_home As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''a_Profile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents a_Profile As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnLeave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLeave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnamend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnamend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''li_myprofile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_myprofile As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficerMainNotif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficerMainNotif As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnForApproval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnForApproval As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''leaveapps control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents leaveapps As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''glpOfficer1Notif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpOfficer1Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficer1Notif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer1Notif As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divOfficer1Notif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer1Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnApproveLeave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApproveLeave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''glpOfficer1Notif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpOfficer1Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficer1Notif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer1Notif_Amend As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divOfficer1Notif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer1Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnApproveAmendment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApproveAmendment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''leaveappsdivider control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents leaveappsdivider As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''leaveendorse control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents leaveendorse As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''glpOfficer2Notif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpOfficer2Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficer2Notif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer2Notif As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divOfficer2Notif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer2Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnApproveEndorsed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApproveEndorsed As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''glpOfficer2Notif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpOfficer2Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficer2Notif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer2Notif_Amend As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divOfficer2Notif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer2Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnApproveEndorsedAmend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApproveEndorsedAmend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''leaveendorsedivider control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents leaveendorsedivider As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''li_approve control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_approve As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblHRMainNotif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHRMainNotif As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnForChecking control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnForChecking As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''glpHRNotif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpHRNotif As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblHRNotif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHRNotif As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divHRNotif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHRNotif As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnChecking control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnChecking As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''glpHRNotif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpHRNotif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblHRNotif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHRNotif_Amend As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divHRNotif_Amend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHRNotif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnCheckamend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCheckamend As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''li_check control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_check As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnReports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnReports As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''li_reports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_reports As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnMaintenance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMaintenance As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnEMLL As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnLeaveSetting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLeaveSetting As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnOpenCancellation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnOpenCancellation As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''li_Maintenance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_Maintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnLogoff control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLogoff As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''li_homeMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_homeMobi As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''li_myprofileMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_myprofileMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficerMainNotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficerMainNotifMobi As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnForApprovalMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnForApprovalMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOfficer1NotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer1NotifMobi As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divOfficer1NotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer1NotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnApproveLeaveMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApproveLeaveMobi As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblOfficer2NotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOfficer2NotifMobi As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divOfficer2NotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divOfficer2NotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnApproveEndorsedMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApproveEndorsedMobi As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblHRMainNotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHRMainNotifMobi As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnForCheckingMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnForCheckingMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''glpHRNotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents glpHRNotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblHRNotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHRNotifMobi As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divHRNotifMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHRNotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnCheckingMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCheckingMobi As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnReportsMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnReportsMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnForMaintenance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnForMaintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnMobiEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMobiEMLL As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnMobiLeaveSetting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMobiLeaveSetting As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnMobiOpenCancellation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMobiOpenCancellation As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnLogoffMobi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLogoffMobi As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ToolkitScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ToolkitScriptManager1 As Global.AjaxControlToolkit.ToolkitScriptManager

    '''<summary>
    '''cmbEmployees control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmbEmployees As Global.System.Web.UI.WebControls.DropDownList
End Class
