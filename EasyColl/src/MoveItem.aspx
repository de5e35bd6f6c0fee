<%@ Page AutoEventWireup="false" Codebehind="MoveItem.aspx.vb" Inherits="EasyColl.MoveItem" %>
<html>
<head><title>Move items</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmMoveItem" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Move items</th></tr>
  <tr><td valign="top">Selected</td><td><asp:Table id="tblsel" runat="server"></asp:Table></td></tr>
  <tr><td>Move to</td><td><asp:DropDownList id="targetdir" runat="server"></asp:DropDownList></td></tr>
  <tr><td></td><td><asp:Button id="btnMove" runat="server" Text="Move"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
<a href="ListFiles.aspx">Back to files</a>
</form>
</body>
</html>
