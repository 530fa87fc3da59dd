<%@ Page language="c#" Codebehind="right_frame_term.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.config_system.right_frame_term" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>终端配置</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt} td{white-space:nowrap}</style>
<script language="javascript">
// 本页是 main_term_meter 的 right_frame_term；检测量在 right_frame_meter
function meter(){ return parent.frames['right_frame_meter'].document.Form1; }
function show_meter(termid){ var m=meter(); m.hidden_term.value=termid; m.btbytermid.click(); }
function Handle_MouseOver(row){ row.oldColor=row.style.backgroundColor; row.style.backgroundColor='#DCDDC8'; }
function Handle_MouseOut(row){ row.style.backgroundColor=row.oldColor; }
function term_click(row)
{
	var f=document.Form1;
	if(f.btEdit.value=='返回'){ alert('请先保存或返回正在修改的终端！'); return; }
	f.hidden_term.value=row.cells[0].innerText;
	show_meter(f.hidden_term.value);
	f.btDisplay.click();
}
function scroll_to_select()
{
	for(var i=0;document.getElementById('click_id_'+i);i++)
	{
		var row=document.getElementById('click_id_'+i);
		if(row.cells[0].innerText==document.Form1.hidden_term.value) row.scrollIntoView(false);
	}
}
function is_add(){ if(confirm('确定在通讯主机 '+document.getElementById('lbCommDis').innerText+' 下新增终端吗？')) document.Form1.is_add_back.click(); }
function edit_check(){ if(confirm('确定修改终端 '+document.getElementById('lbtermid').innerText+' 吗？')) document.Form1.is_edit.click(); }
function cancel(){ document.Form1.bt_confirm_back.click(); }
function is_save(){ if(confirm('确定保存终端吗？')) document.Form1.bt_is_save.click(); }
function is_del(){ if(confirm('确定删除终端 '+document.getElementById('lbtermid').innerText+' 及其检测量吗？')) document.Form1.del_term.click(); }
function del_ok(){ show_meter(''); }
function is_send(){ if(confirm('确定向终端发送设置吗？')) document.Form1.is_send_back.click(); }
function new_add_term(termid){ show_meter(termid); }
</script>
</head>
<body style="margin:2px">
<form id="Form1" method="post" runat="server">
<table width="100%" cellspacing="0" cellpadding="0">
<tr><td valign="top" width="190">
	<asp:Label id="Label35" runat="server" Font-Bold="True">通讯主机：</asp:Label><asp:Label id="lbCommDis" runat="server"></asp:Label>
	<div style="height:260px;overflow:auto">
	<asp:DataGrid id="dgTerm" runat="server" AutoGenerateColumns="False" Width="100%" CellPadding="2" BorderWidth="1" BackColor="#ECEDDE">
		<HeaderStyle BackColor="#C8CAA8" Font-Bold="True"></HeaderStyle>
		<Columns>
			<asp:BoundColumn DataField="termid" HeaderText="终端编号"></asp:BoundColumn>
			<asp:BoundColumn DataField="termname" HeaderText="终端名称"></asp:BoundColumn>
		</Columns>
	</asp:DataGrid>
	</div>
	<asp:Label id="Label34" runat="server">新增终端型号</asp:Label><asp:DropDownList id="ddltermtype" runat="server"></asp:DropDownList>
