<%@ Page language="c#" Codebehind="left_FR.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_FR" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_FR</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>终端站点：</td></tr>
	<tr><td><asp:DropDownList id="DropDownList4" runat="server"></asp:DropDownList></td></tr>
	<tr><td>报表类型：</td></tr>
	<tr><td><asp:RadioButtonList id="RadioButtonList1" runat="server" AutoPostBack="True">
		<asp:ListItem Value="0" Selected="True">累计流量统计</asp:ListItem>
		<asp:ListItem Value="1">中断统计</asp:ListItem>
	</asp:RadioButtonList></td></tr>
	<tr id="tr_type_name" runat="server"><td>统计方式：</td></tr>
	<tr id="tr_type_value" runat="server"><td><asp:DropDownList id="Dropdownlist3" runat="server">
		<asp:ListItem Value="0">按日</asp:ListItem>
		<asp:ListItem Value="1">按时</asp:ListItem>
	</asp:DropDownList></td></tr>
	<tr><td>开始时间：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar1" runat="server"></cc:WebCalendar><asp:DropDownList id="DropDownList1" runat="server"></asp:DropDownList></td></tr>
	<tr><td>结束时间：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar2" runat="server"></cc:WebCalendar><asp:DropDownList id="DropDownList2" runat="server"></asp:DropDownList></td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查询"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
