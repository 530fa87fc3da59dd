/*
 * Draws a map of measuring points as absolutely positioned HTML blocks. It shows either current
 * readings (type "0", the default) or readings over a requested start/end range (type "1").
 * Page_Load checks the session's stored timeid and acknowledges any alert posted back in hidden
 * fields. It then calls createmap, which takes a table from nowcheck or historycheck. Both join
 * map rows with reading rows, pick a display color per point, and add value, unit and status
 * columns. In live mode createmap also calls getalertdetails, which fills alertlist with per-point
 * alert tables. Each database helper opens its own connection from the DBConn app setting and
 * closes it before returning.
 */
namespace DataCheck
{
    using System;
    using System.Configuration;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using System.Data;

    /// <summary>
    /// MapRefresh 的摘要说明。
    /// </summary>
    public class MapRefresh : System.Web.UI.Page
    {
        /// <summary>
        /// Receives measureids, each followed by ";", for non-type-"1" points drawn in live mode.
        /// For example, two such points A and B give "A;B;". createmap clears it on every draw.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_alertlist;
        protected System.Web.UI.HtmlControls.HtmlGenericControl div_map;
        /// <summary>
        /// Gets one div_alert_ block per point whose alerts were queried; cleared at the start of
        /// each createmap.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl alertlist;

        /// <summary>
        /// Posted back by the client to acknowledge an alert: hdn_opindex is passed as the measure
        /// id and hdn_time as its time. Both are blanked after use so a later postback does not
        /// repeat the acknowledgement.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_opindex;
        protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_time;
        protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_allow;

        private void Page_Load(object sender, System.EventArgs e)
        {
            // A missing flag gives "false" and a true flag gives "true". A flag present but false
            // leaves the field's existing value untouched. A non-bool session value makes the cast
            // throw.
            if (Session["IsAlertCurrent"] == null)
                this.hdn_allow.Value = "false";
            else if ((bool)Session["IsAlertCurrent"])
            { this.hdn_allow.Value = "true"; }


            // Only "0" and "1" fill the table; any other type leaves createmap with an empty table
            // and a blank map.
            string type = "0";
            if (Request["type"] != null) type = Request["type"];

            if (!Page.IsPostBack)//初次打开加载
            {
                // The first load records the request's timeid, and every postback is checked
                // against it.
                Session["mr_timeid"] = Request["timeid"];
            }
            else //否，刷新图片
            {
                // A changed timeid resubmits the parent frame's Form1 and skips drawing. This
                // includes a session that lost its value while the request still carries one.
                if ((string)Session["mr_timeid"] != Request["timeid"])
                {
                    Page.RegisterStartupScript("open", "<script>parent.Form1.submit();</script>");
                    return;
                }

                //处理报警
                if (this.hdn_opindex.Value != "")
                {
                    // DateTime.Parse throws if hdn_time is empty or not a parseable date.
                    setalertok(this.hdn_opindex.Value, System.DateTime.Parse(this.hdn_time.Value));

                    this.hdn_opindex.Value = "";
                    this.hdn_time.Value = "";
                }

            }

            // Runs on first load and on every postback except the timeid-mismatch case, which
            // returned above.
            createmap(type);
        }

