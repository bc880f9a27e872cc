using System.Collections.Generic;

namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// Callback delivering the current list of connected device information
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public delegate void delegateCBInfoUpdate(List<SConnectedDeviceInfo> lstCBInfo);
}
