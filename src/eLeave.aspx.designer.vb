Option Strict On
Option Explicit On


Partial Public Class eLeave
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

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
    '''btnAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAdd As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Label12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''grdLeave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdLeave As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''panLeave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panLeave As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblVL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divVL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblML As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divML As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblSPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSPL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divSPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEMLL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divEMLL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblMCW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMCW As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divMCW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divMCW As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divbtnAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divbtnAdd As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''panAddNew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panAddNew As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAddress As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBody control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBody As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblReminder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReminder As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTransferFrom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTransferFrom As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''grdLeaveFiled control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdLeaveFiled As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lblTransferTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTransferTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''grdLeaveFiled2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdLeaveFiled2 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''spanEmailVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailVL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailVL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanEmailSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailSL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailSL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanEmailML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailML As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailML As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanEmailPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailPL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanEmailSPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailSPL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailSPL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailSPL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanEmailEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailEMLL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailEMLL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanEmailMCW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanEmailMCW As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailMCW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmailMCW As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''EmailLeaveBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EmailLeaveBalance As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''panel13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panel13 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''panelID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panelID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnSend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSend As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancelEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancelEmail As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''panEmailMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panEmailMsg As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnShowFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnShowFile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCloseView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCloseView As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''panViewPDF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panViewPDF As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ViewPDFPopUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ViewPDFPopUp As Global.AjaxControlToolkit.ModalPopupExtender

    '''<summary>
    '''byteImgSignature control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents byteImgSignature As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ImgSignatureLength control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImgSignatureLength As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''StartSignature control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents StartSignature As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''TouchDuringSignature control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TouchDuringSignature As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''EndTouchSignature control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EndTouchSignature As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''AddFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddFile As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Status control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Status As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Label4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLegendVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendVL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendVL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendEL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendEL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendEL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendEL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendEMLL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendEMLL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendEMLL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendNEL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendNEL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendNEL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendNEL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendSL As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendSL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendSL As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendUT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendUT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendUT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendUT As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblLegendML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLegendML As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dvLegendML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dvLegendML As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
