<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="eLeaveCalendarHR.aspx.vb" Inherits="eLeaveCalendarHR" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>eLeave - Leave Calendar</title>
    <link href="node_modules/bootstrap/dist/css/bootstrap.min.css" rel="stylesheet" />
    <link href="node_modules/font-awesome/css/font-awesome.min.css" rel="stylesheet" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/bootstrap/dist/js/bootstrap.min.js"></script>
    <script src="node_modules/sweetalert2/dist/sweetalert2.all.min.js"></script>
    <script src="node_modules/fullcalendar/index.global.min.js"></script>
    <script src="js/site.js"></script>
    <script src="js/calendar.js"></script>
    <style>
        body { padding-top: 60px; }
        .box-legend { display: inline-block; width: 14px; height: 14px; margin: 0 6px; vertical-align: middle; border: 1px solid #999; }
        .filter-list .checkbox { margin: 2px 0; }
        .filter-list .checkbox input[type=checkbox] { position: static; margin: 0 6px 0 0; }
        .filter-list span { vertical-align: middle; }
        .popup-panel { background: #fff; border: 1px solid #ccc; border-radius: 4px; padding: 15px; max-width: 600px; max-height: 80%; overflow: auto; }
        .popup-bg { background: rgba(0,0,0,.4); }
        #calendar { background: #fff; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <ajaxToolkit:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" />

        <nav class="navbar navbar-default navbar-fixed-top">
            <div class="container-fluid">
                <div class="navbar-header">
                    <button type="button" class="navbar-toggle collapsed" data-toggle="collapse" data-target="#navMain"><span class="icon-bar"></span><span class="icon-bar"></span><span class="icon-bar"></span></button>
                    <span class="navbar-brand">eLeave</span>
                </div>
                <div class="collapse navbar-collapse" id="navMain">
                    <ul class="nav navbar-nav hidden-xs">
                        <li id="li_home" runat="server"><a id="a_Home" runat="server" href="eLeaveFiling.aspx"><i class="fa fa-home"></i> Home</a></li>
                        <li id="li_myprofile" runat="server" class="dropdown">
                            <a id="a_Profile" runat="server" href="#" class="dropdown-toggle" data-toggle="dropdown">My Leaves <span class="caret"></span></a>
                            <ul class="dropdown-menu">
                                <li><asp:LinkButton ID="btnLeave" runat="server" Text="File a leave" /></li>
                                <li><asp:LinkButton ID="btnamend" runat="server" Text="Amend a leave" /></li>
                                <li><asp:LinkButton ID="btnChangePass" runat="server" Text="Change password" OnClientClick="return false;" /></li>
                            </ul>
                        </li>
                        <li id="li_approve" runat="server" class="dropdown">
                            <asp:LinkButton ID="btnForApproval" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" Text="RFL Application" />
                            <asp:Label ID="lblOfficerMainNotif" runat="server" CssClass="badge" Visible="false" />
                            <ul class="dropdown-menu">
                                <li id="leaveapps" runat="server" class="dropdown-header">Leave applications</li>
                                <li><asp:LinkButton ID="btnApproveLeave" runat="server">For approval
                                    <span id="divOfficer1Notif" runat="server" class="badge"><i id="glpOfficer1Notif" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer1Notif" runat="server" /></span></asp:LinkButton></li>
                                <li><asp:LinkButton ID="btnApproveAmendment" runat="server">Amendments
                                    <span id="divOfficer1Notif_Amend" runat="server" class="badge"><i id="glpOfficer1Notif_Amend" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer1Notif_Amend" runat="server" /></span></asp:LinkButton></li>
                                <li id="leaveappsdivider" runat="server" class="divider"></li>
                                <li id="leaveendorse" runat="server" class="dropdown-header">Endorsements</li>
                                <li><asp:LinkButton ID="btnApproveEndorsed" runat="server">For endorsement
                                    <span id="divOfficer2Notif" runat="server" class="badge"><i id="glpOfficer2Notif" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer2Notif" runat="server" /></span></asp:LinkButton></li>
                                <li><asp:LinkButton ID="btnApproveEndorsedAmend" runat="server">Endorsed amendments
                                    <span id="divOfficer2Notif_Amend" runat="server" class="badge"><i id="glpOfficer2Notif_Amend" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer2Notif_Amend" runat="server" /></span></asp:LinkButton></li>
                                <li id="leaveendorsedivider" runat="server" class="divider"></li>
                            </ul>
                        </li>
                        <li id="li_check" runat="server" class="dropdown">
                            <asp:LinkButton ID="btnForChecking" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown">Checking <asp:Label ID="lblHRMainNotif" runat="server" CssClass="badge" /></asp:LinkButton>
                            <ul class="dropdown-menu">
                                <li><asp:LinkButton ID="btnChecking" runat="server">Leave checking
                                    <span id="divHRNotif" runat="server" class="badge"><i id="glpHRNotif" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblHRNotif" runat="server" /></span></asp:LinkButton></li>
                                <li><asp:LinkButton ID="btnCheckamend" runat="server">Amendment checking
                                    <span id="divHRNotif_Amend" runat="server" class="badge"><i id="glpHRNotif_Amend" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblHRNotif_Amend" runat="server" /></span></asp:LinkButton></li>
                            </ul>
                        </li>
                        <li id="li_reports" runat="server" class="dropdown">
                            <asp:LinkButton ID="btnReports" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" Text="Reports <span class='caret'></span>" />
                            <ul class="dropdown-menu">
                                <li><a href="Leave_History.aspx">Leave history</a></li>
                                <li><a href="eLeaveReportsLeaveBalances.aspx">Leave balances</a></li>
                                <li><a href="myAttendance.aspx">Attendance</a></li>
                                <li><a href="eLeaveCalendarHR.aspx">Leave calendar</a></li>
                            </ul>
                        </li>
                        <li id="li_Maintenance" runat="server" class="dropdown">
                            <asp:LinkButton ID="btnMaintenance" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" Text="Maintenance <span class='caret'></span>" />
                            <ul class="dropdown-menu">
                                <li><asp:LinkButton ID="btnEMLL" runat="server" Text="EMLL credits" /></li>
                                <li><asp:LinkButton ID="btnLeaveSetting" runat="server" Text="Leave settings" /></li>
                                <li><asp:LinkButton ID="btnOpenCancellation" runat="server" Text="Open cancellation" OnClick="btnOpenCancellation_Click" /></li>
                            </ul>
                        </li>
                    </ul>
                    <ul class="nav navbar-nav visible-xs">
                        <li><a id="li_homeMobi" runat="server" href="eLeaveFiling.aspx">Home</a></li>
                        <li id="li_myprofileMobi" runat="server"><a href="eLeaveFiling.aspx">My Leaves</a></li>
                        <li id="btnForApprovalMobi" runat="server">
                            <a href="#">RFL Application <asp:Label ID="lblOfficerMainNotifMobi" runat="server" CssClass="badge" /></a>
                            <asp:LinkButton ID="btnApproveLeaveMobi" runat="server" OnClick="btnApproveLeave_Click">&nbsp;&nbsp;For approval
                                <span id="divOfficer1NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer1NotifMobi" runat="server" /></span></asp:LinkButton>
                            <asp:LinkButton ID="btnApproveEndorsedMobi" runat="server" OnClick="btnApproveEndorsed_Click">&nbsp;&nbsp;For endorsement
                                <span id="divOfficer2NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer2NotifMobi" runat="server" /></span></asp:LinkButton>
                        </li>
                        <li id="btnForCheckingMobi" runat="server">
                            <a href="#">Checking <asp:Label ID="lblHRMainNotifMobi" runat="server" CssClass="badge" /></a>
                            <asp:LinkButton ID="btnCheckingMobi" runat="server" OnClick="btnChecking_Click">&nbsp;&nbsp;Leave checking
                                <span id="divHRNotifMobi" runat="server" class="badge"><i id="glpHRNotifMobi" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblHRNotifMobi" runat="server" /></span></asp:LinkButton>
                        </li>
                        <li id="btnReportsMobi" runat="server"><a href="eLeaveCalendarHR.aspx">Reports</a></li>
                        <li id="btnForMaintenance" runat="server">
                            <asp:LinkButton ID="btnMobiEMLL" runat="server" Text="EMLL credits" OnClick="btnEMLL_Click" />
                            <asp:LinkButton ID="btnMobiLeaveSetting" runat="server" Text="Leave settings" OnClick="btnLeaveSetting_Click" />
                            <asp:LinkButton ID="btnMobiOpenCancellation" runat="server" Text="Open cancellation" OnClick="btnOpenCancellation_Click" />
                        </li>
                        <li><asp:LinkButton ID="btnLogoffMobi" runat="server" Text="Log off" OnClick="btnLogoff_Click" /></li>
                    </ul>
                    <ul class="nav navbar-nav navbar-right hidden-xs">
                        <li><p class="navbar-text"><span id="WelcomeNote" runat="server">Welcome,</span> <asp:Label ID="lblEmpName" runat="server" /></p></li>
                        <li><asp:LinkButton ID="btnLogoff" runat="server"><i class="fa fa-sign-out"></i> Log off</asp:LinkButton></li>
                    </ul>
                </div>
            </div>
        </nav>

        <div class="container-fluid">
            <div class="row">
                <div class="col-md-3">
                    <div class="panel panel-default">
                        <div class="panel-heading">Month</div>
                        <div class="panel-body form-inline">
                            <asp:DropDownList ID="drpMonth" runat="server" CssClass="form-control input-sm">
                                <asp:ListItem Value="0">January</asp:ListItem>
                                <asp:ListItem Value="1">February</asp:ListItem>
                                <asp:ListItem Value="2">March</asp:ListItem>
                                <asp:ListItem Value="3">April</asp:ListItem>
                                <asp:ListItem Value="4">May</asp:ListItem>
                                <asp:ListItem Value="5">June</asp:ListItem>
                                <asp:ListItem Value="6">July</asp:ListItem>
                                <asp:ListItem Value="7">August</asp:ListItem>
                                <asp:ListItem Value="8">September</asp:ListItem>
                                <asp:ListItem Value="9">October</asp:ListItem>
                                <asp:ListItem Value="10">November</asp:ListItem>
                                <asp:ListItem Value="11">December</asp:ListItem>
                            </asp:DropDownList>
                            <asp:DropDownList ID="drpYear" runat="server" CssClass="form-control input-sm" />
                            <asp:LinkButton ID="btnGo" runat="server" CssClass="btn btn-primary btn-sm"><i class="fa fa-search"></i> Go</asp:LinkButton>
                            <div style="margin-top: 8px">
                                <asp:LinkButton ID="btnGo0" runat="server" CssClass="btn btn-success btn-sm"><i class="fa fa-file-excel-o"></i> Generate report</asp:LinkButton>
                            </div>
                        </div>
                    </div>
                    <div class="panel panel-default">
                        <div class="panel-heading">Companies
                            <asp:LinkButton ID="btnToggleComps" runat="server" CssClass="btn btn-default btn-xs pull-right" OnClientClick="return toggleChecks('divLegend');" Text="All / none" />
                        </div>
                        <div class="panel-body filter-list"><div id="divLegend" runat="server"></div></div>
                    </div>
                    <div class="panel panel-default">
                        <div class="panel-heading">Leave types
                            <asp:LinkButton ID="btnToggleLeaves" runat="server" CssClass="btn btn-default btn-xs pull-right" OnClientClick="return toggleChecks('divLeave');" Text="All / none" />
                        </div>
                        <div class="panel-body filter-list"><div id="divLeave" runat="server"></div></div>
                    </div>
                </div>
                <div class="col-md-9">
                    <div id="calendar"></div>
                </div>
            </div>
        </div>

        <%-- Error message popup --%>
        <asp:Button ID="btnErrMsg" runat="server" Style="display: none" />
        <ajaxToolkit:ModalPopupExtender ID="ErrMsgPopup" runat="server" TargetControlID="btnErrMsg" PopupControlID="panError"
            CancelControlID="btnErrMsgClose" BackgroundCssClass="popup-bg" />
        <asp:Panel ID="panError" runat="server" CssClass="popup-panel">
            <h4><i class="fa fa-exclamation-circle"></i> eLeave</h4>
            <p><asp:Label ID="lblErrorMsg" runat="server" /></p>
            <asp:Button ID="btnErrMsgClose" runat="server" Text="Close" CssClass="btn btn-default" OnClientClick="return false;" />
        </asp:Panel>

        <%-- Generate report --%>
        <div class="modal fade" id="modalGenerateReport" tabindex="-1" role="dialog">
            <div class="modal-dialog modal-sm" role="document">
                <div class="modal-content">
                    <div class="modal-header">
                        <button type="button" class="close" data-dismiss="modal">&times;</button>
                        <h4 class="modal-title"><asp:Label ID="Label2" runat="server" Text="Generate report" /></h4>
                    </div>
                    <div class="modal-body">
                        <div class="form-group">
                            <label>From (MM/dd/yyyy)</label>
                            <asp:TextBox ID="txtFrom" runat="server" CssClass="form-control" placeholder="MM/dd/yyyy" autocomplete="off" />
                            <span id="lblerrDateFrom" runat="server" class="text-danger small"></span>
                            <span id="lblInvalidDateFrom" runat="server" class="text-danger small"></span>
                        </div>
                        <div class="form-group">
                            <label>To (MM/dd/yyyy)</label>
                            <asp:TextBox ID="txtTo" runat="server" CssClass="form-control" placeholder="MM/dd/yyyy" autocomplete="off" />
                            <span id="lblerrDateTo" runat="server" class="text-danger small"></span>
                            <span id="lblInvalidDateTo" runat="server" class="text-danger small"></span>
                        </div>
                    </div>
                    <div class="modal-footer">
                        <asp:Button ID="btnConfirmDelete" runat="server" Text="Generate" CssClass="btn btn-success" />
                        <asp:Button ID="btnCancelDelete" runat="server" Text="Cancel" CssClass="btn btn-default" data-dismiss="modal" OnClientClick="return false;" />
                    </div>
                </div>
            </div>
        </div>

        <%-- The report's table: rendered into the Excel download only. --%>
        <div style="display: none">
            <asp:GridView ID="grdLeave" runat="server" AutoGenerateColumns="False">
                <HeaderStyle BackColor="#D9EDF7" Font-Bold="true" />
                <RowStyle BackColor="#FFFFFF" />
                <AlternatingRowStyle BackColor="#F5F5F5" />
            </asp:GridView>
        </div>
    </form>
</body>
</html>
