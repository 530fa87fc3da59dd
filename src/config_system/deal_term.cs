/*
 * Handles terminal records for the configuration pages. Each method builds SQL, escaping quotes
 * through sql_str, and runs it through a db_term that is passed in or created on demand by
 * create_dbterm. Lists and minimum lookups leave out terminals and hosts whose mobileno equals
 * either of two fixed values. A new terminal takes its default settings from the dataloginfo row
 * of its type plus the ServiceCentre value in App_data_config, while an existing one is read from
 * terminalsetting. Modify chooses between insert and update by calling is_in_add_state, which
 * itself rewrites mobileno.
 */
using System;
using System.Data;
using System.Web;

namespace DataCheck.config_system
{
    /// <summary>
    /// 终端情况
    /// </summary>
    public class deal_term
    {
        /// <summary>
        /// Database helper; the constructor uses it directly, while later methods call
        /// create_dbterm first.
        /// </summary>
        private db_term mydbterm;

        //临时用的DataTable
        private DataTable dtTerm;

        public deal_term(db_term newdbterm)
        {
            mydbterm = newdbterm;
            string strsql;
            //选择终端的编号和名称
            strsql = "select termid,termname from terminalsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";
            // Loads the filtered terminal list into dtTerm at construction. create_dbterm is not
            // called first, so newdbterm must not be null here.
            dtTerm = mydbterm.get_id_and_name(strsql);
        }

        /// <summary>
        /// 转义SQL字符串中的单引号
        /// </summary>
        /// <param name="value">要写入SQL的值</param>
        /// <returns></returns>
        private static string sql_str(string value)
        {
            return (value == null) ? "" : value.Replace("'", "''");
        }

        /// <summary>
        /// 创建数据库对象
        /// </summary>
        private void create_dbterm()
        {
            // Creates a db_term only when none is held, so the one given to the constructor stays
            // in use.
            if (mydbterm == null)
                mydbterm = new db_term();
        }

        public bool Add()
        {
            return true;
        }

        public bool Del(string termid)
        {
            create_dbterm();
            // Deletes through db_term.del_TermID and returns its flag.
            if (!mydbterm.del_TermID(termid))
                return false;
            return true;
        }

