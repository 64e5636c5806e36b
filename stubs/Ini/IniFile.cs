// Stand-in for the outside Ini.IniFile class, which wrapped Windows' profile API
// (GetPrivateProfileString, WritePrivateProfileString, WritePrivateProfileSection). Linux lacks
// that API, so this managed replacement keeps the behaviour FenraTec relies on: section and key
// names are case-insensitive, a missing key reads as "", a read drops one pair of surrounding
// double quotes, a null value deletes the key, and every write saves the file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Ini
{
    public class IniFile
    {
        public string path;

        public IniFile(string INIPath)
        {
            path = INIPath;
        }

        List<string> Load(out Encoding encoding)
        {
            var lines = new List<string>();
            encoding = new UTF8Encoding(false);
            if (!File.Exists(path))
                return lines;
            // The file keeps its encoding: UTF-16 or UTF-8 with a byte order mark, else UTF-8.
            byte[] data = File.ReadAllBytes(path);
            if (data.Length >= 2 && data[0] == 0xFF && data[1] == 0xFE)
                encoding = Encoding.Unicode;
            else if (data.Length >= 3 && data[0] == 0xEF && data[1] == 0xBB && data[2] == 0xBF)
                encoding = Encoding.UTF8;
            using (var reader = new StreamReader(new MemoryStream(data), encoding, true))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                    lines.Add(line);
            }
            return lines;
        }

        static bool IsSection(string line, string section)
        {
            string t = line.Trim();
            return t.StartsWith("[") && t.EndsWith("]") &&
                   string.Equals(t.Substring(1, t.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase);
        }

        // The section's header line and the index after its last line; -1 when it is absent.
        static int FindSection(List<string> lines, string section, out int end)
        {
            end = -1;
            for (int i = 0; i < lines.Count; i++)
            {
                if (!IsSection(lines[i], section))
                    continue;
                end = i + 1;
                while (end < lines.Count && !lines[end].Trim().StartsWith("["))
                    end++;
                return i;
            }
            return -1;
        }

        // As FindSection, but an absent section is first added at the end of the file.
        static int FindOrAddSection(List<string> lines, string section, out int end)
        {
            int start = FindSection(lines, section, out end);
            if (start >= 0)
                return start;
            lines.Add("[" + section + "]");
            end = lines.Count;
            return lines.Count - 1;
        }

        static int FindKey(List<string> lines, int start, int end, string key)
        {
            for (int i = start + 1; i < end; i++)
            {
                int eq = lines[i].IndexOf('=');
                if (eq > 0 && string.Equals(lines[i].Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase))
                    return i;
            }
            return -1;
        }

        public void IniWriteValue(string Section, string Key, string Value)
        {
            Encoding encoding;
            List<string> lines = Load(out encoding);
            int end;
            if (Value == null && FindSection(lines, Section, out end) < 0)
                return;
            int start = FindOrAddSection(lines, Section, out end);
            int at = FindKey(lines, start, end, Key);
            if (Value == null)
            {
                if (at >= 0)
                    lines.RemoveAt(at);
            }
            else if (at >= 0)
                lines[at] = Key + "=" + Value;
            else
            {
                // A new key goes after the section's last entry, before any blank lines.
                int insert = end;
                while (insert > start + 1 && lines[insert - 1].Trim().Length == 0)
                    insert--;
                lines.Insert(insert, Key + "=" + Value);
            }
            File.WriteAllLines(path, lines.ToArray(), encoding);
        }

        public string IniReadValue(string Section, string Key)
        {
            Encoding encoding;
            List<string> lines = Load(out encoding);
            int end;
            int start = FindSection(lines, Section, out end);
            int at = start < 0 ? -1 : FindKey(lines, start, end, Key);
            if (at < 0)
                return "";
            string value = lines[at].Substring(lines[at].IndexOf('=') + 1).Trim();
            if (value.Length >= 2 && value.StartsWith("\"") && value.EndsWith("\""))
                value = value.Substring(1, value.Length - 2);
            return value;
        }

        /// <summary>Replaces the section's entries with Data, whose lines are key=value pairs.</summary>
        public void IniWriteSection(string Section, string Data)
        {
            Encoding encoding;
            List<string> lines = Load(out encoding);
            int end;
            int start = FindOrAddSection(lines, Section, out end);
            lines.RemoveRange(start + 1, end - start - 1);
            string[] entries = (Data ?? "").Split(new[] { '\0', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < entries.Length; i++)
                lines.Insert(start + 1 + i, entries[i].TrimEnd('\r'));
            File.WriteAllLines(path, lines.ToArray(), encoding);
        }
    }
}
