/*
 * Holds the data behind power-log statistics: parsed log entries with their AC and DC settings,
 * per-day accumulators and yearly summary figures. CStatElt tracks one kind of interval. A start
 * mark is set first, then an end mark or a period-end check, and then addToRunningTotal adds the
 * elapsed time to a caller's total. For suspend and power-save intervals given a parser, it also
 * estimates the time saved by comparing the parser's low and regular settings for the entry's
 * power source. It adds those estimates and a text line to the parser's current day.
 */
using System;

using System.Collections;


namespace UPPMX
{
    /// <summary>
    /// One log entry; ac chooses whether the AC or DC settings are used when savings are computed
    /// for this entry.
    /// </summary>
    public class CLogElt
    {
        public DateTime logTime;
        public CUPPMLogParse.UPPMEventType logEvent;
        public bool ac;
        public CLogPowerInfo ACInfo, DCInfo;
        public CLogElt() { }

    }
    /// <summary>
    /// Settings for one power source. sleep, hiber and displayOff are compared against elapsed
    /// seconds, with 0 read as never, and displayBrightness is used as a percentage.
    /// </summary>
    public class CLogPowerInfo
    {
        public uint sleep, hiber, displayOff, displayBrightness;
        public CLogPowerInfo() { }
    }
    public class CStatElt
    {
        /// <summary>
        /// Set by SetEndMark or CheckSumAtPeriodEnd and not cleared again inside this class.
        /// </summary>
        public bool doSum;
        public DateTime startTime, endTime;
        public CUPPMLogParse.StatEltType eltType;
        public CStatElt(CUPPMLogParse.StatEltType eltType)
        {
            this.doSum = false;
            // MinValue means no start, and addToRunningTotal adds nothing while startTime holds
            // it.
            this.startTime = DateTime.MinValue;
            this.endTime = DateTime.MinValue;
            this.eltType = eltType;
        }

        /// <summary>
        /// Smaller of two timeouts where 0 means not set: (0, 600) gives 600, (300, 600) gives 300,
        /// and only (0, 0) gives 0.
        /// </summary>
        public uint MinNotZero(uint v1, uint v2)
        {
            if (v1 == 0) return v2;
            if (v2 == 0) return v1;
            return Math.Min(v1, v2);
        }
        /// <summary>
        /// Adds endTime minus startTime to runningTotal only when an end was marked, a start exists
        /// and the start precedes the end. Otherwise nothing changes, not even startTime. After
        /// adding, startTime moves to newStartTime while endTime and doSum are kept. elt is read
        /// only when parser is non-null, so the two must be supplied together.
        /// </summary>
        public void addToRunningTotal(ref TimeSpan runningTotal, DateTime newStartTime, CUPPMLogParse parser, CLogElt elt)
        {
            if (doSum && startTime != DateTime.MinValue && startTime < endTime)
            {
                TimeSpan elapsed = endTime.Subtract(startTime);

                if (parser != null && this.eltType == CUPPMLogParse.StatEltType.se_suspend)
                {
                    // go compute savings
                    CLogPowerInfo regPwrInfo = elt.ac ? parser.lastPowerData_reg.ACInfo : parser.lastPowerData_reg.DCInfo;
                    CLogPowerInfo lowPwrInfo = elt.ac ? parser.lastPowerData_low.ACInfo : parser.lastPowerData_low.DCInfo;
                    if (lowPwrInfo != null && regPwrInfo != null)
                    {
                        uint totalSuspendSavedSec = 0;
                        // suspend time savings
                        uint savedLowTimeEst = MinNotZero(lowPwrInfo.hiber, lowPwrInfo.sleep);
                        uint savedRegTimeEst = MinNotZero(regPwrInfo.hiber, regPwrInfo.sleep);

                        // Example: low 300 s and regular 1200 s give 900 s saved, capped at the
                        // elapsed time. A regular value of 0 counts the whole interval. A low
                        // value of 0 (the low scheme never suspends) and anything else save
                        // nothing.
                        if (savedLowTimeEst > 0 && savedLowTimeEst < savedRegTimeEst)
                        {
                            savedRegTimeEst -= savedLowTimeEst;
                            totalSuspendSavedSec = (uint)Math.Min(savedRegTimeEst, elapsed.TotalSeconds);
                        }
                        else if (savedLowTimeEst > 0 && savedRegTimeEst == 0)
                        {
                            totalSuspendSavedSec = (uint)elapsed.TotalSeconds;
                        }
                        // One text line per interval goes into the day's detail list, even when
                        // the saving is 0.
                        parser.curDay.detail.Add(String.Format("Suspend({2}): Total {1}; Savings {0}",
                            totalSuspendSavedSec, elapsed.TotalSeconds, elt.ac ? "AC" : "DC"));
                        parser.curDay.suspendSaveTime += new TimeSpan(0, 0, (int)totalSuspendSavedSec);
                    }


                }
                else if (parser != null && this.eltType == CUPPMLogParse.StatEltType.se_powerSave)
                {
                    // go compute savings
                    CLogPowerInfo regPwrInfo = elt.ac ? parser.lastPowerData_reg.ACInfo : parser.lastPowerData_reg.DCInfo;
                    CLogPowerInfo lowPwrInfo = elt.ac ? parser.lastPowerData_low.ACInfo : parser.lastPowerData_low.DCInfo;
                    if (lowPwrInfo != null && regPwrInfo != null)
                    {
                        uint totalDisplayOffEst = 0;
                        uint totalBrightLevelEst = 0;
                        uint brightLevelPctReduce = 0;

                        // Display Off
                        if (lowPwrInfo.displayOff > 0 &&
                            regPwrInfo.displayOff > lowPwrInfo.displayOff &&
                            lowPwrInfo.displayOff < elapsed.TotalSeconds)
                        {
                            uint savedRegTimeEst = (uint)Math.Min(regPwrInfo.displayOff, elapsed.TotalSeconds);
                            totalDisplayOffEst = savedRegTimeEst - lowPwrInfo.displayOff;
                        }
                        // adjust estimated saving for impact of lower brightness
                        if (lowPwrInfo.displayBrightness < regPwrInfo.displayBrightness)
                        {
                            // With low brightness 40 and regular 100, the display counts as dimmed
                            // until the low display-off would fire: min(600, 300) = 300 s, and 300
                            // * 60 / 100 = 180 s of brightness savings. A low displayOff of 0
                            // makes this 0 s.
                            uint lowStartEventElapsedSec = (uint)Math.Min(elapsed.TotalSeconds, lowPwrInfo.displayOff);
                            totalBrightLevelEst = lowStartEventElapsedSec;
                            brightLevelPctReduce = regPwrInfo.displayBrightness - lowPwrInfo.displayBrightness;
                        }

                        parser.curDay.detail.Add(String.Format("Display({4}): Total {3}; Savings Bright(pctDiff {0}) {1}; Off: {2}",
                            brightLevelPctReduce,
                            totalBrightLevelEst,
                            totalDisplayOffEst,
                            elapsed.TotalSeconds,
                            elt.ac ? "AC" : "DC"));
                        // update current day accumulators
                        // total seconds off estimate (not considering brightness)
                        parser.curDay.displayOffSaveTime += new TimeSpan(0, 0, (int)totalDisplayOffEst);
                        // estimate adjust for reduced brightness during low battery operating period
                        parser.curDay.displayBrightSaveTime += new TimeSpan(0, 0, (int)((totalBrightLevelEst * brightLevelPctReduce) / 100));
                    }
                }
                // The total grows by the full interval whether or not savings were computed.
                runningTotal += elapsed;
                this.startTime = newStartTime;
            }
        }

