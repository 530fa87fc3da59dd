<%@ Page language="c#" Codebehind="MeasureSetting.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.maintain.measuresetting" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>测点维护</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
// 删除确认：a 删除，b 取消，经 tbdopostback 回发
function back()
{
	document.getElementById('tbdopostback').value=confirm('确定删除该测点吗？')?'a':'b';
	__doPostBack('tbdopostback','');
}
</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lbquery" runat="server">测点查询</asp:Label>
<asp:Label id="lbMeaID" runat="server">检测量编号：</asp:Label><asp:TextBox id="tbMeaID" runat="server" Width="80px"></asp:TextBox>
<asp:Label id="lbMeaName" runat="server">检测量名称：</asp:Label><asp:TextBox id="tbMeaName" runat="server" Width="120px"></asp:TextBox>
<asp:Button id="btQuery" runat="server" Text="查询"></asp:Button>
<asp:Button id="btNew" runat="server" Text="新增"></asp:Button>
<asp:TextBox id="tbdopostback" runat="server" OnTextChanged="mydoPostBack" style="display:none"></asp:TextBox>
<asp:DataGrid id="DataGrid1" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0"></HeaderStyle>
	<Columns>
		<asp:EditCommandColumn EditText="编辑" UpdateText="更新" CancelText="取消"></asp:EditCommandColumn>
		<asp:ButtonColumn Text="删除" CommandName="Delete"></asp:ButtonColumn>
		<asp:BoundColumn DataField="检测量编号" HeaderText="检测量编号" ReadOnly="True"></asp:BoundColumn>
		<asp:BoundColumn DataField="检测量名称" HeaderText="检测量名称"></asp:BoundColumn>
		<asp:BoundColumn DataField="分组编号" HeaderText="分组编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="地址" HeaderText="地址"></asp:BoundColumn>
		<asp:BoundColumn DataField="GPS坐标X" HeaderText="GPS坐标X"></asp:BoundColumn>
		<asp:BoundColumn DataField="GPS坐标Y" HeaderText="GPS坐标Y"></asp:BoundColumn>
	</Columns>
	<PagerStyle Mode="NumericPages"></PagerStyle>
</asp:DataGrid>
</form>
</body>
</html>
