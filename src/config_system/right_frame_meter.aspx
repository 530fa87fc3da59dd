<%@ Page language="c#" Codebehind="right_frame_meter.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.config_system.right_frame_meter" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>检测量配置</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt} td{white-space:nowrap}</style>
<script language="javascript">
// 本页是 main_term_meter 的 right_frame_meter；终端由 right_frame_term 经 hidden_term 与 btbytermid 选定
function Handle_MouseOver(row){ row.oldColor=row.style.backgroundColor; row.style.backgroundColor='#E0ECF4'; }
function Handle_MouseOut(row){ row.style.backgroundColor=row.oldColor; }
function meter_click(row)
{
	var f=document.Form1;
	if(f.btEdit.value=='返回'){ alert('请先保存或返回正在修改的检测量！'); return; }
	f.hidden_meter.value=row.cells[0].innerText;
	f.btDisplay.click();
}
function scroll_to_select()
{
	for(var i=0;document.getElementById('click_id_'+i);i++)
	{
		var row=document.getElementById('click_id_'+i);
		if(row.cells[0].innerText==document.Form1.hidden_meter.value) row.scrollIntoView(false);
	}
}
function is_add(){ if(confirm('确定给终端 '+document.getElementById('lbTermDis').innerText+' 新增检测量吗？')) document.Form1.is_add_back.click(); }
function edit_check(){ if(confirm('确定修改检测量 '+document.Form1.lbmeasureid.value+' 吗？')) document.Form1.is_edit.click(); }
function cancel(){ document.Form1.bt_confirm_back.click(); }
function is_save(){ if(confirm('确定保存检测量吗？')) document.Form1.bt_is_save.click(); }
function is_del(){ if(confirm('确定删除检测量 '+document.Form1.lbmeasureid.value+' 吗？')) document.Form1.del_meter.click(); }
function is_edit_port(){ if(confirm('确定修改端口吗？')) document.Form1.edit_port_back.click(); }
function save_port(){ if(confirm('确定保存端口吗？')) document.Form1.save_port.click(); else document.Form1.bt_cancel_save_port.click(); }
</script>
</head>
<body style="margin:2px">
<form id="Form1" method="post" runat="server">
<table width="100%" cellspacing="0" cellpadding="0">
<tr><td valign="top" width="190">
	<asp:Label id="Label35" runat="server" Font-Bold="True">终端：</asp:Label><asp:Label id="lbTermDis" runat="server"></asp:Label>
	<div style="height:120px;overflow:auto">
	<asp:DataGrid id="dgMeter" runat="server" AutoGenerateColumns="False" Width="100%" CellPadding="2" BorderWidth="1" BackColor="#9CC1D5">
		<HeaderStyle BackColor="#7FA9C4" Font-Bold="True"></HeaderStyle>
		<Columns>
			<asp:BoundColumn DataField="measureid" HeaderText="检测量编号"></asp:BoundColumn>
			<asp:BoundColumn DataField="measurename" HeaderText="检测量名称"></asp:BoundColumn>
		</Columns>
	</asp:DataGrid>
	</div>
	<asp:Label id="Label16" runat="server">新增检测量类型</asp:Label><asp:DropDownList id="ddlallmeter" runat="server"></asp:DropDownList>
