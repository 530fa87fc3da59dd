/*
 * Backs a terminal configuration page: it lists the terminals of one communication id in a grid,
 * shows the selected terminal's settings in fields, and saves, adds, deletes or queues a send
 * command for it. All data goes through a deal_term object kept in session, which wraps a db_term
 * kept in the same session, so both outlive a single request. Most buttons work in two steps: the
 * Click handler only emits a client script call, and a separate ServerClick handler does the work.
 * hidden_term carries the selected terminal id between requests, while lbtermid holds the id of
 * the terminal whose fields are shown.
 */
namespace DataCheck.config_system
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class right_frame_term : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label12;
		protected System.Web.UI.WebControls.Label Label14;
		protected System.Web.UI.WebControls.Label Label15;
		protected System.Web.UI.WebControls.Label Label17;
		protected System.Web.UI.WebControls.Label Label18;
		protected System.Web.UI.WebControls.Label Label19;
		protected System.Web.UI.WebControls.Label Label20;
		protected System.Web.UI.WebControls.Label Label21;
		protected System.Web.UI.WebControls.Label Label24;
		protected System.Web.UI.WebControls.Label Label25;
		protected System.Web.UI.WebControls.Label Label26;
		protected System.Web.UI.WebControls.Label Label30;
		protected System.Web.UI.WebControls.DataGrid dgTerm;
		protected System.Web.UI.WebControls.Label Label35;
		/// <summary>
		/// Id of the highlighted terminal, posted with the form; change_color compares it with each
		/// row's first cell, and btDisplay loads the terminal it names.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hidden_term;
		protected System.Web.UI.HtmlControls.HtmlInputButton btDisplay;
		protected System.Web.UI.WebControls.Label Label11;
		protected System.Web.UI.WebControls.Label Label34;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Label Label5;
		protected System.Web.UI.WebControls.Label Label22;
		protected System.Web.UI.WebControls.Label Label23;
		protected System.Web.UI.WebControls.Label Label27;
		protected System.Web.UI.WebControls.Label Label28;
		protected System.Web.UI.WebControls.Label Label29;
		/// <summary>
		/// Key for delete, send and the add-state test; display_details fills it and clear_details
		/// empties it.
		/// </summary>
		protected System.Web.UI.WebControls.Label lbtermid;
		protected System.Web.UI.WebControls.TextBox tbtermname;
		protected System.Web.UI.WebControls.Label lbtype;
		protected System.Web.UI.WebControls.TextBox tbservicecentre;
		protected System.Web.UI.WebControls.Label lbcommid;
		protected System.Web.UI.WebControls.TextBox tbmobileno;
		protected System.Web.UI.WebControls.TextBox tbmanu;
		protected System.Web.UI.WebControls.TextBox tbloca;
		protected System.Web.UI.WebControls.TextBox tbdate;
		protected System.Web.UI.WebControls.TextBox tbaddr;
		protected System.Web.UI.WebControls.TextBox tbanol;
		protected System.Web.UI.WebControls.TextBox tbdigi;
		protected System.Web.UI.WebControls.DropDownList ddlopen;
		protected System.Web.UI.WebControls.TextBox tbopen1;
		protected System.Web.UI.WebControls.TextBox tbcoll;
		protected System.Web.UI.WebControls.TextBox tbopen2;
		protected System.Web.UI.WebControls.TextBox tbsave;
		protected System.Web.UI.WebControls.TextBox tbopen3;
		protected System.Web.UI.WebControls.TextBox tbsend;
		protected System.Web.UI.WebControls.TextBox tbopen4;
		protected System.Web.UI.WebControls.TextBox tbclose;
		protected System.Web.UI.WebControls.TextBox tbopen5;
		protected System.Web.UI.WebControls.TextBox tbalert;
		protected System.Web.UI.HtmlControls.HtmlInputHidden Hidden_comm;
		protected System.Web.UI.HtmlControls.HtmlInputButton btbycommid;
		protected System.Web.UI.WebControls.Label lbCommDis;
		protected System.Web.UI.WebControls.Button btDel;
		protected System.Web.UI.WebControls.Button btSend;
		protected System.Web.UI.WebControls.Button btSave;
		protected System.Web.UI.WebControls.Button btEdit;
		protected System.Web.UI.HtmlControls.HtmlInputButton bt_confirm_back;
		protected System.Web.UI.HtmlControls.HtmlInputButton bt_is_save;
		protected System.Web.UI.WebControls.Label Label13;
		protected System.Web.UI.HtmlControls.HtmlInputButton del_term;
		protected System.Web.UI.WebControls.DropDownList ddltermtype;
		protected System.Web.UI.WebControls.Button btAdd;
		protected System.Web.UI.WebControls.DropDownList ddltranstype;
		protected System.Web.UI.HtmlControls.HtmlInputButton change_color;
		protected System.Web.UI.HtmlControls.HtmlInputButton is_edit;
		protected System.Web.UI.HtmlControls.HtmlInputButton is_add_back;
		protected System.Web.UI.HtmlControls.HtmlInputButton is_send_back;
		protected System.Web.UI.WebControls.Label Label16;
		protected System.Web.UI.WebControls.DropDownList ddlRegion;	
		protected System.Web.UI.WebControls.Label lab_Tcp;
		protected System.Web.UI.WebControls.TextBox txt_Tcp;	
		protected System.Web.UI.WebControls.Label lab_Udp;
		protected System.Web.UI.WebControls.TextBox txt_UDP;	
		protected System.Web.UI.WebControls.Button Button2;
		

		private void Page_Load(object sender, System.EventArgs e)
		{
			// The db_term is created once per session and reused; the deal_term below is built on
			// that same instance, so this check has to run first.
			if(Session["db_term"]==null)
			{
				db_term mydb=new db_term();
				Session["db_term"]=mydb;
			}
			if(Session["deal_term"]==null)
			{
				deal_term myterm=new deal_term((db_term)Session["db_term"]);
				Session["deal_term"]=myterm;
			}
			if (!Page.IsPostBack)
			{
								
				// Regions are bound with ID as the item value, so display_details can later select
				// the item whose value matches a terminal's regionid.
				ddlRegion.DataSource=((db_term)Session["db_term"]).get_details("select ID,Name from region order by ID");
				ddlRegion.DataTextField="Name";
				ddlRegion.DataValueField="ID";
				ddlRegion.DataBind();
				// The first view shows the lowest communication id; when it is null or empty the
				// grid stays unbound and no terminal is displayed.
				string strcomm =((deal_term)Session["deal_term"]).get_min_commid();
				if(strcomm!=""&&strcomm!=null)
				{
					lbCommDis.Text = strcomm;
					// The grid has to be bound before change_color runs, because change_color
					// walks the grid rows to set their colors.
					binding_dtterm();
					// An empty id means the communication id has no terminal, so hidden_term stays
					// empty and the fields stay blank.
					string termid=((deal_term)Session["deal_term"]).get_min_termid_init(strcomm);
					if(termid!="")
					{
						hidden_term.Value = termid;
						change_color_ServerClick("change_color", new EventArgs());
						btDisplay_ServerClick("btDisplay",new EventArgs());
					}
				}
				// Only the text field is set, so each item's value is its DLTypeID text;
				// is_add_back reads SelectedItem.Text from this list.
				ddltermtype.DataSource=((deal_term)Session["deal_term"]).get_all_term_type();
				ddltermtype.DataTextField="DLTypeID";
				ddltermtype.DataBind();
			}		
		}

		#region Web 窗体设计器生成的代码
		/// <summary>
		/// InitializeComponent runs before base.OnInit, so Page_Load and every button handler are
		/// attached before the page raises those events.
		/// </summary>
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
			this.dgTerm.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgTerm_ItemDataBound);
			this.btAdd.Click += new System.EventHandler(this.btAdd_Click);
			this.ddltranstype.SelectedIndexChanged += new System.EventHandler(this.ddltranstype_SelectedIndexChanged);
			this.btDel.Click += new System.EventHandler(this.btDel_Click);
			this.btSend.Click += new System.EventHandler(this.btSend_Click);
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			this.btEdit.Click += new System.EventHandler(this.btEdit_Click);
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.del_term.ServerClick += new System.EventHandler(this.del_term_ServerClick);
			this.btDisplay.ServerClick += new System.EventHandler(this.btDisplay_ServerClick);
			this.btbycommid.ServerClick += new System.EventHandler(this.btbycommid_ServerClick);
			this.is_edit.ServerClick += new System.EventHandler(this.is_edit_ServerClick);
			this.is_add_back.ServerClick += new System.EventHandler(this.is_add_back_ServerClick);
			this.is_send_back.ServerClick += new System.EventHandler(this.is_send_back_ServerClick);
			this.bt_is_save.ServerClick += new System.EventHandler(this.bt_is_save_ServerClick);
			this.bt_confirm_back.ServerClick += new System.EventHandler(this.bt_confirm_back_ServerClick);
			this.change_color.ServerClick += new System.EventHandler(this.change_color_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion


		/// <summary>
		/// Rebinds the grid to the terminals of the communication id shown in lbCommDis. DataBind
		/// recreates the rows, so callers run change_color afterwards to restore the highlight.
		/// </summary>
		private void binding_dtterm()
		{
			dgTerm.DataSource =((deal_term)Session["deal_term"]).get_id_and_name_by_commid(lbCommDis.Text);
			dgTerm.DataBind();
		}

		//绑定用户控件(绑定DataGrid事件处理函数)

		private int termnum=0;
		/// <summary>
		/// termnum is reset at the header, so the data rows get the ids click_id_0, click_id_1 and
		/// so on in bind order; three terminals give click_id_0 to click_id_2. Every data row also
		/// gets mouse-over, mouse-out and click handlers and a hand cursor. Header and footer rows
		/// get none of these.
		/// </summary>
		private void dgTerm_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{ 
  
			switch(e.Item.ItemType)
			{
				case ListItemType.Header:
					termnum=0;
					break;
				case ListItemType.Item:
				case ListItemType.AlternatingItem:
				case ListItemType.SelectedItem:				
					e.Item.Attributes.Add("onmouseover", "Handle_MouseOver(this)");
					e.Item.Attributes.Add("onmouseout", "Handle_MouseOut(this)");
					e.Item.Style.Add("cursor","hand");
					e.Item.Attributes.Add("onclick", "term_click(this)");
					e.Item.Attributes.Add("id","click_id_"+termnum);
					e.Item.Attributes.Add("item_type","no");
					termnum+=1;
					break;
			}
		}

		/// <summary>
		/// Loads the terminal named by hidden_term, fills the fields with it, and moves the row
		/// highlight to it.
		/// </summary>
		private void btDisplay_ServerClick(object sender, System.EventArgs e)
		{		
			deal_term myterm=(deal_term)Session["deal_term"];		
			struct_Term mystructterm=myterm.get_term_Details(hidden_term.Value);
			display_details(mystructterm);
			change_color_ServerClick("change_color", new EventArgs());
		}
		/// <summary>
		/// Copies a struct_Term into the fields. A null ServiceCentre becomes an empty box, and a
		/// true IsOpen selects the second ddlopen item.
		/// </summary>
		private void display_details(struct_Term mystructterm)
		{
			lbtermid.Text = mystructterm.TermID;			
			tbtermname.Text=mystructterm.TermName;
			lbtype.Text = mystructterm.Type;
			tbservicecentre.Text = mystructterm.ServiceCentre==null?"":mystructterm.ServiceCentre;
			lbcommid.Text = mystructterm.CommID;
			tbmobileno.Text=mystructterm.MobileNo;
			tbmanu.Text=mystructterm.Manu;
			tbloca.Text=mystructterm.InstallLoca;
			tbdate.Text=mystructterm.InstallDate;
			tbaddr.Text=mystructterm.InstallAddr;
			tbanol.Text=mystructterm.Anol.ToString();
			tbdigi.Text=mystructterm.Digi.ToString();
			ddlopen.SelectedIndex=mystructterm.IsOpen?1:0;
			tbopen1.Text=mystructterm.OpenTime_1;
			tbcoll.Text=mystructterm.CollCycle.ToString();
			tbopen2.Text=mystructterm.OpenTime_2;
			tbsave.Text=mystructterm.SaveCycle.ToString();
			tbopen3.Text=mystructterm.OpenTime_3;
			tbsend.Text=mystructterm.SendCycle.ToString();
			tbopen4.Text=mystructterm.OpenTime_4;
			tbclose.Text=mystructterm.VoltClose.ToString();
			tbopen5.Text=mystructterm.OpenTime_5;
			tbalert.Text=mystructterm.VoltAlert.ToString();
			// transtype is used as a list position. bt_is_save stores SelectedIndex back, so the
			// stored numbers depend on the order of the ddltranstype items.
			ddltranstype.SelectedIndex=mystructterm.transtype;
			try
			{
				// The earlier selection is cleared first, as a DropDownList with two selected items
				// fails when it renders. FindByValue returns null for an unknown region; the
				// resulting exception is swallowed and no region stays marked.
				ddlRegion.SelectedIndex=-1;
				ddlRegion.Items.FindByValue(mystructterm.regionid.ToString()).Selected =true;
			}
			catch
			{
			}
		}

		/// <summary>
		/// Switches to the communication id posted in Hidden_comm. The fields and the selection are
		/// cleared first, so no terminal of the previous id stays on screen.
		/// </summary>
		private void btbycommid_ServerClick(object sender, System.EventArgs e)
		{
			clear_details();
			hidden_term.Value="";
			if (Hidden_comm.Value!="")
			{
				lbCommDis.Text = Hidden_comm.Value;
				dgTerm.DataSource =((deal_term)Session["deal_term"]).get_id_and_name_by_commid(Hidden_comm.Value);
				dgTerm.DataBind();
			}
			else
			{
				lbCommDis.Text = "";
				// An empty string is an empty sequence of characters, so binding it gives a grid
				// with no rows.
				dgTerm.DataSource ="";
				dgTerm.DataBind();
			}
		}
		/// <summary>
		/// Blanks every detail field and resets the dropdowns to their first item. The region reset
		/// is inside a try, so a failure there cannot stop the clear. hidden_term is left alone;
		/// callers that need it cleared do that themselves.
		/// </summary>
		private void clear_details()
		{
			lbtermid.Text="";			
			tbtermname.Text="";
			lbtype.Text = "";
			tbservicecentre.Text="";
			lbcommid.Text = "";
			tbmobileno.Text="";
			tbmanu.Text="";
			tbloca.Text="";
			tbdate.Text="";
			tbaddr.Text="";
			tbanol.Text="";
			tbdigi.Text="";
			ddlopen.SelectedIndex=0;
			tbopen1.Text="";
			tbcoll.Text="";
			tbopen2.Text="";
			tbsave.Text="";
			tbopen3.Text="";
			tbsend.Text="";
			tbopen4.Text="";
			tbclose.Text="";
			tbopen5.Text="";
			tbalert.Text="";				
			ddltranstype.SelectedIndex=0;	
			try
			{
				ddlRegion.SelectedIndex=0;
			}
			catch
			{
			}	
		}

		/// <summary>
		/// true makes the fields read-only. The dropdowns have no ReadOnly, so they use Enabled
		/// with the value inverted. The id, type and communication id are labels and are never
		/// editable here.
		/// </summary>
		private void change_details_state(bool state)
		{
			tbtermname.ReadOnly=state;
			tbservicecentre.ReadOnly=state;
			tbmobileno.ReadOnly=state;
			tbmanu.ReadOnly=state;
			tbloca.ReadOnly=state;
			tbdate.ReadOnly=state;
			tbaddr.ReadOnly=state;
			tbanol.ReadOnly=state;
			tbdigi.ReadOnly=state;
			ddlopen.Enabled=!state;			
			tbopen1.ReadOnly=state;
			tbcoll.ReadOnly=state;
			tbopen2.ReadOnly=state;
			tbsave.ReadOnly=state;
			tbopen3.ReadOnly=state;
			tbsend.ReadOnly=state;
			tbopen4.ReadOnly=state;
			tbclose.ReadOnly=state;
			tbopen5.ReadOnly=state;
			tbalert.ReadOnly=state;
			ddltranstype.Enabled=!state;
		}

		/// <summary>
		/// A terminal must be shown first. The button caption then chooses between the client
		/// edit_check call (caption 修改) and the client cancel call.
		/// </summary>
		private void btEdit_Click(object sender, System.EventArgs e)
		{
			if (lbtermid.Text != "")
				if (btEdit.Text=="修改")
					this.Page.RegisterStartupScript("edit","<script>edit_check();</script>");
				else
					this.Page.RegisterStartupScript("alert","<script>cancel();</script>");
			else
				this.Page.RegisterStartupScript("edit_err","<script>alert('请选择要修改的终端！')</script>");
			// If the session names a local transport type, that item is selected by its text and
			// ControlShow runs for it. When no item has that text, FindByText returns null, the
			// exception is swallowed, and the list is left with no selection.
			try
			{
				if (Session["LocalTransType"]!=null&&Session["LocalTransType"].ToString().Trim()!="")
				{
					ddltranstype.SelectedIndex=-1;
					ddltranstype.Items.FindByText(Session["LocalTransType"].ToString().Trim()).Selected=true;
					ddltranstype_SelectedIndexChanged(sender, e);
				}
			}
			catch
			{
			}

		}
		/// <summary>
		/// Leaves edit mode. An existing terminal is reloaded from storage, which throws away
		/// unsaved edits. A terminal still being added is cleared instead, together with the
		/// selection. The buttons are then put back to the state is_edit_ServerClick changed.
		/// </summary>
		private void bt_confirm_back_ServerClick(object sender, System.EventArgs e)
		{
			deal_term myterm=(deal_term)Session["deal_term"];
			if (!myterm.is_in_add_state(lbtermid.Text))
			{
				struct_Term mystructterm=myterm.get_term_Details(hidden_term.Value);
				display_details(mystructterm);
			}
			else 
			{
				hidden_term.Value="";
				clear_details();
			}
			change_details_state (true);
			btEdit.Text = "修改";
			btSave.Enabled = false;
			btAdd.Enabled = true;
			btSend.Enabled = true;
			btDel.Enabled = true;
		}
		/// <summary>
		/// This handler saves nothing; the record is written only by bt_is_save_ServerClick.
		/// </summary>
		private void btSave_Click(object sender, System.EventArgs e)
		{
			this.Page.RegisterStartupScript("is_save","<script>is_save();</script>");
		}

		/// <summary>
		/// Builds a struct_Term from the fields and passes it to Modify, but only after check_valid
		/// has passed.
		/// </summary>
		private void bt_is_save_ServerClick(object sender, System.EventArgs e)
		{

			if (check_valid())
			{
				struct_Term mystructterm=new struct_Term();
				mystructterm.TermID=lbtermid.Text;
				mystructterm.TermName=tbtermname.Text.Trim();
				mystructterm.Type=lbtype.Text;
				mystructterm.ServiceCentre=tbservicecentre.Text.Trim();
				mystructterm.CommID=lbcommid.Text;
				mystructterm.CommID_1=lbcommid.Text;
				mystructterm.MobileNo=tbmobileno.Text.Trim();
				mystructterm.Manu=tbmanu.Text.Trim();
				mystructterm.InstallLoca=tbloca.Text.Trim();
				mystructterm.InstallDate=tbdate.Text.Trim();
				mystructterm.InstallAddr=tbaddr.Text.Trim();
				// Empty analog and digital counts and an empty send cycle become 0. CollCycle and
				// SaveCycle are parsed directly because check_valid rejects them when empty.
				mystructterm.Anol=(tbanol.Text.Trim()=="")?0:int.Parse(tbanol.Text.Trim());
				mystructterm.Digi=(tbdigi.Text.Trim()=="")?0:int.Parse(tbdigi.Text.Trim());
				// Item value "0" means closed; any other value means open.
				mystructterm.IsOpen=(ddlopen.SelectedItem.Value=="0")?false:true;
				mystructterm.CollCycle=int.Parse(tbcoll.Text.Trim());
				mystructterm.SaveCycle=int.Parse(tbsave.Text.Trim());
				mystructterm.SendCycle=(tbsend.Text.Trim()=="")?0:int.Parse(tbsend.Text.Trim());
				mystructterm.OpenTime_1=tbopen1.Text.Trim();
				mystructterm.OpenTime_2=tbopen2.Text.Trim();
				mystructterm.OpenTime_3=tbopen3.Text.Trim();
				mystructterm.OpenTime_4=tbopen4.Text.Trim();
				mystructterm.OpenTime_5=tbopen5.Text.Trim();
				mystructterm.VoltClose=Convert.ToDecimal(tbclose.Text.Trim());
				mystructterm.VoltAlert=Convert.ToDecimal(tbalert.Text.Trim());
				mystructterm.transtype=ddltranstype.SelectedIndex;
				// SelectedItem is null when no region is selected, and int.Parse throws on a value
				// that is not numeric; in both cases the region falls back to 1.
				try
				{
					mystructterm.regionid=int.Parse(ddlRegion.SelectedItem.Value);
				}
				catch
				{
					mystructterm.regionid=1;
				}
			
				deal_term myterm=(deal_term)Session["deal_term"];			
				// If Modify fails, an alert is shown and the fields stay editable so the user can
				// try again.
				if(!myterm.Modify(mystructterm))
					this.Page.RegisterStartupScript("err","<script>alert('数据库未能修改，错误已记录!请联系管理员')</script>");
				else
				{
					change_details_state (true);
					btEdit.Text = "修改";
					btSave.Enabled = false;
					btAdd.Enabled = true;
					btSend.Enabled = true;
					btDel.Enabled = true;
					// The grid is rebound before the highlight is restored, because rebinding
					// recreates the rows.
					binding_dtterm();
					change_color_ServerClick("change_color", new System.EventArgs());
					// The id goes through js_string because it is placed inside a single-quoted
					// script literal.
					this.Page.RegisterStartupScript("new_add","<script>new_add_term('"+js_string(hidden_term.Value)+"');</script>");
				}
			}
		}


		private static string js_string(string value)
		{
			if (value==null)
				return "";
			System.Text.StringBuilder sb=new System.Text.StringBuilder(value.Length);
			foreach (char c in value)
			{
				if (c<128 && Char.IsLetterOrDigit(c))
					sb.Append(c);
				else
					sb.Append("\\u"+((int)c).ToString("x4"));
			}
			return sb.ToString();
		}

		/// <summary>
		/// Runs its checks in order. The first check that fails registers its alert under the key
		/// 错误 and returns false, so the user sees only one error per save.
		/// </summary>
		public bool check_valid()
		{
			//第一块
			string termname=tbtermname.Text.Trim();
			string servicecentre=tbservicecentre.Text.Trim();
			string mobileno=tbmobileno.Text;
			string manu=tbmanu.Text.Trim();
			string loca=tbloca.Text.Trim();
			string date=tbdate.Text.Trim();
			string addr=tbaddr.Text.Trim();
			string anol=tbanol.Text.Trim();
			string digi=tbdigi.Text.Trim();
			//第二块
			string coll=tbcoll.Text.Trim();
			string save=tbsave.Text.Trim();
			string send=tbsend.Text.Trim();
			string opt1=tbopen1.Text.Trim();
			string opt2=tbopen2.Text.Trim();
			string opt3=tbopen3.Text.Trim();
			string opt4=tbopen4.Text.Trim();
			string opt5=tbopen5.Text.Trim();
			string close=tbclose.Text.Trim();
			string alert=tbalert.Text.Trim();

			app myapp=new app();
			// The name must not be empty and must pass the length check against 20; the alert text
			// counts a Chinese character as two.
			if (!myapp.check_string_length_less_equal_num(termname,20)
				||myapp.check_string_length_equal_zero(termname))
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：终端名称长度最多为20位(长度：1中文=2英文)，并且不能为空！！！');</script>");
				return false;
			}
			string transTypeCon=ddltranstype.SelectedItem.Text.Trim();
			// The service centre is checked only for transport types other than GPRS and CDMA,
			// which are the types ControlShow disables that box for. It must be all digits and
			// exactly 11 or 8 long.
			if (transTypeCon != "GPRS" && transTypeCon != "CDMA")
			{
				if (!myapp.check_char_in_string_is_num(servicecentre)
					||(!myapp.check_string_length_equal_num(servicecentre,11) 
					&& !myapp.check_string_length_equal_num(servicecentre,8)))
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：通讯中心长度为11位（手机短信方式）或者8位（诺特网方式）数字');</script>");
					return false;
				}
			}
			
				
			// The mobile number is checked untrimmed. It must be all digits and exactly 11 or 8
			// long.
			if (!myapp.check_char_in_string_is_num(mobileno) 
				||(!myapp.check_string_length_equal_num(mobileno,11) 
				&& !myapp.check_string_length_equal_num(mobileno,8)) )
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：移动通讯号长度为11位（短信方式）或者8位（诺特网方式）数字,并且不能为空');</script>");
				return false;
			}
			if (!myapp.check_string_length_less_equal_num(manu,50))
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：厂商长度最多为50位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}
			if (!myapp.check_string_length_less_equal_num(loca,50))
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：安装位置长度最多为50位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}
			if (!myapp.check_string_length_less_equal_num(loca,50))
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：安装位置长度最多为50位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}
			if (myapp.check_string_length_equal_zero(date)^!myapp.check_is_date(date)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：安装日期安装日期格式错误，或者为空');</script>");
				return false;
			}
			// The address must not be empty and must pass the length check against 100.
			if (myapp.check_string_length_equal_zero(addr)
				||!myapp.check_string_length_less_equal_num(addr,100)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：安装地址长度最多为20位(长度：1中文=2英文)，不能为空');</script>");
				return false;
			}
			if ((!myapp.check_is_int_and_length_less_equal_num(anol,5) 
				^ myapp.check_string_length_equal_zero(anol))) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：模拟量数错误,目前最大值为5，可以为空');</script>");
				return false;
			}
			if ((!myapp.check_is_int_and_length_less_equal_num(digi,5) 
				^myapp.check_string_length_equal_zero(digi))) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：脉冲数字量数错误,目前最大值为5，可以为空');</script>");
				return false;
			}
			// The collection cycle must be a non-empty integer and must pass string_larger_int
			// against 30; the alert states a 30-second minimum.
			if (!myapp.check_string_is_int(coll) 
				|| myapp.check_string_length_equal_zero(coll)
				|| !myapp.string_larger_int(coll,30)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：采样周期错误，要 >= 30秒,并且不能位空');</script>");
				return false;
			}
			if (!myapp.check_string_is_int(save)
				|| myapp.check_string_length_equal_zero(save))
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：保存周期错误，要 >= 30秒,并且不能位空');</script>");
				return false;
			}
			// The send cycle may be empty; when it is not empty, it must also pass
			// string_larger_int against 30.
			if ((!myapp.check_string_is_int(send)
				^myapp.check_string_length_equal_zero(send)) 
				|| (!myapp.check_string_length_equal_zero(send) && !myapp.string_larger_int(send,30))) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：上报周期错误，要 >= 30秒,可以为空');</script>");
				return false;
			}
			// Open times are optional; CheckOpenTime is applied only to a non-empty value.
			if (opt1.Length!=0 && !myapp.CheckOpenTime(opt1))
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：第一次开机时间格式为HH(小时)MM(分钟)！可以为空');</script>");
				return false;
			}
			if (opt2.Length!=0 && !myapp.CheckOpenTime(opt2)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：第二次开机时间格式为HH(小时)MM(分钟)！可以为空');</script>");
				return false;
			}
			if (opt3.Length!=0 && !myapp.CheckOpenTime(opt3)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：第三次开机时间格式为HH(小时)MM(分钟)！可以为空');</script>");
				return false;
			}
			if (opt4.Length!=0 && !myapp.CheckOpenTime(opt4)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：第四次开机时间格式为HH(小时)MM(分钟)！可以为空');</script>");
				return false;
			}
			if (opt5.Length!=0 && !myapp.CheckOpenTime(opt5)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：第五次开机时间格式为HH(小时)MM(分钟)！可以为空');</script>");
				return false;
			}
			// Both voltage thresholds must be non-empty decimals checked with the arguments 18 and
			// 3, so Convert.ToDecimal in bt_is_save gets a checked value.
			if (myapp.check_string_length_equal_zero(close) 
				|| !myapp.check_string_is_decimal(close,18,3)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：电池低电压关闭线应该为Numeric(18,3)，不可以为空');</script>");
				return false;
			}
			if (myapp.check_string_length_equal_zero(alert) 
				|| !myapp.check_string_is_decimal(alert,18,3)) 
			{
				this.Page.RegisterStartupScript("错误","<script>alert('错误：电池低电压报警线应该为Numeric(18,3)，不可以为空');</script>");
				return false;
			}
			return true;
		}

		/// <summary>
		/// This handler deletes nothing; del_term_ServerClick performs the deletion.
		/// </summary>
		private void btDel_Click(object sender, System.EventArgs e)
		{          
			if (lbtermid.Text=="")
				this.Page.RegisterStartupScript("err","<script>alert('请选择要删除的终端！！！')</script>");
			else
				this.Page.RegisterStartupScript("del_term","<script>is_del();</script>");
		}

		/// <summary>
		/// Deletes the terminal shown in lbtermid. When that succeeds, it rebinds the grid, resets
		/// edit mode, and clears both the fields and the selection before emitting del_ok.
		/// </summary>
		private void del_term_ServerClick(object sender, System.EventArgs e)
		{          
			deal_term myterm=(deal_term)Session["deal_term"];
			if(!myterm.Del(lbtermid.Text))
				this.Page.RegisterStartupScript("err","<script>alert('未能删除！请联系管理员！')</script>");
			else
			{
				if (lbCommDis.Text != null)
					 binding_dtterm();
				change_details_state (true);
				btEdit.Text = "修改";
				btSave.Enabled = false;
				btAdd.Enabled = true;
				btSend.Enabled = true;
				btDel.Enabled = true;
				clear_details();
				hidden_term.Value="";
				this.Page.RegisterStartupScript("del_ok","<script>del_ok();</script>");
			}
		}

		/// <summary>
		/// This handler only emits is_add; is_add_back_ServerClick creates the new terminal.
		/// </summary>
		private void btAdd_Click(object sender, System.EventArgs e)
		{
			this.Page.RegisterStartupScript("is_add","<script>is_add();</script>");
		}

		/// <summary>
		/// Gives one color to the row whose first cell equals hidden_term and a second color to
		/// every other row. With hidden_term empty, a row is highlighted only if its first cell is
		/// empty. It then emits scroll_to_select.
		/// </summary>
		private void change_color_ServerClick(object sender, System.EventArgs e)
		{
			string curtermid=hidden_term.Value;
			for (int i=0;i<dgTerm.Items.Count;i++)
				if (dgTerm.Items[i].Cells[0].Text==curtermid)
					dgTerm.Items[i].BackColor=ColorTranslator.FromHtml("#BCBEC0");
				else
					dgTerm.Items[i].BackColor=ColorTranslator.FromHtml("#ECEDDE");	

			this.Page.RegisterStartupScript("select","<script>scroll_to_select();</script>");
		}

		/// <summary>
		/// Enters edit mode. It unlocks the fields, changes the edit caption to 返回, and allows only
		/// Save until the edit ends.
		/// </summary>
		private void is_edit_ServerClick(object sender, System.EventArgs e)
		{	
			change_details_state(false);
			btEdit.Text = "返回";
			btSave.Enabled = true;
			btSend.Enabled = false;
			btAdd.Enabled = false;
			btDel.Enabled = false;
		}

		/// <summary>
		/// Gets a new terminal id and trims its surrounding commas; the value "0" counts as
		/// failure. On success it fills the fields with defaults for the shown communication id and
		/// the chosen type. It then calls btEdit_Click, which sees the non-empty lbtermid and emits
		/// edit_check.
		/// </summary>
		private void is_add_back_ServerClick(object sender, System.EventArgs e)
		{
			deal_term myterm=(deal_term)Session["deal_term"];
			string termid=myterm.get_new_termid();
			char[] charsToTrim={','};
			termid = termid.Trim(charsToTrim);
			
			if ( termid == "0")
				this.Page.RegisterStartupScript("err","<script>alert('未能增加，新增终端编号错误！请联系管理员！')</script>");
			else
			{
				myterm=(deal_term)Session["deal_term"];
				struct_Term mystructterm=myterm.get_new_term_Details(termid,lbCommDis.Text,ddltermtype.SelectedItem.Text);
				display_details(mystructterm);
				hidden_term.Value = termid;
				btEdit_Click(btEdit,new EventArgs ());
				change_color_ServerClick("change_color", new System.EventArgs());
			}
		}

		/// <summary>
		/// Stores command type "0" in the session; is_send_back_ServerClick reads it back after the
		/// client is_send call.
		/// </summary>
		private void btSend_Click(object sender, System.EventArgs e)
		{ 
			Session["CommandType"]="0";
			this.Page.RegisterStartupScript("err","<script>is_send();</script>");
		}

		/// <summary>
		/// Queues a command for a terminal. The terminal must exist in terminalsetting with a
		/// mobile number outside the two listed values, or an incomplete-data alert is shown. A row
		/// is inserted into terminal_send only when none exists for the terminal, so an existing
		/// row is never duplicated, and success is reported in both cases.
		/// </summary>
		private void termsend(string termid,string CommandType)
		{					
			try
			{
				string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
				DataBase conn=new DataBase();
				conn.Create_Connection(connstr);

				// Single quotes are doubled, and null becomes empty, before the values are placed
				// inside quoted SQL literals.
				string safeTermid=(termid==null)?"":termid.Replace("'","''");
				string safeCommandType=(CommandType==null)?"":CommandType.Replace("'","''");
				//判断datacheck是否有该终端[O]
				string strselect="select termid from terminalsetting where mobileno not in ('10000000000','20000000000') and termid='"+safeTermid+"'";
				DataTable myDataTable=conn.Get_Data(strselect);
				if (myDataTable.Rows.Count==0)
				{
					this.Page.RegisterStartupScript("err","<script>alert('该终端站点的信息不全，不能发送！')</script>");
				}
				else
				{			
					strselect="select * from terminal_send where termid='"+safeTermid+"'";
					myDataTable=conn.Get_Data(strselect);
					if (myDataTable.Rows.Count==0)
					{ 
						strselect="insert into terminal_send (termid,CommandType) values('"+safeTermid+"','"+safeCommandType+"')";
						conn.Run_SQL(strselect);
					}
					this.Page.RegisterStartupScript("ok","<script>alert('发送成功！')</script>");
				}
				conn.Close_Connection();
				conn=null;
			}
			catch(Exception ex)
			{				
				// Any failure is logged under this method's label, a short error message is
				// written, and Response.End stops the rest of the page.
				Error.ErrorProcess EP=new Error.ErrorProcess(Server.MapPath(@"..\")); 
				EP.Add("DataCheck.system.query_term.termsend",ex.ToString()); 				  
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				Response.End();
			}
		}
		/// <summary>
		/// Session["CommandType"] must already be set by btSend_Click or Button2_Click; calling
		/// ToString on a missing session value throws.
		/// </summary>
		private void is_send_back_ServerClick(object sender, System.EventArgs e)
		{
			termsend(lbtermid.Text,Session["CommandType"].ToString());
		}

        private void ddltranstype_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			ControlShow();
		}
		/// <summary>
		/// Enables the service centre box for 短信 and 诺特网 and disables it for GPRS and CDMA. Any
		/// other text leaves the box as it is.
		/// </summary>
		private void ControlShow()
		{	
			string transTypeCon=ddltranstype.SelectedItem.Text.Trim();
			switch (transTypeCon)
			{
				case "短信":
					tbservicecentre.Enabled =true;
					break;
				case "GPRS":
				case "CDMA":
					tbservicecentre.Enabled =false;
					break;
				//诺特网
				case "诺特网":
					tbservicecentre.Enabled =true;
					break;
				default:
					break;
			}				
		}

		/// <summary>
		/// Same flow as btSend_Click, but it queues command type "2".
		/// </summary>
		private void Button2_Click(object sender, System.EventArgs e)
		{
			Session["CommandType"]="2";
			this.Page.RegisterStartupScript("err","<script>is_send();</script>");
		}
	}
}
