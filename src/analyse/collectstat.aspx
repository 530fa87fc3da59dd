<%@ Page language="c#" Codebehind="CollectStat.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.CollectStat" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>统计分析</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<div align="center" style="font-size:12pt;font-weight:bold"><span id="lbl_title" runat="server"></span></div>
<div><span id="lbl_date" runat="server"></span>&nbsp;&nbsp;<span id="lbl_sp" runat="server"></span></div>
<asp:DataGrid id="DataGrid1" runat="server" Width="100%" BorderWidth="1" CellPadding="2" Font-Size="9pt"></asp:DataGrid>
</form>
</body>
</html>