        /// <summary>
        /// Without a parser only the elapsed time is added.
        /// </summary>
        public void addToRunningTotal(ref TimeSpan runningTotal, DateTime newStartTime)
        {
            addToRunningTotal(ref runningTotal, newStartTime, null, null);
        }

        /// <summary>
        /// Resets startTime to MinValue, so later calls add nothing until SetStartMark.
        /// </summary>
        public void addToRunningTotal(ref TimeSpan runningTotal)
        {
            addToRunningTotal(ref runningTotal, DateTime.MinValue, null, null);
        }

        /// <summary>
        /// Closes an open interval at logTime; an end that was already marked is kept.
        /// </summary>
        public void CheckSumAtPeriodEnd(DateTime logTime)
        {
            if (!doSum)
            {
                this.endTime = logTime;
                this.doSum = true;
            }
        }

        /// <summary>
        /// Opens a new interval and clears the end, so nothing is summed until an end later than
        /// this start is marked.
        /// </summary>
        public void SetStartMark(DateTime logTime)
        {
            this.startTime = logTime;
            this.endTime = DateTime.MinValue;
        }
        public void SetEndMark(DateTime logTime)
        {
            this.endTime = logTime;
            this.doSum = true;
        }
    }
    /// <summary>
    /// Plain holder of daily, yearly and year-to-date energy, cost, screen-off and sleep figures.
    /// </summary>
    public class CSummaryStat
    {
        public double dailyWH, yearlyWH, Ytd_WH;
        public double dailyCost, yearlyCost, Ytd_Cost;
        public double daily_ScreenOff, yearly_ScreenOff, Ytd_ScreenOff;
        public double daily_Sleep, yearly_Sleep, Ytd_Sleep;

        public CSummaryStat() { }
    }

    /// <summary>
    /// One day's accumulators. addToRunningTotal adds into the three save-time fields and appends
    /// text lines to detail.
    /// </summary>
    public class CDailyStat
    {
        public TimeSpan
            active, sleepHiber, savePlan;
        public DateTime dateStamp;
        public ArrayList detail;
        public TimeSpan
            displayOffSaveTime,
            displayBrightSaveTime,
            suspendSaveTime;
        public double
            wattHoursSaved,
            KWHourCost,
            costSaved;

        public CDailyStat()
        {
            this.active = new TimeSpan();
            this.sleepHiber = new TimeSpan();
            this.savePlan = new TimeSpan();
            this.dateStamp = DateTime.MinValue;
            this.detail = new ArrayList();
            this.displayOffSaveTime = new TimeSpan();
            this.displayBrightSaveTime = new TimeSpan();
            this.suspendSaveTime = new TimeSpan();
            // Takes the cost per kWh in force when the day is created. Later changes to
            // CPowerInfo.KWHourCost leave existing days unchanged.
            this.KWHourCost = CPowerInfo.KWHourCost;
        }
    }
}
