<%@ Page AutoEventWireup="false" Codebehind="Register.aspx.vb" Inherits="EasyColl.Register" %>
<html>
<head><title>Register</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmlogin" method="post" runat="server">
<table align="center" cellpadding="4">
  <tr><th colspan="2">Register</th></tr>
  <tr><td>First name</td><td><input id="txtfname" type="text" runat="server">
    <asp:RequiredFieldValidator id="rfvFname" runat="server" ControlToValidate="txtfname" ErrorMessage="First name is required.">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>Last name</td><td><input id="txtlname" type="text" runat="server">
    <asp:RequiredFieldValidator id="rfvLname" runat="server" ControlToValidate="txtlname" ErrorMessage="Last name is required.">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>E-mail</td><td><input id="txtemail" type="text" runat="server">
    <asp:RequiredFieldValidator id="rfvemal" runat="server" ControlToValidate="txtemail" ErrorMessage="E-mail is required.">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>Workspaces</td><td><select id="selworkspace" multiple size="4" runat="server"></select>
    <asp:RequiredFieldValidator id="rfvselws" runat="server" ControlToValidate="selworkspace" ErrorMessage="Select at least one workspace.">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>Password</td><td><input id="txtpwd" type="password" runat="server">
    <asp:RequiredFieldValidator id="rfvpwd" runat="server" ControlToValidate="txtpwd" ErrorMessage="Password is required.">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>Confirm password</td><td><input id="txtrepwd" type="password" runat="server">
    <asp:RequiredFieldValidator id="rfvrepwd" runat="server" ControlToValidate="txtrepwd" ErrorMessage="Confirm the password.">*</asp:RequiredFieldValidator>
    <asp:CompareValidator id="valpwdcompare" runat="server" ControlToValidate="txtrepwd" ControlToCompare="txtpwd" ErrorMessage="The passwords do not match.">*</asp:CompareValidator></td></tr>
  <tr><td></td><td><!-- Mono writes the button's own validation call unquoted (cut short); the comment mark ends the
    handler here so that the declared validators still stop the form in the browser. -->
    <input id="btnsubmit" type="submit" value="Register" runat="server" onclick="if (!Page_ClientValidate()) return false; //"></td></tr>
  <tr><td colspan="2"><asp:ValidationSummary id="valRegister" runat="server"></asp:ValidationSummary>
    <asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
  <tr><td colspan="2"><a href="login.aspx">Back to login</a></td></tr>
</table>
</form>
</body>
</html>
