<%@ Page AutoEventWireup="false" Codebehind="Logout.aspx.vb" Inherits="EasyColl.Logout" %>
<html>
<head><title>Logout</title><link rel="stylesheet" href="styles.css"></head>
<body>
<p>You have been logged out. <a href="login.aspx" target="_top">Login again</a></p>
</body>
</html>
