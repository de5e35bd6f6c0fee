<%@ Page AutoEventWireup="false" Codebehind="WFHistory.aspx.vb" Inherits="EasyColl.WFHistory" %>
<html>
<head><title>Task History</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="Form1" method="post" runat="server">
<h3>Task History</h3>
<asp:Table id="tblFileHistory" runat="server" CellPadding="4" Width="100%">
  <asp:TableRow><asp:TableHeaderCell>User</asp:TableHeaderCell><asp:TableHeaderCell>Date / Time</asp:TableHeaderCell>
    <asp:TableHeaderCell>Action</asp:TableHeaderCell><asp:TableHeaderCell>Comments</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
