' Declares the state of a web page class: the server controls its code can reach, connection and
' user identity strings, and fixed integer positions for two kinds of tabular data. It also holds
' ADODB command objects for inserts, deletes, cancellations, detail rows, uploaded files and log
' entries. The class inherits Page, and ASP.NET builds a new page object for every request. As a
' result, every instance field here starts empty or zero on each request and keeps no value
' between postbacks unless it is stored elsewhere.
Imports System
Imports ADODB
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl

Partial Public Class eLeave
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET fills these Protected fields by matching each field name to a control ID in the page
    ''' markup. Renaming a field without renaming its ID breaks that binding. WithEvents lets
    ''' methods attach to a control's events through Handles clauses.
    ''' </summary>
    Protected WithEvents lblEmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnChangePass As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents WelcomeNote As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents a_Home As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents li_home As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents a_Profile As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnLeave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnamend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_myprofile As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' The officer and HR notification areas repeat one pattern: glp and div containers around a
    ''' Label and a LinkButton, plus a parallel set with the _Amend suffix. A change to one stage
    ''' usually has to be repeated in its _Amend twin.
    ''' </summary>
    Protected WithEvents lblOfficerMainNotif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForApproval As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents leaveapps As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents glpOfficer1Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer1Notif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer1Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveLeave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpOfficer1Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer1Notif_Amend As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer1Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveAmendment As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents leaveappsdivider As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents leaveendorse As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents glpOfficer2Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer2Notif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer2Notif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveEndorsed As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpOfficer2Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer2Notif_Amend As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer2Notif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveEndorsedAmend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents leaveendorsedivider As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents li_approve As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRMainNotif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForChecking As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpHRNotif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRNotif As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHRNotif As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnChecking As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents glpHRNotif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRNotif_Amend As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHRNotif_Amend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnCheckamend As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_check As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnReports As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_reports As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnMaintenance As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnEMLL As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnLeaveSetting As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnOpenCancellation As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents li_Maintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnLogoff As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The Mobi controls mirror the desktop menu, but several have a different type.
    ''' btnForApprovalMobi, btnForCheckingMobi and btnReportsMobi are HtmlGenericControl, not
    ''' LinkButton, so they raise no server Click event. li_homeMobi is an HtmlAnchor while li_home
    ''' is an HtmlGenericControl.
    ''' </summary>
    Protected WithEvents li_homeMobi As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents li_myprofileMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficerMainNotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForApprovalMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblOfficer1NotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer1NotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveLeaveMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblOfficer2NotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divOfficer2NotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnApproveEndorsedMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblHRMainNotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnForCheckingMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents glpHRNotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblHRNotifMobi As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHRNotifMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnCheckingMobi As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnReportsMobi As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnForMaintenance As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkEmailList As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents btnSelectEmailList As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnCancelEmailList As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblDeleteMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnConfirmDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnCancelDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblCancelMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCancelRemarks As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCancelRemarks As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Unlike most actions on the page, btnCancelLeave and btnClose are Button controls rather than
    ''' LinkButtons, so they render as submit inputs instead of links.
    ''' </summary>
    Protected WithEvents btnCancelLeave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' form is declared without WithEvents, so no Handles clause can bind to its events.
    ''' </summary>
    Protected form As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' These strings are Nothing at the start of every request. Code that reads them must run after
    ''' they are assigned within the same request.
    ''' </summary>
    Private gServerName As String
    Private gDatabaseName As String
    Private gEmpName As String
    Private gSuprCode As String
    Private gSuprName As String
    Private gSuprEmail As String
    ''' <summary>
    ''' The page holds two independent connection strings. Each query has to use the one that
    ''' matches its database, because neither is derived from the other.
    ''' </summary>
    Private gConnectstr As String
    Private gConnectstrTK As String

    ''' <summary>
    ''' The _B constants run consecutively from 0 to 12; only a blank line separates LeaveType_B
    ''' from Reason_B. Each value must stay unique and follow the real position order. Inserting a
    ''' new position means renumbering every constant after it.
    ''' </summary>
    Private Const grdDFiledLeave2_B As Integer = 0
    Private Const Cancel_B As Integer = 1
    Private Const Modify_B As Integer = 2
    Private Const Date2_B As Integer = 3
    Private Const Date_B As Integer = 4
    Private Const Authorize_B As Integer = 5
    Private Const LeaveType_B As Integer = 6

    Private Const Reason_B As Integer = 7
    Private Const Time_B As Integer = 8
    Private Const Deduct_B As Integer = 9
    Private Const Approve1_B As Integer = 10
    Private Const LeaveDID_B As Integer = 11
    Private Const EmpCode_B As Integer = 12

    ''' <summary>
    ''' RowIndex2_D equals 4, the same value as Date_B, but it belongs to a separate set of
    ''' positions. Constants from the two sets cannot be swapped for each other.
    ''' </summary>
    Private Const RowIndex2_D As Integer = 4

    ''' <summary>
    ''' The Atch positions run from 0 to 8 with no gaps. The View and Delete slots come first, and
    ''' the data slots from AtchBiocode to AtchTo follow.
    ''' </summary>
    Private Const AtchView As Integer = 0
    Private Const AtchDelete As Integer = 1
    Private Const AtchBiocode As Integer = 2
    Private Const AtchUploaddate As Integer = 3
    Private Const AtchFileName As Integer = 4
    Private Const AtchSize As Integer = 5
    Private Const AtchRowID As Integer = 6
    Private Const AtchFrom As Integer = 7
    Private Const AtchTo As Integer = 8

    ''' <summary>
    ''' These command fields start as Nothing. Each one needs a connection and command text before
    ''' it can be executed, and none of them lasts beyond the current request.
    ''' </summary>
    Private mcommInsert As ADODB.Command
    Private mcommDelete As ADODB.Command
    Private mcommCancel As ADODB.Command
    Private mcommInsertDetails As ADODB.Command
    Private mcommInsertUploadFiles As ADODB.Command

    ''' <summary>
    ''' xDays is a Double, so it can hold fractional amounts such as 0.5. It starts at 0 on each
    ''' request.
    ''' </summary>
    Private xDays As Double

    ''' <summary>
    ''' Both values start at 0. Under Double rules, dividing by PerDayConsumed while it is still 0
    ''' gives Infinity or NaN rather than raising an exception.
    ''' </summary>
    Private AvailCreditBalance As Double
    Private PerDayConsumed As Double

    ''' <summary>
    ''' Log inserts use their own command object, so preparing a log entry does not change the
    ''' parameters of the data commands above.
    ''' </summary>
    Private mcommLogsInsert As ADODB.Command

    ''' <summary>
    ''' ServerCurrDate is kept as text. Comparing two such strings orders them character by
    ''' character, which matches date order only when the format puts year, month and day in that
    ''' order with fixed widths.
    ''' </summary>
    Private ServerCurrDate As String

    ''' <summary>
    ''' showhide is Private and lacks WithEvents, unlike the controls above, so no Handles clause
    ''' can attach to its Click event.
    ''' </summary>
    Private showhide As ImageButton
End Class
