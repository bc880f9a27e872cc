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
    }
}
