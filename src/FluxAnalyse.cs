/*
 * Builds flow reports from measuredata for the measure ids in a caller's table over a time window.
 * Each method turns the measureid column into a quoted SQL list and returns a column-less table
 * when that list is empty. Otherwise it runs a text query through the DB field, which must be set
 * before use because the constructor leaves it null. The hourly and daily reports return query
 * results as they are; the intermittent report scans them in memory for runs of low readings.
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
    public class FluxAnalyse
    {
        public DataBase DB;
        public FluxAnalyse()
        {
        }
        //流量小时报表
        public DataTable FluxHourReport(DataTable MeasureDT, DateTime StartTime, DateTime EndTime)
        {
            string cmd;
            DataTable rsdt;



            string mlistSQL = "";
            for (int i = 0; i <= MeasureDT.Rows.Count - 1; i++)
            {
                // Doubled single quotes keep each id inside its literal; ids a and b end as
                // 'a','b' once the trailing comma is trimmed.
                mlistSQL += "'" + MeasureDT.Rows[i]["measureid"].ToString().Replace("'", "''") + "',";
            }
            // Without ids the query would contain "in ()", which is invalid SQL.
            if (mlistSQL == "")
                return new DataTable();

            mlistSQL= mlistSQL.TrimEnd(',');

            // max(n_num) per measure and timestamp turns several readings stored at one time into
            // the highest, so each row is one measure at one distinct collection time.
            cmd = "select measureid,colldatetime,max(n_num) as num from measuredata where measureid in (" + mlistSQL + ")";
            // BETWEEN includes both ends; fractional seconds of the bounds are dropped by the
            // format.
            cmd += " and colldatetime between '" + StartTime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" +
                    EndTime.ToString("yyyy-MM-dd HH:mm:ss") + "'";
            cmd += " group by measureid,colldatetime";
            cmd += " order by measureid,colldatetime";

            rsdt = DB.Get_Data(cmd);
            return rsdt;
        }

        //流量日报表
        public DataTable FluxDayReport(DataTable MeasureDT, DateTime StartTime, DateTime EndTime)
        {
            string cmd;
            DataTable rsdt;
            string mlistSQL = "";
            for (int i = 0; i <= MeasureDT.Rows.Count - 1; i++)
            {
                mlistSQL += "'" + MeasureDT.Rows[i]["measureid"].ToString().Replace("'", "''") + "',";
            }
            if (mlistSQL == "")
                return new DataTable();
            mlistSQL = mlistSQL.TrimEnd(',');


            // The outer query rebuilds each reading's date from its year, month and day, so
            // readings at 09:05 and 14:30 on one day both map to that day's midnight. It then sums
            // the inner per-timestamp maxima, so maxima 3 and 4 on that day give num 7.
            cmd = "select a.measureid,convert(datetime,(convert(varchar,datepart(yyyy,a.colldatetime))+'-'+convert(varchar,datepart(mm,a.colldatetime))+'-'+convert(varchar,datepart(dd,a.colldatetime)))) as colldatetime,sum(num) as num ";
            cmd += "from (select measureid,colldatetime,max(n_num) as num ";
            cmd += "from measuredata where measureid in (" + mlistSQL + ")";

            cmd += " and colldatetime between '" + StartTime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" +
                    EndTime.ToString("yyyy-MM-dd HH:mm:ss") + "'";
            cmd += " group by measureid,colldatetime";
            cmd += ") as a";
            // The date expression is repeated because SQL Server does not accept the select-list
            // alias in GROUP BY.
            cmd += " group by a.measureid,convert(datetime,(convert(varchar,datepart(yyyy,a.colldatetime))+'-'+convert(varchar,datepart(mm,a.colldatetime))+'-'+convert(varchar,datepart(dd,a.colldatetime))))";
            cmd += " order by a.measureid,convert(datetime,(convert(varchar,datepart(yyyy,a.colldatetime))+'-'+convert(varchar,datepart(mm,a.colldatetime))+'-'+convert(varchar,datepart(dd,a.colldatetime))))";


            rsdt = DB.Get_Data(cmd);
            return rsdt;
        }

        //间歇流量报表
        public DataTable FluxIntermitReport(DataTable MeasureDT, DateTime StartTime, DateTime EndTime)
        {
            string cmd;
            DataTable rsdt;
            DataTable retdt;
            string mlist = "";
            for (int i = 0; i <= MeasureDT.Rows.Count - 1; i++)
            {
                mlist += "'" + MeasureDT.Rows[i]["measureid"].ToString().Replace("'", "''") + "',";
            }
            if (mlist == "")
                return new DataTable();
            mlist = mlist.TrimEnd(',');
            decimal numdec;
            decimal numdec0;
            decimal numdec1;
            System.DateTime dt;
            System.DateTime dt0;
            System.DateTime dt1;
            System.Data.DataRow[] drarr;
            System.Data.DataRow dr;
            int cnt;
            string measureid;
            bool isgotstarttime;
            cmd = "select measureid,colldatetime,max(n_num) as num from measuredata where measureid in (" + mlist + ")";
            cmd += " and colldatetime between '" + StartTime.ToString("yyyy-MM-dd HH:mm:ss") + "' and '" +
                    EndTime.ToString("yyyy-MM-dd HH:mm:ss") + "'";
            cmd += " group by measureid,colldatetime";
            cmd += " order by measureid,colldatetime";
            rsdt = DB.Get_Data(cmd);
            // Each result row is a run of readings below 1: time1 and time2 are its first and last
            // low readings, num1 is the reading before it and num2 the reading that ended it, all
            // stored as strings.
            retdt = new DataTable();
            retdt.Columns.Add("measureid");
            retdt.Columns.Add("time1");
            retdt.Columns.Add("num1");
            retdt.Columns.Add("time2");
            retdt.Columns.Add("num2");
            isgotstarttime = false;
            if (rsdt.Rows.Count > 0)
            {
                // Walks MeasureDT rather than rsdt, so output follows the caller's order and a
                // measureid listed twice yields its runs twice.
                for (int j = 0; j <= MeasureDT.Rows.Count - 1; j++)
                {
                    measureid = MeasureDT.Rows[j]["measureid"].ToString();
                    isgotstarttime = false;
                     drarr = rsdt.Select("measureid ='" + measureid.Replace("'", "''") + "'");
                    if (drarr.Length > 0)
                    {
                        // Only the first row is checked for null. Its value seeds numdec, the
                        // latest reading of 1 or more, so a series that starts low reports that
                        // first low value as num1.
                        if (!drarr[0].IsNull("num"))
                        {
                            numdec = (decimal)drarr[0]["num"];
                            numdec0 = numdec;
                            dt0 = (DateTime)drarr[0]["colldatetime"];
                            dt1 = dt0;
                            for (cnt = 0; cnt <= drarr.Length - 1; cnt++)
                            {
                                numdec1 = (decimal)drarr[cnt]["num"];

                                dt = (DateTime)drarr[cnt]["colldatetime"];
                                
                                // A reading below 1 opens a run or extends it; a reading of 1 or
                                // more closes any open run and becomes the new numdec.
                                if (numdec1 < 1)
                                {
                                    if (!isgotstarttime)
                                    {
                                        dt0 = dt;
                                        isgotstarttime = true;
                                        dt1 = dt;
                                        numdec0 = numdec1;

                                    }
                                    else
                                    {
                                        dt1 = dt;
                                        numdec0 = numdec1;
                                    }
                                }
                                else
                                {
                                    if (isgotstarttime)
                                    {
                                        // Trace: readings 5, 0.5, 0, 3 at 10:00, 10:05, 10:10 and
                                        // 10:15 emit time1 10:05, num1 5, time2 10:10, num2 3,
                                        // because numdec0 now holds the closing reading.
                                        numdec0 = numdec1;
                                        dr = retdt.NewRow();
                                        dr[0] = measureid;
                                        // Seconds are always printed as 00.
                                        dr[1] = dt0.ToString("yyyy-MM-dd HH:mm:00");
                                        dr[2] = numdec.ToString();
                                        dr[3] = dt1.ToString("yyyy-MM-dd HH:mm:00");
                                        dr[4] = numdec0.ToString();
                                        retdt.Rows.Add(dr);

                                        isgotstarttime = false;
                                        numdec = numdec1;
                                        dt0 = dt;
                                        dt1 = dt;

                                    }
                                    else
                                    {
                                        numdec = numdec1;
                                    }
                                }
                            }
                            // A run still open when the data ends is emitted with num2 as its last
                            // low reading.
                            if (isgotstarttime)
                            {
                                dr = retdt.NewRow();
                                dr[0] = measureid;
                                dr[1] = dt0.ToString("yyyy-MM-dd HH:mm:00");
                                dr[2] = numdec.ToString();
                                dr[3] = dt1.ToString("yyyy-MM-dd HH:mm:00");
                                dr[4] = numdec0.ToString();
                                retdt.Rows.Add(dr);
                                isgotstarttime = false;
                            }
                        }
                    }

                }
            }
            return retdt;
        }
    }
}
