<%@ Page language="c#" Codebehind="left_frame_comm.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.config_system.left_frame_comm" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>通讯主机列表</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input{font-size:9pt}</style>
<script language="javascript">
// 本页在 left_frame 的 comm_list 中；主机详细在 comm_details，终端在 right_frame_term，检测量在 right_frame_meter
function details(){ return parent.frames['comm_details'].document.Form1; }
function term(){ return parent.parent.frames['right_frame_term'].document.Form1; }
function meter(){ return parent.parent.frames['right_frame_meter'].document.Form1; }
function Handle_MouseOver(row){ row.oldColor=row.style.backgroundColor; row.style.backgroundColor='#E8EAD0'; }
function Handle_MouseOut(row){ row.style.backgroundColor=row.oldColor; }
function comm_click(row)
{
	var f=document.Form1;
	if(f.btEditComm.value=='返回')
	{
		if(!confirm('正在修改通讯主机，放弃修改吗？')) return;
		details().btBack.click();
		f.edit_blocked.click();
		return;
	}
	f.hidden_comm.value=row.cells[0].innerText;
	var d=details(); d.hidden_comm_details.value=f.hidden_comm.value; d.btRefresh.click();
	var t=term(); t.Hidden_comm.value=f.hidden_comm.value; t.btbycommid.click();
	f.change_color.click();
}
function scroll_to_select()
{
	for(var i=0;document.getElementById('click_id_'+i);i++)
	{
		var row=document.getElementById('click_id_'+i);
		if(row.cells[0].innerText==document.Form1.hidden_comm.value) row.scrollIntoView(false);
	}
}
function add_comm(){ details().btAdd.click(); }
function edit_state()
{
	if(parent.frames['comm_details'].document.getElementById('lbCommID').innerText=='') document.Form1.btEditBack.click();
	else details().btEdit.click();
}
function back_state(){ details().btBack.click(); document.Form1.bt_back.click(); }
function is_save(){ if(confirm('确定保存通讯主机吗？')) details().btsave.click(); }
function is_del(){ if(confirm('确定删除通讯主机 '+document.Form1.hidden_comm.value+' 吗？')) document.Form1.del_comm.click(); }
// 保存后：在右边显示该主机的终端
function new_comm_ok(){ var t=term(); t.Hidden_comm.value=document.Form1.hidden_comm.value; t.btbycommid.click(); }
// 删除后：清空主机详细、终端与检测量
function down_del()
{
	details().btDel.click();
	var t=term(); t.Hidden_comm.value=''; t.btbycommid.click();
	var m=meter(); m.hidden_term.value=''; m.btbytermid.click();
}
</script>
</head>
<body style="margin:0">
<form id="Form1" method="post" runat="server">
<div style="height:190px;overflow:auto">
<asp:DataGrid id="dgComm" runat="server" AutoGenerateColumns="False" Width="100%" CellPadding="2" BorderWidth="1" BackColor="#F7F7F7">
	<HeaderStyle BackColor="#C8CAA8" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="commid" HeaderText="编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="commname" HeaderText="通讯主机名称"></asp:BoundColumn>
	</Columns>
</asp:DataGrid>
</div>
<input id="hidden_comm" type="hidden" runat="server">
<asp:Button id="btAddComm" runat="server" Text="新增"></asp:Button>
<asp:Button id="btEditComm" runat="server" Text="修改"></asp:Button>
<asp:Button id="btSaveComm" runat="server" Text="保存" Enabled="False"></asp:Button>
<asp:Button id="btDelComm" runat="server" Text="删除"></asp:Button>
<div style="display:none">
<input id="btEditBack" type="button" runat="server">
<input id="bt_back" type="button" runat="server">
<input id="saved" type="button" runat="server">
<input id="del_comm" type="button" runat="server">
<input id="change_color" type="button" runat="server">
<input id="edit_blocked" type="button" runat="server">
</div>
</form>
</body>
</html>
