using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.CB.DataTypes
{
    /// <summary>
    /// Memory state of the ControlBox
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    [Flags ()]
    public enum ESingleParameterParameterizations : int
    {      
        /// <summary>
        /// Zero means no single parameter support; do not test it with HasFlag, which is always
        /// true for zero.
        /// </summary>
        NOT_SUPPORTED   = 0x00000000,       // -
        NATIVE          = 0x00000001,       // native parameterization is required
        IMAGE_MERGE     = 0x00000002,       // image merge parameterization is required

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        // Bit 30 marks them (with their own bits 16 and up), so no existing flag test matches them and the
        // names of the existing values do not change; X | marker keeps the flags of X for the tests.
        DOWNLOAD_ALL_VERIFY = 0x40010000,
        DOWNLOAD_ALL_WITHOUT_VERIFY = 0x40020000,
        Direct = 0x40030000,
        TransferFinalParameter = 0x40040000,
    }
}
