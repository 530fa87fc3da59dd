<%@ Page language="c#" Codebehind="groupset.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyseset.groupset" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>groupset</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
function delgroup()
{
	if(document.getElementById('ddl_group').selectedIndex<0) return;
	if(!confirm('确定删除该分组吗？')) return;
	document.getElementById('hdn_status').value='delgroup';
	document.getElementById('Form1').submit();
}
</script>
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<input type="hidden" id="hdn_status" runat="server">
<table border="1" cellspacing="0" cellpadding="4" style="font-size:9pt">
	<tr><td>分组：</td><td><asp:DropDownList id="ddl_group" runat="server" AutoPostBack="True"></asp:DropDownList>
		<asp:Button id="btn_groupadd" runat="server" Text="新增"></asp:Button>
		<asp:Button id="btn_groupedit" runat="server" Text="修改"></asp:Button>
		<input type="button" id="btn_groupdel" runat="server" value="删除" onclick="delgroup()"></td></tr>
	<tr id="tr_add" runat="server"><td id="td_groupname" runat="server">分组名称：</td><td><asp:TextBox id="txt_name" runat="server"></asp:TextBox>
		备注：<asp:TextBox id="txt_note" runat="server"></asp:TextBox>
		<asp:Button id="btn_groupsave" runat="server" Text="保存"></asp:Button>
		<asp:Button id="btn_groupcancel" runat="server" Text="取消"></asp:Button></td></tr>
	<tr id="tr_measure" runat="server"><td colspan="2">
		<table style="font-size:9pt"><tr>
			<td>未分组测点<br><asp:ListBox id="lb_nogroup" runat="server" Rows="15" Width="160px"></asp:ListBox></td>
			<td><asp:Button id="btn_add" runat="server" Text="加入 >>"></asp:Button><br><br>
				<asp:Button id="btn_delete" runat="server" Text="<< 移出"></asp:Button></td>
			<td>组内测点<br><asp:ListBox id="lb_group" runat="server" Rows="15" Width="160px"></asp:ListBox></td>
			<td><asp:Button id="btn_up" runat="server" Text="上移"></asp:Button><br><br>
				<asp:Button id="btn_down" runat="server" Text="下移"></asp:Button></td>
		</tr></table>
	</td></tr>
</table>
</form>
</body>
</html>
