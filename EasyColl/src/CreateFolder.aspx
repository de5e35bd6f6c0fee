<%@ Page AutoEventWireup="false" Codebehind="CreateFolder.aspx.vb" Inherits="EasyColl.CreateFolder" %>
<html>
<head><title>Create folder</title><link rel="stylesheet" href="styles.css">
<script type="text/javascript">
// Reloads the folder tree frame once the new folder is saved.
function reloadtv() {
  setTimeout(function () {
    for (var i = 0; i < top.frames.length; i++) {
      try { if (/left\.aspx/i.test(top.frames[i].location.href)) top.frames[i].location.reload(); } catch (e) { }
    }
  }, 1500);
}
</script>
</head>
<body>
<form id="frmCreateFolder" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Create folder</th></tr>
  <tr><td>Location</td><td>\<asp:Label id="lblloc" runat="server"></asp:Label></td></tr>
  <tr><td>Name</td><td><input id="txtname" type="text" runat="server"></td></tr>
  <tr><td>Description</td><td><textarea id="txtdesc" rows="3" cols="30" runat="server"></textarea></td></tr>
  <tr><td></td><td><asp:Button id="btnCreate" runat="server" Text="Create"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
</form>
</body>
</html>
