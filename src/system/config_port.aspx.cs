/*
 * Shows each meter's port for the terminal named by the TermID query parameter in an editable grid
 * and saves the entered ports back. The grid is bound only on the first load. Saving queries the
 * same table again and writes each grid row's text into the row at the same position. Back goes to
 * the page named in Session["Setting_port_from"].
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using DataCheck.operdb;

namespace DataCheck.system
{
	/// <summary>
	/// config_port 终端下各检测量的端口设置。
	/// </summary>
	public class config_port : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid dgPort;
		protected System.Web.UI.WebControls.Label lbMessage;
		protected System.Web.UI.WebControls.Button btSave;
		protected System.Web.UI.WebControls.Button btBack;

		//通讯参数数据库访问接口
		private CommSettingEdition2 myCommdb=new CommSettingEdition2();

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!Page.IsPostBack)
			{
				dgPort.DataSource = myCommdb.Query_Meter_PortID_by_TermID(Request.QueryString["TermID"]);
				dgPort.DataBind();
			}
		}

		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent()
		{
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			this.btBack.Click += new System.EventHandler(this.btBack_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		//保存：表中各行按列表顺序取输入的端口
		private void btSave_Click(object sender, System.EventArgs e)
		{
			// Rows are matched by position, so the query must return the rows in the order the
			// grid was bound with.
			DataTable dt = myCommdb.Query_Meter_PortID_by_TermID(Request.QueryString["TermID"]);
			for(int i=0;i<dgPort.Items.Count;i++)
				dt.Rows[i]["portid"] = ((TextBox)dgPort.Items[i].FindControl("tbPort")).Text.Trim();
			lbMessage.Text = myCommdb.save__Meter_PortID(dt) ? "保存成功" : "保存失败";
		}

		//返回进入本画面之前的画面
		private void btBack_Click(object sender, System.EventArgs e)
		{
			// "no_CommID" opens the plain search page; any other value is appended as its query
			// string.
			string from = (string)Session["Setting_port_from"];
			if(from == "from_meterdetails")
				Response.Redirect("MeterDetails.aspx?TermID=" + Request.QueryString["TermID"]);
			else if(from == "no_CommID")
				Response.Redirect("query_term.aspx");
			else
				Response.Redirect("query_term.aspx?" + from);
		}
	}
}
