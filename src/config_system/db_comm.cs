/*
 * Runs SQL Server commands for communication records. Each method opens its own SqlConnection from
 * the DBConn app setting and releases it before returning, so calls share no state and need no
 * order. return_datatable backs the methods that return tables, while modify, get_CommID and
 * Del_Comm call stored procedures and read output parameters to decide the result. Failures are
 * handled per method: some throw, and others map to false, an empty string or "0".
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Configuration;


namespace DataCheck.config_system
{
    /// <summary>
    /// 数据库通讯设备操作类
    /// 带参数数据库操作实例
    /// </summary>

    public class db_comm
    {
        public db_comm()
        {
        }

        /// <summary>
        /// Closes an open connection; on a newly built connection it does nothing.
        /// </summary>
        protected void close_if_open(SqlConnection cn)
        {
            //判断连接是否关闭,如果为启用状态,则关闭连接
            if (cn.State == ConnectionState.Open)
                cn.Close();
        }
        /// <summary>
        /// 返回Datatable
        /// </summary>
        /// <param name="strcommand">sql语句</param>
        /// <returns></returns>
        protected DataTable return_datatable(string strcommand)
        {
            //读取connectionString配置
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            close_if_open(myConnection);

            // The connection is still closed here, and SqlDataAdapter.Fill opens and closes it
            // around the query, so the Close below has nothing left to do. A Fill error propagates
            // to the caller.
            SqlDataAdapter da = new SqlDataAdapter(strcommand, myConnection);

            //存储实体化
            DataTable dt = new DataTable();

            da.Fill(dt);
            myConnection.Close();

            return dt;
        }
        /// <summary>
        /// 返回执行命令后的受影响的行数
        /// </summary>
        /// <param name="strcommand">需要执行的sql命令</param>
        /// <returns></returns>
        public int return_result_num(string strcommand)
        {
           //读取connectionString配置
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            close_if_open(myConnection);

            //创建一个连接命令对象
            SqlCommand myCommand = new SqlCommand(strcommand, myConnection);
            // If ExecuteNonQuery throws, the finally still closes the connection.
            try
            {
                myConnection.Open();
                // Returns the affected row count, or -1 for statements that report none, such as
                // those run under SET NOCOUNT ON.
                return myCommand.ExecuteNonQuery();
            }
            finally
            {
                myConnection.Close();
            }
        }
        /// <summary>
        /// 返回结果集为id和name的Datatable
        /// </summary>
        /// <param name="strcommand">sql语句</param>
        /// <returns></returns>
        public DataTable get_id_and_name(string strcommand)
        {
            // get_id_and_name, get_info and get_details all hand the text to return_datatable
            // unchanged, so their columns depend only on the query given.
            return return_datatable(strcommand);

        }
        /// <summary>
        /// 返回结果列为: 通讯id,名字,手机号,打开方式,com端口,波特率,接收周期,传输方式,附注.
        /// </summary>
        /// <param name="strcommand">调用存储过程的命令</param>
        /// <returns></returns>
        public DataTable get_info(string strcommand)
        {
            return return_datatable(strcommand);
        }

        public DataTable get_details(string strcommand)
        {

            return return_datatable(strcommand);
        }
        /// <summary>
        /// 修改/添加通讯信息
        /// </summary>
        /// <param name="structcomm"></param>
        /// <returns></returns>
        public bool modify(struct_Comm structcomm)
        {
            bool flag = false;
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            SqlCommand cmd = myConnection.CreateCommand();
            // With CommandType.StoredProcedure, parameters are matched to the procedure by name,
            // so the order of the Add calls and value assignments below does not matter.
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "sp_AddNewComm_for_v3";
            // VarChar parameters without a size take it from the assigned value. @newAPN,
            // @newDns1, @newDns2 and @newIP get both type and value inferred from the struct
            // fields.
            SqlParameter comSetParam = cmd.Parameters.Add(
                        "@newCommName", SqlDbType.VarChar);
            comSetParam.Direction = ParameterDirection.Input;
            SqlParameter comSetParam1 = cmd.Parameters.Add(
                        "@newMobileNo", SqlDbType.VarChar);
            comSetParam1.Direction = ParameterDirection.Input;
            SqlParameter comSetParam2 = cmd.Parameters.Add(
                        "@newCOMPortID", SqlDbType.VarChar);
            comSetParam2.Direction = ParameterDirection.Input;
            SqlParameter comSetParam3 = cmd.Parameters.Add(
                        "@newCommSpeed", SqlDbType.SmallInt);
            comSetParam3.Direction = ParameterDirection.Input;
            SqlParameter comSetParam4 = cmd.Parameters.Add(
                        "@newReceiveCycle", SqlDbType.SmallInt);
            comSetParam4.Direction = ParameterDirection.Input;
            SqlParameter comSetParam5 = cmd.Parameters.Add(
                        "@newNote", SqlDbType.VarChar);
            comSetParam5.Direction = ParameterDirection.Input;
            SqlParameter comSetParam6 = cmd.Parameters.Add(
                        "@newCommID", SqlDbType.VarChar);
            comSetParam6.Direction = ParameterDirection.Input;
            SqlParameter comSetParam7 = cmd.Parameters.Add(
                      "@newTransType", SqlDbType.Int);
            SqlParameter comSetParam8 = cmd.Parameters.Add(//过程赋值
             "@newAPN", structcomm.APN);
            SqlParameter comSetParam9 = cmd.Parameters.Add(
            "@newDns1",structcomm.Dns1);
            SqlParameter comSetParam10 = cmd.Parameters.Add(
          "@newDns2", structcomm.Dns2);
            SqlParameter comSetParam11 = cmd.Parameters.Add(
                      "@newIP", structcomm.IP);
            comSetParam7.Direction = ParameterDirection.Input;
            comSetParam.Value = structcomm.CommName;
            comSetParam1.Value = structcomm.MobileNo;
            comSetParam2.Value = structcomm.ComPortID;
            comSetParam3.Value = structcomm.CommSpeed;
            comSetParam4.Value = structcomm.ReceiveCycle;
            comSetParam5.Value = structcomm.Note;
            comSetParam6.Value = structcomm.CommID;
            comSetParam7.Value = structcomm.TransType;
            //返回参数
            SqlParameter outparam = cmd.Parameters.Add("@ErrMessage", SqlDbType.VarChar, 30);
            outparam.Direction = ParameterDirection.Output;  //设定参数为out类型
            try
            {
                close_if_open(myConnection);
                myConnection.Open();
                cmd.ExecuteNonQuery();//执行sql并返回影响条数
                // An empty or NULL @ErrMessage means success, since DBNull.ToString() is empty.
                // The affected-row count is ignored, and any exception, SQL or other, is swallowed
                // and leaves false.
                if (outparam.Value.ToString().Length == 0)
                {
                    flag = true;

                }

            }
            catch (SqlException ex)
            {

            }
            catch (Exception ex)
            {

            }
            finally
            {
                myConnection.Close();
            }
            return flag;
        }
        /// <summary>
        /// 执行一条指令,用户返回一个字符串
        /// </summary>
        /// <param name="strcommand">指令,返回结果集第一行的第一列</param>
        /// <returns></returns>
        public string get_string(string strcommand)
        {
            //读取connectionString配置
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            string myScalar="";

            //创建SQL命令对象
            close_if_open(myConnection);
            SqlCommand  myCommand = new SqlCommand(strcommand, myConnection);
            try
            {
                myConnection.Open();
                // ExecuteScalar gives null when there are no rows, and that null is returned
                // rather than "". A DBNull or non-string first column makes the cast throw, which
                // yields "".
                myScalar = (string)myCommand.ExecuteScalar();

            }

            catch
            {
                myScalar = "";
            }
            finally
            {
                myConnection.Close();
            }
            return myScalar;
        }

        /// <summary>
        /// 返回一个可用的CommID
        /// </summary>
        public string get_CommID()
        {
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            close_if_open(myConnection);
            //创建SQL命令对象

            SqlCommand myCommand = myConnection.CreateCommand();

            myCommand.CommandType = CommandType.StoredProcedure;

            myCommand.CommandText = "sp_return_commid";

            SqlParameter CommNum = myCommand.Parameters.Add("@CommNum", SqlDbType.Int);

            CommNum.Direction = ParameterDirection.Input;

            // @CommNum is fixed at 1. The @NewID output comes back as text, an empty string if it
            // stays NULL, and any exception returns "0" instead.
            CommNum.Value = 1;

            //传递参数

            SqlParameter NewID = myCommand.Parameters.Add("@NewID", SqlDbType.VarChar, 30);

            NewID.Direction = ParameterDirection.Output;

            try
            {

                myConnection.Open();

                myCommand.ExecuteNonQuery();

                return NewID.Value.ToString();

            }//end try

            catch (Exception e)
            {

                return "0";

            }//end catch

            finally
            {
                myConnection.Close();
            }
        }
        /// <summary>
        /// 返回一个整数值
        /// </summary>
        /// <param name="strcommand">查询的过程，只返回一个整数结果</param>
        /// <returns></returns>
        public int return_num(string strcommand)
        {
            //读取connectionString配置
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);

            //创建SQL命令对象
            close_if_open(myConnection);
            SqlCommand myCommand = new SqlCommand(strcommand, myConnection);
            try
            {
                myConnection.Open();
                // Throws if the query returns null or a non-int value; the finally still closes.
                return (int)myCommand.ExecuteScalar();
            }
            finally
            {
                myConnection.Close();
            }
        }
        /// <summary>
        /// 删除modem时，删除其相关的server
        /// </summary>
        /// <param name="strcommid"></param>
        /// <returns></returns>
        public bool Del_Comm(string strcommid)
        {
            bool flag = false;
            string strConnection = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(strConnection);
            close_if_open(myConnection);
            // 创建SQL命令对象
            SqlCommand myCommand = myConnection.CreateCommand();

            myCommand.CommandType = CommandType.StoredProcedure;

            myCommand.CommandText = "sp_Del_CommID_at_Adding_for_v3";

            SqlParameter myParam = myCommand.Parameters.Add("@strCommID", SqlDbType.VarChar);
            myParam.Direction = ParameterDirection.Input;
            myParam.Value = strcommid;
            // 错误代码
            SqlParameter err = myCommand.Parameters.Add("@Err", SqlDbType.Int);

            err.Direction = ParameterDirection.Output;

            try
            {
                myConnection.Open();

                myCommand.ExecuteNonQuery();
                // @Err 0 means success and any other code means false. A NULL @Err becomes "",
                // which Convert.ToInt32 rejects with a FormatException; that exception is not
                // caught here, unlike SqlException.
                int errcode = Convert.ToInt32(err.Value.ToString());

                if (errcode != 0)
                    flag = false;
                else
                    flag = true;
            }
            catch (SqlException ex)
            {
                flag = false;
            }
            finally
            {
                myConnection.Close();
            }
            return flag;
           

        }

    }
}
