<%@ Page language="c#" Codebehind="query_comm.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.query_comm" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>通讯主机查询结果</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server" Font-Bold="True">通讯主机查询结果</asp:Label>
<asp:DataGrid id="dgComm" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="CommID" HeaderText="通讯主机编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="CommName" HeaderText="通讯主机名称"></asp:BoundColumn>
		<asp:BoundColumn DataField="MobileNo" HeaderText="移动通讯号"></asp:BoundColumn>
		<asp:BoundColumn DataField="COMPortID" HeaderText="串行口"></asp:BoundColumn>
		<asp:BoundColumn DataField="CommSpeed" HeaderText="通讯速率"></asp:BoundColumn>
		<asp:BoundColumn DataField="ReceiveCycle" HeaderText="接收扫描周期"></asp:BoundColumn>
		<asp:BoundColumn DataField="Note" HeaderText="备注"></asp:BoundColumn>
		<asp:ButtonColumn Text="修改" CommandName="myEdit"></asp:ButtonColumn>
		<asp:HyperLinkColumn Text="终端" DataNavigateUrlField="CommID" DataNavigateUrlFormatString="query_term.aspx?CommID={0}"></asp:HyperLinkColumn>
	</Columns>
</asp:DataGrid>
<table cellpadding="3">
	<tr><td><asp:Label id="Label8" runat="server">通讯主机编号</asp:Label></td><td><asp:Label id="lbID" runat="server"></asp:Label></td>
		<td><asp:Label id="Label3" runat="server">通讯主机名称</asp:Label></td><td><asp:TextBox id="tbName" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label4" runat="server">移动通讯号</asp:Label></td><td><asp:TextBox id="tbNo" runat="server"></asp:TextBox></td>
		<td><asp:Label id="Label6" runat="server">串行口</asp:Label></td><td><asp:TextBox id="tbCom" runat="server"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label7" runat="server">通讯速率</asp:Label></td><td><asp:TextBox id="tbSpeed" runat="server"></asp:TextBox></td>
		<td><asp:Label id="Label9" runat="server">接收扫描周期</asp:Label></td><td><asp:TextBox id="tbCycle" runat="server"></asp:TextBox></td></tr>
	<tr><td>备注</td><td colspan="3"><asp:TextBox id="tbNote" runat="server" Width="300px"></asp:TextBox></td></tr>
</table>
<asp:Button id="btSave" runat="server" Text="保存" Enabled="False"></asp:Button>
<asp:Button id="btDel" runat="server" Text="删除" Enabled="False"></asp:Button>
<asp:Button id="btBack" runat="server" Text="返回查询"></asp:Button>
</form>
</body>
</html>
