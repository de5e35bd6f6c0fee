<%@ Page AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Top2" Src="Top2.ascx" %>
<html>
<head><title>EasyColl</title><link rel="stylesheet" href="styles.css"></head>
<body>
<uc:Top2 id="top2" runat="server"></uc:Top2>
<p>
  <a href="ListFiles.aspx" target="mainframe">Files</a> |
  <a href="Search.aspx" target="mainframe">Search</a> |
  <a href="ViewWorkFlow.aspx" target="mainframe">My pending tasks</a> |
  <a href="TaskTracking.aspx" target="mainframe">Tasks I track</a> |
  <a href="TasksStatus.aspx" target="mainframe">Task status</a> |
  <a href="BatchUpload.aspx" target="mainframe">Batch upload</a> |
  <a href="DataExport.aspx" target="mainframe">Data export</a> |
  <a href="Logout.aspx" target="_top">Logout</a>
</p>
</body>
</html>
