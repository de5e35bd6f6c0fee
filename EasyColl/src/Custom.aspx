<%@ Page AutoEventWireup="false" Codebehind="Custom.aspx.vb" Inherits="EasyColl.Custom" %>
<html>
<head><title>EasyColl</title><link rel="stylesheet" href="styles.css"></head>
<body>
<p>EasyColl</p>
</body>
</html>
