<%@ Page language="c#" Codebehind="query_term.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.query_term" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>终端查询结果</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<b>终端</b>
<asp:DataGrid id="dgTerm" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="TermID" HeaderText="终端编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="TermName" HeaderText="终端名称"></asp:BoundColumn>
		<asp:BoundColumn DataField="Type" HeaderText="型号"></asp:BoundColumn>
		<asp:BoundColumn DataField="MobileNo" HeaderText="移动通讯号"></asp:BoundColumn>
		<asp:BoundColumn DataField="InstallAddr" HeaderText="安装地址"></asp:BoundColumn>
		<asp:BoundColumn DataField="CommID" HeaderText="通讯主机编号"></asp:BoundColumn>
		<asp:HyperLinkColumn Text="检测量" DataNavigateUrlField="TermID" DataNavigateUrlFormatString="query_meter.aspx?TermID={0}"></asp:HyperLinkColumn>
		<asp:ButtonColumn Text="发送" CommandName="Send"></asp:ButtonColumn>
		<asp:ButtonColumn Text="端口设置" CommandName="setting"></asp:ButtonColumn>
		<asp:ButtonColumn Text="删除" CommandName="Delete"></asp:ButtonColumn>
	</Columns>
</asp:DataGrid>
<asp:Label id="Label1" runat="server" Visible="False">终端型号</asp:Label><asp:DropDownList id="ddlLogType" runat="server" Visible="False"></asp:DropDownList>
<asp:Button id="btAdd" runat="server" Text="增加终端" Visible="False"></asp:Button>
<asp:Button id="btBackComm" runat="server" Text="返回通讯主机" Visible="False"></asp:Button>
<asp:Button id="btBack" runat="server" Text="返回查询"></asp:Button>
</form>
</body>
</html>
