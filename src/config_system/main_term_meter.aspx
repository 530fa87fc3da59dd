<%@ Page language="c#" Codebehind="main_term_meter.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.config_system.main_term_meter" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Frameset//EN">
<html>
<head>
<title>系统配置</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<frameset cols="330,*">
	<frame name="left_frame" src="left_frame.aspx">
	<frameset rows="60%,*">
		<frame name="right_frame_term" src="right_frame_term.aspx">
		<frame name="right_frame_meter" src="right_frame_meter.aspx">
	</frameset>
</frameset>
</html>
