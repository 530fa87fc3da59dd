/*
 * Holds input checks and value-holder types. CheckData offers two static tests, one for hex text
 * and one comparing a string's length with a limit. CommClass and the structs structmeter and
 * structComm only store values behind get/set properties, with no checks. CommClass starts with
 * empty strings and zeros, while the structs have no constructor and so start with null strings,
 * zero numbers and false.
 */
using System;
using System.Data.SqlClient;

namespace DataCheck.operdb
{
	/// <summary>
	/// CheckData 的摘要说明。
	/// </summary>
	public class CheckData
	{
		public CheckData()
		{
		}
		/// <summary>
		/// Odd-length input gets a leading 0 so it splits into two-character pairs, and each pair
		/// is tested as a %XX escape with Uri.IsHexEncoding. For example, "ABC" becomes "0ABC" and
		/// is checked as "%0A" and "%BC". An empty string skips the loop and returns true, while
		/// null throws on Length.
		/// </summary>
		public static bool CheckHex(string str)//检测输入的值是否为16进制的值
		{
			string test="";
			if(str.Length%2!=0)
				str="0"+str;
			for(int i =0;i<str.Length;i+=2)
			{ test="%"+str.Substring(i,2);
				if(!Uri.IsHexEncoding(test,0))
					return false;
			}
			return true;
		}

		//验证数据的字符长度
		public static bool CheckStringNum(string str,string oper,int num)
		{
			// Compares str.Length with num using the operator named by oper. For example, a
			// 21-character string with "<=" and 20 gives false. Any other operator string, such as
			// "!=", returns false, and a null str throws on Length.
			switch(oper)
			{
				case "=":
					if(str.Length==num)
						return true;
					break;
				case "<":
					if(str.Length<num)
						return true;
					break;
				case "<=":
					if(str.Length<=num)
						return true;
					break;
				case ">":
					if(str.Length>num)
						return true;
					break;
				case ">=":
					if(str.Length>=num)
						return true;
					break;
				default:
					return false;
			}
			// Reached when the chosen comparison failed.
			return false;
		}
	}
	public class CommClass
	{
		//ComName,
		private string _CommName;
		//TelNo
		private string _MobileNo;
		//ComPort
		private string _ComPortID;
		//Baud
		private double _CommSpeed;
		//DataRefresh
		private double _ReceiveCycle;
		//NoteInfo
		private string _Note;
		/// <summary>
		/// Every field gets an explicit default, so the string properties return "" rather than
		/// null until they are set.
		/// </summary>
		public CommClass()
		{
			this._CommName="";
			this._CommSpeed=0;
			this._ComPortID="";
			this._MobileNo="";
			this._Note="";
			this._ReceiveCycle=0;
		}
		public string CommName
		{
			get
			{
				return _CommName;
			}
			set
			{
				_CommName=value;
			}
		}
		public string MobileNo
		{
			get
			{
				return _MobileNo;
			}
			set
			{
				_MobileNo=value;
			}
		}
		public string ComPortID
		{
			get
			{
				return _ComPortID;
			}
			set
			{
				_ComPortID=value;
			}
		}
		/// <summary>
		/// This is double here but decimal in structComm, so copying between the two needs an
		/// explicit cast.
		/// </summary>
		public double CommSpeed
		{
			get
			{
				return _CommSpeed;
			}
			set
			{
				_CommSpeed=value;
			}
		}
		public double ReceiveCycle
		{
			get
			{
				return _ReceiveCycle;
			}
			set
			{
				_ReceiveCycle=value;
			}
		}
		public string Note
		{
			get
			{
				return _Note;
			}
			set
			{
				_Note=value;
			}
		}
	}
	/// <summary>
	/// As a value type it is copied on assignment, so changing a property on a copy leaves the
	/// original unchanged.
	/// </summary>
	public struct structmeter
	{
		private string _MeasureID;
		private string _MeasureName;
		private string _C_Unit;
		private decimal _N_Range;
		private decimal _N_Elevation;
		private decimal _N_Precision;
		private decimal _N_Decimal;
		private decimal _N_Scale;
		private decimal _N_Offset;
		private decimal _N_Max;
		private decimal _N_Min;
		private decimal _N_Ratio;
		private string _Note;
		private int _I_Type;
		private int _I_Open;
		public int I_Type
		{
			get
			{
				return _I_Type;
			}
			set
			{
				_I_Type=value;
			}
		}
		public int I_Open
		{
			get
			{
				return _I_Open;
			}
			set
			{
				_I_Open=value;
			}
		}