        /// <summary>
        /// Clears the three output controls, then appends one div per positioned row, with text
        /// reading name, value and unit. Type-"1" rows use the row color; other rows use
        /// darkorange.
        /// </summary>
        private void createmap(string type)
        {
            DataTable dt = new DataTable();
            div_map.InnerHtml = "";
            hdn_alertlist.Value = "";
            alertlist.InnerHtml = "";
            // The date passed to the client viewchart call; today in live mode, replaced by the
            // start date in history mode.
            string sDate = DateTime.Today.ToString("yyyy-MM-dd");
            switch (type)
            {
                case "0":	//刷新画面
                    dt = nowcheck();
                    // The configured interval is in seconds; "30" becomes 30000 ms for
                    // setInterval. If the config row is missing, Get_RefreshInterval returns ""
                    // and int.Parse throws.
                    int i_rate = int.Parse(Get_RefreshInterval()) * 1000;
                    // Makes the browser call the client postback() function every i_rate
                    // milliseconds.
                    Page.RegisterStartupScript("timer", "<script language=javascript>window.setInterval('postback()'," + i_rate + ");</script>");
                    div_map.InnerHtml += "<div style='DISPLAY: inline; FONT-WEIGHT: bold; FONT-SIZE: 12pt;color:#000066;font-family:宋体;Z-INDEX: 101; LEFT: ";
                    div_map.InnerHtml += "30px; POSITION: absolute; TOP: 10px; FILTER: glow(color=#ffffff,strength=2);WIDTH: 180px;'";
                    div_map.InnerHtml += "ms_positioning='FlowLayout'>测压点实时分布图<br><span style='font-size:9pt'>" + System.DateTime.Now.ToString() + "</span></div>";
                    break;
                case "1":	//刷新画面
                    dt = historycheck();
                    // Drops the last 9 characters of starttime. A value in the form
                    // year-month-day, a space, then hh:mm:ss (19 chars) keeps its first 10. Throws
                    // if starttime is missing or shorter than 9 characters.
                    sDate = Request["starttime"].Substring(0, Request["starttime"].Length - 9);
                    div_map.InnerHtml += "<div style='DISPLAY: inline; FONT-WEIGHT: bold; FONT-SIZE: 12pt;color:#000066;font-family:宋体;Z-INDEX: 101; LEFT: ";
                    div_map.InnerHtml += "30px; POSITION: absolute; TOP: 10px; FILTER: glow(color=#ffffff,strength=2);WIDTH: 300px;'";
                    div_map.InnerHtml += "ms_positioning='FlowLayout'>测压点历史分布图<br><span style='font-size:9pt'>" + HttpUtility.HtmlEncode(Request["starttime"]) + " -- " + HttpUtility.HtmlEncode(Request["endtime"]) + "</span></div>";
                    break;
            }
            // Rows whose GPS_X or GPS_Y text is "0" are skipped because they have no map position.
            // The coordinates are used directly as pixel offsets below.
            for (int i = 0; i <= dt.Rows.Count - 1; i++)
                if (dt.Rows[i]["GPS_X"].ToString() != "0" && dt.Rows[i]["GPS_Y"].ToString() != "0")
                    if (dt.Rows[i]["type"].ToString() == "1")
                    {
                        // Green points get the fixed text color #006600; any other color name goes
                        // straight into the CSS. The div id is "div_" plus the row's first column.
                        if (dt.Rows[i]["color"].ToString() == "green") div_map.InnerHtml += "<div id='div_" + dt.Rows[i][0].ToString() + "' onclick=\"javascript: viewchart('" + dt.Rows[i]["measureid"].ToString() + "','" + sDate + "');\" style='cursor:hand;DISPLAY: inline; FONT-WEIGHT: bold; FONT-SIZE: 9pt;color:#006600;font-family:arial;Z-INDEX: 101; LEFT: ";
                        else div_map.InnerHtml += "<div id='div_" + dt.Rows[i][0].ToString() + "' onclick=\"javascript: viewchart('" + dt.Rows[i]["measureid"].ToString() + "','" + sDate + "');\" style='cursor:hand;DISPLAY: inline; FONT-WEIGHT: bold; FONT-SIZE: 9pt;color:" + dt.Rows[i]["color"].ToString() + ";font-family:arial;Z-INDEX: 101; LEFT: ";

                        div_map.InnerHtml += dt.Rows[i]["GPS_X"].ToString() + "px; POSITION: absolute; TOP: " + dt.Rows[i]["GPS_Y"].ToString() + "px; FILTER: glow(color=#ffffff,strength=2);WIDTH: 150px;' ms_positioning='FlowLayout'";
                        // Only live mode adds the hover detail, index, time and alert attributes.
                        if (type == "0")
                        {
                            div_map.InnerHtml += " detail='" + dt.Rows[i]["detail"].ToString() + "' onmouseover='viewalertinfo(this);' index='" + dt.Rows[i][0].ToString() + "' time='" + dt.Rows[i]["time"].ToString() + "'";

                            int count = 0;
                            // time is set only when nowcheck matched a reading, so unmatched
                            // points never trigger an alert lookup.
                            if (Session["UseAlert"] != null && (bool)Session["UseAlert"] && !dt.Rows[i].IsNull("time"))
                            {
                                count = getalertdetails(dt.Rows[i][0].ToString(), System.DateTime.Parse(dt.Rows[i]["time"].ToString()));
                            }
                            // With alerts, alert.gif is shown and the point image is hidden. The
                            // img_<key>_1 and img_<key>_2 ids let client script swap them, and
                            // alertrecords carries the count.
                            if (count > 0)
                            {
                                div_map.InnerHtml += " alertrecords='" + count.ToString() + "'><img id='img_" + dt.Rows[i][0].ToString() + "_1' border='0' src='../image/alert.gif' width='14' height='14'>";
                                div_map.InnerHtml += "<img id='img_" + dt.Rows[i][0].ToString() + "_2' border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9' style='display:none;'>&nbsp;&nbsp;";
                            }
                            else
                            {
                                div_map.InnerHtml += " alertrecords='0'><img border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9'>&nbsp;&nbsp;";
                            }

                        }
                        else
                        {
                            div_map.InnerHtml += "><img border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9'>&nbsp;&nbsp;";
                        }
                        div_map.InnerHtml += dt.Rows[i]["measurename"].ToString() + "  " + dt.Rows[i]["value"] + " " + dt.Rows[i]["Unit"].ToString();
                        div_map.InnerHtml += "</div>";
                    }

                    else	//端区
                    {
                        // Reached only in live mode for readings whose type is not "1":
                        // historycheck leaves every row at "1". Both branches set the color to
                        // darkorange and record it in itemcolor.
                        if (dt.Rows[i]["color"].ToString() == "green")
                            div_map.InnerHtml += "<div id='div_" + dt.Rows[i][0].ToString() + "' itemcolor='darkorange' onclick=\"javascript: viewchart('" + dt.Rows[i]["measureid"].ToString() + "','" + sDate + "');\" style='cursor:hand;DISPLAY: inline; FONT-WEIGHT: bold; FONT-SIZE: 9pt;color:darkorange;font-family:arial;Z-INDEX: 101; LEFT: ";
                        else
                            div_map.InnerHtml += "<div id='div_" + dt.Rows[i][0].ToString() + "' itemcolor='darkorange' onclick=\"javascript: viewchart('" + dt.Rows[i]["measureid"].ToString() + "','" + sDate + "');\" style='cursor:hand;DISPLAY: inline;color:darkorange; FONT-WEIGHT: bold; FONT-SIZE: 9pt;font-family:arial;Z-INDEX: 101; LEFT: ";

                        div_map.InnerHtml += dt.Rows[i]["GPS_X"].ToString() + "px; POSITION: absolute; TOP: " + dt.Rows[i]["GPS_Y"].ToString() + "px; FILTER: glow(color=#ffffff,strength=2);WIDTH: 150px;' ms_positioning='FlowLayout' ";
                        if (type == "0")
                        {
                            div_map.InnerHtml += "detail='" + dt.Rows[i]["detail"].ToString() + "' onmouseover='viewalertinfo(this);' index='" + dt.Rows[i][0].ToString() + "' time='" + dt.Rows[i]["time"].ToString() + "'";

                            int count = 0;
                            // Unlike the type-"1" branch, an unset or false UseAlert goes to the
                            // else below. That branch still shows the alert icon and lists the
                            // point in hdn_alertlist.
                            if (Session["UseAlert"] != null && (bool)Session["UseAlert"])
                            {
                                // count stays 0 when the row has no time, which gives the plain
                                // point image.
                                if (!dt.Rows[i].IsNull("time")) count = getalertdetails(dt.Rows[i][0].ToString(), System.DateTime.Parse(dt.Rows[i]["time"].ToString()));
                                if (count > 0)
                                {
                                    div_map.InnerHtml += " alertrecords='" + count.ToString() + "'><img id='img_" + dt.Rows[i][0].ToString() + "_1' border='0' src='../image/alert.gif' width='14' height='14'>";
                                    div_map.InnerHtml += "<img id='img_" + dt.Rows[i][0].ToString() + "_2' border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9' style='display:none;'>&nbsp;&nbsp;";

                                    hdn_alertlist.Value += dt.Rows[i]["measureid"].ToString() + ";";
                                }
                                else
                                {
                                    div_map.InnerHtml += " alertrecords='0'><img border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9'>&nbsp;&nbsp;";
                                }

                            }
                            else
                            {
                                // With alerts off the icon pair is drawn as if alerting, but
                                // alertrecords is "0".
                                div_map.InnerHtml += " alertrecords='0'>";
                                div_map.InnerHtml += "<img id='img_" + dt.Rows[i][0].ToString() + "_1' border='0' src='../image/alert.gif' width='14' height='14'>";
                                div_map.InnerHtml += "<img id='img_" + dt.Rows[i][0].ToString() + "_2' border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9' style='display:none;'>&nbsp;&nbsp;";
                                hdn_alertlist.Value += dt.Rows[i]["measureid"].ToString() + ";";
                            }

                        }
                        else
                        {
                            // History mode shows only the colored point image, with no hover or
                            // alert attributes.
                            div_map.InnerHtml += "><img border='0' src='../image/point_" + dt.Rows[i]["color"].ToString() + ".gif' width='9' height='9'>&nbsp;&nbsp;";
                        }
                        div_map.InnerHtml += dt.Rows[i]["measurename"].ToString() + "  " + dt.Rows[i]["value"] + " " + dt.Rows[i]["Unit"].ToString();
                        div_map.InnerHtml += "</div>";

                    }


        }

