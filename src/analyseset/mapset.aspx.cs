/*
 * Renders an editable map of a region's measures and saves their positions. On first load and on
 * every postback, CreateMap reads the region's measures through GetMeasure. For each row index i
 * it builds a list entry list_i in a side window and a map marker set_i, and the stored
 * coordinates decide which of the two is shown. When client script sets hdn_save to "save", SetMap
 * first writes the coordinates posted in hdn_info, and then the map is rebuilt from the database.
 * The regionid request value selects both the measures and the background image.
 */
using System;
using System.Configuration;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DataCheck.analyseset
{
	public class mapset : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_save;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_info;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_maxid;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hdn_listpos;
		protected System.Web.UI.HtmlControls.HtmlGenericControl div_map;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_map;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			//在此处放置用户代码以初始化页面
			

			if(!IsPostBack)
				CreateMap();
			else
			{
				// Saving must come before CreateMap, because CreateMap reloads coordinates from
				// the database and would otherwise show the old positions.
				if(hdn_save.Value == "save")	//保存地图
				{
					// Clearing the flag makes the page render with hdn_save empty, so a later
					// postback only rebuilds unless the client sets "save" again.
					hdn_save.Value = "";
					SetMap();
					CreateMap();
				}
				else						//生成地图
				{
					CreateMap();
				}
	

			}
			
			
			//地图背景的获取
			try
			{
				// Any exception in this block, such as a missing regionid making Trim throw or a
				// failed connection, falls through to the catch, which uses shmap.gif as the
				// background.
				DataBase db = new DataBase();	
				db.Create_Connection(System.Configuration.ConfigurationSettings.AppSettings["DBConn"]);
				Business BLL = new Business();
				BLL.DB = db;
				string MapSrc = BLL.GetMapSrc(Request["regionid"].Trim());
				db.Close_Connection();
				td_map.Attributes["background"] = "../image/" + MapSrc;
			}
			catch{td_map.Attributes["background"] = "../image/shmap.gif";}

		}


		/// <summary>
		/// Rebuilds all generated markup inside div_map from scratch, which is why InnerHtml is
		/// cleared first.
		/// </summary>
		private void CreateMap()
		{
			int i,len;
			System.Data.DataTable dt = new DataTable() ;

			div_map.InnerHtml = "";
	
			//获取检测量
			dt = GetMeasure();
			// Response.End stops the request, so a null or empty table never reaches the row loop
			// below.
			if(dt == null)
			{
				Response.Write("<span style='color:red;font-size:9pt;'>没有检测量！</span>");
				Response.End();
			}
			else
			{
				if(dt.Rows.Count == 0)
				{
					Response.Write("<span style='color:red;font-size:9pt;'>没有检测量！</span>");
					Response.End();

				}
			}

			// Holds the highest row index used in the list_ and set_ ids; for example, 3 measures
			// give "2".
			hdn_maxid.Value = (dt.Rows.Count - 1).ToString();
			
			//定义
			HtmlGenericControl div = null;

			//定义右方框架 div_window
			HtmlGenericControl div_window = new HtmlGenericControl("div");
			div_window.Attributes.Add("id","div_window");
			div_window.Style.Add("Z-INDEX","100");
			div_window.Style.Add("POSITION","relative");
			div_window.Style.Add("left","0px");
			div_window.Style.Add("top","0px");
			div_window.Style.Add("WIDTH","95px");
			div_window.Style.Add("height","252px");
			div_window.Style.Add("background-image","url(../image/window.gif)");

				//创建控制按钮区 div_btn
				HtmlGenericControl div_btn = new HtmlGenericControl("div");
				div_btn.Attributes.Add("id","div_btn");
				div_btn.Style.Add("POSITION","relative");
				div_btn.Style.Add("left","0px");
				div_btn.Style.Add("top","0px");
				div_btn.Style.Add("WIDTH","95px");
				div_btn.Style.Add("height","25px");
				div_btn.InnerHtml = "<input type=button onclick='save()' class='Button60' value='保存' style='position:relative;left:2px;top:-1px'>";
				// The save button and the move image call client-side functions that are not
				// defined in this class.
				div_btn.InnerHtml +="<img id='img_move' src='../image/move.gif' style='position:relative;left:5px;top:0px;width:25px;height:25px' onmousedown='moveliststart()' onmousemove='movelist()' onmouseup='moveliststop()'>";//拖动按钮来拖动整个框体
				div_window.Controls.Add(div_btn);   //将div_btn 加入到 div_window中
				//创建控制按钮区  end


				//创建列表区 div_list
				HtmlGenericControl div_list = new HtmlGenericControl("div");
				div_list.Attributes.Add("id","div_list");
				div_list.Attributes.Add("align","left");
				div_list.Attributes.Add("ms_positioning","FlowLayout");
				div_list.Style.Add("OVERFLOW-Y","auto");
				div_list.Style.Add("LEFT","8px");
				div_list.Style.Add("WIDTH","70px");
				div_list.Style.Add("POSITION","relative");
				div_list.Style.Add("TOP","7px");
				div_list.Style.Add("HEIGHT","200px");
				div_list.Style.Add("BACKGROUND-COLOR","transparent");
				div_list.Style.Add("border","0px");

				div_window.Controls.Add(div_list);  //将div_list 加入到 div_window 中
				//创建列表区  end


			div_map.Controls.Add(div_window); //将 div_window 加入到 div_map 中
			//div_window  end



			//在列表区添加元素 div_item
			for(i=0;i<=dt.Rows.Count-1;i++)
			{
				// List entries and map markers share the row index i and the same nodeselect
				// argument, which pairs list_i with set_i.
				div = new HtmlGenericControl("div");
				div.Attributes.Add("id","list_" + i.ToString());
				div.Attributes.Add("onmousemove","nodemove()");
				div.Attributes.Add("onmousedown","nodeselect('"+i.ToString()+"')");
				div.Attributes.Add("onmouseup","nodestop()");

				div.Attributes.Add("class","maplist");
				div.InnerHtml  = Server.HtmlEncode(dt.Rows[i]["measurename"].ToString());  
				 
				div_list.Controls.Add(div); //将div加入到div_list中


				//开始创建地图上的点
				//创建切点分开 --> div_item(点)与div_name(点上的标签)
				if(int.Parse(dt.Rows[i]["GPS_X"].ToString()) == 0 && int.Parse(dt.Rows[i]["GPS_Y"].ToString()) == 0)
				{
					// Both coordinates at zero mean the measure is unplaced: its list entry stays
					// visible and its marker is emitted with display none. The int.Parse calls
					// above require GPS_X and GPS_Y to be integer text or they throw.
					div.Style.Add("display","inline");  //点在列表上显示

					div = new HtmlGenericControl("div");
					div.Attributes.Add("id","set_" + i.ToString());
					// The index attribute carries the database measureid, while the element id
					// carries only the row position.
					div.Attributes.Add("index",dt.Rows[i]["measureid"].ToString());
					div.Attributes.Add("onmousemove","nodemove()");
					div.Attributes.Add("onmousedown","nodeselect('"+i.ToString()+"')");
					div.Attributes.Add("onmouseup","nodestop()");

					// The CSS class follows display width: 10 or less gives mapset, 11 to 14 gives
					// mapset2, and more gives mapset3. For example, "ab" plus two CJK characters
					// measures 2+2*2=6 and gets mapset.
					len = getlength(dt.Rows[i]["measurename"].ToString());
					if(len <= 10)div.Attributes.Add("class","mapset"); else
					if(len <= 14)div.Attributes.Add("class","mapset2"); //根据字符串长度来决定点所用的css样式，
					else div.Attributes.Add("class","mapset3");
				
			
					div.Attributes.Add("ms_positioning","GridLayout");
					div.InnerHtml  = "<img style='position:relative;left:6px;top:4px' border='0' src='../image/point_red.gif' width='9' height='9'><span style='position:relative;left:10px;top:4px'>" + Server.HtmlEncode(dt.Rows[i]["measurename"].ToString()) + "</span>"; 
		
					// Stored coordinates are used directly as pixel offsets for left and top.
					div.Style.Add("left",dt.Rows[i]["GPS_X"].ToString() + "px");
					div.Style.Add("top",dt.Rows[i]["GPS_Y"].ToString() + "px");
					div.Style.Add("display","none");
					div.Style.Add("z-index","99");

					div_map.Controls.Add(div);   //将div 加入到 div_map中
				}
				else
				{
					// For a placed measure the roles swap: the list entry is hidden and the marker
					// is shown at its stored position.
					div.Style.Add("display","none");

					div = new HtmlGenericControl("div");
					div.Attributes.Add("id","set_" + i.ToString());
					div.Attributes.Add("index",dt.Rows[i]["measureid"].ToString());
					div.Attributes.Add("onmousemove","nodemove()");
					div.Attributes.Add("onmousedown","nodeselect('"+i.ToString()+"')");
					div.Attributes.Add("onmouseup","nodestop()");

					len = getlength(dt.Rows[i]["measurename"].ToString());
					if(len <= 10)div.Attributes.Add("class","mapset"); else
					if(len <= 14)div.Attributes.Add("class","mapset2");
					else div.Attributes.Add("class","mapset3");

					div.Attributes.Add("ms_positioning","GridLayout");
					div.Style.Add("left",dt.Rows[i]["GPS_X"].ToString() + "px");
					div.Style.Add("top",dt.Rows[i]["GPS_Y"].ToString() + "px");
					div.Style.Add("z-index","99");
					
					div.InnerHtml = "<img style='position:relative;left:6px;top:4px' border='0' src='../image/point_red.gif' width='9' height='9'><span style='position:relative;left:10px;top:4px'>" + Server.HtmlEncode(dt.Rows[i]["measurename"].ToString()) + "</span>"; ; 
					div.Style.Add("display","inline");
					div_map.Controls.Add(div);   //将div 加入到 div_map中
				}
				//创建切点分开 --> div_item(点)与div_name  end

			}
		}




		/// <summary>
		/// Returns the map rows for the measures of the requested region. CreateMap expects the
		/// columns measurename, GPS_X, GPS_Y and measureid. A failed connection writes a message
		/// and ends the response.
		/// </summary>
		private System.Data.DataTable GetMeasure()
		{
			DataBase db = new DataBase();	
	
			string ConnStr = ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(ConnStr);
			}
			catch
			{
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}

			Business BLL = new Business();
			BLL.DB = db;

			
			// The region's measure ids are looked up first and then passed to Get_Map to fetch
			// their map rows.
			string[] measureids = BLL.Get_RegionMeasureID(Request["regionid"]);


			DataTable dt = BLL.Get_Map(measureids);
			
			db.Close_Connection();
			db = null;
			BLL = null;

			return dt ;
	
		}
		

		/// <summary>
		/// Persists the positions posted from the client in hdn_info and registers a success alert
		/// once every entry has been written.
		/// </summary>
		private void SetMap()
		{
			DataBase db = new DataBase();	
			
			string ConnStr = ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(ConnStr);
			}
			catch
			{
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}

			Business BLL = new Business();
			BLL.DB = db;

			System.Data.DataTable dt = (System.Data.DataTable)Session["MS_maptbl"];
			string[] rows;
			string[] tempstr;
			int i;


			string info = hdn_info.Value;    //list_0,253,158;set_0,323,119;list_1,269,159;set_1,0,0;list_2,253,175;set_2,323,119; ~~~ //例子
			// Each entry is id,x,y. The trailing semicolon is trimmed so Split yields no empty
			// last entry; an empty hdn_info still yields one empty entry, whose missing fields
			// throw.
			rows = info.TrimEnd(';').Split(';');

			try
			{
				for(i=0;i<=rows.Length-1;i++)
				{
					 tempstr = rows[i].Split(',');
					 // The element id string is passed through as posted, and x and y must parse
					 // as integers.
					 BLL.Set_Measuremap(tempstr[0],int.Parse(tempstr[1]),int.Parse(tempstr[2]));
				}
	
				this.Page.RegisterStartupScript("alert","<script language=javascript>alert('保存成功！');</script>");
			}
			finally
			{
				// The connection closes even when parsing or a Set_Measuremap call throws partway,
				// though entries already written are kept.
				db.Close_Connection();
			}
			db = null;
			BLL = null;

		}


		/// <summary>
		/// Returns a display width that counts each character with a code above 255 as 2 and all
		/// others as 1; for example, "A1" plus one CJK character gives 4.
		/// </summary>
		public int getlength(string str)
		{
			int i,length;
			int v;
			char[] ch = str.ToCharArray();
			length = 0;
			
			for(i=0;i<=ch.Length-1;i++)
			{
				v = ch[i];
				if(v > 255 || v < 0)length += 2; else length ++;
			}

			return length;
		}



		#region Web 窗体设计器生成的代码
		/// <summary>
		/// InitializeComponent runs before base.OnInit so that Page_Load is attached to Load before
		/// the page lifecycle reaches it.
		/// </summary>
		override protected void OnInit(EventArgs e)
        {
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
