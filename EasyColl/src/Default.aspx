<%@ Page AutoEventWireup="false" Codebehind="_Default.aspx.vb" Inherits="EasyColl._Default" %>
