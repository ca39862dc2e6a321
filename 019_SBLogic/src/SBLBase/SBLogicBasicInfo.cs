/*
 * Reports fixed identification for this logic set: a start-date value, a display title and a DLL
 * file name, each returned as a constant.
 */
using System.Runtime.InteropServices;
using SBLBase;

namespace SBLBase
{
	[ClassInterface(ClassInterfaceType.None)]
	[AutomationProxy(false)]
	public class SBLogicBasicInfo : ISBLogicBasicInfo
	{
		public SBLogicBasicInfo()
		{
		}

		public long STARTDATE()
		{
			return 20240601;
		}

		public string NBTITLE()
		{
			return "R06(2024)年6月版";
		}

		public string DLLNAME()
		{
			return "SBLogic_HP202404.dll";
		}
	}
}
