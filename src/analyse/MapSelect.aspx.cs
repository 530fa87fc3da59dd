/*
 * Page class that only declares the div_map element and wires Page_Load through the designer's
 * InitializeComponent; Page_Load does nothing, so the page renders just its markup.
 */
namespace DataCheck.analyse
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;


	public class MapSelect : System.Web.UI.Page
	{
		

		protected System.Web.UI.HtmlControls.HtmlGenericControl div_map;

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
		///		设计器支持所需的方法 - 不要使用代码编辑器修改
		///		此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}

}
