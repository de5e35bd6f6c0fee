<%@ Page AutoEventWireup="false" Codebehind="frmcode.aspx.vb" Inherits="EasyColl.frmcode" %>
<html>
<head><title>Serial key</title><link rel="stylesheet" href="../styles.css"></head>
<body>
<p><a href="userlist.aspx">Pending users</a> | <a href="authenticated.aspx">Authenticated users</a> | <a href="blockedusers.aspx">Blocked users</a> | <a href="createworkspace.aspx">Create workspace</a> | <a href="listworkspace.aspx">Workspaces</a> | <a href="userlog.aspx">User log</a> | <a href="frmcode.aspx">Serial key</a> | <a href="logoutadmin.aspx">Logout</a></p>
<form id="frmpass" method="post" runat="server">
<h3>Serial key</h3>
<table cellpadding="4">
  <tr><td>Serial key</td><td><asp:TextBox id="txtserial" runat="server" Columns="40"></asp:TextBox></td></tr>
  <tr><td></td><td><asp:Button id="btnsubmit" runat="server" Text="Save"></asp:Button></td></tr>
</table>
<asp:Label id="lblmsg" runat="server"></asp:Label>
<p><asp:LinkButton id="lnkbuy" runat="server">Buy a serial key</asp:LinkButton></p>
</form>
</body>
</html>
