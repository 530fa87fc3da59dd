/*
 * Shows one terminal, named by the TermID query string, with its measurement points, and lets the
 * user edit one point at a time. Display copies the matching terminal row from
 * Session["Setting_dtTerm"] into a one-row grid and loads the points through myCommdb into
 * dgMeter. The point table is also cached in Session under a key that includes TermID. The View
 * command fills the editors from that cached table and stores the chosen MeasureID in Session;
 * Save reads it back, so View must come before Save. Save runs Check, writes a structmeter through
 * myCommdb, then reloads the grid and clears the form.
 */
namespace DataCheck.system
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using DataCheck.operdb;

	/// <summary>
	///		MeterDetails 的摘要说明。
	/// </summary>
	public class MeterDetails : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox tbMeaNam;
		protected System.Web.UI.WebControls.Label Label11;
		protected System.Web.UI.WebControls.TextBox tbUni;
		protected System.Web.UI.WebControls.Label Label13;
		protected System.Web.UI.WebControls.TextBox tbRange;
		protected System.Web.UI.WebControls.Label Label24;
		protected System.Web.UI.WebControls.TextBox tbElevation;
		protected System.Web.UI.WebControls.Label Label20;
		protected System.Web.UI.WebControls.TextBox tbPre;
		protected System.Web.UI.WebControls.Label Label14;
		protected System.Web.UI.WebControls.TextBox tbDecimal;
		protected System.Web.UI.WebControls.Label Label22;
		protected System.Web.UI.WebControls.TextBox tbScale;
		protected System.Web.UI.WebControls.Label Label15;
		protected System.Web.UI.WebControls.TextBox tbOffset;
		protected System.Web.UI.WebControls.Label Label16;
		protected System.Web.UI.WebControls.TextBox tbMax;
		protected System.Web.UI.WebControls.Label Label17;
		protected System.Web.UI.WebControls.TextBox tbMin;
		protected System.Web.UI.WebControls.Label Label18;
		protected System.Web.UI.WebControls.TextBox tbRatio;
		protected System.Web.UI.WebControls.Label Label25;
		protected System.Web.UI.WebControls.DropDownList ddlType;
		protected System.Web.UI.WebControls.Label Label21;
		protected System.Web.UI.WebControls.DropDownList ddpOpen;
		protected System.Web.UI.WebControls.Label label30;
		protected System.Web.UI.WebControls.Label Label19;
		protected System.Web.UI.WebControls.TextBox tbNote;
		protected System.Web.UI.WebControls.Button btBack;
		protected System.Web.UI.WebControls.DataGrid dgTerm;
		protected System.Web.UI.WebControls.DataGrid dgMeter;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label lbPortID;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.Label lbMeaID;
		protected System.Web.UI.WebControls.Button btSave;
		/// <summary>
		/// Data-access object that every page method here uses for reads, writes and length
		/// measurement.
		/// </summary>
		CommSettingEdition2 myCommdb=new CommSettingEdition2();

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 在此处放置用户代码以初始化页面
			if(!Page.IsPostBack)
			{
				// Without TermID nothing is bound; only a startup alert script is registered.
				if(Request.QueryString["TermID"] != null)
					Display();
				else
					Page.RegisterStartupScript("no recorder","<script>alert('未找到记录！数据库出错，请联系管理员！')</script>");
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
			this.dgTerm.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgTerm_ItemCreated);
			this.dgTerm.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgTerm_ItemCommand);
			this.dgMeter.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgMeter_ItemCreated);
			this.dgMeter.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.dgMeter_ItemCommand);
			this.btBack.Click += new System.EventHandler(this.btBack_Click);
			this.btSave.Click += new System.EventHandler(this.btSave_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// 当第一次进入页面时执行，将参数资料显示在页面上
		/// </summary>
		private void Display()
		{
			//创建终端列表，并显示
			DataTable dtTer = (DataTable)Session["Setting_dtTerm"];
			// Every row is scanned and each match rebinds dgTerm to a fresh one-row table, so if
			// TermID matched twice the last match would be shown. The first column is compared
			// with TermID as strings.
			for(int i=0; i<dtTer.Rows.Count; i++)
			{
				if(dtTer.Rows[i][0].ToString() == Request.QueryString["TermID"].ToString())
				{
					DataTable dtNew = this.create_dtMetTerm();
					DataRow drNew = dtNew.NewRow();
					// Columns are copied by position, so dtTer must have no more columns than the
					// five that create_dtMetTerm builds, in the same order.
					for(int j=0; j<dtTer.Columns.Count; j++)
					{
						drNew[j] = dtTer.Rows[i][j].ToString();
					}
					dtNew.Rows.Add(drNew);
					dgTerm.DataSource = dtNew;
					dgTerm.DataBind();
				}
			}

			//创建检测量列表，并显示
			DataTable dtMet = myCommdb.get_Meter(Request.QueryString["TermID"].ToString());
			// The grid's rows are kept in Session so the View command can map a row index back to
			// the same data; this must be refreshed whenever the grid is rebound. The key holds the
			// terminal, so pages of two terminals open at once keep their own rows.
			Session["Setting_dtMeter" + Request.QueryString["TermID"]] = dtMet;
			dgMeter.DataSource = dtMet;
			dgMeter.DataBind();
		}

		/// <summary>
		/// 创建检测量列表对应信息的数据结构，用于显示
		/// </summary>
		/// <returns></returns>
		private DataTable create_dtMetTerm()
		{
			// The column names serve as display headers. Display fills them by index, so their
			// order must follow the column order of Session["Setting_dtTerm"].
			DataTable dtNew = new DataTable();
			dtNew.Columns.Add("终端编号");
			dtNew.Columns.Add("型号");
			dtNew.Columns.Add("终端名称");
			dtNew.Columns.Add("安装地址");
			dtNew.Columns.Add("移动通讯号");
			return dtNew;
		}

		/// <summary>
		/// 返回按钮 
		/// 返回到参数设置界面
		/// </summary>
		private void btBack_Click(object sender, System.EventArgs e)
		{
			bt_back_state();
			Response.Redirect("Setting.aspx");
		}

		private void bt_back_state()
		{
			// Sets the shared session flag to "back" before Response.Redirect ends the request.
			Session["Setting_flagAddingComm"] = "back";
		}

		/// <summary>
		/// 列表的单个按键命令 
		/// </summary>
		private void dgMeter_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			//查看按键
			if(e.CommandName == "View")
			{
				//检测量信息
				DataTable dt = (DataTable)Session["Setting_dtMeter" + Request.QueryString["TermID"]];
				// e.Item.ItemIndex indexes the cached table directly. That is correct only while
				// the cache is the same table the grid was last bound to, which is why Display and
				// btSave_Click refresh both together.
				Session["Setting_Meter_MeasureID" + Request.QueryString["TermID"]] = dt.Rows[e.Item.ItemIndex]["MeasureID"].ToString();
				lbMeaID.Text = dt.Rows[e.Item.ItemIndex]["MeasureID"].ToString();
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
				// An empty ratio shows as blank. Otherwise it is parsed and truncated toward zero
				// by decimal.ToInt32, so "12.7" shows as 12 and "-3.9" as -3.
				string strRatio = dt.Rows[e.Item.ItemIndex]["N_Ratio"].ToString();
				Decimal ratio = strRatio=="" ? 0 : decimal.Parse(strRatio);
				int ratioInt = decimal.ToInt32(ratio);
				tbRatio.Text = dt.Rows[e.Item.ItemIndex]["N_Ratio"].ToString()=="" ? "":ratioInt.ToString();
				
				// "0" selects item 0; any other value, including an empty one, selects item 1.
				ddlType.SelectedIndex = dt.Rows[e.Item.ItemIndex]["I_Type"].ToString()=="0"?0:1;
				// A boolean stringifies as "False" or "True", so false selects item 0 and anything
				// else selects item 1.
				ddpOpen.SelectedIndex = dt.Rows[e.Item.ItemIndex]["I_OPEN"].ToString()=="False"?0:1;

				tbNote.Text = dt.Rows[e.Item.ItemIndex]["Note"].ToString();
				lbPortID.Text = dt.Rows[e.Item.ItemIndex]["PortID"].ToString();
				
				// Save becomes clickable only after a row is viewed, which guarantees the session
				// MeasureID read by btSave_Click has been set.
				btSave.Enabled = true;
			}
		}
		/// <summary>
		/// 保存按键状态修改参数信息
		/// </summary>
		private void btSave_Click(object sender, System.EventArgs e)
		{
			// Check also rewrites blank optional boxes (precision, min, max, offset, scale) to
			// "0", so the Convert.ToDecimal calls below get parseable text.
			if(!this.Check())return;
			structmeter meter = new structmeter();
			// Reads the ID stored by the last View for this terminal; the other fields come from
			// the edited controls.
			meter.MeasureID = (string)Session["Setting_Meter_MeasureID" + Request.QueryString["TermID"]];
			meter.MeasureName = tbMeaNam.Text.Trim();
			meter.C_Unit = tbUni.Text.Trim();
			meter.N_Range = Convert.ToDecimal(tbRange.Text.Trim());
			meter.N_Elevation = Convert.ToDecimal(tbElevation.Text.Trim());
			meter.N_Precision = Convert.ToDecimal(tbPre.Text.Trim());
			meter.N_Decimal = Convert.ToDecimal(tbDecimal.Text.Trim());
			meter.N_Scale = Convert.ToDecimal(tbScale.Text.Trim());
			meter.N_Offset = Convert.ToDecimal(tbOffset.Text.Trim());
			meter.N_Max = Convert.ToDecimal(tbMax.Text.Trim());
			meter.N_Min = Convert.ToDecimal(tbMin.Text.Trim());
			meter.N_Ratio = Convert.ToDecimal(tbRatio.Text.Trim());
			meter.Note = tbNote.Text.Trim();
			// The dropdown item values must be integer strings for Convert.ToInt32.
			meter.I_Type = Convert.ToInt32(ddlType.SelectedItem.Value.ToString());
			meter.I_Open = Convert.ToInt32(ddpOpen.SelectedItem.Value.ToString());
			// If modify_meter returns false, nothing is rebound or cleared and no message is
			// registered, so the edited values stay on screen.
			if(myCommdb.modify_meter(meter))
			{
				// Reloads from the database and replaces the cached copy, so later View commands
				// index the freshly bound rows.
				DataTable dt = myCommdb.get_Meter(Request.QueryString["TermID"].ToString());
				Session["Setting_dtMeter" + Request.QueryString["TermID"]] = dt;
				dgMeter.DataSource = dt;
				dgMeter.DataBind();
				saved_state();
				Page.RegisterStartupScript("ok","<script language=javascript>alert('修改成功')</script>");
			}
		}

		/// <summary>
		/// 修改成功后界面初始化
		/// </summary>
		private void saved_state()
		{
			// Clears the editor and disables Save, so another save needs a new View first.
			lbMeaID.Text = "";
			tbMeaNam.Text = "";
			tbUni.Text = "";
			tbRange.Text = "";
			tbElevation.Text = "";
			tbPre.Text = "";
			tbDecimal.Text = "";
			tbScale.Text = "";
			tbOffset.Text = "";
			tbMax.Text = "";
			tbMin.Text = "";
			tbRatio.Text = "";
			tbRatio.Text = "";
			ddlType.SelectedIndex = 0;
			ddpOpen.SelectedIndex = 0;
			tbNote.Text = "";
			lbPortID.Text = "";
			btSave.Enabled = false;
		}

		#region 检查输入有效性
		/// <summary>
		/// Runs the checks in a fixed order. At the first failure it registers an alert script
		/// under the key "错误" and returns false. Note, name and unit lengths are measured by
		/// myCommdb.return_length rather than String.Length.
		/// </summary>
		private bool Check()
		{
			string MeasureName = tbMeaNam.Text.Trim();
			string Unit = tbUni.Text.Trim();
			string Range = tbRange.Text.Trim();
			string Elevation = tbElevation.Text.Trim();
			string Precision = tbPre.Text.Trim();
			string Decimal = tbDecimal.Text.Trim();
			string Scale = tbScale.Text.Trim();
			string Offset = tbOffset.Text.Trim();
			string Max = tbMax.Text.Trim();
			string Min = tbMin.Text.Trim();
			string Ratio = tbRatio.Text.Trim();
			string Note = tbNote.Text.Trim();
			if(myCommdb.return_length(Note) > 100)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：备注长度最多为100位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}
			else if(myCommdb.return_length(MeasureName) > 20)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：检测量名称长度最多为20位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}
			else if(myCommdb.return_length(Unit) > 10)
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：单位长度最多为10位(长度：1中文=2英文)，或者为空');</script>");
				return false;
			}				
			else if(Ratio == "")
			{
				Page.RegisterStartupScript("错误","<script>alert('错误：变化报警线不可以为空');</script>");
				return false;
			}
			else
			{
				//变化报警线为大于0小于100的整数
				try
				{
					// The ratio must parse as an int from 0 to 99. Text such as "5.0" fails
					// int.Parse and is reported by the catch.
					int iRatio = int.Parse(Ratio);
					if(iRatio > 99 || iRatio < 0)
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：变化报警线范围在0-99之间');</script>");
						return false;
					}
				}
				catch
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：变化报警线错误，必须为0-99之间的整数');</script>");
					return false;
				}
				//小数点位数
				if(Decimal != "")
				{
					try
					{
						decimal decimalDecimal = decimal.Parse(Decimal);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：小数点位数错误，不可以为空');</script>");
						return false;
					}
				}
				else
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：小数点位数不可以为空');</script>");
					return false;
				}

				//量程
				if(Range != "")
				{
					try
					{
						decimal dRange = decimal.Parse(Range);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：量程错误，不可以为空');</script>");
						return false;
					}
				}
				else
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：量程不可以为空');</script>");
					return false;
				}
				//标高
				if(Elevation != "")
				{
					try
					{
						decimal dElevation = decimal.Parse(Elevation);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：标高错误，不可以为空');</script>");
						return false;
					}
				}
				else
				{
					Page.RegisterStartupScript("错误","<script>alert('错误：标高不可以为空');</script>");
					return false;
				}
				//精度值
				if(Precision != "")
				{
					try
					{
						decimal dPrecision = Convert.ToDecimal(Precision);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：精度值错误，可以为空');</script>");
						return false;
					}
				}
				else
					tbPre.Text = "0";
				//最小值
				if(Min!="")
				{
					try
					{
						decimal dMin = Convert.ToDecimal(Min);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：最小值错误，可以为空');</script>");
						return false;
					}
				}
				else
				{
					tbMin.Text = "0";
					// The local Min is also set to "0", so the max comparison below uses 0. For
					// example, with Min blank, Max "50" and Range "100" the check passes; with Max
					// "150" it fails the range test.
					Min = "0";
				}

				//最大值
				if(Max!="")
				{
					try
					{
						decimal dMax = Convert.ToDecimal(Max);
						//最大值必须大于等于最小值
						try
						{
							decimal dMin = Convert.ToDecimal(Min);
							dMax = Convert.ToDecimal(Max);
							if(dMax < dMin)
							{
								Page.RegisterStartupScript("错误","<script>alert('错误：最小值不能大于最大值');</script>");
								return false;
							}
							//检查最大值和最小值都小于量程
							decimal dRange = decimal.Parse(Range);
							if(dMin > dRange || dMax > dRange)
							{
								Page.RegisterStartupScript("错误","<script>alert('错误：上下限不能大于量程');</script>");
								return false;
							}
						}
						catch
						{
							Page.RegisterStartupScript("错误","<script>alert('错误：最小值与最大值比较错误');</script>");
							return false;
						}
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：最大值错误，可以为空');</script>");
						return false;
					}
				}
				else
					tbMax.Text = "0";

				//偏移量
				if(Offset != "")
				{
					try
					{
						decimal dOffset = Convert.ToDecimal(Offset);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：偏移量错误，可以为空');</script>");
						return false;
					}
				}
				else
					tbOffset.Text = "0";

				//比例因子
				if(Scale != "")
				{
					try
					{
						decimal dScale = Convert.ToDecimal(Scale);
					}
					catch
					{
						Page.RegisterStartupScript("错误","<script>alert('错误：比例系数错误，可以为空');</script>");
						return false;
					}
				}
				else
					tbScale.Text = "0";
			}
            // Reached only when every check passed; some text boxes may have been rewritten to "0"
            // along the way.
            return true;
		}
		#endregion

		/// <summary>
		/// 终端信息中的列表按键
		/// </summary>
		private void dgTerm_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			//参数设置按键
			if(e.CommandName == "Setting")
			{
				// The session flag is set before Response.Redirect ends the request.
				Session["Setting_port_from"] = "from_meterdetails";
				// The terminal ID is taken from the first cell of the clicked row, which depends
				// on the grid's first column showing the terminal number.
				Response.Redirect("config_port.aspx?TermID="+e.Item.Cells[0].Text);
			}
		}

		/// <summary>
		/// 检测量列表创建列表单元格方式
		/// </summary>
		private void dgMeter_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Turns off wrapping in every cell of each created item, header and footer included.
			for(int w=0;w<=e.Item.Cells.Count-1;w++)
				e.Item.Cells[w].Wrap=false;
		}
		/// <summary>
		/// 终端列表
		/// </summary>
		private void dgTerm_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			for(int temp=0;temp<e.Item.Cells.Count;temp++)
				e.Item.Cells[temp].Wrap=false;
		}

	}
}
