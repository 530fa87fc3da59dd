<%@ Page language="c#" Codebehind="OperateReport.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.OperateReport" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>运行报表</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td{font-size:9pt} .td_top{font-weight:bold;background:#dde4ee}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<table width="100%">
	<tr><td id="td_termname" runat="server"></td><td id="td_measurename" runat="server"></td><td id="td_unit" runat="server"></td>
		<td id="td_datetime" runat="server"></td><td align="right"><asp:Button id="Button1" runat="server" /></td></tr>
	<tr id="tr_chart" runat="server"><td colspan="5"><div id="div_chart" runat="server"><cc:ChartPolineReport id="Chat1" runat="server" /></div></td></tr>
	<tr id="tr_table" runat="server"><td colspan="5">
		<asp:DataGrid id="DataGrid1" runat="server" AllowPaging="True" PageSize="25" BorderColor="#808080" CellPadding="2" Width="100%">
			<PagerStyle Mode="NumericPages" />
		</asp:DataGrid>
		共 <asp:Label id="OR_lab_count" runat="server" /> 页，第 <asp:Label id="OR_lab_position" runat="server" /> 页
	</td></tr>
</table>
</form>
</body>
</html>
