/*
 * Switches between a single-day query, using the calendar inside tbl_1, and a month query, using
 * the year and month lists inside tbl_2, then opens ../analyse/collectstat.aspx with type and
 * date. The selected index of DropDownList1 decides both which table is visible and which
 * parameters the button sends.
 */
namespace DataCheck.left
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class left_CS : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_1;
		protected System.Web.UI.WebControls.DropDownList DropDownList2;
		protected System.Web.UI.WebControls.DropDownList Dropdownlist3;
		protected System.Web.UI.HtmlControls.HtmlTable tbl_2;
		protected System.Web.UI.WebControls.Button Button1;
		protected Controls.Custom.WebCalendar WebCalendar1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!this.IsPostBack)
			{
				DropDownList1.SelectedIndex=0;
				tbl_1.Visible=true;
				tbl_2.Visible=false;
				initlist();
				WebCalendar1.Value=System.DateTime.Today.Date.ToString().Split(' ')[0];
			}
		}

		private void initlist()
		{
			//年
			for(int i=1;i<=20;i++)
				DropDownList2.Items.Insert(i-1,(System.DateTime.Today.AddYears(1-i)).Year.ToString());
			//月
			for(int i=1;i<=12;i++)
			{
				// Months 1 to 12 are added in order, and the current month is preselected.
				Dropdownlist3.Items.Insert(i-1,i.ToString());
				if(i==System.DateTime.Today.Month)
					Dropdownlist3.SelectedIndex=i-1;
			}
			
			DropDownList2.DataBind();
			Dropdownlist3.DataBind();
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
			this.DropDownList1.SelectedIndexChanged += new System.EventHandler(this.DropDownList1_SelectedIndexChanged);
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private bool checkdatetime(string time)
		{
			bool result=false;
			try
			{
				DateTime dt=DateTime.Parse(time);
				result=true;
			}
			catch
			{
				result=false;
			}
			return result;
		}

		/// <summary>
		/// Index 0 shows the day table and index 1 the month table; any other index leaves
		/// visibility unchanged.
		/// </summary>
		private void DropDownList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			switch(DropDownList1.SelectedIndex)
			{
				case 0:
					tbl_1.Visible=true;
					tbl_2.Visible=false;
					break;
				case 1:
					tbl_1.Visible=false;
					tbl_2.Visible=true;
					break;
				default:
					break;
			}
		}

		private void Button1_Click(object sender, System.EventArgs e)
		{
			// The calendar is checked in both modes, including month mode, where its value is not
			// sent.
			string time=WebCalendar1.Value.ToString()+" 00:00:00";
			if(!checkdatetime(time))
				this.Page.RegisterStartupScript("err","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">日期输入有误，请重新输入！......</span>');</script>");
			else
			{
				string parameter="";
				switch(DropDownList1.SelectedIndex)
				{
					case 0:
						parameter="type=0";
						parameter+="&date="+WebCalendar1.Value.ToString();
						break;
					case 1:
						parameter="type=1";
						// Month mode sends the first day of the chosen month without zero padding,
						// so month 3 ends the value with "-3-1".
						parameter+="&date="+DropDownList2.SelectedItem.Value.ToString()+"-"+Dropdownlist3.SelectedItem.Value.ToString()+"-1";
						break;
					// With any other index, parameter stays empty and only time is sent.
					default:
						break;
				}

				this.Page.RegisterStartupScript("open","<script language=javascript>window.parent.parent.main.document.write('<span style=\"color:red;font-size:9pt;\">正在获取数据，请稍等！......</span>');window.open('../analyse/collectstat.aspx?"+parameter+"&time="+DateTime.Now.ToString()+"','main');</script>");	
			}
		}
	}
}
