/*
 * Builds the top navigation frame for the logged-in account. It loads the account's permitted
 * module ids and all configured modules, then shows only links whose module has i_tag 1 and is
 * permitted. Rows tr1 to tr3 hold i_class 1 to 3. Each row gets a firstitem attribute naming its
 * first permitted module, and one row is displayed with a startup script that calls changeiframe
 * with the module to open. Without a session account it loads login.aspx in the top window, and on
 * error it logs the fault and ends the response.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Configuration;

namespace DataCheck
{
	public class top : System.Web.UI.Page
	{		
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink2;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink3;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink4;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink5;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr1;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr2;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr3;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink14;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink12;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink7;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink9;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink8;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink11;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink10;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink13;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink15;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink1;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink17;
		protected System.Web.UI.HtmlControls.HtmlAnchor ModuleLink6;
		private void Page_Load(object sender, System.EventArgs e)
		{
			//验证
			if(Session["account"]==null)
			{
				// The '_top' target replaces the whole frameset, not just this frame.
				Response.Write("<script language=javascript>window.open('login.aspx','_top');</script>");
				return;
			}

			InitItems();
		}	

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void InitItems()
		{            
			try
			{
				DataBase db;
				UserCheck uc;
				DataTable dtright;
				DataTable dtall;
				DataRow firstf=null;
				DataRow firstl=null;
				DataRow firstm=null;
				DataRow firstr=null;
				string cnstr=ConfigurationSettings.AppSettings["DBConn"];
				
				db=new DataBase();
				db.Create_Connection(cnstr);
				uc=new UserCheck();
				uc.DB=db;
				// Both tables are filled in memory before the finally block closes the connection,
				// so the loop below needs no database.
				try
				{
					dtright=uc.GetRightItems(Session["account"].ToString());
					dtall=uc.GetAllItems();
				}
				finally
				{
					db.Close_Connection();
				}
				db=null;

				// With no configured modules, the links and rows keep the visibility set in the
				// markup.
				if(dtall.Rows.Count==0)
					return;
				//求得所有的模块项，并使用相应的列表控件表示出来
				for(int i=0;i<=dtall.Rows.Count-1;i++)
				{
					// Each module id needs a control whose id is "a" followed by that id, so
					// module 7 needs a7. Without one, FindControl returns null and the resulting
					// exception ends in the outer catch.
					Control c=this.FindControl("a"+dtall.Rows[i]["id"].ToString());
					c.Visible=false;
					// Every link is hidden first and shown only when i_tag is 1 and the account
					// holds the id. A permitted module with any other tag stays hidden.
					if((int)dtall.Rows[i]["i_tag"]==1)//必要						
					{
						if(dtright.Select("id="+dtall.Rows[i]["id"].ToString()).Length>0)//已授权，则显示出来
						{
							c.Visible=true;
							//求得要缺省显示的项目
							//先求得顶层的第一个
							if(firstf==null)
								firstf=dtall.Rows[i];

							// dtall is sorted by i_class and then i_index, so firstf is the first
							// permitted module of the lowest class. For example, with rights only
							// in classes 2 and 3, firstf equals firstm and firstl stays null.
							if(firstl==null && (int)dtall.Rows[i]["i_class"]==1)
								firstl=dtall.Rows[i];

							if(firstm==null && (int)dtall.Rows[i]["i_class"]==2)
								firstm=dtall.Rows[i];
							
							if(firstr==null && (int)dtall.Rows[i]["i_class"]==3)
								firstr=dtall.Rows[i];
						}

					}
					
				}
				//将所有的表隐藏掉
				tr1.Style["display"]="none";
				tr2.Style["display"]="none";
				tr3.Style["display"]="none";

				// An account with no rights returns here with all three rows hidden.
				if(dtright.Rows.Count==0)//没有相应的权限
					return;

				if(firstl!=null)
					tr1.Attributes.Add("firstitem",firstl["id"].ToString());
				if(firstm!=null)
					tr2.Attributes.Add("firstitem",firstm["id"].ToString());
				if(firstr!=null)
					tr3.Attributes.Add("firstitem",firstr["id"].ToString());

				//如果是模拟信号点维护的权限，则首先显示该项目
				if(Session["entertype"] != null && Session["entertype"].ToString()=="2" && firstr!=null)
				{
					
					// When login passed type 2 and a class-3 module is permitted, row three opens
					// first regardless of firstf.
					tr3.Style["display"]="";
					// The script is registered under the key "open" so it runs as the page loads,
					// passing the module id.
					Page.RegisterStartupScript("open","<script language=javascript>changeiframe("+firstr["id"].ToString()+");</script>");
				}
				//否则，首先显示有权限的菜单的第一项
				else if(firstf!=null)
				{
					// An i_class other than 1, 2 or 3 leaves every row hidden, but the script
					// below still opens the module.
					switch((int)firstf["i_class"])
					{
						case 1:
							tr1.Style["display"]="";
							break;
						case 2:
							tr2.Style["display"]="";
							break;
						case 3:
							tr3.Style["display"]="";
							break;
					}
	
					Page.RegisterStartupScript("open","<script language=javascript>changeiframe("+firstf["id"].ToString()+");</script>");
				}
				
			}
			catch(Exception err)
			{
				// MapPath("") is this page's own folder, while login.aspx logs to its parent
				// folder.
				Error.ErrorProcess errpro=new Error.ErrorProcess(Server.MapPath(""));
				errpro.Add("DataCheck.top.inititems",err.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误，请与管理员联系！</span>");
				// Ends the request right after writing the message.
				Response.End();
			}
		}
		

	}
}
