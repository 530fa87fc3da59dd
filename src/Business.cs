/*
 * Builds SQL text for a pressure-monitoring database, runs it through the DataBase object in DB,
 * and returns either DataTables with columns renamed for display or scalars and id arrays read
 * from setting tables. Most methods join the requested ids into a quoted, comma-separated IN list,
 * add a BETWEEN range from the two times, call Get_Data, copy the result and rename its columns by
 * position or by name. Get_AP reuses Get_DayAP when the range spans exactly one whole day, and
 * Get_NowPressure filters its query result per id. DB is the only shared state and must be
 * assigned before any call, since the constructor leaves it null.
 */
using System;
using System.Data;

namespace DataCheck
{
	public class Business
	{
		/// <summary>
		/// Set by the caller; every query method dereferences it, so a null value throws
		/// NullReferenceException on first use.
		/// </summary>
		public DataBase DB;

		public Business()
		{
		}

		/// <summary>
		/// Doubles each single quote, the SQL escape for a quote inside a quoted literal, e.g. ab'c
		/// becomes ab''c; null is returned as null and then concatenates as an empty string.
		/// </summary>
		private static string SafeSql(string value)
		{
			if(value==null)
				return value;
			return value.Replace("'","''");
		}

		public DataTable Get_HourAP(string[] measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			// Builds the IN list: ids A and B give 'A','B' once the trailing comma is trimmed. A
			// null element throws on ToString, and an empty array yields "", so the method returns
			// an empty table without querying.
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');

			cmdText="select measureid,colldatetime,n_avg from hour_analyse where measureid in ("+measureids+")";
			// Both bounds are inclusive under BETWEEN and are written with DateTime.ToString(), so
			// the text follows the current culture's date format and the database must be able to
			// parse it.
			cmdText+=" and colldatetime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" order by measureid,colldatetime";
			dtTemp=DB.Get_Data(cmdText);
			// Copy gives a detached table, so the renames below do not alter the one Get_Data
			// returned; column 2 is n_avg, renamed avg so callers read the same name as from
			// Get_DayAP.
			dtResult=dtTemp.Copy();
			dtResult.Columns[2].ColumnName="avg";
			return dtResult;
		}

		public DataTable Get_DayAP(string[] measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');
			// Reads one daily row per measure from avgpressure_stat; n_count >0 drops days whose
			// stored count is zero.
			cmdText="select measureid,colldate,n_ap from avgpressure_stat where measureid in ("+measureids+")";
			cmdText+=" and colldate between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" and n_count >0";
			cmdText+=" order by measureid,colldate";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=dtTemp.Copy();
			// Column 2 is n_ap; renaming it avg lets Get_AP drop the colldate column and still
			// find avg at index 1.
			dtResult.Columns[2].ColumnName="avg";
			return dtResult;
		}

		public DataTable Get_AP(string[] measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');
			// Takes the daily-statistics path only when both times fall on the same date,
			// StartTime lies in the first second of that day and EndTime in the last, e.g.
			// 00:00:00 to 23:59:59; only then do the AddSeconds(-1) and AddSeconds(1) checks cross
			// midnight. Any other range, such as 00:00:00 to 23:00:00, averages the hourly rows
			// instead.
			if(StartTime.Date==EndTime.Date&&StartTime.AddSeconds(-1).Date<StartTime.Date&&EndTime.AddSeconds(1).Date>EndTime.Date)
			{
				// Passes the raw array because Get_DayAP builds and escapes its own list; removing
				// column 1 (colldate) leaves measureid and avg.
				dtTemp=Get_DayAP(measureid,StartTime,EndTime);
				dtTemp.Columns.RemoveAt(1);
			}
			else
			{
				// One row per measure holding the mean of hourly averages over the range and the
				// largest i_datatype, so this branch returns three columns while the daily branch
				// returns two.
				cmdText="select measureid,avg(n_avg),max(i_datatype) from hour_analyse where measureid in ("+measureids+")";
				cmdText+=" and colldatetime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
				cmdText+=" group by measureid order by measureid";
				dtTemp=DB.Get_Data(cmdText);
			}
			dtResult=dtTemp.Copy();
			// In both branches column 1 holds the average, so renaming by index gives callers a
			// uniform avg column.
			dtResult.Columns[1].ColumnName="avg";
			return dtResult;
		}

