<%@ Page AutoEventWireup="false" Codebehind="ForgetPass.aspx.vb" Inherits="EasyColl.ForgetPass" %>
<html>
<head><title>Forgot password</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmpass" method="post" runat="server">
<table align="center" cellpadding="4">
  <tr><th colspan="2">Forgot password</th></tr>
  <tr><td>E-mail</td><td><asp:TextBox id="txtemailid" runat="server"></asp:TextBox></td></tr>
  <tr><td></td><td><asp:Button id="btnsubmit" runat="server" Text="Send password"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
  <tr><td colspan="2"><a href="login.aspx">Back to login</a></td></tr>
</table>
</form>
</body>
</html>
