/*
 * Collects a new measurement point from a form, validates it and saves it through measuredb, then
 * returns to MeasureSetting.aspx. On the first load the ID dropdown is filled from a
 * comma-separated list of IDs. Button1_Click first runs IsInputValid, which builds a measureclass,
 * checks that the ID is not already stored and checks field lengths and coordinate ranges, then
 * leaves the object in Session["newmeasure"]. Button1_Click reads that session object back, so
 * validation has to run first in the same request. Failures are reported through startup alert
 * scripts.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using DataCheck.operdb;
using DataCheck.maintainclass;
 
//添加引用
namespace DataCheck.maintain
{
	/// <summary>
	/// newMeasureSetting 的摘要说明。
	/// </summary>
	public class newMeasureSetting : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label6;
		protected System.Web.UI.WebControls.Label Label5;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Label Label7;
		protected System.Web.UI.WebControls.Label Label8;
		protected System.Web.UI.WebControls.TextBox tbmeaName;
		protected System.Web.UI.WebControls.TextBox tbGroupID;
		protected System.Web.UI.WebControls.TextBox tbAddress;
		protected System.Web.UI.WebControls.TextBox tbEle;
		protected System.Web.UI.WebControls.TextBox tbx;
		protected System.Web.UI.WebControls.TextBox tby;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.WebControls.TextBox tbmeaID;
		protected System.Web.UI.WebControls.Label Label2;
		   /// <summary>
		   /// Set from Session["newmeasure"] inside Button1_Click; as a page field it does not
		   /// survive to the next request.
		   /// </summary>
		   DataCheck.maintainclass.measureclass newmeasure;
		   protected System.Web.UI.WebControls.DropDownList ddpMeasureID;
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 在此处放置用户代码以初始化页面
			if(!this.IsPostBack)
				init(); 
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
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		private void init()
		{//初始化表
			string strSQL="select MeasureID from metersetting";
			// ListMeasureID returns a single string, and splitting it on commas gives one dropdown
			// entry per piece.
			string value=measuredb.ListMeasureID(strSQL);
			ddpMeasureID.DataSource=value.Split(',');
			ddpMeasureID.DataBind();
		} 

		private void Button1_Click(object sender, System.EventArgs e)
		{
			if(IsInputValid())
			{
				// IsInputValid stored the validated object under this key just before it returned
				// true.
				newmeasure=(measureclass)Session["newmeasure"];
				if(measuredb.AddNew(newmeasure))
				{	
					// The new point's ID, its name and its query result are put in session before
					// the redirect, so they are still available after it.
					Session["queMeaID"]=newmeasure.MeasureID;
					Session["queMeaName"]=newmeasure.MeasureName;
					Session["myDataTable"]=measuredb.DisplayQuery(newmeasure.MeasureID,newmeasure.MeasureName);
					Response.Redirect("MeasureSetting.aspx");
				}
				else
					this.RegisterStartupScript("错误","<script>alert('新增数据出错');</script>");
					
			}
			else
				this.RegisterStartupScript("错误","<script>alert('输入数据出错');</script>");
		}
		//判断输入数据是否正确
		private bool IsInputValid()
		{
			measureclass newmeasureclass=new measureclass();
			try
			{
				// SelectedItem is null when the dropdown is empty, so ToString throws and control
				// goes to the catch below.
				newmeasureclass.MeasureID=ddpMeasureID.SelectedItem.ToString();
				newmeasureclass.MeasureName=tbmeaName.Text.Trim().ToString();//检测量名
				newmeasureclass.GroupID=tbGroupID.Text.Trim().ToString();
				newmeasureclass.Address=tbAddress.Text.Trim().ToString();
				// Convert.ToInt32 throws on empty or non-numeric text, which ends in the catch
				// with a generic input error.
				newmeasureclass.GPS_X=Convert.ToInt32(tbx.Text.Trim().ToString());
				newmeasureclass.GPS_Y=Convert.ToInt32(tby.Text.Trim().ToString());
			}
			catch
			{
				this.RegisterStartupScript("错误","<script>alert('输入数据出错');</script>");
				return false;
			}
			// Single quotes in the ID are doubled so the value stays inside the SQL string
			// literal.
			string sqlstr="select Count(*) from measuresetting where measureID ='"
				+(newmeasureclass.MeasureID==null?"":newmeasureclass.MeasureID.Replace("'","''"))+"'";
			// A result of -1 is treated as a read failure, and any other non-zero count as a
			// duplicate ID.
			int Num=measuredb.IsExisted(sqlstr);
			if(Num==-1)
			{
				this.RegisterStartupScript("错误","<script>alert('错误：数据库读取错误');</script>");
				return false;

			}
			if(Num!=0)
			{
				this.RegisterStartupScript("错误","<script>alert('错误：检测量编号已存在');</script>");
				return false;
			}
			// The name is required and may have at most 20 characters. An empty or too long name
			// returns false without an alert of its own, and Button1_Click then registers its
			// generic alert.
			if(newmeasureclass.MeasureName!="")
			{
				if(!CheckData.CheckStringNum(newmeasureclass.MeasureName,"<=",20))
				{
					return false;
				}
			}
			else
				return false;
			// The group ID follows the same rule as the name: it is required and limited to 20
			// characters.
			if(newmeasureclass.GroupID!="")
			{
				if(!CheckData.CheckStringNum(newmeasureclass.GroupID,"<=",20))
				{ 
					return false; 
				}
			}
			else
				return false;
			// The address may be empty; only a non-empty address is limited to 50 characters.
			if(newmeasureclass.Address!="")
			{
				if(!CheckData.CheckStringNum(newmeasureclass.Address,"<=",50))
				{ 
					return false; 
				}
			}

			int gpsx=0;
			try
			{
				// GPS_X already holds an Int32. Narrowing it with ToInt16 throws OverflowException
				// outside -32768..32767, so for example 40000 passes the earlier parse but is
				// rejected here.
				gpsx=Convert.ToInt16(newmeasureclass.GPS_X);
			}
			catch
			{
				this.RegisterStartupScript("错误","<script>alert('错误：GPS坐标X输入不正确');</script>");
				return false;
			}
			int gpsy=0;
			try
			{	
				// Same range check for Y: anything outside -32768..32767 is rejected.
				gpsy=Convert.ToInt16(newmeasureclass.GPS_Y);
			}
			catch
			{
				this.RegisterStartupScript("错误","<script>alert('错误：GPS坐标Y输入不正确');</script>");
				return false;
			}
			

			// This line is reached only when every check passes; a failed attempt leaves any
			// earlier Session["newmeasure"] as it was.
			Session["newmeasure"]=newmeasureclass;
			return true;
		}

		private void Button2_Click(object sender, System.EventArgs e)
		{
			// Clears the cached view key before leaving without saving.
			Session["myDataView"]=null;
			Response.Redirect("MeasureSetting.aspx");
		}
	}
}
