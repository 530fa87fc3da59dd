<%@ Page language="c#" Codebehind="left_as_ms.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_as_ms" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_as_ms</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>在区域图上摆放测点</td></tr>
	<tr><td><asp:Button id="btn_Submit" runat="server" Text="选择区域"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
