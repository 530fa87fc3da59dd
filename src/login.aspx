<%@ Page language="c#" Codebehind="login.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.login" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>管网压力流量监测系统 - 登录</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form id="Form1" method="post" runat="server">
<table align="center" style="margin-top:120px">
	<tr><th colspan="2">管网压力流量监测系统</th></tr>
	<tr><td>用户名：</td><td><input id="account" type="text" runat="server"></td></tr>
	<tr><td>密&nbsp;&nbsp;码：</td><td><input id="pwd" type="password" runat="server"></td></tr>
	<tr><td colspan="2" align="center"><input id="login" type="submit" value="登录"></td></tr>
</table>
</form>
</body>
</html>
