/*
 * Maintains measuresetting records through a paged DataGrid: search by id or name, edit, update
 * and delete, using the measuredb methods. Each request gets a new page object, so state between
 * postbacks is kept in Session. This includes the last search (queMeaID/queMeaName, both ""
 * meaning show all), the bound view, and the record before (oldmeasure) and after (newmeasure) an
 * edit. Edit mode is marked by disabling btQuery and btNew. Deleting is two-step: DeleteCommand
 * saves the record and calls the client function back(), and a later postback with tbdopostback
 * set to "a" performs the delete.
 */
using System;
using DataCheck.operdb;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.maintain
{
	/// <summary>
	/// Summary description for measuresetting.
	/// </summary>
	public class measuresetting : System.Web.UI.Page
	{
		/// <summary>
		/// Cells 2 to 7 hold id, name, group, address, GPS X and GPS Y. In edit mode, cells 3 to 7
		/// hold TextBoxes and the id cell stays plain text.
		/// </summary>
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.Button btNew;
		protected System.Web.UI.WebControls.TextBox tbMeaID;
		protected System.Web.UI.WebControls.Label lbquery;
		protected System.Web.UI.WebControls.Label lbMeaID;
		protected System.Web.UI.WebControls.Label lbMeaName;
		protected System.Web.UI.WebControls.Button btQuery;
		protected System.Web.UI.WebControls.TextBox tbMeaName;

		//声明变量
		private System.Data.DataView myDataView=new DataView();
		/// <summary>
		/// Per-request working values; copies that must survive postbacks go to Session.
		/// </summary>
		private DataTable myDataTable;
		/// <summary>
		/// Carries the signal for mydoPostBack: "a" deletes, "b" cancels.
		/// </summary>
		protected System.Web.UI.WebControls.TextBox tbdopostback;
		private DataCheck.maintainclass.measureclass newmeasure;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
				init();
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{    
			this.btQuery.Click += new System.EventHandler(this.btQuery_Click);
			this.btNew.Click += new System.EventHandler(this.btNew_Click);
			this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.DataGrid1.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_CancelCommand);
			this.DataGrid1.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_EditCommand);
			this.DataGrid1.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_UpdateCommand);
			this.DataGrid1.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_DeleteCommand);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Restores the search saved in Session when the page is first loaded, then clears it. Both
		/// values non-empty runs that query and both "" shows all. Null values, or exactly one
		/// empty value, bind nothing.
		/// </summary>
		protected void init()
		{
			//初始化从上个页面返回时的情况

			string queMeaID=(string)Session["queMeaID"];
			string queMeaName=(string)Session["queMeaName"];

			Session["queMeaID"]=null;
			Session["queMeaName"]=null;

			if((queMeaID!=null)&&(queMeaName!=null)&&(queMeaID!="")&&(queMeaName!=""))
				myDataTable=measuredb.DisplayQuery(queMeaID,queMeaName);
			if((queMeaID=="")&&(queMeaName==""))
				myDataTable=measuredb.DisplayAll();
			
			if(myDataTable!=null)
			{
				Session["myDataTable"]=myDataTable;
				DiaplayDataGrid(myDataTable);
			}
		}

		/// <summary>
		/// If both boxes are empty, shows all and saves "" for both. Otherwise, the trimmed values
		/// are validated, saved and queried. An invalid id leaves the boxes filled and the grid
		/// unchanged.
		/// </summary>
		private void btQuery_Click(object sender, System.EventArgs e)
		{
			//按查询条件显示数据
			if((tbMeaID.Text=="")&&(tbMeaName.Text==""))
			{
				myDataTable=measuredb.DisplayAll();
				Session["myDataTable"]=myDataTable;
				Session["queMeaID"]="";
				Session["queMeaName"]="";
			}
			else
			{
				string queMeaID,queMeaName;
				queMeaID=tbMeaID.Text.Trim().ToString();
				queMeaName=tbMeaName.Text.Trim().ToString();
				if(IsQueryValid(queMeaID,queMeaName))
				{
					Session["queMeaID"]=queMeaID;
					Session["queMeaName"]=queMeaName;
					myDataTable=measuredb.DisplayQuery(tbMeaID.Text.Trim().ToString(),tbMeaName.Text.Trim().ToString());
				}
				else
				{
					this.Page.RegisterStartupScript("错误","<script>alert('查询条件出错');</script>");
					return;
				}
			}
			DiaplayDataGrid(myDataTable);
			tbMeaID.Text="";
			tbMeaName.Text="";
		}

		/// <summary>
		/// An empty id passes. Otherwise the id must be six characters and pass CheckHex. The name
		/// is not checked.
		/// </summary>
		public bool IsQueryValid(string queMeaID,string queMeaName)
		{
			//判断查询条件是否合法
			if(queMeaID!="")
			{
				if(queMeaID.Length!=6)
					return false;
				else if(!DataCheck.operdb.CheckData.CheckHex(queMeaID))
					return false;
			}
			return true;
		}

		/// <summary>
		/// Binds a new view of the table, leaves edit mode, and saves the view in Session for the
		/// handlers that rebind without querying.
		/// </summary>
		public void DiaplayDataGrid(DataTable myDataTable)
		{
			//将数据库中的数据显示在DataGrid中
			if(myDataTable!=null)
			{
				myDataView=new DataView(myDataTable);
				Session["myDataView"]=myDataView;
				DataGrid1.DataSource=myDataView;
				DataGrid1.EditItemIndex=-1;
				// Fewer rows than before: the page shown is at most the last one they fill.
				if(DataGrid1.CurrentPageIndex>(myDataView.Count-1)/DataGrid1.PageSize)
					DataGrid1.CurrentPageIndex=(myDataView.Count-1)/DataGrid1.PageSize;
				DataGrid1.DataBind();
			}
		}

		/// <summary>
		/// Saves the row's current values as Session["oldmeasure"]. Update uses it for the id check
		/// and the Modify call, and DeleteCommand uses it as a fallback.
		/// </summary>
		private void DataGrid1_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			//编辑DataGrid

			//将数据库修改按钮禁用
			btQuery.Enabled=false;
			btNew.Enabled=false;

			DataCheck.maintainclass.measureclass oldmeasure=new DataCheck.maintainclass.measureclass();
			oldmeasure.MeasureID=e.Item.Cells[2].Text.Trim().ToString();
			oldmeasure.MeasureName=e.Item.Cells[3].Text.Trim().ToString();
			oldmeasure.GroupID=e.Item.Cells[4].Text.Trim().ToString();
			oldmeasure.Address=e.Item.Cells[5].Text.Trim().ToString();
			oldmeasure.GPS_X=Convert.ToInt32(e.Item.Cells[6].Text.Trim().ToString());
			oldmeasure.GPS_Y=Convert.ToInt32(e.Item.Cells[7].Text.Trim().ToString());
			Session["oldmeasure"]=oldmeasure;

			// Rebinds from the saved view, with no new query, so the row comes back with
			// TextBoxes.
			DataGrid1.EditItemIndex=e.Item.ItemIndex;
			myDataView=(DataView)Session["myDataView"];
			DataGrid1.DataSource=myDataView;
			DataGrid1.DataBind();
		}

		private void DataGrid1_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			//取消编辑Datagrid
			btQuery.Enabled=true;
			btNew.Enabled=true;
			myDataView=(DataView)Session["myDataView"];
			DataGrid1.EditItemIndex=-1;
			DataGrid1.DataSource=myDataView;
			DataGrid1.DataBind();
		}

		private void DataGrid1_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			//Datagrid删除

			if((btQuery.Enabled==false)&&(btNew.Enabled==false)) return;

			//从datagrid中读出旧数据
			DataCheck.maintainclass.measureclass oldmeasure=new DataCheck.maintainclass.measureclass();
			// An empty id cell makes the handler use the record saved earlier in Session.
			oldmeasure.MeasureID=e.Item.Cells[2].Text.Trim().ToString();
			if(oldmeasure.MeasureID!="")
			{
				oldmeasure.MeasureName=e.Item.Cells[3].Text.Trim().ToString();
				oldmeasure.GroupID=e.Item.Cells[4].Text.Trim().ToString();
				oldmeasure.Address=e.Item.Cells[5].Text.Trim().ToString();
				oldmeasure.GPS_X=Convert.ToInt32(e.Item.Cells[6].Text.Trim().ToString());
				oldmeasure.GPS_Y=Convert.ToInt32(e.Item.Cells[7].Text.Trim().ToString());
			}
			else
			{
				//当旧数据在datagrid中没有显示完整的时候读取session["oldmeasure"]
				oldmeasure=(DataCheck.maintainclass.measureclass)Session["oldmeasure"];
			}
			Session["oldmeasure"]=oldmeasure;

			// Only saves the record and calls the client-side back(); the database delete happens
			// later in myDelDataGrid.
			this.Page.RegisterStartupScript("删除","<script language=javascript>back();</script>");
		}

		/// <summary>
		/// Validates the edited row, applies it with measuredb.Modify, then reloads the grid. Both
		/// buttons are enabled again on every path.
		/// </summary>
		private void DataGrid1_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			//更新Datagrid
			//取得输入数据
			string newMeasureID=e.Item.Cells[2].Text.ToString().Trim();
			string newMeasureName=((TextBox)e.Item.Cells[3].Controls[0]).Text.Trim().ToString();
			string newGroupID=((TextBox)e.Item.Cells[4].Controls[0]).Text.Trim().ToString();
			string newAddress=((TextBox)e.Item.Cells[5].Controls[0]).Text.Trim().ToString();
			string newGPSx=((TextBox)e.Item.Cells[6].Controls[0]).Text.Trim().ToString();
			string newGPSy=((TextBox)e.Item.Cells[7].Controls[0]).Text.Trim().ToString();
			
			// IsInputValid must run first: it builds Session["newmeasure"], which the next lines
			// read.
			if(IsInputValid(newMeasureID,newMeasureName,newGroupID,newAddress,newGPSx,newGPSy))
			{
				//对数据库进行修改
				newmeasure=(DataCheck.maintainclass.measureclass)Session["newmeasure"];
				DataCheck.maintainclass.measureclass oldmeasure=(DataCheck.maintainclass.measureclass)Session["oldmeasure"];

				if(measuredb.Modify(oldmeasure,newmeasure)==false)
				{
					this.Page.RegisterStartupScript("错误","<script>alert('更新数据出错');</script>");
				}
				else
				{
					//重新加载数据库并返回原界面
					// Reloads with the last search; with none saved, with the edited record's id and name.
					string queMeaID=(string)Session["queMeaID"];
					string queMeaName=(string)Session["queMeaName"];
					if((queMeaID==null)||(queMeaName==null))
					{
						queMeaID=newmeasure.MeasureID;
						queMeaName=newmeasure.MeasureName;
					}
					if((queMeaID=="")&&(queMeaName==""))
						myDataTable=measuredb.DisplayAll();
					else
						myDataTable=measuredb.DisplayQuery(queMeaID,queMeaName);
					Session["myDataTable"]=myDataTable;
					DiaplayDataGrid(myDataTable);
				}
			
			}
			else
			{
				this.Page.RegisterStartupScript("错误","<script>alert('输入数据格式出错');</script>");
			}
			
			// Leaving edit mode happens here even when validation or the update failed.
			btQuery.Enabled=true;
			btNew.Enabled=true;
			
		}

		/// <summary>
		/// Returns false on the first failing field. A failure found during the duplicate-id and
		/// GPS checks also registers its own alert. On success, the values are stored as
		/// Session["newmeasure"].
		/// </summary>
		public bool IsInputValid(string MeasureID,string MeasureName,string GroupID,string Address,string GPS_X,string GPS_Y)
		{
			//检验输入数据是否正确
			DataCheck.maintainclass.measureclass oldmeasure=(DataCheck.maintainclass.measureclass)Session["oldmeasure"];
			string measureid=oldmeasure.MeasureID;

			try
			{
				//判断输入
				if((MeasureID==""))
				{
					return false;
				}
				else
				{
					if(MeasureID.Length!=6)
					{
						return false;
					}
					else
					{
						if(!DataCheck.operdb.CheckData.CheckHex(MeasureID)) return false;
					}
				}

				// The duplicate check runs only when the id differs from the one being edited, so
				// keeping the same id passes. IsExisted returning -1 is treated as a read error,
				// and any other non-zero count as a duplicate.
				if(MeasureID!=measureid)
				{
					//若公共数据中有与之相等的且不是自身，则重复了
					string strexist="select Count(*) from measuresetting where measureID ='"+MeasureID.Replace("'","''")+"'";
					int count=measuredb.IsExisted(strexist);
					if(count==-1)
					{
						this.Page.RegisterStartupScript("错误","<script>alert('错误：数据库读取错误');</script>");
						return false;
					}
					else
					{
						if(count!=0)
						{
							this.Page.RegisterStartupScript("错误","<script>alert('错误：检测量编号已存在');</script>");
							return false;
						}
					}
				}
				

				if(MeasureName!="")
				{
					// Name and group are required and each must pass CheckStringNum with "<=" and
					// 20. The address is optional and, when given, is checked against 50.
					if(!DataCheck.operdb.CheckData.CheckStringNum(MeasureName,"<=",20))
						return false;
				}
				else
				{
					return false;
				}

				if(GroupID!="")
				{
					if(!DataCheck.operdb.CheckData.CheckStringNum(GroupID,"<=",20))
						return false;
				}
				else
				{
					return false;
				}

				if(Address!="")
				{
					if(!DataCheck.operdb.CheckData.CheckStringNum(Address,"<=",50))
						return false;
				}

				// The GPS values must fit Int16 (-32768 to 32767), so "40000" fails for X,
				// although they are stored as Int32 below.
				try
				{
					int tmpGPS_X=Convert.ToInt16(GPS_X);
				}
				catch
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：GPS坐标X输入不正确');</script>");
					return false;
				}
				try
				{
					int tmpGPS_Y=Convert.ToInt16(GPS_Y);
				}
				catch
				{
					this.Page.RegisterStartupScript("错误","<script>alert('错误：GPS坐标Y输入不正确');</script>");
					return false;
				}
			
			
				//将输入数据放入newmeasure并存入session中
				newmeasure=new DataCheck.maintainclass.measureclass();
				// Any exception not caught earlier in this block ends in the general "input error"
				// alert and false.
				newmeasure.MeasureID=MeasureID;
				newmeasure.MeasureName=MeasureName;
				newmeasure.GroupID=GroupID;
				newmeasure.Address=Address;
				newmeasure.GPS_X=Convert.ToInt32(GPS_X);
				newmeasure.GPS_Y=Convert.ToInt32(GPS_Y);
				Session["newmeasure"]=newmeasure;
			}
			catch
			{
				this.Page.RegisterStartupScript("错误","<script>alert('输入数据出错');</script>");
				return false;
			}
			return true;
		}

		private void btNew_Click(object sender, System.EventArgs e)
		{
			Response.Redirect("newMeasureSetting.aspx");
		}

		/// <summary>
		/// Changing page leaves edit mode. btNew is enabled again; btQuery is not touched here.
		/// </summary>
		private void DataGrid1_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			//翻页
			btNew.Enabled=true;
			myDataView=(DataView)Session["myDataView"];
			DataGrid1.CurrentPageIndex=e.NewPageIndex;
			DataGrid1.EditItemIndex=-1;
			DataGrid1.DataSource=myDataView;
			DataGrid1.DataBind();
		}

		private void DataGrid1_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			//修改TextBox的大小
			ListItemType itemtype=e.Item.ItemType;
			//TextBox width
			if(itemtype==ListItemType.EditItem)
			{
				
				// Cells 3 to 7 are the editable columns. Each TextBox gets a fixed width and has
				// EmptyBox run when it binds.
				for(int i=3;i<=7;i++)
				{
					((TextBox) e.Item.Cells[i].Controls[0]).Width = Unit.Pixel(70);
					((TextBox) e.Item.Cells[i].Controls[0]).DataBinding += new EventHandler(EmptyBox);
				}
			}
		}

		//Mono的BoundColumn给空值的编辑框填入"&nbsp;"，绑定后清空（sysmaintain也用）
		internal static void EmptyBox(object sender, System.EventArgs e)
		{
			if(((TextBox)sender).Text=="&nbsp;")
				((TextBox)sender).Text="";
		}



		/// <summary>
		/// The TextBox keeps its posted text, so it is cleared before acting. Otherwise a later
		/// postback would find "a" again and repeat the delete.
		/// </summary>
		protected void mydoPostBack(object sender, System.EventArgs e)
		{
			if(tbdopostback.Text=="a")
			{
				tbdopostback.Text="";
				myDelDataGrid();
			}
			if(tbdopostback.Text=="b")
			{
				tbdopostback.Text="";
			}
		}

		private void myDelDataGrid()
		{
			//从数据库删除
			DataCheck.maintainclass.measureclass oldmeasure=new DataCheck.maintainclass.measureclass();
			// Deletes the record saved in Session["oldmeasure"] by DeleteCommand.
			oldmeasure=(DataCheck.maintainclass.measureclass)Session["oldmeasure"];
			// On success, reloads with the saved search and leaves edit mode. On failure, only an
			// alert is registered.
			if(measuredb.Delete(oldmeasure))
			{
				string queMeaID=(string)Session["queMeaID"];
				string queMeaName=(string)Session["queMeaName"];
				if((queMeaID=="")&&(queMeaName==""))
					myDataTable=measuredb.DisplayAll();
				else
					myDataTable=measuredb.DisplayQuery(queMeaID,queMeaName);
				Session["myDataTable"]=myDataTable;
				DiaplayDataGrid(myDataTable);

				//为返回datagrid状态做准备
				btNew.Enabled=true;
				btQuery.Enabled=true;

			}
			else
			{
				this.Page.RegisterStartupScript("错误","<script>alert('删除数据出错');</script>");
			}
		}


	}
}
