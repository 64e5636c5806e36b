/*
 * Turns two text logs in the program directory into daily and summary power-saving figures. The
 * summary file holds days already computed and is read first. The event log is then walked in
 * order, and three CStatElt trackers (active, power-save plan, auto suspend) split time into
 * per-day CDailyStat totals. calcPowerSavings converts these into watt-hours and cost, and appends
 * newly finished days to the summary file. Construction also runs a one-time hardware lookup that
 * derives display and computer wattage from a tab-separated table and stores them in CPowerInfo.
 */
namespace UPPMX
{
    using System;
    using System.Collections;
    using System.IO;
    using System.Text.RegularExpressions;
    using svifNS;

    public class CUPPMLogParse
    {
        /// <summary>
        /// Event records in file order, rebuilt whenever ParseLogFile reads the event log.
        /// </summary>
        public ArrayList logData;
        public ArrayList calcData;
        /// <summary>
        /// Days read from the summary file come first, followed by log-derived days whose dates are
        /// not already present. CalcUsageStats creates this list, and parseCalcLine needs it to
        /// exist before it runs.
        /// </summary>
        public ArrayList dailyStats;
        /// <summary>
        /// Indexed by the StatEltType values; se_nelts supplies the array length of 3.
        /// </summary>
        CStatElt[] statElts = new CStatElt[(int)StatEltType.se_nelts];
        string[] logpats;
        Regex rpats;
        Regex rpatsExt;
        Regex rpatsCalc;

        const string logName = "_EcoDat.log";
        const string calcLogName = "_EcoDatSum.log";
        /// <summary>
        /// Reset to empty CLogElt objects at the start of CreateDailyStats and replaced as
        /// STATS_LOW and STATS_REG events are met.
        /// </summary>
        public CLogElt lastPowerData_low = null;
        public CLogElt lastPowerData_reg = null;

        public CDailyStat curDay = null;
        
        /// <summary>
        /// Keys are the midnight dates of summary-file days. Membership decides both that a
        /// log-derived day is not added to dailyStats and that it is not written to the summary
        /// file again.
        /// </summary>
        public Hashtable calcPresent=null;
        bool _updateCalcFile;
        public CSummaryStat summaryStats = null;

        /// <summary>
        /// Pattern 0 reads the common log prefix, whose last three numbers are the seconds count,
        /// the event code and the AC flag. Pattern 1 extends it with a word and eight numbers for
        /// AC/DC settings. Pattern 2 reads summary-file lines.
        /// </summary>
        public CUPPMLogParse(bool doCalcUpdate)
        {
            int i = 0;

            logpats = new string[3];
            logpats[i++] = @"([0-9]+) ([0-9:_]+) : ([0-9]+) ([0-9]+) ([0-9]+)";
            logpats[i++] = @"([0-9]+) ([0-9:_]+) : ([0-9]+) ([0-9]+) ([0-9]+) [a-zA-Z0-9_]+ ([0-9]+) ([0-9]+) ([0-9]+) ([0-9]+) ([0-9]+) ([0-9]+) ([0-9]+) ([0-9]+)";
            logpats[i++] = @"([0-9]+) ([0-9]+) ([0-9]+) ([0-9\.]+) ([0-9\.]+) ([0-9]+) ([0-9]+) ([0-9]+)";

            rpats = new Regex(logpats[0], RegexOptions.IgnoreCase);
            rpatsExt = new Regex(logpats[1], RegexOptions.IgnoreCase);
            rpatsCalc = new Regex(logpats[2], RegexOptions.IgnoreCase);

            calcPresent = new Hashtable();
            _updateCalcFile = doCalcUpdate;

            // Runs the hardware lookup, which does its work only once per settings store.
            SetInitialHWValues();
        }


