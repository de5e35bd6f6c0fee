<%@ Page AutoEventWireup="false" Codebehind="Search.aspx.vb" Inherits="EasyColl.Search" %>
<html>
<head><title>Search</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmSearch" method="post" runat="server">
<asp:TextBox id="txtSearch" runat="server"></asp:TextBox> <asp:Button id="btnSearch" runat="server" Text="Search"></asp:Button><br>
<asp:Label id="lblcount" runat="server"></asp:Label>
<asp:Table id="tblResult" runat="server"></asp:Table>
</form>
</body>
</html>
