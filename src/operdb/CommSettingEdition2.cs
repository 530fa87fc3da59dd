/*
 * Wraps the database calls for comm (switch) settings, terminals and meters on SQL Server. Each
 * database method reads the "DBConn" connection string from the app settings, builds its own
 * SqlConnection and runs a stored procedure or a parameterized SQL text on it. The class has no
 * fields, so calls share no state and can come in any order. Stored procedures report failure
 * through an output parameter, either an int @Err or a string @ErrMessage, which is read after
 * ExecuteNonQuery and turned into a bool, an exception or a flag on the returned struct. AddComm
 * drives AddCommDB once per array element, and del_Meter and insert_meter both go through the
 * private execute helper. getlength and return_length are pure string helpers that never touch the
 * database.
 */
using System;
using System.Web;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Configuration;

namespace DataCheck.operdb
{
	/// <summary>
	/// CommSettingEdition2 ÕâÊÇŒÓÉÏÈíŒþ¹æÔòÖ®ºóµÄÇÐ»»ÅäÖÃÀà
	/// </summary>
	public class CommSettingEdition2	{
        /**//// <summary>
        /// CommSettingEdition2 µÄÄ¬ÈÏ¹¹ÔìÆ÷
        /// </summary>
        public CommSettingEdition2()
        {
        }


        /**//// <summary>
        /// Ìí¼ÓÇÐ»»ÅäÖÃ
        /// </summary>
        /// <param name="arrComm">structComm[] ŽúÌí¼ÓÇÐ»»ÅäÖÃÊý×é</param>
        /// <returns> structComm[]Ìí¼ÓÖ®ºóµÄÇÐ»»ÅäÖÃÊý×é</returns>
        public structComm[] AddComm(structComm[] arrComm)
        {
            // A null array throws at Length. An empty array comes back unchanged, and no
            // connection is opened.
            if(arrComm.Length >0)
            {
                // Elements are saved one at a time, each with its own connection inside AddCommDB.
                // A failed save shows up only as IsSaved on that element and does not stop the
                // loop, so later elements are still tried.
                for(int i=0;i<arrComm.Length;i++)
                {
                    // The value AddCommDB returns is stored back into the caller's array, so the
                    // per-element save result is visible through the array the caller passed in.
                    arrComm[i] = AddCommDB( arrComm[i] );
                }
            }
            // The same array instance that came in is returned. No new array is allocated.
            return arrComm;
        }
        /**//// <summary>
        /// ÉŸ³ý ÈíŒþŽíÎóÅäÖÃÖÐÌí¼ÓµÄÊý¾Ý
        /// </summary>
        /// <param name="delCommID"></param>
        /// <returns> ³É¹Š·µ»Øtrue,ÉŸ³ýÊ§°Ü·µ»Øfalse</returns>
        public bool delCommID( string delCommID )
        {
            // The connection string is looked up by key on every call. If the key is missing,
            // strCon is null and the failure shows up only when the connection is used.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );

            // Returns false when the procedure sets @Err to a nonzero value or raises an error.
            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            // The procedure receives one comm ID and reports its outcome only through @Err. No
            // result set is read.
            myCommand.CommandText ="sp_Del_CommID_at_Adding";
  
            // No Size is given, so SqlClient sizes the VarChar input from the length of the string
            // it is given.
            SqlParameter paraCommID = myCommand.Parameters.Add("@strCommID",SqlDbType.VarChar);
            paraCommID.Direction = ParameterDirection.Input;
            paraCommID.Value = delCommID;

            // The output parameter has no initial value. The procedure is expected to set it, and
            // 0 means success.
            SqlParameter paraErr = myCommand.Parameters.Add("@Err",SqlDbType.Int);
            paraErr.Direction = ParameterDirection.Output;
           
            try
            {
                myConn.Open();
                myCommand.ExecuteNonQuery();
                // The output is converted through ToString. If the procedure leaves @Err as
                // DBNull, ToString gives "" and Convert.ToInt32 throws a FormatException, which
                // the SqlException catch does not handle, so it reaches the caller once finally
                // has run.
                int  intErr = Convert.ToInt32(paraErr.Value.ToString());   
                if (intErr != 0) 
                {
       
                    return false;
                }  
            }
            catch (SqlException)
            {
                return false;
            }
            finally
            {
                // finally runs on every path, including the early returns in the try and the
                // catch, so the connection is closed whatever the outcome.
                myConn.Close();
            }

            // Reached only when the procedure ran and left @Err equal to 0.
            return true;
        }

        /**//// <summary>
        /// <!-- ·µ»Ø¿ÕÏÐµÄÇÐ»»±àºÅ -->
        /// </summary>
        /// <param name="intNewCommNum">ÒªÌí¼ÓÇÐ»»µÄÊýÁ¿</param>
        /// <returns> »ñµÃÕýÈ·ÐÂº¯Êý±àºÅ²¢Ó÷ÖºÅ¡°£»±ðžô¿ª£©</returns>
        public string getCommNum( int intNewCommNum )
        {
            // Same configuration lookup as the other methods. Each call opens and closes its own
            // connection.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );

            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            // sp_return_commid is given how many new IDs are wanted and hands them back as one
            // string in @NewID.
            myCommand.CommandText ="sp_return_commid";

            // intNewCommNum is passed as is. Any check on zero or negative counts is up to the
            // procedure.
            SqlParameter paraCommNum = myCommand.Parameters.Add("@CommNum", SqlDbType.Int);
            paraCommNum.Direction = ParameterDirection.Input;
            paraCommNum.Value = intNewCommNum;

            // Size 30 caps the returned text at 30 characters, so a request for many IDs must fit
            // within that length.
            SqlParameter paraNewCommId = myCommand.Parameters.Add("@NewID",SqlDbType.VarChar,30);
            paraNewCommId.Direction = ParameterDirection.Output;

            // Nothing here catches exceptions. Errors from Open or ExecuteNonQuery reach the
            // caller directly.
            myConn.Open();
            myCommand.ExecuteNonQuery();
            // DBNull.ToString() is "", so the caller gets an empty string when the procedure
            // assigns nothing to @NewID.
            string strNewCommID= paraNewCommId.Value.ToString();
            myConn.Close();
         
            return strNewCommID;
            
        }

        /**//// <summary>
        /// Ìí¼ÓÇÐ»»µœÊýŸÝ¿â
        /// </summary>
        /// <param name="newComm">structComm ÐÂÇÐ»»µÄÁú±íÐÅÏ¢œá¹¹Ìå</param>
        /// <returns> structComm ¹Ø²ÛÐÅÏ¢œá¹¹Ìå</returns>
        private structComm AddCommDB(structComm newComm)
        {   
            // Holds the procedure's message text. An empty string after the call is the success
            // signal.
            string strErrMessage = "";
            try
            {
                // Everything, including building the connection, sits inside the try. Only
                // SqlException is caught, though, so other exception types still reach AddComm.
                String strCon = ConfigurationSettings.AppSettings["DBConn"];
                SqlConnection myConn = new SqlConnection( strCon );

                SqlCommand myCommand  = myConn.CreateCommand();
                myCommand.CommandType = System.Data.CommandType.StoredProcedure;
                // sp_AddNewComm takes the seven fields of one comm entry and answers through
                // @ErrMessage.
                myCommand.CommandText ="sp_AddNewComm";

                SqlParameter paraCommName = myCommand.Parameters.Add("@newCommName",SqlDbType.VarChar);
                paraCommName.Direction = ParameterDirection.Input;

                SqlParameter paraMobileNo = myCommand.Parameters.Add("@newMobileNo",SqlDbType.VarChar);
                paraMobileNo.Direction = ParameterDirection.Input;

                SqlParameter paraComPortID = myCommand.Parameters.Add("@newCOMPortID",SqlDbType.VarChar);
                paraComPortID.Direction = ParameterDirection.Input;

                // Speed and receive cycle go out as Decimal. The struct values are converted by
                // SqlClient when the command runs.
                SqlParameter paraCommSpeed = myCommand.Parameters.Add("@newCommSpeed",SqlDbType.Decimal);
                paraCommSpeed.Direction = ParameterDirection.Input;

                SqlParameter paraReceiveCycle = myCommand.Parameters.Add("@newReceiveCycle",SqlDbType.Decimal);
                paraReceiveCycle.Direction = ParameterDirection.Input;

                SqlParameter paraNote = myCommand.Parameters.Add("@newNote",SqlDbType.VarChar);
                paraNote.Direction = ParameterDirection.Input;

                SqlParameter paraCommID = myCommand.Parameters.Add("@newCommID",SqlDbType.VarChar);
                paraCommID.Direction = ParameterDirection.Input;

                // Struct fields map one to one onto the seven input parameters. CommID is sent
                // too, so the caller supplies the ID, for example one obtained from getCommNum.
                paraCommName.Value = newComm.CommName;
                paraMobileNo.Value = newComm.MobileNo;
                paraComPortID.Value = newComm.ComPortID;
                paraCommSpeed.Value = newComm.CommSpeed;
                paraReceiveCycle.Value = newComm.ReceiveCycle;
                paraNote.Value = newComm.Note;
                paraCommID.Value = newComm.CommID;

                // The message is capped at 30 characters by Size. Only whether it is empty matters
                // here.
                SqlParameter paraErrMessage = myCommand.Parameters.Add("@ErrMessage",SqlDbType.VarChar,30);
                paraErrMessage.Direction = ParameterDirection.Output;

                myConn.Open();
                myCommand.ExecuteNonQuery();

                strErrMessage = paraErrMessage.Value.ToString();
                // An empty message sets IsSaved true, and any text sets it false. For example, ""
                // gives true, and a duplicate-ID message from the procedure gives false.
                if (strErrMessage.Length != 0)
                    newComm.IsSaved = false;
                else 
                    newComm.IsSaved = true;

                // Close is reached only when no exception was thrown. On success the connection is
                // released here.
                myConn.Close();
            }
            catch (SqlException)
            {
                
            }
    

            // The struct is handed back through the return value, which AddComm stores into its
            // array. After a caught SqlException, IsSaved keeps whatever value the caller put in.
            return newComm;
        }

