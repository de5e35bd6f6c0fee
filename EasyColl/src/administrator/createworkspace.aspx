<%@ Page AutoEventWireup="false" Codebehind="createworkspace.aspx.vb" Inherits="EasyColl.CreateWorkspace" %>
<html>
<head><title>Create workspace</title><link rel="stylesheet" href="../styles.css"></head>
<body>
<p><a href="userlist.aspx">Pending users</a> | <a href="authenticated.aspx">Authenticated users</a> | <a href="blockedusers.aspx">Blocked users</a> | <a href="createworkspace.aspx">Create workspace</a> | <a href="listworkspace.aspx">Workspaces</a> | <a href="userlog.aspx">User log</a> | <a href="frmcode.aspx">Serial key</a> | <a href="logoutadmin.aspx">Logout</a></p>
<form id="Form1" method="post" runat="server">
<h3>Create workspace</h3>
<table cellpadding="4">
  <tr><td>Name</td><td><asp:TextBox id="txtname" runat="server"></asp:TextBox>
    <asp:RequiredFieldValidator id="rfvwsname" runat="server" ControlToValidate="txtname" ErrorMessage="Please enter the workspace name">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>Description</td><td><asp:TextBox id="txtDesc" runat="server" TextMode="MultiLine"></asp:TextBox></td></tr>
  <tr><td></td><td><asp:Button id="btnCreate" runat="server" Text="Create"></asp:Button></td></tr>
</table>
<asp:ValidationSummary id="valws" runat="server"></asp:ValidationSummary>
<asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label>
</form>
</body>
</html>
