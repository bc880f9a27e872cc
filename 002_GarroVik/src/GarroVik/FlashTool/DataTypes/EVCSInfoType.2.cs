using System;
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Supported Version Control Information Types
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EVCSInfoType
    {
        /// <summary>
        /// SVN version control
        /// </summary>
        SVN = 0x00,

        /// <summary>
        /// GIT version control
        /// </summary>
        GIT = 0x01
    }
}
