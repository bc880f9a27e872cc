using System;

namespace GarroVik.Communication.Base.BL.DataTypes
{
    /// <summary>
    /// Extra bootloader information a Cypress bootloader may report besides the silicon id
    /// (held raw, with the version it names).
    /// </summary>
    public struct SCypressExtendedBootloaderInfo
    {
        public SCypressExtendedBootloaderInfo(byte[] aRawData)
        {
            this.RawData = aRawData ?? new byte[0];
            this.Version = (this.RawData.Length >= 2) ? new Version(this.RawData[0], this.RawData[1]) : new Version(0, 0);
        }

        public byte[] RawData { get; }

        public Version Version { get; }
    }
}
