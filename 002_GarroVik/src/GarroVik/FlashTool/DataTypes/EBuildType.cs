using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EBuildType
    {
        /// <summary>
        /// Unset means UNKNOWN (0).
        /// </summary>
        UNKNOWN = 0,
        DEBUG = 1,
        RELEASE = 2,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        boot = 28672,
    }
}
