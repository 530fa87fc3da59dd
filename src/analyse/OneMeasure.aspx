<%@ Page language="c#" Codebehind="OneMeasure.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.OneMeasure" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>压力曲线</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<input type="hidden" id="hdn_data" runat="server"><input type="hidden" id="hdn_datainfo" runat="server"><input type="hidden" id="hdn_dataname" runat="server"><input type="hidden" id="hdn_xinterval" runat="server">
<input type="hidden" id="hdn_max" runat="server"><input type="hidden" id="hdn_min" runat="server"><input type="hidden" id="hdn_up" runat="server"><input type="hidden" id="hdn_down" runat="server">
<table width="100%">
	<tr><td id="td_title" runat="server" align="center" style="font-size:12pt;font-weight:bold"></td></tr>
	<tr><td id="td_datetime" runat="server"></td></tr>
	<tr><td>压力<span id="s_unit" runat="server"></span>　<asp:Button id="Button1" runat="server" Text="显示数据表"></asp:Button></td></tr>
	<tr id="tr_chart" runat="server"><td><canvas id="chart" width="800" height="320"></canvas></td></tr>
	<tr id="tr_table" runat="server"><td><asp:DataGrid id="DataGrid1" runat="server" BorderWidth="1" CellPadding="2" Font-Size="9pt" AllowPaging="True" PageSize="25">
		<PagerStyle Mode="NumericPages"></PagerStyle></asp:DataGrid></td></tr>
</table>
</form>
</body>
</html>
