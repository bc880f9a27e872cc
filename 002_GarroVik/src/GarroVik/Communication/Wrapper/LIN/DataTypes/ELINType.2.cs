/*
 * LIN layer types 0 to 3. None is 0, the default of an unset value.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.LIN.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ELINType
    {
        None = 0,
        UART = 1,
        LIN_Master = 2,
        LIN_Slave = 3
    }
}
