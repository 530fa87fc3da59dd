<%@ Page language="c#" Codebehind="left_frame.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.config_system.left_frame" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>通讯主机</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
// 先载入主机列表，再载入主机详细
function display()
{
	document.getElementById('comm_list').src='left_frame_comm.aspx';
	document.getElementById('comm_details').src='left_frame_comm_details.aspx';
}
</script>
</head>
<body style="margin:2px;font-size:9pt">
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server" Font-Bold="True">通讯主机</asp:Label>
<iframe id="comm_list" name="comm_list" src="about:blank" width="100%" height="240" frameborder="0"></iframe>
<iframe id="comm_details" name="comm_details" src="about:blank" width="100%" height="330" frameborder="0"></iframe>
</form>
</body>
</html>
