/*
 * Shows the measurement points held in session as measurelisttbl, with one value each over the
 * requested time range, both as a grid and as chart data passed to page script. createchart reads
 * the values from Business.Get_AP, the pressure unit from app_data_config and the chart maximum
 * from Business.Get_Limits. It then registers script variables whose text is escaped by
 * JsStringEncode. Connection and run failures are logged and end the response.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Error;

namespace DataCheck.analyse
{
	/// <summary>
	/// 此类用于显示所选择测点的相关联的测点
	/// </summary>
	public class RelaMeasures : System.Web.UI.Page
	{
		
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.HtmlControls.HtmlGenericControl s_unit;
		protected System.Web.UI.HtmlControls.HtmlTableCell td_title;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			//加载 AN_relaMeasure.aspx显示效果
			if(!IsPostBack)
			{
				// Both the session list and starttime must be present; otherwise the page ends
				// without output.
				if(Session["measurelisttbl"]==null||Request["starttime"]==null)
				{
					Response.End();
				}
			
				createchart();
			}
		}
	
		//创建DataGrid中的数据
		private void createchart()
		{
			DataBase db=new DataBase();
			Business busi=null;
			string connstr=System.Configuration.ConfigurationSettings.AppSettings["DBConn"];
			try
			{
				db.Create_Connection(connstr);
			}
			catch(Exception e)
			{
				ErrorProcess errp=new ErrorProcess(Server.MapPath("..\\"));
				errp.Add("DataCheck.analyse.RelaMeasure.createchart",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>数据库连接失败，请确认数据库后在使用！</span>");
				Response.End();
			}
			try
			{
				busi=new Business();
				busi.DB=db;
            
				//测点
				DataTable relameasures=((DataTable)Session["measurelisttbl"]).Copy();
				//测点ID列表
				string[] measureids=new string[relameasures.Rows.Count];
				for(int i=0;i<=relameasures.Rows.Count-1;i++)
				{
					measureids[i]=relameasures.Rows[i]["measureid"].ToString();
				}
				DataTable apvalues=busi.Get_AP(measureids,DateTime.Parse(Request["starttime"].ToString()),DateTime.Parse(Request["endtime"].ToString()));

				DataTable Pressure;
				double sp=0;
				string unit="";
				string strsql="select c_value,c_cname from app_data_config where c_ename='StandardPressure' or c_ename='PressureUnit'"; 
				Pressure=db.Get_Data(strsql);
				// The query has no ordering, so the row whose c_cname is 标准压力 is taken as the
				// standard pressure and the other row as the unit.
				if(Pressure.Rows[0][1].ToString()=="标准压力")
				{
					sp=Convert.ToDouble(Pressure.Rows[0][0].ToString());
					unit=Pressure.Rows[1][0].ToString();
				}
				else
				{
					sp=Convert.ToDouble(Pressure.Rows[1][0].ToString());
					unit=Pressure.Rows[0][0].ToString();
				}  
				// Only the first limit is used, as the chart maximum.
				double [] limits=busi.Get_Limits(measureids);
				//创建chart数据			
				string data="";
				string dataInfo="";
				// The column is added to a copy of the session table, so the cached measurelisttbl
				// keeps its shape.
				relameasures.Columns.Add("数值");
				//查询获得的压力值与datagrid数据对调
				for(int i=0;i<=relameasures.Rows.Count-1;i++)
				{
					dataInfo=dataInfo+relameasures.Rows[i]["measurename"].ToString()+",";
					relameasures.Rows[i]["数值"]="--";
					int j;
					// Points are matched by the first column of each table. When none matches, j
					// ends equal to the row count, so the grid shows -- and the chart gets 0.
					for(j=0;j<=apvalues.Rows.Count-1;j++)
					{
						if(relameasures.Rows[i][0].ToString()==apvalues.Rows[j][0].ToString())
						{
							// Values are rounded to three decimals, so 12.34567 shows as 12.346.
							relameasures.Rows[i]["数值"]=Convert.ToString(Math.Round(Convert.ToDouble(apvalues.Rows[j][1].ToString()),3));
							data=data+relameasures.Rows[i]["数值"].ToString()+",";
							break;
						}
					}
					if(j==apvalues.Rows.Count)
					{
						data=data+"0,";
					}
				}
				data=data.TrimEnd(',');
				dataInfo=dataInfo.TrimEnd(',');
				// data and dataInfo are parallel comma-separated lists, with one entry per
				// measurement point in grid order.
				Page.RegisterStartupScript("open","<script language=javascript>var dataStr=\""+JsStringEncode(data)+"\";var dataInfoStr=\""+JsStringEncode(dataInfo)+"\";var min=0;var max="+limits[0].ToString()+"</script>");
				td_title.InnerText="相关测压点 "+Request["starttime"].ToString().Substring(0,Request["starttime"].ToString().Length-6)+"时 -- "+Request["endtime"].ToString().Substring(0,Request["endtime"].ToString().Length-6)+"时平均压力图";
				s_unit.InnerText="("+unit+")";
				relameasures.Columns[0].ColumnName="检测量编号";
				relameasures.Columns[1].ColumnName="检测量名称";
				DataGrid1.DataSource=relameasures;
				DataGrid1.DataBind();
			}
			catch(Exception e)
			{
				ErrorProcess errp=new ErrorProcess(Server.MapPath("..\\"));
				errp.Add("DataCheck.analyse.RelaMeasure.createchart",e.ToString());
				Response.Write("<span style='font-size:9pt;color:red'>运行错误！请与管理员联系！</span>");
				// Response.End raises ThreadAbortException, so the close after the catch is not
				// reached on this path.
				db.Close_Connection();
				Response.End();
			}
			db.Close_Connection();
			db=null;
			busi=null;
		}

		//将文本编码为 JavaScript 字符串内容
		private static string JsStringEncode(string s)
		{
			System.Text.StringBuilder sb=new System.Text.StringBuilder(s.Length);
			foreach(char c in s)
			{
				if(c=='\\'||c=='"'||c=='\''||c=='<'||c=='>'||c=='&'||c<' '||c=='\u2028'||c=='\u2029')
					sb.Append("\\u").Append(((int)c).ToString("x4"));
				else
					sb.Append(c);
			}
			return sb.ToString();
		}

		#region Web 窗体设计器生成的代码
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
			this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void DataGrid1_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			switch (e.Item.ItemType)
			{
				case ListItemType.Header:
					// Header cells get the td_top class and no wrapping.
					for(int i=0;i<=e.Item.Cells.Count-1;i++)
					{
						e.Item.Cells[i].Attributes.Add("class","td_top");
						e.Item.Cells[i].Wrap=false;						
					}
					break;
			}
		}
	}
}
