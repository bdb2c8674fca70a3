<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="eLeaveFiling.aspx.vb" Inherits="eLeave" EnableEventValidation="false" MaintainScrollPositionOnPostback="true" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>eLeave - Leave filing</title>
    <link href="node_modules/bootstrap/dist/css/bootstrap.min.css" rel="stylesheet" />
    <link href="node_modules/font-awesome/css/font-awesome.min.css" rel="stylesheet" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/bootstrap/dist/js/bootstrap.min.js"></script>
    <script src="node_modules/sweetalert2/dist/sweetalert2.all.min.js"></script>
    <script src="node_modules/signature_pad/dist/signature_pad.umd.min.js"></script>
    <script src="js/site.js"></script>
    <script src="js/eleave.js"></script>
    <style>
        .tcell-center { text-align: center; }
        .badge-menu { background: #26B9B9; }
        .err { color: #a94442; font-size: 11px; display: block; }
        #grdLeave tr:hover { background: #f5f5f5; }
        .sig-canvas { border: 1px solid #ccc; width: 100%; height: 150px; touch-action: none; }
        .modal-lg { width: 95%; max-width: 1000px; }
        .pager-row td { padding: 0 4px; }
    </style>
</head>
<body>
<form id="form" runat="server" enctype="multipart/form-data">
    <ajaxToolkit:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" EnablePartialRendering="false" />

    <%-- Menu (desktop) --%>
    <nav class="navbar navbar-default">
        <div class="container-fluid">
            <div class="navbar-header">
                <a id="a_Home" runat="server" class="navbar-brand" href="eLeaveFiling.aspx">eLeave</a>
            </div>
            <ul class="nav navbar-nav hidden-xs">
                <li id="li_home" runat="server"><a id="a_Profile" runat="server" href="eLeaveFiling.aspx"><span class="fa fa-home"></span> Home</a></li>
                <li id="li_myprofile" runat="server" class="dropdown">
                    <a href="#" class="dropdown-toggle" data-toggle="dropdown">My Leaves <span class="caret"></span></a>
                    <ul class="dropdown-menu">
                        <li><asp:LinkButton ID="btnLeave" runat="server" Text="Leave Filing" /></li>
                        <li><asp:LinkButton ID="btnamend" runat="server" Text="Amendments" /></li>
                    </ul>
                </li>
                <li id="li_approve" runat="server" class="dropdown">
                    <asp:LinkButton ID="btnForApproval" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;" Text="RFL Application" />
                    <asp:Label ID="lblOfficerMainNotif" runat="server" CssClass="badge badge-menu" Visible="false" />
                    <ul class="dropdown-menu">
                        <li id="leaveapps" runat="server" class="dropdown-header">Leave applications</li>
                        <li><asp:LinkButton ID="btnApproveLeave" runat="server"><i id="glpOfficer1Notif" runat="server" class="fa fa-check"></i> For approval <span id="divOfficer1Notif" runat="server" class="badge"><asp:Label ID="lblOfficer1Notif" runat="server" Text="0" /></span></asp:LinkButton></li>
                        <li><asp:LinkButton ID="btnApproveAmendment" runat="server"><i id="glpOfficer1Notif_Amend" runat="server" class="fa fa-pencil"></i> Amendments <span id="divOfficer1Notif_Amend" runat="server" class="badge" visible="false"><asp:Label ID="lblOfficer1Notif_Amend" runat="server" Text="0" /></span></asp:LinkButton></li>
                        <li id="leaveappsdivider" runat="server" class="divider"></li>
                        <li id="leaveendorse" runat="server" class="dropdown-header">Endorsed leaves</li>
                        <li><asp:LinkButton ID="btnApproveEndorsed" runat="server"><i id="glpOfficer2Notif" runat="server" class="fa fa-check-square-o"></i> For endorsement approval <span id="divOfficer2Notif" runat="server" class="badge"><asp:Label ID="lblOfficer2Notif" runat="server" Text="0" /></span></asp:LinkButton></li>
                        <li><asp:LinkButton ID="btnApproveEndorsedAmend" runat="server"><i id="glpOfficer2Notif_Amend" runat="server" class="fa fa-pencil-square-o"></i> Endorsed amendments <span id="divOfficer2Notif_Amend" runat="server" class="badge" visible="false"><asp:Label ID="lblOfficer2Notif_Amend" runat="server" Text="0" /></span></asp:LinkButton></li>
                        <li id="leaveendorsedivider" runat="server" class="divider"></li>
                    </ul>
                </li>
                <li id="li_check" runat="server" class="dropdown">
                    <asp:LinkButton ID="btnForChecking" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;" Text="HR Checking" />
                    <asp:Label ID="lblHRMainNotif" runat="server" CssClass="badge badge-menu" Visible="false" />
                    <ul class="dropdown-menu">
                        <li><asp:LinkButton ID="btnChecking" runat="server"><i id="glpHRNotif" runat="server" class="fa fa-list"></i> Leave checking <span id="divHRNotif" runat="server" class="badge"><asp:Label ID="lblHRNotif" runat="server" Text="0" /></span></asp:LinkButton></li>
                        <li><asp:LinkButton ID="btnCheckamend" runat="server"><i id="glpHRNotif_Amend" runat="server" class="fa fa-pencil"></i> Amendment checking <span id="divHRNotif_Amend" runat="server" class="badge" visible="false"><asp:Label ID="lblHRNotif_Amend" runat="server" Text="0" /></span></asp:LinkButton></li>
                    </ul>
                </li>
                <li id="li_reports" runat="server" class="dropdown">
                    <asp:LinkButton ID="btnReports" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;" Text="Reports" />
                    <ul class="dropdown-menu">
                        <li><a href="Leave_History.aspx">Leave history</a></li>
                        <li><a href="eLeaveReportsLeaveBalances.aspx">Leave balances</a></li>
                        <li><a href="myAttendance.aspx">Attendance</a></li>
                        <li><a href="eLeaveCalendarHR.aspx">Leave calendar</a></li>
                    </ul>
                </li>
                <li id="li_Maintenance" runat="server" class="dropdown">
                    <asp:LinkButton ID="btnMaintenance" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;" Text="Maintenance" />
                    <ul class="dropdown-menu">
                        <li><asp:LinkButton ID="btnEMLL" runat="server" Text="EMLL credits" /></li>
                        <li><asp:LinkButton ID="btnLeaveSetting" runat="server" Text="Leave settings" /></li>
                        <li><asp:LinkButton ID="btnOpenCancellation" runat="server" Text="Open cancellation" /></li>
                    </ul>
                </li>
            </ul>
            <ul class="nav navbar-nav navbar-right hidden-xs">
                <li><p class="navbar-text"><span id="WelcomeNote" runat="server">Welcome, </span><asp:Label ID="lblEmpName" runat="server" /></p></li>
                <li><asp:LinkButton ID="btnChangePass" runat="server" Visible="false" Text="Change password" /></li>
                <li><asp:LinkButton ID="btnLogoff" runat="server"><span class="fa fa-sign-out"></span> Log off</asp:LinkButton></li>
            </ul>
            <%-- Menu (mobile) --%>
            <ul class="nav navbar-nav visible-xs">
                <li><a id="li_homeMobi" runat="server" href="eLeaveFiling.aspx">Home</a></li>
                <li id="li_myprofileMobi" runat="server"><a href="eLeaveFiling.aspx">My Leaves</a></li>
                <li id="btnForApprovalMobi" runat="server">
                    <span class="navbar-text">RFL Application <asp:Label ID="lblOfficerMainNotifMobi" runat="server" CssClass="badge" Visible="false" /></span>
                    <asp:LinkButton ID="btnApproveLeaveMobi" runat="server" OnClick="btnApproveLeave_Click">For approval <span id="divOfficer1NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer1NotifMobi" runat="server" Text="0" /></span></asp:LinkButton>
                    <asp:LinkButton ID="btnApproveEndorsedMobi" runat="server" OnClick="btnApproveEndorsed_Click">For endorsement approval <span id="divOfficer2NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer2NotifMobi" runat="server" Text="0" /></span></asp:LinkButton>
                </li>
                <li id="btnForCheckingMobi" runat="server">
                    <span class="navbar-text">HR Checking <asp:Label ID="lblHRMainNotifMobi" runat="server" CssClass="badge" Visible="false" /></span>
                    <asp:LinkButton ID="btnCheckingMobi" runat="server" OnClick="btnChecking_Click"><i id="glpHRNotifMobi" runat="server" class="fa fa-list"></i> Leave checking <span id="divHRNotifMobi" runat="server" class="badge"><asp:Label ID="lblHRNotifMobi" runat="server" Text="0" /></span></asp:LinkButton>
                </li>
                <li id="btnReportsMobi" runat="server"><a href="Leave_History.aspx">Reports</a><a href="eLeaveReportsLeaveBalances.aspx">Leave balances</a></li>
                <li id="btnForMaintenance" runat="server">
                    <asp:LinkButton ID="btnMobiEMLL" runat="server" OnClick="btnEMLL_Click" Text="EMLL credits" />
                    <asp:LinkButton ID="btnMobiLeaveSetting" runat="server" OnClick="btnLeaveSetting_Click" Text="Leave settings" />
                    <asp:LinkButton ID="btnMobiOpenCancellation" runat="server" OnClick="btnOpenCancellation_Click" Text="Open cancellation" />
                </li>
                <li><asp:LinkButton ID="btnLogoffMobi" runat="server" OnClick="btnLogoff_Click" Text="Log off" /></li>
            </ul>
        </div>
    </nav>

    <div class="container-fluid">
        <div class="row">
            <%-- Filed leaves --%>
            <div class="col-md-9">
                <div id="divbtnAdd" runat="server" style="margin-bottom: 8px">
                    <asp:LinkButton ID="btnAdd" runat="server" CssClass="btn btn-primary"><span class="fa fa-plus"></span> File a leave</asp:LinkButton>
                </div>
                <asp:Label ID="Label12" runat="server" CssClass="h4" Text="My filed leaves" />
                <asp:Panel ID="panAddNew" runat="server">
                    <asp:GridView ID="grdLeave" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true"
                        CssClass="table table-condensed table-bordered" EmptyDataText="No leave filed yet." ShowHeaderWhenEmpty="true" PagerStyle-CssClass="pager-row">
                        <Columns>
                            <asp:TemplateField>
                                <ItemTemplate>
                                    <asp:LinkButton ID="btnCancelRow" runat="server" CommandName="Delete" ToolTip="Cancel this leave" OnClientClick="event.stopPropagation();"><span class="fa fa-ban"></span></asp:LinkButton>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:BoundField DataField="DateFiled" HeaderText="Date Filed" SortExpression="DateFiled" />
                            <asp:BoundField DataField="Days" HeaderText="Days" SortExpression="Days" />
                            <asp:BoundField DataField="Deduction" HeaderText="Deductible" SortExpression="Deduction" />
                            <asp:BoundField DataField="Code" HeaderText="Leave Type" SortExpression="Code" />
                            <asp:BoundField DataField="Status" HeaderText="Status" SortExpression="Status" />
                            <asp:BoundField DataField="DateFiled" HeaderText="DateFiled" />
                            <asp:BoundField DataField="Code" HeaderText="Code" />
                            <asp:BoundField DataField="DateFrom" HeaderText="From" />
                            <asp:BoundField DataField="DateTo" HeaderText="To" />
                            <asp:BoundField DataField="Days" HeaderText="Days" />
                            <asp:BoundField DataField="Deduction" HeaderText="Deduction" />
                            <asp:BoundField DataField="LeaveType" HeaderText="LeaveType" />
                            <asp:BoundField DataField="Officer" HeaderText="Officer" />
                            <asp:BoundField DataField="Email" HeaderText="Email" />
                            <asp:BoundField DataField="CC" HeaderText="CC" />
                            <asp:BoundField DataField="Reason" HeaderText="Reason" />
                            <asp:BoundField DataField="Remarks" HeaderText="Remarks" />
                            <asp:BoundField DataField="Status" HeaderText="Status" />
                            <asp:BoundField DataField="Authorized" HeaderText="Authorized" />
                            <asp:BoundField DataField="Deductible" HeaderText="Deductible" />
                            <asp:BoundField DataField="Posted" HeaderText="Posted" />
                            <asp:BoundField DataField="RowID" HeaderText="RowID" />
                            <asp:BoundField DataField="Attachment" HeaderText="Attachment" />
                            <asp:BoundField DataField="IsLate" HeaderText="IsLate" />
                            <asp:BoundField DataField="Officer2" HeaderText="Officer2" />
                            <asp:BoundField DataField="Email2" HeaderText="Email2" />
                        </Columns>
                    </asp:GridView>
                </asp:Panel>
            </div>
            <%-- Balances --%>
            <div class="col-md-3">
                <asp:Panel ID="panLeave" runat="server" CssClass="panel panel-default">
                    <div class="panel-heading">Leave balances</div>
                    <ul class="list-group">
                        <li id="divVL" runat="server" class="list-group-item">VL <asp:Label ID="lblVL" runat="server" CssClass="badge" Text="0" /></li>
                        <li id="divSL" runat="server" class="list-group-item">SL <asp:Label ID="lblSL" runat="server" CssClass="badge" Text="0" /></li>
                        <li id="divML" runat="server" class="list-group-item" visible="false">ML <asp:Label ID="lblML" runat="server" CssClass="badge" Text="0" Visible="false" /></li>
                        <li id="divPL" runat="server" class="list-group-item" visible="false">PL <asp:Label ID="lblPL" runat="server" CssClass="badge" Text="0" Visible="false" /></li>
                        <li id="divSPL" runat="server" class="list-group-item" visible="false">SPL <asp:Label ID="lblSPL" runat="server" CssClass="badge" Text="0" Visible="false" /></li>
                        <li id="divEMLL" runat="server" class="list-group-item" visible="false">EMLL <asp:Label ID="lblEMLL" runat="server" CssClass="badge" Text="0" Visible="false" /></li>
                        <li id="divMCW" runat="server" class="list-group-item" visible="false">MCW <asp:Label ID="lblMCW" runat="server" CssClass="badge" Text="0" Visible="false" /></li>
                    </ul>
                </asp:Panel>
            </div>
        </div>
    </div>

    <%-- The e-mail body: rendered by the code and sent as the mail --%>
    <asp:Panel ID="panEmailMsg" runat="server">
        <div id="panelID" runat="server" style="font-family: Calibri, Arial; font-size: 11pt">
            <asp:Label ID="lblAddress" runat="server" /><br />
            <asp:Label ID="lblReminder" runat="server" /><br />
            <asp:Label ID="lblBody" runat="server" /><br />
            <asp:Label ID="lblEName" runat="server" /><br />
            <asp:Label ID="lblTransferFrom" runat="server" Text="From:" Visible="false" />
            <asp:GridView ID="grdLeaveFiled" runat="server" AutoGenerateColumns="true" CellPadding="4" BorderWidth="1" />
            <asp:Label ID="lblTransferTo" runat="server" Text="To:" Visible="false" />
            <asp:GridView ID="grdLeaveFiled2" runat="server" AutoGenerateColumns="true" CellPadding="4" BorderWidth="1" Visible="false" />
            <asp:Panel ID="panel13" runat="server">
                <div id="EmailLeaveBalance" runat="server" style="display: none">
                    <br />Remaining balances:
                    <span id="spanEmailVL" runat="server">VL: <asp:Label ID="lblEmailVL" runat="server" /></span>
                    <span id="spanEmailSL" runat="server">SL: <asp:Label ID="lblEmailSL" runat="server" /></span>
                    <span id="spanEmailML" runat="server" visible="false">ML: <asp:Label ID="lblEmailML" runat="server" Visible="false" /></span>
                    <span id="spanEmailPL" runat="server" visible="false">PL: <asp:Label ID="lblEmailPL" runat="server" Visible="false" /></span>
                    <span id="spanEmailSPL" runat="server" visible="false">SPL: <asp:Label ID="lblEmailSPL" runat="server" Visible="false" /></span>
                    <span id="spanEmailEMLL" runat="server" visible="false">EMLL: <asp:Label ID="lblEmailEMLL" runat="server" Visible="false" /></span>
                    <span id="spanEmailMCW" runat="server" visible="false">MCW: <asp:Label ID="lblEmailMCW" runat="server" Visible="false" /></span>
                </div>
            </asp:Panel>
        </div>
        <asp:Button ID="btnSend" runat="server" Text="Send" CssClass="btn btn-primary" Visible="false" />
        <asp:Button ID="btnCancelEmail" runat="server" Text="Cancel" CssClass="btn btn-default" Visible="false" />
    </asp:Panel>

    <%-- Attachment viewer --%>
    <asp:Button ID="btnShowFile" runat="server" Style="display: none" />
    <asp:Panel ID="panViewPDF" runat="server" CssClass="panel panel-default" Style="display: none; width: 80%; height: 80%">
        <div class="panel-heading"><asp:Label ID="lblFileName" runat="server" Text="Attachment" />
            <asp:LinkButton ID="btnCloseView" runat="server" CssClass="pull-right" Text="Close" /></div>
        <iframe id="frmViewFile" style="width: 100%; height: 90%; border: 0"></iframe>
    </asp:Panel>
    <ajaxToolkit:ModalPopupExtender ID="ViewPDFPopUp" runat="server" TargetControlID="btnShowFile" PopupControlID="panViewPDF" CancelControlID="btnCloseView" />

    <asp:HiddenField ID="byteImgSignature" runat="server" />
    <asp:HiddenField ID="ImgSignatureLength" runat="server" />
    <asp:HiddenField ID="StartSignature" runat="server" />
    <asp:HiddenField ID="TouchDuringSignature" runat="server" />
    <asp:HiddenField ID="EndTouchSignature" runat="server" />
    <asp:HiddenField ID="AddFile" runat="server" Value="0" />
    <asp:HiddenField ID="Status" runat="server" />

    <%-- New filing --%>
    <div class="modal fade" id="modFileLeave" tabindex="-1" data-backdrop="static">
        <div class="modal-dialog modal-lg">
            <div class="modal-content">
                <div class="modal-header"><h4 class="modal-title"><asp:Label ID="Label4" runat="server" Text="File a leave" /></h4></div>
                <div class="modal-body">
                    <div class="small">
                        Legend:
                        <span id="dvLegendVL" runat="server" visible="false"><asp:Label ID="lblLegendVL" runat="server" Text="VL - Vacation Leave" />;</span>
                        <span id="dvLegendEL" runat="server" visible="false"><asp:Label ID="lblLegendEL" runat="server" Text="EL - Emergency Leave" />;</span>
                        <span id="dvLegendEMLL" runat="server" visible="false"><asp:Label ID="lblLegendEMLL" runat="server" Text="EMLL - Emergency Leave" />;</span>
                        <span id="dvLegendNEL" runat="server" visible="false"><asp:Label ID="lblLegendNEL" runat="server" Text="NEL - Non-Emergency Leave" />;</span>
                        <span id="dvLegendSL" runat="server" visible="false"><asp:Label ID="lblLegendSL" runat="server" Text="SL - Sick Leave" />;</span>
                        <span id="dvLegendUT" runat="server" visible="false"><asp:Label ID="lblLegendUT" runat="server" Text="UT - Undertime" />;</span>
                        <span id="dvLegendML" runat="server" visible="false"><asp:Label ID="lblLegendML" runat="server" Text="ML - Maternity Leave" />;</span>
                        <span id="dvLegendPL" runat="server" visible="false"><asp:Label ID="lblLegendPL" runat="server" Text="PL - Paternity Leave" />;</span>
                        <span id="dvLegendSPL" runat="server" visible="false"><asp:Label ID="lblLegendSPL" runat="server" Text="SPL - Solo Parent Leave" />;</span>
                        <span id="dvLegendMCW" runat="server" visible="false"><asp:Label ID="lblLegendMCW" runat="server" Text="MCW - Magna Carta for Women Leave" /></span>
                    </div>
                    <div class="row">
                        <div class="col-sm-4 form-group">
                            <label>Leave type</label>
                            <asp:DropDownList ID="drpTypesOfLeaves" runat="server" CssClass="form-control" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" />
                            <span id="lblerrTypesOfLeaves" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                            <span id="lblLateFiling" runat="server" class="err" visible="false">Late filing: this leave is filed less than the required days ahead.</span>
                            <span id="lblDuplicateTypesOfLeaves" runat="server" class="err" visible="false">You already have a leave on these dates.</span>
                            <span id="lblNoRemainingBalance" runat="server" class="err" visible="false">Not enough remaining balance for this leave.</span>
                            <span id="lblInvalidMLMinDays" runat="server" class="err" visible="false">ML must cover at least 60 days.</span>
                            <span id="lblInvalidMLMaxDays" runat="server" class="err" visible="false">ML may cover at most 120 days.</span>
                            <span id="lblInvalidMCWMaxDays" runat="server" class="err" visible="false">MCW may cover at most 60 days.</span>
                            <span id="lblInvalidUTDay" runat="server" class="err" visible="false">Undertime covers one day only.</span>
                            <span id="lblInvalidEMLLDays" runat="server" class="err" visible="false">EMLL must cover exactly 98 days.</span>
                        </div>
                        <div class="col-sm-4 form-group">
                            <label>From</label>
                            <div class="input-group">
                                <asp:TextBox ID="txtDateFrom" runat="server" CssClass="form-control" placeholder="MM/DD/YYYY" AutoPostBack="true" OnTextChanged="LeaveFormInput_Changed" />
                                <span id="dtpFrom" runat="server" class="input-group-addon"><span class="fa fa-calendar"></span></span>
                            </div>
                            <asp:DropDownList ID="drpFHours" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" /> :
                            <asp:DropDownList ID="drpFMinutes" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" />
                            <span id="lblerrDateFrom" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                            <span id="lblInvalidDateFrom" runat="server" class="err" visible="false">Invalid date.</span>
                            <span id="lblWeekendDateFrom" runat="server" class="err" visible="false">The From date falls on a weekend.</span>
                            <span id="lblInvalidTimeFrom" runat="server" class="err" visible="false">Invalid time.</span>
                        </div>
                        <div class="col-sm-4 form-group">
                            <label>To</label>
                            <div class="input-group">
                                <asp:TextBox ID="txtDateTo" runat="server" CssClass="form-control" placeholder="MM/DD/YYYY" AutoPostBack="true" OnTextChanged="LeaveFormInput_Changed" />
                                <span id="dtpTo" runat="server" class="input-group-addon"><span class="fa fa-calendar"></span></span>
                            </div>
                            <asp:DropDownList ID="drpTHours" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" /> :
                            <asp:DropDownList ID="drpTMinutes" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" />
                            <span id="lblerrDateTo" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                            <span id="lblInvalidDateTo" runat="server" class="err" visible="false">The To date is before the From date.</span>
                            <span id="lblWeekendDateTo" runat="server" class="err" visible="false">The To date falls on a weekend.</span>
                            <span id="lblerrTimeTo" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                            <span id="lblInvalidTimeTo" runat="server" class="err" visible="false">Invalid time.</span>
                        </div>
                    </div>
                    <div class="row">
                        <div class="col-sm-4 form-group">
                            <label>Reason</label>
                            <asp:DropDownList ID="drpReason" runat="server" CssClass="form-control" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" />
                            <span id="lblerrReason" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                        </div>
                        <div id="dvWithLunchBreak" runat="server" class="col-sm-4 form-group" visible="false">
                            <label>Lunch break</label>
                            <asp:DropDownList ID="drpWithLunchBreak" runat="server" CssClass="form-control" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed">
                                <asp:ListItem Value="1" Text="With lunch break" />
                                <asp:ListItem Value="0" Text="Without lunch break" />
                            </asp:DropDownList>
                        </div>
                        <div id="dvElecBreakTime" runat="server" class="col-sm-4 form-group" visible="false">
                            <label>Lunch break time</label>
                            <asp:DropDownList ID="drpElecBreakTime" runat="server" CssClass="form-control" AutoPostBack="true" OnSelectedIndexChanged="LeaveFormInput_Changed" />
                            <span id="lblerrdvElecBreakTime" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                        </div>
                        <div id="dvChargeToVL" runat="server" class="col-sm-4 form-group" visible="false">
                            <div id="swtApprove" runat="server" class="checkbox">
                                <asp:CheckBox ID="chkChargeToVL" runat="server" Text="Charge to VL" AutoPostBack="true" OnCheckedChanged="LeaveFormInput_Changed" />
                            </div>
                            <span id="lblChargeToVLNoCredit" runat="server" class="err" visible="false">Nothing to charge to VL.</span>
                        </div>
                    </div>
                    <div class="row">
                        <div class="col-sm-7">
                            <div class="small"><strong>Credits</strong></div>
                            <div id="spanVL" runat="server">VL: <asp:Label ID="lblAppliedVL" runat="server" Text="0" /> applied, <asp:Label ID="lblRemainVL" runat="server" Text="0" /> remaining</div>
                            <div id="spanSL" runat="server">SL: <asp:Label ID="lblAppliedSL" runat="server" Text="0" /> applied, <asp:Label ID="lblRemainSL" runat="server" Text="0" /> remaining</div>
                            <div id="spanML" runat="server" visible="false">ML: <asp:Label ID="lblAppliedML" runat="server" Text="0" Visible="false" /> applied, <asp:Label ID="lblRemainML" runat="server" Text="0" Visible="false" /> remaining</div>
                            <div id="spanPL" runat="server" visible="false">PL: <asp:Label ID="lblAppliedPL" runat="server" Text="0" Visible="false" /> applied, <asp:Label ID="lblRemainPL" runat="server" Text="0" Visible="false" /> remaining</div>
                            <div id="spanSPL" runat="server" visible="false">SPL: <asp:Label ID="lblAppliedSPL" runat="server" Text="0" Visible="false" /> applied, <asp:Label ID="lblRemainSPL" runat="server" Text="0" Visible="false" /> remaining</div>
                            <div id="spanEMLL" runat="server" visible="false">EMLL: <asp:Label ID="lblAppliedEMLL" runat="server" Text="0" Visible="false" /> applied, <asp:Label ID="lblRemainEMLL" runat="server" Text="0" Visible="false" /> remaining</div>
                            <div id="spanMCW" runat="server" visible="false">MCW: <asp:Label ID="lblAppliedMCW" runat="server" Text="0" Visible="false" /> applied, <asp:Label ID="lblRemainMCW" runat="server" Text="0" Visible="false" /> remaining</div>
                        </div>
                        <div class="col-sm-5">
                            <div>Days charged to credits: <strong><asp:Label ID="lblLeaveConsumed" runat="server" Text="0" /></strong></div>
                            <div>Days deducted from pay: <strong><asp:Label ID="lblDeductible" runat="server" Text="0" /></strong></div>
                        </div>
                    </div>
                    <div class="form-group">
                        <label>Remarks</label>
                        <asp:TextBox ID="txtRemarks" runat="server" CssClass="form-control" MaxLength="300" />
                        <span id="lblerrEmpRemarks" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                    </div>
                    <%-- Attachments (.jpg/.pdf up to 2 MB) --%>
                    <div id="dvAttach" runat="server" class="form-group" visible="false">
                        <label>Attachments</label>
                        <asp:FileUpload ID="fleUpload" runat="server" AllowMultiple="true" accept=".jpg,.pdf" />
                        <asp:Button ID="btnFileUpload" runat="server" Text="Upload" CssClass="btn btn-default btn-xs" OnClick="btnFileUpload_Click" />
                        <asp:Label ID="lblFileUploaded" runat="server" />
                        <asp:LinkButton ID="cmdRemoveAttachment" runat="server" Text="Remove" Style="display: none" />
                        <span id="lblInvalidExtension" runat="server" class="err" visible="false">Only .jpg and .pdf files may be attached.</span>
                        <span id="lblReqFileUpload" runat="server" class="err" visible="false">Choose a file to attach.</span>
                        <span id="lblLimitFileUpload" runat="server" class="err" visible="false">The file is larger than 2 MB.</span>
                        <span id="lblUploadedFile" runat="server" class="err" visible="false">This file is already attached.</span>
                    </div>
                    <asp:Panel ID="AttchPanel" runat="server" Style="display: none">
                        <asp:GridView ID="grdLeaveDetails3" runat="server" AutoGenerateColumns="true" CssClass="table table-condensed small"
                            OnRowDataBound="Attachments_RowDataBound" OnRowDeleting="Attachments_Deleting">
                            <Columns>
                                <asp:TemplateField><ItemTemplate><a href="#" title="View"><span class="fa fa-paperclip"></span></a></ItemTemplate></asp:TemplateField>
                                <asp:TemplateField><ItemTemplate><asp:LinkButton ID="btnDeleteAttachment" runat="server" CommandName="Delete" ToolTip="Delete"><span class="fa fa-trash"></span></asp:LinkButton></ItemTemplate></asp:TemplateField>
                            </Columns>
                        </asp:GridView>
                    </asp:Panel>
                    <div class="form-group">
                        <label id="lblPanelReason" runat="server">Reason</label>
                        <textarea id="txtReason" runat="server" class="form-control" rows="2" maxlength="300"></textarea>
                        <span id="lblerrRemarks" runat="server" class="err" visible="false">REQUIRED FIELD</span>
                    </div>
                    <div class="form-group">
                        <label>Employee remarks</label>
                        <textarea id="txtEmpRemarks" runat="server" class="form-control" rows="2" maxlength="300"></textarea>
                    </div>
                    <%-- Officers and recipients --%>
                    <asp:UpdatePanel ID="uPanel" runat="server">
                        <ContentTemplate>
                            <div id="dvEmailsArea" runat="server" class="row">
                                <div class="col-sm-6 form-group">
                                    <asp:Label ID="lblOfficer1" runat="server" Text="Approving Officer" />
                                    <asp:TextBox ID="txtOfficer" runat="server" CssClass="form-control" ReadOnly="true" />
                                    <asp:Label ID="lblOfficer1Email" runat="server" Text="Email" />
                                    <asp:TextBox ID="txtSuprEmail" runat="server" CssClass="form-control" ReadOnly="true" />
                                </div>
                                <div id="divOfficer2" runat="server" class="col-sm-6 form-group">
                                    <asp:Label ID="lblOfficer2" runat="server" Text="Approving Officer" />
                                    <asp:TextBox ID="txtOfficer2" runat="server" CssClass="form-control" ReadOnly="true" />
                                    <div id="divOfficer2Email" runat="server">
                                        <asp:Label ID="lblOfficer2Email" runat="server" Text="Email" />
                                        <asp:TextBox ID="txtOfficer2Email" runat="server" CssClass="form-control" ReadOnly="true" />
                                    </div>
                                </div>
                                <div class="col-sm-12 form-group">
                                    <label>Other e-mail recipients</label>
                                    <div class="input-group">
                                        <asp:TextBox ID="txtOtherEmail" runat="server" CssClass="form-control" MaxLength="150" />
                                        <span class="input-group-btn"><asp:LinkButton ID="cmdEmails" runat="server" CssClass="btn btn-default" OnClientClick="$('#modEmailList').modal('show'); return false;" Text="Pick" /></span>
                                    </div>
                                    <span id="lblerrFileUpload" runat="server" class="err" visible="false">The attachment could not be saved.</span>
                                </div>
                            </div>
                            <div id="divStatus" runat="server" class="small">
                                <asp:Label ID="lblsubMsg" runat="server" Text="A copy of this application goes to " /><asp:Label ID="lblActiveEmailAdd" runat="server" />
                            </div>
                        </ContentTemplate>
                    </asp:UpdatePanel>
                    <%-- Signature: drawn on the pad, or a .png file --%>
                    <div id="dvSignature" runat="server" class="form-group">
                        <label>Signature</label>
                        <asp:UpdatePanel ID="uPanelUploadSignature" runat="server">
                            <ContentTemplate>
                                <asp:FileUpload ID="SignatureUploader" runat="server" accept=".png" />
                                <span id="lblOR" runat="server" class="small">or sign below</span>
                                <span id="lblInvalidSignExtension" runat="server" class="err" visible="false">The signature must be a .png file.</span>
                                <span id="lblLimitSignFileUpload" runat="server" class="err" visible="false">The signature file is larger than 2 MB.</span>
                            </ContentTemplate>
                        </asp:UpdatePanel>
                        <asp:UpdatePanel ID="uPanelSignSignature" runat="server">
                            <ContentTemplate>
                                <div id="colors_sketch" runat="server">
                                    <canvas id="sigCanvas" class="sig-canvas"></canvas>
                                    <a href="#" onclick="clearSignature(); return false;" class="small">Clear</a>
                                </div>
                                <span id="lblReqSignFileUpload" runat="server" class="err" visible="false">Please sign before submitting.</span>
                                <asp:Label ID="lblError" runat="server" CssClass="err" />
                            </ContentTemplate>
                        </asp:UpdatePanel>
                    </div>
                </div>
                <div class="modal-footer">
                    <asp:UpdatePanel ID="uPanelFooter" runat="server">
                        <ContentTemplate>
                            <asp:Button ID="btnTESTSignature" runat="server" Text="Check signature" CssClass="btn btn-default" />
                            <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="btn btn-default" />
                            <asp:Button ID="btnCancel" runat="server" Text="Cancel" CssClass="btn btn-default" />
                            <asp:Button ID="btnSubmit" runat="server" Text="Submit" CssClass="btn btn-primary" OnClientClick="return prepareSubmit();" />
                        </ContentTemplate>
                    </asp:UpdatePanel>
                </div>
            </div>
        </div>
    </div>

    <%-- Recipients picked from the officers' list --%>
    <div class="modal fade" id="modEmailList" tabindex="-1">
        <div class="modal-dialog">
            <div class="modal-content">
                <div class="modal-header"><h4 class="modal-title"><asp:Label ID="Label9" runat="server" Text="Pick recipients" /></h4></div>
                <div class="modal-body"><asp:CheckBoxList ID="chkEmailList" runat="server" /></div>
                <div class="modal-footer">
                    <asp:LinkButton ID="btnSelectEmailList" runat="server" CssClass="btn btn-primary" Text="Select" />
                    <asp:LinkButton ID="btnCancelEmailList" runat="server" CssClass="btn btn-default" OnClientClick="$('#modEmailList').modal('hide'); return false;" Text="Cancel" />
                </div>
            </div>
        </div>
    </div>

    <%-- Message box --%>
    <div class="modal fade" id="modErrMsg" tabindex="-1">
        <div class="modal-dialog">
            <div class="modal-content">
                <div class="modal-header"><h4 class="modal-title"><asp:Label ID="lblErrHeader" runat="server" Text="Message" /></h4></div>
                <div class="modal-body"><asp:Label ID="lblErrorMsg" runat="server" /></div>
                <div class="modal-footer"><asp:LinkButton ID="btnErrMsgClose" runat="server" CssClass="btn btn-default" OnClientClick="$('#modErrMsg').modal('hide'); return false;" Text="Close" /></div>
            </div>
        </div>
    </div>

    <%-- Details of a filed leave --%>
    <div class="modal fade" id="modDetailsFiledLeave" tabindex="-1">
        <div class="modal-dialog modal-lg">
            <div class="modal-content">
                <div class="modal-header">
                    <h4 class="modal-title">Filed leave <small><asp:Label ID="lblDateFiled" runat="server" /></small></h4>
                    Status: <asp:Label ID="lblFiledStatus" runat="server" />
                </div>
                <div class="modal-body">
                    <div class="row">
                        <div class="col-sm-3 form-group"><label>From</label><asp:TextBox ID="txtFiledDateFrom" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        <div class="col-sm-3 form-group"><label>To</label><asp:TextBox ID="txtFiledDateTo" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        <div class="col-sm-3 form-group"><label>Time</label><asp:TextBox ID="txtFiledTime" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        <div class="col-sm-3 form-group"><label>Authorization</label><asp:TextBox ID="txtFiledAuthorize" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                    </div>
                    <div class="row">
                        <div class="col-sm-3 form-group"><label>Leave type</label><asp:TextBox ID="txtFiledLeaveType" runat="server" CssClass="form-control" ReadOnly="true" />
                            <span id="lblerrTransferNEL" runat="server" class="err" visible="false">This leave can no longer be modified (late filing).</span>
                            <span id="lblerrTransferVL" runat="server" class="err" visible="false">This VL can no longer be modified (late filing).</span>
                            <span id="lblerrTransferLeaveDate" runat="server" class="err" visible="false">Invalid leave date.</span>
                        </div>
                        <div class="col-sm-3 form-group"><label>Days</label><asp:TextBox ID="txtFiledDays" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        <div id="dvFiledChargeToVL" runat="server" class="col-sm-3 form-group"><label>Charge to VL</label><asp:TextBox ID="txtChargeToVL" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        <div class="col-sm-3 form-group"><label>Reason</label><asp:TextBox ID="txtFiledReason" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                    </div>
                    <div class="row">
                        <div class="col-sm-12 form-group"><label>Employee remarks</label><asp:TextBox ID="txtFiledEmployee" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        <div id="dvRemarksIO" runat="server">
                            <div id="dvfileSupervisor" runat="server" class="col-sm-12 form-group"><label>Supervisor remarks</label><asp:TextBox ID="txtFiledSupervisor" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        </div>
                        <div id="dvRemarksManager" runat="server" class="col-sm-12 form-group"><label>Manager remarks</label><asp:TextBox ID="txtFiledManager" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                    </div>
                    <div id="dvattachments" runat="server" style="display: none">
                        <label>Attachments</label>
                        <asp:Panel ID="Panel3" runat="server">
                            <asp:GridView ID="grdDetailsFiledLeave2" runat="server" AutoGenerateColumns="true" CssClass="table table-condensed small"
                                OnRowDataBound="Attachments_RowDataBound" OnRowDeleting="Attachments_Deleting" OnRowCommand="grdDetailsFiledLeave2_RowCommand">
                                <Columns>
                                    <asp:TemplateField><ItemTemplate><a href="#" title="Open"><span class="fa fa-paperclip"></span></a> <asp:LinkButton ID="btnViewAttachment" runat="server" CommandName="Viewing" ToolTip="View" OnClientClick="event.stopPropagation();"><span class="fa fa-eye"></span></asp:LinkButton></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField><ItemTemplate><asp:LinkButton ID="btnDeleteFiledAttachment" runat="server" CommandName="Delete" ToolTip="Delete"><span class="fa fa-trash"></span></asp:LinkButton></ItemTemplate></asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </asp:Panel>
                    </div>
                    <div class="row">
                        <div id="dvFillerSignatures" runat="server" class="col-sm-4" visible="false"><asp:Image ID="ImgSignatureFiller" runat="server" Height="60" /><br /><asp:Label ID="lblFillerSignatures" runat="server" /><br /><small>Filed by</small></div>
                        <div id="dvEndorserSignatures" runat="server" class="col-sm-4" visible="false"><asp:Image ID="ImgSignatureEndorsed" runat="server" Height="60" /><br /><asp:Label ID="lblEndorserSignatures" runat="server" /><br /><small>Endorsed by</small></div>
                        <div id="dvApprovedSignatures" runat="server" class="col-sm-4" visible="false"><asp:Image ID="ImgSignatureApproved" runat="server" Height="60" /><br /><asp:Label ID="lblApproverSignatures" runat="server" /><br /><small>Approved by</small></div>
                    </div>
                </div>
                <div class="modal-footer">
                    <span id="lblerrCancellation" runat="server" class="err" visible="false">The cut-off for cancelling this leave has passed.</span>
                    <asp:LinkButton ID="LinkModify" runat="server" CssClass="btn btn-default" Text="Modify" />
                    <asp:LinkButton ID="LinkCancel" runat="server" CssClass="btn btn-danger" Text="Cancel leave" />
                    <asp:LinkButton ID="LinkButton2" runat="server" CssClass="btn btn-default" OnClientClick="$('#modDetailsFiledLeave').modal('hide'); return false;" Text="Close" />
                </div>
            </div>
        </div>
    </div>

    <%-- Cancel a filed leave --%>
    <div class="modal fade" id="modalCancel" tabindex="-1">
        <div class="modal-dialog">
            <div class="modal-content">
                <div class="modal-body">
                    <asp:Label ID="lblCancelMsg" runat="server" Text="Cancel selected leave?" />
                    <asp:TextBox ID="txtCancelRemarks" runat="server" CssClass="form-control" TextMode="MultiLine" MaxLength="300" />
                    <span id="lblCancelRemarks" runat="server" class="err" visible="false">Please enter the reason for cancelling.</span>
                </div>
                <div class="modal-footer">
                    <asp:Button ID="btnCancelLeave" runat="server" CssClass="btn btn-danger" Text="Cancel leave" />
                    <asp:Button ID="btnClose" runat="server" CssClass="btn btn-default" Text="Close" />
                </div>
            </div>
        </div>
    </div>

    <%-- Delete confirmation --%>
    <div class="modal fade" id="modalDelete" tabindex="-1">
        <div class="modal-dialog">
            <div class="modal-content">
                <div class="modal-body"><asp:Label ID="lblDeleteMsg" runat="server" Text="Delete?" /></div>
                <div class="modal-footer">
                    <asp:LinkButton ID="btnConfirmDelete" runat="server" CssClass="btn btn-danger" Text="Yes" />
                    <asp:LinkButton ID="btnCancelDelete" runat="server" CssClass="btn btn-default" Text="No" />
                </div>
            </div>
        </div>
    </div>

    <%-- Existing leave on the dates --%>
    <div class="modal fade" id="modDuplicateLeave" tabindex="-1">
        <div class="modal-dialog">
            <div class="modal-content">
                <div class="modal-header"><h4 class="modal-title"><asp:Label ID="lblDupHeader" runat="server" Text="Existing leave" /></h4></div>
                <div class="modal-body">
                    <asp:Label ID="lblDupMsg" runat="server" />
                    <asp:Panel ID="pnlDupLeave" runat="server">
                        <asp:GridView ID="grdDupLeave" runat="server" AutoGenerateColumns="true" AllowPaging="true" PageSize="10" CssClass="table table-condensed"
                            OnPageIndexChanging="grdDupLeave_PageIndexChanging" />
                    </asp:Panel>
                </div>
                <div class="modal-footer"><asp:LinkButton ID="btnDupClose" runat="server" CssClass="btn btn-default" OnClientClick="$('#modDuplicateLeave').modal('hide'); return false;" Text="Close" /></div>
            </div>
        </div>
    </div>
</form>
</body>
</html>
