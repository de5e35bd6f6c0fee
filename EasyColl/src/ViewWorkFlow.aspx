<%@ Page AutoEventWireup="false" Codebehind="ViewWorkFlow.aspx.vb" Inherits="EasyColl.ViewWorkFlow" %>
<html>
<head><title>My Pending Tasks</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmView" method="post" runat="server">
<h3>My Pending Tasks</h3>
<asp:Table id="tblwf" runat="server" CellPadding="4" Width="100%">
  <asp:TableRow><asp:TableHeaderCell>Priority</asp:TableHeaderCell><asp:TableHeaderCell>Owner</asp:TableHeaderCell>
    <asp:TableHeaderCell>Description</asp:TableHeaderCell><asp:TableHeaderCell>Due Date</asp:TableHeaderCell>
    <asp:TableHeaderCell>History</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
