<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="eLeaveMaintenance.aspx.vb" Inherits="eLeaveMaintenance" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>eLeave - Leave Maintenance</title>
    <link href="node_modules/bootstrap/dist/css/bootstrap.min.css" rel="stylesheet" />
    <link href="node_modules/font-awesome/css/font-awesome.min.css" rel="stylesheet" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/bootstrap/dist/js/bootstrap.min.js"></script>
    <script src="node_modules/sweetalert2/dist/sweetalert2.all.min.js"></script>
    <script src="js/site.js"></script>
    <style>
        body { padding-top: 60px; }
        .tcell-left { text-align: left; }
        .tcell-center { text-align: center; }
        #grdLeave tr:hover td { background: #f5f5f5; }
        .allowed { font-weight: normal; margin-left: 8px; }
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
            <h4><asp:Label ID="Label12" runat="server" Text="Leave credits maintenance" /></h4>
            <div class="form-inline" style="margin-bottom: 10px">
                <label>Employee</label>
                <asp:DropDownList ID="cmbEmployees" runat="server" CssClass="form-control input-sm" />
                <label>Rows per page</label>
                <asp:DropDownList ID="drpPageSize" runat="server" CssClass="form-control input-sm">
                    <asp:ListItem Value="10">10</asp:ListItem>
                    <asp:ListItem Value="20">20</asp:ListItem>
                    <asp:ListItem Value="50">50</asp:ListItem>
                    <asp:ListItem Value="100">100</asp:ListItem>
                </asp:DropDownList>
                <asp:LinkButton ID="cmdFilters" runat="server" CssClass="btn btn-primary btn-sm"><i class="fa fa-filter"></i> Filter</asp:LinkButton>
                <asp:LinkButton ID="cmdResetSL" runat="server" CssClass="btn btn-warning btn-sm"><i class="fa fa-refresh"></i> Reset SL credits</asp:LinkButton>
            </div>
            <asp:Panel ID="panLeave" runat="server">
                <div id="divbtnAdd" runat="server"></div>
                <asp:Panel ID="panMaintenance" runat="server" CssClass="table-responsive">
                    <asp:GridView ID="grdLeave" runat="server" AutoGenerateColumns="False" AllowPaging="True"
                        CssClass="table table-bordered table-condensed" SelectedRowStyle-BackColor="#D9EDF7">
                        <PagerStyle CssClass="pagination-row" />
                        <EmptyDataTemplate>No employees found.</EmptyDataTemplate>
                    </asp:GridView>
                </asp:Panel>
            </asp:Panel>
        </div>

        <%-- Edit one employee's credits --%>
        <div class="modal fade" id="modUpdateRecord" tabindex="-1" role="dialog">
            <div class="modal-dialog" role="document">
                <div class="modal-content">
                    <div class="modal-header">
                        <button type="button" class="close" data-dismiss="modal">&times;</button>
                        <h4 class="modal-title"><asp:Label ID="lblFullName" runat="server" /></h4>
                    </div>
                    <div class="modal-body form-horizontal">
                        <div id="dvEMLL" runat="server">
                            <div class="form-group"><label class="col-sm-4 control-label">EMLL credits</label>
                                <div class="col-sm-6"><asp:TextBox ID="txtEMLL" runat="server" CssClass="form-control" /></div></div>
                            <div class="form-group"><label class="col-sm-4 control-label">Cut-off (MM/dd/yyyy)</label>
                                <div class="col-sm-6"><asp:TextBox ID="txtCutOff" runat="server" CssClass="form-control" /></div></div>
                        </div>
                        <div id="dvLeaveSetting" runat="server">
                            <div id="dvVL" runat="server" class="form-group"><label class="col-sm-4 control-label">Vacation leave</label>
                                <div class="col-sm-4"><asp:TextBox ID="txtVL" runat="server" CssClass="form-control" required="required" /></div>
                                <div class="col-sm-4 checkbox"><asp:CheckBox ID="cbVLAllowed" runat="server" Text="Allowed" CssClass="allowed" /></div></div>
                            <div id="dvSL" runat="server" class="form-group"><label class="col-sm-4 control-label">Sick leave</label>
                                <div class="col-sm-4"><asp:TextBox ID="txtSL" runat="server" CssClass="form-control" required="required" /></div>
                                <div class="col-sm-4 checkbox"><asp:CheckBox ID="cbSLAllowed" runat="server" Text="Allowed" CssClass="allowed" /></div></div>
                            <div id="dvML" runat="server" class="form-group"><label class="col-sm-4 control-label">Maternity leave</label>
                                <div class="col-sm-4"><asp:TextBox ID="txtML" runat="server" CssClass="form-control" required="required" /></div>
                                <div class="col-sm-4 checkbox"><asp:CheckBox ID="cbMLAllowed" runat="server" Text="Allowed" CssClass="allowed" /></div></div>
                            <div id="dvPL" runat="server" class="form-group"><label class="col-sm-4 control-label">Paternity leave</label>
                                <div class="col-sm-4"><asp:TextBox ID="txtPL" runat="server" CssClass="form-control" required="required" /></div>
                                <div class="col-sm-4 checkbox"><asp:CheckBox ID="cbPLAllowed" runat="server" Text="Allowed" CssClass="allowed" /></div></div>
                            <div id="dvSPLAllowed" runat="server" class="form-group"><label class="col-sm-4 control-label">Solo parent leave</label>
                                <div class="col-sm-8 checkbox"><asp:CheckBox ID="cbSPLAllowed" runat="server" Text="Allowed" CssClass="allowed" AutoPostBack="True" />
                                    <asp:Label ID="lblSPLStatus" runat="server" CssClass="text-muted" /></div></div>
                            <div id="dvSPL" runat="server" class="form-group"><label class="col-sm-4 control-label">SPL credits / validity</label>
                                <div class="col-sm-4"><asp:UpdatePanel ID="uPanel" runat="server"><ContentTemplate>
                                    <asp:TextBox ID="txtSPL" runat="server" CssClass="form-control" required="required" />
                                </ContentTemplate></asp:UpdatePanel></div>
                                <div class="col-sm-4"><asp:TextBox ID="txtSPLValidity" runat="server" CssClass="form-control" placeholder="MMM dd, yyyy" /></div></div>
                            <div id="dvMCW" runat="server" class="form-group"><label class="col-sm-4 control-label">Magna Carta for Women</label>
                                <div class="col-sm-4"><asp:TextBox ID="txtMCW" runat="server" CssClass="form-control" required="required" /></div>
                                <div class="col-sm-4 checkbox"><asp:CheckBox ID="cbMCWAllowed" runat="server" Text="Allowed" CssClass="allowed" /></div></div>
                        </div>
                    </div>
                    <div class="modal-footer">
                        <asp:Button ID="btnUpdate" runat="server" Text="Save" CssClass="btn btn-primary" />
                        <asp:Button ID="btnClose" runat="server" Text="Cancel" CssClass="btn btn-default" data-dismiss="modal" OnClientClick="return false;" />
                    </div>
                </div>
            </div>
        </div>

        <%-- Confirm the SL reset --%>
        <div class="modal fade" id="modConfirmation" tabindex="-1" role="dialog">
            <div class="modal-dialog modal-sm" role="document">
                <div class="modal-content">
                    <div class="modal-header"><h4 class="modal-title"><asp:Label ID="lblErrHeader" runat="server" Text="Reset SL credits" /></h4></div>
                    <div class="modal-body"><asp:Label ID="lblErrorMsg" runat="server" Text="Reset the SL credits of all employees? This cannot be undone." /></div>
                    <div class="modal-footer">
                        <asp:LinkButton ID="lnkResetSL" runat="server" CssClass="btn btn-warning" Text="Reset" />
                        <asp:LinkButton ID="LinkButton2" runat="server" CssClass="btn btn-default" Text="Cancel" data-dismiss="modal" OnClientClick="return false;" />
                    </div>
                </div>
            </div>
        </div>
    </form>
</body>
</html>