</td>
<td valign="top">
<table cellpadding="2" cellspacing="0" border="1" style="border-collapse:collapse">
	<tr><td><asp:Label id="Label2" runat="server">检测量编号</asp:Label></td><td><asp:TextBox id="lbmeasureid" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label9" runat="server">检测量名称</asp:Label></td><td><asp:TextBox id="tbmeasurename" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label28" runat="server">安装日期</asp:Label></td><td><asp:TextBox id="tbdate" runat="server" ReadOnly="True" Width="100px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label14" runat="server">信号类型</asp:Label></td><td><asp:DropDownList id="ddltype" runat="server" Enabled="False">
			<asp:ListItem Value="0">模拟量</asp:ListItem>
			<asp:ListItem Value="1">数字量</asp:ListItem>
		</asp:DropDownList></td>
		<td><asp:Label id="Label15" runat="server">是否启用</asp:Label></td><td><asp:DropDownList id="ddlopen" runat="server" Enabled="False">
			<asp:ListItem Value="0">否</asp:ListItem>
			<asp:ListItem Value="1">是</asp:ListItem>
		</asp:DropDownList></td>
		<td><asp:Label id="Label3" runat="server">单位</asp:Label></td><td><asp:TextBox id="tbunit" runat="server" ReadOnly="True" Width="100px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label4" runat="server">量程</asp:Label></td><td><asp:TextBox id="tbrange" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label11" runat="server">最大值</asp:Label></td><td><asp:TextBox id="tbmax" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label12" runat="server">最小值</asp:Label></td><td><asp:TextBox id="tbmin" runat="server" ReadOnly="True" Width="100px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label6" runat="server">精度</asp:Label></td><td><asp:TextBox id="tbprecision" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label7" runat="server">小数位数</asp:Label></td><td><asp:TextBox id="tbdecimal" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label13" runat="server">突变范围</asp:Label></td><td><asp:TextBox id="tbratio" runat="server" ReadOnly="True" Width="100px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label8" runat="server">比例系数</asp:Label></td><td><asp:TextBox id="tbscale" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label10" runat="server">偏移量</asp:Label></td><td><asp:TextBox id="tboffset" runat="server" ReadOnly="True" Width="80px"></asp:TextBox></td>
		<td><asp:Label id="Label5" runat="server">标高</asp:Label></td><td><asp:TextBox id="tbelevation" runat="server" ReadOnly="True" Width="100px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label17" runat="server">越限上报</asp:Label></td><td><asp:DropDownList id="ddl_Limit" runat="server" Enabled="False">
			<asp:ListItem Value="0">否</asp:ListItem>
			<asp:ListItem Value="1">是</asp:ListItem>
		</asp:DropDownList></td>
		<td><asp:Label id="Label18" runat="server">突变上报</asp:Label></td><td><asp:DropDownList id="ddl_Change" runat="server" Enabled="False">
			<asp:ListItem Value="0">否</asp:ListItem>
			<asp:ListItem Value="1">是</asp:ListItem>
		</asp:DropDownList></td>
		<td><asp:Label id="Label1" runat="server">备注</asp:Label></td><td><asp:TextBox id="tbnote" runat="server" ReadOnly="True" Width="100px"></asp:TextBox></td></tr>
</table>
<asp:Button id="btAdd" runat="server" Text="新增"></asp:Button>
<input id="btEdit" type="button" value="修改" runat="server">
<asp:Button id="btSave" runat="server" Text="保存" Enabled="False"></asp:Button>
<asp:Button id="btDel" runat="server" Text="删除"></asp:Button>
</td>
<td valign="top" width="150">
	<asp:DataGrid id="dgPort" runat="server" AutoGenerateColumns="False" CellPadding="2" BorderWidth="1">
		<HeaderStyle BackColor="#7FA9C4" Font-Bold="True"></HeaderStyle>
		<Columns>
			<asp:BoundColumn DataField="measureid" HeaderText="检测量编号"></asp:BoundColumn>
			<asp:TemplateColumn HeaderText="端口">
				<ItemTemplate>
					<asp:DropDownList id="ddlport" runat="server" SelectedIndex='<%# get_num(DataBinder.Eval(Container.DataItem,"portid").ToString()) %>'>
						<asp:ListItem Value="00">00</asp:ListItem>
						<asp:ListItem Value="01">01</asp:ListItem>
						<asp:ListItem Value="02">02</asp:ListItem>
						<asp:ListItem Value="03">03</asp:ListItem>
						<asp:ListItem Value="04">04</asp:ListItem>
						<asp:ListItem Value="05">05</asp:ListItem>
						<asp:ListItem Value="06">06</asp:ListItem>
						<asp:ListItem Value="07">07</asp:ListItem>
						<asp:ListItem Value="98">98</asp:ListItem>
						<asp:ListItem Value="99">99</asp:ListItem>
					</asp:DropDownList>
				</ItemTemplate>
			</asp:TemplateColumn>
		</Columns>
	</asp:DataGrid>
	<asp:Button id="editPort" runat="server" Text="修改端口"></asp:Button>
</td></tr>
</table>
<input id="hidden_term" type="hidden" runat="server">
<input id="hidden_meter" type="hidden" runat="server">
<div style="display:none">
<input id="btbytermid" type="button" runat="server">
<input id="btDisplay" type="button" runat="server">
<input id="is_add_back" type="button" runat="server">
<input id="is_edit" type="button" runat="server">
<input id="bt_is_save" type="button" runat="server">
<input id="bt_confirm_back" type="button" runat="server">
<input id="del_meter" type="button" runat="server">
<input id="edit_port_back" type="button" runat="server">
<input id="save_port" type="button" runat="server">
<input id="bt_cancel_save_port" type="button" runat="server">
</div>
</form>
</body>
</html>
