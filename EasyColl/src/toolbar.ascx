<%@ Control AutoEventWireup="false" Codebehind="toolbar.ascx.vb" Inherits="EasyColl.toolbar" %>
<asp:ImageButton id="newfr" runat="server" ImageUrl="images/folder.gif" AlternateText="New folder" ToolTip="New folder"></asp:ImageButton>
<asp:ImageButton id="uploadfl" runat="server" ImageUrl="images/iconnone.gif" AlternateText="Upload" ToolTip="Upload"></asp:ImageButton>
<asp:ImageButton id="move" runat="server" ImageUrl="images/iconnone.gif" AlternateText="Move" ToolTip="Move"></asp:ImageButton>
<asp:ImageButton id="delete" runat="server" ImageUrl="images/iconnone.gif" AlternateText="Delete" ToolTip="Delete"></asp:ImageButton>
<asp:ImageButton id="search" runat="server" ImageUrl="images/iconnone.gif" AlternateText="Search" ToolTip="Search"></asp:ImageButton>