        public void CalcUsageStats()
        {
            dailyStats = new ArrayList();

            // Read first so that calcPresent already holds every summarized date when
            // CreateDailyStats decides which log days to keep.
            ParseLogFile(calcLogName);

            // Statistics are built only when the event log file exists.
            if (ParseLogFile(logName))
            {
                CreateDailyStats();
                summaryStats = new CSummaryStat();

                // With several days, the last entry is treated as the partial current day and left
                // out. For example, days of 10, 20 and 5 Wh give numDays 2 and dailyWH (10+20)/2 =
                // 15.
                if (dailyStats.Count > 1)
                {
                    double totWattHours = 0;
                    double totPowerCost=0;
                    double totOffSav = 0;
                    double totSuspendSav = 0;
                    int numDays = dailyStats.Count - 1;
                    
                    for (int i = 0; i < numDays; i++)//exclude latest, partial day
                    {
                        totWattHours += ((CDailyStat)dailyStats[i]).wattHoursSaved;
                        totPowerCost += ((CDailyStat)dailyStats[i]).KWHourCost;
                        totOffSav += ((CDailyStat)dailyStats[i]).displayOffSaveTime.TotalMinutes;
                        totSuspendSav+= ((CDailyStat)dailyStats[i]).suspendSaveTime.TotalMinutes;
                    }
                    summaryStats.dailyWH = totWattHours/numDays;
                    // Multiplies by the mean per-day rate, divided by 1000 because the rate is per
                    // kWh and the energy is in Wh.
                    summaryStats.dailyCost = summaryStats.dailyWH* (totPowerCost/numDays/1000);
                    summaryStats.daily_ScreenOff = totOffSav / numDays;
                    summaryStats.daily_Sleep = totSuspendSav/numDays;
                }
                else
                {
                    // With a single day, its partial figures are used as they stand.
                    int lastDayIdx = dailyStats.Count - 1;
                    summaryStats.dailyWH = ((CDailyStat)dailyStats[lastDayIdx]).wattHoursSaved;
                    summaryStats.dailyCost = summaryStats.dailyWH * ((CDailyStat)dailyStats[lastDayIdx]).KWHourCost/1000;
                    summaryStats.daily_ScreenOff= ((CDailyStat)dailyStats[lastDayIdx]).displayOffSaveTime.TotalMinutes;
                    summaryStats.daily_Sleep = ((CDailyStat)dailyStats[lastDayIdx]).suspendSaveTime.TotalMinutes;
                }

                // Totals include every day, the partial last one among them. Cost uses each day's
                // own rate.
                for (int i = 0; i < dailyStats.Count; i++)
                {
                    CDailyStat curDay = (CDailyStat)dailyStats[i];
                    summaryStats.Ytd_WH += curDay.wattHoursSaved;
                    summaryStats.Ytd_Cost += curDay.wattHoursSaved * curDay.KWHourCost / 1000;
                    summaryStats.Ytd_ScreenOff += curDay.displayOffSaveTime.TotalMinutes;
                    summaryStats.Ytd_Sleep += curDay.suspendSaveTime.TotalMinutes;
                }

                // compute yearly averages
                if (dailyStats.Count > 1)
                {
                    DateTime firstDay = ((CDailyStat)dailyStats[0]).dateStamp;
                    DateTime lastDay = ((CDailyStat)dailyStats[dailyStats.Count-1]).dateStamp;
                    // Dates are midnights, so N consecutive days span N−1 days. For example,
                    // Ytd_WH 100 over a 10-day span projects to 100 × 365 / 10 = 3650 Wh per year.
                    TimeSpan dateRange=lastDay-firstDay;
                    if (dateRange.TotalDays > 0) // more than one day?
                    {
                        // compute yearly from average rate
                        summaryStats.yearlyWH = summaryStats.Ytd_WH * 365 / dateRange.TotalDays;
                        summaryStats.yearly_ScreenOff = summaryStats.Ytd_ScreenOff * 365 / dateRange.TotalDays;
                        summaryStats.yearly_Sleep = summaryStats.Ytd_Sleep * 365 / dateRange.TotalDays;
                    }
                }
                else
                {
                    summaryStats.yearlyWH = 0;
                }
                // Applies the current rate setting rather than the per-day rates. It is 0 when
                // yearlyWH was zeroed for a single day.
                summaryStats.yearlyCost = (summaryStats.yearlyWH * CPowerInfo.KWHourCost / 1000);
            }
        }
        // takes the data lines and turns them into totals in daily lines.
        // I assume the logs are in order.
        public void CreateDailyStats()
        {
            // Rebuilds all tracking state, so every call starts from the first log record. It
            // requires logData and dailyStats to be filled already.
            curDay = new CDailyStat();
            statElts[(int)StatEltType.se_active] = new CStatElt(StatEltType.se_active);
            statElts[(int)StatEltType.se_powerSave] = new CStatElt(StatEltType.se_powerSave);
            statElts[(int)StatEltType.se_suspend] = new CStatElt(StatEltType.se_suspend);
            lastPowerData_low = new CLogElt();
            lastPowerData_reg = new CLogElt();

            bool inPowerSavePlan = false;
            bool suspendauto = false;
            int numDupDays = 0;
            for (int i = 0; i < logData.Count; i++)
            {
                // Cleared for every record before any tracker is updated.
                statElts[(int)StatEltType.se_active].doSum = false;
                statElts[(int)StatEltType.se_powerSave].doSum = false;
                statElts[(int)StatEltType.se_suspend].doSum = false;
                CLogElt element = (CLogElt)logData[i];

                // Fixes the first day's date from the first record.
                if (curDay.dateStamp == DateTime.MinValue)// this is the first.
                {
                    curDay.dateStamp = new DateTime(element.logTime.Year,
                        element.logTime.Month, element.logTime.Day);
                }

                // Only the day of year is compared. On a change, open periods are capped at
                // 23:59:59 of the old day, the totals are flushed into the old day with the new
                // day's midnight as the restart point, and the old day is finished.
                if (curDay.dateStamp.DayOfYear != element.logTime.DayOfYear)
                {
                    // starting a new day, finish max boundary and start a new day
                    DateTime pseudoLastDate = new DateTime(curDay.dateStamp.Year,
                        curDay.dateStamp.Month, curDay.dateStamp.Day,
                        23, 59, 59);

                    // a run that spans a day.  cap it here, and start another segment for the new day
                    statElts[(int)StatEltType.se_active].CheckSumAtPeriodEnd(pseudoLastDate);
                    statElts[(int)StatEltType.se_powerSave].CheckSumAtPeriodEnd(pseudoLastDate);
                    statElts[(int)StatEltType.se_suspend].CheckSumAtPeriodEnd(pseudoLastDate);

                    DateTime startOfDay =new DateTime(element.logTime.Year,element.logTime.Month,element.logTime.Day,0,0,0);
                    statElts[(int)StatEltType.se_active].addToRunningTotal(ref curDay.active,startOfDay);
                    statElts[(int)StatEltType.se_powerSave].addToRunningTotal(ref curDay.savePlan, startOfDay, this, element);
                    statElts[(int)StatEltType.se_suspend].addToRunningTotal(ref curDay.sleepHiber, startOfDay, this, element);
                
                    // A completed day is written to the summary file, unless its date is already
                    // there or updates are disabled.
                    calcPowerSavings(curDay, true);
                    if (!calcPresent.ContainsKey(curDay.dateStamp) )
                    {
                        dailyStats.Add(curDay);
                    }
                    else
                    {
                        ++numDupDays;
                    }

                    curDay = new CDailyStat();
                    curDay.dateStamp = new DateTime(element.logTime.Year, element.logTime.Month, element.logTime.Day);
                }

                // The log's first record is taken as the start of active time, even if it is not a
                // startup event.
                if (i == 0)
                {
                    statElts[(int)StatEltType.se_active].SetStartMark(element.logTime);
                }
                switch (element.logEvent)
                {
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_STARTUP:
                        statElts[(int)StatEltType.se_active].SetStartMark(element.logTime);
                        break;
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_SHUTDOWN:
                        statElts[(int)StatEltType.se_active].SetEndMark(element.logTime);
                        break;
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_PSPLAN_START:
                        statElts[(int)StatEltType.se_powerSave].SetStartMark(element.logTime);
                        inPowerSavePlan = true;
                        break;
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_PSPLAN_END:
                        inPowerSavePlan = false;
                        statElts[(int)StatEltType.se_powerSave].SetEndMark(element.logTime);
                        break;
                    // Only an automatic suspend starts the suspend tracker, and suspendauto
                    // remembers which kind started the current suspend. Manual and automatic
                    // suspends both close the plan segment and the active segment at this moment,
                    // and flush them into the current day.
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_SUSPEND_START_MANUAL:
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_SUSPEND_START_AUTO:
                        suspendauto = (element.logEvent == CUPPMLogParse.UPPMEventType.UPPM_EV_SUSPEND_START_AUTO);
                        if (suspendauto)
                        {
                            statElts[(int)StatEltType.se_suspend].SetStartMark(element.logTime);
                        }
                        if (inPowerSavePlan)
                        {
                            statElts[(int)StatEltType.se_powerSave].SetEndMark(element.logTime);
                            statElts[(int)StatEltType.se_powerSave].CheckSumAtPeriodEnd
                                (element.logTime);
                            statElts[(int)StatEltType.se_powerSave].addToRunningTotal(ref curDay.savePlan, DateTime.MinValue, this, element);
                        }
                        statElts[(int)StatEltType.se_active].SetEndMark(element.logTime);
                        statElts[(int)StatEltType.se_active].CheckSumAtPeriodEnd(element.logTime);
                        statElts[(int)StatEltType.se_active].addToRunningTotal(ref curDay.active);
                        break;
                    // The suspend tracker is closed only if the last suspend start was automatic.
                    // Plan time resumes only while inPowerSavePlan is still set from a
                    // PSPLAN_START.
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_SUSPEND_END:
                        if (suspendauto)
                        {
                            statElts[(int)StatEltType.se_suspend].SetEndMark(element.logTime);
                        }
                        if (inPowerSavePlan)
                        {
                            statElts[(int)StatEltType.se_powerSave].SetStartMark(element.logTime);
                        }
                        statElts[(int)StatEltType.se_active].SetStartMark(element.logTime);
                        break;
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_STATS_LOW:
                        lastPowerData_low = element;
                        break;
                    case CUPPMLogParse.UPPMEventType.UPPM_EV_STATS_REG:
                        lastPowerData_reg = element;
                        break;
                    default:
                        break;

                }
                // At the final record, every tracker is closed at that record's time, so open
                // periods count up to the end of the log.
                bool isLast = (i == (logData.Count - 1));

                if (isLast)// last element
                {
                    statElts[(int)StatEltType.se_active].CheckSumAtPeriodEnd(element.logTime);
                    statElts[(int)StatEltType.se_powerSave].CheckSumAtPeriodEnd(element.logTime);
                    statElts[(int)StatEltType.se_suspend].CheckSumAtPeriodEnd(element.logTime);
                }
                // Runs for every record, after any marks set above.
                statElts[(int)StatEltType.se_active].addToRunningTotal(ref curDay.active);
                statElts[(int)StatEltType.se_powerSave].addToRunningTotal(ref curDay.savePlan, DateTime.MinValue, this, element);
                statElts[(int)StatEltType.se_suspend].addToRunningTotal(ref curDay.sleepHiber, DateTime.MinValue, this, element);
            }
            // The last day is still partial, so saveCalc is false. It is recomputed from the log
            // on the next run instead of being stored.
            calcPowerSavings(curDay, false);
            if (!calcPresent.ContainsKey(curDay.dateStamp) ) // sometimes there are multiple day starts and we get dups.
            {
                dailyStats.Add(curDay);
            }
            else
            {
                ++numDupDays;
            }

        }

