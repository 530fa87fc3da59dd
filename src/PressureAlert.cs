/*
 * Reads and clears pressure alert records and stores alert thresholds. GetAlertInfo lists rows
 * whose i_sign is 1 from measureoutalert and measurebreakalert. SetAlertOK sets i_sign to 0 in the
 * same tables up to a given time, so those rows drop out of later listings. SetAlertLevel writes a
 * threshold per level into alert_config. All three use the DB field, which must be set first.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using DataCheck.config_system;


namespace DataCheck
{
    /// <summary>
    /// 压力预警类
    /// </summary>
    public class PressureAlert
    {
        public DataBase DB;
        public PressureAlert()
        {
            
        }
        //根据量测点和日期,返回预警数据
        public DataTable GetAlertInfo(string measureid, System.DateTime colldatetime)
        {
            string cmd = "";
           DataTable rsdt;
            // Default row limit, replaced by the AlertInfoSize config value when present;
            // int.Parse throws if that value is not an integer.
            int num = 10;
            cmd = "select c_value from app_data_config where c_ename='AlertInfoSize'";
            rsdt = DB.Get_Data(cmd);
            if (rsdt != null && rsdt.Rows.Count > 0)
                num = int.Parse(rsdt.Rows[0][0].ToString());
            rsdt = null;
            cmd = "select top "+num.ToString()+" * from ";
            // Break alerts are renamed to the out-alert columns so UNION can stack them, and the
            // literal type column tells which table a row came from; UNION also drops identical
            // rows.
            cmd +="(select measureid,n_num,i_tag,colldatetime,'2' as type from measureoutalert ";
            cmd += "where i_sign=1 and measureid in ('" + measureid.Replace("'", "''") +"') and colldatetime <= '" +  colldatetime.ToString("yyyy-MM-dd HH:mm:ss") + "' ";
            cmd += "union ";
            cmd += "select measureid,n_endnum as n_num,i_tag,collendtime as colldatetime,'3' as type from measurebreakalert ";
            cmd += "where i_sign=1 and measureid in ('" + measureid.Replace("'", "''") + "') and collendtime <= '" + colldatetime.ToString("yyyy-MM-dd HH:mm:ss") + "'";
            // Ordering by time descending before TOP keeps the newest num alerts at or before
            // colldatetime.
            cmd += ") as a order by measureid,colldatetime desc";

            rsdt = DB.Get_Data(cmd);
            return rsdt;
        }
        //根据设备编号和日期修改报警状态
        public Boolean SetAlertOK(string measureid, System.DateTime colldatetime)
        {
            string cmd = "";
            //清除测量点报警
            cmd = "update measureoutalert set i_sign=0 where measureid='" + measureid.Replace("'", "''") + "' and colldatetime <= '" +  colldatetime.ToString("yyyy-MM-dd HH:mm:ss")  + "'";
            DB.Run_SQL(cmd);
            //清除中断报警
            cmd = "update measurebreakalert set i_sign=0 where measureid='" + measureid.Replace("'", "''") + "' and collendtime <= '" +colldatetime.ToString("yyyy-MM-dd HH:mm:ss") + "'";
            DB.Run_SQL(cmd);
            // Returns true once both updates have been issued; the outcome of Run_SQL is not
            // examined.
            return true;

        }
        //设置报警级别*
        public Boolean SetAlertLevel(int level, double num)
        {
            string cmd = "";
            DataTable rsdt;
            double maxnum = 0;
            //根据量程判断阀值是否超限
            cmd = "select max(n_range) from metersetting where datatype ='01'";
            rsdt = DB.Get_Data(cmd);
            // max() without GROUP BY yields one row, null when no meter matches, which leaves
            // maxnum at 0 and skips the range check. With a largest range of 1.6, num 2 is
            // rejected and 0.8 is accepted.
            if (!rsdt.Rows[0].IsNull(0))
                maxnum = (double)rsdt.Rows[0][0];
            if ((maxnum > 0) && (num > maxnum))
                return false;
            else if (num < 0)
                return false;
            //查询配置表是否有配置，有则修改，无则插入
            cmd = "select * from alert_config where level_id=" + level.ToString() +" and datatype='01'";
            rsdt = DB.Get_Data(cmd);
            // Updates the level's existing row or inserts one, so repeated calls for a level
            // rewrite matching rows rather than adding more.
            if (rsdt.Rows.Count > 0)
            {
                cmd = "update alert_config set num = " + num.ToString() + " where level_id=" + level.ToString() + " and datatype='01'";
                DB.Run_SQL(cmd);
            }
            else
            {
                cmd = "insert into alert_config (datatype,level_id,num) values('01'," + level.ToString() + "," +num.ToString() +")";
                DB.Run_SQL(cmd);
            }
            cmd = "";
            return true;
        }

    }
}
