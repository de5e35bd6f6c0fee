<%@ Page AutoEventWireup="false" Codebehind="FileHistory.aspx.vb" Inherits="EasyColl.FileHistory" %>
<html>
<head><title>File history</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Table id="tblFileHistory" runat="server" Width="100%" CellPadding="3">
  <asp:TableHeaderRow><asp:TableHeaderCell>User</asp:TableHeaderCell><asp:TableHeaderCell>Date</asp:TableHeaderCell>
    <asp:TableHeaderCell>Version</asp:TableHeaderCell><asp:TableHeaderCell>Action</asp:TableHeaderCell><asp:TableHeaderCell></asp:TableHeaderCell></asp:TableHeaderRow>
</asp:Table>
</form>
</body>
</html>
