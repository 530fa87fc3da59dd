<%@ Page language="c#" Codebehind="PolinReport.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.PolinReport" %>
<%@ Register TagPrefix="cc" Namespace="Controls.Custom" Assembly="DataCheck" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>测点日曲线</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<div id="div_title" runat="server" style="font-size:12pt;font-weight:bold;text-align:center"></div>
<cc:ChartPolineReport id="Chat1" runat="server" />
<asp:TextBox id="TextBox1" runat="server" Visible="False" />
</form>
</body>
</html>
