<%@ Page language="c#" Codebehind="left_AB.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_AB" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_AB</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>测压点：</td></tr>
	<tr><td><asp:DropDownList id="DropDownList3" runat="server"></asp:DropDownList></td></tr>
	<tr><td>开始时间：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar1" runat="server"></cc:WebCalendar><asp:DropDownList id="DropDownList1" runat="server"></asp:DropDownList>时</td></tr>
	<tr><td>结束时间：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar2" runat="server"></cc:WebCalendar><asp:DropDownList id="DropDownList2" runat="server"></asp:DropDownList>时</td></tr>
	<tr><td>数据类型：</td></tr>
	<tr><td><asp:RadioButtonList id="RadioButtonList1" runat="server">
		<asp:ListItem Value="0" Selected="True">越界数据</asp:ListItem>
		<asp:ListItem Value="1">突变数据</asp:ListItem>
		<asp:ListItem Value="2">电池电压</asp:ListItem>
	</asp:RadioButtonList></td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查询"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