</td>
<td valign="top">
<table cellpadding="2" cellspacing="0" border="1" style="border-collapse:collapse">
	<tr><td><asp:Label id="Label1" runat="server">终端编号</asp:Label></td><td><asp:Label id="lbtermid" runat="server"></asp:Label></td>
		<td><asp:Label id="Label2" runat="server">终端名称</asp:Label></td><td><asp:TextBox id="tbtermname" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label3" runat="server">型号</asp:Label></td><td><asp:Label id="lbtype" runat="server"></asp:Label></td>
		<td><asp:Label id="Label4" runat="server">所属通讯主机</asp:Label></td><td><asp:Label id="lbcommid" runat="server"></asp:Label></td></tr>
	<tr><td><asp:Label id="Label13" runat="server">传输方式</asp:Label></td><td><asp:DropDownList id="ddltranstype" runat="server" AutoPostBack="True" Enabled="False">
			<asp:ListItem Value="0">短信</asp:ListItem>
			<asp:ListItem Value="1">诺特网</asp:ListItem>
			<asp:ListItem Value="2">GPRS</asp:ListItem>
			<asp:ListItem Value="3">CDMA</asp:ListItem>
		</asp:DropDownList></td>
		<td><asp:Label id="Label5" runat="server">短信中心号码</asp:Label></td><td><asp:TextBox id="tbservicecentre" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label11" runat="server">移动通讯号</asp:Label></td><td><asp:TextBox id="tbmobileno" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label12" runat="server">厂商</asp:Label></td><td><asp:TextBox id="tbmanu" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label14" runat="server">安装位置</asp:Label></td><td><asp:TextBox id="tbloca" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label15" runat="server">安装日期</asp:Label></td><td><asp:TextBox id="tbdate" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label16" runat="server">安装地址</asp:Label></td><td><asp:TextBox id="tbaddr" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label30" runat="server">所属区域</asp:Label></td><td><asp:DropDownList id="ddlRegion" runat="server"></asp:DropDownList></td></tr>
	<tr><td><asp:Label id="Label17" runat="server">模拟量数</asp:Label></td><td><asp:TextBox id="tbanol" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label18" runat="server">脉冲量数</asp:Label></td><td><asp:TextBox id="tbdigi" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label19" runat="server">采样周期(秒)</asp:Label></td><td><asp:TextBox id="tbcoll" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label20" runat="server">定时开机</asp:Label></td><td><asp:DropDownList id="ddlopen" runat="server" Enabled="False">
			<asp:ListItem Value="0">否</asp:ListItem>
			<asp:ListItem Value="1">是</asp:ListItem>
		</asp:DropDownList></td></tr>
	<tr><td><asp:Label id="Label21" runat="server">保存周期(秒)</asp:Label></td><td><asp:TextBox id="tbsave" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label22" runat="server">开机时间1</asp:Label></td><td><asp:TextBox id="tbopen1" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label24" runat="server">上报周期(秒)</asp:Label></td><td><asp:TextBox id="tbsend" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label23" runat="server">开机时间2</asp:Label></td><td><asp:TextBox id="tbopen2" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label25" runat="server">低电压关闭线</asp:Label></td><td><asp:TextBox id="tbclose" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label27" runat="server">开机时间3</asp:Label></td><td><asp:TextBox id="tbopen3" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label26" runat="server">低电压报警线</asp:Label></td><td><asp:TextBox id="tbalert" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label28" runat="server">开机时间4</asp:Label></td><td><asp:TextBox id="tbopen4" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="lab_Tcp" runat="server">TCP端口</asp:Label></td><td><asp:TextBox id="txt_Tcp" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td>
		<td><asp:Label id="Label29" runat="server">开机时间5</asp:Label></td><td><asp:TextBox id="tbopen5" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="lab_Udp" runat="server">UDP端口</asp:Label></td><td><asp:TextBox id="txt_UDP" runat="server" ReadOnly="True" Width="110px"></asp:TextBox></td><td></td><td></td></tr>
</table>
<asp:Button id="btAdd" runat="server" Text="新增"></asp:Button>
<asp:Button id="btEdit" runat="server" Text="修改"></asp:Button>
<asp:Button id="btSave" runat="server" Text="保存" Enabled="False"></asp:Button>
<asp:Button id="btDel" runat="server" Text="删除"></asp:Button>
<asp:Button id="btSend" runat="server" Text="发送设置"></asp:Button>
<asp:Button id="Button2" runat="server" Text="召测数据"></asp:Button>
</td></tr>
</table>
<input id="Hidden_comm" type="hidden" runat="server">
<input id="hidden_term" type="hidden" runat="server">
<div style="display:none">
<input id="btbycommid" type="button" runat="server">
<input id="btDisplay" type="button" runat="server">
<input id="change_color" type="button" runat="server">
<input id="is_edit" type="button" runat="server">
<input id="is_add_back" type="button" runat="server">
<input id="is_send_back" type="button" runat="server">
<input id="bt_is_save" type="button" runat="server">
<input id="bt_confirm_back" type="button" runat="server">
<input id="del_term" type="button" runat="server">
</div>
</form>
</body>
</html>
