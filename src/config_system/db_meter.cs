/*
 * Meter configuration operations built on db_comm. modify and modify_port call stored procedures
 * and treat an empty @ErrMessage output as success. execute runs any command text and reports SQL
 * errors as false, and the query methods build select text for the inherited return_datatable.
 * insert_meter composes an INSERT into metersetting from a DataRow and sends it through execute.
 * Each call opens and closes its own connection from the DBConn setting.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Configuration;
namespace DataCheck.config_system
{ /// <summary>
  /// 数据库设备类的操作
  /// </summary>
    public class db_meter : db_comm
    {
        public db_meter()
        {}
        /// <summary>
        /// 修改,增加设备
        /// </summary>
        /// <param name="qMeter"></param>
        /// <returns></returns>
        public bool modify(struct_Meter qMeter)
        {
            //读取connectionString配置
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            SqlCommand cmd = myConnection.CreateCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            // Overloads the inherited modify by parameter type, so a struct_Comm still reaches the
            // communication procedure and a struct_Meter reaches this one.
            cmd.CommandText = "sp_Modify_Meter";
            SqlParameter comSetParam = cmd.Parameters.Add(
                        "@measureid", SqlDbType.VarChar);
            comSetParam.Direction = ParameterDirection.Input;
            SqlParameter comSetParam1 = cmd.Parameters.Add(
                                    "@measurename", SqlDbType.VarChar);
            comSetParam1.Direction = ParameterDirection.Input;
            SqlParameter comSetParam2 = cmd.Parameters.Add(
                                    "@unit", SqlDbType.VarChar);
            comSetParam2.Direction = ParameterDirection.Input;
            // The numeric meter fields go in as SmallInt, so each value must fit between -32768
            // and 32767. A value outside that range fails at execution and returns false through
            // the catch blocks.
            SqlParameter comSetParam3 = cmd.Parameters.Add(
                                    "@range", SqlDbType.SmallInt);
            comSetParam3.Direction = ParameterDirection.Input;
            SqlParameter comSetParam4 = cmd.Parameters.Add(
                                    "@elevation", SqlDbType.SmallInt);
            comSetParam4.Direction = ParameterDirection.Input;
            SqlParameter comSetParam5 = cmd.Parameters.Add(
                                    "@precision", SqlDbType.SmallInt);
            comSetParam5.Direction = ParameterDirection.Input;
            SqlParameter comSetParam6 = cmd.Parameters.Add(
                                    "@decimal", SqlDbType.SmallInt);
            comSetParam6.Direction = ParameterDirection.Input;
            SqlParameter comSetParam7 = cmd.Parameters.Add(
                                    "@scale", SqlDbType.SmallInt);
            comSetParam7.Direction = ParameterDirection.Input;
            SqlParameter comSetParam8 = cmd.Parameters.Add(
                                    "@offset", SqlDbType.SmallInt);
            comSetParam8.Direction = ParameterDirection.Input;
            SqlParameter comSetParam9 = cmd.Parameters.Add(
                                    "@max", SqlDbType.SmallInt);
            comSetParam9.Direction = ParameterDirection.Input;
            SqlParameter comSetParam10 = cmd.Parameters.Add(
                                    "@min", SqlDbType.SmallInt);
            comSetParam10.Direction = ParameterDirection.Input;
            SqlParameter comSetParam11 = cmd.Parameters.Add(
                                    "@SendOutData", SqlDbType.SmallInt);
            comSetParam11.Direction = ParameterDirection.Input;
            SqlParameter comSetParam12 = cmd.Parameters.Add(
                                    "@SendChangeData", SqlDbType.SmallInt);
            comSetParam12.Direction = ParameterDirection.Input;
            SqlParameter comSetParam13 = cmd.Parameters.Add(
            "@ratio", SqlDbType.SmallInt);
            comSetParam13.Direction = ParameterDirection.Input;
            SqlParameter comSetParam14 = cmd.Parameters.Add(
                                    "@note", SqlDbType.VarChar);
            comSetParam14.Direction = ParameterDirection.Input;
            SqlParameter comSetParam15 = cmd.Parameters.Add(
                                    "@type", SqlDbType.Int);
            comSetParam15.Direction = ParameterDirection.Input;
            SqlParameter comSetParam16 = cmd.Parameters.Add(
                        "@open", SqlDbType.DateTime);
            comSetParam16.Direction = ParameterDirection.Input;
            comSetParam.Value = qMeter.MeasureID;
            comSetParam1.Value = qMeter.MeasureName;
            comSetParam2.Value = qMeter.C_Unit;
            comSetParam3.Value = qMeter.N_Range;
            comSetParam4.Value = qMeter.N_Elevation;
            comSetParam5.Value = qMeter.N_Precision;
            comSetParam6.Value = qMeter.N_Decimal;
            comSetParam7.Value = qMeter.N_Scale;
            comSetParam8.Value = qMeter.N_Offset;
            comSetParam9.Value = qMeter.N_Max;
            comSetParam10.Value = qMeter.N_Min;
            comSetParam11.Value = qMeter.SendLimit;
            comSetParam12.Value = qMeter.SendChange;
            comSetParam13.Value = qMeter.N_Ratio;
            comSetParam14.Value = qMeter.Note;
            comSetParam15.Value = qMeter.I_Type;
            comSetParam16.Value = qMeter.I_Open;
            //return参数的定义
            SqlParameter outparam = cmd.Parameters.Add("@ErrMessage", SqlDbType.VarChar, 100);
            outparam.Direction = ParameterDirection.Output;  //设定参数为out类型
            try
            {
                myConnection.Open();
                cmd.ExecuteNonQuery();
                if (outparam.Value.ToString().Length == 0)
                    return true;
                else
                    return false;

            }
            catch (SqlException ex)
            {
                return false;
            }
            catch (Exception ex)
            {
                return false;
            }
            finally
            {
                // The finally closes the connection after every return in the try and catch
                // blocks.
                myConnection.Close();
            }
        }
        /// <summary>
        /// 改变端口id
        /// </summary>
        /// <param name="measureid">设备编号</param>
        /// <param name="portid">端口编号</param>
        /// <returns></returns>
        public bool modify_port(string measureid, string portid)
        {
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            SqlCommand cmd = myConnection.CreateCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "sp_Modify_Meter_portID_for_v3";
            SqlParameter comSetParam = cmd.Parameters.Add(
                                    "@measureid", SqlDbType.VarChar);
            comSetParam.Direction = ParameterDirection.Input;
            comSetParam.Value = measureid;
            SqlParameter comSetParam1 = cmd.Parameters.Add(
                                   "@portid", SqlDbType.VarChar);
            comSetParam1.Direction = ParameterDirection.Input;
            comSetParam1.Value = portid;
            SqlParameter outparam = cmd.Parameters.Add("@ErrMessage", SqlDbType.VarChar, 100);
            outparam.Direction = ParameterDirection.Output;  //设定参数为out类型
            try
            {
                myConnection.Open();
                // Same success rule as modify: only @ErrMessage is checked, so a call that changes
                // no row still returns true when the message is empty, and any exception returns
                // false.
                cmd.ExecuteNonQuery();
                if (outparam.Value.ToString().Length == 0)
                    return true;
                else
                    return false;
            }
            catch (Exception ex)
            {
                return false;
            }
            finally
            {
                myConnection.Close();
            }


        }
        /// <summary>
        /// 执行一条指令
        /// </summary>
        /// <param name="strCmd"></param>
        /// <returns></returns>
        public bool execute(string strCmd)
        {
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            SqlCommand myCmd = new SqlCommand(strCmd, myConnection);
            // The connection opens before the try, so a failure to connect throws to the caller
            // instead of returning false; only a SqlException from the command maps to false.
            myCmd.Connection.Open();
            try
            {
                // The caller's text is the whole command, and the affected-row count is discarded.
                myCmd.ExecuteNonQuery();
            }
            catch (SqlException ex)
            {

                myCmd.Connection.Close();
                return false;
            }
            myCmd.Connection.Close();
            return true;
        }
        //返回查询的值
        public DataTable get_all_meterid(string strcommand)
        {
            // Passes the query text to return_datatable unchanged.
            return return_datatable(strcommand);
        }
        public DataTable query_meterinfo(string meterid)
        {
            // Doubling single quotes keeps meterid inside its literal; an unknown meter gives an
            // empty table that still carries the meterinfo columns.
            string strcommand = "select * from meterinfo where meterid='" + meterid.Replace("'", "''") + "'";
            return return_datatable(strcommand);
        }
        //返回确定终端的信息
        public DataTable query_now_terminfor(string termid)
        {
            // An unknown termid yields an empty table with just these three columns.
            string strcommand = "select termid, installaddr, installloca from terminalsetting where termid='"
                + termid.Replace("'", "''") + "'";
            return return_datatable(strcommand);
        }

        //由row生成设备集合,添加meter使用a.metersetting
        public bool insert_meter(DataRow myRow)
        {
            // Every value, numeric ones included, is written as a quoted string literal with its
            // quotes doubled, so SQL Server converts the text to each column's type. note is
            // always '' and i_open always '0'. The row must have every named column, or the
            // DataRow indexer throws ArgumentException before any SQL runs. InstallDate uses its
            // ToString text, which for a DateTime follows the current culture.
            string cmd = "insert into metersetting (meterid,metername,metertype,manu,installDate,installLoca,installAddr,signaltype,termid,measureid,measurename,datatype,c_unit,n_range,n_elevation,n_precision,n_decimal,n_scale,n_offset,n_max,n_min,n_ratio,note,i_type,i_open,portid) values ('"
                            +myRow["MeterID"].ToString().Replace("'", "''") +"','"+myRow["MeterName"].ToString().Replace("'", "''") +"','"+myRow["MeterType"].ToString().Replace("'", "''") +"','"+myRow["Manu"].ToString().Replace("'", "''") +"','"
                            + myRow["InstallDate"].ToString().Replace("'", "''") + "','" + myRow["InstallLoca"].ToString().Replace("'", "''") + "','" + myRow["InstallAddr"].ToString().Replace("'", "''") + "','"+ myRow["SignalType"].ToString().Replace("'", "''") +"','"
                            +myRow["TermID"].ToString().Replace("'", "''") +"','"+myRow["MeasureID"].ToString().Replace("'", "''") +"','"+myRow["MeasureName"].ToString().Replace("'", "''") +"','"+myRow["DataType"].ToString().Replace("'", "''") +"','"
                            +myRow["C_Unit"].ToString().Replace("'", "''") +"','"+myRow["N_Range"].ToString().Replace("'", "''") +"','"+myRow["N_Elevation"].ToString().Replace("'", "''") +"','"+myRow["N_Precision"].ToString().Replace("'", "''") +"','"
                            +myRow["N_Decimal"].ToString().Replace("'", "''") +"','"+myRow["N_Scale"].ToString().Replace("'", "''") +"','"+myRow["N_Offset"].ToString().Replace("'", "''") +"','"+myRow["N_Max"].ToString().Replace("'", "''") +"','"
                            +myRow["N_Min"].ToString().Replace("'", "''") +"','"+myRow["N_Ratio"].ToString().Replace("'", "''") +"','','"+myRow["I_Type"].ToString().Replace("'", "''") +"','0','"+ myRow["PortID"].ToString().Replace("'", "''") +"')";
            // A conversion or constraint error raises a SqlException inside execute and becomes
            // false here, while a connection failure still throws.
            if (!execute(cmd))
                return false;
            return true;
        }

    }
}
