<%@ Page language="c#" Codebehind="DataAnalyse2.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.DataAnalyse2" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>阈值查询</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
// 点击一行：在新窗口中打开该测压点当天的时压力曲线
function measure_click(measureid,date)
{
	window.open('dataanalyse.aspx?type=1&measureid='+encodeURIComponent(measureid)+'&date='+encodeURIComponent(date));
}
function Handle_MouseOver(row){row.style.backgroundColor='#e0e8ff';}
function Handle_MouseOut(row){row.style.backgroundColor='';}
</script>
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table width="100%">
	<tr><td id="td_title" runat="server" align="center" style="font-size:12pt;font-weight:bold">阈值查询</td></tr>
	<tr><td id="td_measure" runat="server"></td></tr>
	<tr><td id="td_datetime" runat="server"></td></tr>
	<tr><td id="td_condition" runat="server"></td></tr>
	<tr><td><asp:DataGrid id="DataGrid1" runat="server" Width="100%" BorderWidth="1" CellPadding="2" Font-Size="9pt" AllowPaging="True" PageSize="25">
		<PagerStyle Mode="NumericPages"></PagerStyle></asp:DataGrid></td></tr>
	<tr><td>第<asp:Label id="DA_lab_position" runat="server"></asp:Label>页 / 共<asp:Label id="DA_lab_count" runat="server"></asp:Label>页</td></tr>
</table>
</form>
</body>
</html>
