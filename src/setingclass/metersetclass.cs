/*
 * Declares a class with five private string fields and only an empty constructor.
 */
namespace DataCheck.setingclass
{
	/// <summary>
	/// metersetclass 的摘要说明。
	/// </summary>
	public class metersetclass
	{
		private string MeterID;
		private string MeterName;
		private string MeterType;
		private string Manu;
		private string InstallDate;
		public metersetclass()
		{
			
		}
	}
}
