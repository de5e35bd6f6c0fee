<%@ Page AutoEventWireup="false" Codebehind="DataExport.aspx.vb" Inherits="EasyColl.DataExport" %>
<html>
<head><title>Data export</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmDataExport" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Data export</th></tr>
  <tr><td>Folder</td><td><asp:DropDownList id="cmbfolders" runat="server"></asp:DropDownList></td></tr>
  <tr><td></td><td><asp:Button id="btndownload" runat="server" Text="Download zip"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
<a href="ListFiles.aspx">Back to files</a>
</form>
</body>
</html>
