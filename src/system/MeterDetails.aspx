<%@ Page language="c#" Codebehind="MeterDetails.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.MeterDetails" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>检测量参数</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt} td{white-space:nowrap}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<b>终端</b>
<asp:DataGrid id="dgTerm" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="终端编号" HeaderText="终端编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="型号" HeaderText="型号"></asp:BoundColumn>
		<asp:BoundColumn DataField="终端名称" HeaderText="终端名称"></asp:BoundColumn>
		<asp:BoundColumn DataField="安装地址" HeaderText="安装地址"></asp:BoundColumn>
		<asp:BoundColumn DataField="移动通讯号" HeaderText="移动通讯号"></asp:BoundColumn>
		<asp:ButtonColumn Text="参数设置" CommandName="Setting"></asp:ButtonColumn>
	</Columns>
</asp:DataGrid>
<b>检测量</b>
<asp:DataGrid id="dgMeter" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="MeasureID" HeaderText="检测量编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="MeasureName" HeaderText="检测量名称"></asp:BoundColumn>
		<asp:BoundColumn DataField="MeterID" HeaderText="检测量类型"></asp:BoundColumn>
		<asp:BoundColumn DataField="DataType" HeaderText="数据类型"></asp:BoundColumn>
		<asp:BoundColumn DataField="PortID" HeaderText="端口"></asp:BoundColumn>
		<asp:BoundColumn DataField="C_Unit" HeaderText="单位"></asp:BoundColumn>
		<asp:BoundColumn DataField="N_Range" HeaderText="量程"></asp:BoundColumn>
		<asp:BoundColumn DataField="N_Max" HeaderText="最大值"></asp:BoundColumn>
		<asp:BoundColumn DataField="N_Min" HeaderText="最小值"></asp:BoundColumn>
		<asp:BoundColumn DataField="InstallAddr" HeaderText="安装地址"></asp:BoundColumn>
		<asp:ButtonColumn Text="修改" CommandName="View"></asp:ButtonColumn>
	</Columns>
</asp:DataGrid>
<table cellpadding="2" border="1" style="border-collapse:collapse">
	<tr><td><asp:Label id="Label1" runat="server">检测量编号</asp:Label></td><td><asp:Label id="lbMeaID" runat="server"></asp:Label></td>
		<td><asp:Label id="Label2" runat="server">端口</asp:Label></td><td><asp:Label id="lbPortID" runat="server"></asp:Label></td>
		<td><asp:Label id="Label11" runat="server">检测量名称</asp:Label></td><td><asp:TextBox id="tbMeaNam" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label13" runat="server">单位</asp:Label></td><td><asp:TextBox id="tbUni" runat="server" Width="90px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label24" runat="server">量程</asp:Label></td><td><asp:TextBox id="tbRange" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label20" runat="server">标高</asp:Label></td><td><asp:TextBox id="tbElevation" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label14" runat="server">精度</asp:Label></td><td><asp:TextBox id="tbPre" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label22" runat="server">小数位数</asp:Label></td><td><asp:TextBox id="tbDecimal" runat="server" Width="90px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label15" runat="server">比例系数</asp:Label></td><td><asp:TextBox id="tbScale" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label16" runat="server">偏移量</asp:Label></td><td><asp:TextBox id="tbOffset" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label17" runat="server">最大值</asp:Label></td><td><asp:TextBox id="tbMax" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label18" runat="server">最小值</asp:Label></td><td><asp:TextBox id="tbMin" runat="server" Width="90px"></asp:TextBox></td></tr>
	<tr><td><asp:Label id="Label25" runat="server">变化报警线</asp:Label></td><td><asp:TextBox id="tbRatio" runat="server" Width="90px"></asp:TextBox></td>
		<td><asp:Label id="Label21" runat="server">信号类型</asp:Label></td><td><asp:DropDownList id="ddlType" runat="server"><asp:ListItem Value="0">模拟量</asp:ListItem><asp:ListItem Value="1">数字量</asp:ListItem></asp:DropDownList></td>
		<td><asp:Label id="label30" runat="server">是否启用</asp:Label></td><td><asp:DropDownList id="ddpOpen" runat="server"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:DropDownList></td>
		<td><asp:Label id="Label19" runat="server">备注</asp:Label></td><td><asp:TextBox id="tbNote" runat="server" Width="90px"></asp:TextBox></td></tr>
</table>
<asp:Button id="btSave" runat="server" Text="保存" Enabled="False"></asp:Button>
<asp:Button id="btBack" runat="server" Text="返回"></asp:Button>
</form>
</body>
</html>
