<%@ Page language="c#" Codebehind="left_DA2.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_DA2" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_DA2</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td colspan="2">测压点：</td></tr>
	<tr><td colspan="2"><asp:DropDownList id="Dropdownlist4" runat="server" AutoPostBack="True"></asp:DropDownList></td></tr>
	<tr><td colspan="2"><asp:ListBox id="ListBox1" runat="server" Rows="8" Width="150px"></asp:ListBox></td></tr>
	<tr><td colspan="2"><asp:Button id="btn_del" runat="server" Text="删除"></asp:Button><asp:Button id="btn_up" runat="server" Text="上移"></asp:Button><asp:Button id="btn_down" runat="server" Text="下移"></asp:Button></td></tr>
	<tr><td colspan="2">开始日期：</td></tr>
	<tr><td colspan="2"><cc:WebCalendar id="Webcalendar1" runat="server"></cc:WebCalendar></td></tr>
	<tr><td colspan="2">结束日期：</td></tr>
	<tr><td colspan="2"><cc:WebCalendar id="Webcalendar2" runat="server"></cc:WebCalendar></td></tr>
	<tr><td colspan="2">条件：</td></tr>
	<tr><td colspan="2"><asp:DropDownList id="Dropdownlist1" runat="server">
		<asp:ListItem>最大值大于</asp:ListItem>
		<asp:ListItem>最小值小于</asp:ListItem>
		<asp:ListItem>平均值大于</asp:ListItem>
	</asp:DropDownList></td></tr>
	<tr><td><asp:TextBox id="TextBox1" runat="server" Width="60px"></asp:TextBox></td><td id="td_unit" runat="server"></td></tr>
	<tr><td colspan="2"><asp:Button id="Button1" runat="server" Text="查询"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
