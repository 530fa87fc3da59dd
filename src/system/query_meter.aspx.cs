/*
 * Runs an ASP.NET Web Forms page that lists a terminal's measurement points in a DataGrid and lets
 * the user view, edit, delete and add them through CommSettingEdition2. On the first request with
 * a TermID query string it loads the terminal's rows, caches the DataTable in
 * Session["Query_dtMeter"] and shows the add controls. Without TermID it rebinds whatever table
 * that session key already holds. The View, delete and add handlers read that cached table by row
 * position, so it must stay aligned with the grid's rows. Saving runs check() first, writes
 * through modify_meter, then refreshes the grid and clears the edit form.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using DataCheck.operdb;

namespace DataCheck.system
{
	/// <summary>
	/// query_meter 的摘要说明。
	/// </summary>
	public class query_meter : System.Web.UI.Page
	{
		/// <summary>
		/// Server controls bound by name to the page markup; saved_state and back_state reset the
		/// detail-form controls together.
		/// </summary>
		protected System.Web.UI.WebControls.Button btBack;
		protected System.Web.UI.WebControls.Button btSave;
		protected System.Web.UI.WebControls.TextBox tbNote;
		protected System.Web.UI.WebControls.Label Label19;
		protected System.Web.UI.WebControls.TextBox tbScale;
		protected System.Web.UI.WebControls.Label Label15;
		protected System.Web.UI.WebControls.DropDownList ddpOpen;
		protected System.Web.UI.WebControls.Label label30;
		protected System.Web.UI.WebControls.TextBox tbDecimal;
		protected System.Web.UI.WebControls.Label Label22;
		protected System.Web.UI.WebControls.DropDownList ddlType;
		protected System.Web.UI.WebControls.Label Label21;
		protected System.Web.UI.WebControls.TextBox tbPre;
		protected System.Web.UI.WebControls.Label Label14;
		protected System.Web.UI.WebControls.TextBox tbRatio;
		protected System.Web.UI.WebControls.Label Label25;
		protected System.Web.UI.WebControls.TextBox tbElevation;
		protected System.Web.UI.WebControls.Label Label20;
		protected System.Web.UI.WebControls.TextBox tbMin;
		protected System.Web.UI.WebControls.Label Label18;
		protected System.Web.UI.WebControls.TextBox tbRange;
		protected System.Web.UI.WebControls.Label Label24;
		protected System.Web.UI.WebControls.TextBox tbMax;
		protected System.Web.UI.WebControls.Label Label17;
		protected System.Web.UI.WebControls.TextBox tbUni;
		protected System.Web.UI.WebControls.Label Label13;
		protected System.Web.UI.WebControls.TextBox tbOffset;
		protected System.Web.UI.WebControls.Label Label16;
		protected System.Web.UI.WebControls.TextBox tbMeaNam;
		protected System.Web.UI.WebControls.Label Label11;
		protected System.Web.UI.WebControls.DataGrid dgMeter;
		protected System.Web.UI.WebControls.Button btCancel;
		protected System.Web.UI.WebControls.Button btBackTerm;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;
		/// <summary>
		/// Shows the keys of the row being viewed; btSave_Click takes the row key from
		/// Session["Query_Meter_MeasureID"] instead of from these labels.
		/// </summary>
		protected System.Web.UI.WebControls.Label lbMeaID;
		protected System.Web.UI.WebControls.Label lbPortID;
		protected System.Web.UI.WebControls.Label Label3;
		/// <summary>
		/// Together with btAdd, these controls are made visible only by display_meterid, which runs
		/// only when the page is opened with a TermID.
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList ddptype;
		protected System.Web.UI.WebControls.Button btAdd;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.DropDownList ddpdatatype;
		
		//通讯参数数据库访问接口
		private CommSettingEdition2 myCommdb=new CommSettingEdition2();
		
		/// <summary>
		/// Does work only on the first request; on postbacks the grid is restored from view state
		/// and is not rebound here.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!Page.IsPostBack)
			{
				if (Request.QueryString["TermID"]!=null)
				{
					// Only these two flag values are rewritten; any other Query_flag value is left
					// unchanged.
					if ((string)Session["Query_flag"]=="Query_Term_details")
						Session["Query_flag"]= "Query_meter_have_Term_Comm";
					if ((string)Session["Query_flag"]=="Query_Term_details_no_CommID")
						Session["Query_flag"]= "Query_meter_have_Term_no_Comm";
					// Caches the terminal's meters in session so later postbacks (View, delete,
					// add) can index rows without querying again.
					DataTable dt = myCommdb.get_Meter(Request.QueryString["TermID"].ToString());
					Session["Query_dtMeter"]=dt;
					dgMeter.DataSource =dt;
					dgMeter.DataBind();
					btBackTerm.Visible =true;
					display_meterid();
				}
				else
				{
					// Reuses the table cached by an earlier request on this session.
					DataTable dt = (DataTable)Session["Query_dtMeter"];
					dgMeter.DataSource =dt;
					dgMeter.DataBind();
				}
			}
		}

		#region Web 窗体设计器生成的代码
		/// <summary>
		/// InitializeComponent attaches the handlers, Page_Load among them, before base.OnInit
		/// runs.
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
			this.btAdd.Click += new System.EventHandler(this.btAdd_Click);
			this.dgMeter.ItemCreated += new DataGridItemEventHandler(dgMeter_ItemCreated);
			this.dgMeter.ItemCommand += new DataGridCommandEventHandler(dgMeter_ItemCommand);
			this.dgMeter.DeleteCommand += new DataGridCommandEventHandler(dgMeter_DeleteCommand);
			this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			this.btBackTerm.Click += new System.EventHandler(this.btBackTerm_Click);
			this.btBack.Click += new System.EventHandler(this.btBack_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Reveals the add controls and fills ddptype from query_meterID, using the table's first
		/// column as both the shown text and the submitted value.
		/// </summary>
		private void display_meterid()
		{
			Label3.Visible =true;
			Label4.Visible =true;
			ddptype.Visible =true;
			ddpdatatype.Visible =true;
			btAdd.Visible =true;
			DataTable dt = myCommdb.query_meterID();
			ddptype.DataSource =dt;
			ddptype.DataTextField =dt.Columns[0].ToString();
			ddptype.DataValueField=dt.Columns[0].ToString();
			ddptype.DataBind();
		}

		//修改事件
		private void dgMeter_ItemCommand(object source, DataGridCommandEventArgs e)
		{
			// Only "View" is handled here; deletion reaches dgMeter_DeleteCommand instead.
			if (e.CommandName=="View")
			{
				DataTable dt = (DataTable)Session["Query_dtMeter"];
				// The MeasureID is kept in session because btSave_Click reads it from there to
				// know which row to update.
				Session["Query_Meter_MeasureID"]=dt.Rows[e.Item.ItemIndex]["MeasureID"].ToString();
				//View Database
				tbMeaNam.Text = dt.Rows[e.Item.ItemIndex]["MeasureName"].ToString();
				tbUni.Text = dt.Rows[e.Item.ItemIndex]["C_Unit"].ToString();
				tbRange.Text = dt.Rows[e.Item.ItemIndex]["N_Range"].ToString();
				tbElevation.Text = dt.Rows[e.Item.ItemIndex]["N_Elevation"].ToString();
				tbPre.Text = dt.Rows[e.Item.ItemIndex]["N_Precision"].ToString();
				tbDecimal.Text = dt.Rows[e.Item.ItemIndex]["N_Decimal"].ToString();
				tbScale.Text = dt.Rows[e.Item.ItemIndex]["N_Scale"].ToString();
				tbOffset.Text = dt.Rows[e.Item.ItemIndex]["N_Offset"].ToString();
				tbMax.Text = dt.Rows[e.Item.ItemIndex]["N_Max"].ToString();
				tbMin.Text = dt.Rows[e.Item.ItemIndex]["N_Min"].ToString();
				// A DBNull ratio converts to an empty string and is shown as "0".
				string strRatio=dt.Rows[e.Item.ItemIndex]["N_Ratio"].ToString();
				if((strRatio!="")&&(strRatio!=null))
				{
					decimal ratio=Decimal.Parse(strRatio);
					// decimal.ToInt32 truncates toward zero, so a stored "12.70" is shown as "12".
					int ratioInt=decimal.ToInt32(ratio);
					tbRatio.Text =ratioInt.ToString();
				}
				else
					tbRatio.Text="0";
				// I_Type "0" selects item 0 and any other value item 1; I_OPEN "False" selects
				// item 0 and anything else item 1.
				ddlType.SelectedIndex = (dt.Rows[e.Item.ItemIndex]["I_Type"].ToString() =="0"?0:1);
				ddpOpen.SelectedIndex = (dt.Rows[e.Item.ItemIndex]["I_OPEN"].ToString()=="False"?0:1);
				tbNote.Text = dt.Rows[e.Item.ItemIndex]["Note"].ToString();
				lbMeaID.Text = dt.Rows[e.Item.ItemIndex]["MeasureID"].ToString();
				lbPortID.Text=dt.Rows[e.Item.ItemIndex]["PortID"].ToString();
				//state
				view_state();
			}
		}

		//查看后激活Save和Cancel按钮
		private void view_state()
		{
			btSave.Enabled =true;
			btCancel.Enabled =true;
		}

		/// <summary>
		/// Runs after a successful save: clears every field and disables Save and Cancel until the
		/// next View.
		/// </summary>
		private void saved_state()
		{
			btSave.Enabled =false;
			btCancel.Enabled =false;
			tbMeaNam.Text ="";
			tbUni.Text = "";
			tbRange.Text="";
			tbElevation.Text="";
			tbPre.Text="";
			tbDecimal.Text="";
			tbScale.Text="";
			tbOffset.Text="";
			tbMax.Text="";
			tbMin.Text="";
			tbRatio.Text="";
			ddlType.SelectedIndex=0;
			ddpOpen.SelectedIndex=0;
			tbNote.Text="";

			lbPortID.Text ="";
			lbMeaID.Text="";
		}

		private void btBack_Click(object sender, System.EventArgs e)
		{
			//返回查询画面
			Response.Redirect("inquery.aspx");
		}

		private void btCancel_Click(object sender, System.EventArgs e)
		{
			//返回原来状态，清空显示
			back_state();
		}

		/// <summary>
		/// Makes the same resets as saved_state, for the Cancel button.
		/// </summary>
		private void back_state()
		{
			tbMeaNam.Text ="";
			tbUni.Text = "";
			tbRange.Text="";
			tbElevation.Text="";
			tbPre.Text="";
			tbDecimal.Text="";
			tbScale.Text="";
			tbOffset.Text="";
			tbMax.Text="";
			tbMin.Text="";
			tbRatio.Text="";
			ddlType.SelectedIndex=0;
			ddpOpen.SelectedIndex=0;
			tbNote.Text="";
			btCancel.Enabled =false;
			btSave.Enabled =false;

			lbPortID.Text ="";
			lbMeaID.Text="";
		}

		//简单检查输入是否正确，有误则提示，可为空的项为空时填写为0
		private bool check()
		{
			
			// Trimmed copies are validated, but blank optional fields are filled with "0" in the
			// text boxes themselves, and btSave_Click reads those.
			string measurename=tbMeaNam.Text.Trim();
			string C_Unit=tbUni.Text.Trim();
			string N_Range=tbRange.Text.Trim();
			string N_Elevation=tbElevation.Text.Trim(); 
			string N_Precision=tbPre.Text.Trim();
			string N_Decimal=tbDecimal.Text.Trim();
			string N_Scale=tbScale.Text.Trim();
			string N_Offset=tbOffset.Text.Trim();
			string N_Max=tbMax.Text.Trim();
			string N_Min=tbMin.Text.Trim();
			string N_Ratio=tbRatio.Text.Trim();
			string note=tbNote.Text.Trim();

			//检查输入长度
			if (myCommdb.return_length(note) > byte.Parse ("100") )
			{
				// return_length limits are 100 for the note, 20 for the name and 10 for the unit;
				// per the alert text, one Chinese character counts as two.
				this.RegisterStartupScript("错误","<script>alert('错误：备注长度最多为100位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}

			if (myCommdb.return_length(measurename) > byte.Parse ("20") )
			{
				this.RegisterStartupScript("错误","<script>alert('错误：检测量名称长度最多为20位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}
			if (myCommdb.return_length(C_Unit) > byte.Parse ("10") )
			{
				this.RegisterStartupScript("错误","<script>alert('错误：单位长度最多为10位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}

			// The change-alarm ratio is required and must be a whole number from 0 to 99: "5.5"
			// fails int.Parse and reaches the catch, and "-1" or "100" fail the range test.
			if (N_Ratio=="")
			{
				this.RegisterStartupScript("错误","<script>alert('错误：变化报警线不可以为空');</script>");
				return false;
			}
			else
			{
				try
				{
					int iRatio=int.Parse(N_Ratio);
					if(iRatio>byte.Parse("99") ||(iRatio<0)) 
					{
						this.RegisterStartupScript("错误","<script>alert('错误：变化报警线范围在0-99之间');</script>");
						return false;
					}
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：变化报警线错误，必须为0-99之间的整数');</script>");
					return false;
				}
			}

			//decimal
			if(N_Decimal!="")
			{
				// Decimal places, range and elevation are required and must parse as decimals; the
				// value is parsed only to test it and then discarded.
				try
				{
					decimal dDecimal=decimal.Parse(N_Decimal);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：小数点位数错误，不可以为空');</script>");
					return false;
				}
			}
			else
			{
				this.RegisterStartupScript("错误","<script>alert('错误：小数点位数不可以为空');</script>");
				return false;
			}

			//range
			if(N_Range!="")
			{
				try
				{
					decimal iRange=decimal.Parse(N_Range);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：量程错误，不可以为空');</script>");
					return false;
				}
			}
			else
			{
				this.RegisterStartupScript("错误","<script>alert('错误：量程不可以为空');</script>");
				return false;
			}

			//elevation
			if(N_Elevation!="")
			{
				try
				{
					decimal iElevation=decimal.Parse(N_Elevation);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：标高错误，不可以为空');</script>");
					return false;
				}
			}
			else
			{
				this.RegisterStartupScript("错误","<script>alert('错误：标高不可以为空');</script>");
				return false;
			}


			//精度
			if(N_Precision!="")
			{
				// Precision, min, max, offset and scale may be blank: a blank becomes "0", and a
				// non-blank value must convert with Convert.ToDecimal.
				try
				{
					decimal dPrecision=System.Convert.ToDecimal(N_Precision);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：精度值错误，可以为空');</script>");
					return false;
				}
			}
			else
				tbPre.Text="0";

			//最小值
			if(N_Min!="")
			{
				try
				{
					decimal dMin=System.Convert.ToDecimal(N_Min);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：最小值错误，可以为空');</script>");
					return false;
				}
			}
			else
				tbMin.Text="0";

			//最大值
			if(N_Max!="")
			{
				// Min and max are compared only when max is filled in, and a blank min counts as
				// 0.
				try
				{
					decimal dMax=System.Convert.ToDecimal(N_Max);
					try
					{
						// Example: min 50 with max 20 is rejected; with range 100, min 10 and max
						// 120 is rejected because max exceeds the range.
						decimal dMin=System.Convert.ToDecimal(N_Min==""?"0":N_Min);
						dMax=System.Convert.ToDecimal(N_Max);
						if(dMax<dMin)
						{
							this.RegisterStartupScript("错误","<script>alert('错误：最小值不能大于最大值');</script>");
							return false;
						}
						// N_Range already parsed successfully above, so a catch here comes from
						// the min conversion.
						decimal dRange=decimal.Parse(N_Range);
						if( (dMin>dRange) || (dMax>dRange) )
						{
							this.RegisterStartupScript("错误","<script>alert('错误：上下限不能大于量程');</script>");
							return false;
						}
					}
					catch
					{
						this.RegisterStartupScript("错误","<script>alert('错误：最小值与最大值比较错误');</script>");
						return false;
					}
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：最大值错误，可以为空');</script>");
					return false;
				}
			}
			else
				tbMax.Text="0";

			//偏移量
			if(N_Offset!="")
			{
				try
				{
					decimal dOffset=System.Convert.ToDecimal(N_Offset);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：偏移量错误，可以为空');</script>");
					return false;
				}
			}
			else
				tbOffset.Text="0";

			//比例系数
			if(N_Scale!="")
			{
				try
				{
					decimal dScale=System.Convert.ToDecimal(N_Scale);
				}
				catch
				{
					this.RegisterStartupScript("错误","<script>alert('错误：比例系数错误，可以为空');</script>");
					return false;
				}
			}
			else
			{
				tbScale.Text="0";
			}

			// Reached only when every field passed; by then blank optional boxes hold "0".
			return true;
		}

		//保存
		private void btSave_Click(object sender, System.EventArgs e)
		{
			// check() must run first, because it both rejects bad input and rewrites blank
			// optional boxes to "0" before they are read below.
			if (!check())
				return;
			structmeter MeterModify = new structmeter();
			// This is the MeasureID stored by the most recent View command.
			MeterModify.MeasureID =(string)Session["Query_Meter_MeasureID"];
			MeterModify.MeasureName = tbMeaNam.Text.Trim() ;
			MeterModify.C_Unit = tbUni.Text.Trim() ;
			MeterModify.N_Range =tbRange.Text.Trim()==""?(decimal)0:System.Convert.ToDecimal(tbRange.Text.Trim());
			MeterModify.N_Elevation =tbElevation.Text.Trim()==""?(decimal)0:System.Convert.ToDecimal(tbElevation.Text.Trim());
			MeterModify.N_Precision = tbPre.Text==""?(decimal)0:System.Convert.ToDecimal(tbPre.Text.Trim());
			MeterModify.N_Decimal =tbDecimal.Text==""?(decimal)0:System.Convert.ToDecimal(tbDecimal.Text.Trim());
			MeterModify.N_Scale = tbScale.Text==""?(decimal)0:System.Convert.ToDecimal(tbScale.Text.Trim());
			MeterModify.N_Offset = tbOffset.Text==""?(decimal)0:System.Convert.ToDecimal(tbOffset.Text.Trim());
			MeterModify.N_Max = tbMax.Text==""?(decimal)0:System.Convert.ToDecimal(tbMax.Text.Trim());
			MeterModify.N_Min = tbMin.Text==""?(decimal)0:System.Convert.ToDecimal(tbMin.Text.Trim());
			MeterModify.N_Ratio = tbRatio.Text==""?(decimal)0:System.Convert.ToDecimal(tbRatio.Text.Trim());
			MeterModify.Note =tbNote.Text.Trim();
			// The list items' values must be integer strings, or Convert.ToInt32 throws.
			MeterModify.I_Type=System.Convert.ToInt32(ddlType.SelectedItem.Value.ToString());
			MeterModify.I_Open=System.Convert.ToInt32(ddpOpen.SelectedItem.Value.ToString());
			// This local instance shadows the page's myCommdb field for the rest of the method.
			CommSettingEdition2 myCommdb = new CommSettingEdition2();
			//写修改后的数据回数据库
			if(myCommdb.modify_meter(MeterModify)) 
			{    //刷新界面
				// With flag "Query_meter_have_Term", the rows are fetched again from the database;
				// otherwise the cached table is patched in place.
				if ((string)Session["Query_flag"]=="Query_meter_have_Term")
				{
					DataTable dt = myCommdb.get_Meter(Request.QueryString["TermID"].ToString());
					Session["Setting_dtMeter"] = dt;
					dgMeter.DataSource = dt;
					dgMeter.DataBind();
				}
				else
				{
					// Updates the first cached row whose MeasureID matches, then stops. The table
					// object is the one held under "Query_dtMeter", so that cache also reflects
					// the edit.
					DataTable dt = (DataTable)Session["Query_dtMeter"];
					for(int iii=0;iii<dt.Rows.Count;iii++)
						if (dt.Rows[iii]["MeasureID"].ToString()==MeterModify.MeasureID.ToString())
						{
							dt.Rows[iii]["MeasureName"]=MeterModify.MeasureName ;
							dt.Rows[iii]["C_Unit"]=MeterModify.C_Unit ;
							dt.Rows[iii]["N_Range"]=MeterModify.N_Range ;
							dt.Rows[iii]["N_Elevation"]=MeterModify.N_Elevation ;
							dt.Rows[iii]["N_Precision"]=MeterModify.N_Precision ;
							dt.Rows[iii]["N_Decimal"]=MeterModify.N_Decimal ;
							dt.Rows[iii]["N_Scale"]=MeterModify.N_Scale ;
							dt.Rows[iii]["N_Offset"]=MeterModify.N_Offset ;
							dt.Rows[iii]["N_Max"]=MeterModify.N_Max ;
							dt.Rows[iii]["N_Min"]=MeterModify.N_Min ;
							dt.Rows[iii]["N_Ratio"]=MeterModify.N_Ratio ;
							dt.Rows[iii]["Note"]=MeterModify.Note ;
							dt.Rows[iii]["I_Type"]=MeterModify.I_Type;
							dt.Rows[iii]["I_Open"]=MeterModify.I_Open;
							break;
						}
					Session["Setting_dtMeter"] = dt;
					dgMeter.DataSource =dt;
					dgMeter.DataBind();
				}

				saved_state();
				this.RegisterStartupScript("ok","<script language=javascript>alert('修改成功');</script>");
			}
		}

		private void btBackTerm_Click(object sender, System.EventArgs e)
		{
			Response.Redirect("query_term.aspx");
		}

		//删除
		private void dgMeter_DeleteCommand(object source, DataGridCommandEventArgs e)
		{
			// The first cell's text is passed to del_Meter as the row key.
			if(myCommdb.del_Meter(e.Item.Cells[0].Text))
			{
				DataTable dt;
				// Request[...] looks in the query string, form, cookies and server variables.
				// Without TermID, the row at the clicked ItemIndex is removed from the cached
				// table so positions stay aligned; with TermID, the table is fetched again.
				if (Request["TermID"]==null)
				{
					dt = (DataTable)Session["Query_dtMeter"];
					dt.Rows.RemoveAt(e.Item.ItemIndex);
				}
				else
					dt = myCommdb.get_Meter(Request.QueryString["TermID"].ToString());
				Session["Query_dtMeter"] =dt;
				dgMeter.DataSource =dt;
				dgMeter.DataBind();
			}

			else
				this.RegisterStartupScript("del error","<script>alert('未能删除！请和管理员联系！');</script>");
		}

		//添加
		private void btAdd_Click(object sender, System.EventArgs e)
		{
			//获取原来的数据
			DataTable dt = (DataTable)Session["Query_dtMeter"];
			//检查最多6个检测量
			if (dt.Rows.Count>=byte.Parse("6"))
			{
				// A terminal holds at most 6 measurement points, matching the six ports allocated
				// below.
				this.RegisterStartupScript("add err","<script>alert('不能添加！一个终端下最多有6个检测量！');</script>");
				return;
			}
			//针对每台终端，维护6个检测内符号PORT的组合
            DataRow dr = dt.NewRow();
			//检测数据类型不能重复
			string[] oldtype;
			// The selected data type is rejected if any existing row already has that DataType
			// text; this also keeps the MeasureID built below unique within the terminal.
			oldtype=new string[dt.Rows.Count];
			for(int j=0;j<dt.Rows.Count;j++)
				oldtype[j]=dt.Rows[j]["DataType"].ToString();
			for (int j=0;j<oldtype.Length;j++)
				if(ddpdatatype.SelectedItem.Text.ToString()==oldtype[j].ToString())
				{
					this.RegisterStartupScript("add err","<script>alert('不能添加！该数据类型已经存在！');</script>");
					return;
				}
			//添加数据类型 DataType
			dr["DataType"]=ddpdatatype.SelectedItem.Text.ToString();

			//添加PORT
			string[] portls = {"01","02","03","04","05","06"};
			// Takes the lowest of "01"–"06" not already used as a PortID: with ports 01, 02 and 04
			// in use, the inner loop runs to the end only for "03", so 03 is chosen.
			string[] oldport;
			oldport=new string[dt.Rows.Count];
			for(int j=0;j<dt.Rows.Count;j++)
				oldport[j]=dt.Rows[j]["PortID"].ToString();
			//从最小的PORT开始查找
			for(int i=0;i<portls.Length;i++)
			{
				int j;
				for (j=0;j<oldport.Length;j++)
				{
					if (portls[i].ToString() == oldport[j].ToString())
						break;
				}
				if(j==oldport.Length)
				{
					dr["PortID"]=portls[i].ToString();
					break;
				}
			}
			
			//获取检测量信息
			DataTable dtMeterinfo = myCommdb.query_meterinfo(ddptype.SelectedItem.Value);
			//获取终端信息
			DataTable dtTeminfo = myCommdb.get_Terminfo(Request["TermID"]);

			//将新的记录赋值给表
			dr["MeterID"]=ddptype.SelectedItem.Value;
			// Only the first row of each lookup is used; an empty result throws at Rows[0].
			dr["MeterName"]=dtMeterinfo.Rows[0]["MeterName"].ToString();
			dr["MeterType"]=dtMeterinfo.Rows[0]["MeterType"].ToString();
			dr["Manu"]=dtMeterinfo.Rows[0]["Manu"].ToString();
			dr["InstallDate"]=DateTime.Now.ToString("yyyy-MM-dd"); ;
			dr["InstallLoca"]=dtTeminfo.Rows[0]["installloca"].ToString();
			dr["InstallAddr"]=dtTeminfo.Rows[0]["installaddr"].ToString();
			dr["SignalType"]=dtMeterinfo.Rows[0]["SignalType"].ToString();
			// MeasureID is the TermID string followed directly by the DataType text.
			dr["TermID"]=Request.QueryString["TermID"].ToString();
			//MeasureID=TermID+Datatype
			dr["MeasureID"]=(Request.QueryString["TermID"].ToString() + dr["DataType"].ToString());
			// The default name joins the terminal name and the meter name, cut by getlength to 20,
			// the same limit check() enforces.
			dr["MeasureName"]=myCommdb.getlength(dtTeminfo.Rows[0]["termname"].ToString() + dr["MeterName"].ToString(),20);
			
			dr["C_Unit"]=dtMeterinfo.Rows[0]["C_Unit"].ToString();
			dr["N_Range"]=dtMeterinfo.Rows[0]["N_Range"].ToString();
			// Elevation, type and open start at 0; the other numeric settings come from the chosen
			// meter's defaults.
			dr["N_Elevation"]=0;
			dr["N_Precision"]=dtMeterinfo.Rows[0]["N_Precision"].ToString();
			dr["N_Decimal"]=dtMeterinfo.Rows[0]["N_Decimal"].ToString();
			dr["N_Scale"]=dtMeterinfo.Rows[0]["N_Scale"].ToString();
			dr["N_Offset"]=dtMeterinfo.Rows[0]["N_Offset"].ToString();
			dr["N_Max"]=dtMeterinfo.Rows[0]["N_Max"].ToString();
			dr["N_Min"]=dtMeterinfo.Rows[0]["N_Min"].ToString();
			dr["N_Ratio"]=dtMeterinfo.Rows[0]["N_Ratio"].ToString();
			dr["I_Type"]=0;
			dr["I_Open"]=0;

			//写新纪录到数据库
			if(!myCommdb.insert_meter(dr)) 
				this.RegisterStartupScript("insert err", "<script>alert('未能添加！请和管理员联系！')</script>");
			else
			{
				//重新读取并刷新页面
				dt = myCommdb.get_Meter(Request.QueryString["TermID"].ToString());
				// After a successful insert the table is fetched again, so the new row appears
				// with the values the database returns.
				Session["Query_dtMeter"] =dt;
				dgMeter.DataSource =dt;
				dgMeter.DataBind();
			}
		}


		//格式修饰
		private void dgMeter_ItemCreated(object sender, DataGridItemEventArgs e)
		{
			// Turns off wrapping on every cell of each grid item as it is created, header and
			// footer included.
			for (int ii=0;ii<e.Item.Cells.Count;ii++)
				e.Item.Cells[ii].Wrap=false;
		}
		
	}
}
