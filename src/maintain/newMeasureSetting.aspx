<%@ Page language="c#" Codebehind="newMeasureSetting.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.maintain.newMeasureSetting" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>新增测点</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form id="Form1" method="post" runat="server">
<table>
	<tr><th colspan="2"><asp:Label id="Label1" runat="server">新增测点</asp:Label></th></tr>
	<tr><td><asp:Label id="Label2" runat="server">检测量编号：</asp:Label></td>
		<td><asp:DropDownList id="ddpMeasureID" runat="server"></asp:DropDownList><asp:TextBox id="tbmeaID" runat="server" Visible="False"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label3" runat="server">检测量名称：</asp:Label></td><td><asp:TextBox id="tbmeaName" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label4" runat="server">分组编号：</asp:Label></td><td><asp:TextBox id="tbGroupID" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label5" runat="server">地址：</asp:Label></td><td><asp:TextBox id="tbAddress" runat="server"></asp:TextBox></td></tr>
	<tr style="display:none"><td><asp:Label id="Label6" runat="server">高程：</asp:Label></td><td><asp:TextBox id="tbEle" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label7" runat="server">GPS坐标X：</asp:Label></td><td><asp:TextBox id="tbx" runat="server">0</asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label8" runat="server">GPS坐标Y：</asp:Label></td><td><asp:TextBox id="tby" runat="server">0</asp:TextBox></td></tr>
	<tr><td colspan="2" align="center"><asp:Button id="Button1" runat="server" Text="确定"></asp:Button>
		<asp:Button id="Button2" runat="server" Text="返回"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
