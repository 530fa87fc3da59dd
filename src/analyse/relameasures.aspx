<%@ Page language="c#" Codebehind="RelaMeasures.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.analyse.RelaMeasures" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>关联测点</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body style="font-size:9pt">
<form id="Form1" method="post" runat="server">
<table width="100%">
	<tr><td id="td_title" runat="server" align="center" style="font-size:12pt;font-weight:bold"></td></tr>
	<tr><td>平均压力<span id="s_unit" runat="server"></span>　<a href="javascript:location.href='OneMeasure.aspx'+location.search">查看各测压点的压力曲线</a><br><canvas id="chart" width="800" height="320"></canvas></td></tr>
	<tr><td><asp:DataGrid id="DataGrid1" runat="server" BorderWidth="1" CellPadding="2" Font-Size="9pt"></asp:DataGrid></td></tr>
</table>
</form>
<script language="javascript">
// 柱状图：dataStr 为各测压点的平均压力，dataInfoStr 为其名称（逗号分隔），纵轴从 min 到 max
(function(){
	var c=document.getElementById('chart');
	if(typeof dataStr=='undefined'||!c.getContext) return;
	var g=c.getContext('2d'),v=dataStr.split(','),t=dataInfoStr.split(','),W=c.width,H=c.height,L=50,T=20,B=30,i,top=max;
	for(i=0;i<v.length;i++) if(+v[i]>top) top=+v[i];
	if(top<=min) top=min+1;
	var w=(W-L)/v.length;
	function Y(y){return H-B-(y-min)*(H-T-B)/(top-min);}
	g.font='12px sans-serif'; g.strokeStyle='#999'; g.strokeRect(L,T,W-L-1,H-T-B);
	for(i=0;i<=5;i++){g.fillStyle='#000'; g.fillText((min+(top-min)*i/5).toFixed(2),2,Y(min+(top-min)*i/5)+4);}
	for(i=0;i<v.length;i++)
	{
		g.fillStyle='#799AE1'; g.fillRect(L+i*w+w/4,Y(+v[i]),w/2,Y(min)-Y(+v[i]));
		g.fillStyle='#000'; g.fillText(v[i],L+i*w+w/4,Y(+v[i])-4); g.fillText(t[i],L+i*w+w/4,H-B+16);
	}
})();
</script>
</body>
</html>
