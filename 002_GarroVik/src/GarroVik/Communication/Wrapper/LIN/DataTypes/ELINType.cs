/*
 * LIN layers a port can use; implicit values run 0 to 3, so default is None.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.LIN.DataTypes
{
    /// <summary>
    /// lin layer
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ELINType
    {
        None,
        UART,
        LIN_Master,
        LIN_Slave
    }
}
