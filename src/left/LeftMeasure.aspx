<%@ Page language="c#" Codebehind="LeftMeasure.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_RM" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>LeftMeasure</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>测压点（最多十个）：</td></tr>
	<tr><td><asp:DropDownList id="Dropdownlist4" runat="server" AutoPostBack="True"></asp:DropDownList></td></tr>
	<tr><td><asp:ListBox id="ListBox1" runat="server" Rows="8" Width="150px"></asp:ListBox></td></tr>
	<tr><td><asp:Button id="btn_del" runat="server" Text="删除"></asp:Button><asp:Button id="btn_up" runat="server" Text="上移"></asp:Button><asp:Button id="btn_down" runat="server" Text="下移"></asp:Button></td></tr>
	<tr><td>开始时间：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar1" runat="server"></cc:WebCalendar><asp:DropDownList id="DropDownList1" runat="server"></asp:DropDownList>时</td></tr>
	<tr><td>结束时间：</td></tr>
	<tr><td><cc:WebCalendar id="Webcalendar2" runat="server"></cc:WebCalendar><asp:DropDownList id="DropDownList2" runat="server"></asp:DropDownList>时</td></tr>
	<tr><td><asp:Button id="Button1" runat="server" Text="查询"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
