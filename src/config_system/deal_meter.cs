/*
 * Handles monitoring point records in the metersetting table. Each method builds SQL text,
 * escaping single quotes through sql_str, and passes it to a db_meter, which runs it and returns
 * DataTables, strings or success flags. A db_meter can be passed to the constructor. Most later
 * methods call create_dbmeter first, so a missing one is created on demand, but the constructor
 * and Modify use the field as it is. The dtMeter field holds the last list loaded and is
 * overwritten by each list query. Free port and type codes are both chosen from the same fixed
 * list of nine two-digit codes.
 */
using System;
using System.Data;
using System.Web;

namespace DataCheck.config_system
{
    /// <summary>
    /// 监测点情况
    /// </summary>
    public class deal_meter
    {
        //临时用的DataTable
        private DataTable dtMeter;

        /// <summary>
        /// Database helper used by every query below; it is set by the constructor or created on
        /// demand by create_dbmeter.
        /// </summary>
        private db_meter mydbmeter;

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="newdbmeter">db_meter对象</param>
        public deal_meter(db_meter newdbmeter)
        {

            mydbmeter = newdbmeter;

            //选择监测点的编号和名称
            string strSql = "select meterid,metername from metersetting";
            // Loads the id and name list into dtMeter at construction. create_dbmeter is not
            // called first, so newdbmeter must not be null here.
            dtMeter = mydbmeter.get_id_and_name(strSql);
        }

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        /// <param name="value">要写入SQL的值</param>
        /// <returns></returns>
        private static string sql_str(string value)
        {
            // Doubles each single quote so the value can sit inside a quoted SQL literal, e.g.
            // ab'c becomes ab''c. A null value becomes an empty string, so a null id is compared
            // against an empty column value.
            return (value == null) ? "" : value.Replace("'", "''");
        }

        /// <summary>
        /// 添加监测点
        /// </summary>
        /// <returns></returns>
        public bool Add()
        {
            return true;
        }

        /// <summary>
        /// 删除监测点
        /// </summary>
        /// <param name="strMeasureID"></param>
        /// <returns></returns>
        public bool Del(string strMeasureID)
        {


            //删除监测点信息
            string strsql = "Delete from metersetting where MeasureID='" + sql_str(strMeasureID) + "'";
            // The WHERE clause matches on MeasureID, so the argument is a measure id and not a
            // meter type id.
            create_dbmeter();
            // The result is the flag from db_meter.execute, passed through unchanged.
            if (!mydbmeter.execute(strsql))
                return false;
            else
                return true;

        }

        /// <summary>
        /// 创建数据库对象
        /// </summary>
        private void create_dbmeter()
        {
            // Creates a db_meter only when none is held, so an instance passed to the constructor
            // is kept and reused by every later call.
            if (mydbmeter == null)
                mydbmeter = new db_meter();
        }

        /// <summary>
        /// 取得监测点信息
        /// </summary>
        /// <returns></returns>
        public DataTable get_id_and_name()
        {
            create_dbmeter();
            //选择监测点的编号和名称
            string strSql = "select meterid,metername from metersetting";
            // Runs the same query as the constructor, so the cached dtMeter is refreshed with the
            // current list and then returned.
            dtMeter = mydbmeter.get_id_and_name(strSql);
            return dtMeter;
        }

