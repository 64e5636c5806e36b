/*
 * Reads the first processor's speed, vendor, name and identifier from the local machine registry
 * once, at construction, and keeps each as the raw registry object. Any failure, such as the key
 * being absent, is swallowed and leaves the unread fields null.
 */
using System;

using Microsoft.Win32;

namespace UPPMX
{
    public class CCPUInfo
    {
        public object cpuSpeed, cpuType,Identifier, ProcessorNameString;
        public CCPUInfo()
        {
            try
            {
                RegistryKey regkey = Registry.LocalMachine;
                regkey = regkey.OpenSubKey(@"HARDWARE\DESCRIPTION\System\CentralProcessor\0");
                this.cpuSpeed   = regkey.GetValue("~MHz");
                this.cpuType    = regkey.GetValue("VendorIdentifier");//GenuineIntel
                this.ProcessorNameString = regkey.GetValue("ProcessorNameString");//Intel Pentium(R) M processor 2.13GHz
                this.Identifier = regkey.GetValue("Identifier");//            Intel64 Family 6 Model 23 Stepping 10
                regkey.Close();
            }
            catch (Exception) { }
        }
    }
}
