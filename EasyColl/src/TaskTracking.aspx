<%@ Page AutoEventWireup="false" Codebehind="TaskTracking.aspx.vb" Inherits="EasyColl.TaskTracking" %>
<html>
<head><title>Task Tracking</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="Form1" method="post" runat="server">
<h3>Tasks I Track</h3>
<asp:Table id="tbltasktrack" runat="server" CellPadding="4" Width="100%">
  <asp:TableRow><asp:TableHeaderCell></asp:TableHeaderCell><asp:TableHeaderCell>Priority</asp:TableHeaderCell>
    <asp:TableHeaderCell>Description</asp:TableHeaderCell><asp:TableHeaderCell>Due Date</asp:TableHeaderCell>
    <asp:TableHeaderCell>Status</asp:TableHeaderCell><asp:TableHeaderCell>History</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
<asp:Button id="btnArch" runat="server" Text="Archive"></asp:Button>
<asp:Button id="btnCancelled" runat="server" Text="Cancel Task"></asp:Button>
</form>
</body>
</html>
