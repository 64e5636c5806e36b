// Stand-in for the hardware entries that Windows keeps in the registry and UPPMX reads
// (CCPUInfo, CDisplayInfo): Windows is the host here. It writes them into Mono's emulated
// registry (LocalMachine: /etc/mono/registry, or the folder MONO_REGISTRY_PATH names):
// processor 0's name, vendor, identifier and speed from this machine's /proc/cpuinfo, and a
// 128-byte EDID block for a display whose width and height in cm (and model text) are given.
// Usage: hwreg.exe <width cm> <height cm> [model]
using System;
using System.IO;
using System.Text;
using Microsoft.Win32;

namespace HwReg
{
    static class Program
    {
        static string CpuInfo(string[] lines, string name)
        {
            foreach (string line in lines)
            {
                int colon = line.IndexOf(':');
                if (colon > 0 && line.Substring(0, colon).Trim() == name)
                    return line.Substring(colon + 1).Trim();
            }
            return "";
        }

        static int Main(string[] args)
        {
            int width, height;
            if (args.Length < 2 || !int.TryParse(args[0], out width) || !int.TryParse(args[1], out height))
            {
                Console.Error.WriteLine("usage: hwreg.exe <width cm> <height cm> [model]");
                return 1;
            }
            string model = args.Length > 2 ? args[2] : "GENERIC LCD";

            string[] cpu = File.ReadAllLines("/proc/cpuinfo");
            double mhz;
            double.TryParse(CpuInfo(cpu, "cpu MHz"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out mhz);
            string vendor = CpuInfo(cpu, "vendor_id");
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"HARDWARE\DESCRIPTION\System\CentralProcessor\0"))
            {
                key.SetValue("~MHz", (int)mhz, RegistryValueKind.DWord);
                key.SetValue("VendorIdentifier", vendor);
                key.SetValue("ProcessorNameString", CpuInfo(cpu, "model name"));
                key.SetValue("Identifier", string.Format("{0} Family {1} Model {2} Stepping {3}", vendor == "AuthenticAMD" ? "AMD64" : "Intel64",
                    CpuInfo(cpu, "cpu family"), CpuInfo(cpu, "model"), CpuInfo(cpu, "stepping")));
            }

            // EDID 1.3: header, version, screen size in cm (bytes 21 and 22), a monitor name
            // descriptor (bytes 90 to 107: 00 00 00 FC 00 and 13 characters), checksum in byte 127.
            byte[] edid = new byte[128];
            new byte[] { 0, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0 }.CopyTo(edid, 0);
            edid[18] = 1;
            edid[19] = 3;
            edid[21] = (byte)width;
            edid[22] = (byte)height;
            edid[93] = 0xFC;
            byte[] name = Encoding.ASCII.GetBytes((model.Length > 12 ? model.Substring(0, 12) : model + "\n").PadRight(13));
            name.CopyTo(edid, 95);
            int sum = 0;
            for (int i = 0; i < 127; i++)
                sum += edid[i];
            edid[127] = (byte)((256 - sum % 256) % 256);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SYSTEM\CurrentControlSet\Enum\DISPLAY\GEN0001\1&0&UID0\Device Parameters"))
                key.SetValue("EDID", edid, RegistryValueKind.Binary);

            Console.WriteLine("registry: processor \"{0}\", display {1} x {2} cm \"{3}\"", CpuInfo(cpu, "model name"), width, height, model);
            return 0;
        }
    }
}