        /// <summary>
        /// Doubles each single quote so the id stays inside the SQL string literal; for example a'b
        /// becomes a''b. A null id becomes "". Callers read only the first row's c_Unit and PortID.
        /// </summary>
        private DataTable GetUnitAndPortID(string MeasureID, DataBase mDB)
        {
            string safeMeasureID = MeasureID == null ? "" : MeasureID.Replace("'", "''");
            string sql = "select c_Unit,PortID from metersetting where MeasureID='" + safeMeasureID + "'";
            DataTable dt = mDB.Get_Data(sql);
            return dt;
        }

        /// <summary>
        /// Builds the live table. Map rows come from Get_Map for the request's regionid, and
        /// readings from Get_NowPressure. Readings are used by position: 0 key, 1 value, 2 an
        /// integer sign check, 3 time, 4 reading type.
        /// </summary>
        private DataTable nowcheck()
        {
            DataBase mDB;
            Business mBusiness;
            mDB = new DataBase();

            string mConnStr = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];

            try
            {
                mDB.Create_Connection(mConnStr);
            }
            catch
            {
                // Response.End aborts the request thread, so nothing after the catch runs without
                // a connection.
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            mBusiness = new Business();
            mBusiness.DB = mDB;

            string sql;
            // Calling ToString on a missing regionid throws a NullReferenceException.
            string[] MeasureId = mBusiness.Get_RegionMeasureID(Request["regionid"].ToString());

            DataTable dt = mBusiness.Get_Map(MeasureId);
            DataTable dt_now = mBusiness.Get_NowPressure(MeasureId);

            // The two config rows can come back in either order. The c_cname of the first row
            // decides which row holds the standard pressure. Fewer than two rows makes Rows[1]
            // throw.
            sql = "select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
            DataTable dt_choose = mDB.Get_Data(sql);
            double i_OverPressure;
            string sPressureUnit;
            if (dt_choose.Rows[0][1].ToString() == "标准压力")
            {
                i_OverPressure = Convert.ToDouble(dt_choose.Rows[0][0].ToString());
                sPressureUnit = dt_choose.Rows[1][0].ToString();
            }
            else
            {
                i_OverPressure = Convert.ToDouble(dt_choose.Rows[1][0].ToString());
                sPressureUnit = dt_choose.Rows[0][0].ToString();
            }
            // Columns added by name only are string-typed, so values, colors and types are stored
            // as text.
            dt.Columns.Add("value");
            dt.Columns.Add("color");
            dt.Columns.Add("type");
            dt.Columns.Add("detail");
            dt.Columns.Add("time");
            dt.Columns.Add("Unit");

            for (int i = 0; i <= dt.Rows.Count - 1; i++)
            {
                // Defaults for points with no reading: empty value, red, type "1", no detail, and
                // time and Unit left null.
                dt.Rows[i]["value"] = "";
                dt.Rows[i]["color"] = "red";
                dt.Rows[i]["type"] = "1";
                dt.Rows[i]["detail"] = "";
                // Linear scan for the first reading whose key equals the map row's first column;
                // the break below ignores later duplicates.
                for (int j = 0; j <= dt_now.Rows.Count - 1; j++)
                    if (dt.Rows[i][0].ToString() == dt_now.Rows[j][0].ToString())
                    {
                        dt.Rows[i]["value"] = dt_now.Rows[j][1].ToString();
                        dt.Rows[i]["type"] = dt_now.Rows[j][4].ToString();
                        dt.Rows[i]["time"] = dt_now.Rows[j][3].ToString();
                        //查询metersetting 添加Unit PortID
                        string MeasureID = dt_now.Rows[j][0].ToString();
                        // One extra query per matched point to fetch its unit and PortID; a
                        // missing metersetting row leaves both empty.
                        DataTable dtUnitAndPort = GetUnitAndPortID(MeasureID, mDB);
                        string sUnit = "";
                        string PortID = "";
                        if (dtUnitAndPort != null && dtUnitAndPort.Rows.Count > 0)
                        {
                            sUnit = dtUnitAndPort.Rows[0]["c_Unit"].ToString().Trim();
                            PortID = dtUnitAndPort.Rows[0]["PortID"].ToString().Trim();
                        }
                        dt.Rows[i]["Unit"] = sUnit;
                        // Reading type "2" and "3" get their own detail labels; every other type
                        // uses the generic reported-data label.
                        if (dt_now.Rows[j][4].ToString() == "2")
                            dt.Rows[i]["detail"] = dt.Rows[i]["measurename"].ToString() + "<br> 越界报警：" + dt_now.Rows[j][3].ToString() + "；" + dt.Rows[i]["value"].ToString();
                        else if (dt_now.Rows[j][4].ToString() == "3")
                            dt.Rows[i]["detail"] = dt.Rows[i]["measurename"].ToString() + "<br> 突变报警：" + dt_now.Rows[j][3].ToString() + "；" + dt.Rows[i]["value"].ToString();
                        else
                            dt.Rows[i]["detail"] = dt.Rows[i]["measurename"].ToString() + "<br> 上报数据：" + dt_now.Rows[j][3].ToString() + "；" + dt.Rows[i]["value"].ToString();
                        // PortID "01": a negative column 2 gives red; otherwise value >= standard
                        // gives green, else blue. With standard 0.28, 0.30 is green and 0.20 is
                        // blue. PortID "02": value >= 1 is green, else red. Any other PortID,
                        // including empty, is green. int.Parse throws on a non-integer column 2.
                        if (PortID == "01")
                            if (int.Parse(dt_now.Rows[j][2].ToString()) >= 0)
                                if (Convert.ToDouble(dt_now.Rows[j][1].ToString()) >= i_OverPressure) dt.Rows[i]["color"] = "green";
                                else dt.Rows[i]["color"] = "blue";
                            else dt.Rows[i]["color"] = "red";
                        else if (PortID == "02")
                            if (Convert.ToDouble(dt_now.Rows[j][1].ToString()) >= 1) dt.Rows[i]["color"] = "green";
                            else dt.Rows[i]["color"] = "red";
                        else dt.Rows[i]["color"] = "green";

                        break;
                    }
            }
            mDB.Close_Connection();
            mDB = null;
            mBusiness = null;

            return dt;
        }