        /// <summary>
        /// Display time saved is weighted by display watts and suspend time by computer watts, in
        /// seconds, then divided by 3600. For example, 3600 s off plus 1800 s suspend with 5.5 W
        /// and 35 W gives (19800 + 63000) / 3600 = 23 Wh.
        /// </summary>
        public void calcPowerSavings(CDailyStat curDay, bool saveCalc)
        {
            curDay.wattHoursSaved = ((curDay.displayOffSaveTime.TotalSeconds +
                                    curDay.displayBrightSaveTime.TotalSeconds) * CPowerInfo.DisplayPowerUsage +
                                            curDay.suspendSaveTime.TotalSeconds * CPowerInfo.ComputerPowerUsage) / 3600;

            // cost is a factor; so calc it based of the rate at the time of the event.
            curDay.costSaved = curDay.wattHoursSaved * curDay.KWHourCost / 1000;

            // this is for a historical file.  if calc was done from log, save it in another history file.
            if (saveCalc &&
                !calcPresent.ContainsKey(curDay.dateStamp) &&
                _updateCalcFile)
            {
                try
                {
                    // Written as year, month, day, watt-hours, rate and three second counts, which
                    // is the layout rpatsCalc reads back. Write errors are ignored.
                    string myResults = svif.fgetgProgramDir() + calcLogName;

                    File.AppendAllText(myResults, string.Format("{0} {1} {2} {3:f4} {4} {5} {6} {7}\n",
                        curDay.dateStamp.Year, curDay.dateStamp.Month, curDay.dateStamp.Day,
                        curDay.wattHoursSaved, curDay.KWHourCost, curDay.displayOffSaveTime.TotalSeconds,
                        curDay.displayBrightSaveTime.TotalSeconds, curDay.suspendSaveTime.TotalSeconds));
                }
                catch (System.Exception)
                {                    
                }
            }
        }


