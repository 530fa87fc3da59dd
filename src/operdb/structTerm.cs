/*
 * Holds one terminal's settings as a mutable value type, each private field exposed through a
 * plain get/set property that does no checking or conversion. Because it is a struct, assigning or
 * passing it copies every field, so changes made through a copy never reach the original.
 */
using System;
using System.Data.SqlClient;

namespace DataCheck.operdb
{
	/// <summary>
	/// 终端设置
	/// </summary>
	public struct structTerm
	{
		/// <summary>
		/// In a default instance the string fields are null, the numbers zero and the flags false
		/// until a caller sets them.
		/// </summary>
		private string _TermID;			// 终端编号
		private string _TermName;		// 终端名称
		private string _Type;			// ***仪表型号
		private string _Manu;			// ***生产厂商
		private string _InstallDate;	// ***安装日期
		private string _InstallLoca;	// ***安装位置
		private string _InstallAddr;	// ***安装地址
		/// <summary>
		/// Point counts are plain ints; nothing here rejects negative values.
		/// </summary>
		private int	_Anol;				// 模拟量点数
		private int	_Digi;				// 开关量点数
		/// <summary>
		/// Voltage thresholds are decimal, so entered digits are kept exactly; no order between the
		/// alert and shutdown values is enforced.
		/// </summary>
		private decimal _VoltAlert;		// 电池低电压报警值
		private decimal _VoltClose;		// 电池欠电压关机值
		/// <summary>
		/// The three cycles are ints with no unit or range enforced in this struct.
		/// </summary>
		private int	_CollCycle;			// 采集周期
		private int	_SendCycle;			// 发送周期
		private int	_SaveCycle;			// 存储周期
		private string	_Note;			// 备注

		private string _MobileNo;		// 移动通讯号
		private string _ServiceCentre;	// ***服务中心号码

		/// <summary>
		/// The main host number and the five extra ones are independent strings; slots a caller
		/// leaves unset stay null.
		/// </summary>
		private string _CommID;			// 通讯主机编号
		private string _CommID_1;		// 其他主机编号1
		private string _CommID_2;		// 其他主机编号2
		private string _CommID_3;		// 其他主机编号3
		private string _CommID_4;		// 其他主机编号4
		private string _CommID_5;		// 其他主机编号5

		// 报警发送
		private bool _IsOpen;			// 是否开启
		/// <summary>
		/// These send flags are independent booleans; a default instance has all of them false.
		/// </summary>
		private bool _IsSendA;			// 各类开关量报警发送
		private bool _IsSendCA;			// 模拟量越限报警发送

		// 远程控制
		private string _OpenTime_1;		// 开启时间段1
		private string _OpenTime_2;		// 开启时间段2
		private string _OpenTime_3;     // 开启时间段3
		private string _OpenTime_4;		// 开启时间段4
		private string _OpenTime_5;		// 开启时间段5
		/// <summary>
		/// Durations, like the time slots, are unparsed text, so any format check or conversion to
		/// times falls to the code that reads or writes them.
		/// </summary>
		private string _OpenDuration_1;	// 开启持续时间1
		private string _OpenDuration_2;	// 开启持续时间2
		private string _OpenDuration_3;	// 开启持续时间3
		private string _OpenDuration_4;	// 开启持续时间4
		private string _OpenDuration_5;	// 开启持续时间5

		/// <summary>
		/// Each property reads or writes its backing field directly; an instance read out of a
		/// collection into a local must be written back for a property change to stick.
		/// </summary>
		public string TermID { get{return _TermID;} set{_TermID=value;} }
		public string TermName { get{return _TermName;} set{_TermName=value;} }
		public string Type { get{return _Type;} set{_Type=value;} }
		public string Manu { get{return _Manu;} set{_Manu=value;} }
		public string InstallDate { get{return _InstallDate;} set{_InstallDate=value;} }
		public string InstallLoca { get{return _InstallLoca;} set{_InstallLoca=value;} }
		public string InstallAddr { get{return _InstallAddr;} set{_InstallAddr=value;} }
		public int Anol { get{return _Anol;} set{_Anol=value;} }
		public int Digi { get{return _Digi;} set{_Digi=value;} }
		public decimal VoltAlert { get{return _VoltAlert;} set{_VoltAlert=value;} }
		public decimal VoltClose { get{return _VoltClose;} set{_VoltClose=value;} }
		public int CollCycle { get{return _CollCycle;} set{_CollCycle=value;} }
		public int SendCycle { get{return _SendCycle;} set{_SendCycle=value;} }
		public int SaveCycle { get{return _SaveCycle;} set{_SaveCycle=value;} }
		public string Note { get{return _Note;} set{_Note=value;} }

		public string MobileNo { get{return _MobileNo;} set{_MobileNo=value;} }
		public string ServiceCentre { get{return _ServiceCentre;} set{_ServiceCentre=value;} }

		/// <summary>
		/// Setting a host number here does not check that it exists in CommSetting.
		/// </summary>
		public string CommID { get{return _CommID;} set{_CommID=value;} }
		public string CommID_1 { get{return _CommID_1;} set{_CommID_1=value;} }
		public string CommID_2 { get{return _CommID_2;} set{_CommID_2=value;} }
		public string CommID_3 { get{return _CommID_3;} set{_CommID_3=value;} }
		public string CommID_4 { get{return _CommID_4;} set{_CommID_4=value;} }
		public string CommID_5 { get{return _CommID_5;} set{_CommID_5=value;} }

		public bool IsOpen { get{return _IsOpen;} set{_IsOpen=value;} }
		public bool IsSendA { get{return _IsSendA;} set{_IsSendA=value;} }
		public bool IsSendCA { get{return _IsSendCA;} set{_IsSendCA=value;} }

		public string OpenTime_1 { get{return _OpenTime_1;} set{_OpenTime_1=value;} }
		public string OpenTime_2 { get{return _OpenTime_2;} set{_OpenTime_2=value;} }
		public string OpenTime_3 { get{return _OpenTime_3;} set{_OpenTime_3=value;} }
		public string OpenTime_4 { get{return _OpenTime_4;} set{_OpenTime_4=value;} }
		public string OpenTime_5 { get{return _OpenTime_5;} set{_OpenTime_5=value;} }
		/// <summary>
		/// The n-th duration property always maps to the n-th duration field, matching the
		/// numbering of the time slots above.
		/// </summary>
		public string OpenDuration_1 { get{return _OpenDuration_1;} set{_OpenDuration_1=value;} }
		public string OpenDuration_2 { get{return _OpenDuration_2;} set{_OpenDuration_2=value;} }
		public string OpenDuration_3 { get{return _OpenDuration_3;} set{_OpenDuration_3=value;} }
		public string OpenDuration_4 { get{return _OpenDuration_4;} set{_OpenDuration_4=value;} }
		public string OpenDuration_5 { get{return _OpenDuration_5;} set{_OpenDuration_5=value;} }
	}
}
