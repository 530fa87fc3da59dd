/*
 * Runs account and module queries through the DataBase in DB, which the caller must open before
 * any call and close afterwards. login.aspx uses IsUser and the alert checks. top.aspx uses
 * GetRightItems and GetAllItems to choose which module links to show.
 */
using System.Data;
using System.Configuration;
using System.Data.SqlClient;

namespace DataCheck
{
	public class UserCheck
	{			
		public DataBase DB;
		public UserCheck()
		{
		}
		//查询当前用户所有有权限的模块项目
		public DataTable GetRightItems(string account)
		{
			string query="select distinct ID from dc_mapping where account=@account order by ID";
			DataTable tbl=DB.Get_Data(query,new SqlParameter("@account",account));
			return tbl;
		}
		//对当前用户合法性进行验证
		public bool IsUser(string account,string pwd)
		{
			string query="select * from dc_userinfo where account=@account and pws=@pwd";
			DataTable tbl=DB.Get_Data(query,new SqlParameter("@account",account),new SqlParameter("@pwd",pwd));
			// Any matching row counts as a valid login, so duplicate user rows still give true.
			if(tbl.Rows.Count==0)
				return false;
			else
				return true;

		}
		//查询所有的模块项目
		public DataTable GetAllItems()
		{
			string query="select id,c_name,i_tag,i_class,i_index from app_module_config where i_class<>0 order by i_class,i_index";
			DataTable tbl=DB.Get_Data(query);
			return tbl;
		}
		//查询当前用户是否具有进行报警确认的权限
		public bool IsAlertCurrent(string account)
		{
			// The module id is read from the AlertModule app setting and appended to the SQL text.
			// If that setting is missing, NullReferenceException is thrown before the query runs.
			string query="select ID from dc_mapping where account=@account"
				+" and id="+ConfigurationSettings.AppSettings["AlertModule"].ToString();
			DataTable tbl=DB.Get_Data(query,new SqlParameter("@account",account));
			if(tbl != null && tbl.Rows.Count>0)
				return true;
			else
				return false;
		}
		//查询当前系统是否使用报警确认
		public bool IsUseAlert()
		{
			// Gives true when the module row with this fixed name has i_tag 1, the same flag
			// top.aspx uses to decide that a module link can be shown.
			string query="select id from app_module_config where c_name='报警确认' and i_tag=1";
			DataTable tbl=DB.Get_Data(query);
			if(tbl.Rows.Count>0)
				return true;
			else
				return false;
		}
	}
}
