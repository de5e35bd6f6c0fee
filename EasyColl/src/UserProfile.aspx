<%@ Page AutoEventWireup="false" Codebehind="UserProfile.aspx.vb" Inherits="EasyColl.UserProfile" %>
<html>
<head><title>Profile</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmprofile" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Profile</th></tr>
  <tr><td>First name</td><td><asp:TextBox id="txtfname" runat="server"></asp:TextBox></td></tr>
  <tr><td>Last name</td><td><asp:TextBox id="txtlname" runat="server"></asp:TextBox></td></tr>
  <tr><td>E-mail</td><td><asp:TextBox id="txtemail" runat="server"></asp:TextBox></td></tr>
  <tr><td colspan="2"><input id="chkpwd" type="checkbox" runat="server" onclick="this.form.submit();"> Change password</td></tr>
  <tr><td>Old password</td><td><asp:TextBox id="txtoldpwd" runat="server" TextMode="Password" Enabled="false"></asp:TextBox></td></tr>
  <tr><td>New password</td><td><asp:TextBox id="txtnewpwd" runat="server" TextMode="Password" Enabled="false"></asp:TextBox></td></tr>
  <tr><td>Confirm password</td><td><asp:TextBox id="txtconfpwd" runat="server" TextMode="Password" Enabled="false"></asp:TextBox></td></tr>
  <tr><td></td><td><asp:Button id="btnsave" runat="server" Text="Save"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
</form>
</body>
</html>
