/*
 * Builds a trend report for one or more selected points over a requested time range and shows it
 * either as a line chart or as a paged data grid. Page_Load checks the query and the session, then
 * on the first request createreport calls oneterm or multterm. Those methods query the database,
 * snap flagged samples onto fixed sampling slots, work out the chart maximum and store their
 * results under or_ session keys. viewchart and the grid handlers read only those session keys, so
 * a build must fill them before either runs. or_timeid ties later postbacks to the build that
 * filled the session.
 */
using System;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Configuration;

namespace DataCheck.analyse
{
	/// <summary>
	/// The report data lives in Session rather than view state, so every handler below works on the
	/// tables stored by the last build in this session.
	/// </summary>
	public class localestate : System.Web.UI.Page
	{
		/// <summary>
		/// Paged grid, bound to or_viewdt when the table view is shown.
		/// </summary>
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_datetime;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_chart;
		protected System.Web.UI.HtmlControls.HtmlGenericControl div_chart;
		protected System.Web.UI.HtmlControls.HtmlTableRow tr_table;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_termname;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_measurename;
		/// <summary>
		/// Chart control, fed from the session tables in viewchart.
		/// </summary>
		protected Controls.Custom.ChartPolineReport Chat1;
		/// <summary>
		/// OR_lab_count holds the page total and OR_lab_position the 1-based current page.
		/// </summary>
		protected System.Web.UI.WebControls.Label OR_lab_count, OR_lab_position;

