/*
 * Holds one communication host's settings as public fields; the second constructor takes all
 * values as text and converts speed and cycle to decimal.
 */
using System;

namespace DataCheck.setingclass
{
	/// <summary>
	/// commsetclass 的摘要说明。
	/// </summary>
	public class commsetclass
	{
		public string CommID;
		public string CommName;
		public string MobileNo;
		public string COMPortID;
		public decimal CommSpeed;
		public decimal ReceiveCycle;
		public string Note;

		public commsetclass()
		{
		}

		public commsetclass(string CommID, string CommName, string MobileNo, 
			string COMPortID, string CommSpeed, string ReceiveCycle, string Note)
		{
			this.CommID = CommID;
			this.CommName = CommName;
			this.MobileNo= MobileNo;
			this.COMPortID= COMPortID;
			// Convert.ToDecimal turns null into 0 and throws FormatException on text such as
			// "abc"; "9600" gives 9600.
			this.CommSpeed = Convert.ToDecimal(CommSpeed);
			this.ReceiveCycle = Convert.ToDecimal(ReceiveCycle);
			this.Note = Note;
		}
	}
}