        /**//// <summary>
        /// ²éÑ¯±íÀàÐÍ
        /// </summary>
        /// <returns> ÊÂŒþÀàÐÍÏÊÀíÂß±í</returns>
        public DataTable Query_Log_Type()
        {
            // Same configuration lookup. The adapter is the only object that uses the connection.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // The adapter's text is just a procedure name with the default CommandType.Text. SQL
            // Server runs a lone procedure name as a batch that executes that procedure.
            SqlDataAdapter myCommand = new SqlDataAdapter("sp_Query_DataLog_Type", myConn);

            DataTable myTable = new DataTable();
            // Fill opens the closed connection itself and closes it again when done. The table
            // gets one column per column in the procedure's first result set.
            myCommand.Fill(myTable);

            // The connection is already closed by Fill at this point, and Close on a closed
            // connection does nothing.
            myConn.Close();
            return myTable;
        }


        /**//// <summary>
        /// ÉŸ³ýÖÕ¶ËÊ±µÄÐ£ÑéŽŠÀíº¯Êý
        /// </summary>
        /// <param name="delTermID">string ŽúÉŸ³ýµÄÖÕ¶Ë±àºÅ</param>
        /// <returns> ³É¹Š·µ»Øtrue,ÉŸ³ýÊ§°Ü·µ»Øfalse</returns>
        public bool del_TermID( string delTermID )
        {
            // Same structure as delCommID, with a terminal ID and a different procedure.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );

            // Same pattern as delCommID, applied to a terminal ID: a nonzero @Err or an error gives false.
            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            // sp_Del_TermID_at_Adding gets one terminal ID and reports through @Err.
            myCommand.CommandText ="sp_Del_TermID_at_Adding";
  
            // Size is again inferred from the string value. A null delTermID is assigned directly,
            // with no replacement by "".
            SqlParameter paraTermID = myCommand.Parameters.Add("@strTermID",SqlDbType.VarChar);
            paraTermID.Direction = ParameterDirection.Input;
            paraTermID.Value = delTermID;

            SqlParameter paraErr = myCommand.Parameters.Add("@Err",SqlDbType.Int);
            paraErr.Direction = ParameterDirection.Output;
           
            try
            {
                myConn.Open();
                myCommand.ExecuteNonQuery();
                // The @Err conversion works as in delCommID. A DBNull output makes Convert.ToInt32
                // throw a FormatException that is not caught here.
                int  intErr = Convert.ToInt32(paraErr.Value.ToString());   
                if (intErr != 0) 
                {
       
                    return false;
                }  
            }
            catch (SqlException)
            {
                return false;
            }
            finally
            {
                // Closes the connection on the success path and on both false returns.
                myConn.Close();
            }


            // true only when @Err came back as 0.
            return true;
        }

        /**//// <summary>
        /// Í¨¹ýÖÕ¶Ë±àºÅ·µ»ŒÖÕ¶ËŽ«¸ÐÆ÷ÐÅÏ¢
        /// </summary>
        /// <param name="strCommID"> string ÖÕ¶Ë±àºÅ</param>
        /// <returns> DataTable ŽúÐÞžÄÖÕ¶ËµÄŽ«¸ÐÆ÷ÐÅÏ¢±í</returns>
        public DataTable get_Term_Detail_select(string strCommID)
        {
            // Returns all columns of terminalsetting for the terminals attached to one comm ID.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // The host ID argument is matched against the CommID column. A null argument is
            // bound as an empty string.
            SqlDataAdapter myCommand = new SqlDataAdapter("select * from terminalsetting where CommID=@CommID", myConn);
            myCommand.SelectCommand.Parameters.Add("@CommID",SqlDbType.VarChar).Value = strCommID ?? "";

            DataTable myTable = new DataTable();
            // Fill manages the connection's open and close. No matching rows gives an empty table
            // that still has the columns.
            myCommand.Fill(myTable);

            // Already closed by Fill. This call has no effect.
            myConn.Close();
            return myTable;

        }

