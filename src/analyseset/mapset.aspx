<%@ Page language="c#" Codebehind="mapset.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyseset.mapset" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>mapset</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>
.maplist{cursor:move;font-size:9pt;width:70px;white-space:nowrap;overflow:hidden}
.mapset,.mapset2,.mapset3{position:absolute;cursor:move;font-size:9pt;font-weight:bold;color:#000066;height:18px;white-space:nowrap}
.mapset{width:90px} .mapset2{width:115px} .mapset3{width:150px}
</style>
<script language="javascript">
// 拖动测点：从列表（list_n）或图上（set_n）按下开始，放在列表框内即移出地图
var sel=null, grab=null, movewin=null;
function $(id){ return document.getElementById(id); }
function pos(e){ var r=$('div_map').getBoundingClientRect(); return {x:e.clientX-r.left, y:e.clientY-r.top}; }
function nodeselect(i)
{
	var e=window.event, p=pos(e), set=$('set_'+i);
	sel=i;
	if(set.style.display=='none')
	{
		$('list_'+i).style.display='none';
		set.style.display='inline';
		set.style.left=(p.x-8)+'px'; set.style.top=(p.y-8)+'px';
	}
	grab={x:p.x-set.offsetLeft, y:p.y-set.offsetTop};
	e.preventDefault();
}
function nodemove(){}
function nodestop(){}
function moveliststart(){ var p=pos(window.event), w=$('div_window'); movewin={x:p.x-w.offsetLeft, y:p.y-w.offsetTop}; window.event.preventDefault(); }
function movelist(){}
function moveliststop(){}
document.onmousemove=function(e)
{
	var p=pos(e);
	if(sel!=null){ var s=$('set_'+sel); s.style.left=(p.x-grab.x)+'px'; s.style.top=(p.y-grab.y)+'px'; }
	else if(movewin!=null){ var w=$('div_window'); w.style.left=(p.x-movewin.x)+'px'; w.style.top=(p.y-movewin.y)+'px'; $('hdn_listpos').value=w.style.left+','+w.style.top; }
};
document.onmouseup=function(e)
{
	if(sel!=null)
	{
		var w=$('div_window'), s=$('set_'+sel);
		if(s.offsetLeft>=w.offsetLeft && s.offsetLeft<w.offsetLeft+w.offsetWidth && s.offsetTop>=w.offsetTop && s.offsetTop<w.offsetTop+w.offsetHeight)
		{	s.style.display='none'; $('list_'+sel).style.display='inline'; }
	}
	sel=null; movewin=null;
};
// 保存：每个测点 "测点编号,X,Y"，不在图上的为 0,0
function save()
{
	var info=[];
	for(var i=0;i<=parseInt($('hdn_maxid').value);i++)
	{
		var s=$('set_'+i), onmap=s.style.display!='none';
		info.push(s.getAttribute('index')+','+(onmap?Math.max(1,s.offsetLeft):0)+','+(onmap?Math.max(1,s.offsetTop):0));
	}
	$('hdn_info').value=info.join(';');
	$('hdn_save').value='save';
	$('Form1').submit();
}
window.onload=function()
{
	var p=$('hdn_listpos').value.split(',');
	if(p.length==2){ $('div_window').style.left=p[0]; $('div_window').style.top=p[1]; }
};
</script>
</head>
<body style="margin:0">
<form id="Form1" method="post" runat="server">
<input type="hidden" id="hdn_save" runat="server">
<input type="hidden" id="hdn_info" runat="server">
<input type="hidden" id="hdn_maxid" runat="server">
<input type="hidden" id="hdn_listpos" runat="server">
<table cellpadding="0" cellspacing="0">
	<tr><td id="td_map" runat="server" width="800" height="600" valign="top">
		<div id="div_map" runat="server" style="position:relative;width:800px;height:600px"></div>
	</td></tr>
</table>
</form>
</body>
</html>