		public string MeasureID
		{
			get
			{
				return _MeasureID;
			}
			set
			{
				_MeasureID=value;
			}
		}
		public string MeasureName
		{
			get
			{
				return _MeasureName;
			}
			set
			{
				_MeasureName=value;
			}
		}
		public string C_Unit
		{
			get
			{
				return _C_Unit;
			}
			set
			{
				_C_Unit=value;
			}
		}
		public string Note
		{
			get
			{
				return _Note;
			}
			set
			{
				_Note=value;
			}
		}
		
		public decimal N_Range
		{
			get
			{
				return _N_Range;
			}
			set
			{
				_N_Range=value;
			}
		}
		public decimal N_Elevation
		{
			get
			{
				return _N_Elevation;
			}
			set
			{
				_N_Elevation=value;
			}
		}
		public decimal N_Precision
		{
			get
			{
				return _N_Precision;
			}
			set
			{
				_N_Precision=value;
			}
		}
		public decimal N_Decimal
		{
			get
			{
				return _N_Decimal;
			}
			set
			{
				_N_Decimal=value;
			}
		}
		public decimal N_Scale
		{
			get
			{
				return _N_Scale;
			}
			set
			{
				_N_Scale=value;
			}
		}
		public decimal N_Offset
		{
			get
			{
				return _N_Offset;
			}
			set
			{
				_N_Offset=value;
			}
		}
		public decimal N_Max
		{
			get
			{
				return _N_Max;
			}
			set
			{
				_N_Max=value;
			}
		}
		public decimal N_Min
		{
			get
			{
				return _N_Min;
			}
			set
			{
				_N_Min=value;
			}
		}
		public decimal N_Ratio
		{
			get
			{
				return _N_Ratio;
			}
			set
			{
				_N_Ratio=value;
			}
		}
		
	}
	/// <summary>
	/// Also a value type copied on assignment; unlike CommClass, its strings start null, and
	/// IsSaved starts false.
	/// </summary>
	public struct structComm
	{
		//ComName,
		private string _CommName;
		//TelNo或者IP
		private string _MobileNo;
		//ComPort
		private string _ComPortID;
		//Baud
		private decimal _CommSpeed;
		//DataRefresh
		private decimal _ReceiveCycle;
		//NoteInfo
		private string _Note;
		//IsSaved
		private bool _IsSaved;
		//CommID
		private string _CommID;

		public string CommName
		{
			get
			{
				return _CommName;
			}
			set
			{
				_CommName=value;
			}
		}
		public string MobileNo
		{
			get
			{
				return _MobileNo;
			}
			set
			{
				_MobileNo=value;
			}
		}
		public string ComPortID
		{
			get
			{
				return _ComPortID;
			}
			set
			{
				_ComPortID=value;
			}
		}
		public decimal CommSpeed
		{
			get
			{
				return _CommSpeed;
			}
			set
			{
				_CommSpeed=value;
			}
		}
		public decimal ReceiveCycle
		{
			get
			{
				return _ReceiveCycle;
			}
			set
			{
				_ReceiveCycle=value;
			}
		}
		public string Note
		{
			get
			{
				return _Note;
			}
			set
			{
				_Note=value;
			}
		}
		public bool IsSaved
		{
			get
			{
				return _IsSaved;
			}
			set
			{
				_IsSaved=value;
			}
		}
		public string CommID
		{
			get
			{
				return _CommID;
			}
			set
			{
				_CommID=value;
			}
		}
	}
}