        /**//// <summary>
        /// Í¨¹ýÖÕ¶Ë±àºÅ·µ»ŒÖÕ¶ËµÄŽ«¸ÐÆ÷ÐÅÏ¢
        /// </summary>
        /// <param name="strTermID"> string ÖÕ¶Ë±àºÅ</param>
        /// <returns> structTerm</returns>
        public structTerm get_Term_Detail(string strTermID)
        {
            // The struct starts at default values. An error message from the procedure or any
            // exception in the try is thrown to the caller, so no partly filled struct is returned.
            structTerm qTerm = new structTerm();
            
            // The connection is created up front. It opens only inside the try, where finally
            // guarantees the close.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
  
            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            // sp_Query_Term takes one terminal ID and returns every terminal field through output
            // parameters rather than a result set.
            myCommand.CommandText ="sp_Query_Term";

            // Only input of the procedure. Its size is inferred from strTermID.
            SqlParameter paraTermID = myCommand.Parameters.Add("@NewTermID",SqlDbType.VarChar);
            paraTermID.Direction = ParameterDirection.Input;
            paraTermID.Value = strTermID;

            // Output sizes cap what comes back. A name longer than 20 characters on the server
            // arrives cut to 20.
            SqlParameter paraTermName = myCommand.Parameters.Add("@qTermName",SqlDbType.VarChar,20);
            paraTermName.Direction = ParameterDirection.Output;

            SqlParameter paraType = myCommand.Parameters.Add("@qTermType",SqlDbType.VarChar,20);
            paraType.Direction = ParameterDirection.Output;

            SqlParameter paraManu = myCommand.Parameters.Add("@qManu",SqlDbType.VarChar,50);
            paraManu.Direction = ParameterDirection.Output;

            // The install date comes back as a DateTime and is turned into text further down.
            SqlParameter paraInstallDate = myCommand.Parameters.Add("@qDate",SqlDbType.DateTime);
            paraInstallDate.Direction = ParameterDirection.Output;

            SqlParameter paraInstallAddr = myCommand.Parameters.Add("@qAddr",SqlDbType.VarChar,100);
            paraInstallAddr.Direction = ParameterDirection.Output;

            SqlParameter paraInstallLoca = myCommand.Parameters.Add("@qLoca",SqlDbType.VarChar,50);
            paraInstallLoca.Direction = ParameterDirection.Output;

            SqlParameter para_I_Anol = myCommand.Parameters.Add("@q_I_Anol",SqlDbType.Int);
            para_I_Anol.Direction = ParameterDirection.Output;

            SqlParameter para_I_Digi = myCommand.Parameters.Add("@q_I_Digi",SqlDbType.Int);
            para_I_Digi.Direction = ParameterDirection.Output;

            // Both voltage outputs are declared decimal(18,3), the same shape modify_Term uses
            // when it sends these fields back.
            SqlParameter para_N_VoltAlert = myCommand.Parameters.Add("@q_N_VoltAlert",SqlDbType.Decimal);
            para_N_VoltAlert.Precision = 18;
            para_N_VoltAlert.Scale = 3;
            para_N_VoltAlert.Direction = ParameterDirection.Output;

            SqlParameter para_N_VoltClose = myCommand.Parameters.Add("@q_N_VoltClose",SqlDbType.Decimal);
            para_N_VoltClose.Precision = 18;
            para_N_VoltClose.Scale = 3;
            para_N_VoltClose.Direction = ParameterDirection.Output;

            SqlParameter paraCollCycle = myCommand.Parameters.Add("@qCollCycle",SqlDbType.Int);
            paraCollCycle.Direction = ParameterDirection.Output;

            SqlParameter paraSendCycle = myCommand.Parameters.Add("@qSendCycle",SqlDbType.Int);
            paraSendCycle.Direction = ParameterDirection.Output;

            SqlParameter paraSaveCycle = myCommand.Parameters.Add("@qSaveCycle",SqlDbType.Int);
            paraSaveCycle.Direction = ParameterDirection.Output;

            SqlParameter paraNote = myCommand.Parameters.Add("@qNote",SqlDbType.VarChar,100);
            paraNote.Direction = ParameterDirection.Output;

            // MobileNo and ServiceCentre are 11 characters wide, both here and in modify_Term.
            SqlParameter paraMobileNo = myCommand.Parameters.Add("@qMobileNo",SqlDbType.VarChar,11);
            paraMobileNo.Direction = ParameterDirection.Output;

            // The main comm ID and the five further comm slots are each 2 characters wide,
            // matching the inputs of modify_Term.
            SqlParameter paraCommID = myCommand.Parameters.Add("@qCommID",SqlDbType.VarChar,2);
            paraCommID.Direction = ParameterDirection.Output;

            SqlParameter paraComm_1 = myCommand.Parameters.Add("@qComm_1",SqlDbType.VarChar,2);
            paraComm_1.Direction = ParameterDirection.Output;

            SqlParameter paraComm_2 = myCommand.Parameters.Add("@qComm_2",SqlDbType.VarChar,2);
            paraComm_2.Direction = ParameterDirection.Output;

            SqlParameter paraComm_3 = myCommand.Parameters.Add("@qComm_3",SqlDbType.VarChar,2);
            paraComm_3.Direction = ParameterDirection.Output;

            SqlParameter paraComm_4 = myCommand.Parameters.Add("@qComm_4",SqlDbType.VarChar,2);
            paraComm_4.Direction = ParameterDirection.Output;

            SqlParameter paraComm_5 = myCommand.Parameters.Add("@qComm_5",SqlDbType.VarChar,2);
            paraComm_5.Direction = ParameterDirection.Output;

            // Three bit outputs. They are read back as booleans through their string form.
            SqlParameter paraOpen = myCommand.Parameters.Add("@qOpen",SqlDbType.Bit);
            paraOpen.Direction = ParameterDirection.Output;

            SqlParameter paraSendA = myCommand.Parameters.Add("@qSendA",SqlDbType.Bit);
            paraSendA.Direction = ParameterDirection.Output;

            SqlParameter paraSendCA = myCommand.Parameters.Add("@qSendCA",SqlDbType.Bit);
            paraSendCA.Direction = ParameterDirection.Output;

            // Five duration slots of 2 characters and five open-time slots of 4 characters, paired
            // by index 1 to 5.
            SqlParameter paraDuration_1 = myCommand.Parameters.Add("@qDuration_1",SqlDbType.VarChar,2);
            paraDuration_1.Direction = ParameterDirection.Output;

            SqlParameter paraDuration_2 = myCommand.Parameters.Add("@qDuration_2",SqlDbType.VarChar,2);
            paraDuration_2.Direction = ParameterDirection.Output;

            SqlParameter paraDuration_3 = myCommand.Parameters.Add("@qDuration_3",SqlDbType.VarChar,2);
            paraDuration_3.Direction = ParameterDirection.Output;

            SqlParameter paraDuration_4 = myCommand.Parameters.Add("@qDuration_4",SqlDbType.VarChar,2);
            paraDuration_4.Direction = ParameterDirection.Output;

            SqlParameter paraDuration_5 = myCommand.Parameters.Add("@qDuration_5",SqlDbType.VarChar,2);
            paraDuration_5.Direction = ParameterDirection.Output;

            SqlParameter paraOpen_1 = myCommand.Parameters.Add("@qOpen_1",SqlDbType.VarChar,4);
            paraOpen_1.Direction = ParameterDirection.Output;

            SqlParameter paraOpen_2 = myCommand.Parameters.Add("@qOpen_2",SqlDbType.VarChar,4);
            paraOpen_2.Direction = ParameterDirection.Output;

            SqlParameter paraOpen_3 = myCommand.Parameters.Add("@qOpen_3",SqlDbType.VarChar,4);
            paraOpen_3.Direction = ParameterDirection.Output;

            SqlParameter paraOpen_4 = myCommand.Parameters.Add("@qOpen_4",SqlDbType.VarChar,4);
            paraOpen_4.Direction = ParameterDirection.Output;

            SqlParameter paraOpen_5 = myCommand.Parameters.Add("@qOpen_5",SqlDbType.VarChar,4);
            paraOpen_5.Direction = ParameterDirection.Output;

            SqlParameter paraServiceCentre = myCommand.Parameters.Add("@qServiceCentre",SqlDbType.VarChar,11);
            paraServiceCentre.Direction = ParameterDirection.Output;

            // Empty means the terminal was found and every other output is valid.
            SqlParameter paraErrMessage = myCommand.Parameters.Add("@ErrMessage",SqlDbType.VarChar,30);
            paraErrMessage.Direction = ParameterDirection.Output;
            
            
     
            // Only the connection is released in finally. Any exception is passed on to the
            // caller.
            try
            {
                myConn.Open();
                myCommand.ExecuteNonQuery();

                // A non-empty message is turned into an Exception whose text is a fixed prefix
                // followed by the procedure's message. The connection is still closed by finally.
                string strErrMessage = paraErrMessage.Value.ToString();
                if (strErrMessage.Length !=0)
                {
                    string strErr = "»ñÈ¡ÖÕ¶Ë²»³É¹Š£¡"+strErrMessage;
                    throw new Exception(strErr);
                }
                // TermID is taken from the argument and not from an output, so it equals what the
                // caller asked for.
                qTerm.TermID = strTermID;
                qTerm.TermName = paraTermName.Value.ToString();
                qTerm.Type = paraType.Value.ToString();
                qTerm.Manu = paraManu.Value.ToString();
                // DateTime.ToString uses the current culture's format, so the text stored in
                // InstallDate depends on the machine's culture settings.
                qTerm.InstallDate = paraInstallDate.Value.ToString();
                qTerm.InstallLoca = paraInstallLoca.Value.ToString();
                qTerm.InstallAddr = paraInstallAddr.Value.ToString();
                // Anol and Digi have no empty-value guard. A null from the procedure turns into
                // "", Convert.ToInt32 throws, and the catch passes the exception on.
                qTerm.Anol = Convert.ToInt32(para_I_Anol.Value.ToString());
                qTerm.Digi = Convert.ToInt32(para_I_Digi.Value.ToString());
                // Each ternary maps DBNull, which prints as "", to 0 before converting. For
                // example, a NULL VoltAlert gives 0, and a value of 3.500 gives 3.500m. CollCycle,
                // SendCycle and SaveCycle follow the same rule with Convert.ToInt32.
                qTerm.VoltAlert = (para_N_VoltAlert.Value.ToString()=="") ? 0 : Convert.ToDecimal(para_N_VoltAlert.Value.ToString());
                qTerm.VoltClose = (para_N_VoltClose.Value.ToString()=="") ? 0 : Convert.ToDecimal(para_N_VoltClose.Value.ToString());
                qTerm.CollCycle = (paraCollCycle.Value.ToString()=="") ? 0 : Convert.ToInt32(paraCollCycle.Value.ToString());
                qTerm.SendCycle = (paraSendCycle.Value.ToString()=="") ? 0 : Convert.ToInt32(paraSendCycle.Value.ToString());
                qTerm.SaveCycle = (paraSaveCycle.Value.ToString()=="") ? 0 : Convert.ToInt32(paraSaveCycle.Value.ToString());
                // String outputs are copied straight through ToString, so a NULL column becomes
                // "".
                qTerm.Note = paraNote.Value.ToString();
                qTerm.MobileNo = paraMobileNo.Value.ToString();
                qTerm.CommID = paraCommID.Value.ToString();
                qTerm.CommID_1 = paraComm_1.Value.ToString();
                qTerm.CommID_2 = paraComm_2.Value.ToString();
                qTerm.CommID_3 = paraComm_3.Value.ToString();
                qTerm.CommID_4 = paraComm_4.Value.ToString();
                qTerm.CommID_5 = paraComm_5.Value.ToString();
                // Convert.ToBoolean accepts the "True"/"False" text of a bit value. A NULL bit
                // becomes "", which throws a FormatException that reaches the caller.
                qTerm.IsOpen = Convert.ToBoolean(paraOpen.Value.ToString());
                qTerm.IsSendA = Convert.ToBoolean(paraSendA.Value.ToString());
                qTerm.IsSendCA = Convert.ToBoolean(paraSendCA.Value.ToString());
                // OpenTime_n and OpenDuration_n are filled from the parameters with the same
                // index, keeping the five slots aligned.
                qTerm.OpenTime_1 = paraOpen_1.Value.ToString();
                qTerm.OpenTime_2 = paraOpen_2.Value.ToString();
                qTerm.OpenTime_3 = paraOpen_3.Value.ToString();
                qTerm.OpenTime_4 = paraOpen_4.Value.ToString();
                qTerm.OpenTime_5 = paraOpen_5.Value.ToString();
                qTerm.OpenDuration_1 = paraDuration_1.Value.ToString();
                qTerm.OpenDuration_2 = paraDuration_2.Value.ToString();
                qTerm.OpenDuration_3 = paraDuration_3.Value.ToString();
                qTerm.OpenDuration_4 = paraDuration_4.Value.ToString();
                qTerm.OpenDuration_5 = paraDuration_5.Value.ToString();
                qTerm.ServiceCentre = paraServiceCentre.Value.ToString();
            }
            finally
            {
                // The only cleanup. Exceptions raised in the try still propagate after this close.
                myConn.Close();
            }
            
            // Reached only when the procedure returned no error message and every conversion
            // succeeded, so the struct is fully filled.
            return qTerm;
        }

        /**//// <summary>
        /// Í¨¹ýÖÕ¶Ë±àºÅÓÃDataTable·µ»ŒŽ«¸ÐÆ÷ÐÅÏ¢
        /// </summary>
        /// <param name="strTermID"> Ö÷ŒüÖÕ¶Ë±àºÅ</param>
        /// <returns> DataTable ÖÕ¶ËÏÂËùÓÐŽ«¸ÐÆ÷ÐÅÏ¢±íÍ·</returns>
        public DataTable get_Meter(string strTermID)
        {
            // Returns every metersetting column for the meters under one terminal.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // The filter is a parameter placeholder, so the terminal ID never becomes part of the
            // SQL text.
            string strCmd = ("select * from metersetting where TermID=@TermID");
            SqlDataAdapter myCommand = new SqlDataAdapter(strCmd, myConn);
            // A null terminal ID is sent as "", which gives a lookup on an empty ID and not a
            // missing-parameter error.
            myCommand.SelectCommand.Parameters.Add("@TermID",SqlDbType.VarChar).Value = strTermID ?? "";

            DataTable myTable = new DataTable();
            // Fill opens and closes the connection itself. An unknown ID gives an empty table that
            // keeps the column schema.
            myCommand.Fill(myTable);

            // Disposing the adapter after Fill does not affect the filled DataTable, which holds
            // its own copy of the rows.
            myCommand.Dispose();

            myConn.Close();

            // The caller owns the returned table. Nothing in this class keeps a reference to it.
            return myTable;
        }

