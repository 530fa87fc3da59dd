/*
 * Sets up a live map page for a region. It points the refresh element at maprefresh.aspx with the
 * region and report type, and sets the map cell's background to the region's image looked up
 * through Business. The type defaults to 0, only type 1 forwards a start and end time, and each
 * URL carries the current time as timeid. If any step of the image lookup fails, the connection is
 * closed and the fixed shmap.gif image is used.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyse
{
	/// <summary>
	/// 实时地图页面。
	/// </summary>
	public class RealTimeMap : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlGenericControl refresh;
		protected System.Web.UI.HtmlControls.HtmlGenericControl div_map;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_map;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			string RT_Type="0";

			if(Request["type"]!=null)
			{
				RT_Type=Request["type"];
			}
			//设置地图
			DataBase db=null;
			Business busi;
			if(RT_Type=="1")
			{
				refresh.Attributes["src"]="maprefresh.aspx?regionid="+HttpUtility.UrlEncode(Request["regionid"])+"&type="+HttpUtility.UrlEncode(RT_Type)+"&starttime="+HttpUtility.UrlEncode(Request["starttime"])+"&endtime="+HttpUtility.UrlEncode(Request["endtime"])+"&timeid="+DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
			}
			else
			{
				refresh.Attributes["src"]="maprefresh.aspx?regionid="+HttpUtility.UrlEncode(Request["regionid"])+"&type="+HttpUtility.UrlEncode(RT_Type)+"&timeid="+DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
			}
			try
			{
				db=new DataBase();
				db.Create_Connection(System.Configuration.ConfigurationSettings.AppSettings["DBConn"]);
				busi=new Business();
				busi.DB=db;
				// A missing regionid makes Trim throw, which lands in the catch and gives the
				// default image.
				string mapsrc=busi.GetMapSrc(Request["regionid"].Trim());
				db.Close_Connection();
				td_map.Attributes["background"]="../image/"+mapsrc;
			}
			catch
			{
				if(db!=null) db.Close_Connection();
				td_map.Attributes["background"]="../image/shmap.gif";
			}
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
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
