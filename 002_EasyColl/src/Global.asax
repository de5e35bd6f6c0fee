<%@ Application Inherits="EasyColl.Global" %>
