<%@ Page AutoEventWireup="false" Codebehind="UploadFile.aspx.vb" Inherits="EasyColl.UploadFile" %>
<html>
<head><title>Upload file</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmUpload" method="post" enctype="multipart/form-data" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Upload file</th></tr>
  <tr><td>Location</td><td>\<asp:Label id="lblloc" runat="server"></asp:Label></td></tr>
  <tr><td>File</td><td><input id="uploadfile" type="file" runat="server"></td></tr>
  <tr><td>Description</td><td><asp:TextBox id="txtDesc" runat="server" TextMode="MultiLine" Rows="3" Columns="30"></asp:TextBox></td></tr>
  <tr><td></td><td><input id="chkAllowVer" type="checkbox" checked runat="server"> Leave open for new versions (unticked: locked)</td></tr>
  <tr><td></td><td><input id="chknotify" type="checkbox" runat="server"> Notify the workspace users by e-mail</td></tr>
  <tr><td></td><td><asp:Button id="btnUpload" runat="server" Text="Upload"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
</form>
</body>
</html>
