/*
 * Holds configuration records as three mutable value types, each keeping its data in private
 * fields behind plain get/set properties that neither validate nor convert, so whatever a caller
 * assigns is read back unchanged. Because these are structs, assigning one to another variable or
 * passing it by value copies every field, and a change made through the copy does not reach the
 * original. A default instance has null strings, zero numbers and false flags until a caller sets
 * them.
 */
namespace DataCheck.config_system
{
	using System;

	/// <summary>
	/// Numeric settings here use decimal, so a value such as 0.1 assigned to N_Scale is read back
	/// exactly, without the binary rounding a double would add.
	/// </summary>
	public struct struct_Meter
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
		/// <summary>
		/// I_Type and I_Open accept any integer, including negatives; no range is enforced here.
		/// </summary>
		private int _I_Type;
		private int _I_Open;
		/// <summary>
		/// InstallDate, SendLimit and SendChange are raw strings; nothing here parses them as dates
		/// or numbers, so any text a caller stores is returned as is.
		/// </summary>
		private string _InstallDate;
		private string _SendLimit;
		private string _SendChange;

		public string InstallDate
		{
			get{return _InstallDate;}
			set{_InstallDate=value;}
		}
		public int I_Type
		{
			get{return _I_Type;}
			set{_I_Type=value;}
		}
		public int I_Open
		{
			get{return _I_Open;}
			set{_I_Open=value;}
		}
		public string MeasureID
		{
			get{return _MeasureID;}
			set{_MeasureID=value;}
		}
		public string MeasureName
		{
			get{return _MeasureName;}
			set{_MeasureName=value;}
		}
		public string C_Unit
		{
			get{return _C_Unit;}
			set{_C_Unit=value;}
		}
		public string Note
		{
			get{return _Note;}
			set{_Note=value;}
		}
		public decimal N_Range
		{
			get{return _N_Range;}
			set{_N_Range=value;}
		}
		public decimal N_Elevation
		{
			get{return _N_Elevation;}
			set{_N_Elevation=value;}
		}
		public decimal N_Precision
		{
			get{return _N_Precision;}
			set{_N_Precision=value;}
		}
		public decimal N_Decimal
		{
			get{return _N_Decimal;}
			set{_N_Decimal=value;}
		}
		public decimal N_Scale
		{
			get{return _N_Scale;}
			set{_N_Scale=value;}
		}
		public decimal N_Offset
		{
			get{return _N_Offset;}
			set{_N_Offset=value;}
		}
		public decimal N_Max
		{
			get{return _N_Max;}
			set{_N_Max=value;}
		}
		public decimal N_Min
		{
			get{return _N_Min;}
			set{_N_Min=value;}
		}
		public decimal N_Ratio
		{
			get{return _N_Ratio;}
			set{_N_Ratio=value;}
		}
		public string SendLimit
		{
			get{return _SendLimit;}
			set{_SendLimit=value;}
		}
		public string SendChange
		{
			get{return _SendChange;}
			set{_SendChange=value;}
		}
	}

	/// <summary>
	/// APN, Dns1, Dns2 and IP are public fields with no property wrapper, so reflection with
	/// GetProperties or property-based data binding will not see them, unlike the other members of
	/// this struct.
	/// </summary>
	public struct struct_Comm
	{
		private string _CommName;
		private string _MobileNo;
		private string _ComPortID;
		/// <summary>
		/// CommSpeed and ReceiveCycle are decimal while the cycle members of struct_Term are int;
		/// moving a value from here to there needs an explicit cast, which drops any fractional
		/// part.
		/// </summary>
		private decimal _CommSpeed;
		private decimal _ReceiveCycle;
		private string _Note;
		private string _CommID;
		private int _TransType;
		public string APN;
		public string Dns1;
		public string Dns2;
		public string IP;

		public int TransType
		{
			get{return _TransType;}
			set{_TransType=value;}
		}
		public string CommName
		{
			get{return _CommName;}
			set{_CommName=value;}
		}
		public string MobileNo
		{
			get{return _MobileNo;}
			set{_MobileNo=value;}
		}
		public string ComPortID
		{
			get{return _ComPortID;}
			set{_ComPortID=value;}
		}
		public decimal CommSpeed
		{
			get{return _CommSpeed;}
			set{_CommSpeed=value;}
		}
		public decimal ReceiveCycle
		{
			get{return _ReceiveCycle;}
			set{_ReceiveCycle=value;}
		}
		public string Note
		{
			get{return _Note;}
			set{_Note=value;}
		}
		public string CommID
		{
			get{return _CommID;}
			set{_CommID=value;}
		}
	}

	/// <summary>
	/// The largest of the three records at 34 fields, all copied on every by-value assignment or
	/// call.
	/// </summary>
	public struct struct_Term
	{
		private string _TermID;
		private string _TermName;
		private string _Type;
		private string _Manu;
		private string _InstallDate;
		private string _InstallLoca;
		private string _InstallAddr;
		private int _Anol;
		private int _Digi;
		private decimal _VoltAlert;
		private decimal _VoltClose;
		/// <summary>
		/// Cycle values are plain ints with no lower bound; zero or negative values are stored as
		/// given.
		/// </summary>
		private int _CollCycle;
		private int _SendCycle;
		private int _SaveCycle;
		private string _Note;
		private string _MobileNo;
		private string _ServiceCentre;
		/// <summary>
		/// CommID and CommID_1 are two independent strings; nothing in this struct ties either one
		/// to a struct_Comm.CommID.
		/// </summary>
		private string _CommID;
		private string _CommID_1;
		private bool _IsOpen;
		private bool _IsSendA;
		private bool _IsSendCA;
		/// <summary>
		/// OpenTime_1 to _5 and OpenDuration_1 to _5 are five fixed numbered slots kept as unparsed
		/// strings; a slot the caller never sets stays null.
		/// </summary>
		private string _OpenTime_1;
		private string _OpenTime_2;
		private string _OpenTime_3;
		private string _OpenTime_4;
		private string _OpenTime_5;
		private string _OpenDuration_1;
		private string _OpenDuration_2;
		private string _OpenDuration_3;
		private string _OpenDuration_4;
		private string _OpenDuration_5;
		/// <summary>
		/// transtype and regionid are the only members exposed under lowercase property names, so
		/// code that looks them up or binds them by name must use that exact case.
		/// </summary>
		private int _transtype;
		private int _regionid;

		public int transtype
		{
			get{return _transtype;}
			set{_transtype=value;}
		}
		public int regionid
		{
			get{return _regionid;}
			set{_regionid=value;}
		}
		public string TermID
		{
			get{return _TermID;}
			set{_TermID=value;}
		}
		public string TermName
		{
			get{return _TermName;}
			set{_TermName=value;}
		}
		public string Type
		{
			get{return _Type;}
			set{_Type=value;}
		}
		public string Manu
		{
			get{return _Manu;}
			set{_Manu=value;}
		}
		public string InstallDate
		{
			get{return _InstallDate;}
			set{_InstallDate=value;}
		}
		public string InstallLoca
		{
			get{return _InstallLoca;}
			set{_InstallLoca=value;}
		}
		public string InstallAddr
		{
			get{return _InstallAddr;}
			set{_InstallAddr=value;}
		}
		public int Anol
		{
			get{return _Anol;}
			set{_Anol=value;}
		}
		public int Digi
		{
			get{return _Digi;}
			set{_Digi=value;}
		}
		public decimal VoltAlert
		{
			get{return _VoltAlert;}
			set{_VoltAlert=value;}
		}
		public decimal VoltClose
		{
			get{return _VoltClose;}
			set{_VoltClose=value;}
		}
		public int CollCycle
		{
			get{return _CollCycle;}
			set{_CollCycle=value;}
		}
		public int SendCycle
		{
			get{return _SendCycle;}
			set{_SendCycle=value;}
		}
		public int SaveCycle
		{
			get{return _SaveCycle;}
			set{_SaveCycle=value;}
		}
		public string Note
		{
			get{return _Note;}
			set{_Note=value;}
		}
		public string MobileNo
		{
			get{return _MobileNo;}
			set{_MobileNo=value;}
		}
		public string ServiceCentre
		{
			get{return _ServiceCentre;}
			set{_ServiceCentre=value;}
		}
		public string CommID
		{
			get{return _CommID;}
			set{_CommID=value;}
		}
		public string CommID_1
		{
			get{return _CommID_1;}
			set{_CommID_1=value;}
		}
		public bool IsOpen
		{
			get{return _IsOpen;}
			set{_IsOpen=value;}
		}
		public bool IsSendA
		{
			get{return _IsSendA;}
			set{_IsSendA=value;}
		}
		public bool IsSendCA
		{
			get{return _IsSendCA;}
			set{_IsSendCA=value;}
		}
		public string OpenTime_1
		{
			get{return _OpenTime_1;}
			set{_OpenTime_1=value;}
		}
		public string OpenTime_2
		{
			get{return _OpenTime_2;}
			set{_OpenTime_2=value;}
		}
		public string OpenTime_3
		{
			get{return _OpenTime_3;}
			set{_OpenTime_3=value;}
		}
		public string OpenTime_4
		{
			get{return _OpenTime_4;}
			set{_OpenTime_4=value;}
		}
		public string OpenTime_5
		{
			get{return _OpenTime_5;}
			set{_OpenTime_5=value;}
		}
		public string OpenDuration_1
		{
			get{return _OpenDuration_1;}
			set{_OpenDuration_1=value;}
		}
		public string OpenDuration_2
		{
			get{return _OpenDuration_2;}
			set{_OpenDuration_2=value;}
		}
		public string OpenDuration_3
		{
			get{return _OpenDuration_3;}
			set{_OpenDuration_3=value;}
		}
		public string OpenDuration_4
		{
			get{return _OpenDuration_4;}
			set{_OpenDuration_4=value;}
		}
		public string OpenDuration_5
		{
			get{return _OpenDuration_5;}
			set{_OpenDuration_5=value;}
		}
	}
}