        /// <summary>
        /// Returns false only when the file is missing. Otherwise the matching list is replaced and
        /// true is returned, even if an exception ended reading early; lines parsed before the
        /// exception are kept.
        /// </summary>
        public bool ParseLogFile(string mylogName)
        {
            bool calcFile = (mylogName == calcLogName);
            string fileName = svif.fgetgProgramDir() + mylogName;

            if (!File.Exists(fileName))
            {
                return false;
            }

            if (calcFile)
            {
                calcData = new ArrayList();
            }
            else
            {
                logData = new ArrayList();
            }

            StreamReader sr = null;
            try
            {
                sr = new StreamReader(fileName);
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    if (calcFile)
                    {
                        parseCalcLine(line);
                    }
                    else
                    {
                        parseLogLine(line);
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (sr != null)
                {
                    sr.Close();
                }
            }

            return true;
        }
        /// <summary>
        /// Among entries with watts above 0, the lowest wattage within 0.4 inch of the screen
        /// diagonal is chosen, falling back to the lowest within 0.6. For a 17.0 screen with rows
        /// 17.0/30 W and 17.5/28 W, the result is 30, since the 0.6 fallback is used only when
        /// nothing falls within 0.4. The result is 0 when no row qualifies.
        /// </summary>
        public double FindDisplayPower(ArrayList displayData)
        {
            CDisplayInfo dispInfo = new CDisplayInfo();
            double size = dispInfo.cmToInch(dispInfo.diagonal_cm);
            double watt = 0;
            double altWatt = 0;

            for (int i = 0; i < displayData.Count; ++i)
            {
                CHWInfo hwInfo = (CHWInfo)displayData[i];
                if (hwInfo.hwWatts > 0)
                {
                    if (Math.Abs(hwInfo.hwSize - size) <= .4)
                    {
                        if (watt == 0 || watt > hwInfo.hwWatts)
                        {
                            watt = hwInfo.hwWatts;
                        }
                    }
                    if (Math.Abs(hwInfo.hwSize - size) <= .6)
                    {
                        if (altWatt == 0 || altWatt > hwInfo.hwWatts)
                        {
                            altWatt = hwInfo.hwWatts;
                        }
                    }
                }
            }
            return (watt>0 ? watt : altWatt);
        }

        public double getGHZ(string str)
        {
            // Takes the number directly before "ghz". For example, "t7500 @ 2.20ghz" gives 2.2.
            // When nothing matches, the group value is empty and myDoubleParse turns it into 0.
            string myRegex = @"([0-9\.]+) *ghz";
            Regex ghzPat = new Regex(myRegex, RegexOptions.IgnoreCase);
            Match ghzMatch = ghzPat.Match(str);

            if (ghzMatch.Groups.Count>1)
            {
                return myDoubleParse(ghzMatch.Groups[1].Value);
            }

            return 0;
        }

        // normally, the full model is not found in the table, so we need to do a fuzzy analysis.
        // if 2 words or more match
        public bool partialModelMatch(int numwords, string[] cpuwords, string tablestr)
        {
            // Counts words longer than one character that occur anywhere in tablestr. For cpu
            // words "core", "2", "duo" against "core 2 quad", only "core" counts, because "2" is
            // too short, so numwords 1 succeeds and 2 fails.
            int matchcnt = 0;
            for (int i = 0; i < cpuwords.Length; i++)
            {
                if (cpuwords[i].Length>1 &&tablestr.Contains(cpuwords[i]))
                {
                    ++matchcnt;
                    if (matchcnt >= numwords)
                    {
                        return true;
                    }
                }
            }

            return false;

        }

        public double FindCPUPower(ArrayList cpuData)
        {
            double foundModel = 0;
            double fuzzy2 = 0;
            double fuzzy1 = 0;
            CCPUInfo cpuInfo = new CCPUInfo();
            // Lowercased because ReadInHardWareFile lowercases every table line, so names compare
            // in the same case.
            string cpustring = ((string)cpuInfo.ProcessorNameString).ToLower();
            string strippedcpuStr = (cpustring)
                .Replace("(r)", "")
                .Replace("(tm)", " ")
                ;

            
            // Must use the stripped string, the same one the word split below uses.
            double gHz = getGHZ(strippedcpuStr);

            string[] cpuwords = strippedcpuStr.Split(' ');

            // match model(a match for the model within string) and speed(from cpuidInfo number) exactly first
            // if that fails, try to find match that matches model and speed, but only 2 of the words match
            // if that fails, match two words of the model.

            for (int i = 0; i < cpuData.Count; ++i)
            {
                CHWInfo hwInfo = (CHWInfo)cpuData[i];

                if (hwInfo.hwWatts > 0 )
                {
                    // model names have an error: 
                    // e.g.: core 2 quad vs. core 2 duo.  Therefore need to check by 2 model words

                    if (strippedcpuStr.Contains(hwInfo.hwName))
                    {
                        // Tier one takes rows whose whole name appears in the CPU string, keeping
                        // the lowest wattage.
                        if (foundModel == 0 || foundModel > hwInfo.hwWatts)
                        {
                            foundModel = hwInfo.hwWatts;
                        }
                    }

                    // The fuzzy tiers need an exact double match on clock speed, then two matching
                    // words or one.
                    if (hwInfo.hwSpeed == gHz)
                    {
                        if (partialModelMatch(2, cpuwords, hwInfo.hwName))
                        {
                            if (fuzzy2 == 0 || fuzzy2 > hwInfo.hwWatts)
                            {
                                fuzzy2 = hwInfo.hwWatts;
                            }
                        }
                        if (partialModelMatch(1, cpuwords, hwInfo.hwName))
                        {
                            if (fuzzy1 == 0 || fuzzy1 > hwInfo.hwWatts)
                            {
                                fuzzy1 = hwInfo.hwWatts;
                            }
                        }
                    }
                }
            }

            // Tiers are preferred in order: full name, two words, one word. The result is 0 when
            // none matched.
            return (foundModel > 0 ? foundModel : (fuzzy2 > 0 ? fuzzy2 : fuzzy1)); 

        }

        /// <summary>
        /// The flag is written before the lookup, so the lookup is never retried, even if it finds
        /// nothing.
        /// </summary>
        public void SetInitialHWValues()
        {
            if (svif.ReadSetting("DidHWInit") == "true")
            {
                return;
            }
            svif.WriteSetting("DidHWInit", "true");

            double displayPower = 0;
            double cpuPower = 0;
            ArrayList displayData=new ArrayList();
            ArrayList cpuData= new ArrayList();

            if (ReadInHardWareFile(displayData, cpuData))
            {
                displayPower=FindDisplayPower(displayData);
                cpuPower = FindCPUPower(cpuData);

                // set display and CPU power to the current value, but if no match, default.
                if (displayPower > 0)
                {
                    CPowerInfo.DisplayPowerUsage = displayPower;
                }
                if (cpuPower > 0)
                {
                    // Computer usage is 80 % of the table's CPU watts. For example, 35 W becomes
                    // 28 W.
                    CPowerInfo.ComputerPowerUsage = cpuPower * .8;
                }
            }


        }

        public enum HWDataType
        {
            hw_display,
            hw_cpu,
        }
        /// <summary>
        /// Lines beginning "//" switch the section by keyword, and rows before any header count as
        /// displays. Rows need three tab-separated fields: display rows are size, name, watts, and
        /// CPU rows are name, speed, watts. Returns true whenever the file exists.
        /// </summary>
        public bool ReadInHardWareFile(ArrayList displayData,ArrayList cpuData)
        {

            const string hardwareFile="EcoHWData.txt";
            string fileName = svif.fgetgProgramDir()+hardwareFile;

            if (!File.Exists(fileName))
            {
                return false;
            }
            HWDataType dType = HWDataType.hw_display;

            try
            {
                string hwPat = @"([^\t]+)\t([^\t]+)\t([^\t]+)";
                Regex rHWPats = new Regex(hwPat, RegexOptions.IgnoreCase);
                StreamReader sr = new StreamReader(fileName);
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    // Lowercasing makes the header keywords and the " w" and " ghz" unit suffixes
                    // match in any case.
                    line=line.ToLower();
                    if (line.StartsWith("//"))
                    {
                        if (line.Contains("displays"))
                        {
                            dType = HWDataType.hw_display;
                        }
                        else if (line.Contains("laptop processors"))
                        {
                            dType = HWDataType.hw_cpu;
                        }
                        else if (line.Contains("desktop processors"))
                        {
                            dType = HWDataType.hw_cpu;
                        }
                    }
                    else
                    {
                        Match dispMatch = rHWPats.Match(line);

                        // for size, units are not important; just the first number
                        // for the processor speed, we need only then number; units are given separately.  
                        // XX.xx ghz
                        if (dispMatch.Groups.Count>0 && dispMatch.Groups.Count > 3)
                        {
                            CHWInfo newHW = new CHWInfo();

                            if (dType == HWDataType.hw_display)
                            {
                                newHW.hwName = dispMatch.Groups[2].Value;
                                // For example, "17\tname\t30 w" gives size 17 and 30 watts.
                                newHW.hwWatts = myDoubleParse(dispMatch.Groups[3].Value.Replace(" w", ""));
                                newHW.hwSize = myDoubleParse(dispMatch.Groups[1].Value);
                                displayData.Add(newHW);
                            }
                            else if (dType == HWDataType.hw_cpu)
                            {
                                newHW.hwName = dispMatch.Groups[1].Value;
                                newHW.hwWatts = myDoubleParse(dispMatch.Groups[3].Value.Replace(" w", ""));
                                newHW.hwSpeed = myDoubleParse(dispMatch.Groups[2].Value.Replace(" ghz",""));
                                cpuData.Add(newHW);
                            }
                        }
                    }
                }
            
                sr.Close();
            }
            catch (Exception) // too likely to break here to report it.
            {
            }

            return true;
        }

