<%@ Page language="c#" Codebehind="left_AR.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_AR" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_AR</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td><asp:RadioButtonList id="RadioButtonList1" runat="server" AutoPostBack="True">
		<asp:ListItem Value="0">实时数据</asp:ListItem>
		<asp:ListItem Value="1">历史数据</asp:ListItem>
	</asp:RadioButtonList></td></tr>
	<tr><td>日期：<cc:WebCalendar id="Webcalendar1" runat="server"></cc:WebCalendar></td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查看"></asp:Button>
		<asp:Button id="Button2" runat="server" Text="返回区域选择"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
