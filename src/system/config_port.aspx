<%@ Page language="c#" Codebehind="config_port.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.config_port" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>端口设置</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<b>端口设置</b>
<asp:DataGrid id="dgPort" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="measureid" HeaderText="检测量编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="measurename" HeaderText="检测量名称"></asp:BoundColumn>
		<asp:TemplateColumn HeaderText="端口">
			<ItemTemplate><asp:TextBox id="tbPort" runat="server" Width="40px" Text='<%# DataBinder.Eval(Container.DataItem, "portid") %>'></asp:TextBox></ItemTemplate>
		</asp:TemplateColumn>
	</Columns>
</asp:DataGrid>
<asp:Label id="lbMessage" runat="server"></asp:Label><br>
<asp:Button id="btSave" runat="server" Text="保存"></asp:Button>
<asp:Button id="btBack" runat="server" Text="返回"></asp:Button>
</form>
</body>
</html>