		public DataTable Get_Pressure(string[] measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');
			// Hourly rows with mean, maximum and minimum, which the renames below expose as avg,
			// max and min.
			cmdText="select measureid,colldatetime,n_avg,n_max,n_min from hour_analyse where measureid in ("+measureids+")";
			cmdText+=" and colldatetime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" order by measureid,colldatetime";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=dtTemp.Copy();
			dtResult.Columns[2].ColumnName="avg";
			dtResult.Columns[3].ColumnName="max";
			dtResult.Columns[4].ColumnName="min";
			return dtResult;
		}

		public DataTable Get_DA_Pressure(string[] measureid,DateTime StartTime,DateTime EndTime,string PressClass,decimal PressValue)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			int i;
			string strSelect="";
			for(i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			// There is no empty check here: an empty array leaves measureids empty, and the query
			// below then omits the IN filter and covers every measure.
			measureids=measureids.TrimEnd(',');

			// PressClass picks the daily filter: "0" keeps days whose maximum exceeds PressValue,
			// "1" days whose minimum is below it, "2" days whose average exceeds it. PressValue is
			// written with decimal.ToString() in the current culture.
			switch(PressClass)
			{
				case "0":
					strSelect="a.n_max > "+PressValue.ToString();
					break;
				case "1":
					strSelect="a.n_min < "+PressValue.ToString();
					break;
				case "2":
                    strSelect = "a.n_ap > " + PressValue.ToString();
					break;
			}

			// The date column is assembled from year, month and day parts without zero padding, so
			// month 3 day 7 ends in -3-7; the join with measuresetting supplies the measure name.
			if(measureids=="")
				cmdText="select a.measureid,b.measurename,convert(varchar,datepart(year,a.colldate))+'-'+convert(varchar,datepart(month,a.colldate))+'-'+convert(varchar,datepart(day,a.colldate)),a.n_ap,a.n_max,a.n_min from avgpressure_stat as a,measuresetting as b where a.measureid=b.measureid";
			else
				cmdText="select a.measureid,b.measurename,convert(varchar,datepart(year,a.colldate))+'-'+convert(varchar,datepart(month,a.colldate))+'-'+convert(varchar,datepart(day,a.colldate)),a.n_ap,a.n_max,a.n_min from avgpressure_stat as a,measuresetting as b where a.measureid=b.measureid and a.measureid in ("+measureids+")";
			cmdText+=" and "+strSelect;
			cmdText+=" and a.colldate between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" order by a.measureid,a.colldate";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=dtTemp.Copy();
			// The renames are positional and follow the select order: id, name, date, average,
			// maximum, minimum.
			dtResult.Columns[0].ColumnName="检测量编号";
			dtResult.Columns[1].ColumnName="检测量名称";
			dtResult.Columns[2].ColumnName="日期";
			dtResult.Columns[3].ColumnName="平均值";
			dtResult.Columns[4].ColumnName="最大值";
			dtResult.Columns[5].ColumnName="最小值";
			return dtResult;
		}

		public DataTable Get_PressureDetails(string[] measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i])+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');
			// Unions three sources tagged '1' for measuredata, '2' for measureoutalert and '3' for
			// measurebreakalert, whose end time and end value are aliased to the shared column
			// names. UNION also removes rows identical in all four columns.
			cmdText="select * from (";

			cmdText+="select measureid,colldatetime,n_num,'1' as type from measuredata";
			cmdText+=" where measureid in ("+measureids+")";
			cmdText+=" and colldatetime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";

			cmdText+=" union select measureid,colldatetime,n_num,'2' as type from measureoutalert";
			cmdText+=" where measureid in ("+measureids+")";
			cmdText+=" and colldatetime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";

