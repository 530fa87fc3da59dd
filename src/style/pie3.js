// 折线图：读取页面的隐藏域 hdn_data（各曲线的值依次相连，逗号分隔，空值为缺测）、hdn_datainfo（X 轴标注）、
// hdn_dataname（曲线名称）、hdn_xinterval（标注间隔）、hdn_color（曲线颜色），以及 hdn_max、hdn_min、hdn_up、
// hdn_down（页面没有这些隐藏域时取同名的脚本变量 max、min、up、down），画在 id 为 chart 的 canvas 上。
(function(){
	function v(id){var e=document.getElementById('hdn_'+id);return e?e.value:(window[id]==null?'':String(window[id]));}
	var c=document.getElementById('chart');
	if(!c||!c.getContext) return;
	var g=c.getContext('2d'),W=c.width,H=c.height,L=50,R=10,T=30,B=30;
	var info=v('datainfo').split(','),names=v('dataname').split(','),data=v('data').split(',');
	var colors=(v('color')||'#d0b83a,#99c741,#00BFFF,#ff9e00,#799AE1,#FFC0CB,#008B8B,#c27f34,#00FA9A,#ff2222').split(',');
	var n=info.length,xi=parseInt(v('xinterval'))||1,i,s,d;
	var min=parseFloat(v('min'))||0,max=parseFloat(v('max'))||0,up=parseFloat(v('up')),down=parseFloat(v('down'));
	for(i=0;i<data.length;i++) if(data[i]!=='' && +data[i]>max) max=+data[i];
	if(max<=min) max=min+1;
	function X(i){return L+(n>1 ? i*(W-L-R)/(n-1) : 0);}
	function Y(y){return H-B-(y-min)*(H-T-B)/(max-min);}
	function hline(y){if(isNaN(y)) return; g.beginPath(); g.moveTo(L,Y(y)); g.lineTo(W-R,Y(y)); g.stroke();}
	g.font='12px sans-serif';
	g.strokeStyle='#999'; g.strokeRect(L,T,W-L-R,H-T-B);
	g.fillStyle='#000';
	for(i=0;i<=5;i++) g.fillText((min+(max-min)*i/5).toFixed(2),2,Y(min+(max-min)*i/5)+4);
	for(i=0,d=0;i<n;i++)
		if(info[i]!=='' && i%xi==0 && X(i)>=d){g.fillText(info[i],X(i)-6,H-B+16); d=X(i)+g.measureText(info[i]).width;}
	g.strokeStyle='red'; hline(up); hline(down);
	for(s=0;s<names.length;s++)
	{
		g.strokeStyle=g.fillStyle=colors[s%colors.length];
		g.beginPath();
		for(i=0;i<n;i++)
		{
			d=data[s*n+i];
			if(d===''||d==null) continue;
			if(i>0 && data[s*n+i-1]!=='') g.lineTo(X(i),Y(+d)); else g.moveTo(X(i),Y(+d));
			g.fillRect(X(i)-1,Y(+d)-1,3,3);
		}
		g.stroke();
		g.fillRect(L+s*100,10,12,8); g.fillText(names[s],L+s*100+16,18);
	}
})();
