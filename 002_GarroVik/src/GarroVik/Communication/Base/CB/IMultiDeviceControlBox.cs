using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// Interface for using LogicDrives
    /// </summary>    
    [EditorBrowsable (EditorBrowsableState.Always)]
    public interface IMultiDeviceControlBox
    {
        /// <summary>
        /// Executes a multi device search before checkin of products data.
        /// </summary>
        /// <param name="lbSlaveList">Returns a list of connected slaves</param>
        /// <param name="oResult">Returns multi device related error codes (like duplicate addresses etc. )</param>
        /// <returns>A <see cref="SCommunicationError"/> that holds the resulting error level</returns>
        SCommunicationError Search4Slaves(out List<byte[]> lbSlaveList, out EMultiDeviceErrors oResult);
    }
}
