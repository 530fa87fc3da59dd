<%@ Page language="c#" Codebehind="top.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.top" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>top</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body{margin:0;font-size:9pt} td{font-size:9pt;padding:2px 6px}</style>
<script language="javascript">
// 模块号 -> 左侧面板（left/ 下）或主窗口的页面
var panels={1:'left_RD.aspx',2:'left_OR.aspx',3:'left_OR2.aspx',4:'left_ls.aspx',5:'left_DA.aspx',6:'left_DA2.aspx',7:'LeftMeasure.aspx',8:'left_AB.aspx',9:'left_AP.aspx',10:'left_CS.aspx',11:'left_FR.aspx',12:'left_ms.aspx',13:'left_as_ms.aspx'};
var pages={14:'analyseset/groupset.aspx',15:'maintain/MeasureSetting.aspx',16:'maintain/sysmaintain.aspx',17:'config_system/main_term_meter.aspx',18:'system/Setting.aspx?type=top',19:'system/inquery.aspx',12:'analyse/mapselect.aspx'};
function showclass(n)
{
	for(var i=1;i<=3;i++)
		document.getElementById('tr'+i).style.display=(i==n?'':'none');
	var first=document.getElementById('tr'+n).getAttribute('firstitem');
	if(first) changeiframe(first);
}
function changeiframe(id)
{
	var left=parent.frames['left'];
	var panel=left && left.document ? left.document.getElementById('panel') : null;
	if(panel==null){ setTimeout('changeiframe('+id+')',200); return; }
	panel.src=panels[id] ? panels[id] : 'about:blank';
	left.document.getElementById('td_title').innerHTML=document.getElementById('a'+id).innerText;
	window.open(pages[id] ? pages[id] : 'main.aspx','main');
}
</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<table width="100%" cellspacing="0">
	<tr><td style="font-size:14pt;font-weight:bold">管网压力流量监测系统</td>
		<td><a href="javascript:showclass(1)">数据分析</a></td><td><a href="javascript:showclass(2)">地图监控</a></td>
		<td><a href="javascript:showclass(3)">系统维护</a></td></tr>
</table>
<table cellspacing="0">
	<tr id="tr1" runat="server">
		<td id="a1" runat="server"><a id="ModuleLink1" runat="server" href="javascript:changeiframe(1)">实时数据</a></td>
		<td id="a2" runat="server"><a id="ModuleLink2" runat="server" href="javascript:changeiframe(2)">运行报表</a></td>
		<td id="a3" runat="server"><a id="ModuleLink3" runat="server" href="javascript:changeiframe(3)">运行日报</a></td>
		<td id="a4" runat="server"><a id="ModuleLink4" runat="server" href="javascript:changeiframe(4)">历史状态</a></td>
		<td id="a5" runat="server"><a id="ModuleLink5" runat="server" href="javascript:changeiframe(5)">压力曲线</a></td>
		<td id="a6" runat="server"><a id="ModuleLink6" runat="server" href="javascript:changeiframe(6)">阈值查询</a></td>
		<td id="a7" runat="server"><a id="ModuleLink7" runat="server" href="javascript:changeiframe(7)">关联测点</a></td>
		<td id="a8" runat="server"><a id="ModuleLink8" runat="server" href="javascript:changeiframe(8)">异常数据</a></td>
		<td id="a9" runat="server"><a id="ModuleLink9" runat="server" href="javascript:changeiframe(9)">平均压力</a></td>
		<td id="a10" runat="server"><a id="ModuleLink10" runat="server" href="javascript:changeiframe(10)">统计分析</a></td>
		<td id="a11" runat="server"><a id="ModuleLink11" runat="server" href="javascript:changeiframe(11)">流量报表</a></td>
	</tr>
	<tr id="tr2" runat="server">
		<td id="a12" runat="server"><a id="ModuleLink12" runat="server" href="javascript:changeiframe(12)">实时地图</a></td>
		<td id="a13" runat="server"><a id="ModuleLink13" runat="server" href="javascript:changeiframe(13)">测点布局</a></td>
		<td id="a14" runat="server"><a id="ModuleLink14" runat="server" href="javascript:changeiframe(14)">测点分组</a></td>
	</tr>
	<tr id="tr3" runat="server">
		<td id="a15" runat="server"><a id="ModuleLink15" runat="server" href="javascript:changeiframe(15)">测点维护</a></td>
		<td id="a16" runat="server"><a id="ModuleLink16" runat="server" href="javascript:changeiframe(16)">用户权限</a></td>
		<td id="a17" runat="server"><a id="ModuleLink17" runat="server" href="javascript:changeiframe(17)">系统配置</a></td>
		<td id="a18" runat="server"><a href="javascript:changeiframe(18)">终端设置</a></td>
		<td id="a19" runat="server"><a href="javascript:changeiframe(19)">设备查询</a></td>
	</tr>
</table>
</form>
</body>
</html>
