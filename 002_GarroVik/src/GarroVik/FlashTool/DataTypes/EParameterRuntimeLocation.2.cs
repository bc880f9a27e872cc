using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// The runtime storing location of parameters
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EParameterRuntimeLocation
    {
        /// <summary>
        /// Default value
        /// </summary>
        UNKNOWN = 0x00,

        /// <summary>
        /// store parameters in device RAM
        /// </summary>
        RAM,

        /// <summary>
        /// store parameters in device flash at runtime
        /// </summary>
        FLASH
    }
}
