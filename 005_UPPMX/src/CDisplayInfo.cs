using System;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace UPPMX
{
    /// <summary>
    /// Finds the primary display adapter through EnumDisplayDevices. Size, model text and a type
    /// label come from the first EDID block found in the registry.
    /// </summary>
    public class CDisplayInfo
    {

        #region EnumDll
        [DllImport("user32.dll")]
        private static extern bool EnumDisplayDevices(string lpDevice, uint iDevNum, ref DISPLAY_DEVICE lpDisplayDevice, uint dwFlags);

        public struct DISPLAY_DEVICE
        {
            [MarshalAs(UnmanagedType.U4)]
            public int cb;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
            public string DeviceName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string DeviceString;
            [MarshalAs(UnmanagedType.U4)]
            public DisplayDeviceStateFlags StateFlags;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string DeviceID;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string DeviceKey;
        }

        [Flags()]
        public enum DisplayDeviceStateFlags : int
        {
            AttachedToDesktop = 0x1,
            MultiDriver = 0x2,
            PrimaryDevice = 0x4,
            MirroringDriver = 0x8,
            VGACompatible = 0x10,
            Removable = 0x20,
            ModesPruned = 0x8000000,
            Remote = 0x4000000,
            Disconnect = 0x2000000
        }
        #endregion EnumDll

        public double
            width_cm,
            height_cm,
            diagonal_cm;
        public string
            regpath,
            dellstr,
            torritixDispType;
        public DISPLAY_DEVICE displayDevice;

        public CDisplayInfo()
        {
            this.regpath = this.dellstr = torritixDispType = "";
            readCurrentMonitor();
            loadinfo();
        }

        public void readCurrentMonitor()
        {
            DISPLAY_DEVICE d = new DISPLAY_DEVICE();
            // cb must hold the struct size before each call. It is set again at the end of the
            // loop because each call rewrites the struct.
            d.cb = Marshal.SizeOf(d);
            try
            {
                // The loop ends when no device exists at index id. If no device carries
                // PrimaryDevice, displayDevice keeps its default value.
                for (uint id = 0; EnumDisplayDevices(null, id, ref d, 0); id++)
                {
                    if ((d.StateFlags & DisplayDeviceStateFlags.PrimaryDevice) ==
                          DisplayDeviceStateFlags.PrimaryDevice)
                    {
                        this.displayDevice = d;
                        break;
                    }
                    d.cb = Marshal.SizeOf(d);
                }
            }
            catch (Exception) { }
        }

        private void loadinfo()
        {
            RegistryKey hkParent = null, hkParent2 = null, hk2 = null, hk3 = null;
            try
            {
                // locate the display in the registry
                hkParent = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\DISPLAY");
                // Both breaks mean only the first non-default subkey and its first instance are
                // read. A missing key throws, and the catch sets regpath to "EXCEPTION".
                foreach (string key in hkParent.GetSubKeyNames())
                {
                    // Lower-cased first, so any casing of the name is skipped.
                    if (key.ToLower() == "default_monitor") continue;
                    // pull the EDID block from the registry (this is an array of 128 bytes)
                    hkParent2 = hkParent.OpenSubKey(key);
                    foreach (string ss2 in hkParent2.GetSubKeyNames())
                    {
                        hk2 = hkParent2.OpenSubKey(ss2);
                        hk3 = hk2.OpenSubKey(@"Device Parameters");
                        byte[] edid = (byte[])hk3.GetValue("EDID");
                        // The edid[21] and edid[22] offsets within the edid block will provide you with the
                        // maximum viewable width and height of the display, but the values will vary depending
                        // on the monitor manufacturer. Typical results are 0/0, 30/0, 40/30, 35/21, 16/15.
                        // To convert the values to a diagonal, we need to multiply the proper offset by 100 
                        // for whole centimeters, and 50mm for the partial cm. Therefore, a value of 40 will yield 
                        // a maximum viewable 40cm width. 
                        // For display device sizes that we will see, we can probably assume that just the edid[22]
                        // value will be sufficient to calculate the diagonal (a=screen width, b=screen height,
                        // c=3:4 ratio for width/height, c=Squareroot(a*a+b*b)
                        this.width_cm = edid[21];
                        this.height_cm = edid[22];
                        // Takes the 7 bytes at offsets 101 to 107 as characters. Trim then drops
                        // leading and trailing spaces.
                        for (int i = 0; i < 7; i++)
                        {
                            // bytes 95-125 contain the description of the display model
                            this.dellstr += (char)edid[101 + i];
                        }
                        this.dellstr = this.dellstr.Trim();
                        this.regpath = String.Format("{0}",hk3.Name);
                        // bit[114] Feature support (b7)(b6)(b5) Display Type
                        //       b7 = 1 if mode is suspend capable
                        //       b6 = 1 if stand by capable
                        //       b5=0: mono/greyscale CCFL
                        //       b5=1: mono/greyscale WLED
                        this.torritixDispType = ((edid[114] & 0x20) == 0) ? "CCFL" : "WLED";

                        // Width and height are whole centimetres. For example, 40 and 30 give a
                        // diagonal of 50, and 0 and 0 give 0.
                        this.diagonal_cm = diagonalCalc(this.width_cm, this.height_cm);
                        break;
                    }
                    break;
                }
            }
            catch (Exception) { this.regpath = "EXCEPTION"; }
            finally
            {
                // The keys opened above are closed, also when a later one is missing.
                if (hk3 != null) hk3.Close();
                if (hk2 != null) hk2.Close();
                if (hkParent2 != null) hkParent2.Close();
                if (hkParent != null) hkParent.Close();
            }
        }

        private double diagonalCalc(double w, double h)
        {
            return Math.Sqrt(w * w + h * h);
        }
        /// <summary>
        /// For example, 50 cm gives about 19.7 inches.
        /// </summary>
        public double cmToInch(double cm) { return cm / 2.54; }
    }
}
