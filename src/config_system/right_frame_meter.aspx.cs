/*
 * Manages the measurement points of one terminal and their port assignments, using session-held
 * db_meter and deal_meter objects for every data read and write. Page_Load creates those objects
 * once per session and, on first request, shows the terminal returned by get_min_termid. The
 * Button click handlers mostly just register startup scripts that call client-side functions. The
 * HtmlInputButton ServerClick handlers do the loading, saving, deleting and adding. State passes
 * between postbacks through lbTermDis (the HTML-encoded terminal id), hidden_meter (the selected
 * measurement id), Session["select"] (the type chosen for an add) and the button captions, which
 * the handlers read to decide the next mode.
 */
namespace DataCheck.config_system{
	using System;
	using System.Drawing;
	using System.Web;
	using System.Web.UI.HtmlControls;	
	using System.Web.UI.WebControls;	

	/// <summary>
	///		right_frame_meter 的摘要说明。
	/// </summary>
	public class right_frame_meter : System.Web.UI.Page{

		protected System.Web.UI.WebControls.Button btAdd;
		protected System.Web.UI.WebControls.Button btDel;
		protected System.Web.UI.WebControls.Button btSave;
		protected System.Web.UI.WebControls.DataGrid dgPort;
				
		/// <summary>
		/// Holds the selected measurement id. btDisplay and bt_confirm_back load details from it,
		/// change_color matches grid rows against it, and is_add_back sets it to the newly added
		/// id.
		/// </summary>
		protected HtmlInputHidden hidden_meter;
		/// <summary>
		/// These HtmlInputButtons are wired to ServerClick handlers in InitializeComponent and
		/// carry the follow-up work after a client-side script has run.
		/// </summary>
		protected HtmlInputButton btDisplay;
		protected HtmlInputButton bt_confirm_back;
		protected HtmlInputButton bt_is_save;
		protected System.Web.UI.WebControls.Label Label35;
		protected System.Web.UI.WebControls.Label lbTermDis;
		protected System.Web.UI.WebControls.DataGrid dgMeter;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.TextBox lbmeasureid;
		protected System.Web.UI.WebControls.Label Label15;
		protected System.Web.UI.WebControls.DropDownList ddlopen;
		protected System.Web.UI.WebControls.Label Label6;
		protected System.Web.UI.WebControls.TextBox tbprecision;
		protected System.Web.UI.WebControls.Label Label9;
		protected System.Web.UI.WebControls.TextBox tbmeasurename;
		protected System.Web.UI.WebControls.Label Label14;
		protected System.Web.UI.WebControls.DropDownList ddltype;
		protected System.Web.UI.WebControls.Label Label5;
		protected System.Web.UI.WebControls.TextBox tbelevation;
		protected System.Web.UI.WebControls.Label Label28;
		protected System.Web.UI.WebControls.TextBox tbdate;
		protected System.Web.UI.WebControls.Label Label13;
		protected System.Web.UI.WebControls.TextBox tbratio;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.TextBox tbrange;
		protected System.Web.UI.WebControls.Label Label8;
		protected System.Web.UI.WebControls.TextBox tbscale;
		protected System.Web.UI.WebControls.Label Label7;
		protected System.Web.UI.WebControls.TextBox tbdecimal;
		protected System.Web.UI.WebControls.Label Label11;
		protected System.Web.UI.WebControls.TextBox tbmax;
		protected System.Web.UI.WebControls.Label Label10;
		protected System.Web.UI.WebControls.TextBox tboffset;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.TextBox tbunit;
		protected System.Web.UI.WebControls.Label Label12;
		protected System.Web.UI.WebControls.TextBox tbmin;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.TextBox tbnote;
		protected System.Web.UI.WebControls.Button editPort;
		protected System.Web.UI.HtmlControls.HtmlInputButton save_port;
		protected System.Web.UI.HtmlControls.HtmlInputButton bt_cancel_save_port;
		protected System.Web.UI.HtmlControls.HtmlInputButton del_meter;
		protected System.Web.UI.WebControls.Label Label16;
		protected System.Web.UI.WebControls.DropDownList ddlallmeter;
		
		/// <summary>
		/// btbytermid_ServerClick reads the chosen terminal id from here and stores it HTML-encoded
		/// in lbTermDis.
		/// </summary>
		protected HtmlInputHidden hidden_term;
		protected HtmlInputButton btbytermid;
		protected HtmlInputButton is_add_back;
		protected HtmlInputButton is_edit;
		protected HtmlInputButton edit_port_back;
		protected HtmlInputButton btEdit;
		protected System.Web.UI.WebControls.Label Label17;
		protected System.Web.UI.WebControls.Label Label18;
		/// <summary>
		/// display_details selects these two lists by the SendLimit and SendChange values, and
		/// bt_is_save reads their selected values back into the same fields.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList ddl_Limit;
		protected System.Web.UI.WebControls.DropDownList ddl_Change;
		