        /// <summary>
        /// 获取监测点详细信息
        /// </summary>
        /// <param name="strmeterid">监测点编号</param>
        /// <returns></returns>
        public struct_Meter get_meter_Details(string strmeterid)
        {
            create_dbmeter();

            // Matches on measureid even though the parameter is named strmeterid.
            string strsql = "select * from metersetting where measureid = '" + sql_str(strmeterid) + "'";

            // This local dtMeter hides the field of the same name, so reading details leaves the
            // cached list untouched.
            DataTable dtMeter = mydbmeter.get_details(strsql);

            struct_Meter my_struct;
            my_struct = new struct_Meter();

            // Fields are filled only when exactly one row matches. With zero or several rows, the
            // object built by the parameterless constructor is returned unchanged.
            if (dtMeter.Rows.Count == 1)
            {
                my_struct.MeasureID = dtMeter.Rows[0]["MeasureID"].ToString();
                my_struct.MeasureName = dtMeter.Rows[0]["MeasureName"].ToString();
                my_struct.C_Unit = dtMeter.Rows[0]["C_Unit"].ToString();
                my_struct.InstallDate = dtMeter.Rows[0]["InstallDate"].ToString();
                // Numeric columns are converted through their string form. A NULL column yields an
                // empty string, which Convert.ToDecimal rejects with a FormatException, so each of
                // these columns needs a value.
                my_struct.N_Decimal = Convert.ToDecimal(dtMeter.Rows[0]["N_Decimal"].ToString());
                my_struct.N_Elevation = Convert.ToDecimal(dtMeter.Rows[0]["N_Elevation"].ToString());
                my_struct.N_Max = Convert.ToDecimal(dtMeter.Rows[0]["N_Max"].ToString());
                my_struct.N_Min = Convert.ToDecimal(dtMeter.Rows[0]["N_Min"].ToString());
                my_struct.N_Offset = Convert.ToDecimal(dtMeter.Rows[0]["N_Offset"].ToString());
                my_struct.N_Precision = Convert.ToDecimal(dtMeter.Rows[0]["N_Precision"].ToString());
                my_struct.N_Range = Convert.ToDecimal(dtMeter.Rows[0]["N_Range"].ToString());
                my_struct.N_Ratio = Convert.ToDecimal(dtMeter.Rows[0]["N_Ratio"].ToString());
                // Only the exact text False maps to 0. True, an empty string from a NULL column,
                // or any other text maps to 1.
                my_struct.I_Open = (dtMeter.Rows[0]["I_Open"].ToString() == "False") ? 0 : 1;
                my_struct.I_Type = Convert.ToInt32(dtMeter.Rows[0]["I_Type"].ToString());
                my_struct.N_Scale = Convert.ToDecimal(dtMeter.Rows[0]["N_Scale"].ToString());
                my_struct.Note = dtMeter.Rows[0]["Note"].ToString();
                // SendLimit and SendChange are read from the SendOutData and SendChangeData
                // columns; the struct and table use different names.
                my_struct.SendLimit = dtMeter.Rows[0]["SendOutData"].ToString();
                my_struct.SendChange = dtMeter.Rows[0]["SendChangeData"].ToString();
            }

            return my_struct;
        }

        /// <summary>
        /// 根据终端查找监测点信息
        /// </summary>
        /// <param name="termid">终端ID</param>
        /// <returns></returns>
        public DataTable get_id_and_name_by_termid(string termid)
        {
            create_dbmeter();
            // Lists the measures of one terminal. The columns returned are measureid and
            // measurename rather than meterid and metername, and the result also replaces dtMeter.
            string strsql = "select measureid,measurename from metersetting where termid='" + sql_str(termid) + "'";
            dtMeter = mydbmeter.get_id_and_name(strsql);
            return dtMeter;

        }

        /// <summary>
        /// 得到最小的终端ID
        /// </summary>
        /// <returns></returns>
        public string get_min_termid()
        {
            create_dbmeter();

            string strsql;
            string minid;

            // The host is chosen first, so the result is the smallest termid under the host with
            // the smallest commid. For example, with terminal 7 under host 3 and terminal 2 under
            // host 5, it returns 7.
            minid = get_min_commid();

            //得到当前存在监测点的最小终端ID
            strsql = "select min(termid) from terminalsetting where commid='" + sql_str(minid) + "'";

            return mydbmeter.get_string(strsql);

        }

        /// <summary>
        /// 得到最小的终端主机ＩＤ
        /// </summary>
        /// <returns></returns>
        public string get_min_commid()
        {
            create_dbmeter();
            string strsql;

            //得到最小的终端主机ＩＤ
            strsql = "select min(commid) from commsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";

            // Hosts whose mobileno equals either of the two listed values are left out of the
            // minimum. deal_term filters the same pair in its queries.
            return mydbmeter.get_string(strsql);
        }

        /// <summary>
        /// 修改监测点
        /// </summary>
        /// <param name="structmeter"></param>
        /// <returns></returns>
        public bool Modify(struct_Meter structmeter)
        {
            // Passes the whole update to db_meter.modify. It does not call create_dbmeter, so it
            // relies on mydbmeter already being set.
            if (!mydbmeter.modify(structmeter))
                return false;
            else
                return true;
        }

        /// <summary>
        /// 取得监测点的详细属性：只能查看
        /// </summary>
        /// <param name="measureid"></param>
        /// <returns></returns>
        public DataTable get_constant_details(string measureid)
        {
            create_dbmeter();

            // Fetches descriptive columns for one measure, including its terminal and port, and
            // stores them in dtMeter as the latest table.
            string sql = "select meterid,metername,metertype,manu,signaltype,datatype,installaddr,installloca,termid, portid, measureid from metersetting where measureid='" + sql_str(measureid) + "'";

            dtMeter = mydbmeter.get_info(sql);

            return dtMeter;
        }

