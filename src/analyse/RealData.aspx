<%@ Page language="c#" Codebehind="RealData.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.RealData" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>实时数据</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td{font-size:9pt} .td_top{font-weight:bold;background:#dde4ee}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<table width="100%">
	<tr><td id="td_title" runat="server" align="center" style="font-size:12pt;font-weight:bold">实时数据报表</td></tr>
	<tr><td id="td_term" runat="server"></td></tr>
	<tr><td id="td_datetime" runat="server"></td></tr>
	<tr><td>
		<asp:DataGrid id="DataGrid1" runat="server" AllowPaging="True" PageSize="25" BorderColor="#808080" CellPadding="2" Width="100%">
			<PagerStyle Mode="NumericPages" />
		</asp:DataGrid>
	</td></tr>
	<tr><td>共 <asp:Label id="RD_lab_count" runat="server" /> 页，第 <asp:Label id="RD_lab_position" runat="server" /> 页</td></tr>
</table>
</form>
</body>
</html>
