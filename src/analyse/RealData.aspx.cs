/*
 * Builds a paged real-time data report for the terminals held in session as rd_termlisttbl. Type 0
 * covers one terminal over a requested time range, and type 1 covers several terminals for one
 * hour. Page_Load checks the request and calls createreport, which uses oneterm or multterm to lay
 * readings into one row per sampling slot. createviewtable then adds per-group row counts, and the
 * result is cached in session as AN_RD_viewDT. DataGrid1_ItemDataBound reads that cache and
 * rd_measuretbl to merge the first column and the 06/07 columns across rows, and paging rebinds
 * from the cache without querying again.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyse
{
	/// <summary>
	/// 实时数据报表页面。
	/// </summary>
	public class RealData : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_term;
		protected System.Web.UI.WebControls.Label RD_lab_count;
		protected System.Web.UI.WebControls.Label RD_lab_position;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;
		/// <summary>
		/// Holds the first-column value of the last grid row that started a merged group. Each
		/// request gets a new page instance, so this starts empty and the first row on every page
		/// opens a group.
		/// </summary>
		private string itemstr="";

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(Request["type"]==null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
				Response.End();
				return;
			}
			// The terminal list must already be in session, because every report method reads it.
			if(Session["rd_termlisttbl"]==null)
			{
				Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
				Response.End();
				return;
			}

			if(!IsPostBack)
			{
				// The timeid from the first request is remembered, so a postback carrying a
				// different timeid is rejected as coming from an older page.
				Session["rd_timeid"]=Request["timeid"];
				createreport();
			}
			else
			{
				if((string)Session["rd_timeid"]!=Request["timeid"].ToString())
				{
					Response.Write("<span style='font-size:9pt;color:red'>页面已经过期，请重新操作！</span>");
					Response.End();
					return;
				}
				// Paging relies on the cached view table, so the report is rebuilt when the
				// session has lost it.
				if(Session["AN_RD_viewDT"]==null)
				{
					createreport();
				}
			}
		}
	
		//创建查询后显示的报表的table
		private void createreport()
		{			
			DataTable dt=new DataTable();
			// Any type other than 0 or 1 leaves dt as an empty table, and the report shows no
			// rows.
			switch(Request["type"])
			{
				//type为0表示报表类型是单个终端某段时间内的实时数据
				case "0":
					dt=oneterm();
					break;
				//type为1表示报表类型是多个终端某段时间内的实时数据
				case "1":
					dt=multterm();
					break;
			}
			//dt为源数据表
			//viewtable展现数据的数据表
			DataTable viewtable=createviewtable(dt);
			Session["AN_RD_viewDT"]=viewtable;
			DataGrid1.DataSource=viewtable;
			DataGrid1.DataBind();
			
			// The page count assumes 25 rows per page, so 60 rows give ceil(2.4) = 3.
			this.RD_lab_count.Text=Math.Ceiling(viewtable.Rows.Count/25.0).ToString();
			this.RD_lab_position.Text="1";
		}
		//报表类型为单终端
		private DataTable oneterm()
		{
			// Lays one terminal's readings into a table with one row per sampling slot between
			// starttime and endtime and one column per measurement type id. The cycle is taken
			// from the first terminal in the list.
			DataBase db=new DataBase();
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			DataTable viewtable=new DataTable();
			Business busi=null;
			bool endresponse=false;
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				Error.ErrorProcess errp=new Error.ErrorProcess(Server.MapPath("..\\"));
				errp.Add("DataCheck.analyse.RealData.oneterm()",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				// Response.End stops the request here, so the code below never runs without a
				// connection.
				Response.End();
			}
			try
			{
				busi=new Business();
				busi.DB=db;
				DataTable termlist=(DataTable)Session["rd_termlisttbl"];
				// The measurement list is kept in session because the grid header and the row
				// merging read its id and name columns.
				DataTable measurelist=get_measure(termlist,db);
				Session["rd_measuretbl"]=measurelist;
				viewtable=new DataTable();
				viewtable.Columns.Add("hour");
				viewtable.Columns.Add("time");
				int i=0;
				for(i=0;i<=measurelist.Rows.Count-1;i++)
				{
					// Columns are named by the datatype id, so each reading can be placed using
					// the value in column 3 of rtabledata.
					viewtable.Columns.Add(measurelist.Rows[i][0].ToString());
				}			
				DateTime starttime=DateTime.Parse(Request["starttime"].ToString());
				DateTime endtime=DateTime.Parse(Request["endtime"].ToString());
				DataTable rtabledata=get_measuredata(termlist,starttime, endtime,db);
				//测点采样周期
				int iCycle=busi.Get_CollCycle(termlist.Rows[0][0].ToString());
				if ( iCycle<=0)			//获取终端的采样周期错误
					throw new Exception("获取终端的采样周期错误！");  
				int iNum = CollCount(starttime,endtime, iCycle);
				// Work is capped at 50000 cells. A day at a 300 s cycle is 288 slots, so 10
				// measurement types give 2880 and pass.
				if(iNum*measurelist.Rows.Count>50000)
				{
					Response.Write("<span style='font-size:9pt;color:red'>选择的数据量过大，请缩小时间范围！</span>");
					// Response.End is deferred until after the try block because it raises
					// ThreadAbortException, which the catch below would otherwise log as a run
					// error.
					endresponse=true;
				}
				else
				{
					i=0;
					// Seconds from midnight to starttime. Slots are aligned to multiples of the
					// cycle counted from midnight, not from starttime.
					int Span=this.comparetime(starttime.Date,starttime);
					// The first slot is the first multiple of iCycle after midnight that is not
					// before starttime. With Span 3725 and iCycle 300 this gives 13, and the first
					// slot is 13*300 = 3900 s after midnight, which is 01:05:00.
					int start_span=(int)Math.Ceiling((double)Span/iCycle);
					DateTime rt=starttime.Date.AddSeconds((int)(Math.Ceiling((double)Span/iCycle)*iCycle));
					// Adds one empty row per slot, up to and including endtime. The hour column
					// later groups these rows for merging.
					while(rt<=endtime)
					{
						DataRow row=viewtable.NewRow();
						row["hour"]=rt.ToString("yyyy-MM-dd HH:00:00");
						row["time"]=rt.ToString("HH:mm:ss");
						viewtable.Rows.Add(row);
						rt=rt.AddSeconds(iCycle);
					}	

					string measureid="";
					// rtabledata is ordered by measureid and colldatetime, and each pass of this
					// loop handles one run of equal column 3 values. The inner loop leaves i on
					// the first row of the next run, or at the end of the table.
					while(i<rtabledata.Rows.Count&&rtabledata.Rows.Count>0&&measureid!=rtabledata.Rows[i][3].ToString())
					{					
						measureid=rtabledata.Rows[i][3].ToString();
						// Each run restarts at the first slot, with location as that slot's row
						// index in viewtable.
						rt=starttime.Date.AddSeconds((int)(Math.Ceiling((double)Span/iCycle)*iCycle));
						int location=0;
						while(i<rtabledata.Rows.Count)
						{
							if(measureid!=rtabledata.Rows[i][3].ToString())
							{
								break;
							}
							// Once the slot has reached endtime there is no row left, so remaining
							// readings in the run are skipped.
							if(rt>=endtime)
							{
								i=i+1;
							}
							else if(i<rtabledata.Rows.Count)
							{
								DateTime t=DateTime.Parse(rtabledata.Rows[i][1].ToString());
								// A reading belongs to slot rt when it falls in [rt, rt+cycle).
								// With a 01:05:00 slot and a 300 s cycle, a reading at 01:07:30
								// fills that slot and both the reading and the slot advance, so at
								// most one reading per slot is kept.
								if(rt<=t&&t<(rt.AddSeconds(iCycle)))
								{
									// Types 06 and 07 are written per hour, into the first row
									// whose hour matches. Later readings in the same hour
									// overwrite that value.
									if(measureid=="06"||measureid=="07")
									{
										DataRow[] row=viewtable.Select("hour='"+rt.ToString("yyyy-MM-dd HH:00:00")+"'");
										row[0][measureid]=rtabledata.Rows[i][2].ToString();
									}
									else
									{
										viewtable.Rows[location][measureid]=rtabledata.Rows[i][2].ToString();
									}
									i=i+1;
								
									rt=rt.AddSeconds(iCycle);
									location=location+1;
								}
								else if(rt>t)
								{
									// This reading is earlier than the current slot, being a
									// second one in a slot already filled or one before the first
									// slot. It is dropped, except for 06/07, which still overwrite
									// the row for rt's hour.
									if(measureid=="06"||measureid=="07")
									{
										DataRow[] row=viewtable.Select("hour='"+rt.ToString("yyyy-MM-dd HH:00:00")+"'");
										row[0][measureid]=rtabledata.Rows[i][2].ToString();
									}
									i=i+1;
								}
								else
								{
									// This reading is later than the current slot, so the slot
									// stays empty and the same reading is tried against the next
									// slot.
									rt=rt.AddSeconds(iCycle);
									location=location+1;
								}
							}
							else
							{
								rt=rt.AddSeconds(iCycle);
								location=location+1;
							}
						}
					}
					// Headers are renamed only after filling, because the code above selects rows
					// by the hour column name.
					viewtable.Columns[0].ColumnName="小时";
					viewtable.Columns[1].ColumnName="时间";

					// Trimming the last six characters of a value ending in ":00:00" keeps the
					// text up to the hour.
					td_datetime.InnerText="时间："+Request["starttime"].ToString().Substring(0,Request["starttime"].ToString().Length-6)+"时 -- "+Request["endtime"].ToString().Substring(0,Request["endtime"].ToString().Length-6)+"时";
					td_term.InnerText="终端站点："+termlist.Rows[0][1].ToString();			
				}
				db.Close_Connection();
				db=null;
				busi=null;
			}
			catch(Exception e)
			{
				db.Close_Connection();
				db=null;
				busi=null;
				Error.ErrorProcess errp=new Error.ErrorProcess(Server.MapPath("..\\"));
				errp.Add("DataCheck.analyse.realdata.oneterm",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				endresponse=true;
			}
			if(endresponse)
			{
				Response.End();
			}
			return viewtable;
		}
		//报表类型为多终端同一时间的同一检测量
		private DataTable multterm()
		{
			// Lays one hour of readings for all listed terminals into one table. Each terminal
			// gets its own block of slot rows, built from its own sampling cycle.
			DataBase db=new DataBase();
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			DataTable viewtable=new DataTable();
			Business busi=null;
			bool endresponse=false;
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				Error.ErrorProcess errp=new Error.ErrorProcess(Server.MapPath("..\\"));
				errp.Add("DataCheck.analyse.RealData.oneterm()",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				busi=new Business();
				busi.DB=db;
				
				DataTable termlist=(DataTable)Session["rd_termlisttbl"];
				DataTable measurelist=get_measure(termlist,db);
				Session["rd_measuretbl"]=measurelist;
				viewtable=new DataTable();
				viewtable.Columns.Add("termname");
				viewtable.Columns.Add("time");
				int i=0;
				for(i=0;i<=measurelist.Rows.Count-1;i++)
				{
					viewtable.Columns.Add(measurelist.Rows[i][0].ToString());
				}	
				
				DateTime starttime=DateTime.Parse(Request["datetime"].ToString());
				// The window covers one hour, ending one second before the next hour: 08:00:00
				// gives 08:59:59.
				DateTime endtime=starttime.AddHours(1).AddSeconds(-1);
				DataTable rtabledata=get_measuredata(termlist,starttime, endtime,db);

				int coll=0;
				int viewtable_location=0;
				i=0;
				int Span=this.comparetime(starttime.Date,starttime);
				string termid="";
				string measureid="";
				while(i<rtabledata.Rows.Count&&rtabledata.Rows.Count>0)
				{
					//重新获取采样周期
					if(termid!=rtabledata.Rows[i][0].ToString().Substring(0,4))
					{
						// The first four characters of measureid identify the terminal, matching
						// the substring filter in get_measuredata. Rows arrive grouped by terminal
						// because they are ordered by measureid.
						termid=rtabledata.Rows[i][0].ToString().Substring(0,4);
						//测点采样周期
						coll=busi.Get_CollCycle(termid);
						if ( coll<=0)			//获取终端的采样周期错误
							throw new Exception("获取终端的采样周期错误！");  
						// Records where this terminal's block starts, so its readings index rows
						// relative to it. A terminal with no readings gets no rows at all.
						viewtable_location=viewtable.Rows.Count;
						DateTime rt=starttime.Date.AddSeconds((int)(Math.Ceiling((double)Span/coll)*coll));
						while(rt<=endtime)
						{
							DataRow row=viewtable.NewRow();
							row["termname"]=termid;
							row["time"]=rt.ToString("HH:mm:ss");
							viewtable.Rows.Add(row);
							rt=rt.AddSeconds(coll);
						}	
					}
					

					measureid=rtabledata.Rows[i][3].ToString();
					DateTime rt1=starttime.Date.AddSeconds((int)(Math.Ceiling((double)Span/coll)*coll));
					int location=viewtable_location;
					while(i<rtabledata.Rows.Count)
					{
						// A run ends when either the terminal or the column 3 value changes. The
						// outer loop then starts a new run, and also a new block if the terminal
						// changed.
						if(termid!=rtabledata.Rows[i][0].ToString().Substring(0,4))
						{
							break;
						}
						if(measureid!=rtabledata.Rows[i][3].ToString())
						{
							break;
						}
						if(rt1>=endtime)
						{
							i=i+1;
						}
						else if(i<rtabledata.Rows.Count)
						{
							DateTime t=DateTime.Parse(rtabledata.Rows[i][1].ToString());
							if(rt1<=t&&t<(rt1.AddSeconds(coll)))
							{
								if(measureid=="06"||measureid=="07")
								{
									// For 06/07, the value goes into the first row that Select
									// returns for this terminal, so the terminal shows one such
									// value.
									DataRow[] row=viewtable.Select("termname='"+termid+"'");
									row[0][measureid]=rtabledata.Rows[i][2].ToString();
								}
								else
								{
									viewtable.Rows[location][measureid]=rtabledata.Rows[i][2].ToString();
								}
								i=i+1;
							
								rt1=rt1.AddSeconds(coll);
								location=location+1;
							}
							else if(rt1>t)
							{
								if(measureid=="06"||measureid=="07")
								{
									DataRow[] row=viewtable.Select("termname='"+termid+"'");
									row[0][measureid]=rtabledata.Rows[i][2].ToString();
								}
								i=i+1;
							}
							else
							{
								rt1=rt1.AddSeconds(coll);
								location=location+1;
							}
						}
						else
						{
							rt1=rt1.AddSeconds(coll);
							location=location+1;
						}
					}
				}
				viewtable.Columns[0].ColumnName="终端站点";
				viewtable.Columns[1].ColumnName="时间";
				td_datetime.InnerText="时间："+starttime.ToString("yyyy-MM-dd HH")+"时";
				td_term.InnerText="终端站点：";
				for(i=0;i<=termlist.Rows.Count-1;i++)
				{
					// Terminal names are joined with "、", and the trailing separator is trimmed
					// below.
					td_term.InnerText=td_term.InnerText+termlist.Rows[i][1].ToString()+"、";
				}
				td_term.InnerText=td_term.InnerText.TrimEnd('、');
				db.Close_Connection();
				db=null;
				busi=null;
			}
			catch(Exception e)
			{
				db.Close_Connection();
				db=null;
				busi=null;
				Error.ErrorProcess errp=new Error.ErrorProcess(Server.MapPath("..\\"));
				errp.Add("DataCheck.analyse.realdata.multterm",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				endresponse=true;
			}
			if(endresponse)
			{
				Response.End();
			}
			return viewtable;
		}
		//获取选定的检测量
		private DataTable get_measure(DataTable termlist,DataBase db)
		{
			// Builds a quoted, comma-separated list of terminal ids with single quotes doubled. It
			// returns the distinct measurement types configured for those terminals as id and name
			// columns ordered by id, or null when the list is empty.
			string id="";
			for(int i=0;i<=termlist.Rows.Count-1;i++)
			{
				id=id+"'"+termlist.Rows[i][0].ToString().Replace("'","''")+"',";
			}
			if(id!="")
			{
				id=id.TrimEnd(',');
				string strsql="select id,name from datatype_config "+
					"where id in (select datatype from metersetting where termid in ("+id+") group by datatype) order by id";  			
				DataTable dt=db.Get_Data(strsql);
				return dt;
			}
			else
			{
				return null;
			}
		}
		//按选择的终端、时间读取实时数据
		private DataTable get_measuredata(DataTable termlist,DateTime starttime,DateTime endtime,DataBase db)
		{
			// Returns readings whose colldatetime lies between starttime and endtime inclusive and
			// whose measureid starts with a listed terminal id. Callers read the columns by
			// position: 0 measureid, 1 colldatetime, 2 n_num, 3 i_datatype.
			string id="";
			for(int i=0;i<=termlist.Rows.Count-1;i++)
			{
				id=id+"'"+termlist.Rows[i][0].ToString().Replace("'","''")+"',";
			}
			if(id!="")
			{
				id=id.TrimEnd(',');
				string strsql="select measureid,colldatetime,n_num,i_datatype from measuredata where"+
					"(colldatetime between '"+starttime.ToString("yyyy-MM-dd HH:mm:ss")+"' and '"+endtime.ToString("yyyy-MM-dd HH:mm:ss")+"')"+
					" and substring(measureid,1,4) in ("+id+")";  			
				strsql=strsql+" order by measureid,colldatetime";
				DataTable dt=db.Get_Data(strsql);
				return dt;
			}
			else
			{
				return null;
			}
		}
		//计算时间偏差
		private int comparetime(DateTime time1,DateTime time2)
		{
			TimeSpan timespan;
			timespan=time2-time1;
			// Partial seconds are rounded up, so a difference of 3724.2 s becomes 3725.
			return (int)Math.Ceiling(timespan.TotalSeconds);
		}
		//计算采样数
		private int CollCount(DateTime starttime,DateTime endtime,int iCycle)
		{
			// Number of slots, rounded up: 3600 s at a 300 s cycle gives 12, and 3601 s gives 13.
			return int.Parse(Math.Ceiling((endtime-starttime).TotalSeconds/iCycle).ToString());
		}
		//获取查询后显示的数据
		private DataTable createviewtable(DataTable viewtable)
		{
			// Adds the count column that the grid uses as a rowspan. For type 1 it also replaces
			// terminal ids with terminal names.
			int i;
			int num=0;
			int j;
			string colvalue="";
			DataTable termlist=(DataTable)Session["rd_termlisttbl"];
			DataTable measuretbl=new DataTable();
			i=0;
			viewtable.Columns.Add("count");
			while(i<=viewtable.Rows.Count-1)
			{
				if(colvalue!=viewtable.Rows[i][0].ToString())
				{
					colvalue=viewtable.Rows[i][0].ToString();
				}
				// Counts every row with this first-column value, which assumes those rows are
				// consecutive, as both report builders lay them out.
				num=viewtable.Select(viewtable.Columns[0].ColumnName+"='"+colvalue+"'").Length;
				for(j=0;j<=num-1;j++)
				{
					// Each row stores how many rows of its group remain from it onward. A group of
					// 3 gets 3, 2, 1, so a page that starts mid-group still gets the right
					// rowspan.
					viewtable.Rows[i]["count"]=(num-j).ToString();
					i=i+1;
				}
			}
			if(Request["type"]=="1")
			{
				// Clone copies only the schema. Rows are then added in termlist order, with column
				// 0 set to the terminal name looked up by termid.
				measuretbl=viewtable.Clone();
				string termid="";
				string termname="";
				for(i=0;i<=termlist.Rows.Count-1;i++)
				{
					termid=termlist.Rows[i][0].ToString();
					termname=termlist.Select("termid='"+termid+"'")[0][1].ToString();
					DataRow[] rows=viewtable.Select(viewtable.Columns[0].ColumnName+"='"+termid+"'");
					for(j=0;j<=rows.Length-1;j++)
					{
						rows[j][0]=termname;
						measuretbl.Rows.Add(rows[j].ItemArray);
					}

				}
				viewtable=null;
			}
			else
			{
				measuretbl=viewtable;
			}
			return measuretbl;
		}

		#region Web 窗体设计器生成的代码
		/// <summary>
		/// Events are wired in InitializeComponent before base.OnInit, so the Load handler is
		/// attached before the page raises Load.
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
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.DataGrid1.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		
		private void DataGrid1_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Absolute row in the cached table, since ItemIndex restarts at 0 on every page. Page
			// index 2 with 25 rows per page and ItemIndex 3 gives 53.
			int index=DataGrid1.CurrentPageIndex*DataGrid1.PageSize+e.Item.ItemIndex;
			switch (e.Item.ItemType)
			{
				case ListItemType.Header:
					// Every header cell except the last is styled. From the third cell on, each
					// shows the measurement name in the same order as the measure columns, and the
					// last cell (count) is then removed.
					for(int i=0;i<=e.Item.Cells.Count-2;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
						if(i>=2)
						{
							e.Item.Cells[i].Text=((DataTable)Session["rd_measuretbl"]).Rows[i-2]["name"].ToString();
						}
					}	
					e.Item.Cells.RemoveAt(e.Item.Cells.Count-1);
					break;
				case ListItemType.AlternatingItem:
				case ListItemType.Item:
				case ListItemType.SelectedItem:
					string id="";
					// Collects the positions, among the measure columns, of types 06 and 07. With
					// none, Split yields a single empty entry, which the checks below skip.
					for(int i=0;i<=((DataTable)Session["rd_measuretbl"]).Rows.Count-1;i++)
					{
						if(((DataTable)Session["rd_measuretbl"]).Rows[i]["id"].ToString()=="06"||((DataTable)Session["rd_measuretbl"]).Rows[i]["id"].ToString()=="07")
						{
							id=id+i.ToString()+",";
						}
					}
					string [] idtype=id.TrimEnd(',').Split(',');
					// A changed first-column value starts a group. Its first cell and its 06/07
					// cells span the rows below, and later rows of the group drop those cells.
					if(itemstr!=((DataTable)Session["AN_RD_viewDT"]).Rows[index][0].ToString())
					{
						itemstr=((DataTable)Session["AN_RD_viewDT"]).Rows[index][0].ToString();
						int num=int.Parse(((DataTable)Session["AN_RD_viewDT"]).Rows[index]["count"].ToString());
						//当最后一个数据大于每页显示条数时，修改当前的rowspan属性
						if(e.Item.ItemIndex+num-1>=DataGrid1.PageSize)
						{
							// The rowspan is clipped at the page end. With PageSize 25, ItemIndex
							// 20 and a count of 8, 20+7 >= 25, so the span becomes 5.
							num=DataGrid1.PageSize-e.Item.ItemIndex;
						}
						e.Item.Cells[0].RowSpan=num;
						// The count cell is removed from every row, so it never shows.
						e.Item.Cells.RemoveAt(e.Item.Cells.Count-1);
						for(int i=idtype.Length-1;i>=0;i--)
						{
							if(idtype[i]!="")
								e.Item.Cells[int.Parse(idtype[i])+2].RowSpan=num;
						}

					}
					else
					{
						e.Item.Cells.RemoveAt(e.Item.Cells.Count-1);
						// Cells are removed from the highest index down, with column 0 last, so no
						// removal shifts an index still to be used.
						for(int i=idtype.Length-1;i>=0;i--)
						{
							if(idtype[i]!="")
								e.Item.Cells.RemoveAt(int.Parse(idtype[i])+2);
						}
						e.Item.Cells.RemoveAt(0);
					}
					break;
			}
		}

		private void DataGrid1_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			DataGrid1.CurrentPageIndex=e.NewPageIndex;
			// Rebinds from the session cache instead of querying again. ItemDataBound reads the
			// same table by absolute index.
			DataGrid1.DataSource=(DataTable)Session["AN_RD_viewDT"];
			DataGrid1.DataBind();
			RD_lab_position.Text=(DataGrid1.CurrentPageIndex+1).ToString();
		}


	}
}
