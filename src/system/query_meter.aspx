<%@ Page language="c#" Codebehind="query_meter.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.query_meter" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>检测量查询结果</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt} td{white-space:nowrap}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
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
		<asp:ButtonColumn Text="删除" CommandName="Delete"></asp:ButtonColumn>
	</Columns>
</asp:DataGrid>
<asp:Label id="Label3" runat="server" Visible="False">检测量类型</asp:Label><asp:DropDownList id="ddptype" runat="server" Visible="False"></asp:DropDownList>
<asp:Label id="Label4" runat="server" Visible="False">数据类型</asp:Label><asp:DropDownList id="ddpdatatype" runat="server" Visible="False">
	<asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem>
</asp:DropDownList>
<asp:Button id="btAdd" runat="server" Text="增加检测量" Visible="False"></asp:Button>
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
<asp:Button id="btCancel" runat="server" Text="取消" Enabled="False"></asp:Button>
<asp:Button id="btBackTerm" runat="server" Text="返回终端" Visible="False"></asp:Button>
<asp:Button id="btBack" runat="server" Text="返回查询"></asp:Button>
</form>
</body>
</html>
