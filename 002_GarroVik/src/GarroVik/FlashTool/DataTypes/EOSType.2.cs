using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Supported OS types
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EOSType
    {
        /// <summary>
        /// default value if no OS is used
        /// </summary>
        UNKNOWN = 0x00,

        /// <summary>
        /// ROK OS
        /// </summary>
        ROK = 0x01,

        /// <summary>
        /// The free RTOS operating system
        /// </summary>
        FREERTOS = 0x02,

        /// <summary>
        /// The SimpleOS operating system
        /// </summary>
        SIMPLEOS = 0x03
    }
}
