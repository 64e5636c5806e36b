using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Win32;
using svifNS;

namespace UPPMX.Tests
{
    // Log files of the tests' own in the program folder, on an empty registry.
    public static class Fixture
    {
        public const string Reg = " Balanced 1800 0 100 600 900 3600 40 300";
        public const string Low = " Power_saver 900 0 40 300 600 1800 25 120";

        public static void Reset(bool hwInitDone = true)
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\svif", false);
            Registry.LocalMachine.DeleteSubKeyTree("HARDWARE", false);
            Registry.LocalMachine.DeleteSubKeyTree("SYSTEM", false);
            File.Delete(svif.fgetgProgramDir() + "_EcoDat.log");
            File.Delete(svif.fgetgProgramDir() + "_EcoDatSum.log");
            if (hwInitDone)
                svif.WriteSetting("DidHWInit", "true");
        }

        public static void WriteHardware(string cpuName, int widthCm, int heightCm)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"HARDWARE\DESCRIPTION\System\CentralProcessor\0"))
                key.SetValue("ProcessorNameString", cpuName);
            byte[] edid = new byte[128];
            edid[21] = (byte)widthCm;
            edid[22] = (byte)heightCm;
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SYSTEM\CurrentControlSet\Enum\DISPLAY\GEN0001\1\Device Parameters"))
                key.SetValue("EDID", edid);
        }

        // A log line: local time as seconds since 1970 less its UTC offset, event, AC.
        public static string Line(DateTime time, int logEvent, string ext = "")
        {
            long secs = (long)(time - new DateTime(1970, 1, 1)).TotalSeconds -
                        (long)TimeZone.CurrentTimeZone.GetUtcOffset(time).TotalSeconds;
            return string.Format("{0:yyyyMMdd} {0:HH:mm:ss} : {1} {2} 1{3}", time, secs, logEvent, ext);
        }

        // Days of a power-save plan hour (12:00-13:00) and, but on the last, a suspended hour.
        public static void WriteDays(DateTime first, int days)
        {
            File.WriteAllLines(svif.fgetgProgramDir() + "_EcoDat.log", Enumerable.Range(0, days).SelectMany(i =>
            {
                DateTime d = first.AddDays(i);
                var lines = new[] { Line(d.AddHours(8), 1), Line(d.AddHours(8), 9, Reg), Line(d.AddHours(8), 8, Low),
                                    Line(d.AddHours(12), 2), Line(d.AddHours(13), 3) };
                return i == days - 1 ? lines : lines.Concat(new[] { Line(d.AddHours(15), 7), Line(d.AddHours(16), 5), Line(d.AddHours(18), 6) });
            }).ToArray());
        }
    }
}
