<%@ Page AutoEventWireup="false" Codebehind="ListFiles.aspx.vb" Inherits="EasyColl.ListFiles" %>
<html>
<head><title>Files</title><link rel="stylesheet" href="styles.css">
<script type="text/javascript">
function deleteaction() { return confirm('Delete the selected items?'); }
</script>
</head>
<body>
<form id="frmListFiles" method="post" runat="server">
<table cellpadding="4">
  <tr align="center">
    <td><asp:ImageButton id="newfr" runat="server" ImageUrl="images/newfolder.gif" AlternateText="New folder" /><br>New folder</td>
    <td><asp:ImageButton id="uploadfl" runat="server" ImageUrl="images/upload.gif" AlternateText="Upload" /><br>Upload</td>
    <td><asp:ImageButton id="move" runat="server" ImageUrl="images/move.gif" AlternateText="Move" /><br>Move</td>
    <td><asp:ImageButton id="delete" runat="server" ImageUrl="images/delete.gif" AlternateText="Delete" /><br>Delete</td>
    <td><asp:ImageButton id="comments" runat="server" ImageUrl="images/comments.gif" AlternateText="Comments" /><br>Comments</td>
    <td><asp:ImageButton id="CreatTask" runat="server" ImageUrl="images/task.gif" AlternateText="Create task" /><br>Create task</td>
    <td><asp:ImageButton id="EmailDoc" runat="server" ImageUrl="images/email.gif" AlternateText="E-mail document" /><br>E-mail</td>
    <td><asp:ImageButton id="search" runat="server" ImageUrl="images/search.gif" AlternateText="Search" OnClientClick="location.href='Search.aspx'; return false;" /><br>Search</td>
    <td><a href="BatchUpload.aspx">Batch upload</a><br><a href="DataExport.aspx">Data export</a></td>
  </tr>
</table>
<asp:Label id="lblpath" runat="server"></asp:Label><br>
<asp:Label id="lblmsg" runat="server" ForeColor="Red"></asp:Label>
<asp:Table id="tblfiles" runat="server" Width="100%" CellPadding="3">
  <asp:TableHeaderRow><asp:TableHeaderCell></asp:TableHeaderCell><asp:TableHeaderCell>Name</asp:TableHeaderCell>
    <asp:TableHeaderCell>Description</asp:TableHeaderCell><asp:TableHeaderCell>Modified</asp:TableHeaderCell>
    <asp:TableHeaderCell>By</asp:TableHeaderCell><asp:TableHeaderCell>History</asp:TableHeaderCell></asp:TableHeaderRow>
</asp:Table>
</form>
</body>
</html>
