<%@ Page AutoEventWireup="false" Codebehind="CreateWorkPath.aspx.vb" Inherits="EasyColl.CreateWorkPath" %>
<html>
<head><title>Create Task</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="Form1" method="post" runat="server">
<table cellpadding="4">
  <tr><th colspan="3">Create Task</th></tr>
  <tr><td>Users<br><asp:ListBox id="lstAllUsers" runat="server" Rows="8" Width="180"></asp:ListBox></td>
    <td><asp:Button id="btnAdd" runat="server" Text="Add &gt;&gt;"></asp:Button><br><br>
      <asp:Button id="btnRem" runat="server" Text="&lt;&lt; Remove"></asp:Button></td>
    <td>Assignees<br><asp:ListBox id="lstSelUsers" runat="server" Rows="8" Width="180"></asp:ListBox></td></tr>
  <tr><td>Description</td><td colspan="2"><asp:TextBox id="txtDesc" runat="server" TextMode="MultiLine" Rows="4" Columns="40"></asp:TextBox></td></tr>
  <tr><td>Priority</td><td colspan="2"><asp:DropDownList id="cmbPriority" runat="server">
    <asp:ListItem>High</asp:ListItem><asp:ListItem Selected="True">Medium</asp:ListItem><asp:ListItem>Low</asp:ListItem>
  </asp:DropDownList></td></tr>
  <tr><td>Due date</td><td colspan="2"><asp:DropDownList id="cmbDay" runat="server"></asp:DropDownList>
    <asp:DropDownList id="cmbMonth" runat="server"></asp:DropDownList>
    <asp:DropDownList id="cmbYear" runat="server"></asp:DropDownList> (dd/mm/yyyy)</td></tr>
  <tr><td></td><td colspan="2"><asp:CheckBox id="chkflow" runat="server" Text="Work flow (assignees act in turn)"></asp:CheckBox></td></tr>
  <tr><td></td><td colspan="2"><asp:Button id="btnSave" runat="server" Text="Create Task"></asp:Button></td></tr>
  <tr><td colspan="3"><asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label></td></tr>
</table>
</form>
</body>
</html>