			cmdText+=" union select measureid,collendtime as colldatetime,n_endnum as n_num,'3' as type from measurebreakalert";
			cmdText+=" where measureid in ("+measureids+")";
			// The union is wrapped as a so that the ordering applies to the combined rows.
			cmdText+=" and collendtime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"') as a";
			cmdText+=" order by measureid,colldatetime";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=dtTemp.Copy();
			dtResult.Columns[0].ColumnName="检测量编号";
			dtResult.Columns[1].ColumnName="时间";
			dtResult.Columns[2].ColumnName="数值";
			dtResult.Columns[3].ColumnName="类型";
			return dtResult;
		}

		public DataTable Get_OutPressure(string measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			// "all" selects every measure along with its id and name; any other value filters one
			// measure and omits those two columns, which is why the renames below are conditional.
			if(measureid=="all")
			{
				cmdText="select measureid,measurename,colldatetime,n_num,i_tag from measureoutalert";
				cmdText+=" where";
			}
			else
			{
				cmdText="select colldatetime,n_num,i_tag from measureoutalert";
				// The bare "where" or trailing "and" is completed by the time range appended next.
				cmdText+=" where measureid ='"+SafeSql(measureid)+"' and";
			}
			cmdText+=" colldatetime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" order by measureid, colldatetime";
			DataTable dtTemp;
			dtTemp=DB.Get_Data(cmdText);
			DataTable dtResult;
			dtResult=dtTemp.Copy();
			if(measureid=="all")
			{
				dtResult.Columns["measureid"].ColumnName="检测量编号";
				dtResult.Columns["measurename"].ColumnName="检测量名称";
			}
			dtResult.Columns["colldatetime"].ColumnName="时间";
			dtResult.Columns["n_num"].ColumnName="数值";
			// Adds a text status column filled from i_tag: 0 normal, 1 above upper limit, 2 below
			// lower limit; -1 and any other value, including a NULL's empty string, map to fault.
			// i_tag is removed afterwards.
			dtResult.Columns.Add("状态");
			int i;
			for(i=0;i<dtResult.Rows.Count;i++)
				switch(dtResult.Rows[i]["i_tag"].ToString())
				{
					case "0":
						dtResult.Rows[i]["状态"]="正常";
						break;
					case "1":
						dtResult.Rows[i]["状态"]="越上限";
						break;
					case "2":
						dtResult.Rows[i]["状态"]="越下限";
						break;
					case "-1":
						dtResult.Rows[i]["状态"]="故障";
						break;
					default:
						dtResult.Rows[i]["状态"]="故障";
						break;
				}
			dtResult.Columns.Remove("i_tag");
			return dtResult;
		}

		public DataTable Get_BreakPressure(string measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			// Follows the same "all"/single pattern as Get_OutPressure, but an alert is included
			// when its collendtime falls in the range, and rows are ordered by collstarttime.
			if(measureid=="all")
			{
				cmdText="select measureid,measurename,collstarttime,n_startnum,collendtime,n_endnum,n_ratio from MeasureBreakAlert";
				cmdText+=" where";
			}
			else
			{
				cmdText="select collstarttime,n_startnum,collendtime,n_endnum,n_ratio from measurebreakalert";
				cmdText+=" where measureid ='"+SafeSql(measureid)+"' and";
			}
			cmdText+=" collendtime between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" order by measureid, collstarttime";
			DataTable dtTemp;
			dtTemp=DB.Get_Data(cmdText);
			DataTable dtResult;
			dtResult=dtTemp.Copy();
			if(measureid=="all")
			{
				dtResult.Columns["measureid"].ColumnName="检测量编号";
				dtResult.Columns["measurename"].ColumnName="检测量名称";
			}
			// The renames go by name rather than index because the "all" variant shifts every
			// position by two.
			dtResult.Columns["collstarttime"].ColumnName="变化前时间";
			dtResult.Columns["n_startnum"].ColumnName="变化前数值";
			dtResult.Columns["collendtime"].ColumnName="变化后时间";
			dtResult.Columns["n_endnum"].ColumnName="变化后数值";
			dtResult.Columns["n_ratio"].ColumnName="变化差值";
			return dtResult;
		}

        /// <summary>
        /// 得到端局电压报表
        /// </summary>
        /// <param name="measureid"></param>
        /// <param name="StartTime"></param>
        /// <param name="EndTime"></param>
        /// <returns></returns>
        public DataTable Get_VoltageAlert(string measureid, DateTime StartTime, DateTime EndTime)
        {
            string cmdText;
            if (measureid == "all")
            {
                cmdText = "select measureid,measurename,CollDateTime,N_Voltage,i_tag from MeasureVoltage";
                cmdText += " where";
            }
            else
            {
                cmdText = "select CollDateTime,N_Voltage,i_tag from MeasureVoltage";
                // Keeps the first four characters of measureid and appends the literal 05, so
                // ABCD12 queries ABCD05; an id shorter than four characters throws
                // ArgumentOutOfRangeException.
                cmdText += " where measureid ='" + SafeSql(measureid.Substring(0, 4)) + "05'" + " and";
            }
            cmdText += " colldatetime between '" + StartTime.ToString() + "' and '" + EndTime.ToString() + "' ";
            cmdText += " order by measureid, colldatetime";
            DataTable dtTemp;
            dtTemp = DB.Get_Data(cmdText);
            DataTable dtResult;
            dtResult = dtTemp.Copy();
            if (measureid == "all")
            {
                dtResult.Columns["measureid"].ColumnName = "检测量编号";
                dtResult.Columns["measurename"].ColumnName = "检测量名称";
            }
            dtResult.Columns["CollDateTime"].ColumnName = "采集时间";
            dtResult.Columns["N_Voltage"].ColumnName = "电压值";
            // Uses the same status mapping as Get_OutPressure, except that 1 and 2 label the alarm
            // line and the shutdown line as crossed.
            dtResult.Columns.Add("状态");
            int i;
            for (i = 0; i < dtResult.Rows.Count; i++)
                switch (dtResult.Rows[i]["i_tag"].ToString())
                {
                    case "0":
                        dtResult.Rows[i]["状态"] = "正常";
                        break;
                    case "1":
                        dtResult.Rows[i]["状态"] = "越报警线";
                        break;
                    case "2":
                        dtResult.Rows[i]["状态"] = "越关机线";
                        break;
                    case "-1":
                        dtResult.Rows[i]["状态"] = "故障";
                        break;
                    default:
                        dtResult.Rows[i]["状态"] = "故障";
                        break;
                }
            dtResult.Columns.Remove("i_tag");
            return dtResult;
        }

		/// <summary>
		/// 得到单个检测量或多个检测量按天汇总的平均压力（从原始数据中获得）
		/// </summary>
		/// <param name="measureid">检测量编号数组</param>
		/// <param name="StartTime">起始时间</param>
		/// <param name="EndTime">终止时间</param>
		/// <returns></returns>
		public DataTable Get_DayPressure(string[] measureid,DateTime StartTime,DateTime EndTime)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');
			// Daily stats as in Get_DayAP plus maximum and minimum, renamed avg, max and min;
			// n_count>0 excludes days with a zero count.
			cmdText="select measureid,colldate,n_ap,n_max,n_min from avgpressure_stat where measureid in ("+measureids+")";
			cmdText+=" and colldate between '"+StartTime.ToString()+"' and '"+EndTime.ToString()+"'";
			cmdText+=" and n_count>0";
			cmdText+=" order by measureid,colldate";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=dtTemp.Copy();
			dtResult.Columns[2].ColumnName="avg";
			dtResult.Columns[3].ColumnName="max";
			dtResult.Columns[4].ColumnName="min";
			return dtResult;
		}

		/// <summary>
		/// 得到检测量最近的压力情况
		/// </summary>
		/// <param name="measureid"></param>
		/// <returns></returns>
		public DataTable Get_NowPressure(string[] measureid)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');

			cmdText="select * from ";
			// For each of the three sources, a subquery finds each measure's latest time and joins
			// back to fetch that row; several rows sharing the latest time are all returned.
			cmdText+="(select a.measureid as measureid,a.n_num as n_num,a.i_tag as i_tag,a.colldatetime as colldatetime,'1' as type from measuredata as a, ";
			cmdText+="(select measureid, max(colldatetime) as t from measuredata where measureid in ("+measureids+") group by measureid) as b ";
			cmdText+="where a.measureid=b.measureid and a.colldatetime = b.t ";

			cmdText+="union select a.measureid ,a.n_num,a.i_tag,a.colldatetime,'2' as type from measureoutalert as a, ";
			cmdText+="(select measureid, max(colldatetime) as t from measureoutalert where measureid in ("+measureids+") group by measureid) as b ";
			cmdText+="where a.measureid=b.measureid and a.colldatetime = b.t ";

			cmdText+="union select a.measureid ,a.n_endnum ,a.i_tag ,a.collendtime,'3' as type from measurebreakalert as a, ";
			cmdText+="(select measureid, max(collendtime) as t from measurebreakalert where measureid in ("+measureids+") group by measureid) as b ";
			cmdText+="where a.measureid=b.measureid and a.collendtime = b.t) as a ";

			// Ordering by time descending within each measure puts the newest row across all three
			// sources first, which the loop below relies on.
			cmdText+="order by measureid,colldatetime desc";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=new DataTable();
			dtResult.Columns.Add("measureid");
			dtResult.Columns.Add("n_num");
			dtResult.Columns.Add("i_tag");
			dtResult.Columns.Add("colldatetime");
			dtResult.Columns.Add("type");
			DataRow DR;
			DataRow[] MD;
			for(int i=0;i<=measureid.Length-1;i++)
			{
				// Walks the input ids in their given order and keeps only the first, newest match;
				// ids with no rows are skipped, and repeated ids yield repeated rows. Values are
				// stored as strings in the untyped columns added above.
				MD=dtTemp.Select("measureid='"+SafeSql(measureid[i].ToString())+"'");
				if(MD.Length>0)
				{
					DR=dtResult.NewRow();
					DR[0]=measureid[i];
					DR[1]=MD[0][1].ToString();
					DR[2]=MD[0][2].ToString();
					DR[3]=MD[0][3].ToString();
					DR[4]=MD[0][4].ToString();
					dtResult.Rows.Add(DR);				
				}
			}
			return dtResult;
		}

		/// <summary>
		/// 获得指定终端指定的数据类型的检测量编号
		/// </summary>
		/// <param name="TermID">终端编号</param>
		/// <param name="DataType">数据类型：如1代表馈线支路</param>
		/// <returns></returns>
		public string Get_MeasureID(string TermID,string DataType)
		{
			string cmdText;
			DataTable dtTemp;
			// Returns only the first matching measureid, or "" when the terminal has none of that
			// data type.
			cmdText="select measureid from metersetting where termid='"+SafeSql(TermID)+"' and datatype ='"+SafeSql(DataType)+"'";
			dtTemp=DB.Get_Data(cmdText);
			if(dtTemp.Rows.Count>0)
				return dtTemp.Rows[0][0].ToString();
			else
				return "";
		}

		/// <summary>
		/// 获得所有检测量编号数组
		/// </summary>
		/// <returns></returns>
		public string[] Get_AllMeasureID()
		{
			string cmdText="select measureid from measuresetting order by measureid";
			DataTable dt;
			// Any exception from Get_Data yields null, as does a null table, while no matching
			// rows give an empty array, so callers must tell these cases apart.
			try
			{
				dt=DB.Get_Data(cmdText);
			}
			catch
			{
				return null;
			}
			if(dt==null)
				return null;
			string[] s=new string[dt.Rows.Count];
			for(int i=0;i<=dt.Rows.Count-1;i++)
				s[i]=dt.Rows[i][0].ToString();
			return s;
		}

		/// <summary>
		/// 获得指定区县下的检测量编号数组
		/// </summary>
		/// <param name="RegionID">区县编号字符串</param>
		/// <returns></returns>
		public string[] Get_RegionMeasureID(string RegionID)
		{
			// A measure belongs to a region when the first four characters of its id equal a
			// termid listed in terminalsetting for that region.
			string cmdText="select measureid from measuresetting where substring(measureid,1,4) in (select termid from terminalsetting where regionid='" +SafeSql(RegionID) + "') order by measureid";
			DataTable dt;
			try
			{
				dt=DB.Get_Data(cmdText);
			}
			catch
			{
				return null;
			}
			if(dt==null)
				return null;
			string[] s=new string[dt.Rows.Count];
			for(int i=0;i<=dt.Rows.Count-1;i++)
				s[i]=dt.Rows[i][0].ToString();
			return s;
		}

		/// <summary>
		/// 获得指定班组下的检测量编号数组
		/// </summary>
		/// <param name="GroupID">班组编号字符串</param>
		/// <returns></returns>
		public string[] Get_GroupMeasureID(string GroupID)
		{
			string cmdText="select measureid from measuresetting where groupid='" + SafeSql(GroupID) + "' order by measureid";
			DataTable dt;
			try
			{
				dt=DB.Get_Data(cmdText);
			}
			catch
			{
				return null;
			}
			if(dt==null)
				return null;
			string[] s=new string[dt.Rows.Count];
			for(int i=0;i<=dt.Rows.Count-1;i++)
				s[i]=dt.Rows[i][0].ToString();
			return s;
		}

		/// <summary>
		/// 判断一个编号是否为检测量编号
		/// </summary>
		/// <param name="MeasureID">检测量编号</param>
		/// <returns></returns>
		public bool IsMeasure(string MeasureID)
		{
			// Looks in metersetting, not measuresetting, so the answer follows that table's rows.
			string cmdText="select measureid from metersetting where measureid='"+SafeSql(MeasureID)+"'";
			DataTable dt=DB.Get_Data(cmdText);
			if(dt.Rows.Count >0)
				return true;
			else
				return false;
		}

		/// <summary>
		/// 获得检测量名称
		/// </summary>
		/// <param name="MeasureID"></param>
		/// <returns></returns>
		public string Get_MeasureName(string MeasureID)
		{
			string cmdText;
            string str = string.Empty;
			// An empty id returns "" without querying. Otherwise the first lookup reads PortID,
			// and the second fetches the name for the id formed from the first four characters
			// plus the trimmed PortID, e.g. ABCD07 with PortID 03 looks up ABCD03. The result is
			// "" if either lookup finds nothing.
			if(MeasureID!="")
			{
				cmdText="select PortID from metersetting where measureid='"+SafeSql(MeasureID)+"'";
				DataTable dt=DB.Get_Data(cmdText);
                if (dt.Rows.Count > 0)
                {
                    cmdText = "select MeasureName from metersetting where measureid='" + SafeSql(MeasureID.Substring(0, 4) + dt.Rows[0]["PortID"].ToString().Trim()) + "'";
                    DataTable dt1 = DB.Get_Data(cmdText);
                    if (dt1 != null && dt1.Rows.Count > 0)
                    {
                        str = dt1.Rows[0]["MeasureName"].ToString().Trim();
                    }
                }
			}
			return str;
		}

		/// <summary>
		/// 获得终端名称
		/// </summary>
		/// <param name="TermID"></param>
		/// <returns></returns>
		public string Get_TermName(string TermID)
		{
			string cmdText;
			cmdText="select termname from terminalsetting where termid='"+SafeSql(TermID)+"'";
			DataTable dt=DB.Get_Data(cmdText);
			if(dt.Rows.Count >0)
				return dt.Rows[0][0].ToString();
			else
				return "";
		}

		/// <summary>
		/// 获得检测量的测量范围、压力上限、压力下限三个参数
		/// </summary>
		/// <param name="MeasureID"></param>
		/// <returns></returns>
		public double[] Get_Limits(string MeasureID)
		{
			double[] limits=new double[3];
			string cmdText;
			// Index 0 is n_range, 1 n_max and 2 n_min; null is returned when no row matches, and a
			// NULL column becomes "", which double.Parse rejects with FormatException.
			cmdText="select n_range,n_max,n_min from metersetting where measureid='"+SafeSql(MeasureID)+"'";
			DataTable dt=DB.Get_Data(cmdText);
			if(dt.Rows.Count >0)
			{
				limits[0]=double.Parse(dt.Rows[0][0].ToString());
				limits[1]=double.Parse(dt.Rows[0][1].ToString());
				limits[2]=double.Parse(dt.Rows[0][2].ToString());
				return limits;
			}
			else
				return null;
		}

		/// <summary>
		/// 获得检测量列表容量及最大值、最小值（但检测量有不是一个终端的，取最大值时可能出错）
		/// </summary>
		/// <param name="MeasureID"></param>
		/// <returns></returns>
		public double[] Get_Limits(string[] MeasureID)
		{
			double[] limits=new double[3];
			string cmdText;
			string measureids="";
			for(int i=0;i<=MeasureID.Length-1;i++)
				measureids+="'"+SafeSql(MeasureID[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return null;
			measureids=measureids.TrimEnd(',');
			// An aggregate without GROUP BY returns one row even when nothing matches, so the
			// count check passes and NULL aggregates reach double.Parse. The result holds the
			// largest range, largest upper limit and smallest lower limit across the ids.
			cmdText="select max(n_range),max(n_max),min(n_min),min(n_range) from metersetting where measureid in ("+measureids+")";
			DataTable dt=DB.Get_Data(cmdText);
			if(dt.Rows.Count > 0)
			{
				limits[0]=double.Parse(dt.Rows[0][0].ToString());
				limits[1]=double.Parse(dt.Rows[0][1].ToString());
				limits[2]=double.Parse(dt.Rows[0][2].ToString());
				// If any measure's range is 0, the combined range is forced to 0; e.g. ranges 1.6
				// and 0 give a max of 1.6 but a min of 0, so limits[0] becomes 0.
				if(double.Parse(dt.Rows[0][3].ToString())==0)
					limits[0]=0;
				return limits;
			}
			else
				return null;
		}

		/// <summary>
		/// 获得当前采集周期
		/// </summary>
		/// <param name="MeasureID"></param>
		/// <returns></returns>
		public int Get_CollCycle(string[] MeasureID)  //返回采集周期，用终端的采集周期代替测量量的
		{
			string cmdText;
			string termids="";
			for(int i=0;i<=MeasureID.Length-1;i++)
				termids+="'"+SafeSql(MeasureID[i].Substring(0,4))+"',";   //获取逗号隔开的终端字符串
			if(termids=="")
				return 0;
			termids=termids.TrimEnd(',');
			// Returns the shortest save cycle among the terminals; 0 for an empty array, or when
			// no terminal matches or every savecycle is NULL, since min then yields NULL.
			cmdText="select min(savecycle) from terminalsetting where termid in ("+termids+")";
			DataTable dt=DB.Get_Data(cmdText);
			if(dt.Rows.Count >0)
				if(!dt.Rows[0].IsNull(0))
					return int.Parse(dt.Rows[0][0].ToString());
				else
					return 0;
			else
				return 0;
		}

		/// <summary>
		/// 获得当前采集周期 - 终端
		/// </summary>
		/// <param name="termid"></param>
		/// <returns></returns>
		public int Get_CollCycle(string termid)  //返回采集周期，用终端的采集周期代替测量量的
		{
			string cmdText;
			// Single-terminal variant that returns 0 when the terminal is missing or its savecycle
			// is NULL; a non-integer value makes int.Parse throw.
			cmdText="select savecycle from terminalsetting where termid ='"+SafeSql(termid)+"'";
			DataTable dt=DB.Get_Data(cmdText);
			if(dt.Rows.Count >0)
				if(!dt.Rows[0].IsNull(0))
					return int.Parse(dt.Rows[0][0].ToString());
				else
					return 0;
			else
				return 0;
		}

		/// <summary>
		/// 获得检测量的地图位置
		/// </summary>
		/// <param name="measureid"></param>
		/// <returns></returns>
		public DataTable Get_Map(string[] measureid)
		{
			string cmdText;
			DataTable dtResult;
			DataTable dtTemp;
			string measureids="";
			for(int i=0;i<measureid.Length;i++)
				measureids+="'"+SafeSql(measureid[i].ToString())+"',";   //获取逗号隔开的检测量字符串
			if(measureids=="")
				return new DataTable();
			measureids=measureids.TrimEnd(',');
			cmdText="select measureid,measurename,GPS_X,GPS_Y from measuresetting where measureid in ("+measureids+") order by measureid";
			dtTemp=DB.Get_Data(cmdText);
			dtResult=dtTemp.Copy();
			return dtResult;
		}

		/// <summary>
		/// 设置检测量得图上坐标
		/// </summary>
		/// <param name="measureid"></param>
		/// <param name="x"></param>
		/// <param name="y"></param>
		///	<remarks>返回true表示成功，否则表示失败</remarks>
		public bool Set_Measuremap(string measureid,int x,int y)
		{
			string cmdText;
			// The integer coordinates are written straight into the update; the method returns
			// false only when Run_SQL throws, and the exception itself is discarded.
			cmdText="update measuresetting set GPS_X="+x.ToString()+",GPS_Y ="+y.ToString()+" where measureid='" + SafeSql(measureid) + "'";
			try
			{
				DB.Run_SQL(cmdText);
			}
			catch
			{
				return false;
			}
			return true;
		}

        /// <summary>
        /// 获取地图路径
        /// </summary>
        /// <param name="RegionID">区县ID</param>
        /// <returns></returns>
        public string GetMapSrc(string RegionID)
        {

            // "1" is returned when Get_Data gives null or the region has no row; otherwise the
            // result is the trimmed SRC column of the first row.
            string ret = "1";
            string sql = "select * from Region where ID='" + SafeSql(RegionID) + "'";
            DataTable dt = DB.Get_Data(sql);
            if (dt != null && dt.Rows.Count > 0)
            {
                ret = dt.Rows[0]["SRC"].ToString().Trim();
            }
            return ret;
        }
	}
}
