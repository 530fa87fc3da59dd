<%@ Page language="c#" Codebehind="left_ms.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.left.left_ms" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>left_ms</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table>
	<tr><td>区域：</td></tr>
	<tr><td><asp:DropDownList id="ddl_Area" runat="server">
		<asp:ListItem Value="area1">市区</asp:ListItem>
	</asp:DropDownList></td></tr>
	<tr><td><asp:Button id="btn_Submit" runat="server" Text="进入"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
