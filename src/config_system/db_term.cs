/*
 * Writes, deletes and reads terminal configuration rows through SQL Server stored procedures. It
 * also has a helper that runs any SQL text and returns a single string. Every method reads the
 * DBConn app setting, creates its own SqlConnection, runs one command and closes that connection,
 * so no connection or state is shared between calls. add_new_term and modify map struct_Term
 * fields onto typed parameters. They report false on any exception or on a non-empty @ErrMessage
 * output, while get_TermID and get_string return fallback strings on failure.
 */
using System;
using System.Data;
using System.Data.SqlClient;   //引用该命名空间
using System.Configuration;

namespace DataCheck.config_system
{
    /// <summary>
    /// Derives from db_comm, which supplies the close_if_open helper used by query_all_term_type
    /// and get_string.
    /// </summary>
    public class db_term : db_comm
    {
        public bool add_new_term(struct_Term qTerm)
        {
            // The setting is read on every call. If the key is absent the connection string is
            // null, so Open fails and the generic catch below turns that into false.
            string Conn = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(Conn);

            SqlCommand myCommand = myConnection.CreateCommand();
            myCommand.CommandType = CommandType.StoredProcedure;
            // With CommandType.StoredProcedure, SqlClient binds parameters by name, so each name
            // added below must match a parameter the procedure declares; their order here does not
            // matter.
            myCommand.CommandText = "sp_Add_New_Term_for_v3";  //如设备版本有变化，存储过程名相应改变

            // No size is given, so SqlClient sizes this parameter from the length of the TermID
            // string it carries.
            SqlParameter myParameter_p = myCommand.Parameters.Add("@NewTermID", SqlDbType.VarChar);
            myParameter_p.Direction = ParameterDirection.Input;
            myParameter_p.Value = qTerm.TermID;

            // A fixed Size makes SqlClient cut longer input values down to that size, so a
            // 25-character name reaches the procedure as its first 20 characters; the same applies
            // to every sized VarChar below.
            SqlParameter myParameter_p1 = myCommand.Parameters.Add("@qTermName", SqlDbType.VarChar, 20);
            myParameter_p1.Direction = ParameterDirection.Input;
            myParameter_p1.Value = qTerm.TermName;

            SqlParameter myParameter_p2 = myCommand.Parameters.Add("@qTermType", SqlDbType.VarChar, 20);
            myParameter_p2.Direction = ParameterDirection.Input;
            myParameter_p2.Value = qTerm.Type;

            SqlParameter myParameter_p3 = myCommand.Parameters.Add("@qManu", SqlDbType.VarChar, 50);
            myParameter_p3.Direction = ParameterDirection.Input;
            myParameter_p3.Value = qTerm.Manu;

            // InstallDate must fall inside the SQL datetime range. A value outside it makes
            // execution throw, and the catch blocks then return false.
            SqlParameter myParameter_p4 = myCommand.Parameters.Add("@qDate", SqlDbType.DateTime);
            myParameter_p4.Direction = ParameterDirection.Input;
            myParameter_p4.Value = qTerm.InstallDate;

            SqlParameter myParameter_p5 = myCommand.Parameters.Add("@qAddr", SqlDbType.VarChar, 100);
            myParameter_p5.Direction = ParameterDirection.Input;
            myParameter_p5.Value = qTerm.InstallAddr;

            SqlParameter myParameter_p6 = myCommand.Parameters.Add("@qLoca", SqlDbType.VarChar, 50);
            myParameter_p6.Direction = ParameterDirection.Input;
            myParameter_p6.Value = qTerm.InstallLoca;

            SqlParameter myParameter_p7 = myCommand.Parameters.Add("@q_I_Anol", SqlDbType.Int);
            myParameter_p7.Direction = ParameterDirection.Input;
            myParameter_p7.Value = qTerm.Anol;

            SqlParameter myParameter_p8 = myCommand.Parameters.Add("@q_I_Digi", SqlDbType.Int);
            myParameter_p8.Direction = ParameterDirection.Input;
            myParameter_p8.Value = qTerm.Digi;

            // Declared as decimal(18,3) so the procedure receives the alert voltage with three
            // decimal places; VoltClose below uses the same shape.
            SqlParameter myParameter_p9 = myCommand.Parameters.Add("@q_N_VoltAlert", SqlDbType.Decimal);
            myParameter_p9.Precision = 18;
            myParameter_p9.Scale = 3;
            myParameter_p9.Direction = ParameterDirection.Input;
            myParameter_p9.Value = qTerm.VoltAlert;

            SqlParameter myParameter_p10 = myCommand.Parameters.Add("@q_N_VoltClose", SqlDbType.Decimal);
            myParameter_p10.Precision = 18;
            myParameter_p10.Scale = 3;
            myParameter_p10.Direction = ParameterDirection.Input;
            myParameter_p10.Value = qTerm.VoltClose;

            SqlParameter myParameter_p11 = myCommand.Parameters.Add("@qCollCycle", SqlDbType.Int);
            myParameter_p11.Direction = ParameterDirection.Input;
            myParameter_p11.Value = qTerm.CollCycle;

            SqlParameter myParameter_p12 = myCommand.Parameters.Add("@qSendCycle", SqlDbType.Int);
            myParameter_p12.Direction = ParameterDirection.Input;
            myParameter_p12.Value = qTerm.SendCycle;

            SqlParameter myParameter_p13 = myCommand.Parameters.Add("@qSaveCycle", SqlDbType.Int);
            myParameter_p13.Direction = ParameterDirection.Input;
            myParameter_p13.Value = qTerm.SaveCycle;

            SqlParameter myParameter_p14 = myCommand.Parameters.Add("@qNote", SqlDbType.VarChar, 100);
            myParameter_p14.Direction = ParameterDirection.Input;
            // A null Value is not sent as a SQL value, so a missing note is coerced to an empty
            // string before it is passed.
            myParameter_p14.Value = qTerm.Note == null ? "" : qTerm.Note;

            // Mobile and service-centre numbers are limited to 11 characters, and the comm IDs
            // below to 2.
            SqlParameter myParameter_p15 = myCommand.Parameters.Add("@qMobileNo", SqlDbType.VarChar, 11);
            myParameter_p15.Direction = ParameterDirection.Input;
            myParameter_p15.Value = qTerm.MobileNo;

            SqlParameter myParameter_p16 = myCommand.Parameters.Add("@qCommID", SqlDbType.VarChar, 2);
            myParameter_p16.Direction = ParameterDirection.Input;
            myParameter_p16.Value = qTerm.CommID;

            SqlParameter myParameter_p17 = myCommand.Parameters.Add("@qComm_1", SqlDbType.VarChar, 2);
            myParameter_p17.Direction = ParameterDirection.Input;
            myParameter_p17.Value = qTerm.CommID_1;

            SqlParameter myParameter_p18 = myCommand.Parameters.Add("@qOpen", SqlDbType.Bit);
            myParameter_p18.Direction = ParameterDirection.Input;
            myParameter_p18.Value = qTerm.IsOpen;

            SqlParameter myParameter_p19 = myCommand.Parameters.Add("@qSendA", SqlDbType.Bit);
            myParameter_p19.Direction = ParameterDirection.Input;
            myParameter_p19.Value = qTerm.IsSendA;

            SqlParameter myParameter_p20 = myCommand.Parameters.Add("@qSendCA", SqlDbType.Bit);
            myParameter_p20.Direction = ParameterDirection.Input;
            myParameter_p20.Value = qTerm.IsSendCA;

            // Each of the five open-time slots is sent as a string of at most 4 characters.
            SqlParameter myParameter_p21 = myCommand.Parameters.Add("@qOpen_1", SqlDbType.VarChar, 4);
            myParameter_p21.Direction = ParameterDirection.Input;
            myParameter_p21.Value = qTerm.OpenTime_1;

            SqlParameter myParameter_p22 = myCommand.Parameters.Add("@qOpen_2", SqlDbType.VarChar, 4);
            myParameter_p22.Direction = ParameterDirection.Input;
            myParameter_p22.Value = qTerm.OpenTime_2;

            SqlParameter myParameter_p23 = myCommand.Parameters.Add("@qOpen_3", SqlDbType.VarChar, 4);
            myParameter_p23.Direction = ParameterDirection.Input;
            myParameter_p23.Value = qTerm.OpenTime_3;

            SqlParameter myParameter_p24 = myCommand.Parameters.Add("@qOpen_4", SqlDbType.VarChar, 4);
            myParameter_p24.Direction = ParameterDirection.Input;
            myParameter_p24.Value = qTerm.OpenTime_4;

            SqlParameter myParameter_p25 = myCommand.Parameters.Add("@qOpen_5", SqlDbType.VarChar, 4);
            myParameter_p25.Direction = ParameterDirection.Input;
            myParameter_p25.Value = qTerm.OpenTime_5;

            SqlParameter myParameter_p26 = myCommand.Parameters.Add("@qServiceCentre", SqlDbType.VarChar, 11);
            myParameter_p26.Direction = ParameterDirection.Input;
            myParameter_p26.Value = qTerm.ServiceCentre;

            SqlParameter myParameter_p27 = myCommand.Parameters.Add("@qTransType", SqlDbType.Int);
            myParameter_p27.Direction = ParameterDirection.Input;
            myParameter_p27.Value = qTerm.transtype;

            SqlParameter myParameter_p28 = myCommand.Parameters.Add("@qRegionid", SqlDbType.Int);
            myParameter_p28.Direction = ParameterDirection.Input;
            myParameter_p28.Value = qTerm.regionid;

            // Output VarChar parameters need an explicit Size to receive data; the procedure
            // reports a problem as text of up to 30 characters here.
            SqlParameter myParameter = myCommand.Parameters.Add("@ErrMessage", SqlDbType.VarChar, 30);
            myParameter.Direction = ParameterDirection.Output;

            try
            {
                myConnection.Open();

                // Output parameter values are only filled in after the command has finished
                // executing, so they are read after this call.
                myCommand.ExecuteNonQuery();

                // If the procedure leaves @ErrMessage NULL, Value is DBNull, whose ToString gives
                // an empty string, so that case counts as success.
                string errMessage = myParameter.Value.ToString();
                if (errMessage.Length > 0)
                {
                    return false;
                }
            }
            catch (SqlException se)
            {
                // SQL errors and all other exceptions are swallowed, so callers only see false and
                // get no detail about the failure.
                return false;
            }
            catch (Exception e)
            {
                return false;
            }
            finally
            {
                // Runs on every path, including the early returns inside try and catch, so the
                // connection is always closed before the method leaves.
                myConnection.Close();
            }

            return true;
        }

