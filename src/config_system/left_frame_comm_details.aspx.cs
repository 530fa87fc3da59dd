/*
 * Serves an edit form for one communication host record, kept between requests through session
 * objects: a data-access object and a handler built on it. On first load it shows the record with
 * the lowest ID and sets field visibility from that record's transport type. Add, Save, Edit,
 * Back, Delete and Refresh post back to the handlers below. Those handlers move data between the
 * form controls and a struct_Comm through display_details and the handler object, and toggle
 * read-only state with change_details_state. ControlShow decides which fields are visible from the
 * dropdown text, and display_details and the dropdown's change event both call it.
 */
namespace DataCheck.config_system
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		left_frame_comm_details 的摘要说明。
	/// </summary>
	public class left_frame_comm_details : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Label Label5;
		protected System.Web.UI.WebControls.Label Label6;
		protected System.Web.UI.WebControls.Label Label7;
		/// <summary>
		/// Label, not a text box, so the record ID is never user-editable; Save, Back and
		/// validation read the current ID from here.
		/// </summary>
		protected System.Web.UI.WebControls.Label lbCommID;
		protected System.Web.UI.WebControls.TextBox tbCommName;
		protected System.Web.UI.WebControls.TextBox tbMobileNo;
		protected System.Web.UI.WebControls.TextBox tbSpeed;
		protected System.Web.UI.WebControls.TextBox tbCom;
		protected System.Web.UI.WebControls.TextBox tbCycle;
		protected System.Web.UI.WebControls.TextBox tbMemo;
		/// <summary>
		/// Holds the ID that Refresh reloads; it is set by init on first load and by Add.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hidden_comm_details;
		protected System.Web.UI.HtmlControls.HtmlInputButton btsave;//保存
		protected System.Web.UI.WebControls.Label Label8;
		/// <summary>
		/// The selected index is saved as TransType and restored from it, so the order of the items
		/// is the stored encoding (see GetCurrentValue).
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList ddltranstype;
		protected System.Web.UI.HtmlControls.HtmlInputButton btAdd;
		protected System.Web.UI.HtmlControls.HtmlInputButton btEdit;
		protected System.Web.UI.HtmlControls.HtmlInputButton btBack;//取消
		protected System.Web.UI.HtmlControls.HtmlInputButton btDel;
		protected System.Web.UI.HtmlControls.HtmlInputButton btRefresh;
        protected System.Web.UI.WebControls.Label Label9;
        protected System.Web.UI.WebControls.TextBox txt_APN;
        protected System.Web.UI.WebControls.Label Label10;
        protected System.Web.UI.WebControls.TextBox txt_Dns1;
        protected System.Web.UI.WebControls.Label Label11;
        protected System.Web.UI.WebControls.TextBox txt_Dns2;
        protected System.Web.UI.WebControls.Label Label12;
        protected System.Web.UI.WebControls.TextBox txt_IP;
        protected System.Web.UI.WebControls.Label Label2;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 在此处放置用户代码以初始化页面
			if (Session["db_comm"]==null ) 
			{
				db_comm mydb_comm=new db_comm();
				Session["db_comm"]=mydb_comm;
			}
			if (Session["deal_comm"]==null) 
			{
				deal_comm mydeal_comm=new deal_comm((db_comm)Session["db_comm"]);
				Session["deal_comm"]=mydeal_comm;
			}
			 
			if (!Page.IsPostBack) 
			{
				init();
				//获得选择前的通讯方式
				Session["LocalTransType"]=this.ddltranstype.SelectedItem.Text.Trim();

				//初始操作是，为防止进入数据库里默认值为诺特网的，给界面显示判断造成影响
				this.ddltranstype.SelectedIndex=-1;
				if ((Session["LocalTransType"]!=null)&&(Session["LocalTransType"].ToString().Trim()!=""))
					this.ddltranstype.SelectedIndex=this.GetCurrentValue(Session["LocalTransType"].ToString().Trim());
				// Called directly because setting SelectedIndex in code does not raise the change
				// event, and visibility must match the restored selection.
				this.ddltranstype_SelectedIndexChanged(sender,e);
			}
		}
		/// <summary>
		/// Maps transport text to its dropdown index, in the same order that ControlShow and
		/// TransType use. Any text not listed, including an empty string, returns 0, so it cannot
		/// be told apart from the first option.
		/// </summary>
		private int GetCurrentValue(string Text)
		{
			int Item = 0;
			switch(Text)
			{
				case "短信":
					Item = 0;
					break;
				case "诺特网":
					Item = 1;
					break;
				case "GPRS":
					Item = 2;
					break;
				case "CDMA":
					Item = 3;
					break;
			}
			
			return Item;		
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
            this.ddltranstype.SelectedIndexChanged += new System.EventHandler(this.ddltranstype_SelectedIndexChanged);
            this.btsave.ServerClick += new System.EventHandler(this.btsave_ServerClick);
            this.btAdd.ServerClick += new System.EventHandler(this.btAdd_ServerClick);
            this.btEdit.ServerClick += new System.EventHandler(this.btEdit_ServerClick);
            this.btBack.ServerClick += new System.EventHandler(this.btBack_ServerClick);
            this.btDel.ServerClick += new System.EventHandler(this.btDel_ServerClick);
            this.btRefresh.ServerClick += new System.EventHandler(this.btRefresh_ServerClick);
            this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		private void init()
		{	
			//第一次家进来时，要把MinId初始化以便以后使用
			string minid=((deal_comm)Session["deal_comm"]).get_min_commid();

			// An empty ID means there are no records: the hidden field is cleared and the form is
			// left as rendered.
			hidden_comm_details.Value =minid;
			if (minid!="")
			{
				deal_comm mydeal_comm=(deal_comm)Session["deal_comm"];
				struct_Comm mystructComm=mydeal_comm.get_comm_Details(minid);
				display_details(mystructComm);
			}
		}

        /*数据检验*/
		public bool check_valid()
		{
			string CommID=lbCommID.Text;
			string CommName=tbCommName.Text;
			string MobileNo=tbMobileNo.Text;
			string ComPortID=tbCom.Text;
			string CommSpeed=tbSpeed.Text;
			string ReceiveCycle=tbCycle.Text;
			string Note=tbMemo.Text;
			
			app myApp=new app();
			// The name must have a length from 1 to 20, where each Chinese character counts as 2
			// units. Each check below stops at the first failure and registers a single alert, and
			// returns false so that Save does nothing.
			if ((!myApp.check_string_length_less_equal_num(CommName,20))||myApp.check_string_length_equal_zero(CommName)) 
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯主机名称长度最多为20位(长度：1中文=2英文)，并且不能为空！！！');</script>");
				return false;
			}

            // The number rule depends on the transport type. GPRS and CDMA skip it. The option at
            // index 1 needs the number format checked by CheckNotternum. Every other text,
            // including the first option, needs a mobile number.
            switch(this.ddltranstype.SelectedItem.Text.Trim())
            {
                case "GPRS":
                case "CDMA":
                    {
                        break;
                    }
                case "诺特网":
                    {
                        if (!myApp.CheckNotternum(MobileNo))
                        {
                            Page.RegisterStartupScript("错误", "<script>alert('错误：通讯号必须为诺特网号码！');</script>");
                            return false;
                        }
                        break;
                    }
                default:
                    {
                        if(!myApp.CheckMobilenum(MobileNo))
                        {
                            Page.RegisterStartupScript("错误","<script>alert('错误：通讯号必须为正确手机号码！');</script>");
                            return false;
                        }
                        break;
                    }
            }

            if (!(myApp.check_string_length_less_equal_num(ComPortID,10))) 
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：串行口长度最多为10位(长度：1中文=2英文)');</script>");
				return false;
			}
			// Speed and cycle must pass an integer check of at most 9 characters. Save converts
			// both with Convert.ToDecimal only after these checks pass.
			if (!(myApp.check_is_int_and_length_less_equal_num(CommSpeed,9))) 
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：通讯速率输入不正确');</script>");
				return false;
			}
			if (!(myApp.check_is_int_and_length_less_equal_num(ReceiveCycle,9))) 
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：扫描周期输入不正确');</script>");
				return false;
			}
			if (!(myApp.check_string_length_less_equal_num(Note,100))) 
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：备注长度最多为100字符(长度：1中文=2英文)');</script>");
				return false;
			}
			return true;
		}
		private void btsave_ServerClick(object sender, System.EventArgs e)
		{
			if (check_valid())
			{
				//先把数据内容整理成structComm格式
				struct_Comm mystructComm=new struct_Comm();
				mystructComm.CommID=lbCommID.Text.Trim();
				mystructComm.CommName=tbCommName.Text.Trim();
				mystructComm.CommSpeed=System.Convert.ToDecimal(tbSpeed.Text.Trim());
				mystructComm.ComPortID=tbCom.Text.Trim();
				mystructComm.MobileNo=tbMobileNo.Text.Trim();
				mystructComm.Note=tbMemo.Text.Trim();
				mystructComm.ReceiveCycle=System.Convert.ToDecimal(tbCycle.Text.Trim());
				// Stored as an index, not text; display_details sets it back through
				// SelectedIndex.
				mystructComm.TransType=this.ddltranstype.SelectedIndex;
                mystructComm.APN = this.txt_APN.Text.Trim();
                mystructComm.Dns1 = this.txt_Dns1.Text.Trim();
                mystructComm.Dns2 = this.txt_Dns2.Text.Trim();
                mystructComm.IP = this.txt_IP.Text.Trim();

				deal_comm mydeal_comm=(deal_comm)Session["deal_comm"];
				
				if (!mydeal_comm.Modify(mystructComm))
					Page.RegisterStartupScript("save_err","<script>alert('数据库未能修改，错误已记录!请联系管理员')</script>");
				else 
				{
					// On success the fields lock again and the client-side saved() script runs. On
					// failure the fields stay editable so the user can retry.
					change_details_state(true);
					Page.RegisterStartupScript("err","<script>saved();</script>");
				}
					
			}
		}
		private void btAdd_ServerClick(object sender, System.EventArgs e)
		{
            try
            {
                //创建记录，并获得CommmID
                deal_comm mydeal_comm = (deal_comm)Session["deal_comm"];
                // Add creates the record in storage and returns it with its new CommID. Any
                // exception from this block shows only a generic alert, and the form stays as it
                // was.
                struct_Comm mystructComm = mydeal_comm.Add();

                display_details(mystructComm);
                // Points Refresh at the new record.
                hidden_comm_details.Value = mystructComm.CommID;
                Page.RegisterStartupScript("add_back", "<script>add_back();</script>");
            }
            catch (Exception)
            {
                Page.RegisterStartupScript("err", "<script>alert('未能新增，错误已记录!请联系管理员')</script>");
            }
		}
		private void display_details(struct_Comm mystructComm)
		{
			lbCommID.Text=mystructComm.CommID;
			tbCommName.Text=mystructComm.CommName;
			tbMobileNo.Text=mystructComm.MobileNo;
			tbSpeed.Text=mystructComm.CommSpeed.ToString();
			tbCom.Text=mystructComm.ComPortID;
			tbCycle.Text=mystructComm.ReceiveCycle.ToString();
			tbMemo.Text=mystructComm.Note;
			ddltranstype.SelectedIndex=mystructComm.TransType;
            txt_APN.Text = mystructComm.APN;
            txt_Dns1.Text = mystructComm.Dns1;
            txt_Dns2.Text = mystructComm.Dns2;
            txt_IP.Text = mystructComm.IP;
            // Re-applies visibility so that the fields shown match the loaded record's transport
            // type.
            ControlShow();
		}
		/// <summary>
		/// true locks every editable field and disables the dropdown; false unlocks them, which is
		/// why the dropdown gets the inverse value.
		/// </summary>
		private void change_details_state(bool state)
		{
			tbCommName.ReadOnly=state;
			tbMobileNo.ReadOnly=state;
			tbSpeed.ReadOnly=state;
			tbCom.ReadOnly=state;
			tbCycle.ReadOnly=state;
			tbMemo.ReadOnly=state;
			ddltranstype.Enabled= !state;
            txt_APN.ReadOnly = state;
            txt_Dns1.ReadOnly = state;
            txt_Dns2.ReadOnly = state;
            txt_IP.ReadOnly = state;
		}
		private void btEdit_ServerClick(object sender, System.EventArgs e)
		{
			change_details_state(false);
		}
		private void btBack_ServerClick(object sender, System.EventArgs e)
		{
			//给输入部分加上ReadOnly属性
			change_details_state(true);
			deal_comm mydeal_comm=(deal_comm)Session["deal_comm"];
			//判断刚才的操作是否为新建操作的回退操作,是就清空显示部分，否就读类里的CommID
			if (!mydeal_comm.is_in_add_state(lbCommID.Text))
				display_details(mydeal_comm.get_comm_Details(lbCommID.Text));
			else clear_details();
		}

		/// <summary>
		/// Resets only the general fields and selects dropdown index 0; visibility is not
		/// recomputed here.
		/// </summary>
		private void clear_details()
		{
			lbCommID.Text="";
			tbCommName.Text="";
			tbMobileNo.Text="";
			tbSpeed.Text="";
			tbCom.Text="";
			tbCycle.Text="";
			tbMemo.Text="";
			ddltranstype.SelectedIndex=0;
		}
		/// <summary>
		/// Works only on the form: it locks the fields and blanks the display.
		/// </summary>
		private void btDel_ServerClick(object sender, System.EventArgs e)
		{
			//给输入部分加上ReadOnly属性
			change_details_state(true);
			clear_details();
		}
		private void btRefresh_ServerClick(object sender, System.EventArgs e)
		{
			deal_comm mydeal_comm=(deal_comm)Session["deal_comm"];
			// Uses the hidden field, not lbCommID, so it returns to the record last set by init or
			// Add.
			struct_Comm mystructComm=mydeal_comm.get_comm_Details(hidden_comm_details.Value);
			display_details(mystructComm);
		}
		/// <summary>
		/// 用于根据下拉框中选择的传输方式来显示或隐藏相应的控件
		/// </summary>
		private void ControlShow()
		{
			// Matches on the item text. Text matching no case changes no visibility. The first
			// option shows the number, speed, port and cycle fields. The index-1 option shows only
			// the number with Label3. GPRS and CDMA show only the APN, DNS and IP fields with
			// Labels 9 to 12.
			switch(this.ddltranstype.SelectedItem.Text.Trim())
			{
				case "短信":
					this.Label3.Visible = true;
					this.Label4.Visible = true;
					this.Label5.Visible = true;
					this.Label6.Visible = true;
					this.tbMobileNo.Visible = true;
					this.tbSpeed.Visible = true;
					this.tbCom.Visible = true;
					this.tbCycle.Visible = true;
					this.Label9.Visible = false;
					this.Label10.Visible = false;
					this.Label11.Visible = false;
					this.Label12.Visible = false;
					this.txt_APN.Visible = false;
					this.txt_Dns1.Visible = false;
					this.txt_Dns2.Visible = false;
					this.txt_IP.Visible = false;
					break;
				case "诺特网":
					this.Label3.Visible = true;
					this.tbMobileNo.Visible = true;
					this.Label4.Visible = false;
					this.Label5.Visible = false;
					this.Label6.Visible = false;
					this.tbSpeed.Visible = false;
					this.tbCom.Visible = false;
					this.tbCycle.Visible = false;
					this.Label9.Visible = false;
					this.Label10.Visible = false;
					this.Label11.Visible = false;
					this.Label12.Visible = false;
					this.txt_APN.Visible = false;
					this.txt_Dns1.Visible = false;
					this.txt_Dns2.Visible = false;
					this.txt_IP.Visible = false;
					break;
				case "GPRS":
				case "CDMA":
					this.Label3.Visible = false;
					this.Label4.Visible = false;
					this.Label5.Visible = false;
					this.Label6.Visible = false;
					this.tbMobileNo.Visible = false;
					this.tbSpeed.Visible = false;
					this.tbCom.Visible = false;
					this.tbCycle.Visible = false;
					this.Label9.Visible = true;
					this.Label10.Visible = true;
					this.Label11.Visible = true;
					this.Label12.Visible = true;
					this.txt_APN.Visible = true;
					this.txt_Dns1.Visible = true;
					this.txt_Dns2.Visible = true;
					this.txt_IP.Visible = true;
					break;
			}
		}

		private void ddltranstype_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Recomputes field visibility whenever the server handles a change of transport type.
			this.ControlShow();
		}
	}
}
