using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// The various pointer models of the MCU which set the data space
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EPointerModel
    {
        /// <summary>
        /// Near pointer model with 2 bytes (16 bit data access) and far pointer with 2 bytes (16 bit data access)
        /// </summary>
        NEAR_2_FAR_2 = 0x00,

        /// <summary>
        /// Near pointer model with 2 bytes (16 bit data access) and far pointer with 4 bytes (32 bit data access)
        /// </summary>
        NEAR_2_FAR_4 = 0x01,

        /// <summary>
        /// Near pointer model with 4 bytes (32 bit data access) and far pointer with 4 bytes (32 bit data access)
        /// </summary>
        NEAR_4_FAR_4 = 0x02
    }
}