        /**//// <summary>
        /// ŽŠ³ÌÐÞžÄŽ«¸ÐÆ÷ÐÅÏ¢
        /// </summary>
        /// <param name="scmeter"> structmeter ŽúÐÞžÄŽ«¸ÐÆ÷ÐÅÏ¢œá¹¹Ìå</param>
        /// <returns> bool ÐÞžÄŽ«¸ÐÆ÷ÐÅÏ¢³É¹Š·µ»Øtrue£¬ÐÞžÄÊ§°Ü·µ»Øfalse</returns>
        public bool modify_meter(structmeter scmeter)
        {
            // Sends one meter's edited settings to the database and reports the result as a bool.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
  
            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            // sp_Modify_Meter identifies the meter by @measureid and overwrites the other fields
            // given here.
            myCommand.CommandText ="sp_Modify_Meter";

            SqlParameter paraMeasureID = myCommand.Parameters.Add("@measureid",SqlDbType.VarChar);
            paraMeasureID.Direction = ParameterDirection.Input;
            paraMeasureID.Value = scmeter.MeasureID;

            SqlParameter paraMeasureName = myCommand.Parameters.Add("@measurename",SqlDbType.VarChar);
            paraMeasureName.Direction = ParameterDirection.Input;
            paraMeasureName.Value = scmeter.MeasureName;

            SqlParameter paraC_Unit = myCommand.Parameters.Add("@unit",SqlDbType.VarChar);
            paraC_Unit.Direction = ParameterDirection.Input;
            paraC_Unit.Value = scmeter.C_Unit;
            
            // The numeric fields go out as Decimal with no Precision or Scale set, so SqlClient
            // derives them from each value.
            SqlParameter paraN_Range = myCommand.Parameters.Add("@range",SqlDbType.Decimal);
            paraN_Range.Direction = ParameterDirection.Input;
            paraN_Range.Value = scmeter.N_Range;

            SqlParameter paraN_Elevation = myCommand.Parameters.Add("@elevation",SqlDbType.Decimal);
            paraN_Elevation.Direction = ParameterDirection.Input;
            paraN_Elevation.Value = scmeter.N_Elevation;
 
            SqlParameter  paraN_Precision= myCommand.Parameters.Add("@precision",SqlDbType.Decimal);
            paraN_Precision.Direction = ParameterDirection.Input;
            paraN_Precision.Value = scmeter.N_Precision;
            
            SqlParameter paraN_Decimal = myCommand.Parameters.Add("@decimal",SqlDbType.Decimal);
            paraN_Decimal.Direction = ParameterDirection.Input;
            paraN_Decimal.Value = scmeter.N_Decimal;

            SqlParameter paraN_Scale = myCommand.Parameters.Add("@scale",SqlDbType.Decimal);
            paraN_Scale.Direction = ParameterDirection.Input;
            paraN_Scale.Value = scmeter.N_Scale;

            SqlParameter paraN_Offset = myCommand.Parameters.Add("@offset",SqlDbType.Decimal);
            paraN_Offset.Direction = ParameterDirection.Input;
            paraN_Offset.Value = scmeter.N_Offset;
            
            SqlParameter paraN_Max= myCommand.Parameters.Add("@max",SqlDbType.Decimal);
            paraN_Max.Direction = ParameterDirection.Input;
            paraN_Max.Value = scmeter.N_Max;
            
            SqlParameter paraN_Min = myCommand.Parameters.Add("@min",SqlDbType.Decimal);
            paraN_Min.Direction = ParameterDirection.Input;
            paraN_Min.Value = scmeter.N_Min;

            SqlParameter paraN_Ratio = myCommand.Parameters.Add("@ratio",SqlDbType.Decimal);
            paraN_Ratio.Direction = ParameterDirection.Input;
            paraN_Ratio.Value = scmeter.N_Ratio;

            SqlParameter paraNote = myCommand.Parameters.Add("@note",SqlDbType.VarChar);
            paraNote.Direction = ParameterDirection.Input;
            paraNote.Value = scmeter.Note;
            
            SqlParameter paraI_Type = myCommand.Parameters.Add("@type",SqlDbType.Int);
            paraI_Type.Direction = ParameterDirection.Input;
            paraI_Type.Value = scmeter.I_Type;
  
            // I_Open is sent as TinyInt, so its value has to fit in 0 to 255 when SqlClient
            // converts it.
            SqlParameter paraI_Open = myCommand.Parameters.Add("@open",SqlDbType.TinyInt);
            paraI_Open.Direction = ParameterDirection.Input;
            paraI_Open.Value = scmeter.I_Open;
            

            // This message allows 100 characters, more than the 30 used by most other procedures
            // in this class.
            SqlParameter paraErrMessage = myCommand.Parameters.Add("@ErrMessage",SqlDbType.VarChar,100);
            paraErrMessage.Direction = ParameterDirection.Output;
            
            
     
            // Any exception, not only SqlException, is turned into false here, so the caller
            // cannot tell a server error from an invalid value.
            try
            {
                myConn.Open();
                myCommand.ExecuteNonQuery();

                string strErrMessage = paraErrMessage.Value.ToString();
                if (strErrMessage.Length !=0)
                {
                    return false;
                }
            }
            catch ( Exception err)
            {
                string strErr = err.Message.ToString();
                return false;
            }
            finally
            {
                // The connection is closed on each of the three exits of the try.
                myConn.Close();
            }
            // true means the command ran and @ErrMessage came back empty.
            return true;
        }

        /**//// <summary>
        /// ÓÃlogtype²úÉútermid
        /// </summary>
        /// <param name="intNewLogNum"> string ÌáÈ¡ÔË¶ŻÊäÈëœá¹û</param>
        /// <returns> DataTable ÖÕ¶ËÏÂËùÓÐŽ«¸ÐÆ÷ÐÅÏ¢±íÍ·</returns>
        public string get_TermID(int intNewLogNum)
        {
            // Asks the database for new terminal IDs, in the same way getCommNum asks for comm
            // IDs.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );

            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            // sp_return_termid receives a count in @LogNum and writes the generated IDs to @NewID.
            myCommand.CommandText ="sp_return_termid";

            SqlParameter paraLogNum = myCommand.Parameters.Add("@LogNum", SqlDbType.Int);
            paraLogNum.Direction = ParameterDirection.Input;
            paraLogNum.Value = intNewLogNum;

            // Size is set on its own line instead of in Add. With 50 characters, the returned list
            // can be longer than the 30 allowed in getCommNum.
            SqlParameter paraNewTermId = myCommand.Parameters.Add("@NewID",SqlDbType.VarChar);
            paraNewTermId.Size=50;
            paraNewTermId.Direction = ParameterDirection.Output;

            // Opening goes through myCommand.Connection, which is the same object as myConn, so
            // the close in finally releases it.
            try
            {
                myCommand.Connection.Open();
                myCommand.ExecuteNonQuery();
                
            }
            catch (Exception err)
            {
                String strErr=err.Message.ToString();
            }
            finally
            {
                myConn.Close();
            }

            // Output parameter values stay on the parameter object after the connection closes, so
            // reading @NewID after finally still sees what the procedure wrote.
            string strNewTermID= paraNewTermId.Value.ToString();
            return strNewTermID;
            
        }