        /// <summary>
        /// Same join as nowcheck but over readings from Get_AP between starttime and endtime. It
        /// adds no time or detail data, and type stays "1" for every row.
        /// </summary>
        private DataTable historycheck()
        {
            DataBase mDB;
            Business mBusiness;
            mDB = new DataBase();

            string mConnStr = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];

            try
            {
                mDB.Create_Connection(mConnStr);
            }
            catch
            {
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            mBusiness = new Business();
            mBusiness.DB = mDB;

            string sql;

            string[] MeasureId = mBusiness.Get_RegionMeasureID(Request["regionid"]);

            DataTable dt = mBusiness.Get_Map(MeasureId);
            // Both request times must be present and parseable, or Parse and ToString throw.
            DataTable dt_now = mBusiness.Get_AP(MeasureId, DateTime.Parse(Request["starttime"].ToString()), DateTime.Parse(Request["endtime"].ToString()));

            sql = "select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'";
            DataTable dt_choose = mDB.Get_Data(sql);
            double i_OverPressure;
            string sPressureUnit;
            if (dt_choose.Rows[0][1].ToString() == "标准压力")
            {
                i_OverPressure = Convert.ToDouble(dt_choose.Rows[0][0].ToString());
                sPressureUnit = dt_choose.Rows[1][0].ToString();
            }
            else
            {
                i_OverPressure = Convert.ToDouble(dt_choose.Rows[1][0].ToString());
                sPressureUnit = dt_choose.Rows[0][0].ToString();
            }
            dt.Columns.Add("value");
            dt.Columns.Add("color");
            dt.Columns.Add("type");
            dt.Columns.Add("detail");

            dt.Columns.Add("Unit");

            for (int i = 0; i <= dt.Rows.Count - 1; i++)
            {
                dt.Rows[i]["value"] = "";
                dt.Rows[i]["color"] = "red";
                dt.Rows[i]["type"] = "1";
                dt.Rows[i]["detail"] = "";
                for (int j = 0; j <= dt_now.Rows.Count - 1; j++)
                    if (dt.Rows[i][0].ToString() == dt_now.Rows[j][0].ToString())
                    {
                        ////添加Unit
                        DataTable dtUnitAndPort = GetUnitAndPortID(dt_now.Rows[j]["MeasureID"].ToString().Trim(), mDB);
                        string sUnit = "";
                        string PortID = "";
                        if (dtUnitAndPort != null && dtUnitAndPort.Rows.Count > 0)
                        {
                            sUnit = dtUnitAndPort.Rows[0]["c_Unit"].ToString().Trim();
                            PortID = dtUnitAndPort.Rows[0]["PortID"].ToString().Trim();
                        }
                        dt.Rows[i]["Unit"] = sUnit;
                        // Rounds to 3 decimals, so 0.28456 is shown as "0.285".
                        dt.Rows[i]["value"] = Math.Round(Convert.ToDouble(dt_now.Rows[j][1].ToString()), 3).ToString();
                        // History thresholds differ from live mode. For "01", value >= standard is
                        // green, > 0 is blue, else red, with no column-2 check. For "02" the green
                        // threshold is 5, so a value of 3 is red here but green in live mode.
                        if (PortID == "01")
                            if (Convert.ToDouble(dt_now.Rows[j][1].ToString()) >= i_OverPressure) dt.Rows[i]["color"] = "green";
                            else if (Convert.ToDouble(dt_now.Rows[j][1].ToString()) > 0) dt.Rows[i]["color"] = "blue";
                            else dt.Rows[i]["color"] = "red";
                        else if (PortID == "02")
                            if (Convert.ToDouble(dt_now.Rows[j][1].ToString()) >= 5) dt.Rows[i]["color"] = "green";

                            else dt.Rows[i]["color"] = "red";
                        else dt.Rows[i]["color"] = "green";

                        break;
                    }
            }
            mDB.Close_Connection();
            mDB = null;
            mBusiness = null;

            return dt;
        }

