<%@ Control AutoEventWireup="false" Codebehind="top1.ascx.vb" Inherits="EasyColl.top1" %>
<table width="100%" cellpadding="4" class="gridbg">
  <tr><td><b>EasyColl</b></td></tr>
</table>
