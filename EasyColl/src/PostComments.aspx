<%@ Page AutoEventWireup="false" Codebehind="PostComments.aspx.vb" Inherits="EasyColl.PostComments" %>
<html>
<head><title>Post Comment</title><link rel="stylesheet" href="styles.css">
<script type="text/javascript">
function submitForm() {
  if (document.getElementById('txtmsg').value.replace(/^\s+|\s+$/g, '') == '') {
    alert('Please enter a comment.');
    return false;
  }
  return true;
}
</script>
</head>
<body>
<form id="frmCom" method="post" runat="server">
<table cellpadding="4">
  <tr><td>File</td><td><asp:Label id="lblfilename" runat="server"></asp:Label></td></tr>
  <tr><td valign="top">Comment</td><td><textarea id="txtmsg" name="txtmsg" rows="6" cols="50"></textarea></td></tr>
  <tr><td></td><td><asp:Button id="btnsubmit" runat="server" Text="Post"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
