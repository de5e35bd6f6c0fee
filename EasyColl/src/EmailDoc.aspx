<%@ Page AutoEventWireup="false" Codebehind="EmailDoc.aspx.vb" Inherits="EasyColl.EmailDoc" %>
<html>
<head><title>E-mail Document</title><link rel="stylesheet" href="styles.css">
<script type="text/javascript">
function submitForm() {
  if (document.getElementById('txtemailto').value.replace(/^\s+|\s+$/g, '') == '') {
    alert('Please enter the e-mail address.');
    return false;
  }
  return true;
}
</script>
</head>
<body>
<form id="frmEmail" method="post" runat="server">
<table cellpadding="4">
  <tr><td>File</td><td><asp:Label id="lblfilename" runat="server"></asp:Label></td></tr>
  <tr><td>To</td><td><input id="txtemailto" type="text" size="50" runat="server"></td></tr>
  <tr><td>Subject</td><td><input id="txtsub" type="text" size="50" runat="server"></td></tr>
  <tr><td valign="top">Message</td><td><textarea id="txtmsg" name="txtmsg" rows="6" cols="50"></textarea></td></tr>
  <tr><td></td><td><input id="btnsubmit" type="submit" value="Send" runat="server"></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Green"></asp:Label></td></tr>
</table>
</form>
</body>
</html>
