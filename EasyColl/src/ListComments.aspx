<%@ Page AutoEventWireup="false" Codebehind="ListComments.aspx.vb" Inherits="EasyColl.ListComments" %>
<html>
<head><title>Comments</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmListComments" method="post" runat="server">
<p>Comments on <b><asp:Label id="lblfilename" runat="server"></asp:Label></b></p>
<asp:Table id="tblComm" runat="server" Width="100%" CellPadding="4" BorderWidth="1">
  <asp:TableHeaderRow><asp:TableHeaderCell>Comment</asp:TableHeaderCell><asp:TableHeaderCell>Date</asp:TableHeaderCell><asp:TableHeaderCell>From</asp:TableHeaderCell></asp:TableHeaderRow>
</asp:Table>
<p><asp:Button id="btnpost" runat="server" Text="Post Comment"></asp:Button></p>
</form>
</body>
</html>
