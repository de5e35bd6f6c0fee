<%@ Control AutoEventWireup="false" Codebehind="Top2.ascx.vb" Inherits="EasyColl.Top2" %>
<table width="100%" cellpadding="4" class="gridbg">
  <tr>
    <td><b>EasyColl</b> <asp:Label id="lbltrack" runat="server"></asp:Label></td>
    <td align="right"><asp:Label id="lbluser" runat="server"></asp:Label> |
      <asp:Label id="Label1" runat="server">Workspace:</asp:Label> <asp:Label id="lblws" runat="server"></asp:Label></td>
  </tr>
</table>