        public bool modify(struct_Term qTerm)
        {
            string Conn = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(Conn);

            SqlCommand myCommand = myConnection.CreateCommand();
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = "sp_Modify_Term_for_v3";   //如设备版本有变化，存储过程名相应改变

            SqlParameter myParameter_p = myCommand.Parameters.Add("@NewTermID", SqlDbType.VarChar);
            myParameter_p.Direction = ParameterDirection.Input;
            myParameter_p.Value = qTerm.TermID;

            SqlParameter myParameter_p1 = myCommand.Parameters.Add("@qTermName", SqlDbType.VarChar, 20);
            myParameter_p1.Direction = ParameterDirection.Input;
            myParameter_p1.Value = qTerm.TermName;

            SqlParameter myParameter_p2 = myCommand.Parameters.Add("@qTermType", SqlDbType.VarChar, 20);
            myParameter_p2.Direction = ParameterDirection.Input;
            myParameter_p2.Value = qTerm.Type;

            SqlParameter myParameter_p3 = myCommand.Parameters.Add("@qManu", SqlDbType.VarChar, 50);
            myParameter_p3.Direction = ParameterDirection.Input;
            myParameter_p3.Value = qTerm.Manu;

            SqlParameter myParameter_p4 = myCommand.Parameters.Add("@qDate", SqlDbType.DateTime);
            myParameter_p4.Direction = ParameterDirection.Input;
            myParameter_p4.Value = qTerm.InstallDate;

            SqlParameter myParameter_p5 = myCommand.Parameters.Add("@qAddr", SqlDbType.VarChar, 100);
            myParameter_p5.Direction = ParameterDirection.Input;
            myParameter_p5.Value = qTerm.InstallAddr;

            SqlParameter myParameter_p6 = myCommand.Parameters.Add("@qLoca", SqlDbType.VarChar, 50);
            myParameter_p6.Direction = ParameterDirection.Input;
            myParameter_p6.Value = qTerm.InstallLoca;

            SqlParameter myParameter_p7 = myCommand.Parameters.Add("@q_I_Anol", SqlDbType.Int);
            myParameter_p7.Direction = ParameterDirection.Input;
            myParameter_p7.Value = qTerm.Anol;

            SqlParameter myParameter_p8 = myCommand.Parameters.Add("@q_I_Digi", SqlDbType.Int);
            myParameter_p8.Direction = ParameterDirection.Input;
            myParameter_p8.Value = qTerm.Digi;

            SqlParameter myParameter_p9 = myCommand.Parameters.Add("@q_N_VoltAlert", SqlDbType.Decimal);
            myParameter_p9.Precision = 18;
            myParameter_p9.Scale = 3;
            myParameter_p9.Direction = ParameterDirection.Input;
            myParameter_p9.Value = qTerm.VoltAlert;

            SqlParameter myParameter_p10 = myCommand.Parameters.Add("@q_N_VoltClose", SqlDbType.Decimal);
            myParameter_p10.Precision = 18;
            myParameter_p10.Scale = 3;
            myParameter_p10.Direction = ParameterDirection.Input;
            myParameter_p10.Value = qTerm.VoltClose;

            SqlParameter myParameter_p11 = myCommand.Parameters.Add("@qCollCycle", SqlDbType.Int);
            myParameter_p11.Direction = ParameterDirection.Input;
            myParameter_p11.Value = qTerm.CollCycle;

            SqlParameter myParameter_p12 = myCommand.Parameters.Add("@qSendCycle", SqlDbType.Int);
            myParameter_p12.Direction = ParameterDirection.Input;
            myParameter_p12.Value = qTerm.SendCycle;

            SqlParameter myParameter_p13 = myCommand.Parameters.Add("@qSaveCycle", SqlDbType.Int);
            myParameter_p13.Direction = ParameterDirection.Input;
            myParameter_p13.Value = qTerm.SaveCycle;

            SqlParameter myParameter_p15 = myCommand.Parameters.Add("@qMobileNo", SqlDbType.VarChar, 11);
            myParameter_p15.Direction = ParameterDirection.Input;
            myParameter_p15.Value = qTerm.MobileNo;

            SqlParameter myParameter_p16 = myCommand.Parameters.Add("@qCommID", SqlDbType.VarChar, 2);
            myParameter_p16.Direction = ParameterDirection.Input;
            myParameter_p16.Value = qTerm.CommID;

            SqlParameter myParameter_p17 = myCommand.Parameters.Add("@qComm_1", SqlDbType.VarChar, 2);
            myParameter_p17.Direction = ParameterDirection.Input;
            myParameter_p17.Value = qTerm.CommID_1;

            SqlParameter myParameter_p18 = myCommand.Parameters.Add("@qOpen", SqlDbType.Bit);
            myParameter_p18.Direction = ParameterDirection.Input;
            myParameter_p18.Value = qTerm.IsOpen;

            SqlParameter myParameter_p21 = myCommand.Parameters.Add("@qOpen_1", SqlDbType.VarChar, 4);
            myParameter_p21.Direction = ParameterDirection.Input;
            myParameter_p21.Value = qTerm.OpenTime_1;

            SqlParameter myParameter_p22 = myCommand.Parameters.Add("@qOpen_2", SqlDbType.VarChar, 4);
            myParameter_p22.Direction = ParameterDirection.Input;
            myParameter_p22.Value = qTerm.OpenTime_2;

            SqlParameter myParameter_p23 = myCommand.Parameters.Add("@qOpen_3", SqlDbType.VarChar, 4);
            myParameter_p23.Direction = ParameterDirection.Input;
            myParameter_p23.Value = qTerm.OpenTime_3;

            SqlParameter myParameter_p24 = myCommand.Parameters.Add("@qOpen_4", SqlDbType.VarChar, 4);
            myParameter_p24.Direction = ParameterDirection.Input;
            myParameter_p24.Value = qTerm.OpenTime_4;

            SqlParameter myParameter_p25 = myCommand.Parameters.Add("@qOpen_5", SqlDbType.VarChar, 4);
            myParameter_p25.Direction = ParameterDirection.Input;
            myParameter_p25.Value = qTerm.OpenTime_5;

            SqlParameter myParameter_p26 = myCommand.Parameters.Add("@qServiceCentre", SqlDbType.VarChar, 11);
            myParameter_p26.Direction = ParameterDirection.Input;
            myParameter_p26.Value = qTerm.ServiceCentre;
            SqlParameter myParameter_p28 = myCommand.Parameters.Add("@qTransType", SqlDbType.Int);
            myParameter_p28.Direction = ParameterDirection.Input;
            myParameter_p28.Value = qTerm.transtype;

            SqlParameter myParameter_p29 = myCommand.Parameters.Add("@qRegionid", SqlDbType.Int);
            myParameter_p29.Direction = ParameterDirection.Input;
            myParameter_p29.Value = qTerm.regionid;

            // Same contract as in add_new_term: a non-empty string here means the procedure
            // rejected the change.
            SqlParameter myParameter = myCommand.Parameters.Add("@ErrMessage", SqlDbType.VarChar, 30);
            myParameter.Direction = ParameterDirection.Output;

            try
            {
                myConnection.Open();

                myCommand.ExecuteNonQuery();

                string errMessage = myParameter.Value.ToString();
                if (errMessage.Length > 0)
                {
                    return false;
                }
            }
            catch (SqlException se)
            {
                return false;
            }
            catch (Exception e)
            {
                return false;
            }
            finally
            {
                myConnection.Close();
            }

            return true;
        }

