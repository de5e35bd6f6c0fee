<%@ Page AutoEventWireup="false" Codebehind="userlog.aspx.vb" Inherits="EasyColl.viewlog" %>
<html>
<head><title>User log</title><link rel="stylesheet" href="../styles.css"></head>
<body>
<p><a href="userlist.aspx">Pending users</a> | <a href="authenticated.aspx">Authenticated users</a> | <a href="blockedusers.aspx">Blocked users</a> | <a href="createworkspace.aspx">Create workspace</a> | <a href="listworkspace.aspx">Workspaces</a> | <a href="userlog.aspx">User log</a> | <a href="frmcode.aspx">Serial key</a> | <a href="logoutadmin.aspx">Logout</a></p>
<form id="frmusers" method="post" runat="server">
<h3>User log</h3>
<p>User <asp:DropDownList id="cmbUsers" runat="server" AutoPostBack="true"></asp:DropDownList></p>
<asp:Table id="tblusers" runat="server" CellPadding="4" Width="100%"><asp:TableHeaderRow><asp:TableHeaderCell>User</asp:TableHeaderCell><asp:TableHeaderCell>E-mail</asp:TableHeaderCell><asp:TableHeaderCell>Login time</asp:TableHeaderCell><asp:TableHeaderCell>Workspace</asp:TableHeaderCell></asp:TableHeaderRow></asp:Table>
</form>
</body>
</html>
