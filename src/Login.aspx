<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Login.aspx.vb" Inherits="Login" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>eLeave - Log in</title>
    <link href="node_modules/bootstrap/dist/css/bootstrap.min.css" rel="stylesheet" />
</head>
<body>
    <form id="form1" runat="server" class="container" style="max-width: 360px; margin-top: 80px">
        <h3>eLeave</h3>
        <p><asp:Label ID="lblMessage" runat="server" CssClass="text-danger" /></p>
        <div class="form-group">
            <label for="txtBiocode">Biocode</label>
            <asp:TextBox ID="txtBiocode" runat="server" CssClass="form-control" MaxLength="5" />
        </div>
        <div class="form-group">
            <label for="txtPassword">Password</label>
            <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" CssClass="form-control" />
        </div>
        <asp:Button ID="btnLogin" runat="server" Text="Log in" CssClass="btn btn-primary" />
    </form>
</body>
</html>