        /// <summary>
        /// 查询监测点配置信息
        /// </summary>
        /// <param name="termid">终端ID</param>
        /// <returns></returns>
        public DataTable get_port(string termid)
        {
            create_dbmeter();

            // Pairs each port with its measure for one terminal; get_new_portid reads the portid
            // column of this table.
            string sql = "select portid, measureid from metersetting where termid='" + sql_str(termid) + "'";

            dtMeter = mydbmeter.get_info(sql);

            return dtMeter;
        }

        /// <summary>
        /// 验证监测点配置信息的无冲突性
        /// </summary>
        /// <param name="arrport"></param>
        /// <returns></returns>
        public bool check_portid(string[,] arrport)
        {
            // The row count is Length divided by Rank, which equals the number of rows when the
            // array has exactly two columns. For example, a 3 by 2 array has Length 6 and Rank 2,
            // giving 3 rows. Each pair of rows i<j is compared, and the first equal pair returns
            // false. With zero or one row no pair exists, so the result is true.
            for (int i = 0; i < arrport.Length / arrport.Rank - 1; i++)
            {
                for (int j = i + 1; j < arrport.Length / arrport.Rank; j++)
                {
                    // Clashes are checked on column 1 only, which is the value save__Meter_PortID
                    // passes second to modify_port; column 0 may repeat.
                    if (arrport[i, 1] == arrport[j, 1])
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Uses the same row count rule as check_portid and writes the rows in order, passing
        /// column 0 then column 1 to modify_port. It stops at the first failure; rows before it
        /// have already been passed to modify_port and are not undone here.
        /// </summary>
        public bool save__Meter_PortID(string[,] arrport)
        {
            create_dbmeter();

            for (int k = 0; k < arrport.Length / arrport.Rank; k++)
            {
                if (!mydbmeter.modify_port(arrport[k, 0], arrport[k, 1]))
                    return false;
            }
            return true;

        }

        /// <summary>
        /// 取得所有存在的监测点类型
        /// </summary>
        /// <returns></returns>
        public string[] get_metertype()
        {
            string[] sid;

            // Lists each distinct type code in meterinfo. The rows are read back through the
            // lower-case name meterid, which DataRow lookup matches without regard to case.
            string strsql = "select distinct MeterID from meterinfo";

            create_dbmeter();

            DataTable dt = mydbmeter.get_all_meterid(strsql);
            if (dt.Rows.Count > 0)
            {
                sid = new string[dt.Rows.Count];
                //将取出来的所有监测点放入数组中
                for (int i = 0; i < dt.Rows.Count; i++)
                    sid[i] = dt.Rows[i]["meterid"].ToString();
            }
            else
            {
                // With no rows, a one-element array holding a single space is returned, so callers
                // always get at least one entry. Passed to get_new_meterid, that array yields 01.
                sid = new string[] { " " };

            }

            return sid;
        }

        /// <summary>
        /// 找出不存在的监测点类型，并返回
        /// </summary>
        /// <param name="arrid"></param>
        /// <returns></returns>
        public string get_new_meterid(string[] arrid)
        {
            // Walks the fixed codes in order and returns the first one missing from arrid; with
            // arrid 01, 02, 04 it returns 03. When all nine are present it returns 0. Matching is
            // on exact text, so 1 does not match 01.
            string[] alldl = new string[] { "01", "02", "03", "04", "05", "06", "07", "98", "99" };
            for (int i = 0; i < alldl.Length; i++)
            {
                bool isequal = false;
                for (int j = 0; j < arrid.Length; j++)
                {
                    if (arrid[j] == alldl[i])
                        isequal = true;
                }
                if (!isequal)
                    return alldl[i];

            }
            return "0";
        }

        /// <summary>
        /// 查询得到一个可以使用的监测点配置ID
        /// </summary>
        /// <param name="termid">终端ID</param>
        /// <returns></returns>
        public string get_new_portid(string termid)
        {
            //取得某个已经配置的监测点配置信息
            DataTable dt = get_port(termid);
            // Collects the portid values already used on this terminal. An empty table gives an
            // empty array, and the search below then returns 01.
            string[] array_dl = new string[dt.Rows.Count];
            for (int i = 0; i < array_dl.Length; i++)
                array_dl[i] = dt.Rows[i]["portid"].ToString();

            //建立一个完全的预设通道号
            string[] alldl = new string[] { "01", "02", "03", "04", "05", "06", "07", "98", "99" };

            // Runs the same first-gap search as get_new_meterid over the same nine codes. A
            // terminal holding 01 through 07 gets 98 next; one holding all nine gets 0.
            for (int i = 0; i < alldl.Length; i++)
            {
                bool isequal = false;
                for (int j = 0; j < array_dl.Length; j++)
                {
                    if (array_dl[j] == alldl[i])
                        isequal = true;
                }
                if (!isequal)
                    return alldl[i];

            }

            return "0";
        }

        /// <summary>
        /// 查询监测点的属性默认值
        /// </summary>
        /// <param name="meterid">监测点的类型编码</param>
        /// <returns></returns>
        private DataTable get_new_meterinfo(string meterid)
        {
            create_dbmeter();
            // Default attributes for one type code; Add reads only the first row of this table.
            return mydbmeter.query_meterinfo(meterid);
        }

        /// <summary>
        /// 取得当前的终端主机信息的默认值
        /// </summary>
        /// <param name="termid">终端ID</param>
        /// <returns></returns>
        public DataTable get_now_terminfo(string termid)
        {
            create_dbmeter();
            // Current terminal data; Add copies its InstallLoca and InstallAddr into the new
            // measure.
            return mydbmeter.query_now_terminfor(termid);
        }
        /// <summary>
        /// 增加监测点，并且设置默认值
        /// </summary>
        /// <param name="measureid">要添加的监测点ID</param>
        /// <param name="meterid">监测点的类型编码</param>
        /// <param name="termid">所属的终端ID</param>
        /// <param name="newportid">配置通道号</param>
        /// <returns></returns>
        public bool Add(string measureid, string meterid, string termid, string newportid)
        {
            create_dbmeter();

            //取得监测点的属性默认值
            DataTable dtMeterInfo = get_new_meterinfo(meterid);

            //取得当前的终端主机信息
            DataTable dtTermInfo = get_now_terminfo(termid);

            //存储修改的字符串
            string strsql;
            // Builds one insert from the first row of the type defaults and the first row of the
            // terminal data. Both tables need at least one row, because Rows[0] on an empty table
            // throws IndexOutOfRangeException. MeterName fills both metername and measurename.
            // n_elevation, i_type and i_open are written as 0 and note as empty. installDate is
            // the current time formatted in the server culture.
            strsql = "insert into metersetting (" +
                "meterid,metername,metertype,manu,installDate,installLoca,installAddr,signaltype,termid,measureid,measurename" +
                ",datatype,c_unit,n_range,n_elevation,n_precision,n_decimal,n_scale,n_offset,n_max,n_min,n_ratio,note,i_type,i_open,portid) values (" +
                "'" + sql_str(meterid) + "','" + sql_str(dtMeterInfo.Rows[0]["MeterName"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["MeterType"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["Manu"].ToString()) +
                "','" + System.DateTime.Now.ToString() + "','" + sql_str(dtTermInfo.Rows[0]["InstallLoca"].ToString()) +
                "','" + sql_str(dtTermInfo.Rows[0]["InstallAddr"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["SignalType"].ToString()) +
                "','" + sql_str(termid) + "','" + sql_str(measureid) + "','" + sql_str(dtMeterInfo.Rows[0]["MeterName"].ToString()) +
                "','" + sql_str(dtMeterInfo.Rows[0]["DataType"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["C_Unit"].ToString()) +
                "','" + sql_str(dtMeterInfo.Rows[0]["N_Range"].ToString()) + "','" + 0 +
                "','" + sql_str(dtMeterInfo.Rows[0]["N_Precision"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["N_Decimal"].ToString()) +
                "','" + sql_str(dtMeterInfo.Rows[0]["N_Scale"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["N_Offset"].ToString()) +
                "','" + sql_str(dtMeterInfo.Rows[0]["N_Max"].ToString()) + "','" + sql_str(dtMeterInfo.Rows[0]["N_Min"].ToString()) +
                "','" + sql_str(dtMeterInfo.Rows[0]["N_Ratio"].ToString()) + "','','" + 0 + "','0','" + sql_str(newportid) + "')";
            // Returns the flag from db_meter.execute unchanged.
            if (!mydbmeter.execute(strsql))
                return false;
            else
                return true;


        }
    }
}