		/// <summary>
		/// Runs on every request, postbacks included, so the session objects exist before any event
		/// handler casts them.
		/// </summary>
		void Page_Load(object sender, System.EventArgs e){
			// 在此处放置用户代码以初始化页面
			if(Session["db_meter"]==null){
				// db_meter must be in the session first because deal_meter is constructed from it
				// on the next step.
				db_meter db = new db_meter();
				Session["db_meter"] = db;
			}			
			if(Session["deal_meter"]==null){
				deal_meter dm = new deal_meter((db_meter)Session["db_meter"]);
				Session["deal_meter"] = dm;
			}
			// On postbacks nothing is rebound here; handlers read dgMeter.Items and dgPort.Items
			// as restored from view state.
			if(!Page.IsPostBack){
				string termid = ((deal_meter)Session["deal_meter"]).get_min_termid();
				
				// The terminal id is kept encoded in the label, and term_id() decodes it whenever
				// the raw id is needed.
				lbTermDis.Text = HttpUtility.HtmlEncode(termid);
				dgMeter.DataSource = ((deal_meter)Session["deal_meter"]).get_id_and_name_by_termid(termid);
				dgMeter.DataBind();
				
				dgPort.DataSource = ((deal_meter)Session["deal_meter"]).get_port(termid);
				dgPort.DataBind();
				// Port dropdowns start disabled, and the port button starts with the caption
				// "修改端口".
				change_dgPort_state(false);
				
				binding_metertype_ddl();
			}
		}

