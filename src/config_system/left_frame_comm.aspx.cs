/*
 * Runs the communication host list page. A DataGrid shows hosts from deal_comm, and the selected
 * host id is carried in the hidden field hidden_comm. db_comm and deal_comm are kept in the
 * session, so one instance is reused across a user's requests. Most buttons register startup
 * scripts for client functions, while the server-side handlers of the html buttons reset button
 * state, rebind the grid, delete a host or re-highlight the selection. Edit mode is tracked only
 * by the text of btEditComm and the enabled flags of the other buttons.
 */
using System;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.config_system
{
	/// <summary>
	/// left_frame_comm 的摘要说明。
	/// </summary>
	public class left_frame_comm : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid dgComm;
		protected System.Web.UI.WebControls.Button btAddComm;
		protected System.Web.UI.WebControls.Button btDelComm;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hidden_comm;
		protected System.Web.UI.WebControls.Button btSaveComm;
		protected System.Web.UI.WebControls.Button btEditComm;
		protected System.Web.UI.HtmlControls.HtmlInputButton btEditBack;
		protected System.Web.UI.HtmlControls.HtmlInputButton bt_back;
		protected System.Web.UI.HtmlControls.HtmlInputButton saved;
		protected System.Web.UI.HtmlControls.HtmlInputButton del_comm;
		protected System.Web.UI.HtmlControls.HtmlInputButton change_color;
		protected System.Web.UI.HtmlControls.HtmlInputButton edit_blocked;
		/// <summary>
		/// Counts data rows during binding to give each row its own client id; the header resets it
		/// at the start of each bind.
		/// </summary>
		int commnum=0;
		#region Web 窗体设计器生成的代码
		private void Page_Load(object sender, System.EventArgs e)
		{
			// db_comm is created before deal_comm because deal_comm's constructor receives it from
			// the session.
			if (Session["db_comm"]==null)
			{
				db_comm mydbcomm=new db_comm();
				Session["db_comm"]=mydbcomm;
			}
			if (Session["deal_comm"]==null)
			{
				deal_comm mydealcomm=new deal_comm((db_comm)Session["db_comm"]);
				Session["deal_comm"]=mydealcomm;
			}
			// Session objects are created on every request that lacks them, post backs included,
			// so each handler finds Session["deal_comm"] set even after the session ended.
			if(!Page.IsPostBack)
			{
				dgComm.DataSource=((deal_comm)Session["deal_comm"]).get_id_and_name();
				dgComm.DataBind();

				// On first load, the smallest host id is preselected and highlighted, but only
				// when a non-empty id comes back.
				string min_commid=((deal_comm)Session["deal_comm"]).get_min_commid();
				if (min_commid!="")
				{
					hidden_comm.Value=min_commid;
					// Calls the handler directly to reuse its highlighting and scroll script on
					// the same request.
					this.change_color_ServerClick("change_color",new EventArgs());
				}
			}
		}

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
			this.dgComm.ItemDataBound+=new DataGridItemEventHandler(this.dgComm_ItemDataBound);
			this.btAddComm.Click+=new System.EventHandler(this.btAddComm_Click);
			this.btDelComm.Click+=new System.EventHandler(this.btDelComm_Click);
			this.btSaveComm.Click+=new System.EventHandler(this.btSaveComm_Click);
			this.btEditComm.Click+=new System.EventHandler(this.btEditComm_Click);
			this.btEditBack.ServerClick+=new System.EventHandler(this.btEditBack_ServerClick);
			this.bt_back.ServerClick+=new System.EventHandler(this.bt_back_ServerClick);
			this.saved.ServerClick+=new System.EventHandler(this.saved_ServerClick);
			this.del_comm.ServerClick+=new System.EventHandler(this.del_comm_ServerClick);
			this.change_color.ServerClick+=new System.EventHandler(this.change_color_ServerClick);
			this.edit_blocked.ServerClick+=new System.EventHandler(this.edit_blocked_ServerClick);
			this.Load+=new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void dgComm_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			switch(e.Item.ItemType)
			{
				case ListItemType.Header:
					{
						// The header is bound before any data row, so numbering restarts at 0 on
						// each DataBind; three rows become click_id_0, click_id_1 and click_id_2.
						commnum=0;
						break;
					}
				// Item, AlternatingItem and SelectedItem fall through to one block, so each data
				// row gets the same mouse handlers, cursor and click handler.
				case ListItemType.Item:
			
				case ListItemType.AlternatingItem:
					
				case ListItemType.SelectedItem:
				{
					e.Item.Attributes.Add("onmouseover","Handle_MouseOver(this)");
					e.Item.Attributes.Add("onmouseout","Handle_MouseOut(this)");
					e.Item.Style.Add("cursor","hand");
					e.Item.Attributes.Add("onclick","comm_click(this)");
					e.Item.Attributes.Add("id","click_id_"+commnum.ToString());
					commnum++;
					break;
				}
			}		
		}
		private void btAddComm_Click(object sender, System.EventArgs e)
		{
			Page.RegisterStartupScript("add_comm","<script>add_comm();</script>");
		}

		private void btEditComm_Click(object sender, System.EventArgs e)
		{
			// The button text acts as the mode flag: 修改 means not editing. This branch enters edit
			// mode by enabling save, disabling add and delete, and re-highlighting the selection
			// before edit_state runs on the client.
			if(btEditComm.Text=="修改")
			{
				btEditComm.Text="返回";
				btSaveComm.Enabled=true;
				btAddComm.Enabled=false;
				btDelComm.Enabled=false;
				this.change_color_ServerClick(change_color,new EventArgs());
				Page.RegisterStartupScript("edit","<script language=javascript>edit_state();</script>");
			}
			else
			{
				// This branch changes no control state itself; the handlers below that set the
				// text back to 修改 restore the buttons.
				Page.RegisterStartupScript("edit","<script language=javascript>back_state();</script>");
			}
		}

		private void btSaveComm_Click(object sender, System.EventArgs e)
		{
			Page.RegisterStartupScript("save","<script language=javascript>is_save();</script>");
		}

		private void saved_ServerClick(object sender, System.EventArgs e)
		{
			// Restores view mode after a save and rebinds the grid so a new or changed host
			// appears. The host in hidden_comm is then highlighted before new_comm_ok runs.
			btEditComm.Text="修改";
			btSaveComm.Enabled=false;
			btAddComm.Enabled=true;
			btDelComm.Enabled=true;
			dgComm.DataSource=((deal_comm)Session["deal_comm"]).get_id_and_name();
			dgComm.DataBind();
			this.change_color_ServerClick(change_color,new EventArgs());
			Page.RegisterStartupScript("new_comm","<script>new_comm_ok();</script>");
		}

		private void btEditBack_ServerClick(object sender, System.EventArgs e)
		{
			btEditComm.Text="修改";
			btSaveComm.Enabled=false;
			btAddComm.Enabled=true;
			btDelComm.Enabled=true;
			Page.RegisterStartupScript("save","<script language=javascript>alert('请选择要修改的通讯主机！！！');</script>");
		}

		private void bt_back_ServerClick(object sender, System.EventArgs e)
		{
			btEditComm.Text="修改";
			btSaveComm.Enabled=false;
			btAddComm.Enabled=true;
			btDelComm.Enabled=true;
			Page.RegisterStartupScript("select","<script>scroll_to_select();</script>");
		}

		private void btDelComm_Click(object sender, System.EventArgs e)
		{
			// A delete needs a selected host; without one, only an alert is shown.
			if (hidden_comm.Value=="")
			{
				Page.RegisterStartupScript("del","<script language=javascript>alert('请选择要删除的通讯主机！！！');</script>");
			}
			else
			{
				Page.RegisterStartupScript("del","<script language=javascript>is_del();</script>");
			}
		}

		private void del_comm_ServerClick(object sender, System.EventArgs e)
		{
			// A host that still has terminals is refused before Del is attempted.
			if (((deal_comm)Session["deal_comm"]).has_term(hidden_comm.Value))
			{
				Page.RegisterStartupScript("del","<script language=javascript>alert('要删除的通讯主机下有终端，不能删除，请先删除终端！！！');</script>");
			}
			else
			{
				if (!((deal_comm)Session["deal_comm"]).Del(hidden_comm.Value))
				{
					Page.RegisterStartupScript("del","<script language=javascript>alert('未能删除，错误已记录，请和管理员联系！！！');</script>");
				}
				else
				{
					// After a successful delete, the selection is cleared, view mode is restored,
					// and the grid is rebound without the removed host.
					hidden_comm.Value="";
					btEditComm.Text="修改";
					btSaveComm.Enabled=false;
					btAddComm.Enabled=true;
					btDelComm.Enabled=true;
					dgComm.DataSource=((deal_comm)Session["deal_comm"]).get_id_and_name();
					dgComm.DataBind();
					Page.RegisterStartupScript("del","<script>down_del();</script>"); 
				}
			}
		}

		private void change_color_ServerClick(object sender, System.EventArgs e)
		{
			string select_value=hidden_comm.Value;
			int i=0;
			//当前过程用来实现当选择终端主机时，改变背景颜色
			//而控制终端主机选择的方法在JS

			for (i=0;i<dgComm.Items.Count;i++)
			{
				// Matching uses the text of the first cell, so the grid's first column must hold
				// the host id exactly as stored in hidden_comm. The matching row gets the darker
				// color and all others the plain one.
				if (dgComm.Items[i].Cells[0].Text==select_value)
				{
					dgComm.Items[i].BackColor=ColorTranslator.FromHtml("#D8DABC");
				}
				else
				{
					dgComm.Items[i].BackColor=ColorTranslator.FromHtml("#F7F7F7");
				}
			}

			Page.RegisterStartupScript("select","<script>scroll_to_select();</script>"); 
		}

		private void edit_blocked_ServerClick(object sender, System.EventArgs e)
		{
			// Performs the same reset as bt_back: view mode is restored and the list scrolls to
			// the selection.
			btEditComm.Text="修改";
			btSaveComm.Enabled=false;
			btAddComm.Enabled=true;
			btDelComm.Enabled=true;
			Page.RegisterStartupScript("select","<script>scroll_to_select();</script>"); 
		}
	}
}
