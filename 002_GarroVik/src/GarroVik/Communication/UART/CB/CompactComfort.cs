/*
 * Connects to a control box over a serial port by passing the port, EDevice.COMPACT_3 and the
 * identifier "COMPACT-3" to UnknownXCPOnUARTControlbox, which does all further handling.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    /// <summary>
    /// Wrapper class for connection to a CompactComfort control box.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class CompactComfort : UnknownXCPOnUARTControlbox
    {
        #region Class members

        internal const string C_CONTROLBOX_IDENTIFIER = "COMPACT-3";

        /// <summary>
        /// The eco variants differ from the primary identifier only by an inserted "-e" or "-e+"
        /// segment, and the base receives neither of them.
        /// </summary>
        internal const string C_CONTROLBOX_ECO_IDENTIFIER = "COMPACT-e-3";

        internal const string C_CONTROLBOX_ECO_PLUS_IDENTIFIER = "COMPACT-e+-3";

        #endregion

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.COMPACT_3;

        public CompactComfort(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.COMPACT_3, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
