/*
 * Port wrapper device types numbered 0 to 7 without gaps. UNKNOWN is 0, so a field that was never
 * set reads as UNKNOWN.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.Base.DataTypes
{
    /// <summary>
    /// Defines port wrapper device types.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EPortType
    {
        UNKNOWN = 0,
        SERIALPORT = 1,
        USB2LOGICDRIVE = 2,
        BABYLIN_II_DIRECTMODE_WRAPPER = 3,
        LOGICLINK_WRAPPER = 4,
        LOGICLINK_TUNNELING_LIN_WRAPPER = 5,
        CHANTAL = 6,
        USNIFF = 7,
    }
}
