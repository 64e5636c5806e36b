using System;
using System.Collections;
using System.IO;
using svifNS;
using Xunit;

namespace UPPMX.Tests
{
    public class LogParseRuleTests
    {
        readonly UPPMControl upm = new UPPMControl();

        public LogParseRuleTests()
        {
            Fixture.Reset();
        }

        static CDailyStat Day(CUPPMLogParse lp, int i)
        {
            return (CDailyStat)lp.dailyStats[i];
        }

        [Fact]
        public void ARunOverMidnightIsSplitAtTheDayEndAndTheLastDayIsLeftOutOfTheAverages()
        {
            DateTime d = new DateTime(2026, 3, 1);
            File.WriteAllLines(svif.fgetgProgramDir() + "_EcoDat.log", new[]
            {
                Fixture.Line(d.AddHours(8), 1), Fixture.Line(d.AddHours(8), 9, Fixture.Reg), Fixture.Line(d.AddHours(8), 8, Fixture.Low),
                Fixture.Line(d.AddHours(23), 2), Fixture.Line(d.AddHours(25), 3), Fixture.Line(d.AddHours(26), 6)
            });
            var lp = new CUPPMLogParse(false);
            lp.CalcUsageStats();

            Assert.Equal(2, lp.dailyStats.Count);
            Assert.Equal(new TimeSpan(0, 59, 59), Day(lp, 0).savePlan);
            Assert.Equal(new TimeSpan(1, 0, 0), Day(lp, 1).savePlan);
            Assert.Equal(new TimeSpan(0, 5, 0), Day(lp, 1).displayOffSaveTime);
            Assert.Equal(Day(lp, 0).wattHoursSaved, lp.summaryStats.dailyWH);
            Assert.Equal(Day(lp, 0).wattHoursSaved + Day(lp, 1).wattHoursSaved, lp.summaryStats.Ytd_WH);
        }

        // Sums one run of the given kind that lasted the given seconds, on AC.
        static CDailyStat Saved(CUPPMLogParse.StatEltType type, CLogPowerInfo low, CLogPowerInfo reg, int seconds, bool ended = true)
        {
            var lp = new CUPPMLogParse(false);
            lp.curDay = new CDailyStat();
            lp.lastPowerData_low = new CLogElt { ACInfo = low };
            lp.lastPowerData_reg = new CLogElt { ACInfo = reg };
            var run = new CStatElt(type);
            DateTime start = new DateTime(2026, 3, 1, 12, 0, 0);
            run.SetStartMark(start);
            if (ended)
                run.SetEndMark(start.AddSeconds(seconds));
            TimeSpan total = TimeSpan.Zero;
            run.addToRunningTotal(ref total, DateTime.MinValue, lp, new CLogElt { ac = true });
            Assert.Equal(ended ? seconds : 0, (int)total.TotalSeconds);
            return lp.curDay;
        }

        static CLogPowerInfo Power(uint sleep, uint hiber, uint brightness, uint displayOff)
        {
            return new CLogPowerInfo { sleep = sleep, hiber = hiber, displayBrightness = brightness, displayOff = displayOff };
        }

        [Fact]
        public void SuspendSavesTheDifferenceOfTheSleepTimeoutsUpToTheRun()
        {
            var suspend = CUPPMLogParse.StatEltType.se_suspend;
            Assert.Equal(900, Saved(suspend, Power(900, 0, 0, 0), Power(1800, 3600, 0, 0), 3600).suspendSaveTime.TotalSeconds);
            Assert.Equal(600, Saved(suspend, Power(900, 0, 0, 0), Power(1800, 0, 0, 0), 600).suspendSaveTime.TotalSeconds);
            Assert.Equal(700, Saved(suspend, Power(900, 0, 0, 0), Power(0, 0, 0, 0), 700).suspendSaveTime.TotalSeconds);
            Assert.Equal(0, Saved(suspend, Power(1800, 0, 0, 0), Power(900, 0, 0, 0), 3600).suspendSaveTime.TotalSeconds);
            // A low scheme with no timeout never suspends, so it saves nothing.
            Assert.Equal(0, Saved(suspend, Power(0, 0, 0, 0), Power(1800, 0, 0, 0), 3600).suspendSaveTime.TotalSeconds);
            Assert.Equal(0, Saved(suspend, Power(0, 0, 0, 0), Power(0, 0, 0, 0), 3600).suspendSaveTime.TotalSeconds);
            Assert.Equal(0, Saved(suspend, Power(900, 0, 0, 0), Power(1800, 0, 0, 0), 3600, false).suspendSaveTime.TotalSeconds);
        }

        [Fact]
        public void ThePowerSavePlanSavesDisplayOffTimeAndDimmedTime()
        {
            var plan = CUPPMLogParse.StatEltType.se_powerSave;
            CDailyStat day = Saved(plan, Power(0, 0, 40, 300), Power(0, 0, 100, 600), 3600);
            Assert.Equal(300, day.displayOffSaveTime.TotalSeconds);
            Assert.Equal(180, day.displayBrightSaveTime.TotalSeconds);
            day = Saved(plan, Power(0, 0, 40, 300), Power(0, 0, 100, 600), 450);
            Assert.Equal(150, day.displayOffSaveTime.TotalSeconds);
            day = Saved(plan, Power(0, 0, 100, 300), Power(0, 0, 100, 600), 200);
            Assert.Equal(0, day.displayOffSaveTime.TotalSeconds);
            Assert.Equal(0, day.displayBrightSaveTime.TotalSeconds);
        }

