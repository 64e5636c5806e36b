/*
 * Reads the friendly name of one power scheme and its AC and DC sleep, hibernate, display-off and
 * brightness settings through the power management API. The scheme comes either as a pointer to a
 * GUID that the caller keeps alive, or as a Guid that the object copies into its own unmanaged
 * block and frees in its finalizer. Both constructors call refresh. It marshals each setting
 * identifier into unmanaged memory, reads the values straight into two CLogPowerInfo objects and
 * then frees those blocks. When the name size query fails, ACInfo and DCInfo stay null, and the
 * savings code checks for that before using them.
 */
using System;
using System.Runtime.InteropServices;

namespace UPPMX
{
    public class CPowerElt
    {
        #region dll_imports
        /// <summary>
        /// Stores a pointer to the active scheme GUID in ActivePolicyGuid; that memory is released
        /// with LocalFree.
        /// </summary>
        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerGetActiveScheme
        (
          IntPtr UserRootPowerKey,
          ref IntPtr ActivePolicyGuid
        );

        [DllImport("kernel32.dll", CallingConvention = CallingConvention.StdCall, SetLastError = true)]
        public static extern IntPtr LocalFree(IntPtr hMem);

        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerReadFriendlyName
             (
                IntPtr RootPowerKey,
                IntPtr SchemeGuid,
                IntPtr SubGroupOfPowerSettingGuid,
                IntPtr PowerSettingGuid,
                IntPtr Buffer,
                ref uint BufferSize
             );

        /// <summary>
        /// Overload taking the scheme as a Guid passed by reference instead of a pointer to
        /// unmanaged memory.
        /// </summary>
        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerReadFriendlyName
             (
                IntPtr RootPowerKey,
                ref Guid SchemeGuid,
                IntPtr SubGroupOfPowerSettingGuid,
                IntPtr PowerSettingGuid,
                IntPtr Buffer,
                ref uint BufferSize
             );


        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerWriteACValueIndex
        (
           [In] IntPtr RootPowerKey,
           [In] IntPtr SchemeGuid,
           [In] IntPtr SubGroupOfPowerSettingsGuid,
           [In] IntPtr PowerSettingGuid,
           uint AcValueIndex
        );

        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerWriteDCValueIndex
            (
               [In] IntPtr RootPowerKey,
               [In] IntPtr SchemeGuid,
               [In] IntPtr SubGroupOfPowerSettingsGuid,
               [In] IntPtr PowerSettingGuid,
               uint DcValueIndex
            );

        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerReadACValueIndex
            (
               [In] IntPtr RootPowerKey,
               [In] IntPtr SchemeGuid,
               [In] IntPtr SubGroupOfPowerSettingsGuid,
               [In] IntPtr PowerSettingGuid,
               ref uint AcValueIndex
            );
        [DllImport("powrprof.dll")]
        public static extern UInt32 PowerReadDCValueIndex
        (
           [In] IntPtr RootPowerKey,
           [In] IntPtr SchemeGuid,
           [In] IntPtr SubGroupOfPowerSettingsGuid,
           [In] IntPtr PowerSettingGuid,
           ref uint DcValueIndex
        );

        [DllImport("powrprof.dll")]
        public static extern uint PowerSetActiveScheme
        (
           [In] IntPtr UserRootPowerKey,
           [In] IntPtr SchemeGuid
        );

