<%@ Page AutoEventWireup="false" Codebehind="TasksStatus.aspx.vb" Inherits="EasyColl.TasksStatus" %>
<html>
<head><title>Tasks Status</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmView" method="post" runat="server">
<h3>Tasks Status</h3>
<asp:Table id="tblwf" runat="server" CellPadding="4" Width="100%">
  <asp:TableRow><asp:TableHeaderCell>Priority</asp:TableHeaderCell><asp:TableHeaderCell>Status</asp:TableHeaderCell>
    <asp:TableHeaderCell>Description</asp:TableHeaderCell><asp:TableHeaderCell>Due Date</asp:TableHeaderCell>
    <asp:TableHeaderCell>History</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
