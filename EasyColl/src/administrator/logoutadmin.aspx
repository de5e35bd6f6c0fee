<%@ Page AutoEventWireup="false" Codebehind="logoutadmin.aspx.vb" Inherits="EasyColl.LogoutAdmin" %>
<html>
<head><title>Logout</title><link rel="stylesheet" href="../styles.css"></head>
<body>
<p>You have been logged out. <a href="../login.aspx" target="_top">Login again</a></p>
</body>
</html>
