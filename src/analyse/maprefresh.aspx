<%@ Page language="c#" Codebehind="../MapRefresh.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.MapRefresh" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>maprefresh</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
// 定时刷新
function postback()
{
	document.getElementById('Form1').submit();
}
// 测点当天的曲线与报警
function viewchart(measureid,date)
{
	window.open('PolinReport.aspx?measureid='+measureid+'&date='+date,'_blank');
}
// 测点信息；有未确认的报警时列出报警，有确认权限时可确认
function viewalertinfo(obj)
{
	var info=document.getElementById('div_info');
	var index=obj.getAttribute('index');
	var html=obj.getAttribute('detail');
	if(obj.getAttribute('alertrecords')!='0')
	{
		var list=document.getElementById('div_alert_'+index);
		if(list) html+=list.innerHTML;
		if(document.getElementById('hdn_allow').value=='true')
			html+='<input type="button" value="确认报警" onclick="confirmalert(\''+index+'\',\''+obj.getAttribute('time')+'\')">';
	}
	html+=' <a href="javascript:hideinfo()">关闭</a>';
	info.innerHTML=html;
	info.style.left=(obj.offsetLeft+10)+'px';
	info.style.top=(obj.offsetTop+18)+'px';
	info.style.display='';
}
function hideinfo()
{
	document.getElementById('div_info').style.display='none';
}
function confirmalert(index,time)
{
	document.getElementById('hdn_opindex').value=index;
	document.getElementById('hdn_time').value=time;
	postback();
}
// 报警测点的图标闪烁
var blink=false;
window.setInterval(function(){
	blink=!blink;
	var imgs=document.getElementsByTagName('img');
	for(var i=0;i<imgs.length;i++)
	{
		var m=/^img_(.*)_1$/.exec(imgs[i].id);
		var other=m ? document.getElementById('img_'+m[1]+'_2') : null;
		if(other){ imgs[i].style.display=blink?'none':''; other.style.display=blink?'':'none'; }
	}
},500);
</script>
</head>
<body style="margin:0;background-color:transparent">
<form id="Form1" method="post" runat="server">
<input type="hidden" id="hdn_alertlist" runat="server">
<input type="hidden" id="hdn_opindex" runat="server">
<input type="hidden" id="hdn_time" runat="server">
<input type="hidden" id="hdn_allow" runat="server" value="false">
<div id="div_map" runat="server"></div>
<div id="alertlist" runat="server" style="display:none"></div>
<div id="div_info" style="display:none;position:absolute;z-index:200;width:220px;font-size:9pt;background-color:infobackground;border:1px solid #000000;padding:2px"></div>
</form>
</body>
</html>
