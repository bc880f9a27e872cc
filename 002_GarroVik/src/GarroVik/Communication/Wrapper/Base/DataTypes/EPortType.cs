using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.Base.DataTypes
{
    /// <summary>
    /// Enumeration to hold the port types that are available
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EPortType
    {
        /// <summary>
        /// default value
        /// </summary>
        UNKNOWN,
        /// <summary>
        /// „normal“ serial port
        /// </summary>
        SERIALPORT,
        /// <summary>
        /// for logicdrive
        /// </summary>
        USB2LOGICDRIVE,
        /// <summary>
        /// wrapper for logictools
        /// </summary>
        BABYLIN_II_DIRECTMODE_WRAPPER,
        /// <summary>
        /// wrapper dlls for the logiclinks 
        /// </summary>
        LOGICLINK_WRAPPER,
        /// <summary>
        /// wrapper dlls for the logiclinks with LIN bus support
        /// </summary>
        LOGICLINK_TUNNELING_LIN_WRAPPER,
        /// <summary>
        /// chantal programming
        /// </summary>
        CHANTAL,
        /// <summary>
        /// usniff logging
        /// </summary>
        USNIFF,
        /// <summary>Multiplexer boxes the USB2LOGICdrive adapter checks for.</summary>
        MULTIPLEX = 100,
        MULTIPLEX_HEATER = 101,
    }
}