        public bool del_TermID(string delTermID)
        {
            string Conn = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(Conn);

            SqlCommand myCommand = myConnection.CreateCommand();
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = "sp_Del_TermID_at_Adding";

            SqlParameter myParameter_p = myCommand.Parameters.Add("@strTermID", SqlDbType.VarChar);
            myParameter_p.Direction = ParameterDirection.Input;
            myParameter_p.Value = delTermID;

            // Unlike the insert and update methods, failure is reported as an integer code rather
            // than text.
            SqlParameter myParameter = myCommand.Parameters.Add("@Err", SqlDbType.Int);
            myParameter.Direction = ParameterDirection.Output;

            try
            {
                myConnection.Open();

                myCommand.ExecuteNonQuery();

                int errcode;
                // If @Err comes back NULL, ToString gives an empty string and Convert.ToInt32
                // throws FormatException. Only SqlException is caught here, so that exception
                // reaches the caller after finally closes the connection.
                errcode = Convert.ToInt32(myParameter.Value.ToString());
                if (errcode != 0)
                {
                    return false;
                }
            }
            catch (SqlException se)
            {
                return false;
            }
            finally
            {
                myConnection.Close();
            }

            return true;
        }

        /// <summary>
        /// Returns the rows produced by sp_Query_DataLog_Type as a DataTable. There is no try
        /// block, so connection or query errors propagate to the caller.
        /// </summary>
        public DataTable query_all_term_type()
        {
            string Conn = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(Conn);

            // Called on a connection that was just constructed, before anything has opened it.
            close_if_open(myConnection);

            // The adapter's command type stays Text. SQL Server runs a batch that starts with a
            // bare procedure name as a call to that procedure, so this works without
            // CommandType.StoredProcedure.
            SqlDataAdapter myAdapter = new SqlDataAdapter("sp_Query_DataLog_Type", myConnection);

            DataTable dt = new DataTable();
            // Fill opens the connection itself when it is closed and closes it again afterwards,
            // so no explicit Open is needed.
            myAdapter.Fill(dt);
            myConnection.Close();

            return dt;
        }