        #endregion dll_imports
        /// <summary>
        /// Stays null unless the second name read succeeds.
        /// </summary>
        public string schemeName;
        public CLogPowerInfo ACInfo, DCInfo;
        /// <summary>
        /// Scheme GUID pointer passed to every read in refresh.
        /// </summary>
        private IntPtr ptrGuid;
        private Guid guid;
        /// <summary>
        /// True only when this object allocated ptrGuid itself and must free it.
        /// </summary>
        private bool dofreemem;
        private void refresh()
        {
            // One Guid-sized unmanaged block per identifier, because the imports take every GUID
            // as an IntPtr. All seven are freed at the end of refresh whether or not the reads
            // succeed.
            IntPtr _subhiber = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));
            IntPtr _sleepafter = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));
            IntPtr _hiberafter = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));
            IntPtr _subvideo = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));
            IntPtr _brightness = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));
            IntPtr _subvideo2 = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));
            IntPtr _displayoff = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));


            Guid _subhiberguid =
                new Guid(0x238C9FA8, 0x0AAD, 0x41ED, 0x83, 0xF4, 0x97, 0xBE, 0x24, 0x2C, 0x8F, 0x20);
            Guid _sleepafterguid =
                new Guid(0x29F6C1DB, 0x86DA, 0x48C5, 0x9F, 0xDB, 0xF2, 0xB6, 0x7B, 0x1F, 0x44, 0xDA);
            Guid _hiberafterguid =
                new Guid(0x9D7815A6, 0x7EE4, 0x497E, 0x88, 0x88, 0x51, 0x5A, 0x05, 0xF0, 0x23, 0x64);
            Guid _subvideoguid =
                 new Guid(0x7516b95f, 0xf776, 0x4464, 0x8c, 0x53, 0x06, 0x16, 0x7f, 0x40, 0xcc, 0x99);
            Guid _brightnessguid =
                new Guid(0xADED5E82, 0xB909, 0x4619, 0x99, 0x49, 0xF5, 0xD7, 0x1D, 0xAC, 0x0B, 0xCB);
            // Same value as _subvideoguid, marshalled into its own block.
            Guid _subvideoguid2 = 
                new Guid(0x7516b95f, 0xf776, 0x4464, 0x8c, 0x53, 0x06, 0x16, 0x7f, 0x40, 0xcc, 0x99);
            // The identifiers below are used as given, paired by variable name with the subgroup
            // they are read under.
            Guid _displayoffguid = 
                new Guid(0x3C0BC021, 0xC8A8, 0x4E07, 0xA9, 0x73, 0x6B, 0x14, 0xCB, 0xCB, 0x2B, 0x7E);

            Marshal.StructureToPtr(_subhiberguid, _subhiber, true);
            Marshal.StructureToPtr(_sleepafterguid, _sleepafter, true);
            Marshal.StructureToPtr(_hiberafterguid, _hiberafter, true);
            Marshal.StructureToPtr(_subvideoguid, _subvideo, true);
            Marshal.StructureToPtr(_brightnessguid, _brightness, true);
            Marshal.StructureToPtr(_subvideoguid2, _subvideo2, true);
            Marshal.StructureToPtr(_displayoffguid, _displayoff, true);

            uint retVal;
            // A null buffer with size 0 asks only for the required byte count, which the first
            // call writes back into lpBuffSize.
            uint lpBuffSize = 0;

            retVal = PowerReadFriendlyName(IntPtr.Zero, ptrGuid,
                   IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, ref lpBuffSize);
            if (retVal == 0)
            {
                // Buffer of exactly the reported size. The name is read from it as a UTF-16
                // string, and the buffer is freed right after.
                IntPtr lpBuff = Marshal.AllocHGlobal((int)lpBuffSize);

                retVal = PowerReadFriendlyName(IntPtr.Zero, ptrGuid,
                       IntPtr.Zero, IntPtr.Zero, lpBuff, ref lpBuffSize);
                if (retVal == 0)
                {
                    schemeName = Marshal.PtrToStringUni(lpBuff);
                }
                Marshal.FreeHGlobal(lpBuff);

                // Created only after the size query succeeds, so a failed query leaves both null.
                ACInfo = new CLogPowerInfo();
                DCInfo = new CLogPowerInfo();

                // Each read writes straight into the field passed by ref. Brightness and
                // display-off come from the two copies of the video subgroup, and sleep and
                // hibernate from the subgroup held in _subhiber.
                retVal = PowerReadACValueIndex(IntPtr.Zero, ptrGuid,
                    _subvideo, _brightness, ref ACInfo.displayBrightness);
                retVal = PowerReadDCValueIndex(IntPtr.Zero, ptrGuid,
                    _subvideo, _brightness, ref DCInfo.displayBrightness);


                retVal = PowerReadACValueIndex(IntPtr.Zero, ptrGuid,
                        _subhiber, _sleepafter, ref ACInfo.sleep);
                retVal = PowerReadDCValueIndex(IntPtr.Zero, ptrGuid,
                        _subhiber, _sleepafter, ref DCInfo.sleep);
                retVal = PowerReadACValueIndex(IntPtr.Zero, ptrGuid,
                        _subhiber, _hiberafter, ref ACInfo.hiber);
                retVal = PowerReadDCValueIndex(IntPtr.Zero, ptrGuid,
                        _subhiber, _hiberafter, ref DCInfo.hiber);

                retVal = PowerReadACValueIndex(IntPtr.Zero, ptrGuid,
                        _subvideo2, _displayoff, ref ACInfo.displayOff);
                retVal = PowerReadDCValueIndex(IntPtr.Zero, ptrGuid,
                        _subvideo2, _displayoff, ref DCInfo.displayOff);
            }

            Marshal.FreeHGlobal(_subhiber);
            Marshal.FreeHGlobal(_sleepafter);
            Marshal.FreeHGlobal(_hiberafter);
            Marshal.FreeHGlobal(_subvideo);
            Marshal.FreeHGlobal(_brightness);
            Marshal.FreeHGlobal(_subvideo2);
            Marshal.FreeHGlobal(_displayoff);
        }

        /// <summary>
        /// The pointer is read only during this constructor's refresh, and the caller keeps
        /// ownership of its memory.
        /// </summary>
        public CPowerElt(IntPtr ptrGuid)
        {
            this.ptrGuid = ptrGuid;
            this.dofreemem = false;
            refresh();
        }

        /// <summary>
        /// Copies the Guid into a block this object owns; dofreemem marks that block for release in
        /// the finalizer.
        /// </summary>
        public CPowerElt(Guid guid)
        {
            this.guid = guid;
            this.ptrGuid = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Guid)));            
            Marshal.StructureToPtr(this.guid, this.ptrGuid, true);
            this.dofreemem = true;
            refresh();
        }

        /// <summary>
        /// Releases only memory this object allocated, and leaves a caller-supplied pointer alone.
        /// </summary>
        ~CPowerElt()
        {
            if (this.dofreemem)
            {
                Marshal.FreeHGlobal(this.ptrGuid);
            }
        }
    }
}
