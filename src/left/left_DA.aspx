<%@ Page language="c#" Codebehind="left_DA.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_DA" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_DA</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>曲线类型：</td></tr>
	<tr><td><asp:DropDownList id="DropDownList6" runat="server" AutoPostBack="True">
		<asp:ListItem>时压力曲线</asp:ListItem>
		<asp:ListItem>日压力曲线</asp:ListItem>
		<asp:ListItem>时对比曲线</asp:ListItem>
		<asp:ListItem>日对比曲线</asp:ListItem>
	</asp:DropDownList></td></tr>
</table>
<table id="tbl_1" runat="server">
	<tr><td>测压点：</td></tr>
	<tr><td><asp:DropDownList id="Dropdownlist5" runat="server"></asp:DropDownList></td></tr>
</table>
<table id="tbl_2" runat="server">
	<tr><td>区域：</td></tr>
	<tr><td><asp:DropDownList id="Dropdownlist3" runat="server"></asp:DropDownList><asp:Button id="btn_gadd" runat="server" Text="添加"></asp:Button></td></tr>
	<tr><td>测压点：</td></tr>
	<tr><td><asp:DropDownList id="Dropdownlist4" runat="server"></asp:DropDownList><asp:Button id="btn_padd" runat="server" Text="添加"></asp:Button></td></tr>
	<tr><td><asp:ListBox id="ListBox1" runat="server" Rows="8" Width="150px"></asp:ListBox></td></tr>
	<tr><td><asp:Button id="btn_del" runat="server" Text="删除"></asp:Button><asp:Button id="btn_up" runat="server" Text="上移"></asp:Button><asp:Button id="btn_down" runat="server" Text="下移"></asp:Button></td></tr>
</table>
<table id="tbl_hour" runat="server">
	<tr><td>日期：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar3" runat="server"></cc:WebCalendar></td></tr>
</table>
<table id="tbl_day" runat="server">
	<tr><td>开始日期：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar1" runat="server"></cc:WebCalendar></td></tr>
	<tr><td>结束日期：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar2" runat="server"></cc:WebCalendar></td></tr>
</table>
<asp:Button id="Button1" runat="server" Text="查询"></asp:Button>
</form>
</body>
</html>
