<%@ Page language="c#" Codebehind="Setting.aspx.cs" AutoEventWireup="false" Inherits="DataCheck.system.Setting" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN">
<html>
<head>
<title>终端设置</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<style>body,td,input,select{font-size:9pt} td{white-space:nowrap}</style>
</head>
<body>
<form id="Form1" method="post" runat="server">
<b>配置通讯主机</b><br>
<asp:Label id="Label1" runat="server">新增通讯主机数量</asp:Label>
<asp:TextBox id="tbCommNum" runat="server" Width="60px"></asp:TextBox>
<asp:RequiredFieldValidator id="rfvCommNum" runat="server" ControlToValidate="tbCommNum" ErrorMessage="请填入正整数" Display="None" EnableClientScript="False"></asp:RequiredFieldValidator>
<asp:RangeValidator id="rvCommNum" runat="server" ControlToValidate="tbCommNum" Type="Integer" MinimumValue="1" MaximumValue="10" ErrorMessage="可增加的数量为1-10" Display="None" EnableClientScript="False"></asp:RangeValidator>
<asp:Button id="btAddComm" runat="server" Text="确认增加"></asp:Button>
<asp:Label id="lbAddResult" runat="server" ForeColor="Red"></asp:Label>
<asp:ValidationSummary id="vsCommNum" runat="server" EnableClientScript="False"></asp:ValidationSummary>
<asp:DataGrid id="dgComm" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn HeaderText="通讯主机编号"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="通讯主机名称"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="移动通讯号"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="串行口"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="通讯速率"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="接收扫描周期"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="备注"></asp:BoundColumn>
		<asp:ButtonColumn Text="删除" CommandName="Delete" CausesValidation="False"></asp:ButtonColumn>
		<asp:ButtonColumn Text="增加终端" CommandName="AddDataLog" CausesValidation="False"></asp:ButtonColumn>
	</Columns>
</asp:DataGrid>
<asp:Button id="btSaveComm" runat="server" Text="保存通讯主机" Visible="False" CausesValidation="False"></asp:Button>
<br>
<asp:Label id="Label2" runat="server" Visible="False">新增终端数量</asp:Label>
<asp:TextBox id="tbLogNum" runat="server" Width="60px" Visible="False"></asp:TextBox>
<asp:RequiredFieldValidator id="rfvLogNum" runat="server" ControlToValidate="tbLogNum" ErrorMessage="请填入正整数" Display="None" EnableClientScript="False" Visible="False"></asp:RequiredFieldValidator>
<asp:RangeValidator id="rvLogNum" runat="server" ControlToValidate="tbLogNum" Type="Integer" MinimumValue="1" MaximumValue="10" ErrorMessage="可增加的数量为1-10" Display="None" EnableClientScript="False" Visible="False"></asp:RangeValidator>
<asp:Label id="Label3" runat="server" Visible="False">终端型号</asp:Label>
<asp:DropDownList id="ddlLogType" runat="server" Visible="False"></asp:DropDownList>
<asp:Button id="btAddLog" runat="server" Text="确认增加" Visible="False"></asp:Button>
<asp:ValidationSummary id="vsLogNum" runat="server" EnableClientScript="False" Visible="False"></asp:ValidationSummary>
<asp:DataGrid id="dgTerm" runat="server" AutoGenerateColumns="False" CellPadding="3" BorderWidth="1" Visible="False">
	<HeaderStyle BackColor="#D0E0F0" Font-Bold="True"></HeaderStyle>
	<Columns>
		<asp:BoundColumn HeaderText="终端编号"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="型号"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="终端名称"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="安装地址"></asp:BoundColumn>
		<asp:BoundColumn HeaderText="移动通讯号"></asp:BoundColumn>
		<asp:ButtonColumn Text="删除" CommandName="Delete" CausesValidation="False"></asp:ButtonColumn>
		<asp:HyperLinkColumn Text="检测量参数" DataNavigateUrlField="终端编号" DataNavigateUrlFormatString="MeterDetails.aspx?TermID={0}"></asp:HyperLinkColumn>
		<asp:HyperLinkColumn Text="增加检测量" DataNavigateUrlField="终端编号" DataNavigateUrlFormatString="query_meter.aspx?TermID={0}"></asp:HyperLinkColumn>
	</Columns>
</asp:DataGrid>
<asp:Button id="btSaveLog" runat="server" Text="保存终端" Visible="False" CausesValidation="False"></asp:Button>
<asp:Button id="btBacktoComm" runat="server" Text="返回通讯主机配置" Visible="False" CausesValidation="False"></asp:Button>
</form>
</body>
</html>
