<%@ Page AutoEventWireup="false" Codebehind="login.aspx.vb" Inherits="EasyColl.Login" %>
<html>
<head><title>Login</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="loginForm" method="post" runat="server">
<table align="center" cellpadding="4">
  <tr><th colspan="2"><asp:Label id="lbl" runat="server">Login</asp:Label></th></tr>
  <tr><td>E-mail</td><td><input id="usrname" type="text" runat="server"></td></tr>
  <tr><td>Password</td><td><input id="pass" type="password" runat="server"></td></tr>
  <tr><td>Workspace</td><td><asp:DropDownList id="cmbWS" runat="server"></asp:DropDownList></td></tr>
  <tr><td></td><td><input id="btnsubmit" type="submit" value="Login" runat="server"></td></tr>
  <tr><td colspan="2"><asp:Label id="lblinval" runat="server" ForeColor="Red"></asp:Label></td></tr>
  <tr><td colspan="2"><a href="Register.aspx">Register</a> | <a href="ForgetPass.aspx">Forgot password?</a></td></tr>
</table>
<asp:Panel id="Panel1" runat="server" Visible="false" HorizontalAlign="Center">
  <asp:Label id="lblreg" runat="server" Visible="false">This copy is not registered.</asp:Label>
  <asp:LinkButton id="lnkbuy" runat="server" Visible="false">Buy now</asp:LinkButton>
</asp:Panel>
<asp:Label id="lblfoot" runat="server"></asp:Label>
</form>
</body>
</html>