		#region Web 窗体设计器生成的代码
		override protected void OnInit(EventArgs e){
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
		private void InitializeComponent(){    
			this.dgMeter.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgMeter_ItemDataBound);
			this.btAdd.Click += new System.EventHandler(this.btAdd_Click);
			this.btDel.Click += new System.EventHandler(this.btDel_Click);
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			this.editPort.Click += new System.EventHandler(this.editPort_Click);
			this.btDisplay.ServerClick += new System.EventHandler(this.btDisplay_ServerClick);
			this.bt_confirm_back.ServerClick += new System.EventHandler(this.bt_confirm_back_ServerClick);
			this.bt_is_save.ServerClick += new System.EventHandler(this.bt_is_save_ServerClick);
			this.save_port.ServerClick += new System.EventHandler(this.save_port_ServerClick);
			this.bt_cancel_save_port.ServerClick += new System.EventHandler(this.bt_cancel_save_port_ServerClick);
			this.del_meter.ServerClick += new System.EventHandler(this.del_meter_ServerClick);
			this.btbytermid.ServerClick += new System.EventHandler(this.btbytermid_ServerClick);
			this.is_add_back.ServerClick += new System.EventHandler(this.is_add_back_ServerClick);
			this.is_edit.ServerClick += new System.EventHandler(this.is_edit_ServerClick);
			this.edit_port_back.ServerClick += new System.EventHandler(this.edit_port_back_ServerClick);
			this.btEdit.ServerClick += new System.EventHandler(this.btEdit_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		
		#region 获取可以添加的检测量类型
		/// <summary>
		///  获取可以添加的检测量类型
		/// </summary>
		private void binding_metertype_ddl(){
			
			// Fills ddlallmeter with the type names from get_metertype. btAdd_Click and
			// is_add_back later read the selected item's Text, not its Value.
			deal_meter dm = (deal_meter)Session["deal_meter"];
			
			string[] datasource = dm.get_metertype();
			ddlallmeter.DataSource = datasource;
			ddlallmeter.DataBind();
			
		}
		#endregion

		#region 在增加检测量时，需要用到
		/// <summary>
		/// Row counter for dgMeter_ItemDataBound. It is reset at each header row, so ids restart at
		/// zero on every bind.
		/// </summary>
		int meternum = 0;		
		#endregion	
		
		/// <summary>
		/// Returns the raw terminal id by decoding the label text. It gives an empty string when no
		/// terminal is shown.
		/// </summary>
		private string term_id(){
			// 标签中保存的是编码后的终端编号，取用时还原
			return HttpUtility.HtmlDecode(lbTermDis.Text);
		}

		#region 转换端口号
		/// <summary>
		/// Converts a port code to a number: "98" gives 8, "99" gives 9, and anything else is
		/// parsed, so " 07" gives 7.
		/// </summary>
		public int get_num(string str){
			// 将端口号内部定义转换为数字
			try{
				// The switch compares trimmed text, while Int32.Parse receives the original
				// string, which it accepts with surrounding whitespace.
				switch(str.Trim()){
					case "98":
						return 8;
					case "99":
						return 9;
					default:
						return Int32.Parse(str);
				}				
			}catch(Exception){
				// Null (Trim throws) and non-numeric text such as "ab" both end up here and yield
				// 0.
				return 0;
			}
		}
		#endregion

		#region 绑定数据时，触发代码，添加mouseover事件
		/// <summary>
		/// Adds client-side hover and click handlers to each data row. Header, footer and pager
		/// rows get no attributes.
		/// </summary>
		private void dgMeter_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e){
			// The header is bound before any item, so resetting here makes the first data row
			// click_id_0.
			if(e.Item.ItemType == ListItemType.Header){
				this.meternum = 0;
			}
			switch(e.Item.ItemType){
				case ListItemType.AlternatingItem:
				case ListItemType.SelectedItem:
				case ListItemType.Item:{
					e.Item.Attributes.Add("onmouseover","Handle_MouseOver(this)");
					e.Item.Attributes.Add("onmouseout","Handle_MouseOut(this)");
					e.Item.Style.Add("cursor","hand");
					e.Item.Attributes.Add("onclick","meter_click(this)");
					// With three rows, the ids are click_id_0, click_id_1 and click_id_2, matching
					// the row order in dgMeter.Items.
					e.Item.Attributes.Add("id","click_id_" + this.meternum);//this.meternum 为行号
					e.Item.Attributes.Add("item_type","no");//item_type标记订阅选中，还是某一行选中，no为选中该行
					this.meternum ++;
					break;
				}
			}			
		}
		#endregion

		#region 显示检测量详细信息
		/// <summary>
		/// Loads the measurement named in hidden_meter into the detail fields, then highlights its
		/// grid row.
		/// </summary>
		private void btDisplay_ServerClick(object sender, System.EventArgs e){
			// 将选定检测量编号的详细信息显示出来
			deal_meter dm = (deal_meter)Session["deal_meter"];
			struct_Meter meter = dm.get_meter_Details(hidden_meter.Value);	

			display_details(meter);
			// The sender argument is ignored by change_color_ServerClick, so any value works here.
			change_color_ServerClick("change_color",new System.EventArgs());
		}

		/// <summary>
		/// Copies every struct field into the detail controls, with numbers shown through ToString.
		/// It does not change whether the fields are read-only.
		/// </summary>
		private void display_details(struct_Meter mystructmeter){
			lbmeasureid.Text = mystructmeter.MeasureID;			
			tbdate.Text = mystructmeter.InstallDate;
			tbmeasurename.Text = mystructmeter.MeasureName;
			tbmax.Text = mystructmeter.N_Max.ToString();
			tbrange.Text = mystructmeter.N_Range.ToString();
			tbmin.Text = mystructmeter.N_Min.ToString();
			tbunit.Text = mystructmeter.C_Unit;
			tbratio.Text = mystructmeter.N_Ratio.ToString();
			tbelevation.Text = mystructmeter.N_Elevation.ToString();
			tbscale.Text = mystructmeter.N_Scale.ToString();
			tbprecision.Text = mystructmeter.N_Precision.ToString();
			tbdecimal.Text = mystructmeter.N_Decimal.ToString();
			// The type and open lists are positioned by index, so their item order must match the
			// stored I_Type and I_Open codes.
			ddltype.SelectedIndex = mystructmeter.I_Type;
			// Clearing the current selection first matters because a DropDownList rejects more
			// than one selected item when it renders.
			ddl_Limit.SelectedIndex = -1;
			ddl_Change.SelectedIndex = -1;
			// SendLimit and SendChange must equal an existing item value, since FindByValue
			// returns null when nothing matches.
			ddl_Limit.Items.FindByValue(mystructmeter.SendLimit).Selected = true;
			ddl_Change.Items.FindByValue(mystructmeter.SendChange).Selected = true;
			tboffset.Text = mystructmeter.N_Offset.ToString();
			ddlopen.SelectedIndex= mystructmeter.I_Open;
			tbnote.Text = mystructmeter.Note;
		}	
		#endregion

		#region 修改检测量设置为只读或者读写
		/// <summary>
		/// true makes the details read-only. Text boxes use ReadOnly, while drop-downs use Enabled
		/// with the opposite value. lbmeasureid is never made editable.
		/// </summary>
		private void change_details_state(bool state){
			// 将检测量详细查看设置为只读或者可编辑
			tbdate.ReadOnly = state;
			tbmeasurename.ReadOnly = state;
			tbmax.ReadOnly = state;
			tbrange.ReadOnly = state;
			tbmin.ReadOnly = state;
			tbunit.ReadOnly = state;
			tbratio.ReadOnly = state;
			tbelevation.ReadOnly = state;
			tbscale.ReadOnly = state;
			tbprecision.ReadOnly = state;
			tbdecimal.ReadOnly = state;
			ddltype.Enabled = !state;
			ddl_Limit.Enabled = !state;
			ddl_Change.Enabled = !state;
			tboffset.ReadOnly = state;
			ddlopen.Enabled = !state;
			tbnote.ReadOnly = state;
		}	
		#endregion

		#region 编辑检测量
		/// <summary>
		/// btEdit is an HtmlInputButton whose caption toggles between "修改" and "返回", and the
		/// caption decides which client script runs. is_add_back also calls this method directly.
		/// </summary>
		private void btEdit_Click(object sender, System.EventArgs e){
			if(lbmeasureid.Text != ""){
				// "修改" means the fields are locked, so the edit confirmation script runs; any
				// other caption means editing is in progress, so cancel() runs.
				if(btEdit.Value =="修改"){
					Page.RegisterStartupScript("edit","<script>edit_check();</script>");
				}
				else{
					Page.RegisterStartupScript("alert","<script>cancel()</script>");
				}
			}
			else{
				Page.RegisterStartupScript("alert","<script>alert('请选择要修改的检测量！')</script>");
			}
		}

		/// <summary>
		/// Discards edits by reloading the stored record, then locks the fields and restores the
		/// buttons that is_edit_ServerClick disabled.
		/// </summary>
		private void bt_confirm_back_ServerClick(object sender, System.EventArgs e){
			// 将检测量的详细信息回滚，不得进行修改
			deal_meter dm = (deal_meter)Session["deal_meter"];
			struct_Meter meter = dm.get_meter_Details(hidden_meter.Value);				
			display_details(meter);
			
			change_details_state(true);
			btEdit.Value = "修改";
			btSave.Enabled = false;
			btAdd.Enabled = true;
			btDel.Enabled = true;
			editPort.Enabled = true;
		}
		#endregion

		#region 保存修改后的检测量信息
		/// <summary>
		/// Only asks the client to confirm through is_save(); validation and saving happen in
		/// bt_is_save_ServerClick.
		/// </summary>
		private void btSave_Click(object sender, System.EventArgs e){
			// 第一步：保存信息时，首先要进行检验 检验检测量信息的合法性
			// 第二步：保存成功以后将返回编辑状态，并恢复编辑按钮
			// 第三步：保存失败以后将抛出错误信息
			Page.RegisterStartupScript("is_save","<script>is_save();</script>");			
		}

		/// <summary>
		/// check_valid registers its own alert and returns false on the first bad field. In that
		/// case nothing is saved and the fields stay editable.
		/// </summary>
		private void bt_is_save_ServerClick(object sender, System.EventArgs e){
			// 第一步：首先要进行检验，检验检测量信息的合法性
			if(check_valid()){			
				struct_Meter mystructmeter=new struct_Meter();
				mystructmeter.MeasureID = lbmeasureid.Text.Trim(); 
				mystructmeter.InstallDate = tbdate.Text.Trim(); 
				mystructmeter.MeasureName = tbmeasurename.Text.Trim();
				mystructmeter.N_Max = Convert.ToDecimal(tbmax.Text.Trim()); 
				mystructmeter.N_Range = Convert.ToDecimal(tbrange.Text.Trim()); 
				mystructmeter.N_Min = Convert.ToDecimal(tbmin.Text.Trim()); 
				mystructmeter.C_Unit = tbunit.Text.Trim(); 
				mystructmeter.N_Ratio = Convert.ToDecimal(tbratio.Text.Trim());
				mystructmeter.N_Elevation = Convert.ToDecimal(tbelevation.Text.Trim());
				mystructmeter.N_Scale = Convert.ToDecimal(tbscale.Text.Trim()); 
				mystructmeter.N_Precision = Convert.ToDecimal(tbprecision.Text.Trim()); 
				mystructmeter.N_Decimal = Convert.ToDecimal(tbdecimal.Text.Trim());
				mystructmeter.I_Type = Convert.ToInt32(ddltype.SelectedItem.Value); 
				mystructmeter.SendLimit = ddl_Limit.SelectedItem.Value.Trim();
				mystructmeter.SendChange = ddl_Change.SelectedItem.Value.Trim();
				mystructmeter.N_Offset = Convert.ToDecimal(tboffset.Text.Trim());
				mystructmeter.I_Open = Convert.ToInt32(ddlopen.SelectedItem.Value);
				mystructmeter.Note = tbnote.Text.Trim();
			
				// Modify receives the whole struct built from the form. Its boolean result decides
				// between an error alert and leaving edit mode.
				deal_meter dm = (deal_meter)Session["deal_meter"];
			
				//第二步：
				bool flag = dm.Modify(mystructmeter); 
				//第三步：
				if(!flag){
					// On failure the fields stay editable and btSave stays enabled, so the user
					// can retry.
					Page.RegisterStartupScript("err","<script>alert('数据库未能修改，错误已记录!请联系管理员')</script>");
				}
				else{
					// Success returns the page to the state set by bt_confirm_back and also
					// re-enables btEdit.
					change_details_state(true);
					btEdit.Value = "修改";
					btSave.Enabled = false;
					btEdit.Disabled = false;
					btDel.Enabled = true;
					btAdd.Enabled = true;
					editPort.Enabled = true;
				}	
			}
		}		
		#endregion

		#region 验证检测量修改合法性
		/// <summary>
		/// Checks fields in a fixed order and stops at the first failure, so at most one alert is
		/// registered per save.
		/// </summary>
		private bool check_valid(){
			//将检测量信息中写中db层变量
			string p_measurdid = lbmeasureid.Text.Trim();
			string p_installDate = tbdate.Text.Trim();
			string p_measurename = tbmeasurename.Text.Trim();
			string p_n_max = tbmax.Text.Trim();
			string p_n_range = tbrange.Text.Trim();
			string p_n_min = tbmin.Text.Trim();
			string p_n_unit = tbunit.Text.Trim();
			string p_n_ratio = tbratio.Text.Trim();
			string p_n_Elevation = tbelevation.Text.Trim();
			string p_n_scale = tbscale.Text.Trim();
			string p_n_Precision = tbprecision.Text.Trim();
			string p_n_Decimal = tbdecimal.Text.Trim();
			string p_n_offset = tboffset.Text.Trim();
			string p_note = tbnote.Text.Trim();
			
			// All format and length rules come from the app helper class. The (18,3)-style
			// arguments match the Numeric precision and scale named in the alerts.
			app ap = new app();
				
			// 首先确定安装时间的类型 和长度范围 ！！！数值类型的按照数值范围来进行判断				
			if(ap.check_string_length_equal_zero(p_installDate) || !ap.check_is_date(p_installDate) ){
				Page.RegisterStartupScript("错误","<script>alert('错误：安装日期安装日期格式错误，或者为空');</script>");				
				return false;
			}

			if(!ap.check_string_length_less_equal_num(p_measurename,20) || ap.check_string_length_equal_zero(p_measurename)){
				Page.RegisterStartupScript("错误","<script>alert('错误：检测量名称长度最多为20位(长度：1中文=2英文)，并且不能为空！！！');</script>");				
				return false;
			}

			// Max and min are checked only for format, with no emptiness test, unlike range and
			// the fields that follow.
			if(!ap.check_string_is_decimal(p_n_max,18,3)){
				Page.RegisterStartupScript("错误","<script>alert('错误：最大值应该为Numeric(18,3)，可以为空');</script>");				
				return false;
			}					

			if(!ap.check_string_is_decimal(p_n_min,18,3)){
				Page.RegisterStartupScript("错误","<script>alert('错误：最小值应该为Numeric(18,3)，可以为空');</script>");				
				return false;
			}	
			
			if(ap.check_string_length_equal_zero(p_n_range) || !ap.check_string_is_decimal(p_n_range,18,3)){
				Page.RegisterStartupScript("错误","<script>alert('错误：量程应该为Numeric(18,3)，不可以为空');</script>");				
				return false;
			}			

			// Precision and decimal places use scale 0, while scale and offset allow 8 fractional
			// digits.
			if(!ap.check_string_is_decimal(p_n_Precision,18,0) || ap.check_string_length_equal_zero(p_n_Precision)){
				Page.RegisterStartupScript("错误","<script>alert('错误：精度应该为Numeric(18,0)，不可以为空');</script>");				
				return false;
			}								
			
			if(!ap.check_string_is_decimal(p_n_ratio,18,3) || ap.check_string_length_equal_zero(p_n_ratio)){
				Page.RegisterStartupScript("错误","<script>alert('错误：突变范围应该为Numeric(18,3)，不可以为空');</script>");				
				return false;
			}

			if(!ap.check_string_is_decimal(p_n_Elevation,18,3) || ap.check_string_length_equal_zero(p_n_Elevation)){
				Page.RegisterStartupScript("错误","<script>alert('错误：标高应该为Numeric(18,3)，不可以为空');</script>");				
				return false;
			}	
			
			if(!ap.check_string_is_decimal(p_n_scale,18,8) || ap.check_string_length_equal_zero(p_n_scale)){
				Page.RegisterStartupScript("错误","<script>alert('错误：比例系数应该为Numeric(18,8)，不可以为空');</script>");				
				return false;
			}		
			
			if(!ap.check_string_is_decimal(p_n_Decimal,18,0) || ap.check_string_length_equal_zero(p_n_Decimal)){
				Page.RegisterStartupScript("错误","<script>alert('错误：小数位数应该为Numeric(18,0)，不可以为空');</script>");				
				return false;
			}	
						
			if(!ap.check_string_is_decimal(p_n_offset,18,8) || ap.check_string_length_equal_zero(p_n_offset)){
				Page.RegisterStartupScript("错误","<script>alert('错误：偏移量应该为Numeric(18,8)，不可以为空');</script>");				
				return false;
			}	

			// The note may be empty, and only its upper length of 100 is enforced. The name above
			// must be 1 to 20 long.
			if(!ap.check_string_length_less_equal_num(p_note,100)){
				Page.RegisterStartupScript("错误","<script>alert('错误：备注长度最多为100位(长度：1中文=2英文)，可以为空！');</script>");
				return false;
			}	

			return true;			
		}		
		#endregion

		#region 编辑端口
		/// <summary>
		/// The caption set by change_dgPort_state decides whether this click starts editing or asks
		/// to save. An empty port grid blocks both.
		/// </summary>
		private void editPort_Click(object sender, System.EventArgs e){
			// 编辑端口
			if(dgPort.Items.Count==0){
				Page.RegisterStartupScript("edit_port_err","<script>alert('检测量为空，不能修改端口号！！！');</script>");
			}else{
				// Either branch only registers a client script; is_edit_port and save_port are
				// expected to post back to edit_port_back or save_port.
				if(editPort.Text == "修改端口"){
					Page.RegisterStartupScript("save_port","<script>is_edit_port();</script>");
				}else if(editPort.Text == "保存端口"){
					Page.RegisterStartupScript("save_port","<script>save_port();</script>");
				}
			}			
		}

		/// <summary>
		/// Collects each port grid row as a pair of id text and chosen port value. Three rows, for
		/// example, give a 3 by 2 array.
		/// </summary>
		private void save_port_ServerClick(object sender, System.EventArgs e){
			// 保存修改后的端口
			string[,] item = new string[dgPort.Items.Count,2];
			// Row order matches dgPort.Items, so item[i,*] describes the row at position i.
			for(int i = 0 ; i < this.dgPort.Items.Count ; i++){
				item[i,0] = this.dgPort.Items[i].Cells[0].Text;
				// The dropdown is located by position: the second control of the second cell. The
				// port column template must keep that layout.
				item[i,1] = ((DropDownList)this.dgPort.Items[i].Controls[1].Controls[1]).SelectedItem.Value;				
			}
			// 第一步：检验端口号不能重复，如果重复将返回存储不成功
			deal_meter dm = (deal_meter)Session["deal_meter"];
			// Duplicate ports stop the save before anything is written.
			if(!dm.check_portid(item)){
				Page.RegisterStartupScript("dup","<script>alert('端口号不能重复！！！')</script>");				
			}else{
				// 第二步：保存修改后的端口到数据库
				//         如果保存不成功将返回错误信息
				if(!dm.save__Meter_PortID(item)){
					Page.RegisterStartupScript("save_port_err","<script>alert('未能保存，请和管理员联系！！！')</script>");					
				}else{
					change_dgPort_state(false);						
					btEdit.Disabled = false;
					btAdd.Enabled = true;
					btDel.Enabled = true;
				}
			}			
		}

		/// <summary>
		/// Passing true makes the port dropdowns editable and sets the caption to "保存端口"; passing
		/// false locks them and sets "修改端口".
		/// </summary>
		private void change_dgPort_state(bool flag){
			// 将datagird 的port设置为只读或可编辑
			if(flag==false){
				editPort.Text = "修改端口";
			}else{
				editPort.Text = "保存端口";
			}
			// This must run after any dgPort rebind, because rebinding recreates the dropdowns
			// with their template defaults.
			for(int i=0;i<dgPort.Items.Count;i++){
				((DropDownList)this.dgPort.Items[i].Controls[1].Controls[1]).Enabled = flag;
			}			
		}		

		/// <summary>
		/// Rebinding from the store discards unsaved dropdown changes, and the ports are then
		/// locked again.
		/// </summary>
		private void bt_cancel_save_port_ServerClick(object sender, System.EventArgs e){
			// 将修改的端口信息恢复 
			dgPort.DataSource = ((deal_meter)Session["deal_meter"]).get_port(term_id());
			dgPort.DataBind();
			change_dgPort_state(false);
			
			btEdit.Disabled = false;			
			btAdd.Enabled = true;
			btDel.Enabled = true;
		}
		#endregion

		#region 删除检测量
		/// <summary>
		/// Requires a measurement to be displayed. Confirmation happens client-side through
		/// is_del(), which leads to del_meter_ServerClick.
		/// </summary>
		private void btDel_Click(object sender, System.EventArgs e){
			if(lbmeasureid.Text==""){
				Page.RegisterStartupScript("alert","<script>alert('请选择要删除的检测量！');</script>");				
			}else{
				Page.RegisterStartupScript("del","<script>is_del();</script>");
			}
		}

		/// <summary>
		/// Empties the detail fields and resets the type and open lists to index 0. ddl_Limit and
		/// ddl_Change keep their selection.
		/// </summary>
		private void clear_details(){
			// 清除检测量详细信息
			lbmeasureid.Text = "";			
			tbdate.Text = "";
			tbmeasurename.Text = "";
			tbmax.Text = "";
			tbrange.Text = "";
			tbmin.Text = "";
			tbunit.Text = ""; 
			tbratio.Text ="";
			tbelevation.Text ="";
			tbscale.Text = "";
			tbprecision.Text = "";
			tbdecimal.Text = "";
			// Index 0 assumes each list has at least one item.
			ddltype.SelectedIndex = 0;
			tboffset.Text = "";
			ddlopen.SelectedIndex=0;
			tbnote.Text = "";
		}		

		/// <summary>
		/// Deletes the measurement whose id is shown in lbmeasureid, then refreshes both grids for
		/// the current terminal.
		/// </summary>
		private void del_meter_ServerClick(object sender, System.EventArgs e){
			// 第一步：首先删除数据库
			deal_meter dm = (deal_meter)Session["deal_meter"];
			// When the delete fails, the grids and details are left unchanged.
			if(!dm.Del(lbmeasureid.Text)){
				Page.RegisterStartupScript("alert","<script>alert('检测量未能删除！！请和管理员联系！');</script>");				
			}else{
				// 第二步：如果删除数据库成功，显示删除后界面
				dgMeter.DataSource = ((deal_meter)Session["deal_meter"]).get_id_and_name_by_termid(term_id());
				// Ports are rebound as well because deleting a measurement changes the terminal's
				// port list.
				dgMeter.DataBind();				
				dgPort.DataSource = ((deal_meter)Session["deal_meter"]).get_port(term_id());
				dgPort.DataBind();
				change_dgPort_state(false);

				change_details_state(true);
				clear_details();
			}			
		}
		#endregion

		#region 增加检测量
		/// <summary>
		/// Requires a terminal in lbTermDis, and remembers the chosen type for the confirmation
		/// postback.
		/// </summary>
		private void btAdd_Click(object sender, System.EventArgs e){
			// 给选中的站点增加检测量
			if(lbTermDis.Text == ""){
				
				Page.RegisterStartupScript("add_err","<script>alert('请选择要添加检测量的终端！！！');</script>");
			}else{
				
				// is_add_back reads this session value to pick the fixed ids for special types.
				Session["select"] = ddlallmeter.SelectedItem.Text;
							
				Page.RegisterStartupScript("add_hint","<script>is_add();</script>");
			}			
		}

		/// <summary>
		/// Switches to the terminal in hidden_term, clearing any selected measurement first so
		/// stale details are not shown.
		/// </summary>
		private void btbytermid_ServerClick(object sender, System.EventArgs e){
			// 将选中的终端加入到hidden 中
			clear_details();
			hidden_meter.Value = "";
			// Encoding before storing keeps the label display-safe; term_id() reverses it for data
			// calls.
			lbTermDis.Text = HttpUtility.HtmlEncode(hidden_term.Value);
			if(lbTermDis.Text!=""){
				dgMeter.DataSource = ((deal_meter)Session["deal_meter"]).get_id_and_name_by_termid(term_id());
				dgMeter.DataBind();
				
				dgPort.DataSource = ((deal_meter)Session["deal_meter"]).get_port(term_id());
				dgPort.DataBind();
				change_dgPort_state(false);
			}else{
				// An empty string enumerates no items, so both grids render with no rows.
				dgMeter.DataSource = "";
				dgMeter.DataBind();
				
				dgPort.DataSource = "";
				dgPort.DataBind();
			}
		}
		#endregion

		#region 改变增加后检测量的前景色
		/// <summary>
		/// Gives the row whose first cell equals hidden_meter the selected colour and every other
		/// row the normal colour, then scrolls to it client-side.
		/// </summary>
		private void change_color_ServerClick(object sender, System.EventArgs e){
			// 改变前景色为选中的颜色
			string selectdid = hidden_meter.Value;
			for(int i = 0 ; i<dgMeter.Items.Count ; i++){
				// Matching uses the cell text exactly as rendered, so the id must appear unchanged
				// in column 0.
				if(dgMeter.Items[i].Cells[0].Text == selectdid){
					(dgMeter.Items[i]).BackColor = ColorTranslator.FromHtml("#CEE1ED");
				}else{
					(dgMeter.Items[i]).BackColor = ColorTranslator.FromHtml("#9CC1D5");
				}
			}
			// Registered after the colours are set; scroll_to_select runs once the page loads.
			Page.RegisterStartupScript("select","<script>scroll_to_select();</script>");
		}
		#endregion

		#region 确认增加检测量
		/// <summary>
		/// Adds a measurement of the type stored in Session["select"] to the current terminal, then
		/// shows it ready for editing.
		/// </summary>
		private void is_add_back_ServerClick(object sender, System.EventArgs e){
			// 第一步：判断检测量数量是否已经满了
			if(dgMeter.Items.Count>=9 || ddlallmeter.SelectedItem.Text == ""){
				Page.RegisterStartupScript("add_err","<script>alert('该终端下检测量已满，或者未选新增的检测量类型，不能添加！！！')</script>");
			}else{
				// 第二步：如果没有，则需要增加一个检测量 
				deal_meter dm = (deal_meter)Session["deal_meter"];	
				// The type name is lowered and trimmed, so "CQ " matches "cq".
				string meter_type = ((string)Session["select"]).ToLower().Trim();
				string new_measureid = "";
				string new_portid = "";
				// The types cq, wd and l03 get fixed suffixes and ports (98, 99 and 07). Other
				// types get their port from get_new_portid.
				if(meter_type=="cq"){
					new_measureid = "98";
					new_portid = "98";
				}else if(meter_type=="wd"){
					new_measureid = "99";
					new_portid = "99";
				}else if(meter_type=="l03"){
					new_measureid = "07";
					new_portid = "07";
				}else{
					// 第三步：按照该终端已有的端口计算新的端口号
					new_portid = dm.get_new_portid(term_id());
				}
				// Only types without a fixed suffix derive the next suffix from the ones already
				// in use.
				if(new_measureid==""){
					// 第四步：取已有检测量编号的最后两位字符，计算新的检测量编号
					string[] meterid = new string[dgMeter.Items.Count];
					for(int i = 0 ; i < dgMeter.Items.Count ; i ++){
						// For example, ids ending in 03 and 05 pass the array {"03","05"} to
						// get_new_meterid.
						meterid[i] = dgMeter.Items[i].Cells[0].Text.Substring(dgMeter.Items[i].Cells[0].Text.Length - 2,2);
					}
					new_measureid = dm.get_new_meterid(meterid);
				}	
				
				// get_new_meterid returns "0" to signal that no suffix could be computed.
				if(new_measureid=="0"){
					Page.RegisterStartupScript("add_err","<script>alert('计算检测量失败，不能添加！！！')</script>");
				}else{
					// The new id is the terminal id with the two-character suffix appended;
					// terminal 1001 with suffix 98 gives 100198.
					string new_meter = term_id() + new_measureid;
					if(!dm.Add(new_meter,ddlallmeter.SelectedItem.Text,term_id(),new_portid)){
						Page.RegisterStartupScript("add_err","<script>alert('添加失败，请和管理员联系！！！')</script>");
					}else{
						// 第五步：增加成功则刷新数据，显示增加的检测量
						// 刷新检测量信息						
						dgMeter.DataSource = ((deal_meter)Session["deal_meter"]).get_id_and_name_by_termid(term_id());
						dgMeter.DataBind();											
						// 刷新端口信息
						dgPort.DataSource = ((deal_meter)Session["deal_meter"]).get_port(term_id());
						dgPort.DataBind();
						change_dgPort_state(false);
							
						// 存储新添加的检测量编号
						hidden_meter.Value = new_meter;
						// The record is read back from the store, so the fields show its stored
						// defaults.
						struct_Meter meter = dm.get_meter_Details(new_meter);
						
						// 第六步：显示新增检测量的详细信息
						display_details(meter);
						// Called directly after display_details has filled lbmeasureid, so the
						// caption check registers the edit prompt for the new measurement.
						btEdit_Click("btEdit",new System.EventArgs());
						change_color_ServerClick("change_color",new System.EventArgs());
					}					
				}
			}			
		}
		#endregion

		#region 单击编辑事件的判断
		/// <summary>
		/// Unlocks the detail fields and changes the caption to "返回", so the next btEdit click
		/// registers cancel().
		/// </summary>
		private void is_edit_ServerClick(object sender, System.EventArgs e){
			// 编辑详细信息
			change_details_state(false);
			// Add, delete and port editing stay disabled until the edit is saved or rolled back.
			btEdit.Value = "返回";
			btSave.Enabled = true;
			btAdd.Enabled = false;
			btDel.Enabled = false;
			editPort.Enabled = false;
		}
		#endregion
		
		#region 端口编辑返回事件
		/// <summary>
		/// Enters port edit mode by unlocking the port dropdowns and disabling the other actions
		/// until save or cancel.
		/// </summary>
		private void edit_port_back_ServerClick(object sender, System.EventArgs e){
			// 不需要重新刷新界面，因为端口本来没有变化
			change_dgPort_state(true);
			btAdd.Enabled = false;
			btDel.Enabled = false;			
			btEdit.Disabled = true;
			btSave.Enabled = false;
		}
		#endregion
		
		
	}
}