        public string get_TermID()
        {
            string Conn = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(Conn);

            SqlCommand myCommand = myConnection.CreateCommand();
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = "sp_return_termid";

            SqlParameter myParameter_p = myCommand.Parameters.Add("@LogNum", SqlDbType.Int);
            myParameter_p.Direction = ParameterDirection.Input;
            // @LogNum is always sent as 1.
            myParameter_p.Value = 1;

            SqlParameter myParameter_p1 = myCommand.Parameters.Add("@NewID", SqlDbType.VarChar, 50);
            myParameter_p1.Direction = ParameterDirection.Output;

            try
            {
                myConnection.Open();

                myCommand.ExecuteNonQuery();
            }
            catch (Exception e)
            {
                return "0";
            }
            finally
            {
                myConnection.Close();
            }

            // Reading the output after finally has closed the connection is fine, because
            // ExecuteNonQuery has already copied the value into the parameter.
            return myParameter_p1.Value.ToString();
        }

        /// <summary>
        /// Runs the given SQL text as-is and returns its first column of the first row as a string.
        /// Callers such as deal_comm build that text themselves.
        /// </summary>
        public string get_string(string strcommand)
        {
            string Conn = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConnection = new SqlConnection(Conn);

            close_if_open(myConnection);

            SqlCommand myCommand = new SqlCommand(strcommand, myConnection);
            string str_des = "";
            try
            {
                myConnection.Open();

                // ExecuteScalar returns null when the query yields no rows, so the method can
                // return null. A DBNull or other non-string result makes the cast throw, which the
                // catch turns into an empty string. For example, MIN over an empty table yields
                // one NULL row and gives "".
                str_des = (string)myCommand.ExecuteScalar();
            }
            catch
            {
                // Connection failures, SQL errors and failed casts all end up as an empty string,
                // indistinguishable from a genuine empty result.
                str_des = "";
            }
            finally
            {
                myConnection.Close();
            }

            return str_des;
        }
    }
}
