using System;
using System.Diagnostics;
using System.IO;
using svifNS;
using UPPMX.Tests;
using Xunit;

namespace EcoCalc.Tests
{
    // Runs EcoCalc.exe (under the tests' display) on a log of the tests' own in its folder.
    public class EcoCalcTests
    {
        readonly string output = Path.GetTempPath() + "ecocalc_data.txt";
        readonly string history = svif.fgetgProgramDir() + "_EcoDatSum.log";

        public EcoCalcTests()
        {
            Fixture.Reset();
            File.Delete(output);
            Fixture.WriteDays(new DateTime(2026, 12, 12), 3);
        }

        static string Run(string args, string timeZone = null)
        {
            var info = new ProcessStartInfo("mono", "\"" + svif.fgetgProgramDir() + "EcoCalc.exe\" " + args)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            if (timeZone != null)
                info.EnvironmentVariables["TZ"] = timeZone;
            using (Process p = Process.Start(info))
            {
                string printed = p.StandardOutput.ReadToEnd();
                string errors = p.StandardError.ReadToEnd();
                p.WaitForExit();
                Assert.True(p.ExitCode == 0, errors);
                return printed;
            }
        }

        [Fact]
        public void OutputSwitchWritesTheSleepAndScreenOffSavingsAndPrintsThePath()
        {
            Assert.Equal(output, Run("/c"));
            Assert.Equal("UPPM data\r\n-- today\r\n30 min year to date\r\n5:00 min today\r\n15 min year to date\r\n", File.ReadAllText(output));
        }

        [Fact]
        public void SilentSwitchAppendsEachCompletedDayOnce()
        {
            Assert.Equal("", Run("/S"));
            string[] days = { "2026 12 12 9.4833 0.1421 300 180 900", "2026 12 13 9.4833 0.1421 300 180 900" };
            Assert.Equal(days, File.ReadAllLines(history));
            Run("/S");
            Assert.Equal(days, File.ReadAllLines(history));
            Assert.False(File.Exists(output));
        }

        [Fact]
        public void EntriesOfEitherDaylightSavingSeasonKeepTheirLocalDay()
        {
            // Berlin: 23:30 on a winter day, 00:30 on a summer day, then noon the next day.
            File.WriteAllLines(svif.fgetgProgramDir() + "_EcoDat.log", new[]
            {
                "20260110 23:30:00 : 1768084200 1 1", "20260702 00:30:00 : 1782945000 1 1", "20260703 12:00:00 : 1783072800 1 1"
            });
            Run("/S", "Europe/Berlin");
            Assert.Equal(new[] { "2026 1 10 0.0000 0.1421 0 0 0", "2026 7 2 0.0000 0.1421 0 0 0" }, File.ReadAllLines(history));
        }

        [Fact]
        public void NoOrAnotherSwitchExitsWritingNothing()
        {
            Assert.Equal("", Run(""));
            Assert.Equal("", Run("/X"));
            Assert.False(File.Exists(output));
            Assert.False(File.Exists(history));
        }
    }
}
