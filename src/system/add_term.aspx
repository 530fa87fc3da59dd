<%@ Page language="c#" Codebehind="add_term.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.add_term" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>增加终端</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<b>增加终端</b>
<table cellpadding="3">
	<tr><td><asp:Label id="Label2" runat="server">终端数量</asp:Label></td><td><asp:TextBox id="tbLogNum" runat="server" Width="60px"></asp:TextBox>
		<asp:RequiredFieldValidator id="rfvLogNum" runat="server" ControlToValidate="tbLogNum" ErrorMessage="请填入正整数" Display="None" EnableClientScript="False"></asp:RequiredFieldValidator>
		<asp:RangeValidator id="rvLogNum" runat="server" ControlToValidate="tbLogNum" Type="Integer" MinimumValue="1" MaximumValue="10" ErrorMessage="数量应为1-10" Display="None" EnableClientScript="False"></asp:RangeValidator></td>
		<td><asp:Label id="Label3" runat="server">终端型号</asp:Label></td><td><asp:DropDownList id="ddlLogType" runat="server"></asp:DropDownList></td>
		<td><asp:Button id="btAddLog" runat="server" Text="确认增加"></asp:Button></td></tr>
</table>
<asp:ValidationSummary id="vsLogNum" runat="server" EnableClientScript="False"></asp:ValidationSummary>
<asp:DataGrid id="dgTerm" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1" Visible="False">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn DataField="终端编号" HeaderText="终端编号"></asp:BoundColumn>
		<asp:BoundColumn DataField="型号" HeaderText="型号"></asp:BoundColumn>
		<asp:TemplateColumn HeaderText="终端名称">
			<ItemTemplate>
				<asp:TextBox id="tbName" runat="server" Width="100px" Text='<%# DataBinder.Eval(Container.DataItem,"终端名称") %>'></asp:TextBox>
			</ItemTemplate>
		</asp:TemplateColumn>
		<asp:TemplateColumn HeaderText="安装地址">
			<ItemTemplate>
				<asp:TextBox id="tbAddr" runat="server" Width="150px" Text='<%# DataBinder.Eval(Container.DataItem,"安装地址") %>'></asp:TextBox>
			</ItemTemplate>
		</asp:TemplateColumn>
		<asp:TemplateColumn HeaderText="移动通讯号">
			<ItemTemplate>
				<asp:TextBox id="tbNo" runat="server" Width="100px" Text='<%# DataBinder.Eval(Container.DataItem,"移动通讯号") %>'></asp:TextBox>
			</ItemTemplate>
		</asp:TemplateColumn>
		<asp:ButtonColumn Text="删除" CommandName="Delete" CausesValidation="False"></asp:ButtonColumn>
	</Columns>
</asp:DataGrid>
<asp:Button id="btSaveLog" runat="server" Text="保存终端" Visible="False" CausesValidation="False"></asp:Button>
<asp:Button id="btBacktoComm" runat="server" Text="返回" CausesValidation="False"></asp:Button>
</form>
</body>
</html>
