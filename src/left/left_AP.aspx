<%@ Page language="c#" Codebehind="left_AP.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_AP" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_AP</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>测压点：</td></tr>
	<tr><td><asp:DropDownList id="DropDownList1" runat="server"></asp:DropDownList></td></tr>
	<tr><td>检测日期：</td></tr>
	<tr><td><cc:WebCalendar id="WebCalendar1" runat="server"></cc:WebCalendar></td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查询"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
