/*
 * Shows a single submit button whose click registers a startup script that loads
 * ../analyseset/mapselect.aspx into the frame named main; loading the page does nothing else.
 */
namespace DataCheck.left
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class left_as_ms : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button btn_Submit;

		private void Page_Load(object sender, System.EventArgs e)
		{

		}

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
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.btn_Submit.Click += new System.EventHandler(this.btn_Submit_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btn_Submit_Click(object sender, System.EventArgs e)
		{
			// The script is emitted into the page returned by the postback, so the navigation only
			// happens after the round trip to the server.
			this.Page.RegisterStartupScript("open","<script language=javascript>window.open('../analyseset/mapselect.aspx','main');</script>");
		}
	}
}
