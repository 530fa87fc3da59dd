<%@ Page language="c#" Codebehind="left.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="margin:0">
<table width="100%" height="100%" cellpadding="0" cellspacing="0">
	<tr><td id="td_title" runat="server" height="24">导航</td></tr>
	<tr><td id="td_dhxx" runat="server" valign="top"><iframe id="panel" name="panel" src="about:blank" width="100%" height="100%" frameborder="0"></iframe></td></tr>
</table>
</body>
</html>
