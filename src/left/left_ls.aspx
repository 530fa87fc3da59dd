<%@ Page language="c#" Codebehind="left_ls.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_ls" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>历史状态</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:RadioButtonList id="RadioButtonList1" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
	<asp:ListItem Value="0">单站</asp:ListItem>
	<asp:ListItem Value="1">多站</asp:ListItem>
</asp:RadioButtonList>
类型：<asp:DropDownList id="Dropdownlist6" runat="server" AutoPostBack="True" />
<table id="tbl_one" runat="server">
	<tr><td>站点：<asp:DropDownList id="Dropdownlist3" runat="server" AutoPostBack="True" /></td></tr>
</table>
<table id="tbl_mult" runat="server">
	<tr><td>添加：<asp:DropDownList id="Dropdownlist4" runat="server" AutoPostBack="True" /></td></tr>
	<tr><td><asp:ListBox id="ListBox1" runat="server" Rows="8" Width="160px" /></td></tr>
	<tr><td><asp:Button id="btn_del" runat="server" Text="删除" /><asp:Button id="btn_up" runat="server" Text="上移" /><asp:Button id="btn_down" runat="server" Text="下移" /></td></tr>
</table>
<table>
	<tr><td>开始：<cc:WebCalendar id="Webcalendar1" runat="server" /></td></tr>
	<tr><td>结束：<cc:WebCalendar id="Webcalendar2" runat="server" /></td></tr>
	<tr><td><asp:Button id="Button2" runat="server" Text="今天" /><asp:Button id="Button3" runat="server" Text="两天" /><asp:Button id="Button4" runat="server" Text="三天" /><asp:Button id="Button5" runat="server" Text="五天" /></td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查询" /></td></tr>
</table>
</form>
</body>
</html>
