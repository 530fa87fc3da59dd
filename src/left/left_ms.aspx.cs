/*
 * Lets the user pick an entry from ddl_Area and, on submit, registers a startup script that runs a
 * click on that entry's value inside the frame named main, two parents up.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.left
{
	/// <summary>
	/// left_ms 的摘要说明。
	/// </summary>
	public class left_ms : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList ddl_Area;
		protected System.Web.UI.WebControls.Button btn_Submit;

		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 该调用是 ASP.NET Web 窗体设计器所必需的。
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.btn_Submit.Click += new System.EventHandler(this.btn_Submit_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		private void Page_Load(object sender, System.EventArgs e)
		{
			
		}
		
	
		private void btn_Submit_Click(object sender, System.EventArgs e)
		{
			string addr=this.ddl_Area.SelectedItem.Value;
			// The selected value is inserted as a script name, so each item's value must name
			// something in main's page that has a click method.
			this.Page.RegisterStartupScript("Startup","<script language=javascript>window.parent.parent.main.execScript('"+addr+".click();')</script>");
		}
	}
}
