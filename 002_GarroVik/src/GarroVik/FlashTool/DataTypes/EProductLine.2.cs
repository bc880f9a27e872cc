using System.ComponentModel;
using System.ComponentModel.Design;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Supported product lines / applications
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EProductLine
    {
        /// <summary>
        /// default value
        /// </summary>
        UNKNOWN             = 0x00,
        /// <summary>
        /// product line office
        /// </summary>
        OFFICE              = 0x01,
        /// <summary>
        /// product line home care
        /// </summary>
        HOME_CARE           = 0x02,
        /// <summary>
        /// product line handsets
        /// </summary>
        HANDSET             = 0x03,
        /// <summary>
        /// product line power supply
        /// </summary>
        PWRSUPPLY           = 0x04,
        /// <summary>
        /// used if there is no division of the applications, e.g. paintshop
        /// </summary>
        COMMON              = 0x05
    }
}
