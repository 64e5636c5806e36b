/*
 * Registers a Windows Sidebar gadget for the current user, or unregisters it when run with /R, by
 * editing the Sidebar's Settings.ini under local application data. Main reads the command line,
 * then either calls RemoveUserGadget or calls AddUserGadget unless the stored AuGdone flag shows a
 * past success and /F is absent. Both edits scan numbered gadget sections plus the Root list of
 * section keys, then restart the sidebar process so it reloads the file.
 */
#region

using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

#endregion

namespace FenraTec
{
    internal static class Program
    {
        /// <summary>
        /// Upper bound for both scans: gadget sections 1 to 49 and Root keys Section0 to Section49.
        /// </summary>
        public const int MaxSection = 50;

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        private static void Main()
        {
            // Any exception ends the program quietly, including a null ProgramFiles variable
            // reaching ToLower or Path.Combine.
            try
            {
                bool doRemove = false;
                bool force = false;

                // named arguments
                string[] args = Environment.GetCommandLineArgs();
                // Both switches are read from args[1], so at most one of them can apply.
                if (args.Length > 1 && args[1].ToUpper() == "/F") // force install
                    force = true;
                if (args.Length > 1 && args[1].ToUpper() == "/R") // remove on update
                    doRemove = true;

                if (doRemove)
                {
                    RemoveUserGadget();
                    Application.Exit();
                    return;
                }


                // The flag is written only after a successful add, so a failed attempt runs again
                // on the next launch.
                if (!force)
                {
                    if (svifNS.svif.GetUserNamedString("AuGdone") == "1")
                    {
                        Application.Exit();
                        return; // done before
                    }
                }

                bool ok = AddUserGadget();
                if (ok)
                {
                    svifNS.svif.SetUserNamedString("AuGdone", "1");
                }
                else
                {
                    // No entry was added, so the sidebar is only started if it isn't already
                    // running.
                    StartSideBar(true);
                }
                Application.Exit();
            }
            catch (Exception)
            {
            }
        }

        private static bool AddUserGadget()
        {
            string userDataPath = GetUserDataPath();
            if (!Directory.Exists(userDataPath))
            {
                return false;
            }

            string fn = Path.Combine(userDataPath, "Settings.ini");
            if (!File.Exists(fn))
            {
                return false;
            }

            var ini = new Ini.IniFile(fn);
            // check if already installed:  search for gadgetname in all sections
            int sectionToAdd = -1;
            // One pass does two jobs: it aborts if the gadget is already listed and it remembers
            // the first empty section. With sections 1 and 2 in use and 3 empty, sectionToAdd is
            // 3.
            for (int section = 1; section < MaxSection; section++)
            {
                string sectionCheck = string.Format("Section {0}", section);
                string s = ini.IniReadValue(sectionCheck, "PrivateSetting_GadgetName");
                if (s != null && s.Length > 0)
                {
                    if (s.ToLower().Contains("faecoaware.gadget"))
                    {
                        // A match in any section stops the install even when an empty slot was
                        // seen earlier.
                        return false; // if match, abort install
                    }
                }
                else
                {
                    // only use first slot if not found
                    if (sectionToAdd == -1)
                    {
                        sectionToAdd = section;
                    }
                }
            }

            if (sectionToAdd == -1)
            {
                return false;
            }
            string strProgramFiles = GetProgramFilesDir();
            // The path is stored lowercased and escaped: "C:\Program Files" becomes
            // "c:%5cprogram%20files", then the gadget path below is appended in quotes.
            strProgramFiles = strProgramFiles.ToLower().Replace("\\", "%5c").Replace(" ", "%20");

            ini.IniWriteValue(string.Format("Section {0}", sectionToAdd), "PrivateSetting_GadgetName",
                              "\"" + strProgramFiles + "%5CWindows%20Sidebar%5CGadgets%5CFAEcoAware.Gadget\"");
            ini.IniWriteValue(string.Format("Section {0}", sectionToAdd), "PrivateSetting_Enabled", "\"true\"");
            
            // root section contains list of sections
            int rootSection = -1;
            // Root keys start at Section0, unlike the gadget sections, which start at 1.
            for (int section = 0; section < MaxSection; section++)
            {
                string s = ini.IniReadValue("Root", string.Format("Section{0}", section));
                if (s == null || s.Length == 0)
                {
                    rootSection = section;
                    break;
                }
            }
            if (rootSection == -1)
            {
                // By this point the gadget section has been written, so a full Root list leaves
                // that section in place.
                return false;
            }
            ini.IniWriteValue("Root", string.Format("Section{0}", rootSection), string.Format("\"{0}\"", sectionToAdd));
            // The argument is false, so the sidebar is started even if no instance was running.
            RestartSidebar(false);
            return true;
        }

