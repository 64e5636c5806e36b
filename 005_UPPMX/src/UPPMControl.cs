/*
 * Turns power-saving statistics into display strings for COM clients. GetUPPMDailyStats builds a
 * CUPPMLogParse and keeps it in lp. GetEcoElt then picks a metric getter by data type, and each
 * getter picks an interval and reads either summaryStats or the last entry of dailyStats. Amounts
 * are formatted by formatDigits or formatDigits1, and durations by TimeMaxStr, with zero shown as
 * "--". Settings are read and written by index on static CPowerInfo values, and the remaining
 * calls forward to svif.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Net.Sockets;
using System.ServiceProcess;
namespace UPPMX
{
	/// <summary>
	/// COM clients create this class by the ProgId UPPMX.UPPMControl; ClassInterfaceType.None stops
	/// the runtime from generating a class interface for it.
	/// </summary>
	[Guid("C13EFECD-C2FE-4503-BB55-F3A6C63D4DFA"), 
	 ClassInterface(ClassInterfaceType.None), 
	 System.Runtime.InteropServices.ProgId("UPPMX.UPPMControl")]
	public class UPPMControl
	{
		/// <summary>
		/// Callers pass these integer values (daily=0 through yearlyest=3) as interval_id to the
		/// GetEco methods.
		/// </summary>
		public enum IntervalType {daily=0, today, ytd, yearlyest};
		/// <summary>
		/// Callers pass these integer values (KW=0 through screenOff=5) as val_id to GetEcoElt.
		/// </summary>
		public enum DispDataType {KW = 0, money, b60W, CO2, sleep, screenOff};
		
		
		/// <summary>
		/// Null until GetUPPMDailyStats runs, and replaced by a new parser on each call to it.
		/// </summary>
		CUPPMLogParse lp = null;
		[DllImport("user32.dll", CharSet=CharSet.Auto)]
		public static extern IntPtr FindWindow([MarshalAs(UnmanagedType.LPTStr)] string lpClassName, [MarshalAs(UnmanagedType.LPTStr)] string lpWindowName);
		[DllImport("user32.dll", CharSet=CharSet.Auto)]
		public static extern int SendMessageA(IntPtr hWnd, int wMsg, int wParam, UInt32 lParam);
		[DllImport("user32.dll", CharSet=CharSet.Auto)]
		public static extern int GetWindowText(IntPtr hWnd, string lpString, int cch);

		public UPPMControl()
		{
		}
		/// <summary>
		/// Runs the parse without update calculation and discards the list, so it returns true
		/// whenever no exception escapes.
		/// </summary>
		public bool RunDailyStats()
		{
			GetUPPMDailyStats(false);
			return true;
		}
		/// <summary>
		/// The last dailyStats entry is taken as today's record. A missing parser or an empty list
		/// gives 0, which TimeMaxStr shows as "--".
		/// </summary>
		double getToday_ScreenOff()
		{
			if (UPPMLogParse != null && UPPMLogParse.dailyStats != null && UPPMLogParse.dailyStats.Count > 0)
			{
				CDailyStat ds = (CDailyStat) UPPMLogParse.dailyStats[UPPMLogParse.dailyStats.Count-1];
				return ds.displayOffSaveTime.TotalMinutes;
			}
			return 0.0;
		}
		double getToday_Sleep()
		{
			if (UPPMLogParse != null && UPPMLogParse.dailyStats != null && UPPMLogParse.dailyStats.Count > 0)
			{
				CDailyStat ds = (CDailyStat) UPPMLogParse.dailyStats[UPPMLogParse.dailyStats.Count-1];
				return ds.suspendSaveTime.TotalMinutes;
			}
			return 0.0;
		}
		/// <summary>
		/// Converts the last day's watt-hours to kilowatt-hours; for example, 2500 Wh gives 2.5.
		/// </summary>
		double getTodayKWH()
		{
			if (UPPMLogParse != null && UPPMLogParse.dailyStats != null && UPPMLogParse.dailyStats.Count > 0)
			{
				CDailyStat ds = (CDailyStat) UPPMLogParse.dailyStats[UPPMLogParse.dailyStats.Count-1];
				return ds.wattHoursSaved / 1000.0;
			}
			
			return 0.0;
		}
		/// <summary>
		/// Uses the day's own KWHourCost rather than CPowerInfo.KWHourCost; for example, 2500 Wh at
		/// a rate of 0.2 gives 0.5.
		/// </summary>
		double getTodayCost()
		{
			if (UPPMLogParse != null && UPPMLogParse.dailyStats != null && UPPMLogParse.dailyStats.Count > 0)
			{
				CDailyStat ds = (CDailyStat) UPPMLogParse.dailyStats[UPPMLogParse.dailyStats.Count-1];
				return ds.wattHoursSaved / 1000.0 * ds.KWHourCost;
			}
			
			return 0.0;
		}
		/// <summary>
		/// Shows fewer decimals as the value grows: 3.14159 becomes "3.142", 42.678 becomes
		/// "42.68", 512.34 becomes "512.3" and 1234.6 becomes "1235". Negative values fall into the
		/// first branch.
		/// </summary>
		public string formatDigits(double val)
		{
			if (val == 0.0)
				return "--";
			string fmt = "";
			if (val < 10)
			{
				fmt = "{0:0.###}";
			}
			else if (val < 100.0)
			{
				fmt = "{0:0.##}";
			}
			else if (val < 1000.0)
			{
				fmt = "{0:0.#}";
			}
			else
			{
				fmt = "{0:f0}";
			}
			return String.Format(fmt, val);
		}
		/// <summary>
		/// A value below 0.1 keeps two decimals, so 0.0345 becomes "0.03" and 0.004 becomes "0".
		/// Below 100 it keeps one decimal, so 12.34 becomes "12.3", and anything larger is rounded
		/// to a whole number.
		/// </summary>
		public string formatDigits1(double val)
		{
			if (val == 0.0)
				return "--";
			string fmt = "";
			if (val < 0.1)
			{
				fmt = "{0:0.##}";
			}
			else if (val < 100.0)
			{
				fmt = "{0:0.#}";
			}
			else
			{
				fmt = "{0:f0}";
			}
			return String.Format(fmt, val);
		}
		public string GetEcoScreenOff(int interval_id)
		{
			switch (interval_id)
			{
				// The minute totals are cut to whole minutes before they build the TimeSpan, so
				// 0.9 minutes becomes zero and shows as "--".
				case (int)IntervalType.daily: return TimeMaxStr(new TimeSpan(0, (int) UPPMLogParse.summaryStats.daily_ScreenOff, 0), " ");
				case (int)IntervalType.today: return TimeMaxStr(new TimeSpan(0, (int) getToday_ScreenOff(), 0), " ");
				case (int)IntervalType.ytd: return TimeMaxStr(new TimeSpan(0, (int) UPPMLogParse.summaryStats.Ytd_ScreenOff, 0), " ");
				case (int)IntervalType.yearlyest: return TimeMaxStr(new TimeSpan(0, (int) UPPMLogParse.summaryStats.yearly_ScreenOff, 0), " ");
				default:
					return "";
			}
		}
		public string GetEcoSleep(int interval_id)
		{
			switch (interval_id)
			{
				case (int)IntervalType.daily: return TimeMaxStr(new TimeSpan(0, (int) UPPMLogParse.summaryStats.daily_Sleep, 0), " ");
				case (int)IntervalType.today: return TimeMaxStr(new TimeSpan(0, (int) getToday_Sleep(), 0), " ");
				case (int)IntervalType.ytd: return TimeMaxStr(new TimeSpan(0, (int) UPPMLogParse.summaryStats.Ytd_Sleep, 0), " ");
				case (int)IntervalType.yearlyest: return TimeMaxStr(new TimeSpan(0, (int) UPPMLogParse.summaryStats.yearly_Sleep, 0), " ");
				default:
					return "";
			}
		}
		public string GetEcoKW(int interval_id)
		{
			switch (interval_id)
			{
				case (int)IntervalType.daily: return formatDigits(UPPMLogParse.summaryStats.dailyWH / 1000.0);
				case (int)IntervalType.today: return formatDigits(getTodayKWH());
				case (int)IntervalType.ytd: return formatDigits(UPPMLogParse.summaryStats.Ytd_WH / 1000.0);
				case (int)IntervalType.yearlyest: return formatDigits(UPPMLogParse.summaryStats.yearlyWH / 1000.0);
				default:
					return "";
			}
		}
		public string GetEcoMoney(int interval_id)
		{
			switch (interval_id)
			{
				// The "C" format uses the current culture's currency symbol and decimals.
				case (int)IntervalType.daily: return String.Format("{0:C}", UPPMLogParse.summaryStats.dailyCost);
				case (int)IntervalType.today: return String.Format("{0:C}", getTodayCost());
				case (int)IntervalType.ytd: return String.Format("{0:C}", UPPMLogParse.summaryStats.Ytd_Cost);
				case (int)IntervalType.yearlyest: return String.Format("{0:C}", UPPMLogParse.summaryStats.yearlyCost);
				default:
					return "";
			}
		}
		public string GetEcoCO2(int interval_id)
		{
			switch (interval_id)
			{
				// Summary totals are in watt-hours and are divided by 1000 after applying
				// CO2Factor; the today value is already in kWh, so it is not divided.
				case (int)IntervalType.daily: return formatDigits1(UPPMLogParse.summaryStats.dailyWH * CPowerInfo.CO2Factor / 1000.0);
				case (int)IntervalType.today: return formatDigits1(getTodayKWH() * CPowerInfo.CO2Factor);
				case (int)IntervalType.ytd: return formatDigits1(UPPMLogParse.summaryStats.Ytd_WH * CPowerInfo.CO2Factor / 1000.0);
				case (int)IntervalType.yearlyest: return formatDigits1(UPPMLogParse.summaryStats.yearlyWH * CPowerInfo.CO2Factor / 1000.0);
				default:
					return "";
			}
		}
		/// <summary>
		/// Uses "&lt;br&gt;" to separate the number from its unit label.
		/// </summary>
		public string TimeMaxStr(TimeSpan ts)
		{
			return TimeMaxStr(ts, "<br>");
		}
		/// <summary>
		/// Picks the unit by size: 45 s gives "45 sec", 7 min 5 s gives "7:05 min", 95 min gives
		/// "1:35 hr" and 25 h gives "1 day", with sep between number and label. Only the day branch
		/// picks a different key for plural values.
		/// </summary>
		public string TimeMaxStr(TimeSpan ts, string sep)
		{
			if (ts.TotalSeconds == 0)
				return "--";
			if (ts.TotalSeconds < 60)
				return String.Format("{0:f0}{2}{1}",ts.TotalSeconds,ts.TotalSeconds >= 2.0?svifNS.svif.callTRL("sec"):svifNS.svif.callTRL("sec"),sep);
			if (ts.TotalMinutes < 10)
				return String.Format("{0}:{1:00}{3}{2}",ts.Minutes,ts.Seconds, ts.Minutes >= 2?svifNS.svif.callTRL("min"):svifNS.svif.callTRL("min"),sep);
			if (ts.TotalMinutes < 60)
				return String.Format("{0:f0}{2}{1}", ts.TotalMinutes, ts.TotalMinutes >= 2.0?svifNS.svif.callTRL("min"):svifNS.svif.callTRL("min"),sep);
			if (ts.TotalHours < 10)
				return String.Format("{0}:{1:00}{3}{2}",ts.Hours,ts.Minutes, ts.Hours >= 2?svifNS.svif.callTRL("hr"):svifNS.svif.callTRL("hr"),sep);
			if (ts.TotalHours < 24)
				return String.Format("{0:f0}{2}{1}",ts.TotalHours,ts.TotalHours >= 2.0?svifNS.svif.callTRL("hr"):svifNS.svif.callTRL("hr"),sep);
			return String.Format("{0:f0}{2}{1}",ts.TotalDays,ts.TotalDays >= 2.0?svifNS.svif.callTRL("days"):svifNS.svif.callTRL("day"),sep);
		}
		public string GetEco60W(int interval_id)
		{
			switch (interval_id)
			{
				// Watt-hours times 3600 give watt-seconds, and dividing by 13 gives how long a 13
				// W load would run. For example, 26 Wh gives 7200 s, shown as "2:00<br>hr".
				case (int)IntervalType.daily: return TimeMaxStr(new TimeSpan(0, 0, (int)(UPPMLogParse.summaryStats.dailyWH * 3600 / 13)));
				// Today's value comes in kWh, so it is multiplied back to watt-hours first.
				case (int)IntervalType.today: return TimeMaxStr(new TimeSpan(0, 0, (int)(getTodayKWH() * 1000 * 3600 / 13)));
				case (int)IntervalType.ytd: return TimeMaxStr(new TimeSpan(0, 0, (int)(UPPMLogParse.summaryStats.Ytd_WH * 3600 / 13)));
				case (int)IntervalType.yearlyest: return TimeMaxStr(new TimeSpan(0, 0, (int)(UPPMLogParse.summaryStats.yearlyWH * 3600 / 13)));
				default:
					return "";
			}
		}
		/// <summary>
		/// Without parsed stats, or for an unknown val_id, it returns an empty string.
		/// </summary>
		public string GetEcoElt(int val_id, int interval_id)
		{
			if (UPPMLogParse != null && UPPMLogParse.summaryStats != null)
			{
				switch (val_id)
				{
					case (int)(DispDataType.KW): return GetEcoKW(interval_id);
					case (int)(DispDataType.money): return GetEcoMoney(interval_id);
					case (int)(DispDataType.b60W): return GetEco60W(interval_id);
					case (int)(DispDataType.CO2): return GetEcoCO2(interval_id);
					case (int)(DispDataType.sleep): return GetEcoSleep(interval_id);
					case (int)(DispDataType.screenOff): return GetEcoScreenOff(interval_id);
				}
			}
			return "";
		}
		/// <summary>
		/// CalcUsageStats must run on the new parser before its dailyStats list is returned or
		/// read.
		/// </summary>
		public ArrayList GetUPPMDailyStats(bool doCalcUpdate)
		{
			lp = new CUPPMLogParse(doCalcUpdate);
			
			lp.CalcUsageStats();
			return lp.dailyStats;
		}
		public CUPPMLogParse UPPMLogParse
		{
			get
			{
				return lp;
			}
		}
		/// <summary>
		/// Indexes 0–3 map to display power, computer power, kWh cost and CO2 factor; any other
		/// index gives 0.
		/// </summary>
		public double GetUPPMSetting(int ix)
		{
			switch (ix)
			{
				case 0:
					return CPowerInfo.DisplayPowerUsage;
				case 1:
					return CPowerInfo.ComputerPowerUsage;
				case 2:
					return CPowerInfo.KWHourCost;
				case 3:
					return CPowerInfo.CO2Factor;
			}
			return 0;
		}
		/// <summary>
		/// Uses the same index mapping as GetUPPMSetting; any other index changes nothing.
		/// </summary>
		public void SetUPPMSetting(int ix, double val)
		{
			switch (ix)
			{
				case 0:
					CPowerInfo.DisplayPowerUsage = val;
					break;
				case 1:
					CPowerInfo.ComputerPowerUsage = val;
					break;
				case 2:
					CPowerInfo.KWHourCost = val;
					break;
				case 3:
					CPowerInfo.CO2Factor = val;
					break;
			}
		}
		public string TRL(string v)
		{
			return svifNS.svif.callTRL(v);
		}
		public void RunGUI()
		{
			svifNS.svif.startAdminGUI2(1);
		}
		public bool FACameraIsOn()
		{
			return svifNS.svif.fCamIsOn();
		}
	}
}