        /// <summary>
        /// Returns 0 for any text int.Parse rejects, so 0 stands for missing throughout this class.
        /// </summary>
        int myIntParse(string v)
        {
            try
            {
                return int.Parse(v);
            }
            catch (System.Exception)
            {
            }
            return 0;
        }

        double myDoubleParse(string v)
        {
            try
            {
                return double.Parse(v);
            }
            catch (System.Exception)
            {

            }
            return 0;
        }
        /// <summary>
        /// Group order follows calcPowerSavings' output: date parts, watt-hours, rate, then
        /// display-off, brightness and suspend seconds.
        /// </summary>
        private void parseCalcLine(string inline)
        {
            Match match1 = rpatsCalc.Match(inline);
            if (match1.Groups.Count > 0 &&
                match1.Groups.Count > 8)
            {
                // sample: 2008 8 19 8.2893 5556 1009 0 0
                CDailyStat newCalc = new CDailyStat();
                newCalc.dateStamp = new DateTime(myIntParse(match1.Groups[1].Value),myIntParse(match1.Groups[2].Value), myIntParse(match1.Groups[3].Value));
                newCalc.wattHoursSaved = myDoubleParse(match1.Groups[4].Value);
                newCalc.KWHourCost = myDoubleParse(match1.Groups[5].Value);
                newCalc.costSaved = newCalc.wattHoursSaved * newCalc.KWHourCost / 1000;
                newCalc.displayOffSaveTime = new TimeSpan(0, 0, myIntParse( match1.Groups[6].Value));
                newCalc.displayBrightSaveTime = new TimeSpan(0, 0, myIntParse(match1.Groups[7].Value));
                newCalc.suspendSaveTime = new TimeSpan(0, 0, myIntParse(match1.Groups[8].Value));

                calcData.Add(newCalc);
                // Hashtable.Add throws on a date seen before. The exception ends reading in
                // ParseLogFile, after calcData but before dailyStats got the entry.
                calcPresent.Add(newCalc.dateStamp, true);
                dailyStats.Add(newCalc);
            }
        }