        /**//// <summary>
        /// ÐÞžÄÖÕ¶ËÐÅÏ¢
        /// </summary>
        /// <param name="qTerm"> structTerm ŽúÐÞžÄÖÕ¶ËÐÅÏ¢œá¹¹Ìå</param>
        /// <returns> bool ÐÞžÄÖÕ¶ËÐÅÏ¢³É¹Š·µ»Øtrue£¬ÐÞžÄÊ§°Ü·µ»Øfalse</returns>
        public bool modify_Term(structTerm qTerm)
        {
            // Writes every field of a structTerm back through sp_Modify_Term. It is the
            // counterpart of get_Term_Detail and uses the same parameter names and sizes.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
  
            SqlCommand myCommand  = myConn.CreateCommand();
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText ="sp_Modify_Term";

            // The terminal to update is chosen by qTerm.TermID. The other fields are sent as new
            // values.
            SqlParameter paraTermID = myCommand.Parameters.Add("@NewTermID",SqlDbType.VarChar);
            paraTermID.Direction = ParameterDirection.Input;
            paraTermID.Value = qTerm.TermID;

            // For input strings longer than the declared Size, SqlClient sends only the first Size
            // characters, so an overly long name is cut to 20 characters.
            SqlParameter paraTermName = myCommand.Parameters.Add("@qTermName",SqlDbType.VarChar,20);
            paraTermName.Direction = ParameterDirection.Input;
            paraTermName.Value = qTerm.TermName;

            SqlParameter paraTermType = myCommand.Parameters.Add("@qTermType",SqlDbType.VarChar,20);
            paraTermType.Direction = ParameterDirection.Input;
            paraTermType.Value = qTerm.Type;

            SqlParameter paraTermManu = myCommand.Parameters.Add("@qManu",SqlDbType.VarChar,50);
            paraTermManu.Direction = ParameterDirection.Input;
            paraTermManu.Value = qTerm.Manu;

            SqlParameter paraTermInstallDate = myCommand.Parameters.Add("@qDate",SqlDbType.DateTime);
            paraTermInstallDate.Direction = ParameterDirection.Input;
            // InstallDate, which get_Term_Detail fills with text, goes into a DateTime parameter.
            // The text must convert to a date, or the call fails and returns false.
            paraTermInstallDate.Value = qTerm.InstallDate;
            
            SqlParameter paraTermInstallAddr = myCommand.Parameters.Add("@qAddr",SqlDbType.VarChar,100);
            paraTermInstallAddr.Direction = ParameterDirection.Input;
            paraTermInstallAddr.Value = qTerm.InstallAddr;

            SqlParameter paraTermInstallLoca = myCommand.Parameters.Add("@qLoca",SqlDbType.VarChar,50);
            paraTermInstallLoca.Direction = ParameterDirection.Input;
            paraTermInstallLoca.Value = qTerm.InstallLoca;
 
            SqlParameter parai_Anol = myCommand.Parameters.Add("@q_I_Anol",SqlDbType.Int);
            parai_Anol.Direction = ParameterDirection.Input;
            parai_Anol.Value = qTerm.Anol;
            
            SqlParameter parai_Digi = myCommand.Parameters.Add("@q_I_Digi",SqlDbType.Int);
            parai_Digi.Direction = ParameterDirection.Input;
            parai_Digi.Value = qTerm.Digi;

            // Precision 18 and scale 3 match the output declaration in get_Term_Detail, so a value
            // read there can be sent back in the same shape.
            SqlParameter paran_VoltAlert = myCommand.Parameters.Add("@q_N_VoltAlert",SqlDbType.Decimal);
            paran_VoltAlert.Precision = 18;
            paran_VoltAlert.Scale = 3;
            paran_VoltAlert.Direction = ParameterDirection.Input;
            paran_VoltAlert.Value = qTerm.VoltAlert;

            SqlParameter paran_VoltClose = myCommand.Parameters.Add("@q_N_VoltClose",SqlDbType.Decimal);
            paran_VoltClose.Precision = 18;
            paran_VoltClose.Scale = 3;
            paran_VoltClose.Direction = ParameterDirection.Input;
            paran_VoltClose.Value = qTerm.VoltClose;
            
            SqlParameter paraCollCycle = myCommand.Parameters.Add("@qCollCycle",SqlDbType.Int);
            paraCollCycle.Direction = ParameterDirection.Input;
            paraCollCycle.Value = qTerm.CollCycle;
 
            SqlParameter paraSendCycle = myCommand.Parameters.Add("@qSendCycle",SqlDbType.Int);
            paraSendCycle.Direction = ParameterDirection.Input;
            paraSendCycle.Value = qTerm.SendCycle;
            
            SqlParameter paraSaveCycle = myCommand.Parameters.Add("@qSaveCycle",SqlDbType.Int);
            paraSaveCycle.Direction = ParameterDirection.Input;
            paraSaveCycle.Value = qTerm.SaveCycle;
            
            SqlParameter paraNote = myCommand.Parameters.Add("@qNote",SqlDbType.VarChar,100);
            paraNote.Direction = ParameterDirection.Input;
            paraNote.Value = qTerm.Note;
            
            SqlParameter paraMobileNo = myCommand.Parameters.Add("@qMobileNo",SqlDbType.VarChar,11);
            paraMobileNo.Direction = ParameterDirection.Input;
            paraMobileNo.Value = qTerm.MobileNo;
            
            // Each comm slot is limited to 2 characters. Longer values are cut by the parameter
            // size before they reach the server.
            SqlParameter paraCommID = myCommand.Parameters.Add("@qCommID",SqlDbType.VarChar,2);
            paraCommID.Direction = ParameterDirection.Input;
            paraCommID.Value = qTerm.CommID;

            SqlParameter paraComm_1 = myCommand.Parameters.Add("@qComm_1",SqlDbType.VarChar,2);
            paraComm_1.Direction = ParameterDirection.Input;
            paraComm_1.Value = qTerm.CommID_1;

            SqlParameter paraComm_2 = myCommand.Parameters.Add("@qComm_2",SqlDbType.VarChar,2);
            paraComm_2.Direction = ParameterDirection.Input;
            paraComm_2.Value = qTerm.CommID_2;

            SqlParameter paraComm_3 = myCommand.Parameters.Add("@qComm_3",SqlDbType.VarChar,2);
            paraComm_3.Direction = ParameterDirection.Input;
            paraComm_3.Value = qTerm.CommID_3;

            SqlParameter paraComm_4 = myCommand.Parameters.Add("@qComm_4",SqlDbType.VarChar,2);
            paraComm_4.Direction = ParameterDirection.Input;
            paraComm_4.Value = qTerm.CommID_4;

            SqlParameter paraComm_5 = myCommand.Parameters.Add("@qComm_5",SqlDbType.VarChar,2);
            paraComm_5.Direction = ParameterDirection.Input;
            paraComm_5.Value = qTerm.CommID_5;

            // The three flags go out as Bit, taking the booleans that get_Term_Detail read.
            SqlParameter paraOpen = myCommand.Parameters.Add("@qOpen",SqlDbType.Bit);
            paraOpen.Direction = ParameterDirection.Input;
            paraOpen.Value = qTerm.IsOpen;

            SqlParameter paraSendA = myCommand.Parameters.Add("@qSendA",SqlDbType.Bit);
            paraSendA.Direction = ParameterDirection.Input;
            paraSendA.Value = qTerm.IsSendA;

            SqlParameter paraSendCA = myCommand.Parameters.Add("@qSendCA",SqlDbType.Bit);
            paraSendCA.Direction = ParameterDirection.Input;
            paraSendCA.Value = qTerm.IsSendCA;

            // Duration and open-time slots are sent by matching index. Swapping two of them would
            // pair a duration with the wrong open time.
            SqlParameter paraDuration_1 = myCommand.Parameters.Add("@qDuration_1",SqlDbType.VarChar,2);
            paraDuration_1.Direction = ParameterDirection.Input;
            paraDuration_1.Value = qTerm.OpenDuration_1;

            SqlParameter paraDuration_2 = myCommand.Parameters.Add("@qDuration_2",SqlDbType.VarChar,2);
            paraDuration_2.Direction = ParameterDirection.Input;
            paraDuration_2.Value = qTerm.OpenDuration_2;

            SqlParameter paraDuration_3 = myCommand.Parameters.Add("@qDuration_3",SqlDbType.VarChar,2);
            paraDuration_3.Direction = ParameterDirection.Input;
            paraDuration_3.Value = qTerm.OpenDuration_3;

            SqlParameter paraDuration_4 = myCommand.Parameters.Add("@qDuration_4",SqlDbType.VarChar,2);
            paraDuration_4.Direction = ParameterDirection.Input;
            paraDuration_4.Value = qTerm.OpenDuration_4;

            SqlParameter paraDuration_5 = myCommand.Parameters.Add("@qDuration_5",SqlDbType.VarChar,2);
            paraDuration_5.Direction = ParameterDirection.Input;
            paraDuration_5.Value = qTerm.OpenDuration_5;

            SqlParameter paraOpen_1 = myCommand.Parameters.Add("@qOpen_1",SqlDbType.VarChar,4);
            paraOpen_1.Direction = ParameterDirection.Input;
            paraOpen_1.Value = qTerm.OpenTime_1;

            SqlParameter paraOpen_2 = myCommand.Parameters.Add("@qOpen_2",SqlDbType.VarChar,4);
            paraOpen_2.Direction = ParameterDirection.Input;
            paraOpen_2.Value = qTerm.OpenTime_2;

            SqlParameter paraOpen_3 = myCommand.Parameters.Add("@qOpen_3",SqlDbType.VarChar,4);
            paraOpen_3.Direction = ParameterDirection.Input;
            paraOpen_3.Value = qTerm.OpenTime_3;

            SqlParameter paraOpen_4 = myCommand.Parameters.Add("@qOpen_4",SqlDbType.VarChar,4);
            paraOpen_4.Direction = ParameterDirection.Input;
            paraOpen_4.Value = qTerm.OpenTime_4;

            SqlParameter paraOpen_5 = myCommand.Parameters.Add("@qOpen_5",SqlDbType.VarChar,4);
            paraOpen_5.Direction = ParameterDirection.Input;
            paraOpen_5.Value = qTerm.OpenTime_5;

            SqlParameter paraServiceCentre = myCommand.Parameters.Add("@qServiceCentre",SqlDbType.VarChar,11);
            paraServiceCentre.Direction = ParameterDirection.Input;
            paraServiceCentre.Value = qTerm.ServiceCentre;

            // The success signal is an empty message, as in modify_meter.
            SqlParameter paraErrMessage = myCommand.Parameters.Add("@ErrMessage",SqlDbType.VarChar,30);
            paraErrMessage.Direction = ParameterDirection.Output;
            
            
     
            // The structure matches modify_meter. Any exception becomes false, and finally closes
            // the connection.
            try
            {
                myConn.Open();
                myCommand.ExecuteNonQuery();

                string strErrMessage = paraErrMessage.Value.ToString();
                if (strErrMessage.Length !=0)
                {
                    return false;
                }
            }
            catch ( Exception err)
            {
                string strErr = err.Message.ToString();
                return false;
            }
            finally
            {
                myConn.Close();
            }
            // Reached only when the update ran and the procedure reported no message.
            return true;
        }

        /**//// <summary>
        /// Ìí¼ÓÐÂµÄÖÕ¶Ë²¢ÇÒÌí¼ÓÖÕ¶ËÓëÁú±í¹ØÏµ
        /// </summary>
        /// <param name="dtTerm"> DataTable ÖÕ¶ËÐÅÏ¢±íÍ·£¬ÔÚFormEditCommÐ£Ñé¹ý</param>
        /// <param name="strCommID"> string ÖÕ¶ËÒÀÀµµÄÁú±í</param>
        /// <returns> bool Ìí¼ÓÐÂµÄÖÕ¶Ë²¢ÇÒÌí¼ÓÖÕ¶ËÓëÁú±í¹ØÏµ³É¹Š·µ»Øtrue,Ê§°Ü·µ»Øfalse</returns>
        public bool save_Term_meter(DataTable dtTerm,string strCommID)
        {
            // Keeps the message of the last executed row. It is checked once per iteration.
            string strErrMessage="";

            // One connection object serves the whole loop. It is opened and closed once per row,
            // which works because a closed SqlConnection can be opened again.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );


            // An empty table skips the loop, and the method then returns true without touching the
            // database.
            if(dtTerm.Rows.Count>0)
            {
                for(int i=0;i<dtTerm.Rows.Count;i++)
                {
                    try
                    {
                        // A fresh command is built for each row, so parameters from the previous
                        // row never carry over.
                        SqlCommand myCommand  = myConn.CreateCommand();
                        myCommand.CommandType = System.Data.CommandType.StoredProcedure;
                        myCommand.CommandText ="sp_Add_New_Term";

                        SqlParameter paraTermID = myCommand.Parameters.Add("@newTermID",SqlDbType.VarChar);
                        paraTermID.Direction = ParameterDirection.Input;

                        SqlParameter paraTermName = myCommand.Parameters.Add("@newTermName",SqlDbType.VarChar);
                        paraTermName.Direction = ParameterDirection.Input;

                        SqlParameter paraType = myCommand.Parameters.Add("@newTermType",SqlDbType.VarChar);
                        paraType.Direction = ParameterDirection.Input;

                        SqlParameter paraInstallDate = myCommand.Parameters.Add("@newDate",SqlDbType.DateTime);
                        paraInstallDate.Direction = ParameterDirection.Input;

                        SqlParameter paraInstallAddr = myCommand.Parameters.Add("@newAddr",SqlDbType.VarChar);
                        paraInstallAddr.Direction = ParameterDirection.Input;

                        SqlParameter paraNewMobileNo = myCommand.Parameters.Add("@newMobileNo",SqlDbType.VarChar);
                        paraNewMobileNo.Direction = ParameterDirection.Input;
                  
                        SqlParameter paraNewCommID = myCommand.Parameters.Add("@newCommID",SqlDbType.VarChar);
                        paraNewCommID.Direction = ParameterDirection.Input;

                        // Columns are read by position: 0 is the terminal ID, 1 the type, 2 the
                        // name, 3 the install address and 4 the mobile number. The table's column
                        // order therefore has to match.
                        paraTermID.Value= dtTerm.Rows[i][0].ToString();
                        paraTermName.Value = dtTerm.Rows[i][2].ToString();
                        paraType.Value = dtTerm.Rows[i][1].ToString();
                        // Every new terminal gets today's date as its install date, written as
                        // yyyy-MM-dd text into a DateTime parameter.
                        paraInstallDate.Value = System.DateTime.Now.ToString("yyyy-MM-dd");
                        paraInstallAddr.Value = dtTerm.Rows[i][3].ToString();
                        paraNewMobileNo.Value = dtTerm.Rows[i][4].ToString();
                        // All rows are linked to the same strCommID, so one call attaches every
                        // terminal in the table to one comm.
                        paraNewCommID.Value = strCommID;

                        // Size is set after Add, which is equivalent to passing 30 to Add.
                        SqlParameter paraErrMessage = myCommand.Parameters.Add("@ErrMessage",SqlDbType.VarChar);
                        paraErrMessage.Size = 30;
                        paraErrMessage.Direction = ParameterDirection.Output;

                        // Each row is a separate call with no transaction around the loop. If row
                        // 3 fails, rows 1 and 2 stay saved and the method returns false.
                        myConn.Open();
                        myCommand.ExecuteNonQuery();

                
                        strErrMessage= paraErrMessage.Value.ToString();
                        if(strErrMessage.Length !=0)
                        {
                            return false;
                        }
                    }
                    catch(SqlException er)
                    {
                        // Only SqlException is turned into false. Other exceptions, such as a
                        // missing column index, reach the caller after finally runs.
                        string err = er.Message.ToString();
                        return false;
                    }
                    finally
                    {
                        // Closing after each row is what lets the next iteration open the
                        // connection again.
                        myConn.Close();
                    }

                }

            }

            // true means every row was saved, or the table had no rows.
            return true;
        }

