<%@ Page language="c#" Codebehind="DataCheck.cs" AutoEventWireup="false" Inherits="DataCheck._default" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Frameset//EN">
<html>
<head>
<title>管网压力流量监测系统</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<frameset rows="78,*" border="0" frameborder="0">
	<frame name="top" src="top.aspx" scrolling="no" noresize>
	<frameset cols="230,*" border="1" frameborder="1">
		<frame name="left" src="left/left.aspx" scrolling="no">
		<frame name="main" src="main.aspx">
	</frameset>
</frameset>
</html>