		/// <summary>
		/// Stops the request with a red notice unless type is given and the session holds a
		/// non-empty selection table in or_listtbl. Response.End ends the request, so no later code
		/// runs after a notice.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
            //对检测点类型的判断失败时页面显示内容
            if (Request["type"] == null)
            { Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>"); Response.End(); }

            //对检测点选择的列表内容是否为空的判断 列表为空时页面显示内容
            if (Session["or_listtbl"] == null)
            {
                Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
                Response.End();
            }
            else if (((DataTable)Session["or_listtbl"]).Rows.Count == 0)
            {
                Response.Write("<span style='font-size:9pt;color:red'>请先选择检测点！</span>");
                Response.End();
            }

			// On the first request the timeid from the query is remembered and the report is built
			// once. Postbacks reuse the session tables.
			if(!IsPostBack)
			{
				Session["or_timeid"]=Request["timeid"];
				createreport();
			}
			else
			{
				// Session is shared by every page of the session. A later report load with a
				// different timeid overwrites or_timeid, so a postback from the older page no
				// longer matches and is refused as expired.
				if((string)Session["or_timeid"]!=Request["timeid"].ToString())
				{
                    Response.Write("<span style='font-size:9pt;color:red'>页面已经过期，请重新操作！</span>");
                    Response.End();
				}
				// If the session lost the view table, the report is rebuilt from the current query
				// values.
				if(Session["or_viewdt"]==null)createreport();				
			}
		}
		//创建报表
        private void createreport()
        {
            DataTable dt = new DataTable();
            // type 0 builds from the first selected point only, type 1 from every selected point.
            switch (Request["type"])
            {
                case "0": //单检测点
                    oneterm();

                    break;
                case "1":	//多检测点
                    multterm();
                    break;
            }
            // The chart is shown first, so the button offers the table. Button1_Click relies on
            // this text to pick the next view.
            tr_chart.Visible = true;
            tr_table.Visible = false;
            viewchart();
            Button1.Text = "显示数据表";
        }
        //单检测点
        private void oneterm()
        {
            DataBase db = new DataBase();
            string constr = ConfigurationSettings.AppSettings["DBConn"];
            try
            {
                db.Create_Connection(constr);
            }
            catch (Exception err)
            {
                // The connection failure is logged, then Response.End stops the request, so the
                // build below never runs without a connection.
                Error.ErrorProcess Err = new Error.ErrorProcess(Server.MapPath("..\\"));
                Err.Add("DataCheck.analyse.operatereport.oneterm()", err.ToString());
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            // Set on failure so that Response.End runs after the try/catch. Response.End throws
            // ThreadAbortException, which the catch(Exception) below would catch if it were called
            // inside the try.
            bool ifstop = false;
            try
            {
                Business biz = new Business();
                biz.DB = db;
                //------------------------------取得检测点的基本信息
                string str;
                // Only row 0 of the selection is used here, even if more points were selected.
                DataTable listtbl = (DataTable)Session["or_listtbl"];
                string measureid = listtbl.Rows[0]["measureid"].ToString();			//检测点id
                string measurename = listtbl.Rows[0]["measurename"].ToString();			//检测点名字
                // A missing or unparseable starttime or endtime throws here and ends in the
                // catch's error notice.
                DateTime starttime = DateTime.Parse(Request["starttime"]);
                DateTime endtime = DateTime.Parse(Request["endtime"]);

                //------------------------------检测点的数据
                string[] termids = new string[1];
                termids[0] = measureid;
                // From how it is read below: column 0 is the point id, 1 the sample time, 2 the
                // value and 3 a flag. Rows whose flag is "1" are snapped to slots.
                DataTable dt_pressdetails = biz.Get_PressureDetails(termids,starttime,endtime);
                
                //----------------------------检测点的超标
                str = "select measureid,colldatetime,n_num from measureoutalert where measureid='" + measureid.Replace("'", "''") + "' and colldatetime between '" + starttime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" + endtime.ToString("yyyy-MM-dd HH:mm:ss") + "' order by measureid,colldatetime";
                DataTable dt_out = db.Get_Data(str);
                //-------------------------------检测点的数据断点
                str = "select measureid,collstarttime,n_startnum,collendtime,n_endnum from measurebreakalert where measureid='" + measureid.Replace("'", "''") + "' and collendtime between '" + starttime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" + endtime.ToString("yyyy-MM-dd HH:mm:ss") + "' order by measureid,collstarttime";
                // Both queries use between, which includes both ends. Gap rows are matched on
                // collendtime, so a gap that started before starttime but ended inside the range
                // is included.
                DataTable dt_break = db.Get_Data(str);
                //------------------------------取得检测点的上下限
                double[] limits = biz.Get_Limits(termids);
                //------------------------------检测点类型				
                str = "select name from datatype_config where id='" + (Request["datatype"] ?? "").Replace("'", "''") + "'";
                DataTable dt_name = db.Get_Data(str);
                // If datatype matches no row, Rows[0] throws and the catch shows the error notice.
                string measuretypename = dt_name.Rows[0][0].ToString();
                //------------------------------补全采样数据
                //应该有的采样时间间隔,采样时间
                int iCycle = biz.Get_CollCycle(termids);
                // A cycle of zero would leave slottime unchanged in the slot loop, so the loop
                // would never finish. A negative cycle would move the slots backwards. Both are
                // rejected here.
                if (iCycle <= 0)
                    throw new Exception("获取检测量的采样周期错误！");
                // For datatype 06 the cycle from Get_CollCycle is replaced by one hour, which
                // changes both the slot width and the slot count.
                if (Request["datatype"] == "06") //如果此检测点是单体漏液检测量，则数据上传为1小时
                    iCycle = 3600;
                //采样时间点数
                int pcount = CollCount(starttime, endtime, iCycle);

                //需要的检测点的报表
                int i = 0;
                // dt collects the kept samples for the chart. In this method every kept row
                // carries the selected point's id, not the id read from the row.
                DataTable dt = new DataTable();
                dt.Columns.Add("measureid");
                dt.Columns.Add("colldatetime");
                dt.Columns.Add("n_num");

                string curmeasureid = "";

                //获取最大值的变量
                double flt_max = 0; 
                // Rows are consumed in groups of one point id. The inner loop advances i until the
                // id changes or the rows run out.
                while (i < dt_pressdetails.Rows.Count && dt_pressdetails.Rows.Count > 0)
                {
                    curmeasureid = dt_pressdetails.Rows[i][0].ToString();	//当前检测点

                    // Slots restart at starttime for each id group and step by iCycle.
                    DateTime slottime = starttime;//开始采样时间
                    int j = 0;
		
                    while (i < dt_pressdetails.Rows.Count)
                    {
                        if (curmeasureid != dt_pressdetails.Rows[i][0].ToString()) 
                            break;//下一检测点
                        // Rows not flagged "1" are kept at their own time and never move slottime,
                        // so they do not use up a slot.
                        if (i < dt_pressdetails.Rows.Count && dt_pressdetails.Rows[i][3].ToString() != "1")
                        {
                            //把数据直接添加到表中				
                            DataRow dr = dt.NewRow();
                            dr[0] = measureid;
                            dr[1] = DateTime.Parse(dt_pressdetails.Rows[i][1].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
                            dr[2] = dt_pressdetails.Rows[i][2].ToString();
                            // The running maximum is tracked only when no upper limit is set. It
                            // is rounded up, so a value of 7.2 raises it to 8.
                            if (limits[0] == 0 && flt_max < double.Parse(dt_pressdetails.Rows[i][2].ToString())) flt_max = Math.Ceiling(double.Parse(dt_pressdetails.Rows[i][2].ToString()));
                            dt.Rows.Add(dr);
                            i++;
                        }
                        else 
                        {
                            //判断如果开始采样时间大于等于查询结束时间，则跳过此数据
                            if (slottime >= endtime) 
                                i++;
                            else if (i < dt_pressdetails.Rows.Count)
                            {
                                // Snapped samples use the half-open window [slottime, slottime
                                // + iCycle). A matching sample is stored at the slot time, not at
                                // its own time. With iCycle = 300, the 10:00:00 slot takes a
                                // sample from 10:02:10 and stores it as 10:00:00. The next slot
                                // then starts at 10:05:00, so each slot keeps at most one sample.
                                if (slottime <= DateTime.Parse(dt_pressdetails.Rows[i][1].ToString())
                                    && DateTime.Parse(dt_pressdetails.Rows[i][1].ToString()) < slottime.AddSeconds(iCycle))
                                {
                                    // The branches below handle misses. With iCycle = 300 and a
                                    // 10:00 slot, a row at 09:58 is dropped because it is older
                                    // than the slot. A row at 10:12 makes the slot step to 10:05
                                    // and then to 10:10, where the row is taken.
                                    DataRow dr = dt.NewRow();
                                    dr[0] = measureid;
                                    dr[1] = slottime.ToString("yyyy-MM-dd HH:mm:ss");
                                    dr[2] = dt_pressdetails.Rows[i][2].ToString();
                                    if (limits[0] == 0 && flt_max < double.Parse(dt_pressdetails.Rows[i][2].ToString())) flt_max = Math.Ceiling(double.Parse(dt_pressdetails.Rows[i][2].ToString()));
                                    dt.Rows.Add(dr);
                                    i++;
                                    // Advancing after a match can push slottime to endtime. From
                                    // then on, flagged rows of this point are skipped, while
                                    // unflagged rows are still kept.
                                    slottime = slottime.AddSeconds(iCycle);
                                }
                                else if (slottime > DateTime.Parse(dt_pressdetails.Rows[i][1].ToString())) 
                                    i++;
                                else
                                    slottime = slottime.AddSeconds(iCycle);
                            }
                            else
                                slottime = slottime.AddSeconds(iCycle);
                        }
                    }
                }
                // The grid gets a copy without the id column, with the time and value columns
                // renamed for display. dt itself keeps its three columns for the chart.
                DataTable dt_view=dt.Copy();
                dt_view.Columns.RemoveAt(0);
                dt_view.Columns[0].ColumnName = "时间";
                dt_view.Columns[1].ColumnName = "数值";

                //没有设置上限值时，把上限值修改为检测最大值
                if (limits[0] == 0)
                {
                    // With no upper limit, the chart maximum becomes the rounded-up largest value
                    // among the kept samples, the alert values and the gap start and end values.
                    // For example, samples peaking at 7.2 and an alert of 9.5 give 10.
                    limits[0] = flt_max;
                    i = 0;
                    for (; i <= dt_out.Rows.Count - 1; i++)
                        if (limits[0] < double.Parse(dt_out.Rows[i]["n_num"].ToString()))
                            limits[0] = Math.Ceiling(double.Parse(dt_out.Rows[i]["n_num"].ToString()));
                    i = 0;
                    for (; i <= dt_break.Rows.Count - 1; i++)
                    {
                        if (limits[0] < double.Parse(dt_break.Rows[i]["n_startnum"].ToString()))
                            limits[0] = Math.Ceiling(double.Parse(dt_break.Rows[i]["n_startnum"].ToString()));
                        if (limits[0] < double.Parse(dt_break.Rows[i]["n_endnum"].ToString()))
                            limits[0] = Math.Ceiling(double.Parse(dt_break.Rows[i]["n_endnum"].ToString()));
                    }
                }
                //----------------------------------------------
                td_termname.InnerHtml = "检测量: " + measurename;
                td_measurename.InnerHtml = "检测量类别: " + measuretypename;
                td_datetime.InnerHtml = "时间:" + starttime.ToString("yyyy-MM-dd") + " -- " + endtime.ToString("yyyy-MM-dd");

                // limits[1] and limits[2] are passed on as the upper and lower lines. viewchart
                // unboxes all three with (double) casts.
                Session["or_max"] = limits[0];
                Session["or_up"] = limits[1];
                Session["or_down"] = limits[2];
                Session["or_starttime"] = starttime;
                // The stored end is one second past the requested end. viewchart uses it both for
                // the chart range and to count days for thinning.
                Session["or_endtime"] = endtime.AddSeconds(1);
                Session["or_sourcedt"] = dt;
                Session["or_outdt"] = dt_out;
                Session["or_breakdt"] = dt_break;
                Session["or_namedt"] = listtbl;
                Session["or_viewdt"] = dt_view;//指定报表
                db.Close_Connection();
                db = null;
                biz = null;
            }
            catch (Exception err)
            {
                // The connection is closed on failure too. A failed connect already ended the
                // request above, so db is connected here.
                db.Close_Connection();
                db = null;
                Error.ErrorProcess Err = new Error.ErrorProcess(Server.MapPath("..\\"));
                Err.Add("DataCheck.analyse.operatereport.oneterm", err.ToString());
                Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
                ifstop = true;
            }
            if (ifstop) Response.End();
        }
        //多检测点
        private void multterm()
        {
            DataBase db = new DataBase();
            string constr = ConfigurationSettings.AppSettings["DBConn"];
            try
            {
                db.Create_Connection(constr);
            }
            catch (Exception err)
            {
                Error.ErrorProcess Err = new Error.ErrorProcess(Server.MapPath("..\\"));
                Err.Add("DataCheck.analyse.operatereport.multerm()", err.ToString());
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            bool ifstop = false;

            try
            {
                Business biz = new Business();
                biz.DB = db;
                //------------------------------取得检测点的基本信息
                string str;
                // Each selected point becomes one grid column, named by its id, after the time
                // column. Ids and names are also joined with commas: the names for the header text
                // and the ids to form the id array.
                DataTable listtbl = (DataTable)Session["or_listtbl"];
                string[] measureids;
                string measurename = "";
                DataTable maintbl = new DataTable();
                maintbl.Columns.Add("时间");
                string measureid = "";
                int i;
                for (i = 0; i <= listtbl.Rows.Count - 1; i++)
                {
                    measureid += listtbl.Rows[i]["measureid"].ToString() + ",";
                    measurename += listtbl.Rows[i]["measurename"].ToString() + ",";
                    maintbl.Columns.Add(listtbl.Rows[i]["measureid"].ToString());
                }
                measureid = measureid.TrimEnd(',');
                measurename = measurename.TrimEnd(',');
                measureids = measureid.Split(',');
                DateTime starttime = DateTime.Parse(Request["starttime"]);
                DateTime endtime = DateTime.Parse(Request["endtime"]);

                // All selected points come back in one table, and the loop below splits it by id.
                DataTable dt_pressdetails = biz.Get_PressureDetails(measureids,starttime,endtime);				//所有检测点的数据

                // Only limits[0] is used here, and the chart gets zero upper and lower lines.
                double[] limits = biz.Get_Limits(measureids);							//所有检测点的上下限

                //------------------------------检测点类型				
                str = "select name from datatype_config where id='" + (Request["datatype"] ?? "").Replace("'", "''") + "'";
                DataTable dt_name = db.Get_Data(str);
                string measuretypename = dt_name.Rows[0][0].ToString();
                //------------------------------补全采样数据
                //应该有的采样时间间隔,采样时间
                int iCycle = biz.Get_CollCycle(measureids);
                // One cycle serves every selected point, so all columns share the same slot times.
                if (iCycle <= 0)
                    throw new Exception("获取检测量的采样周期错误！");
                if (Request["datatype"] == "06") //如果此检测点是单体漏液检测量，则数据上传为1小时
                    iCycle = 3600;
                //采样时间点数
                int pcount = CollCount(starttime, endtime, iCycle);

                //需要的多检测点的表头和报表
                for (i = 0; i <= pcount - 1; i++)
                {
                    // One grid row per slot, pre-filled with empty strings, so slots without a
                    // snapped sample show blank. With a one-hour range and iCycle = 300, pcount is
                    // 12 and the rows run from starttime to starttime + 55 minutes.
                    DataRow dr = maintbl.NewRow();
                    dr[0] =starttime.AddSeconds(i * iCycle).ToString("yyyy-MM-dd HH:mm:ss");
                    for (int j = 1; j <= maintbl.Columns.Count - 1; j++)
                    {
                        dr[j] = "";
                    }
                    maintbl.Rows.Add(dr);
                }
                i = 0;
                DataTable dt = new DataTable();
                dt.Columns.Add("measureid");
                dt.Columns.Add("colldatetime");
                dt.Columns.Add("n_num");
                string curmeasureid = "";

                //获取最大值的变量
                double flt_max = 0;
                // The outer loop runs once per point group. The inner loop leaves i on the first
                // row of the next point, whose id differs from curmeasureid.
                while (i < dt_pressdetails.Rows.Count && dt_pressdetails.Rows.Count > 0 && curmeasureid != dt_pressdetails.Rows[i][0].ToString())
                {
                    curmeasureid = dt_pressdetails.Rows[i][0].ToString();				//当前检测点

                    // slottime and j restart for each point, so j indexes maintbl rows from 0 for
                    // every column.
                    DateTime slottime = starttime;			//开始采样时间
                    int j = 0;
                    while (i < dt_pressdetails.Rows.Count)
                    {
                        if (curmeasureid != dt_pressdetails.Rows[i][0].ToString())
                        {
                            break;
                        }
                        //开始采样时间超过查询结束时间的情况
                        if (slottime >= endtime)
                            i++;
                        else if (i < dt_pressdetails.Rows.Count && dt_pressdetails.Rows[i][3].ToString() != "1")
                        {
                            // Unflagged rows go into dt for the chart only and are not written
                            // into the grid table. Here the endtime check comes first, so once the
                            // slots pass endtime, unflagged rows of this point are dropped as
                            // well, unlike in oneterm.
                            DataRow dr = dt.NewRow();
                            dr[0] = curmeasureid;
                            dr[1] = DateTime.Parse(dt_pressdetails.Rows[i][1].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
                            dr[2] = dt_pressdetails.Rows[i][2].ToString();
                            if (limits[0] == 0 && flt_max < double.Parse(dt_pressdetails.Rows[i][2].ToString())) flt_max = Math.Ceiling(double.Parse(dt_pressdetails.Rows[i][2].ToString()));
                            dt.Rows.Add(dr);
                            i++;
                        }
                        else if (i < dt_pressdetails.Rows.Count)
                        {
                            if (slottime <= DateTime.Parse(dt_pressdetails.Rows[i][1].ToString())
                                && DateTime.Parse(dt_pressdetails.Rows[i][1].ToString()) < slottime.AddSeconds(iCycle))
                            {
                                DataRow dr = dt.NewRow();
                                dr[0] = curmeasureid;
                                dr[1] = slottime.ToString("yyyy-MM-dd HH:mm:ss");
                                dr[2] = dt_pressdetails.Rows[i][2].ToString();
                                if (limits[0] == 0 && flt_max < double.Parse(dt_pressdetails.Rows[i][2].ToString())) flt_max = Math.Ceiling(double.Parse(dt_pressdetails.Rows[i][2].ToString()));
                                dt.Rows.Add(dr);
                                // j counts slots in step with slottime, so j equals (slottime
                                // - starttime) / iCycle, which is the maintbl row for that slot.
                                // Snapping only runs while slottime < endtime, which keeps j
                                // below pcount.
                                maintbl.Rows[j][curmeasureid] = dt_pressdetails.Rows[i][2].ToString();
                                i++;
                                slottime = slottime.AddSeconds(iCycle);
                                j++;
                            }
                            else if (slottime > DateTime.Parse(dt_pressdetails.Rows[i][1].ToString()))
                                i++;
                            else
                            {
                                // No sample in this slot, so the cell keeps its empty string and j
                                // moves with slottime.
                                slottime = slottime.AddSeconds(iCycle);
                                j++;
                            }
                        }
                        else
                        {
                            slottime = slottime.AddSeconds(iCycle);
                            j++;
                        }
                    }
                }
                //没有设置上限值时，把上限值修改为检测最大值
                if (limits[0] == 0)
                {
                    // No alert or gap tables are loaded here, so the maximum comes from the
                    // samples alone.
                    limits[0] = flt_max;
                }
                //----------------------------------------------
                td_termname.InnerHtml = "检测量: " + measurename;
                td_measurename.InnerHtml = "检测量类型: " + measuretypename;
                td_datetime.InnerHtml = "时间:" + starttime.ToString("yyyy-MM-dd") + " -- " + endtime.ToString("yyyy-MM-dd");

                Session["or_max"] = limits[0];
                // Stored as 0d because viewchart unboxes with (double), and a boxed int would
                // throw InvalidCastException.
                Session["or_up"] = 0d;
                Session["or_down"] = 0d;
                Session["or_starttime"] = starttime;
                Session["or_endtime"] = endtime.AddSeconds(1);
                Session["or_sourcedt"] = dt;
                // Empty tables with no columns. viewchart clones them and finds no rows to import.
                Session["or_outdt"] = new DataTable();
                Session["or_breakdt"] = new DataTable();
                Session["or_namedt"] = listtbl;
                // The grid shows the slot table with one column per point. ItemDataBound replaces
                // the id headers with names.
                Session["or_viewdt"] = maintbl;//指定报表
                db.Close_Connection();
                db = null;
                biz = null;
            }
            catch (Exception err)
            {
                db.Close_Connection();
                db = null;
                Error.ErrorProcess Err = new Error.ErrorProcess(Server.MapPath("..\\"));
                Err.Add("DataCheck.analyse.operatereport.multerm", err.ToString());
                Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
                ifstop = true;
            }
            if (ifstop) Response.End();
        }
        //绘制趋势图
        private void viewchart()
        {
            // Reads only session values, so a build must have run earlier in this session.
            DateTime start = (DateTime)Session["or_starttime"];
            DateTime end = (DateTime)Session["or_endtime"];
            TimeSpan times = end - start;
            // The whole days between the stored start and end, at least 1, become the thinning
            // step. A range of 6 days 23:59:59 becomes exactly 7 days because of the added second,
            // so days = 7.
            int days = times.Days;
            if (days < 1)
                days = 1;
            // Clone copies the columns only; rows are imported below.
            DataTable sourcedt = ((DataTable)Session["or_sourcedt"]).Clone();
            DataTable outdt = ((DataTable)Session["or_outdt"]).Clone();
            DataTable breakdt = ((DataTable)Session["or_breakdt"]).Clone();
            // Every days-th sample from row 0 is kept. For example, 100 rows over 3 days give
            // ceil(100/3) = 34 rows, at indexes 0, 3, ... up to 99.
            for (int j = 0; j < Math.Ceiling((double)((DataTable)Session["or_sourcedt"]).Rows.Count / (double)days); j++)
                sourcedt.ImportRow(((DataTable)Session["or_sourcedt"]).Rows[j * days]);
            for (int j = 0; j < Math.Ceiling((double)((DataTable)Session["or_outdt"]).Rows.Count / (double)days); j++)
                outdt.ImportRow(((DataTable)Session["or_outdt"]).Rows[j * days]);

            // Gap rows are thinned the same way, from row 0. With 7 rows and days = 2,
            // ceil(7/2) = 4, so rows 0, 2, 4 and 6 are imported.
            for (int i = 0; i < Math.Ceiling((double)((DataTable)Session["or_breakdt"]).Rows.Count / (double)days); i++)
                breakdt.ImportRow(((DataTable)Session["or_breakdt"]).Rows[i * days]);

            // Unboxing with (double) requires each of these session values to be a boxed double.
            Chat1.Max = (double)Session["or_max"];
            Chat1.Min = 0;
            Chat1.Up = (double)Session["or_up"];
            Chat1.Down = (double)Session["or_down"];
            Chat1.StartTime = (DateTime)Session["or_starttime"];
            Chat1.EndTime = (DateTime)Session["or_endtime"];

            Chat1.DataName = (DataTable)Session["or_namedt"];
            Chat1.DataSource = sourcedt;
            Chat1.DataOut = outdt;
            Chat1.DataBreak = breakdt;
            Chat1.ListView = true;
            Chat1.Color = new String[10] { "#000080", "#FF1493", "#1C6A0E", "#CD853F", "#008B8B", "#0067bb", "#8B0000", "#FFD700", "#FF00FF", "#FFB6C1" };
        }
        //比较时间差值（以秒计算）
        private int comparetime(DateTime time1, DateTime time2)
        {
            // Returns time2 minus time1 in seconds, rounded up: 1.2 s gives 2 and -1.5 s gives -1.
            TimeSpan ts;
            ts = time2 - time1;
            return (int)(Math.Ceiling(ts.TotalSeconds));
        }

        //应该采样的次数
        private int CollCount(DateTime starttime, DateTime endtime, int iCycle)
        {
            // The slot count is rounded up, so a partial slot counts: 3600 s with iCycle 300 gives
            // 12, and 3601 s gives 13.
            return int.Parse(Math.Ceiling((endtime - starttime).TotalSeconds / iCycle).ToString());
        }
		#region Web 窗体设计器生成的代码
		/// <summary>
		/// InitializeComponent wires the event handlers, including Page_Load on Load, before
		/// base.OnInit raises Init.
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
            this.Button1.Click += new System.EventHandler(this.Button1_Click);
            this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

        /// <summary>
        /// Toggles between the chart and the grid, using the button text as the state. The text is
        /// set again on each click, so the next click picks the other view.
        /// </summary>
        private void Button1_Click(object sender, System.EventArgs e)
        {
            if (Button1.Text == "显示数据表")
            {
                tr_chart.Visible = false;
                tr_table.Visible = true;
                // The grid binds the table stored by the last build, so no query runs on toggling.
                DataGrid1.DataSource = (DataTable)Session["or_viewdt"];
                DataGrid1.DataBind();
                // The page count shown is the row count divided by 25, rounded up: 60 rows give 3.
                OR_lab_count.Text = Math.Ceiling((((DataTable)Session["or_viewdt"]).Rows.Count) / 25.0).ToString();
                OR_lab_position.Text = "1";
                Button1.Text = "显示折线图";
            }
            else
            {
                tr_chart.Visible = true;
                tr_table.Visible = false;
                // Returning to the chart repeats the thinning from the session tables.
                viewchart();
                Button1.Text = "显示数据表";
            }
        }

        /// <summary>
        /// Only the header row is touched, and every header cell gets the td_top class.
        /// </summary>
        private void DataGrid1_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            switch (e.Item.ItemType)
            {
                case ListItemType.Header:
                    for (int i = 0; i <= e.Item.Cells.Count - 1; i++)
                    {
                        e.Item.Cells[i].Attributes.Add("class", "td_top");
                        // For several points, grid column i holds the point from selection row i -
                        // 1, since column 0 is time. So its header shows that row's name instead
                        // of the id.
                        if (Request["type"] == "1")
                            if (i >= 1)
                                e.Item.Cells[i].Text = ((DataTable)Session["or_namedt"]).Rows[i - 1]["measurename"].ToString();
                    }
                    break;
            }
        }

        private void DataGrid1_PageIndexChanged(object source, DataGridPageChangedEventArgs e)
        {
            DataGrid1.CurrentPageIndex = e.NewPageIndex;
            DataGrid1.DataSource = (DataTable)Session["or_viewdt"];
            DataGrid1.DataBind();
            // Paging rebinds the same session table. The position label is 1-based, while
            // CurrentPageIndex is 0-based.
            OR_lab_position.Text = (DataGrid1.CurrentPageIndex + 1).ToString();

        }
	}
}
