<%@ Page language="c#" Codebehind="RealTimeMap.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.RealTimeMap" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>RealTimeMap</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="margin:0">
<form id="Form1" method="post" runat="server">
<table cellpadding="0" cellspacing="0">
	<tr><td id="td_map" runat="server" width="800" height="600" valign="top">
		<div id="div_map" runat="server" style="position:relative;width:800px;height:600px">
			<iframe id="refresh" runat="server" width="800" height="600" frameborder="0" allowtransparency="true" style="background-color:transparent"></iframe>
		</div>
	</td></tr>
</table>
</form>
</body>
</html>
