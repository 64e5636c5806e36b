using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace RunPowerCfg.Tests
{
    public class RunPowerCfgTests
    {
        // Runs the program as the README does: the powercfg stand-in first on PATH, reading the
        // report file that POWERCFG_REPORT names.
        static string Run(string report, string args = "")
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            string root = dir;
            while (!File.Exists(Path.Combine(root, "GamesGraphicsMedia.slnx")))
                root = Path.GetDirectoryName(root.TrimEnd('/'));
            string reportFile = Path.GetTempFileName();
            File.WriteAllText(reportFile, report);
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(dir, "RunPowerCfg.exe") + "\" " + args)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            info.EnvironmentVariables["PATH"] = Path.Combine(root, "stubs", "powercfg") + ":" + Environment.GetEnvironmentVariable("PATH");
            info.EnvironmentVariables["POWERCFG_REPORT"] = reportFile;
            using (Process p = Process.Start(info))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                File.Delete(reportFile);
                return output;
            }
        }

        [Fact]
        public void HardDiskRequestAfterDeviceUnderSystemIsActive()
        {
            string output = Run("DISPLAY:\nNone.\n\nSYSTEM:\n[DRIVER] \\Device\\HarddiskVolume2\\burn.exe (PID 12)\n");
            Assert.Equal("burner is active\n", output);
        }

        [Fact]
        public void HdAudioRequestWithoutDeviceIsActive()
        {
            string output = Run("SYSTEM:\n[DRIVER] HDAudio Bus Driver\nAn audio stream is in use.\n");
            Assert.Equal("burner is active\n", output);
        }

        [Fact]
        public void RequestsOnlyBeforeSystemAreNotActiveAndVerbosePrintsTheLowercasedReport()
        {
            string report = "DISPLAY:\n[DRIVER] \\Device\\HarddiskVolume1\nSYSTEM:\nNone.\n";
            Assert.Equal("burner not active\n", Run(report));
            Assert.Equal("burner not active\n" + report.ToLower() + "\n", Run(report, "-V"));
        }
    }
}
