using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using Xunit;

namespace FenraTec.Tests
{
    // Runs FenraTec.exe as the README does, with a settings folder and registry of the test's own
    // and the Sidebar stand-in under ProgramFiles.
    public class FenraTecTests : IDisposable
    {
        readonly string home = Path.Combine(Path.GetTempPath(), "fenratec-" + Guid.NewGuid().ToString("N"));
        readonly string ini;
        readonly string programFiles;

        public FenraTecTests()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "GamesGraphicsMedia.slnx")))
                root = Path.GetDirectoryName(root.TrimEnd('/'));
            programFiles = Path.Combine(root, "stubs", "sidebar", "bin", "ProgramFiles");
            string dir = Path.Combine(home, "Microsoft", "Windows Sidebar");
            Directory.CreateDirectory(dir);
            ini = Path.Combine(dir, "Settings.ini");
            KillSidebars();
        }

        public void Dispose()
        {
            KillSidebars();
            Directory.Delete(home, true);
        }

        [DllImport("libc")]
        static extern int prctl(int option, IntPtr arg2, IntPtr arg3, IntPtr arg4, IntPtr arg5);

        [DllImport("libc")]
        static extern int waitpid(int pid, IntPtr status, int options);

        static FenraTecTests()
        {
            // The Sidebars that FenraTec starts outlive it: the test host adopts them
            // (PR_SET_CHILD_SUBREAPER), so that a killed one is reaped at once and is not seen
            // running as a zombie.
            prctl(36, (IntPtr)1, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
        }

        static Process[] Sidebars()
        {
            foreach (Process p in Process.GetProcessesByName("sidebar"))
                waitpid(p.Id, IntPtr.Zero, 1);
            return Process.GetProcessesByName("sidebar");
        }

        static void KillSidebars()
        {
            foreach (Process p in Sidebars())
            {
                p.Kill();
                for (int i = 0; i < 50 && waitpid(p.Id, IntPtr.Zero, 1) == 0; i++)
                    Thread.Sleep(20);
            }
        }

        ProcessStartInfo Start(string program, string args)
        {
            var info = new ProcessStartInfo("mono", "\"" + program + "\" " + args) { UseShellExecute = false };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            info.EnvironmentVariables["ProgramFiles"] = programFiles;
            info.EnvironmentVariables["XDG_DATA_HOME"] = home;
            info.EnvironmentVariables["HOME"] = home;
            return info;
        }

        void Run(string args = "")
        {
            using (Process p = Process.Start(Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FenraTec.exe"), args)))
                p.WaitForExit();
            WaitForSidebar();
        }

        static void WaitForSidebar()
        {
            for (int i = 0; i < 50 && Sidebars().Length == 0; i++)
                Thread.Sleep(100);
        }

        const string Gadget = "PrivateSetting_GadgetName=\"c:%5cprogram%20files%5CWindows%20Sidebar%5CGadgets%5CFAEcoAware.Gadget\"";

        [Fact]
        public void InstallTakesTheFirstFreeSectionAndRootSlotOnceThenForceInstallsAgain()
        {
            string before = "[Root]\nSection0=\"1\"\nSection1=\"3\"\n\n[Section 1]\nPrivateSetting_GadgetName=\"Clock.Gadget\"\n\n" +
                            "[Section 3]\nPrivateSetting_GadgetName=\"Weather.Gadget\"\n";
            File.WriteAllText(ini, before);

            Run();

            string after = File.ReadAllText(ini);
            string encoded = programFiles.ToLower().Replace(" ", "%20");
            Assert.Contains("[Section 2]\nPrivateSetting_GadgetName=\"" + encoded + "%5CWindows%20Sidebar%5CGadgets%5CFAEcoAware.Gadget\"\nPrivateSetting_Enabled=\"true\"\n", after);
            Assert.Contains("Section1=\"3\"\nSection2=\"2\"\n", after);
            Assert.Single(Sidebars());

            // The done flag keeps a second run from writing; /F installs regardless.
            File.WriteAllText(ini, before);
            Run();
            Assert.Equal(before, File.ReadAllText(ini));
            Run("/f");
            Assert.Equal(after, File.ReadAllText(ini));
        }

        [Fact]
        public void AnAlreadyListedGadgetOrAMissingFileWritesNothingAndOnlyStartsTheSidebar()
        {
            Run();
            Assert.False(File.Exists(ini));
            Assert.Single(Sidebars());

            string before = "[Root]\nSection0=\"2\"\n\n[Section 2]\n" + Gadget + "\n";
            File.WriteAllText(ini, before);
            int pid = Sidebars()[0].Id;
            Run("/F");
            Assert.Equal(before, File.ReadAllText(ini));
            Assert.Equal(pid, Sidebars().Single().Id);
        }

        [Fact]
        public void RemoveEmptiesTheGadgetSectionClearsItsQuotedRootEntryAndRestartsTheSidebar()
        {
            File.WriteAllText(ini, "[Root]\nSection0=\"1\"\nSection1=\"2\"\n\n[Section 1]\nPrivateSetting_GadgetName=\"Clock.Gadget\"\n\n" +
                                   "[Section 2]\n" + Gadget + "\nPrivateSetting_Enabled=\"true\"\n");
            Process.Start(Path.Combine(programFiles, "Windows Sidebar", "sidebar.exe")).Dispose();
            WaitForSidebar();
            int pid = Sidebars().Single().Id;

            Run("/R");

            Assert.Equal("[Root]\nSection0=\"1\"\n\n[Section 1]\nPrivateSetting_GadgetName=\"Clock.Gadget\"\n\n[Section 2]\n", File.ReadAllText(ini));
            Assert.NotEqual(pid, Sidebars().Single().Id);
        }
    }
}
