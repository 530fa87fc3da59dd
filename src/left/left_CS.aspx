<%@ Page language="c#" Codebehind="left_CS.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_CS" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_CS</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>统计方式：</td></tr>
	<tr><td><asp:DropDownList id="DropDownList1" runat="server" AutoPostBack="True">
		<asp:ListItem Value="0">日统计</asp:ListItem>
		<asp:ListItem Value="1">月统计</asp:ListItem>
	</asp:DropDownList></td></tr>
</table>
<table id="tbl_1" runat="server">
	<tr><td>日期：</td></tr>
	<tr><td><cc:WebCalendar id="WebCalendar1" runat="server"></cc:WebCalendar></td></tr>
</table>
<table id="tbl_2" runat="server">
	<tr><td>年份：</td><td><asp:DropDownList id="DropDownList2" runat="server"></asp:DropDownList></td></tr>
	<tr><td>月份：</td><td><asp:DropDownList id="Dropdownlist3" runat="server"></asp:DropDownList></td></tr>
</table>
<asp:Button id="Button1" runat="server" Text="统计"></asp:Button>
</form>
</body>
</html>
