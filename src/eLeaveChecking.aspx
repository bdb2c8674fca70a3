<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="eLeaveChecking.aspx.vb" Inherits="eLeaveChecking" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eLeave - HR Checking</title>
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <link href="node_modules/bootstrap/dist/css/bootstrap.min.css" rel="stylesheet" />
    <link href="node_modules/font-awesome/css/font-awesome.min.css" rel="stylesheet" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/bootstrap/dist/js/bootstrap.min.js"></script>
    <script src="node_modules/sweetalert2/dist/sweetalert2.all.min.js"></script>
    <script src="js/site.js"></script>
    <style>
        .tcell-center { text-align: center; }
        #grdLeave tr:hover td { background: #f5f5f5; }
        .filters .form-group { margin-right: 8px; }
        .sig img { max-height: 80px; display: block; }
    </style>
</head>
<body>
    <form id="form" runat="server">
        <ajaxToolkit:ToolkitScriptManager ID="ToolkitScriptManager1" runat="server" />

        <nav class="navbar navbar-default">
            <div class="container-fluid">
                <div class="navbar-header">
                    <span class="navbar-brand">eLeave</span>
                    <span id="WelcomeNote" runat="server" class="navbar-text">Welcome, <asp:Label ID="lblEmpName" runat="server" /></span>
                </div>
                <!-- desktop menu -->
                <ul class="nav navbar-nav hidden-xs">
                    <li id="li_home" runat="server"><a id="a_Home" runat="server" href="eLeaveFiling.aspx">Home</a></li>
                    <li id="li_myprofile" runat="server" class="dropdown">
                        <a id="a_Profile" runat="server" href="#" class="dropdown-toggle" data-toggle="dropdown">My Leaves <b class="caret"></b></a>
                        <ul class="dropdown-menu">
                            <li><asp:LinkButton ID="btnLeave" runat="server" Text="Leave Filing" /></li>
                            <li><asp:LinkButton ID="btnamend" runat="server" Text="Leave Amendment" /></li>
                            <li><asp:LinkButton ID="btnChangePass" runat="server" Text="Change Password" OnClientClick="return false;" /></li>
                        </ul>
                    </li>
                    <li id="li_approve" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnForApproval" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;" />
                        <asp:Label ID="lblOfficerMainNotif" runat="server" CssClass="badge" Visible="false" />
                        <ul class="dropdown-menu">
                            <li id="leaveapps" runat="server" class="dropdown-header">Leave Applications</li>
                            <li><asp:LinkButton ID="btnApproveLeave" runat="server">For Approval
                                <span id="divOfficer1Notif" runat="server" class="badge"><i id="glpOfficer1Notif" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer1Notif" runat="server" /></span></asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnApproveAmendment" runat="server">Amendments
                                <span id="divOfficer1Notif_Amend" runat="server" class="badge"><i id="glpOfficer1Notif_Amend" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer1Notif_Amend" runat="server" /></span></asp:LinkButton></li>
                            <li id="leaveappsdivider" runat="server" class="divider"></li>
                            <li id="leaveendorse" runat="server" class="dropdown-header">Endorsements</li>
                            <li><asp:LinkButton ID="btnApproveEndorsed" runat="server">For Endorsement
                                <span id="divOfficer2Notif" runat="server" class="badge"><i id="glpOfficer2Notif" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer2Notif" runat="server" /></span></asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnApproveEndorsedAmend" runat="server">Endorsed Amendments
                                <span id="divOfficer2Notif_Amend" runat="server" class="badge"><i id="glpOfficer2Notif_Amend" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblOfficer2Notif_Amend" runat="server" /></span></asp:LinkButton></li>
                            <li id="leaveendorsedivider" runat="server" class="divider"></li>
                        </ul>
                    </li>
                    <li id="li_check" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnForChecking" runat="server" ToolTip="Leaves for checking" Style="display:inline-block">HR Checking</asp:LinkButton>
                        <asp:Label ID="lblHRMainNotif" runat="server" CssClass="badge" Visible="false" />
                        <a href="#" class="dropdown-toggle" data-toggle="dropdown" style="display:inline-block"><b class="caret"></b></a>
                        <ul class="dropdown-menu">
                            <li><asp:LinkButton ID="btnChecking" runat="server">Filed Leaves
                                <span id="divHRNotif" runat="server" class="badge"><i id="glpHRNotif" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblHRNotif" runat="server" /></span></asp:LinkButton></li>
                            <li><asp:LinkButton ID="btnCheckamend" runat="server">Amendments
                                <span id="divHRNotif_Amend" runat="server" class="badge"><i id="glpHRNotif_Amend" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblHRNotif_Amend" runat="server" /></span></asp:LinkButton></li>
                        </ul>
                    </li>
                    <li id="li_reports" runat="server"><asp:LinkButton ID="btnReports" runat="server" Text="Reports" OnClientClick="window.location='Leave_History.aspx'; return false;" /></li>
                    <li id="li_Maintenance" runat="server" class="dropdown">
                        <asp:LinkButton ID="btnMaintenance" runat="server" CssClass="dropdown-toggle" data-toggle="dropdown" OnClientClick="return false;">Maintenance <b class="caret"></b></asp:LinkButton>
                        <ul class="dropdown-menu">
                            <li><asp:LinkButton ID="btnEMLL" runat="server" Text="EMLL" /></li>
                            <li><asp:LinkButton ID="btnLeaveSetting" runat="server" Text="Leave Settings" /></li>
                            <li><asp:LinkButton ID="btnOpenCancellation" runat="server" Text="Open Cancellation" OnClick="btnOpenCancellation_Click" /></li>
                        </ul>
                    </li>
                    <li><asp:LinkButton ID="btnLogoff" runat="server" Text="Log off" /></li>
                </ul>
                <!-- mobile menu -->
                <ul class="nav navbar-nav visible-xs">
                    <li><a id="li_homeMobi" runat="server" href="eLeaveFiling.aspx">Home</a></li>
                    <li id="li_myprofileMobi" runat="server"><a href="eLeaveFiling.aspx">My Leaves</a></li>
                    <li id="btnForApprovalMobi" runat="server">
                        <span class="navbar-text">Approvals <asp:Label ID="lblOfficerMainNotifMobi" runat="server" CssClass="badge" /></span>
                    </li>
                    <li><asp:LinkButton ID="btnApproveLeaveMobi" runat="server" OnClick="btnApproveLeave_Click">For Approval
                        <span id="divOfficer1NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer1NotifMobi" runat="server" /></span></asp:LinkButton></li>
                    <li><asp:LinkButton ID="btnApproveEndorsedMobi" runat="server" OnClick="btnApproveEndorsed_Click">For Endorsement
                        <span id="divOfficer2NotifMobi" runat="server" class="badge"><asp:Label ID="lblOfficer2NotifMobi" runat="server" /></span></asp:LinkButton></li>
                    <li id="btnForCheckingMobi" runat="server">
                        <span class="navbar-text">HR Checking <asp:Label ID="lblHRMainNotifMobi" runat="server" CssClass="badge" /></span>
                    </li>
                    <li><asp:LinkButton ID="btnCheckingMobi" runat="server" OnClick="btnChecking_Click">Filed Leaves
                        <span id="divHRNotifMobi" runat="server" class="badge"><i id="glpHRNotifMobi" runat="server" class="fa fa-bell"></i> <asp:Label ID="lblHRNotifMobi" runat="server" /></span></asp:LinkButton></li>
                    <li id="btnReportsMobi" runat="server"><a href="Leave_History.aspx">Reports</a></li>
                    <li id="btnForMaintenance" runat="server"><span class="navbar-text">Maintenance</span></li>
                    <li><asp:LinkButton ID="btnMobiEMLL" runat="server" Text="EMLL" OnClick="btnEMLL_Click" /></li>
                    <li><asp:LinkButton ID="btnMobiLeaveSetting" runat="server" Text="Leave Settings" OnClick="btnLeaveSetting_Click" /></li>
                    <li><asp:LinkButton ID="btnMobiOpenCancellation" runat="server" Text="Open Cancellation" OnClick="btnOpenCancellation_Click" /></li>
                    <li><asp:LinkButton ID="btnLogoffMobi" runat="server" Text="Log off" OnClick="btnLogoff_Click" /></li>
                </ul>
            </div>
        </nav>

        <asp:Panel ID="panel" runat="server" CssClass="container-fluid">
            <h4>Filed Leaves for HR Checking</h4>
            <div class="form-inline filters">
                <div class="form-group"><label>Employee</label>
                    <asp:DropDownList ID="cmbEmployees" runat="server" CssClass="form-control input-sm" AppendDataBoundItems="true"><asp:ListItem Value="">(all)</asp:ListItem></asp:DropDownList></div>
                <div class="form-group"><label>Leave type</label>
                    <asp:DropDownList ID="cmbLeaveType" runat="server" CssClass="form-control input-sm" AppendDataBoundItems="true"><asp:ListItem Value="">(all)</asp:ListItem></asp:DropDownList></div>
                <div class="form-group"><label>Authorization</label>
                    <asp:DropDownList ID="cmbAuthorization" runat="server" CssClass="form-control input-sm">
                        <asp:ListItem Value="">(all)</asp:ListItem>
                        <asp:ListItem Value="Pending">Pending</asp:ListItem>
                        <asp:ListItem Value="Approved">Approved</asp:ListItem>
                        <asp:ListItem Value="Disapproved">Disapproved</asp:ListItem>
                    </asp:DropDownList></div>
                <div class="form-group"><label title="blank: not yet checked">HR status</label>
                    <asp:DropDownList ID="cmbStatus" runat="server" CssClass="form-control input-sm" /></div>
                <div class="form-group"><label>Company</label>
                    <asp:DropDownList ID="cmbSubsidiary" runat="server" CssClass="form-control input-sm" AppendDataBoundItems="true"><asp:ListItem Value="">(all)</asp:ListItem></asp:DropDownList></div>
                <div class="form-group"><asp:Label ID="Label12" runat="server" Text="From" AssociatedControlID="txtFrom" />
                    <asp:TextBox ID="txtFrom" runat="server" CssClass="form-control input-sm" placeholder="MM/dd/yyyy" Width="110px" /></div>
                <div class="form-group"><asp:Label ID="Label1" runat="server" Text="To" AssociatedControlID="txtTo" />
                    <asp:TextBox ID="txtTo" runat="server" CssClass="form-control input-sm" placeholder="MM/dd/yyyy" Width="110px" /></div>
                <div class="form-group"><label>Rows</label>
                    <asp:DropDownList ID="drpPageSize" runat="server" CssClass="form-control input-sm">
                        <asp:ListItem>10</asp:ListItem>
                        <asp:ListItem>20</asp:ListItem>
                        <asp:ListItem>50</asp:ListItem>
                        <asp:ListItem>100</asp:ListItem>
                    </asp:DropDownList></div>
                <asp:LinkButton ID="cmdFilters" runat="server" CssClass="btn btn-primary btn-sm"><span class="fa fa-filter"></span> Filter</asp:LinkButton>
                <asp:Button ID="btnFilterUnchecked" runat="server" Text="Unchecked" CssClass="btn btn-default btn-sm" />
                <asp:Button ID="btnFilterCancelled" runat="server" Text="Cancelled" CssClass="btn btn-default btn-sm" />
                <asp:Button ID="btnUnfilter" runat="server" Text="Unfilter" CssClass="btn btn-default btn-sm" />
            </div>
            <asp:Panel ID="panBulletin" runat="server" CssClass="table-responsive" style="margin-top:10px">
                <%-- cells in the order the code reads them: 0 icon, 1-5 shown, 6-28 hidden (sp_Leave_HRChecking's columns);
                     the date's Select link registers each row's Select$n, which the row click posts --%>
                <asp:GridView ID="grdLeave" runat="server" AutoGenerateColumns="false" AllowPaging="true"
                    CssClass="table table-condensed table-bordered" GridLines="None" EmptyDataText="No filed leaves match the filters.">
                    <Columns>
                        <asp:TemplateField><ItemTemplate></ItemTemplate></asp:TemplateField>
                        <asp:ButtonField CommandName="Select" DataTextField="DATE FILED" HeaderText="DATE FILED" />
                        <asp:BoundField DataField="EMPLOYEE" HeaderText="EMPLOYEE" />
                        <asp:BoundField DataField="DAYS" HeaderText="DAYS" />
                        <asp:BoundField DataField="DEDUCTION" HeaderText="DEDUCTION" />
                        <asp:BoundField DataField="STATUS" HeaderText="STATUS" />
                        <asp:BoundField DataField="DateFiled" HeaderText="DateFiled" />
                        <asp:BoundField DataField="EmpCode" HeaderText="EmpCode" />
                        <asp:BoundField DataField="EmpFullName" HeaderText="EmpFullName" />
                        <asp:BoundField DataField="Late" HeaderText="Late" />
                        <asp:BoundField DataField="NoOfDays" HeaderText="NoOfDays" />
                        <asp:BoundField DataField="DaysDeductible" HeaderText="DaysDeductible" />
                        <asp:BoundField DataField="Auth" HeaderText="Auth" />
                        <asp:BoundField DataField="Dedn" HeaderText="Dedn" />
                        <asp:BoundField DataField="Sent" HeaderText="Sent" />
                        <asp:BoundField DataField="Cancelled" HeaderText="Cancelled" />
                        <asp:BoundField DataField="CP" HeaderText="CP" />
                        <asp:BoundField DataField="RowID" HeaderText="RowID" />
                        <asp:BoundField DataField="OfficerCode" HeaderText="OfficerCode" />
                        <asp:BoundField DataField="ApprovingOfficer" HeaderText="ApprovingOfficer" />
                        <asp:BoundField DataField="Approve" HeaderText="Approve" />
                        <asp:BoundField DataField="Approve2" HeaderText="Approve2" />
                        <asp:BoundField DataField="Officer2" HeaderText="Officer2" />
                        <asp:BoundField DataField="Authorize" HeaderText="Authorize" />
                        <asp:BoundField DataField="HRStatus" HeaderText="HRStatus" />
                        <asp:BoundField DataField="HRStatusCode" HeaderText="HRStatusCode" />
                        <asp:BoundField DataField="LeaveCode" HeaderText="LeaveCode" />
                        <asp:BoundField DataField="CompCode" HeaderText="CompCode" />
                        <asp:BoundField DataField="Biocode" HeaderText="Biocode" />
                    </Columns>
                    <PagerStyle CssClass="text-center" />
                </asp:GridView>
            </asp:Panel>
        </asp:Panel>

        <!-- details of the clicked leave -->
        <div class="modal fade" id="modDetailsFiledLeave" tabindex="-1" role="dialog">
            <div class="modal-dialog modal-lg" role="document">
                <div class="modal-content">
                    <div class="modal-header">
                        <button type="button" class="close" data-dismiss="modal">&times;</button>
                        <h4 class="modal-title">Leave Details <small><asp:Label ID="lblDateFiled" runat="server" /></small></h4>
                    </div>
                    <div class="modal-body">
                        <div class="row">
                            <div class="col-md-12">
                                <asp:Label ID="Label2" runat="server" Text="Remaining credits" Font-Bold="true" />
                                <asp:GridView ID="grdRemainingBalance" runat="server" AutoGenerateColumns="true" CssClass="table table-condensed table-bordered" />
                                <span id="lblNoRemainingBalance" runat="server" class="text-danger" visible="false">No remaining balance.</span>
                            </div>
                        </div>
                        <div class="row">
                            <div class="col-md-4"><span id="Label3" runat="server"><b>Type of leave</b></span>
                                <asp:TextBox ID="txtFiledLeaveType" runat="server" CssClass="form-control" ReadOnly="true" />
                                <span id="lblerrTypesOfLeaves" runat="server" class="text-danger" visible="false">Invalid leave type.</span></div>
                            <div class="col-md-4"><b>From</b><asp:TextBox ID="txtFiledDateFrom" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                            <div class="col-md-4"><b>To</b><asp:TextBox ID="txtFiledDateTo" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        </div>
                        <div class="row">
                            <div class="col-md-4"><b>Days</b><asp:TextBox ID="txtFiledDays" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                            <div class="col-md-4"><b>Time</b><asp:TextBox ID="txtFiledTime" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                            <div id="dvFiledChargeToVL" runat="server" class="col-md-4"><b>Charge to VL</b><asp:TextBox ID="txtChargeToVL" runat="server" CssClass="form-control" ReadOnly="true" /></div>
                        </div>
                        <div class="row">
                            <div class="col-md-6"><b>Reason</b><asp:TextBox ID="txtFiledReason" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="2" ReadOnly="true" /></div>
                            <div class="col-md-6"><b>Employee remarks</b><asp:TextBox ID="txtFiledEmployee" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="2" ReadOnly="true" /></div>
                        </div>
                        <div class="row">
                            <div id="dvFiledAuthorized" runat="server" class="col-md-12">
                                <div class="row">
                                    <div class="col-md-6"><asp:Label ID="lblFiledAuthorize2" runat="server" Text="Supervisor's authorization" Font-Bold="true" />
                                        <asp:DropDownList ID="drpfiledAuthorize2" runat="server" CssClass="form-control">
                                            <asp:ListItem>Pending</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Disapproved</asp:ListItem>
                                        </asp:DropDownList></div>
                                    <div class="col-md-6"><asp:Label ID="Label4" runat="server" Text="Authorization" Font-Bold="true" />
                                        <asp:DropDownList ID="drpfiledAuthorize" runat="server" CssClass="form-control">
                                            <asp:ListItem>Pending</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Disapproved</asp:ListItem>
                                        </asp:DropDownList></div>
                                </div>
                            </div>
                        </div>
                        <div class="row">
                            <div id="dvfileSupervisor" runat="server" class="col-md-6"><span id="lblSupRemarks" runat="server"><b>Supervisor remarks</b></span>
                                <asp:TextBox ID="txtFiledSupervisor" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="2" ReadOnly="true" /></div>
                            <div class="col-md-6"><span id="lblMgrRemarks" runat="server"><b>Manager remarks</b></span>
                                <asp:TextBox ID="txtFiledManager" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="2" ReadOnly="true" /></div>
                        </div>
                        <div id="dvattachments" runat="server" style="display:none">
                            <b>Attachments</b> <small>(click to open)</small>
                            <asp:Panel ID="Panel1" runat="server">
                                <asp:GridView ID="grdLeaveDetails3" runat="server" AutoGenerateColumns="true" OnRowDataBound="Attachments_RowDataBound"
                                    CssClass="table table-condensed table-bordered">
                                    <Columns>
                                        <asp:TemplateField><ItemTemplate><a href="#" title="Open the file"><span class="fa fa-paperclip"></span> Open</a></ItemTemplate></asp:TemplateField>
                                    </Columns>
                                </asp:GridView>
                            </asp:Panel>
                        </div>
                        <div class="row sig">
                            <div id="dvFillerSignatures" runat="server" class="col-md-4" visible="false"><b>Filed by</b>
                                <asp:Image ID="ImgSignatureFiller" runat="server" Visible="false" /><asp:Label ID="lblFillerSignatures" runat="server" Visible="false" /></div>
                            <div id="dvEndorserSignatures" runat="server" class="col-md-4" visible="false"><b>Endorsed by</b>
                                <asp:Image ID="ImgSignatureEndorsed" runat="server" Visible="false" /><asp:Label ID="lblEndorserSignatures" runat="server" Visible="false" /></div>
                            <div id="dvApprovedSignatures" runat="server" class="col-md-4" visible="false"><b>Approved by</b>
                                <asp:Image ID="ImgSignatureApproved" runat="server" Visible="false" /><asp:Label ID="lblApproverSignatures" runat="server" Visible="false" /></div>
                        </div>
                        <hr />
                        <div class="row">
                            <div class="col-md-4"><b>HR status</b>
                                <asp:DropDownList ID="cmbHRStatus" runat="server" CssClass="form-control" />
                                <asp:Label ID="lblHRStatus" runat="server" Text="Processed" CssClass="form-control-static label label-default" Visible="false" />
                                <span id="lblerrHRStatus" runat="server" class="text-danger" visible="false">Please select a status.</span></div>
                            <div class="col-md-8"><b>HR remarks</b>
                                <asp:TextBox ID="txtHRRemarks" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="2" />
                                <span id="lblerrHRRemarks" runat="server" class="text-danger" visible="false">Please enter your remarks.</span></div>
                        </div>
                        <div id="dvMsg" runat="server" class="text-danger"><asp:Label ID="lblMsg" runat="server" Visible="false" /></div>
                    </div>
                    <div class="modal-footer">
                        <asp:Button ID="btnProceed" runat="server" Text="Proceed" CssClass="btn btn-primary" />
                        <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="btn btn-default" data-dismiss="modal" OnClientClick="return false;" />
                    </div>
                </div>
            </div>
        </div>

        <!-- the e-mail body (rendered into the dispute mails); panel13 is the popup that keeps it hidden here -->
        <asp:Button ID="btnConfirmMsg" runat="server" Text="Mail preview" Style="display:none" />
        <ajaxToolkit:ModalPopupExtender ID="EmailMsgPopup" runat="server" TargetControlID="btnConfirmMsg" PopupControlID="panel13" />
        <asp:Panel ID="panel13" runat="server" BackColor="White">
            <asp:Panel ID="panEmailMsg" runat="server">
                <div id="panelID" runat="server">
                    <p><asp:Label ID="lblAddress" runat="server" /></p>
                    <p><asp:Label ID="lblBody" runat="server" /></p>
                    <asp:GridView ID="grdLeaveApprove" runat="server" AutoGenerateColumns="true" style="display:none" CellPadding="4" BorderWidth="1" />
                    <p><asp:Label ID="lblSecondParagraph" runat="server" /></p>
                </div>
            </asp:Panel>
        </asp:Panel>

        <!-- file viewer -->
        <asp:Button ID="btnShowFile" runat="server" Text="View file" Style="display:none" />
        <ajaxToolkit:ModalPopupExtender ID="ViewPDFPopUp" runat="server" TargetControlID="btnShowFile" PopupControlID="panViewPDF" CancelControlID="btnCloseView" />
        <asp:Panel ID="panViewPDF" runat="server" BackColor="White" CssClass="panel panel-default">
            <div class="panel-heading"><asp:Label ID="lblFileName" runat="server" />
                <asp:LinkButton ID="btnCloseView" runat="server" CssClass="close" Text="&times;" /></div>
        </asp:Panel>
    </form>
</body>
</html>
