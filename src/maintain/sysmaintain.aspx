<%@ Page language="c#" Codebehind="sysmaintain.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.maintain.sysmaintain" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>用户权限</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label3" runat="server">系统用户</asp:Label>
<asp:DataGrid id="DataGrid1" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="5" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0"></HeaderStyle>
	<Columns>
		<asp:EditCommandColumn EditText="编辑" UpdateText="更新" CancelText="取消"></asp:EditCommandColumn>
		<asp:ButtonColumn Text="权限" CommandName="See"></asp:ButtonColumn>
		<asp:BoundColumn DataField="用户名" HeaderText="用户名"></asp:BoundColumn>
		<asp:BoundColumn DataField="用户账号" HeaderText="用户账号"></asp:BoundColumn>
		<asp:BoundColumn DataField="用户密码" HeaderText="用户密码"></asp:BoundColumn>
		<asp:ButtonColumn Text="删除" CommandName="Delete"></asp:ButtonColumn>
	</Columns>
	<PagerStyle Mode="NumericPages"></PagerStyle>
</asp:DataGrid>
<asp:Button id="btnew" runat="server" Text="新增用户"></asp:Button>
<table>
	<tr><td colspan="3"><asp:Label id="Label4" runat="server">用户：</asp:Label><asp:Label id="Label1" runat="server"></asp:Label></td></tr>
	<tr><td><asp:Label id="Label2" runat="server">全部模块</asp:Label><br>
			<asp:ListBox id="lbAllItem" runat="server" Rows="10" Width="140px"></asp:ListBox></td>
		<td><asp:Button id="tbAdd" runat="server" Text="添加 &gt;&gt;"></asp:Button><br><br>
			<asp:Button id="tbDel" runat="server" Text="&lt;&lt; 删除"></asp:Button></td>
		<td>已有权限<br><asp:ListBox id="lbselected" runat="server" Rows="10" Width="140px"></asp:ListBox></td></tr>
</table>
</form>
</body>
</html>
