<%@ Page AutoEventWireup="false" Codebehind="Index.aspx.vb" Inherits="EasyColl.Index" %>
<html>
<head><title>EasyColl</title></head>
<frameset rows="75,*">
  <frame name="topframe" src="Top.aspx" scrolling="no">
  <frameset cols="220,*">
    <frame name="leftframe" src="Left.aspx">
    <frame name="mainframe" src="ListFiles.aspx">
  </frameset>
</frameset>
</html>