        /// <summary>
        /// Calls is_in_add_state exactly once, and its update is the only write before the branch.
        /// Neither that method nor this one calls create_dbterm, so mydbterm must already be set.
        /// </summary>
        public bool Modify(struct_Term structterm)
        {
            //判断是否处于add状态，是的话执行mydbterm.add_new_term(structterm)
            //不是的话执行mydbterm.modify(structterm)
            if (!is_in_add_state(structterm.TermID))
            {
                if (!mydbterm.modify(structterm))
                    return false;
            }
            else
            {
                if (!mydbterm.add_new_term(structterm))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// 取得终端信息
        /// </summary>
        /// <returns></returns>
        public DataTable get_id_and_name()
        {
            create_dbterm();
            string strsql;
            //选择终端的编号和名称
            strsql = "select termid,termname from terminalsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";
            // Runs the same filtered query as the constructor, then refreshes dtTerm and returns
            // it.
            dtTerm = mydbterm.get_id_and_name(strsql);
            return dtTerm;
        }

        /// <summary>
        /// 根据所属终端主机找出终端信息
        /// </summary>
        /// <param name="commid">终端主机的ID</param>
        /// <returns></returns>
        public DataTable get_id_and_name_by_commid(string commid)
        {
            create_dbterm();
            string strsql;
            //选择终端的编号和名称
            strsql = "select termid,termname from terminalsetting where mobileno <> '10000000000' and mobileno <> '20000000000' and commid='" + sql_str(commid) + "'";
            // Adds a commid condition to the same filtered list, so only terminals of that host
            // appear; the result also replaces dtTerm.
            dtTerm = mydbterm.get_id_and_name(strsql);
            return dtTerm;
        }

        /// <summary>
        /// 取得最小的终端主机
        /// </summary>
        /// <returns></returns>
        public string get_min_commid()
        {
            create_dbterm();

            string strsql;

            //得到最小的终端主机ＩＤ
            strsql = "select min(commid) from commsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";

            // Uses the same query as deal_meter.get_min_commid, skipping hosts with either of the
            // two mobileno values.
            return mydbterm.get_string(strsql);
        }

        /// <summary>
        /// 得到某个终端主机下最小的终端ID
        /// </summary>
        /// <param name="commid">终端主机的ID</param>
        /// <returns></returns>
        public string get_min_termid_init(string commid)
        {
            create_dbterm();

            string strsql;

            //得到该终端主机下最小的终端ＩＤ
            strsql = "select min(termid) from terminalsetting where mobileno <> '10000000000' and mobileno <> '20000000000' and commid='" + sql_str(commid) + "'";

            // Unlike deal_meter.get_min_termid, this query also drops terminals with the two
            // mobileno values, and it takes the host id from the caller.
            return mydbterm.get_string(strsql);
        }

        /// <summary>
        /// 得到某种新终端的属性默认值，来源应该是终端类型表
        /// </summary>
        /// <param name="strtermid">终端编号</param>
        /// <param name="commid">所属的终端主机</param>
        /// <param name="type">终端类型编号</param>
        /// <returns></returns>
        public struct_Term get_new_term_Details(string strtermid, string commid, string type)
        {
            create_dbterm();

            // Reads the defaults row for the given type code from dataloginfo.
            string strsql = "select * from dataloginfo where dltypeid = '" + sql_str(type) + "'";

            DataTable mydt = mydbterm.get_details(strsql);

            strsql = "select c_value from App_data_config where c_ename='ServiceCentre'";//获取DCM服务中心号码
            // The service centre value is fetched even when no type row exists, but it is copied
            // into the result only when exactly one type row is found.
            string serviceCentreNum=mydbterm.get_string(strsql);
            

            struct_Term my_struct;
            my_struct = new struct_Term();

            // Defaults are applied only when exactly one type row is found. Otherwise, the object
            // built by the parameterless constructor is returned unchanged.
            if (mydt.Rows.Count == 1)
            {
                my_struct.TermID = strtermid;
                my_struct.TermName = "";
                my_struct.Type = type;
                my_struct.Manu = mydt.Rows[0]["manu"].ToString();
                // InstallDate is the current time formatted in the server culture.
                my_struct.InstallDate = DateTime.Now.ToString();
                my_struct.InstallLoca = "";
                my_struct.InstallAddr = "";
                // Empty strings, which NULL columns also produce, become 0 before conversion, so a
                // missing count, voltage or cycle does not throw. Non-numeric text would still
                // throw.
                my_struct.Anol = (mydt.Rows[0]["I_anol"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["I_anol"].ToString());
                my_struct.Digi = (mydt.Rows[0]["I_digi"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["I_digi"].ToString());
                my_struct.VoltAlert = (mydt.Rows[0]["N_VoltAlert"].ToString() == "") ? 0 : Convert.ToDecimal(mydt.Rows[0]["N_VoltAlert"].ToString());
                my_struct.VoltClose = (mydt.Rows[0]["N_VoltClose"].ToString() == "") ? 0 : Convert.ToDecimal(mydt.Rows[0]["N_VoltClose"].ToString());
                my_struct.CollCycle = (mydt.Rows[0]["CollCycle"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["CollCycle"].ToString());
                my_struct.SendCycle = (mydt.Rows[0]["SendCycle"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["SendCycle"].ToString());
                my_struct.SaveCycle = (mydt.Rows[0]["SaveCycle"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["SaveCycle"].ToString());
                my_struct.Note = "";
                my_struct.CommID = commid;
                // A new terminal starts closed, with no send flags, open times, phone number or
                // note; transtype is 0 and regionid is 1.
                my_struct.IsOpen = false;
                my_struct.IsSendA = false;
                my_struct.IsSendCA = false;
                my_struct.OpenTime_1 = "";
                my_struct.OpenTime_2 = "";
                my_struct.OpenTime_3 = "";
                my_struct.OpenTime_4 = "";
                my_struct.OpenTime_5 = "";
                my_struct.MobileNo = "";
                my_struct.ServiceCentre = serviceCentreNum;
                my_struct.transtype = 0;
                my_struct.regionid = 1;
            }
            return my_struct;
        }

        /// <summary>
        /// 得到某终端ID的详细信息
        /// </summary>
        /// <param name="strtermid">终端ID</param>
        /// <returns></returns>
        public struct_Term get_term_Details(string strtermid)
        {
            create_dbterm();

            // Reads the stored record for one terminal from terminalsetting; fields are filled
            // only when exactly one row matches.
            string strsql = "select * from terminalsetting where termid = '" + sql_str(strtermid) + "'";

            DataTable mydt = mydbterm.get_details(strsql);

            struct_Term my_struct;
            my_struct = new struct_Term();
            if (mydt.Rows.Count == 1)
            {
                my_struct.TermID = mydt.Rows[0]["termid"].ToString();
                my_struct.TermName = mydt.Rows[0]["termname"].ToString();
                my_struct.Type = mydt.Rows[0]["type"].ToString();
                my_struct.Manu = mydt.Rows[0]["manu"].ToString();
                my_struct.InstallDate = mydt.Rows[0]["installdate"].ToString();
                my_struct.InstallLoca = mydt.Rows[0]["InstallLoca"].ToString();
                my_struct.InstallAddr = mydt.Rows[0]["InstallAddr"].ToString();
                my_struct.Anol = (mydt.Rows[0]["I_anol"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["I_anol"].ToString());
                my_struct.Digi = (mydt.Rows[0]["I_digi"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["I_digi"].ToString());
                my_struct.VoltAlert = (mydt.Rows[0]["N_VoltAlert"].ToString() == "") ? 0 : Convert.ToDecimal(mydt.Rows[0]["N_VoltAlert"].ToString());
                my_struct.VoltClose = (mydt.Rows[0]["N_VoltClose"].ToString() == "") ? 0 : Convert.ToDecimal(mydt.Rows[0]["N_VoltClose"].ToString());
                my_struct.CollCycle = (mydt.Rows[0]["CollCycle"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["CollCycle"].ToString());
                my_struct.SendCycle = (mydt.Rows[0]["SendCycle"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["SendCycle"].ToString());
                my_struct.SaveCycle = (mydt.Rows[0]["SaveCycle"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["SaveCycle"].ToString());
                my_struct.Note = mydt.Rows[0]["Note"].ToString();
                my_struct.CommID = mydt.Rows[0]["CommID"].ToString();
                // Only the exact text False gives false; an empty value from a NULL column gives
                // true.
                my_struct.IsOpen = (mydt.Rows[0]["IsOpen"].ToString() == "False") ? false : true;
                my_struct.OpenTime_1 = mydt.Rows[0]["OpenTime1"].ToString();
                my_struct.OpenTime_2 = mydt.Rows[0]["OpenTime2"].ToString();
                my_struct.OpenTime_3 = mydt.Rows[0]["OpenTime3"].ToString();
                my_struct.OpenTime_4 = mydt.Rows[0]["OpenTime4"].ToString();
                my_struct.OpenTime_5 = mydt.Rows[0]["OpenTime5"].ToString();
                my_struct.MobileNo = mydt.Rows[0]["mobileno"].ToString();
                my_struct.ServiceCentre = mydt.Rows[0]["ServiceCentre"].ToString();
                my_struct.transtype = (mydt.Rows[0]["transtype"].ToString() == "") ? 0 : Convert.ToInt32(mydt.Rows[0]["transtype"].ToString());
                // A missing regionid becomes 1, matching the default for a new terminal, while a
                // missing transtype becomes 0.
                my_struct.regionid = (mydt.Rows[0]["regionid"].ToString() == "") ? 1 : Convert.ToInt32(mydt.Rows[0]["regionid"].ToString());
            }
            return my_struct;
        }

        /// <summary>
        /// 取得所有终端类型
        /// </summary>
        /// <returns></returns>
        public DataTable get_all_term_type()
        {
            create_dbterm();
            return mydbterm.query_all_term_type();
        }

        /// <summary>
        /// 得到新的终端ID
        /// </summary>
        /// <returns></returns>
        public string get_new_termid()
        {
            create_dbterm();
            // Producing the id is left entirely to db_term.get_TermID.
            return mydbterm.get_TermID();
        }

        /// <summary>
        /// 判断该终端是否处于add状态
        /// </summary>
        /// <param name="termid">终端ID</param>
        /// <returns></returns>
        public bool is_in_add_state(string termid)
        {
            // This is not a pure check. The update changes this terminal's mobileno from
            // 20000000000 to 10000000000, and the method returns true when return_result_num gives
            // a non-zero count. After a successful change the row no longer holds 20000000000, so
            // a second call for the same terminal returns false. Both values remain excluded from
            // the lists and minimum lookups above.
            string strSql = "update terminalsetting set mobileno = '10000000000' where termid='" + sql_str(termid) + "' and mobileno='20000000000'";
            return (mydbterm.return_result_num(strSql) == 0) ? false : true;
        }

    }
}
