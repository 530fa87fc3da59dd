<%@ Page language="c#" Codebehind="left_OR.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_OR" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>运行报表</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>类型：<asp:DropDownList id="Dropdownlist6" runat="server" AutoPostBack="True" /></td></tr>
	<tr><td>添加：<asp:DropDownList id="Dropdownlist4" runat="server" AutoPostBack="True" /></td></tr>
	<tr><td><asp:ListBox id="ListBox1" runat="server" Rows="8" Width="160px" /></td></tr>
	<tr><td><asp:Button id="btn_del" runat="server" Text="删除" /><asp:Button id="btn_up" runat="server" Text="上移" /><asp:Button id="btn_down" runat="server" Text="下移" /></td></tr>
	<tr><td>开始：<cc:WebCalendar id="Webcalendar1" runat="server" /></td></tr>
	<tr><td>结束：<cc:WebCalendar id="Webcalendar2" runat="server" /></td></tr>
	<tr><td><asp:Button id="Button2" runat="server" Text="今天" /><asp:Button id="Button3" runat="server" Text="两天" /><asp:Button id="Button4" runat="server" Text="三天" /></td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查询" /></td></tr>
</table>
</form>
</body>
</html>
