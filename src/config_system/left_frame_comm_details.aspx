<%@ Page language="c#" Codebehind="left_frame_comm_details.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.config_system.left_frame_comm_details" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>通讯主机详细</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
<script language="javascript">
// 本页在 left_frame 的 comm_details 中，按钮由 comm_list 中的主机列表点击
function list(){ return parent.frames['comm_list'].document.Form1; }
// 新增的主机已取得编号：列表进入修改状态
function add_back(){ list().btEditComm.click(); }
// 保存成功：列表刷新并选中该主机
function saved(){ var l=list(); l.hidden_comm.value=document.getElementById('lbCommID').innerText; l.saved.click(); }
</script>
</head>
<body style="margin:0">
<form id="Form1" method="post" runat="server">
<table cellpadding="2" cellspacing="0" border="1" style="border-collapse:collapse" width="100%">
	<tr><td><asp:Label id="Label1" runat="server">主机编号</asp:Label></td><td><asp:Label id="lbCommID" runat="server"></asp:Label></td></tr>
	<tr><td><asp:Label id="Label2" runat="server">主机名称</asp:Label></td><td><asp:TextBox id="tbCommName" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label8" runat="server">传输方式</asp:Label></td><td><asp:DropDownList id="ddltranstype" runat="server" AutoPostBack="True" Enabled="False">
		<asp:ListItem Value="0">短信</asp:ListItem>
		<asp:ListItem Value="1">诺特网</asp:ListItem>
		<asp:ListItem Value="2">GPRS</asp:ListItem>
		<asp:ListItem Value="3">CDMA</asp:ListItem>
	</asp:DropDownList></td></tr>
	<tr><td><asp:Label id="Label3" runat="server">移动通讯号</asp:Label></td><td><asp:TextBox id="tbMobileNo" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label5" runat="server">串行口</asp:Label></td><td><asp:TextBox id="tbCom" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label4" runat="server">通讯速率</asp:Label></td><td><asp:TextBox id="tbSpeed" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label6" runat="server">扫描周期</asp:Label></td><td><asp:TextBox id="tbCycle" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label9" runat="server">APN</asp:Label></td><td><asp:TextBox id="txt_APN" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label10" runat="server">DNS1</asp:Label></td><td><asp:TextBox id="txt_Dns1" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label11" runat="server">DNS2</asp:Label></td><td><asp:TextBox id="txt_Dns2" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label12" runat="server">IP地址</asp:Label></td><td><asp:TextBox id="txt_IP" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label7" runat="server">备注</asp:Label></td><td><asp:TextBox id="tbMemo" runat="server" ReadOnly="True" Width="150px"></asp:TextBox></td></tr>
</table>
<input id="hidden_comm_details" type="hidden" runat="server">
<div style="display:none">
<input id="btAdd" type="button" runat="server">
<input id="btEdit" type="button" runat="server">
<input id="btsave" type="button" runat="server">
<input id="btBack" type="button" runat="server">
<input id="btDel" type="button" runat="server">
<input id="btRefresh" type="button" runat="server">
</div>
</form>
</body>
</html>
