<%@ Page language="c#" Codebehind="main.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.main" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>main</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<p>欢迎使用管网压力流量监测系统，请从上方菜单选择功能。</p>
</body>
</html>