        /**//// <summary>
        /// ŽÓtblmettypeÖÐÌáÈ¡metertpyeµÄÀàÐÍ
        /// </summary>
        /// <returns> DataTable Â¥ÀàÐÍ±í(»òÕßŽ«¸ÐÆ÷ÀàÐÍ±í)</returns>
        public DataTable Query_Meter_DataType()
        {
            // Lists the distinct DataType values found in DataLogTemplet, for example to fill a
            // choice list.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // Fixed text with no parameters. DISTINCT removes duplicate types, and no ORDER BY is
            // given.
            SqlDataAdapter myCommand = new SqlDataAdapter("select distinct DataType from DataLogTemplet", myConn);

            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. An empty DataLogTemplet gives an empty table
            // with a single DataType column.
            myCommand.Fill(myTable);

            myConn.Close();
            return myTable;
        }

        /**//// <summary>
        /// °ŽºÅÂë¡¢ÐÕÃûµÈÌõŒþŒìË÷Àà
        /// </summary>
        /// <param name="strID"> string Àë÷ÔÀàÐÍ±àºÅ</param>
        /// <param name="strName"> string Àë÷ÔÀàÐÍÃû³Æ</param>
        /// <param name="strNo"> string Àë÷ÔÖÖÀàÊÖ»úºÅ</param>
        /// <returns> DataTable ÖÕ¶ËÐÅÏ¢±íÍ·£¬ÊÇ²éÑ¯œáÖ®ºóµÄœá¹û</returns>
        public DataTable Query_Comm(string strID, string strName, string strNo )
        {
            // Searches Commsetting by any mix of ID, name part and mobile number.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // strCmd ÊÇ SQL²éÑ¯Óïžä
            string strCmd="select * from Commsetting where mobileNo <>'10000000000' and mobileNo <>'20000000000' ";

            // Ê¹ÓÃCommIDÌõŒþ¡£Èç¹û³öÁË·ÇÁú±í±àºÅÊÇ²»ÊÇÃ»ÓÐœá¹û£¬ŸÍ±£Áô
            if(strID !="")
                strCmd+= " and CommID=@CommID ";
            //Ê¹ÓÃÀàÐÍÃû³ÆÌõŒþ
            if(strName !="")
                strCmd+= " and CommName like '%'+@CommName+'%' ";
            //Ê¹ÓÃÊÖ»úºÅÌõŒþ
            if(strNo !="")
                strCmd+= " and MobileNo=@MobileNo";

            // Parameters are added under the same three tests as the text, so each placeholder in
            // strCmd has a matching parameter and no unused ones are sent.
            SqlCommand myCommand  = new SqlCommand(strCmd,myConn);
            if(strID !="")
            {
                SqlParameter paraID = myCommand.Parameters.Add("@CommID",SqlDbType.VarChar);
                paraID.Direction = ParameterDirection.Input;
                paraID.Value = strID;
            }
            if(strName !="")
            {
                SqlParameter paraName = myCommand.Parameters.Add("@CommName",SqlDbType.VarChar);
                paraName.Direction = ParameterDirection.Input;
                paraName.Value = strName;
            }
            if(strNo!="")
            {
                SqlParameter paraNo = myCommand.Parameters.Add("@MobileNo",SqlDbType.VarChar);
                paraNo.Direction = ParameterDirection.Input;
                paraNo.Value = strNo;
            }
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommandOledb = new SqlDataAdapter(myCommand);

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. No match gives an empty table with the
            // Commsetting columns.
            myCommandOledb.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   

            // The connection is already closed here. The table is returned to the caller.
            myConn.Close();   
            return myTable;
            //¡ª¡ªµÚ6¹é 57c
        }
        /**//// <summary>
        /// °ŽºÅÂë¡¢ÐÕÃûµÈÌõŒþŒìË÷Àà
        /// </summary>
        /// <param name="strID"> string ÖÕ¶Ë±àºÅ</param>
        /// <param name="strName"> string ÖÕ¶ËÃû³Æ</param>
        /// <param name="strNo"> string ÖÕ¶ËÊÖ»úºÅ</param>
        /// <param name="strType"> string ÎÁ·¿ÀàÐÍ</param>
        /// <param name="strAddr"> string °²×°µØµã</param>
        /// <param name="strCommID"> string ÖÕ¶Ë±àºÅ</param>
        /// <returns> DataTable ÖÕ¶ËÐÅÏ¢±íÍ·£¬ÊÇ²éÑ¯œáÖ®ºóµÄœá¹û</returns>
        public DataTable Query_Term(string strID, string strName, string strNo, string strType, string strAddr, string strCommID )
        {
            // Searches terminalsetting with up to six optional criteria, each switched off by an
            // empty string.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // strCmd ÊÇ SQL²éÑ¯Óïžä
            string strCmd="select * from terminalsetting where mobileno<>'10000000000' and mobileno <>'20000000000' ";

            // Ê¹ÓÃTermID ÌõŒþ
            if(strID !="")
                strCmd+= " and TermID=@termid ";
            // Ê¹ÓÃÃû³ÆÌõŒþ
            if(strName !="")
                strCmd+= " and TermName like '%'+@Name+'%' ";
            // Ê¹ÓÃÊÖ»úºÅÌõŒþ
            if(strNo !="")
                strCmd+= " and MobileNo=@No ";
            // Ê¹ÓÃÎÁ·¿ÀàÐÍÌõŒþ
            if(strType !="")
                strCmd+= " and Type=@Type ";
            // Ê¹ÓÃÎÁ·¿ºÅÌõŒþ
            if(strAddr !="")
                strCmd+= " and InstallAddr like '%'+@addr+'%' ";
            // Ê¹ÓÃCommIDÌõŒþ
            if(strCommID !="")
                strCmd+= " and CommID=@CommID ";

            // Each parameter is added under the same test that added its placeholder. For example,
            // strType "A" with strCommID "03" and the rest empty adds only @Type and @CommID.
            SqlCommand myCommand  = new SqlCommand(strCmd,myConn);
            if(strID !="")
            {
                SqlParameter paraID = myCommand.Parameters.Add("@termid",SqlDbType.VarChar);
                paraID.Direction = ParameterDirection.Input;
                paraID.Value = strID;
            }
            if(strName !="")
            {
                SqlParameter paraName = myCommand.Parameters.Add("@Name",SqlDbType.VarChar);
                paraName.Direction = ParameterDirection.Input;
                paraName.Value = strName;
            }
            if(strNo!="")
            {
                SqlParameter paraNo = myCommand.Parameters.Add("@No",SqlDbType.VarChar);
                paraNo.Direction = ParameterDirection.Input;
                paraNo.Value = strNo;
            }
            if(strType!="")
            {
                SqlParameter paraType = myCommand.Parameters.Add("@Type",SqlDbType.VarChar);
                paraType.Direction = ParameterDirection.Input;
                paraType.Value = strType;
            }
            if(strAddr!="")
            {
                SqlParameter paraAddr = myCommand.Parameters.Add("@addr",SqlDbType.VarChar);
                paraAddr.Direction = ParameterDirection.Input;
                paraAddr.Value = strAddr;
            }
            if(strCommID!="")
            {
                SqlParameter paraCommID = myCommand.Parameters.Add("@CommID",SqlDbType.VarChar);
                paraCommID.Direction = ParameterDirection.Input;
                paraCommID.Value = strCommID;
            }
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommandOleDb = new SqlDataAdapter(myCommand);

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. No match gives an empty table with the
            // terminalsetting columns.
            myCommandOleDb.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   

            myConn.Close();   
            return myTable;
            //¡ª¡ªµÚ6¹é 57c
        }
        /**//// <summary>
        /// °ŽºÅÂë¡¢ÐÕÃûµÈÌõŒþŒìË÷Àà
        /// </summary>
        /// <param name="strID"> string ŽúËÑË÷µÄŽ«¸ÐÆ÷±àºÅ</param>
        /// <param name="strName"> string ŽúËÑË÷µÄŽ«¸ÐÆ÷Ãû³Æ</param>
        /// <param name="strType">string ŽúËÑË÷µÄÎÁ·¿ÀàÐÍ</param>
        /// <param name="strAddr"> string ÎÁ·¿ÆË°²×°µØµã</param>
        /// <returns> DataTable ·µ»Ø²éÑ¯œá¹û</returns>
        public DataTable Query_Meter(string strID, string strName, string strType, string strAddr )
        {
            // Searches metersetting with up to four optional criteria.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // strCmd ÊÇ SQL²éÑ¯Óïžä
            string strCmd="select * from metersetting where 1=1 ";

            // Ê¹ÓÃTermID ÌõŒþ
            if(strID !="")
                strCmd+= " and MeasureID=@termid ";
            // Ê¹ÓÃÃû³ÆÌõŒþ
            if(strName !="")
                strCmd+= " and MeasureName like '%'+@Name+'%' ";
            // Ê¹ÓÃÎÁ·¿ÀàÐÍÌõŒþ
            if(strType !="")
                strCmd+= " and DataType=@Type ";
            // Ê¹ÓÃÎÁ·¿ºÅÌõŒþ
            if(strAddr !="")
                strCmd+= " and InstallAddr like '%'+@addr+'%' ";

            // Placeholders and parameters are added under identical tests, keeping them in step.
            SqlCommand myCommand  = new SqlCommand(strCmd,myConn);
            if(strID !="")
            {
                SqlParameter paraID = myCommand.Parameters.Add("@termid",SqlDbType.VarChar);
                paraID.Direction = ParameterDirection.Input;
                paraID.Value = strID;
            }
            if(strName !="")
            {
                SqlParameter paraName = myCommand.Parameters.Add("@Name",SqlDbType.VarChar);
                paraName.Direction = ParameterDirection.Input;
                paraName.Value = strName;
            }
            if(strType!="")
            {
                SqlParameter paraType = myCommand.Parameters.Add("@Type",SqlDbType.VarChar);
                paraType.Direction = ParameterDirection.Input;
                paraType.Value = strType;
            }
            if(strAddr!="")
            {
                SqlParameter paraAddr = myCommand.Parameters.Add("@addr",SqlDbType.VarChar);
                paraAddr.Direction = ParameterDirection.Input;
                paraAddr.Value = strAddr;
            }
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommandOleDb = new SqlDataAdapter(myCommand);

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. An empty result still carries the metersetting
            // columns.
            myCommandOleDb.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   

            myConn.Close();   
            return myTable;
            //¡ª¡ªµÚ6¹é 57c
        }

