<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="myAttendance.aspx.vb" Inherits="myAttendance" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>eLeave - My Attendance</title>
    <link href="node_modules/bootstrap/dist/css/bootstrap.min.css" rel="stylesheet" />
    <link href="node_modules/font-awesome/css/font-awesome.min.css" rel="stylesheet" />
    <style>
        .tcell-center { text-align: center; vertical-align: middle !important; }
        .tleft { text-align: left !important; vertical-align: middle; }
        .tcenter { text-align: center !important; vertical-align: middle; }
        .filters .form-group { margin-right: 10px; }
        .grid-wrap { overflow-x: auto; }
        .popup { background: #fff; border: 1px solid #999; border-radius: 4px; padding: 15px; min-width: 320px; max-width: 90%; }
        .modal-bg { background: rgba(0, 0, 0, .4); }
        .late_attd td { background-color: #fcf8e3; color: #8a6d3b; }
        .Holiday_attd td { background-color: #dff0d8; color: #3c763d; }
        .leave_attd td { background-color: #d9edf7; color: #31708f; }
        .legend span { display: inline-block; padding: 2px 8px; margin-right: 6px; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <ajaxToolkit:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" />
        <nav class="navbar navbar-default">
            <div class="container-fluid">
                <div class="navbar-header">
                    <a class="navbar-brand" href="eLeaveFiling.aspx">eLeave</a>
                </div>
                <ul class="nav navbar-nav hidden-xs">
                    <li id="li_home" runat="server"><a id="a_Home" runat="server" href="eLeaveFiling.aspx"><i class="fa fa-home"></i> Home</a></li>
                    <li id="li_myprofile" runat="server" class="dropdown">
                        <a id="a_Profile" runat="server" href="#" class="dropdown-toggle" data-toggle="dropdown">My Profile <span class="caret"></span></a>
                        <ul class="dropdown-menu">
                            <li><asp:LinkButton ID="btnLeave" runat="server">File a Leave</asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnamend" runat="server">Amend a Leave</asp:LinkButton></li>
                            <li><a href="myAttendance.aspx">My Attendance</a></li>
                            <li><asp:LinkButton ID="btnChangePass" runat="server">Change Password</asp:LinkButton></li>
                        </ul>
                    </li>
                    <li id="li_approve" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnForApproval" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;">RFL Application</asp:LinkButton>
                        <ul class="dropdown-menu">
                            <li class="dropdown-header">Waiting for you: <asp:Label ID="lblOfficerMainNotif" runat="server" CssClass="badge" Visible="false" Text="0" /></li>
                            <li id="leaveapps" runat="server" class="dropdown-header">Leave applications</li>
                            <li><asp:LinkButton ID="btnApproveLeave" runat="server">For Approval <span id="divOfficer1Notif" runat="server" class="badge"><span id="glpOfficer1Notif" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblOfficer1Notif" runat="server" Text="0" /></span></asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnApproveAmendment" runat="server">Amendments <span id="divOfficer1Notif_Amend" runat="server" class="badge"><span id="glpOfficer1Notif_Amend" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblOfficer1Notif_Amend" runat="server" Text="0" /></span></asp:LinkButton></li>
                            <li id="leaveappsdivider" runat="server" class="divider"></li>
                            <li id="leaveendorse" runat="server" class="dropdown-header">Endorsements</li>
                            <li><asp:LinkButton ID="btnApproveEndorsed" runat="server">For Endorsement <span id="divOfficer2Notif" runat="server" class="badge"><span id="glpOfficer2Notif" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblOfficer2Notif" runat="server" Text="0" /></span></asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnApproveEndorsedAmend" runat="server">Endorsed Amendments <span id="divOfficer2Notif_Amend" runat="server" class="badge"><span id="glpOfficer2Notif_Amend" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblOfficer2Notif_Amend" runat="server" Text="0" /></span></asp:LinkButton></li>
                            <li id="leaveendorsedivider" runat="server" class="divider"></li>
                        </ul>
                    </li>
                    <li id="li_check" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnForChecking" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;">HR Checking <asp:Label ID="lblHRMainNotif" runat="server" CssClass="badge" Visible="false" Text="0" /></asp:LinkButton>
                        <ul class="dropdown-menu">
                            <li><asp:LinkButton ID="btnChecking" runat="server">For Checking <span id="divHRNotif" runat="server" class="badge"><span id="glpHRNotif" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblHRNotif" runat="server" Text="0" /></span></asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnCheckamend" runat="server">Amendments <span id="divHRNotif_Amend" runat="server" class="badge"><span id="glpHRNotif_Amend" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblHRNotif_Amend" runat="server" Text="0" /></span></asp:LinkButton></li>
                        </ul>
                    </li>
                    <li id="li_reports" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnReports" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;">Reports <span class="caret"></span></asp:LinkButton>
                        <ul class="dropdown-menu">
                            <li><a href="Leave_History.aspx">Leave History</a></li>
                            <li><a href="eLeaveReportsLeaveBalances.aspx">Leave Balances</a></li>
                            <li><a href="eLeaveCalendarHR.aspx">Leave Calendar</a></li>
                        </ul>
                    </li>
                    <li id="li_Maintenance" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnMaintenance" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;">Maintenance <span class="caret"></span></asp:LinkButton>
                        <ul class="dropdown-menu">
                            <li><asp:LinkButton ID="btnEMLL" runat="server">Emergency Leave</asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnLeaveSetting" runat="server">Leave Settings</asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnOpenCancellation" runat="server" OnClick="btnOpenCancellation_Click">Open Cancellation</asp:LinkButton></li>
                        </ul>
                    </li>
                </ul>
                <ul class="nav navbar-nav navbar-right hidden-xs">
                    <li><p class="navbar-text"><span id="WelcomeNote" runat="server">Welcome,</span> <asp:Label ID="lblEmpName" runat="server" /></p></li>
                    <li><asp:LinkButton ID="btnLogoff" runat="server"><i class="fa fa-sign-out"></i> Log off</asp:LinkButton></li>
                </ul>
                <ul class="nav navbar-nav visible-xs">
                    <li><a id="li_homeMobi" runat="server" href="eLeaveFiling.aspx">Home</a></li>
                    <li id="li_myprofileMobi" runat="server"><a href="myAttendance.aspx">My Attendance</a></li>
                    <li id="btnForApprovalMobi" runat="server">
                        <a href="#">RFL Application <asp:Label ID="lblOfficerMainNotifMobi" runat="server" CssClass="badge" Visible="false" Text="0" /></a>
                        <asp:LinkButton ID="btnApproveLeaveMobi" runat="server" OnClick="btnApproveLeave_Click">For Approval <span id="divOfficer1NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer1NotifMobi" runat="server" Text="0" /></span></asp:LinkButton>
                        <asp:LinkButton ID="btnApproveEndorsedMobi" runat="server" OnClick="btnApproveEndorsed_Click">For Endorsement <span id="divOfficer2NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer2NotifMobi" runat="server" Text="0" /></span></asp:LinkButton>
                    </li>
                    <li id="btnForCheckingMobi" runat="server">
                        <asp:LinkButton ID="btnCheckingMobi" runat="server" OnClick="btnChecking_Click">HR Checking <asp:Label ID="lblHRMainNotifMobi" runat="server" CssClass="badge" Visible="false" Text="0" /> <span id="divHRNotifMobi" runat="server" class="badge"><span id="glpHRNotifMobi" runat="server" class="fa fa-bell"></span> <asp:Label ID="lblHRNotifMobi" runat="server" Text="0" /></span></asp:LinkButton>
                    </li>
                    <li id="btnReportsMobi" runat="server"><a href="Leave_History.aspx">Leave History</a> <a href="eLeaveReportsLeaveBalances.aspx">Leave Balances</a></li>
                    <li id="btnForMaintenance" runat="server">
                        <asp:LinkButton ID="btnMobiEMLL" runat="server" OnClick="btnEMLL_Click">Emergency Leave</asp:LinkButton>
                        <asp:LinkButton ID="btnMobiLeaveSetting" runat="server" OnClick="btnLeaveSetting_Click">Leave Settings</asp:LinkButton>
                        <asp:LinkButton ID="btnMobiOpenCancellation" runat="server" OnClick="btnOpenCancellation_Click">Open Cancellation</asp:LinkButton>
                    </li>
                    <li><asp:LinkButton ID="btnLogoffMobi" runat="server" OnClick="btnLogoff_Click">Log off</asp:LinkButton></li>
                </ul>
            </div>
        </nav>
        <div class="container-fluid">
            <h3>My Attendance</h3>
            <asp:Panel ID="panBulletin" runat="server" CssClass="form-inline filters">
                <div id="dvEmployees" runat="server" class="form-group">
                    <label for="cmbEmployees">Employee</label>
                    <asp:DropDownList ID="cmbEmployees" runat="server" CssClass="form-control" />
                </div>
                <div id="Div1" runat="server" class="form-group">
                    <label for="txtFrom">From</label>
                    <asp:TextBox ID="txtFrom" runat="server" CssClass="form-control" />
                    <label for="txtTo">to</label>
                    <asp:TextBox ID="txtTo" runat="server" CssClass="form-control" />
                </div>
                <div class="form-group">
                    <label for="drpPageSize">Rows per page</label>
                    <asp:DropDownList ID="drpPageSize" runat="server" CssClass="form-control">
                        <asp:ListItem Value="10">10</asp:ListItem>
                        <asp:ListItem Value="15">15</asp:ListItem>
                        <asp:ListItem Value="31" Selected="True">31</asp:ListItem>
                        <asp:ListItem Value="62">62</asp:ListItem>
                    </asp:DropDownList>
                </div>
                <asp:LinkButton ID="btnGo" runat="server" CssClass="btn btn-primary"><i class="fa fa-search"></i> Go</asp:LinkButton>
                <asp:LinkButton ID="btnDownload" runat="server" CssClass="btn btn-success"><i class="fa fa-download"></i> Download</asp:LinkButton>
            </asp:Panel>
            <p class="legend"><span style="background:#fcf8e3">Late</span><span style="background:#dff0d8">Holiday</span><span style="background:#d9edf7">Leave / official business</span></p>
            <asp:Panel ID="Panel3" runat="server" CssClass="grid-wrap">
                <asp:GridView ID="grdArchive" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="31"
                    CssClass="table table-bordered table-condensed" GridLines="Both" EmptyDataText="No attendance records.">
                    <HeaderStyle BackColor="#D9EDF7" />
                    <PagerStyle CssClass="text-center" />
                </asp:GridView>
            </asp:Panel>
        </div>
        <asp:Button ID="btnErrMsg" runat="server" Text="" Style="display: none" />
        <asp:Panel ID="panError" runat="server" CssClass="popup" Style="display: none">
            <h4 class="text-danger">Error</h4>
            <p><asp:Label ID="lblErrorMsg" runat="server" /></p>
            <asp:Button ID="btnErrMsgClose" runat="server" Text="Close" CssClass="btn btn-default" UseSubmitBehavior="false" OnClientClick="return false;" />
        </asp:Panel>
        <ajaxToolkit:ModalPopupExtender ID="ErrMsgPopup" runat="server" TargetControlID="btnErrMsg" PopupControlID="panError" CancelControlID="btnErrMsgClose" BackgroundCssClass="modal-bg" />
    </form>
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/bootstrap/dist/js/bootstrap.min.js"></script>
    <script src="node_modules/sweetalert2/dist/sweetalert2.all.min.js"></script>
    <script src="js/site.js"></script>
</body>
</html>
