<%@ Page AutoEventWireup="false" Codebehind="ViewWorkFlowDetails.aspx.vb" Inherits="EasyColl.ViewWorkFlowDetails" %>
<html>
<head><title>Task Details</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="Form1" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="2">Task Details</th></tr>
  <tr><td>Document</td><td><asp:Label id="lbldoc" runat="server"></asp:Label></td></tr>
  <tr><td>Priority</td><td><asp:Label id="lblprio" runat="server"></asp:Label></td></tr>
  <tr><td>Due date</td><td><asp:Label id="lblduedate" runat="server"></asp:Label></td></tr>
  <tr><td>Description</td><td><asp:TextBox id="txtdesc" runat="server" TextMode="MultiLine" Rows="4" Columns="40" ReadOnly="True"></asp:TextBox></td></tr>
  <tr><td><asp:Label id="lblchknext" runat="server">Next assignee</asp:Label></td><td><asp:DropDownList id="cmbNext" runat="server"></asp:DropDownList></td></tr>
  <tr><td><asp:Label id="Label1" runat="server">Comments</asp:Label></td><td><asp:TextBox id="txtcomm" runat="server" TextMode="MultiLine" Rows="3" Columns="40"></asp:TextBox></td></tr>
  <tr><td></td><td><asp:Button id="btnApprove" runat="server" Text="Forward"></asp:Button>
    <asp:Button id="btnrevert" runat="server" Text="Revert"></asp:Button></td></tr>
  <tr><td colspan="2"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
</form>
</body>
</html>
