/*
 * Plain data holders with public fields: measureclass for a measurement point, mtclass for a login
 * user's name, account and password, and mtrightclass pairing a right ID with an account. The
 * constructors only copy their arguments; the parameterless ones leave strings null and numbers
 * zero.
 */
using System;

namespace DataCheck.maintainclass
{
	public class measureclass
	{
		public string MeasureID;
		public string MeasureName;
		public string GroupID;
		public string Address;
		public decimal Elevation;
		public Int32 GPS_X;
		public Int32 GPS_Y;
		public measureclass()
		{
		}
		public measureclass(string MeasureID,string MeasureName,string GroupID,string Address,decimal Elevation,Int32 GPS_X,Int32 GPS_Y)
		{
			this.MeasureID=MeasureID;
			this.MeasureName=MeasureName;
			this.GroupID=GroupID;
			this.Address=Address;
			this.Elevation=Elevation;
			this.GPS_X=GPS_X;
			this.GPS_Y=GPS_Y;
		}
		
	}
	public class mtclass
	{
		public string username;
		public string account;
		public string pws;
		public mtclass()
		{}
		public mtclass(string username,string account,string pws)
		{
			this.username=username;
			this.account=account;
			this.pws=pws;
		}
	}
	public class mtrightclass
	{
		public int ID;
		public string Account;
		public mtrightclass()
		{
		}
		public mtrightclass(int ID,string Account)
		{
			this.ID=ID;
			this.Account=Account;
		}
	}
}