        [Fact]
        public void ADayInTheHistoryIsTakenFromItAndNotAppendedAgain()
        {
            string history = svif.fgetgProgramDir() + "_EcoDatSum.log";
            File.WriteAllText(history, "2026 12 12 50.0000 0.3 600 0 1800\n");
            Fixture.WriteDays(new DateTime(2026, 12, 12), 3);

            var lp = new CUPPMLogParse(true);
            lp.CalcUsageStats();
            Assert.Equal(3, lp.dailyStats.Count);
            Assert.Equal(50, Day(lp, 0).wattHoursSaved);
            string[] lines = File.ReadAllLines(history);
            Assert.Equal(new[] { "2026 12 12 50.0000 0.3 600 0 1800", "2026 12 13 9.4833 0.1421 300 180 900" }, lines);

            lp = new CUPPMLogParse(true);
            lp.CalcUsageStats();
            Assert.Equal(3, lp.dailyStats.Count);
            Assert.Equal(lines, File.ReadAllLines(history));
        }

        [Fact]
        public void NumbersKeepThreeOrFourDigitsAndZeroShowsDashes()
        {
            Assert.Equal(new[] { "--", "1.235", "12.35", "123.5", "1234", "-5" },
                new[] { upm.formatDigits(0), upm.formatDigits(1.23456), upm.formatDigits(12.3456), upm.formatDigits(123.456), upm.formatDigits(1234.4), upm.formatDigits(-5) });
            Assert.Equal(new[] { "--", "0.05", "12.3", "123" },
                new[] { upm.formatDigits1(0), upm.formatDigits1(0.046), upm.formatDigits1(12.34), upm.formatDigits1(123.4) });
        }

        [Fact]
        public void TimesShowOneUnitByTheirSize()
        {
            Assert.Equal(new[] { "--", "45 sec", "1:35 min", "15 min", "1:35 hr", "15 hr", "1 day", "3 days" }, new[]
            {
                upm.TimeMaxStr(TimeSpan.Zero, " "), upm.TimeMaxStr(new TimeSpan(0, 0, 45), " "), upm.TimeMaxStr(new TimeSpan(0, 1, 35), " "),
                upm.TimeMaxStr(new TimeSpan(0, 15, 0), " "), upm.TimeMaxStr(new TimeSpan(1, 35, 0), " "), upm.TimeMaxStr(new TimeSpan(15, 0, 0), " "),
                upm.TimeMaxStr(new TimeSpan(1, 0, 0, 0), " "), upm.TimeMaxStr(new TimeSpan(3, 0, 0, 0), " ")
            });
            Assert.Equal("15<br>min", upm.TimeMaxStr(new TimeSpan(0, 15, 0)));
        }

        static ArrayList Table(params object[] rows)
        {
            var table = new ArrayList();
            for (int i = 0; i < rows.Length; i += 3)
                table.Add(new CHWInfo { hwName = (string)rows[i], hwSpeed = (double)rows[i + 1], hwSize = (double)rows[i + 1], hwWatts = (double)rows[i + 2] });
            return table;
        }

        [Fact]
        public void TheProcessorMatchesByFullNameThenByTwoWordsThenOneAtTheSameSpeed()
        {
            Fixture.WriteHardware("Intel(R) Core(TM)2 Duo CPU T7300 @ 2.00GHz", 0, 0);
            var lp = new CUPPMLogParse(false);
            Assert.Equal(40, lp.FindCPUPower(Table("t7300", 2.4, 40.0, "intel core 2 duo t7100", 2.0, 30.0)));
            Assert.Equal(34, lp.FindCPUPower(Table("intel core 2 duo t7100", 2.0, 35.0, "intel core 2 duo t7500", 2.0, 34.0, "intel atom", 2.0, 10.0)));
            Assert.Equal(10, lp.FindCPUPower(Table("intel atom", 2.0, 10.0, "intel core 2 duo t9300", 2.2, 20.0)));
            Assert.Equal(0, lp.FindCPUPower(Table("amd athlon", 2.0, 65.0)));
        }

        [Fact]
        public void TheDisplayMatchesWithinFourTenthsOfAnInchThenSixTenths()
        {
            // 33 x 21 cm: a 15.4 inch diagonal.
            Fixture.WriteHardware("x", 33, 21);
            var lp = new CUPPMLogParse(false);
            Assert.Equal(8, lp.FindDisplayPower(Table("a", 15.7, 8.0, "b", 15.9, 6.0, "c", 15.1, 9.0)));
            Assert.Equal(6, lp.FindDisplayPower(Table("b", 15.9, 6.0, "d", 17.0, 5.0)));
            Assert.Equal(0, lp.FindDisplayPower(Table("d", 17.0, 5.0)));
        }
    }
}
