<%@ Page AutoEventWireup="false" Codebehind="Main.aspx.vb" Inherits="EasyColl.Main" %>
<%@ Register TagPrefix="uc" TagName="top1" Src="top1.ascx" %>
<%@ Register TagPrefix="uc" TagName="toolbar" Src="toolbar.ascx" %>
<html>
<head><title>EasyColl</title><link rel="stylesheet" href="styles.css"></head>
<body>
<form id="frmmain" method="post" runat="server">
<uc:top1 id="top1" runat="server"></uc:top1>
<uc:toolbar id="toolbar1" runat="server"></uc:toolbar>
<p>Choose a folder in the tree, or <a href="ListFiles.aspx">list the files</a>.</p>
</form>
</body>
</html>
