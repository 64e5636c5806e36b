/*
 * Keeps two fixed power-plan GUIDs in unmanaged memory so they can be passed to CPowerElt. It also
 * exposes four tuning values stored through svif settings. readValues chooses a scheme pointer for
 * a PlanTypes value and builds a CPowerElt from it. The GUID buffers are allocated in the
 * constructor and freed in the finalizer, so any pointer readValues hands out is valid only while
 * this instance is alive.
 */
namespace UPPMX
{
    using System;
    using System.Runtime.InteropServices;
    using svifNS;

    public class CPowerInfo
    {
        /// <summary>
        /// Unmanaged copies of the two Guid fields below, filled once by the constructor with
        /// Marshal.StructureToPtr.
        /// </summary>
        IntPtr ptrGUID_PLAN_BALANCED;
        IntPtr ptrGUID_PLAN_SAVER;
        Guid GUID_PLAN_BALANCED;
        Guid GUID_PLAN_SAVER;

        public CPowerInfo()
        {
            ptrGUID_PLAN_BALANCED = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(System.Guid)));
            ptrGUID_PLAN_SAVER= Marshal.AllocHGlobal(Marshal.SizeOf(typeof(System.Guid)));

            GUID_PLAN_BALANCED = new System.Guid(0x381b4222, 0xf694, 0x41F0, 0x96, 0x85, 0xff, 0x5b, 0xb2, 0x60, 0xdf, 0x2e);
            GUID_PLAN_SAVER    = new System.Guid(0xa1841308, 0x3541, 0x4fab, 0xbc, 0x81, 0xf7, 0x15, 0x56, 0xf2, 0x0b, 0x4a);

            Marshal.StructureToPtr(GUID_PLAN_BALANCED, ptrGUID_PLAN_BALANCED, true);
            Marshal.StructureToPtr(GUID_PLAN_SAVER, ptrGUID_PLAN_SAVER, true);
        }

        ~CPowerInfo()
        {
            Marshal.FreeHGlobal(ptrGUID_PLAN_BALANCED);
            Marshal.FreeHGlobal(ptrGUID_PLAN_SAVER);
        }

        public static double DisplayPowerUsage
        {
            get
            {
                // A stored 0 counts as unset and is replaced by 5.5, so this property can never
                // return 0. The same rule gives 35, 0.1421 and 2.3 in the getters below.
                double val=svif.ReadSettingD("DisplayPowerUsage");
                return (val == 0 ? 5.5 : val);
            }
            set
            {
                svif.WriteSetting("DisplayPowerUsage", value);
            }
        }
        public static double ComputerPowerUsage
        {
            get
            {
                double val = svif.ReadSettingD("ComputerPowerUsage");
                return (val == 0 ? 35 : val);
            }
            set
            {
                svif.WriteSetting("ComputerPowerUsage", value);
            }
        }

        public static double KWHourCost
        {
            get
            {
                double val = svif.ReadSettingD("KWHourCost");
                return (val == 0 ? .1421 : val);
            }
            set
            {
                svif.WriteSetting("KWHourCost", value);
            }
        }

        public static double CO2Factor
        {
            get
            {
                double val = svif.ReadSettingD("CO2Factor");
                return (val == 0 ? 2.3 : val);
            }
            set
            {
                svif.WriteSetting("CO2Factor", value);
            }
        }
        /// <summary>
        /// Only the pt_current pointer is allocated by PowerGetActiveScheme, and isAlloc makes this
        /// method release it with LocalFree. The balanced and saver cases reuse this instance's
        /// buffers and free nothing. Any other value leaves p at IntPtr.Zero.
        /// </summary>
        public CPowerElt readValues(PlanTypes plan)
        {
            IntPtr p = IntPtr.Zero;
            bool isAlloc = false;
            switch (plan)
            {
                case PlanTypes.pt_current:
                    CPowerElt.PowerGetActiveScheme(IntPtr.Zero, ref p);
                    isAlloc = true;
                    break;
                case PlanTypes.pt_balanced:

                    p = ptrGUID_PLAN_BALANCED;
                    break;
                case PlanTypes.pt_saver:
                    p = ptrGUID_PLAN_SAVER;
                    break;
            }

            // Built before the LocalFree below, so CPowerElt must take what it needs from p during
            // construction.
            CPowerElt pe=new CPowerElt(p);

                    if (isAlloc)
                    {
                        CPowerElt.LocalFree(p);
                    }
            return pe;
        }
        public enum PlanTypes
        {
            pt_current,
            pt_balanced,
            pt_saver
        }
    }

}
