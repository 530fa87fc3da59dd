<%@ Page language="c#" Codebehind="MapSelect.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyseset.MapSelect" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>MapSelect</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="margin:0;font-size:9pt">
<form id="Form1" method="post" runat="server">
<div id="div_map" runat="server" style="position:relative;width:800px;height:600px;background-image:url(../image/shmap.gif)">
	<div style="position:absolute;left:30px;top:10px;font-size:12pt;font-weight:bold;color:#000066">请选择要布置测点的区域</div>
	<a id="area1" href="mapset.aspx?regionid=1" style="position:absolute;left:300px;top:250px;font-size:12pt;font-weight:bold;color:#000066">市区</a>
</div>
</form>
</body>
</html>