        /// <summary>
        /// Uses its own connection to fetch the point's alert rows for the given time. Only rows
        /// whose column 4 is "2" or "3" are listed. Returns the full row count, so rows of other
        /// types still make count positive.
        /// </summary>
        private int getalertdetails(string measureid, System.DateTime colldatetime)
        {
            DataBase mDB;
            PressureAlert mAlert;

            string alerttext = "";

            mDB = new DataBase();

            string mConnStr = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];

            try
            {
                mDB.Create_Connection(mConnStr);
            }
            catch
            {
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            mAlert = new PressureAlert();
            mAlert.DB = mDB;

            DataTable dt = mAlert.GetAlertInfo(measureid, colldatetime);
            for (int i = 0; i <= dt.Rows.Count - 1; i++)
                if (dt.Rows[i][4].ToString() == "2") alerttext += "<tr height=18><td> 越界：" + dt.Rows[i][3].ToString() + "；" + dt.Rows[i][1].ToString() + "</td></tr>";
                else if (dt.Rows[i][4].ToString() == "3") alerttext += "<tr height=18><td> 突变：" + dt.Rows[i][3].ToString() + "；" + dt.Rows[i][1].ToString() + "</td></tr>";

            // The block is appended even when no rows are listed, leaving just the header. The id
            // uses the caller's first-column value passed as measureid.
            alertlist.InnerHtml += "<div id='div_alert_" + measureid + "'><table border=0 align=center width=200 cellpadding=0 cellspacing=0 style='font-size:9pt;backgroundColor:infobackground;'><tr height=18><td align=center>报警数据列表</td></tr>" + alerttext + "</table></div>";

            mDB.Close_Connection();
            mDB = null;
            mAlert = null;
            return dt.Rows.Count;
        }

