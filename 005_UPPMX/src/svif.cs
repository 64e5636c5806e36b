using System;
using System.Diagnostics;
using System.Globalization;
using Microsoft.Win32;

namespace svifNS
{
    /// <summary>
    /// The product's shared helper: program folder, settings and the user's named strings (kept in
    /// the current user's registry under one key of the product), translation and the admin program.
    /// </summary>
    public static class svif
    {
        const string ProductKey = @"Software\svif";

        public static string fgetgProgramDir()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            return dir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) ? dir : dir + System.IO.Path.DirectorySeparatorChar;
        }

        static string ReadValue(string subKey, string name)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(ProductKey + @"\" + subKey))
            {
                object val = key == null ? null : key.GetValue(name);
                return val == null ? "" : val.ToString();
            }
        }

        static void WriteValue(string subKey, string name, string value)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(ProductKey + @"\" + subKey))
            {
                key.SetValue(name, value);
            }
        }

        public static string ReadSetting(string name)
        {
            return ReadValue("Settings", name);
        }

        public static double ReadSettingD(string name)
        {
            double val;
            return double.TryParse(ReadSetting(name), NumberStyles.Float, CultureInfo.InvariantCulture, out val) ? val : 0;
        }

        public static void WriteSetting(string name, string value)
        {
            WriteValue("Settings", name, value);
        }

        public static void WriteSetting(string name, double value)
        {
            WriteSetting(name, value.ToString("R", CultureInfo.InvariantCulture));
        }

        public static string GetUserNamedString(string name)
        {
            return ReadValue("UserStrings", name);
        }

        public static void SetUserNamedString(string name, string value)
        {
            WriteValue("UserStrings", name, value);
        }

        /// <summary>No translation tables ship, so the English text is returned as given.</summary>
        public static string callTRL(string text)
        {
            return text;
        }

        /// <summary>Starts the admin program, whose path is the setting AdminGUIPath, at the given page.</summary>
        public static void startAdminGUI2(int page)
        {
            string path = ReadSetting("AdminGUIPath");
            if (path.Length > 0)
            {
                Process.Start(new ProcessStartInfo(path, page.ToString(CultureInfo.InvariantCulture)) { UseShellExecute = false });
            }
        }

        public static bool fCamIsOn()
        {
            return ReadSetting("CamIsOn").ToLower() == "true";
        }
    }
}
