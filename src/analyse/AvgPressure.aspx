<%@ Page language="c#" Codebehind="AvgPressure.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.AvgPressure" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>平均压力</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,button{font-size:9pt} tr[itemtype=alternating]{background:#eef} .textinput{width:70px}</style>
<script language="javascript">
// 右键点中一行：记下行号，在鼠标处显示保存/删除菜单
function displaymenu(i)
{
	var e=window.event;
	if(e) e.preventDefault();
	document.getElementById('hdn_selectid').value=i;
	var m=document.getElementById('menu');
	m.style.left=(e ? e.pageX : 0)+'px';
	m.style.top=(e ? e.pageY : 0)+'px';
	m.style.display='';
}
// 压力值只收数字和小数点
function txt_onkeypress(id)
{
	var k=window.event.keyCode;
	if((k<48||k>57) && k!=46) window.event.returnValue=false;
}
// 标志只收数字和负号
function txt_onkeypress2(id)
{
	var k=window.event.keyCode;
	if((k<48||k>57) && k!=45) window.event.returnValue=false;
}
</script>
</head>
<body onclick="document.getElementById('menu').style.display='none'">
<form id="Form1" method="post" runat="server">
<input type="hidden" id="hdn_p" runat="server">
<input type="hidden" id="hdn_selectid" runat="server">
<div id="menu" style="display:none;position:absolute;background:#fff;border:1px solid #888;padding:2px">
	<button id="btn_save" runat="server">保存</button><br>
	<input type="button" id="btn_del" runat="server" value="删除">
</div>
<table width="100%">
	<tr><td colspan="2" align="center" style="font-size:12pt;font-weight:bold">人工日检测数据</td></tr>
	<tr><td id="td_measure" runat="server"></td><td id="td_date" runat="server"></td></tr>
	<tr><td id="td_pressure" runat="server"></td><td>(右键点行可保存或删除该行)</td></tr>
	<tr><td valign="top" width="50%">
		<table id="tbl_left" runat="server" width="100%" border="1" cellspacing="0"><tr><td>时间</td><td>压力</td><td>标志</td></tr></table>
	</td><td valign="top" width="50%">
		<table id="tbl_right" runat="server" width="100%" border="1" cellspacing="0"><tr><td>时间</td><td>压力</td><td>标志</td></tr></table>
	</td></tr>
	<tr><td colspan="2">
		<table id="tbl_add" runat="server"><tr><td>添加时间(时:分:秒)：<asp:TextBox id="TextBox1" runat="server"></asp:TextBox>
			<asp:Button id="btn_addok" runat="server" Text="确定"></asp:Button></td></tr></table>
	</td></tr>
	<tr><td colspan="2"><input type="button" id="btn_add" runat="server" value="添加">
		<asp:Button id="Button1" runat="server" Text="统计"></asp:Button></td></tr>
	<tr><td id="td_count" runat="server"></td><td id="td_hgcount" runat="server"></td></tr>
	<tr><td id="td_ap" runat="server" colspan="2"></td></tr>
</table>
</form>
</body>
</html>
