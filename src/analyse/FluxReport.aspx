<%@ Page language="c#" Codebehind="FluxReport.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.FluxReport" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>流量报表</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table width="100%">
	<tr><td id="td_title" runat="server" align="center" style="font-size:12pt;font-weight:bold"></td></tr>
	<tr><td id="td_measure" runat="server"></td></tr>
	<tr><td id="td_datetime" runat="server"></td></tr>
	<tr><td><asp:DataGrid id="DataGrid1" runat="server" Width="100%" BorderWidth="1" CellPadding="2" Font-Size="9pt" AllowPaging="True" PageSize="25">
		<PagerStyle Mode="NumericPages"></PagerStyle>
	</asp:DataGrid></td></tr>
	<tr><td>第 <asp:Label id="FR_lab_position" runat="server"></asp:Label> 页 / 共 <asp:Label id="FR_lab_count" runat="server"></asp:Label> 页</td></tr>
</table>
</form>
</body>
</html>
