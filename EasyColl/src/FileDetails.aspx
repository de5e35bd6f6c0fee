<%@ Page AutoEventWireup="false" Codebehind="FileDetails.aspx.vb" Inherits="EasyColl.FileDetails" %>
<html>
<head><title>File details</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmFileDetails" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">File details</th></tr>
  <tr><td>File</td><td><asp:Label id="phFileicon" runat="server"></asp:Label>&nbsp;<asp:LinkButton id="lnkfile" runat="server"></asp:LinkButton>
    &nbsp;<asp:ImageButton id="btndw" runat="server" ImageUrl="images/download.gif" AlternateText="Download" /></td></tr>
  <tr><td>Description</td><td><asp:Label id="lbldesc" runat="server"></asp:Label></td></tr>
  <tr><td>Location</td><td><asp:Label id="lblloc" runat="server"></asp:Label></td></tr>
  <tr><td>Version</td><td><asp:Label id="lblver" runat="server"></asp:Label></td></tr>
  <tr><td>Uploaded</td><td><asp:Label id="lbldate" runat="server"></asp:Label></td></tr>
  <tr><td>Size</td><td><asp:Label id="lblsize" runat="server"></asp:Label></td></tr>
  <tr><td></td><td><asp:Button id="btnlock" runat="server" Text="Lock"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblnewver" runat="server"></asp:Label> | <asp:Label id="lblhist" runat="server"></asp:Label>
    <asp:LinkButton id="lnkhist" runat="server" Visible="false"></asp:LinkButton></td></tr>
</table>
</form>
</body>
</html>
