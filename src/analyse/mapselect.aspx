<%@ Page language="c#" Codebehind="MapSelect.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.MapSelect" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>MapSelect</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
// 左侧面板 left_ms 以 execScript 调用区域的 click()
if(!window.execScript) window.execScript=function(s){ window.eval(s); };
// 打开区域的实时地图，左侧换成 left_AR
function openregion(id)
{
	var left=parent.frames['left'];
	if(left && left.document.getElementById('panel')) left.document.getElementById('panel').src='left_AR.aspx?regionid='+id;
	window.open('realtimemap.aspx?type=0&regionid='+id,'_self');
}
</script>
</head>
<body style="margin:0;font-size:9pt">
<form id="Form1" method="post" runat="server">
<div id="div_map" runat="server" style="position:relative;width:800px;height:600px;background-image:url(../image/shmap.gif)">
	<div id="area1" onclick="openregion(1)" style="position:absolute;left:300px;top:250px;cursor:pointer;font-size:12pt;font-weight:bold;color:#000066">市区</div>
</div>
</form>
</body>
</html>