        /**//// <summary>
        /// ºóÌá Ìá Ìá¹©±£Ž总μÆË°Ä°
        ///
        /// </summary>
        /// <param name="comm"> string ÁúßÚ±àú</param>
        /// <returns> int ÁúßÚÏÂÖÕ¶ËßÔÊý</returns>
        public int is_Comm_has_Term(string comm)
        {
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            string strCmd="select Count(*) from terminalsetting where CommID=@CommID";
            // Counts the terminals linked to one comm ID, for example to check a comm before
            // deleting it.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );

            SqlCommand myCommand = new SqlCommand(strCmd,myConn);
            // A null comm ID is sent as "", so the count is taken for an empty ID.
            myCommand.Parameters.Add("@CommID",SqlDbType.VarChar).Value = comm ?? "";
            // Open runs before the try, so a failure to connect reaches the caller instead of
            // producing -1.
            myCommand.Connection.Open();
            int TermNo=0;
            try
            {
                // COUNT(*) returns an int, so the cast on ExecuteScalar's object result holds. An
                // ID with no terminals gives 0.
                TermNo = (int)myCommand.ExecuteScalar();
            }
            catch (SqlException)
            {
                // -1 marks a query failure, kept apart from a real count of 0.
                TermNo = -1;
                myCommand.Connection.Close();
                return TermNo;
            }
            finally
            {
                // finally closes on every path. The extra Close calls before and after it do
                // nothing on a closed connection.
                myConn.Close();   

            }
            myCommand.Connection.Close();
            // The count returned is 0 or more. -1 appears only through the catch.
            return TermNo;
        }



        /**//// <summary>
        /// °ŽÖÕ¶Ë±àºÅµ¯³öŽ«¸ÐÆ÷⎯ºÅºÍÐÅºÅ¶Ë¿ÚºÅ
        /// </summary>
        /// <param name="strTermID"> string ÖÕ¶Ë±àºÅ</param>
        /// <returns> msgbox º¯ÊýÏÔÊŸÊÇ·ñŽæÔÚ</returns>
        public DataTable Query_Meter_PortID_by_TermID(string strTermID)
        {
            // Returns only the measure ID, measure name and port ID of each meter under one
            // terminal.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            string strCmd = ("select measureid,measurename,portid from metersetting where termid=@TermID");
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommand = new SqlDataAdapter(strCmd, myConn);
            // A null terminal ID becomes "", so the query still runs with a supplied parameter.
            myCommand.SelectCommand.Parameters.Add("@TermID",SqlDbType.VarChar).Value = strTermID ?? "";

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. The result has exactly the three selected
            // columns.
            myCommand.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   
            myCommand.Dispose();
            myConn.Close();   
            return myTable;
            //¡ª¡ªµÚ6¹é 57c
        }


        /**//// <summary>
        /// ±£Žæ×Ô¶¯ÑÝËãµÃ³öµÄŽ«¸ÐÆ÷£¿¡£¿
        /// </summary>
        /// <param name="dtPort"> DataTable </param>
        /// <returns> ¼¡ïß【¾²ÅæÃÃÅó</returns>
        public bool save__Meter_PortID( DataTable dtPort  )
        {
            // One stored-procedure call per row. An empty table returns true without any database
            // access.
            for(int i=0;i<dtPort.Rows.Count;i++)
            {
                String strCon = ConfigurationSettings.AppSettings["DBConn"];
                // A new connection is created for every row and closed in that row's finally.
                SqlConnection myConn = new SqlConnection( strCon );

                SqlCommand myCommand  = myConn.CreateCommand();
                myCommand.CommandType = System.Data.CommandType.StoredProcedure;
                myCommand.CommandText ="sp_Modify_Meter_portID";

                SqlParameter paraMeasureID = myCommand.Parameters.Add("@measureid",SqlDbType.VarChar);
                paraMeasureID.Direction = ParameterDirection.Input;
                // Columns are read by name, so the table must contain MeasureID, MeasureName and
                // PortID. The table from Query_Meter_PortID_by_TermID has all three, with column
                // lookup ignoring case.
                paraMeasureID.Value = dtPort.Rows[i]["MeasureID"].ToString();
 
                SqlParameter paraMeasureName = myCommand.Parameters.Add("@measurename",SqlDbType.VarChar);
                paraMeasureName.Direction = ParameterDirection.Input;
                paraMeasureName.Value = dtPort.Rows[i]["MeasureName"].ToString();
            
                SqlParameter paraPortID = myCommand.Parameters.Add("@portid",SqlDbType.VarChar);
                paraPortID.Direction = ParameterDirection.Input;
                paraPortID.Value = dtPort.Rows[i]["PortID"].ToString();

                // The message allows 100 characters. Only whether it is empty is checked.
                SqlParameter paraErrMessage = myCommand.Parameters.Add("@ErrMessage",SqlDbType.VarChar,100);
                paraErrMessage.Direction = ParameterDirection.Output;
                // The first row that fails stops the loop with false. Rows updated before it stay
                // changed, since there is no transaction.
                try
                {
                    myConn.Open();
                    myCommand.ExecuteNonQuery();

                    string strErrMessage = paraErrMessage.Value.ToString();
                    if (strErrMessage.Length !=0)
                    {
                        return false;
                    }
                }
                catch ( Exception err)
                {
                    string strErr = err.Message.ToString();
                    return false;
                }
                finally
                {
                    myConn.Close();
                }

            }
            // true means every row was updated without an error message.
            return true;
        }


        /**//// <summary>
        /// ÉŸ³ýŽ«¸ÐÆ÷¡£Žæ´¢¹ý³ÌÃ»ÓÐ°ÑÕâžö·œ·šÐŽºÃ¡£¹Ê×ÔŒºÐŽÁËÁœ¸öhelperº¯Êý
        /// </summary>
        /// <param name="strMeasureID"> Ä³ŽúÉŸ³ýµÄŽ«¸ÐÆ÷£¿¿</param>
        /// <returns>·µ»ØÓÕÕÕÕÕÕÓÕÓÕÓÕÍËè¡£cccccccèèèè±êÑÕÒÕÑ</returns>
        public  bool del_Meter( string strMeasureID )
        {
            // Deletes by MeasureID with plain SQL through execute instead of a stored procedure.
            string strCmd="Delete from metersetting where MeasureID=@MeasureID";
            // A null ID is sent as "". A delete that matches no row is not an error and still
            // gives true.
            if(!execute(strCmd, new SqlParameter("@MeasureID", strMeasureID ?? "")))
                return false;
            return true;
        }
        /**//// <summary>
        /// ÕæÄ×µÄÖ´ÐÐ²éÑ¯»òŸßÕßžüÐÂÕæÄ×µÄ²éÑ¯œá¹û£¡
        /// </summary>
        /// <param name="strCmd"> ²éÑ¯»òŸßÂê¼Ò¿ÚÓïŸä</param>
        /// <param name="arrParas"></param>
        /// <returns> ÒÀÀµÓÚsqlÏÂÎÄ¶ÔÏóµÄÎÄ±ŸÂê£¿</returns>
        private bool execute(string strCmd, params SqlParameter[] arrParas)
        {
            // Shared by del_Meter and insert_meter. It runs text SQL with the parameters given and
            // reports success as a bool.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            SqlCommand myCommand  = new SqlCommand(strCmd,myConn);
            // A SqlParameter can belong to only one parameter collection at a time, so callers
            // build new parameter objects for every call, as both callers do.
            myCommand.Parameters.AddRange(arrParas);
            // Open runs outside the try, so a failed connection throws to the caller instead of
            // returning false.
            myCommand.Connection.Open();
            try
            {
                // The affected row count is ignored. Success only means no SqlException was
                // thrown.
                myCommand.ExecuteNonQuery();

            }
            catch (SqlException)
            {
  
                // On a SQL error the connection is closed before returning false. Other exception
                // types leave the method without reaching a Close.
                myCommand.Connection.Close();
                return false;
            }
            // Normal path: close and report success.
            myCommand.Connection.Close();
            return true;
        }

