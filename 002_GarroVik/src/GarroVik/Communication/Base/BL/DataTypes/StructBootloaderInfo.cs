/*
 * Holds what is known about a bootloader instance: its type, firmware version, controller model,
 * multi-device and multicast flags, plus an untyped extra object. The bool constructor fills
 * neutral defaults, and ToFullString renders the values as tab-aligned label lines.
 */
using GarroVik.Communication.Base.DataTypes;
using System;
using System.ComponentModel;
using System.Text;
using System.Xml.Serialization;

namespace GarroVik.Communication.Base.BL.DataTypes
{
    /// <summary>
    /// General Bootloader Instance Information
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct StructBootloaderInfo
    {
        public StructBootloaderInfo(StructBootloaderInfo other)
        {
            // Struct assignment copies every field at once; Version and the extra-info object stay
            // shared references, not clones.
            this = other;
        }
        /// <summary>
        /// Sets the same defaults whatever bInit holds.
        /// </summary>
        public StructBootloaderInfo(bool bInit)
        {
            this.BootloaderType = EBootloader.None;
            this.SWVersion = new Version(0, 0, 0, 0);
            this.MCUModel = EMCUModel.UNKNOWN;
            this.SpecificBootloaderInfo = new object();
            this.MultiDeviceSupport = false;
            this.MultiCastSupport = false;
        }
        public EBootloader BootloaderType { get; internal set; }
        public bool MultiDeviceSupport { get; internal set; }
        public bool MultiCastSupport { get; internal set; }
        public Version SWVersion { get; internal set; }
        /// <remarks>The main type of this object depends on  <see cref="EBootloader"/>. Type argument should be the enum class EMicroControllers or EMCUModel. If the EBootloader is not specified, value should be <see cref="EMCUModel.UNKNOWN"/></remarks>
        public Enum MCUModel { get; internal set; }
        public object SpecificBootloaderInfo { get; internal set; }
        public string ToFullString()
        {
            StringBuilder full = new StringBuilder();

            // Tab counts shrink as labels grow so values roughly align; the longest label,
            // MultiDeviceSupport, gets one tab.
            full.AppendLine("Type:" + new string('\t', 3) + "Bootloader");
            full.AppendLine("BootloaderType:" + new string('\t', 2) + this.BootloaderType.ToString());
            // The null-conditional makes a null version or model print as empty text after its
            // label.
            full.AppendLine("SWVersion:" + new string('\t', 2) + this.SWVersion?.ToString());
            full.AppendLine("MCUModel:" + new string('\t', 2) + this.MCUModel?.ToString());
            full.AppendLine("MultiDeviceSupport:" + new string('\t', 1) + this.MultiDeviceSupport.ToString());
            full.AppendLine("MultiCastSupport:" + new string('\t', 2) + this.MultiCastSupport.ToString());
            return full.ToString();
        }
    }
}