        /// <summary>
        /// Opens a connection, passes the measure id and time to SetAlertOK, and closes the
        /// connection; Page_Load calls it before redrawing.
        /// </summary>
        private void setalertok(string measureid, DateTime time)
        {
            DataBase mDB;
            PressureAlert mAlert;

            mDB = new DataBase();

            string mConnStr = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];

            try
            {
                mDB.Create_Connection(mConnStr);
            }
            catch
            {
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            mAlert = new PressureAlert();
            mAlert.DB = mDB;

            mAlert.SetAlertOK(measureid, time);

            mDB.Close_Connection();
            mDB = null;
            mAlert = null;
        }


        /// <summary>
        /// Returns the first RefreshInterval value as text, or "" when no row exists; createmap
        /// parses it as seconds.
        /// </summary>
        public string Get_RefreshInterval()
        {
            DataBase mDB;
            mDB = new DataBase();
            string mConnStr = System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
            try
            {
                mDB.Create_Connection(mConnStr);
            }
            catch
            {
                Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
                Response.End();
            }
            string sql = "select c_value from app_data_config where c_ename='RefreshInterval'";
            DataTable dt = mDB.Get_Data(sql);
            mDB.Close_Connection();
            if (dt.Rows.Count > 0) return dt.Rows[0][0].ToString();
            else return "";
        }


        #region Web 窗体设计器生成的代码
        /// <summary>
        /// The Load handler must be attached here, before base.OnInit and the Load phase, or
        /// Page_Load would never run.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: 该调用是 ASP.NET Web 窗体设计器所必需的。
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.Load += new System.EventHandler(this.Page_Load);
        }
        #endregion
    }
}
