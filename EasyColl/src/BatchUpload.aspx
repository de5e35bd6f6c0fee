<%@ Page AutoEventWireup="false" Codebehind="BatchUpload.aspx.vb" Inherits="EasyColl.BatchUpload" %>
<html>
<head><title>Batch upload</title><link rel="stylesheet" href="styles.css">
<script type="text/javascript">
function startup() { document.getElementById('wait').style.display = ''; }
</script>
</head>
<body>
<form id="frmbatch" method="post" enctype="multipart/form-data" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Batch upload (zip file)</th></tr>
  <tr><td>Folder</td><td><asp:DropDownList id="targetdir" runat="server"></asp:DropDownList></td></tr>
  <tr><td>Zip file</td><td><input id="filezip" type="file" runat="server"></td></tr>
  <tr><td></td><td><asp:Button id="btnUpload" runat="server" Text="Upload"></asp:Button>
    <span id="wait" style="display:none">Uploading, please wait...</span></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
<a href="ListFiles.aspx">Back to files</a>
</form>
</body>
</html>
