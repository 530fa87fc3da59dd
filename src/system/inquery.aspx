<%@ Page language="c#" Codebehind="inquery.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.inquery" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>设备查询</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server" Font-Bold="True">设备查询</asp:Label>
<table cellpadding="3">
	<tr><td>查询对象</td><td><asp:DropDownList id="ddpQuery" runat="server" AutoPostBack="True">
		<asp:ListItem Value="Comm">通讯主机</asp:ListItem>
		<asp:ListItem Value="Term">终端</asp:ListItem>
		<asp:ListItem Value="Meter">检测量</asp:ListItem>
	</asp:DropDownList></td></tr>
	<tr><td><asp:Label id="lbID" runat="server">编号</asp:Label></td><td><asp:TextBox id="tbID" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="lbName" runat="server">名称</asp:Label></td><td><asp:TextBox id="tbName" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="lbMobile" runat="server">移动通讯号</asp:Label></td><td><asp:TextBox id="tbMobileNo" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="lbType" runat="server">类型</asp:Label></td><td><asp:DropDownList id="ddlType" runat="server"></asp:DropDownList></td></tr>
	<tr><td><asp:Label id="lbAddr" runat="server">安装地址</asp:Label></td><td><asp:TextBox id="tbAddr" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="lbCommID" runat="server">通讯主机编号</asp:Label></td><td><asp:TextBox id="tbCommID" runat="server"></asp:TextBox></td></tr>
	<tr><td></td><td><asp:Button id="btQuery" runat="server" Text="查询"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
