<%@ Page language="c#" Codebehind="left_RD.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_RD" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>实时数据</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:RadioButtonList id="RadioButtonList1" runat="server" AutoPostBack="True" RepeatDirection="Horizontal">
	<asp:ListItem Value="0">单站时段</asp:ListItem>
	<asp:ListItem Value="1">多站时刻</asp:ListItem>
</asp:RadioButtonList>
<table id="tbl_one" runat="server">
	<tr><td>开始：<cc:WebCalendar id="Webcalendar1" runat="server" /><asp:DropDownList id="DropDownList1" runat="server" />时</td></tr>
	<tr><td>结束：<cc:WebCalendar id="Webcalendar2" runat="server" /><asp:DropDownList id="DropDownList2" runat="server" />时</td></tr>
	<tr><td>站点：<asp:DropDownList id="Dropdownlist3" runat="server" AutoPostBack="True" /></td></tr>
</table>
<table id="tbl_mult" runat="server">
	<tr><td>时刻：<cc:WebCalendar id="Webcalendar3" runat="server" /><asp:DropDownList id="Dropdownlist5" runat="server" />时</td></tr>
	<tr><td>添加：<asp:DropDownList id="Dropdownlist4" runat="server" AutoPostBack="True" /></td></tr>
	<tr><td><asp:ListBox id="ListBox1" runat="server" Rows="8" Width="160px" /></td></tr>
	<tr><td><asp:Button id="btn_del" runat="server" Text="删除" /><asp:Button id="btn_up" runat="server" Text="上移" /><asp:Button id="btn_down" runat="server" Text="下移" /></td></tr>
</table>
<asp:Button id="Button1" runat="server" Text="查询" />
</form>
</body>
</html>