        private static bool RemoveUserGadget()
        {
            string userDataPath = GetUserDataPath();
            if (!Directory.Exists(userDataPath))
            {
                return false;
            }

            string fn = Path.Combine(userDataPath, "Settings.ini");
            if (!File.Exists(fn))
            {
                return false;
            }
            var ini = new Ini.IniFile(fn);
            // check if already installed:  search for gadgetname in all sections
            for (int section = 1; section < MaxSection; section++)
            {
                string sectionCheck = string.Format("Section {0}", section);
                string s = ini.IniReadValue(sectionCheck, "PrivateSetting_GadgetName");
                if (s != null && s.Length > 0)
                {
                    if (s.ToLower().Contains("faecoaware.gadget"))
                    {
                        // remove from root list
                        for (int idx = 0; idx < MaxSection; idx++)
                        {
                            string s2 = ini.IniReadValue("Root", string.Format("Section{0}", idx));
                            // Compares the Root value with the plain section number, e.g. "3",
                            // with no quotes.
                            if (s2 != null && s2 == section.ToString(CultureInfo.InvariantCulture))
                            {
                                ini.IniWriteValue("Root", string.Format("Section{0}", idx), null);
                                // Only the first Root key pointing at this section is cleared.
                                break;
                            }
                        }
                        // "remove" section (as good as possible
                        ini.IniWriteSection(string.Format("Section {0}", section), "");
                        // The argument is true, so the sidebar is started again only if a running
                        // instance was killed.
                        RestartSidebar(true);
                        return true;
                    }
                }
            }
            // Nothing matched, so the file is left unchanged and the sidebar untouched.
            return false;
        }

        public static void StartSideBar(bool checkIfRunning)
        {
            // check if running
            if (checkIfRunning)
            {
                // The process name is matched without the .exe extension.
                Process[] sbRunning = Process.GetProcessesByName("sidebar");
                if (sbRunning.Length > 0)
                {
                    return; // already running
                }
            }
            string programFiles = GetProgramFilesDir();
            string sidebarPath = Path.Combine(programFiles, "Windows Sidebar\\sidebar.exe");
            // Builds <ProgramFiles>\Windows Sidebar\sidebar.exe from the environment variable.
            Process.Start(sidebarPath);
        }

        public static void RestartSidebar(bool onlyIfRunning)
        {
            try
            {
                bool anyKilled = false;
                Process[] sidebarProcesses = Process.GetProcessesByName("sidebar");
                // Each kill is tried separately, so one failure doesn't stop the rest or prevent
                // the restart.
                for (int nIndex = 0; nIndex < sidebarProcesses.Length; nIndex++)
                {
                    try
                    {
                        sidebarProcesses[nIndex].Kill();
                        anyKilled = true;
                    }
                    catch (Exception)
                    {
                    }
                }
                // Restarts when an instance was killed, or always when onlyIfRunning is false.
                if (anyKilled || !onlyIfRunning)
                {
                    StartSideBar(false);
                }
            }
            catch (Exception) {}
        }

        public static string GetProgramFilesDir()
        {
            return Environment.GetEnvironmentVariable("ProgramFiles");
        }

        public static string GetUserDataPath()
        {
            string result = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
            result = Path.Combine(result, "Microsoft\\Windows Sidebar");

            return result;
        }
    }
}
