/*
 * Manages rows of the commsetting table through a db_comm instance, building SQL text for reads
 * and passing struct_Comm values to db_comm for writes. Listing and detail queries skip rows whose
 * mobileno is either of two fixed values. is_in_add_state switches a row from one of those values
 * to the other.
 */
using System;
using System.Data;
using System.Data.SqlClient;   //引用该命名空间

namespace DataCheck.config_system
{
    public class deal_comm
    {
        /// <summary>
        /// create_dbcomm replaces a null instance lazily, but the constructor, Del and
        /// is_in_add_state use this field directly.
        /// </summary>
        db_comm mydbcomm;
        /// <summary>
        /// Holds the last id/name list. It is loaded by the constructor and refreshed by
        /// get_id_and_name.
        /// </summary>
        DataTable dtComm;

        /// <summary>
        /// newdbcomm is dereferenced immediately, so it must not be null.
        /// </summary>
        public deal_comm(db_comm newdbcomm)
        {
            this.mydbcomm = newdbcomm;

            string strCmd = "select commid,commname from commsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";
            this.dtComm = this.mydbcomm.get_id_and_name(strCmd);
        }

        void create_dbcomm()
        {
            if (mydbcomm == null)
                mydbcomm = new db_comm();
        }

        /// <summary>
        /// Doubles single quotes so that a value can sit inside a quoted SQL literal, e.g. a'b
        /// becomes a''b; null becomes an empty string.
        /// </summary>
        static string sql_text(string value)
        {
            return value == null ? "" : value.Replace("'", "''");
        }

        /// <summary>
        /// Returns whatever get_string yields: an empty string when MIN finds no matching rows,
        /// because the NULL result fails the string cast there.
        /// </summary>
        public string get_min_commid()
        {
            create_dbcomm();

            string strCmd = "select min(commid) from commsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";

            return mydbcomm.get_string(strCmd);
        }

        /// <summary>
        /// Only builds the in-memory struct with a new ID and TransType 0; this method writes
        /// nothing to commsetting itself.
        /// </summary>
        public struct_Comm Add()
        {
            string strCommID;
            strCommID = get_new_commid();

            struct_Comm structcomm = new struct_Comm();
            structcomm.CommID = strCommID;
            structcomm.TransType = 0;
            return structcomm;
        }

        public bool Del(string strcommid)
        {
            return this.mydbcomm.Del_Comm(strcommid);
        }
        
        public bool Modify(struct_Comm structcomm)
        {
            create_dbcomm();

            if (!mydbcomm.modify(structcomm))
                return false;
            else
                return true;
        }

        public DataTable get_id_and_name()
        {
            create_dbcomm();

            string strCmd = "select commid,commname from commsetting where mobileno <> '10000000000' and mobileno <> '20000000000'";
            this.dtComm = this.mydbcomm.get_id_and_name(strCmd);

            return this.dtComm;
        }

        public struct_Comm get_comm_Details(string strcommid)
        {
            create_dbcomm();

            string strCmd = "select * from commsetting where commid = '" + sql_text(strcommid) + "'";
            DataTable dtonecomm = mydbcomm.get_details(strCmd);

            struct_Comm structcomm = new struct_Comm();
            // Fields are filled only when exactly one row matches and its mobileno is neither
            // fixed value; otherwise a default struct_Comm is returned.
            if ((dtonecomm.Rows.Count == 1) && (dtonecomm.Rows[0]["mobileno"].ToString() != "10000000000") && (dtonecomm.Rows[0]["mobileno"].ToString() != "20000000000"))
            {
                structcomm.CommID = dtonecomm.Rows[0]["commid"].ToString();
                structcomm.CommName = dtonecomm.Rows[0]["commname"].ToString();

                // Convert.ToInt32 rounds a fractional stored value to the nearest integer, so 9.5
                // becomes 10 before it is widened to decimal.
                structcomm.CommSpeed = Convert.ToDecimal(Convert.ToInt32(dtonecomm.Rows[0]["commspeed"]));
                structcomm.ComPortID = dtonecomm.Rows[0]["comportid"].ToString();
                structcomm.MobileNo = dtonecomm.Rows[0]["mobileno"].ToString();
                structcomm.ReceiveCycle = Convert.ToDecimal(Convert.ToInt32(dtonecomm.Rows[0]["receivecycle"]));
                structcomm.Note = dtonecomm.Rows[0]["note"].ToString();

                // A NULL TransType converts to an empty string and is mapped to 0.
                structcomm.TransType = (dtonecomm.Rows[0]["TransType"].ToString() == "" ? 0 : Convert.ToInt32(dtonecomm.Rows[0]["TransType"]));

                structcomm.APN = dtonecomm.Rows[0]["APN"].ToString();
                structcomm.Dns1 = dtonecomm.Rows[0]["Dns1"].ToString();
                structcomm.Dns2 = dtonecomm.Rows[0]["Dns2"].ToString();
                structcomm.IP = dtonecomm.Rows[0]["IP"].ToString();
            }
            return structcomm;
        }

        string get_new_commid()
        {
            string strCommID;
            char[] charsTrim={','}; 
            
            create_dbcomm();

            strCommID = mydbcomm.get_CommID();

            // Strips commas from both ends only, e.g. ",07," becomes "07".
            return strCommID.Trim(charsTrim);
        }

        public bool has_term(string commid)
        {
            create_dbcomm();

            string strCmd = "select count(*) from terminalsetting where commid = '" + sql_text(commid) + "'";

            return (mydbcomm.return_num(strCmd) > 0);
        }

        public bool is_in_add_state(string commid)
        {
            string strCmd = "update commsetting set mobileno = '10000000000' where commid='" + sql_text(commid) + "' and mobileno='20000000000'";
            // Returns true only when the update changed at least one row, i.e. the row still held
            // the second fixed value.
            return ((mydbcomm.return_result_num(strCmd) == 0) ? false : true);
        }
    }
}
