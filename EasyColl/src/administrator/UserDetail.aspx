<%@ Page AutoEventWireup="false" Codebehind="UserDetail.aspx.vb" Inherits="EasyColl.UserDetail" %>
<html>
<head><title>User detail</title><link rel="stylesheet" href="../styles.css"></head>
<body>
<p><a href="userlist.aspx">Pending users</a> | <a href="authenticated.aspx">Authenticated users</a> | <a href="blockedusers.aspx">Blocked users</a> | <a href="createworkspace.aspx">Create workspace</a> | <a href="listworkspace.aspx">Workspaces</a> | <a href="userlog.aspx">User log</a> | <a href="frmcode.aspx">Serial key</a> | <a href="logoutadmin.aspx">Logout</a></p>
<form id="frmuserprofile" method="post" runat="server">
<h3>User detail</h3>
<table cellpadding="4">
  <tr><td>First name</td><td><input id="txtfname" type="text" runat="server"></td></tr>
  <tr><td>Last name</td><td><input id="txtlname" type="text" runat="server"></td></tr>
  <tr><td>E-mail</td><td><input id="txtemail" type="text" runat="server"></td></tr>
  <tr><td>Workspaces</td><td><select id="selworkspace" multiple size="5" runat="server"></select></td></tr>
</table>
<asp:Table id="tblper" runat="server" CellPadding="4">
  <asp:TableRow><asp:TableHeaderCell ColumnSpan="2">Permissions</asp:TableHeaderCell></asp:TableRow>
  <asp:TableRow>
    <asp:TableCell><input id="chkcf" type="checkbox" value="2" runat="server"> Create folder</asp:TableCell>
    <asp:TableCell><input id="chkmf" type="checkbox" value="3" runat="server"> E-mail file</asp:TableCell>
  </asp:TableRow>
  <asp:TableRow>
    <asp:TableCell><input id="chkdf" type="checkbox" value="4" runat="server"> Delete folder</asp:TableCell>
    <asp:TableCell><input id="chkuf" type="checkbox" value="5" runat="server"> Upload file</asp:TableCell>
  </asp:TableRow>
  <asp:TableRow>
    <asp:TableCell><input id="chkdfl" type="checkbox" value="6" runat="server"> Delete file</asp:TableCell>
    <asp:TableCell><input id="chkcw" type="checkbox" value="7" runat="server"> Create task</asp:TableCell>
  </asp:TableRow>
</asp:Table>
<p>
  <asp:Button id="btnsave" runat="server" Text="Save"></asp:Button>
  <asp:Button id="btnaut" runat="server" Text="Authorise"></asp:Button>
  <asp:Button id="btnreject" runat="server" Text="Reject"></asp:Button>
  <asp:Button id="btnblock" runat="server" Text="Block"></asp:Button>
  <asp:Button id="btnUnblock" runat="server" Text="Unblock"></asp:Button>
</p>
</form>
</body>
</html>