        /**//// <summary>
        /// ÓÕÓÕÓÕµÚÁÁÁÁÁÁ^^93¸öººº°ºÍ94ºÍ96ºÍ98ººº°ººººº°96º°96ø°96ºƒº°96ø°»½
        /// </summary>
        /// <returns> DataTable meterID</returns>
        public DataTable query_meterID()
        {
            // Lists each MeterID found in meterinfo once.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            // Fixed query with DISTINCT and no ORDER BY, so the row order is up to the server.
            string strCmd = ("select distinct MeterID from meterinfo");
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommand = new SqlDataAdapter(strCmd, myConn);

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. The table has one MeterID column.
            myCommand.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   
            myCommand.Dispose();
            myConn.Close();   
            return myTable;
            //¡ª¡ªµÚ6¹é 57c
        }

        /**//// <summary>
        /// ÓÕÓÕÓÕµÚÁÁÁÁÁÁ^^93¸öººº°ºÍ94ºÍ96ºÍ98ººº°°º98¸öøº98¸ö° ººøøø°98»½
        /// </summary>
        /// <param name="meterid"> </param>
        /// <returns> DataTable </returns>
        public DataTable query_meterinfo(string meterid)
        {
            // Returns every meterinfo column for one meter ID.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            string strCmd = ("select * from meterinfo where meterid=@MeterID");
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommand = new SqlDataAdapter(strCmd, myConn);
            // A null meter ID becomes "", so the parameter is always supplied.
            myCommand.SelectCommand.Parameters.Add("@MeterID",SqlDbType.VarChar).Value = meterid ?? "";

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. An unknown ID gives an empty table with the
            // column schema.
            myCommand.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   
            myCommand.Dispose();
            myConn.Close();   
            return myTable;
            //¡ª¡ªµÚ6¹é 57c
        }

        /**//// <summary>
        /// ÓÕÓÕÓÕµÚÁÁÁÁÁÁ^^93¸öººº°ºÍ94ºÍ96ºÍ98ººº°°º98¸öøº98¸ö° ººøøø°98»½
        /// </summary>
        /// <param name="meterid"></param>
        /// <returns></returns>
        public DataTable query_meterid_datatype(string meterid)
        {
            // Returns the DataType values recorded in datalogtemplet for one meter ID, one row per
            // template row, with duplicates kept.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
            string strCmd = ("select DataType from datalogtemplet where meterid=@MeterID");
            //ÍùÊýŸÝ¿âÌá½»²éÑ¯ÇëÇó¡£œ«œá¹ûÉú³ÉÒ»žödataadapter¶ÔÏó¡£¿ªÊŒÀ©Õ¹adoÊý¾Ý¿â³ÌÐòŒÜ¹¹¡£
            //²éÑ¯µÃ³öºó£¬°Ñdataadapter¶ÔÏó(ÀïÃæµÄme³Ô¡£)Ìîµœ¡°ÊýŸÝ¿âÐÐ¡±ÀïÃæ
            SqlDataAdapter myCommand = new SqlDataAdapter(strCmd, myConn);
            // A null meter ID is sent as "".
            myCommand.SelectCommand.Parameters.Add("@MeterID",SqlDbType.VarChar).Value = meterid ?? "";

            //Éú³ÉÊýŸÝ¿âÐÐ£¢Éú³ÉDataTable¶ÔÏó「¿ÒÔ¿Ä´x  -^©¼Ä      X XX^»á¸Ä×ÛºÏÓÅŒÊýŸÝ¿â¹ÜÀí
            //ÃèÊö ŽÓÊýŸÝÔŽ¶ÔÏóÖÐœøÐÐ¿ÉŒÆËãÊýŸÝµÄÖ»¶Á¡¢Ç°œøÊýŸÝÁ÷¡£ ÎÄ±Ÿ API Reference
            DataTable myTable = new DataTable();
            // Fill manages the connection. The result has a single DataType column.
            myCommand.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   
            myCommand.Dispose();
            myConn.Close();   
            return myTable;
        }

        /**//// <summary>
        /// ºóÌá Ìá Ìá¹©±£Ž总μÆË°Ä°
        ///
        /// </summary>
        /// <param name="myRow"> </param>
        /// <returns> </returns>
        public bool insert_meter(System.Data.DataRow myRow)
        {
            // Inserts one metersetting row built from a DataRow, through execute.
            string strCmd;
            // 24 column names. Each one is used both as the key into myRow and, with "@" in front,
            // as the SQL parameter name, so the row must have columns with exactly these names.
            string[] arrColumns = { "MeterID", "MeterName", "MeterType", "Manu", "InstallDate", "InstallLoca", "InstallAddr", "SignalType",
                "TermID", "MeasureID", "MeasureName", "DataType", "C_Unit", "N_Range", "N_Elevation", "N_Precision", "N_Decimal",
                "N_Scale", "N_Offset", "N_Max", "N_Min", "N_Ratio", "I_Type", "PortID" };
            // The insert lists 26 columns. note gets a literal empty string and i_open a literal
            // '0', and the other 24 come from the parameters.
            strCmd = "insert into metersetting (meterid,metername,metertype,manu,installDate,installLoca,installAddr,signaltype,"
                + "termid,measureid,measurename,datatype,c_unit,n_range,n_elevation,n_precision,n_decimal,n_scale,n_offset,n_max,n_min,n_ratio,note,i_type,i_open,portid) values ("
                + "@MeterID,@MeterName,@MeterType,@Manu,@InstallDate,@InstallLoca,@InstallAddr,@SignalType,"
                + "@TermID,@MeasureID,@MeasureName,@DataType,@C_Unit,@N_Range,@N_Elevation,@N_Precision,@N_Decimal,"
                + "@N_Scale,@N_Offset,@N_Max,@N_Min,@N_Ratio,'',@I_Type,'0',@PortID)";
            // One parameter per name in arrColumns, in the same order.
            SqlParameter[] arrParas = new SqlParameter[arrColumns.Length];
            for (int i = 0; i < arrColumns.Length; i++)
                arrParas[i] = new SqlParameter("@" + arrColumns[i], myRow[arrColumns[i]].ToString());
            // The bool from execute is passed through. false means a SQL error such as a failed
            // type conversion or a duplicate key.
            if (!execute(strCmd, arrParas))
                return false;

            return true;
        }

        /**//// <summary>
        /// ÓÕÓÕÓÕµÚÁÁÁÁÁÁ^^93¸öººº°ºÍ94ºÍ96ºÍ98ººº°°º98¸öøº98¸ö° ººøøø°98»½
        /// </summary>
        /// <param name="strTermID"></param>
        /// <returns></returns>
        public DataTable get_Terminfo(string strTermID)
        {
            // Returns the name, install address and install location of one terminal.
            String strCon = ConfigurationSettings.AppSettings["DBConn"];
            SqlConnection myConn = new SqlConnection( strCon );
   
            string strCmd = "select termname,installaddr,installloca from terminalsetting where TermID=@TermID";
            SqlDataAdapter myCommand = new SqlDataAdapter(strCmd, myConn);
            // A null terminal ID is sent as "".
            myCommand.SelectCommand.Parameters.Add("@TermID",SqlDbType.VarChar).Value = strTermID ?? "";

            DataTable myTable = new DataTable();
            // Fill opens and closes the connection. An unknown ID gives an empty table with those
            // three columns.
            myCommand.Fill(myTable);               //ÒýÓÃwindows,data,oleDb,DataAdapterÀàfillÃèÊöŽ÷ÎÞ†   

            // Disposing the adapter leaves the filled table intact.
            myCommand.Dispose();

            myConn.Close();   
            return myTable;
        }

        /**//// <summary>
        /// ÓÕÓÕÓÕµÚÁÁÁÁÁÁ^^93¸öººº°ºÍ94ºÍ96ºÍ98ººº°°ººøº°"¡"¸ö°øøøøøøø°
        /// </summary>
        /// <param name="str"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public string getlength(string str, int length)
        {
            // counter is the display width used so far. Characters above 255 count 2 and others
            // count 1.
            int counter = 0;
            string result = "";
            // str must not be null, or ToCharArray throws.
            char[] chars=str.ToCharArray();

            // Walks the characters in order, so the result is always a prefix of str.
            for (int i = 0; i <= chars.Length-1; i++)
            {
                // For example, 'a' counts 1 and a CJK ideograph, whose code is above 255, counts
                // 2.
                if (chars[i] > 255 || chars[i] < 0)
                    counter += 2;
                else
                    counter++;

                // Stops at the first character that would push the width past length. A wide
                // character that fits only halfway is dropped entirely.
                if (counter > length)
                    return result;
                // For example, with "ab" followed by two CJK characters and length 5: the counter
                // goes 1, 2, 4, 6, so "ab" plus the first CJK character (width 4) is returned.
                // With length 0 the first character already exceeds it, giving "".
                if (counter <= length)
                    result +=chars[i];
            }
            // Reached when the whole string fits, and then the full string is returned.
            return result;
        }

        /**//// <summary>
        /// ÓÕÓÕÓÕµÚÁÁÁÁÁÁ^^93¸öººº°ºÍ94ºÍ96ºÍ98ººº°°º98¸öøº98¸ö°ººøøø°176088¸ö98øº¡¡¡¡¡¡¡˜¡¡98øø98øø
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public int return_length(string str)
        {
            // Uses the same width rule as getlength, so return_length(getlength(s, n)) is never
            // greater than n.
            int counter = 0;
            int num;
            // str must not be null. An empty string gives 0.
            char[] chars=str.ToCharArray();
            for (int i = 0; i <= chars.Length-1; i++)
            {
                // Each character's code is compared with 255. For example, "ab" followed by one
                // CJK character gives 1 + 1 + 2 = 4.
                num = chars[i];
                if (num > 255 || num<0)
                    counter += 2;
                else
                    counter++;
            }
            // The total width in the same units that getlength uses as its limit.
            return counter;
        }

    }
}
