/*
 * Runs powercfg.exe with -requests and searches its lowercased output for a "system" heading.
 * Below it, "device" followed later by "harddisk", or "hdaudio" alone, prints "burner is active";
 * otherwise it prints "burner not active".
 */
using System;
using System.Diagnostics;

namespace RunPowerCfg
{
    class Program
    {
        static void Main(string[] args)
        {
            bool debug = false;

            for (int i = 0; i < args.Length; i++)
            {
                // A "-v" in any position and any letter case turns on printing of the raw report.
                if (args[i].Equals("-v", StringComparison.InvariantCultureIgnoreCase))
                {
                    debug = true;
                }
            }

            Process p = new Process();
            p.StartInfo.UseShellExecute = false;
            p.StartInfo.RedirectStandardOutput = true;
            p.StartInfo.FileName = "powercfg.exe";
            p.StartInfo.Arguments = "-requests";
            p.Start();
            // Reading all output before WaitForExit stops a full output pipe from stalling the
            // child process. Lowercasing lets the fixed search strings match any case.
            string report = p.StandardOutput.ReadToEnd().ToLower();
            p.WaitForExit();

            bool burnerActive = false;
            int i0 = report.IndexOf("system:");
            if (i0 < 0)
            {
                // Falls back to the bare word when no "system:" label exists.
                i0 = report.IndexOf("system");
            }
            if (i0 >= 0)
            {
                // Keeps the heading position, because i0 may become -1 before the "hdaudio"
                // search.
                int i1 = i0;
                i0 = report.IndexOf("device", i0);
                if (i0 >= 0)
                {
                    // Searches only after "device", so "harddisk" must follow it.
                    i0 = report.IndexOf("harddisk", i0);
                }
                if (i0 >= 0)
                {
                    burnerActive = true;
                }
                else
                {
                    i0 = report.IndexOf("hdaudio", i1);
                    if (i0 >= 0)
                    {
                        burnerActive = true;
                    }
                }
            }

            if (burnerActive)
            {
                Console.WriteLine("burner is active");
            }
            else
            {
                Console.WriteLine("burner not active");
            }

            if (debug)
            {
                Console.WriteLine(report);
            }
        }
    }
}
