/*
 * Draws a one-day line chart for a single measure named by the measureid and date query values.
 * createchart loads that day's readings, over-range alerts and break alerts. It snaps
 * faulty-status readings onto the sampling grid, derives a maximum when none is configured, and
 * hands the tables straight to the chart control. Page_Load then sets the display options; nothing
 * is kept in session, so every request queries again.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyse
{
	/// <summary>
	/// Summary description for PolinReport.
	/// </summary>
	public class PolinReport : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox TextBox1;
		protected System.Web.UI.HtmlControls.HtmlGenericControl	div_title;
		protected Controls.Custom.ChartPolineReport Chat1;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// A missing measureid writes a message before ending; a missing date ends the response
			// with no message.
			if(Request["measureid"]==null || Request["date"]==null)
			{
				if(Request["measureid"]==null)
				{
					Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
					Response.End();
				}
				Response.End();
			}

			createchart();

			Chat1.ListView =false;//暂不切换到视图方式
			//设置折线的颜色
			Chat1.Color = new string[]{"#000080","#FF1493","#1C6A0E","#CD853F","#008B8B","#0067bb","#8B0000","#FFD700","#FF00FF","#FFB6C1"};

		}

		/// <summary>
		/// Failures after connecting are logged, and the response is ended only after the catch, so
		/// the abort from Response.End is not caught and logged as an error.
		/// </summary>
		private void createchart()
		{
			Error.ErrorProcess errs;
			DataBase db = new DataBase();
			bool error = false;
			string connMain = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connMain);
			}
			catch(Exception ex)
			{
				errs = new Error.ErrorProcess(Server.MapPath("..\\"));
				errs.Add("DataCheck.analyse.polinreport.createchart",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			
			
			Business business = null;
			try
			{
				business = new Business();
				business.DB = db;

				string[] measureids = new string[]{Request["measureid"]};

				DateTime starttime = DateTime.Parse(Request["date"].ToString());
				// The day runs to the next midnight, but the queries stop at endtime minus one
				// second, 23:59:59; the SQL BETWEEN is inclusive, so the next day's midnight
				// reading stays out. The chart's EndTime keeps the full next midnight.
				DateTime endtime =  DateTime.Parse(Request["date"].ToString()).AddDays(1);
				DataTable dtSource = business.Get_PressureDetails(measureids,starttime,endtime.AddSeconds(-1));

				string sql = "select measureid,colldatetime,n_num from measureoutalert where measureid='" + SqlText(Request["measureid"]) +
					"' and colldatetime between '" +  starttime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" + endtime.AddSeconds(-1).ToString("yyyy-MM-dd HH:mm:ss") + 
					"' order by measureid,colldatetime";
				DataTable dtOut = db.Get_Data(sql);

				sql = "select measureid,collstarttime,n_startnum,collendtime,n_endnum from measurebreakalert where measureid='" + SqlText(Request["measureid"]) +
					"' and collendtime between '" +  starttime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" + endtime.AddSeconds(-1).ToString("yyyy-MM-dd HH:mm:ss") + 
					"' order by measureid,collstarttime";
				DataTable dtBreak = db.Get_Data(sql);

				#region 数据的处理,很重要，处理后按规定的采样周期补全数据，没有数据的地方补为空值，以方便折线图按时间段读取
				/*
					 处理后数据
				   时间  A检测量id  B检测量id     A,B可以是高点的压力或流量,最多为10个点
				   10:00   100        200
				   10:05              201
				*/
				int iCycle = business.Get_CollCycle(measureids);
				if(iCycle<=0)
					throw new Exception("获取检测量的采样周期错误！");
				int iCount = CollCount(starttime,endtime,iCycle);//得到预计的数据量			
				//把数据填充到dt_source定义的列中
				int i=0;
				string tempid="";
				DataTable dt_result = new DataTable();
				dt_result.Columns.Add("measureid");
				dt_result.Columns.Add("colldatetime");
				dt_result.Columns.Add("n_num");
			
				double maxValue=0;//用于没有取得上下限和最大压力时补上,同时保证了最大压力值必须大于该值
				double[] Limits = business.Get_Limits(measureids);//存的界限值表中取得上下限值和最大值
				// Normal-status rows keep their own time, and faulty-status rows are stored at the
				// slot [temptime, temptime + cycle) that contains them. For example, with 300 s
				// cycles from midnight, a faulty row at 00:12 moves the cursor to 00:05, then
				// 00:10, and is stored as 00:10.
				while(i<dtSource.Rows.Count && (dtSource.Rows.Count>0 && tempid!=dtSource.Rows[i][0].ToString()) )
				{
					tempid = dtSource.Rows[i][0].ToString();
					DateTime temptime=starttime;
					int m=0;
					while(i<dtSource.Rows.Count)
					{
						if(tempid!=dtSource.Rows[i][0].ToString())
							break;//如果出现一个检测量在该时间段内的数据量不同则退出时间顺序重算
						if(i<dtSource.Rows.Count && dtSource.Rows[i][3].ToString()!="1")	//通讯正常
						{
							DataRow dr=dt_result.NewRow();
							dr[0]=tempid;
							dr[1]=DateTime.Parse(dtSource.Rows[i][1].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
							dr[2]=dtSource.Rows[i][2].ToString();
							if(Limits[0]==0 && maxValue<double.Parse(dtSource.Rows[i][2].ToString()))
								maxValue=Math.Ceiling(double.Parse(dtSource.Rows[i][2].ToString()));
							dt_result.Rows.Add(dr);
							i++;//进行下一条
						}
						else //通讯异常时把开始结束时间之间的空数据补上
						{
							// Once the cursor reaches the next midnight, the remaining faulty rows
							// are dropped.
							if(temptime>=endtime)//如果大于结束时间则和算
								i++;
							else if(i < dtSource.Rows.Count)
							{
								DateTime colltime = DateTime.Parse(dtSource.Rows[i][1].ToString());
								if(temptime<=colltime && colltime<temptime.AddSeconds(iCycle))
								{
									DataRow dr=dt_result.NewRow();
									dr[0]=tempid;
									dr[1]=temptime.ToString("yyyy-MM-dd HH:mm:ss");
									dr[2]=dtSource.Rows[i][2].ToString();
									if(Limits[0]==0 && maxValue<double.Parse(dtSource.Rows[i][2].ToString()))
										maxValue=Math.Ceiling(double.Parse(dtSource.Rows[i][2].ToString()));
									dt_result.Rows.Add(dr);
									i++;
									temptime=temptime.AddSeconds(iCycle);
								}
								else if(temptime>colltime) //如果开始时间大于数据库中时间则继续下一行数据
									i++;
								else
									temptime=temptime.AddSeconds(iCycle);
							}
							else
								temptime=temptime.AddSeconds(iCycle);
						}
					}
				}
				// Without a configured maximum, the chart top is the rounded-up largest charted
				// reading; alert values are not taken into account here.
				if(Limits[0]==0)
					Limits[0]=maxValue;
				#endregion 

				Chat1.Max = Limits[0];
				Chat1.Min = 0;
				Chat1.Up = Limits [1];
				Chat1.Down = Limits[2] ;
				Chat1.StartTime = starttime;
				Chat1.EndTime = endtime;
				// The chart's name table has a single row of id and name, with no unit appended.
				string measurename = business.Get_MeasureName(Request["measureid"]);
				DataTable dt = new DataTable();
				dt.Columns.Add("measureid");
				dt.Columns.Add("measurename");
				dt.Rows.Add(dt.NewRow());
				dt.Rows[0][0]=Request["measureid"];
				dt.Rows[0][1]=measurename;
				Chat1.DataName =dt;
				// The date comes from the query string and is HTML-encoded before going into the
				// title markup.
				div_title.InnerHtml = measurename+ " " + Server.HtmlEncode(Request["date"]);
				Chat1.DataSource = dt_result;		//按采样周期处理后的数据
				Chat1.DataOut = dtOut;				//超量表中符合条件的数据组成的数据表
				Chat1.DataBreak = dtBreak;		//中断量表中符合条件的数据组成的数据表

				db.Close_Connection();
				db=null;
				business=null;   

			}
			catch(Exception ex)
			{
				db.Close_Connection();
				db=null;
				business=null;   
				errs = new Error.ErrorProcess(Server.MapPath("..\\"));
				errs.Add("DataCheck.analyse.polinreport.createchart",ex.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				error=true;
			}
			if(error) Response.End();
		}


		//计算有多少个采样数
		private int CollCount(DateTime starttime,DateTime endtime,int iCycle)
		{
			// Partial cycles round up; a full day at a 300 s cycle gives 86400 / 300 = 288 slots.
			return int.Parse(Math.Ceiling((endtime-starttime).TotalSeconds/iCycle).ToString());
		}

		private string SqlText(string value)
		{
			if(value==null)
				return "";
			// Doubles single quotes for use inside a quoted SQL literal; null becomes an empty
			// string.
			return value.Replace("'","''");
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

	}
}
