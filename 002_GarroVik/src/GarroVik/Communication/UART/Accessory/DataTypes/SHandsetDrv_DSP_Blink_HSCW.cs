/*
 * Treats one 32-bit word as a set of display flags and exposes each bit as a named bool property.
 * Data has no setter here, so its value comes from whatever fills the struct's four bytes.
 * ToString formats the mapped flags over three lines for logging or inspection.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace GarroVik.Communication.UART.Accessory.DataTypes
{
    /// <summary>
    /// Explicit layout with Size = 4 and Pack = 1 keeps the struct exactly four bytes, matching the
    /// single uint it holds.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Pack = 1, Size = 4)]
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SHandsetDrv_DSP_Blink_HSCW
    {
        /// <summary>
        /// Data sits at offset 0 and spans all four bytes.
        /// </summary>
        [FieldOffset(0)]
        private uint Data;

        /// <summary>
        /// Each property shifts Data right by its bit index and masks with 1. For example, Data =
        /// 0x00000101 makes SafeZone (bit 0) and DecimalPoint (bit 8) true.
        /// </summary>
        public bool SafeZone => Convert.ToBoolean((Data >> 0) & 1);
        public bool Preset => Convert.ToBoolean((Data >> 1) & 1);
        public bool Preset1 => Convert.ToBoolean((Data >> 2) & 1);
        public bool Preset2 => Convert.ToBoolean((Data >> 3) & 1);
        public bool Preset3 => Convert.ToBoolean((Data >> 4) & 1);
        public bool Preset4 => Convert.ToBoolean((Data >> 5) & 1);
        public bool Preset5 => Convert.ToBoolean((Data >> 6) & 1);
        public bool Preset6 => Convert.ToBoolean((Data >> 7) & 1);
        public bool DecimalPoint => Convert.ToBoolean((Data >> 8) & 1);
        public bool Inch => Convert.ToBoolean((Data >> 9) & 1);
        public bool Centimeter => Convert.ToBoolean((Data >> 10) & 1);
        public bool Max => Convert.ToBoolean((Data >> 11) & 1);
        public bool Min => Convert.ToBoolean((Data >> 12) & 1);
        public bool Unused1 => Convert.ToBoolean((Data >> 13) & 1);
        public bool Unused2 => Convert.ToBoolean((Data >> 14) & 1);
        public bool Unused3 => Convert.ToBoolean((Data >> 15) & 1);
        public bool Reset => Convert.ToBoolean((Data >> 16) & 1);
        public bool Arrow => Convert.ToBoolean((Data >> 17) & 1);
        public bool Service => Convert.ToBoolean((Data >> 18) & 1);
        public bool ContainerStop => Convert.ToBoolean((Data >> 19) & 1);
        public bool FlexMemory => Convert.ToBoolean((Data >> 20) & 1);
        public bool Ergotrainer => Convert.ToBoolean((Data >> 21) & 1);
        public bool Info => Convert.ToBoolean((Data >> 22) & 1);
        public bool Unused4 => Convert.ToBoolean((Data >> 23) & 1);
        public bool Lock => Convert.ToBoolean((Data >> 24) & 1);
        public bool PinCode => Convert.ToBoolean((Data >> 25) & 1);
        /// <summary>
        /// CMD reads bit 31. Bits 26 to 30 have no property.
        /// </summary>
        public bool CMD => Convert.ToBoolean((Data >> 31) & 1);

        public override string ToString()
        {
            // Unused1 to Unused4 are left out, so 23 flags are printed in three CRLF-separated
            // groups.
            return string.Format("SafeZ:{0},PSet:{1},PSet1:{2},PSet2:{3},PSet3:{4},PSet4:{5},PSet5:{6},PSet6:{7}\r\nDecPt:{8},Inch:{9},CM:{10},Max:{11},Min:{12},Rst:{13},Arrow:{14},Service:{15}\r\nContStp:{16},FlexMem:{17},ErgoTr:{18},Info:{19},Lock:{20},Pin:{21},CMD:{22}",
                SafeZone, Preset, Preset1, Preset2, Preset3, Preset4, Preset5, Preset6,
                DecimalPoint, Inch, Centimeter, Max, Min, Reset, Arrow, Service,
                ContainerStop, FlexMemory, Ergotrainer, Info, Lock, PinCode, CMD);
        }
    }

}
