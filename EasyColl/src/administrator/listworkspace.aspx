<%@ Page AutoEventWireup="false" Codebehind="listworkspace.aspx.vb" Inherits="EasyColl.ListWorkSpace" %>
<html>
<head><title>Workspaces</title><link rel="stylesheet" href="../styles.css"></head>
<body>
<p><a href="userlist.aspx">Pending users</a> | <a href="authenticated.aspx">Authenticated users</a> | <a href="blockedusers.aspx">Blocked users</a> | <a href="createworkspace.aspx">Create workspace</a> | <a href="listworkspace.aspx">Workspaces</a> | <a href="userlog.aspx">User log</a> | <a href="frmcode.aspx">Serial key</a> | <a href="logoutadmin.aspx">Logout</a></p>
<form id="frmws" method="post" runat="server">
<h3>Workspaces</h3>
<asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label>
<asp:Table id="dgws" runat="server" CellPadding="4" Width="100%"><asp:TableHeaderRow><asp:TableHeaderCell></asp:TableHeaderCell><asp:TableHeaderCell>Name</asp:TableHeaderCell><asp:TableHeaderCell>Description</asp:TableHeaderCell><asp:TableHeaderCell></asp:TableHeaderCell></asp:TableHeaderRow></asp:Table>
<asp:Button id="btndel" runat="server" Text="Delete" Visible="false"></asp:Button>
</form>
</body>
</html>