        /// <summary>
        /// Values double as indices into statElts.
        /// </summary>
        public enum StatEltType
        {
            se_active,
            se_suspend,
            se_powerSave,
            se_nelts,
        }

        /// <summary>
        /// Values are the numeric event codes in the log. Other codes still cast and fall through
        /// to the default case of CreateDailyStats.
        /// </summary>
        public enum UPPMEventType
        {
            UPPM_EV_STARTUP    =        1,
            UPPM_EV_PSPLAN_START =      2,
            UPPM_EV_PSPLAN_END =        3,
            UPPM_EV_SUSPEND_START_MANUAL = 4,
            UPPM_EV_SUSPEND_END =       5,
            UPPM_EV_SHUTDOWN =          6,
            UPPM_EV_SUSPEND_START_AUTO =7,
            UPPM_EV_STATS_LOW=8,
            UPPM_EV_STATS_REG=9,
        }


        private void parseLogLine(string inline)
        {
            Match match1 = rpats.Match(inline);
            if (match1.Groups.Count>0 &&
                match1.Groups.Count > 5)
            {
                // sample:2008 8 14 2 1 1
                string secondStr = match1.Groups[3].Value.ToLower();
                // The first two groups are not used; the time comes only from the seconds count.
                string eventStr = match1.Groups[4].Value.ToLower();
                string typeStr = match1.Groups[5].Value.ToLower();

                // This is seconds since 1970 in UTC, turned into local time with the UTC offset
                // of the logged instant.
                TimeSpan fromEpoch = new TimeSpan(0,0,0,myIntParse(secondStr));
                CLogElt newRec=new CLogElt();
                newRec.logTime=TimeZone.CurrentTimeZone.ToLocalTime(new DateTime(1970,1,1)+fromEpoch);
                newRec.logEvent=(UPPMEventType)myIntParse(eventStr);
                // Any nonzero flag marks the record as on AC.
                newRec.ac=(myIntParse(typeStr)!=0);
                // Groups 6–9 hold AC sleep, hibernate, brightness and display-off values, and
                // groups 10–13 hold the DC ones.
                Match match2 = rpatsExt.Match(inline);
                if (match2.Groups.Count > 13)
                {// sample:2008 9 9 303 1200506 21369 0 2 997 0 0 21369 0 0
                    newRec.ACInfo = new CLogPowerInfo();
                    newRec.ACInfo.sleep = ((uint)myIntParse(match2.Groups[6].Value.ToLower()));
                    newRec.ACInfo.hiber = ((uint)myIntParse(match2.Groups[7].Value.ToLower()));
                    newRec.ACInfo.displayBrightness = ((uint)myIntParse(match2.Groups[8].Value.ToLower()));
                    newRec.ACInfo.displayOff = ((uint)myIntParse(match2.Groups[9].Value.ToLower()));
                    newRec.DCInfo  = new CLogPowerInfo();
                    newRec.DCInfo.sleep = ((uint)myIntParse(match2.Groups[10].Value.ToLower()));
                    newRec.DCInfo.hiber = ((uint)myIntParse(match2.Groups[11].Value.ToLower()));
                    newRec.DCInfo.displayBrightness = ((uint)myIntParse(match2.Groups[12].Value.ToLower()));
                    newRec.DCInfo.displayOff = ((uint)myIntParse(match2.Groups[13].Value.ToLower()));
                }

                logData.Add(newRec);
            }
        }

    }

    /// <summary>
    /// One row of the hardware table. In the code shown, display rows fill hwSize and CPU rows fill
    /// hwSpeed.
    /// </summary>
    public class CHWInfo
    {
        public string hwName;
        public double hwWatts;
        public double hwSize;
        public double hwSpeed;
        public string hwdata1;
        public string hwdata2;
        public CHWInfo()
        {
            hwName=hwdata1=hwdata2="";
        }
    }
}
