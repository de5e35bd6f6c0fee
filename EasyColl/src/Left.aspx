<%@ Page AutoEventWireup="false" Codebehind="Left.aspx.vb" Inherits="EasyColl.Left" %>
<%@ Register TagPrefix="sq" Namespace="squishyWARE.WebComponents.squishyTREE" Assembly="squishyTREE" %>
<html>
<head><title>Folders</title><link rel="stylesheet" href="styles.css">
<script type="text/javascript">
function jumpToSource(key) { window.open('ListFiles.aspx?folderid=' + key, 'mainframe'); }
</script>
</head>
<body>
<form id="WindowsLAF" method="post" runat="server">
<a href="ListFiles.aspx" target="mainframe"><b>Folders</b></a>
<sq:TreeView id="tvmec" runat="server"></sq:TreeView>
<asp:PlaceHolder id="jsPc" runat="server"></asp:PlaceHolder>
</form>
</body>
</html>
