/*
 * Connects to a control box over a serial port by passing the port, EDevice.FLEXComfort and the
 * identifier "FlexC" to UnknownXCPOnUARTControlbox, which does the remaining handling.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    /// <summary>
    /// Wrapper class for connection to a FlexComfort control box
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class FlexComfort : UnknownXCPOnUARTControlbox
    {
        #region Class members

        internal const string C_CONTROLBOX_IDENTIFIER = "FlexC";

        /// <summary>
        /// This constant and the next one hold the same text as C_CONTROLBOX_IDENTIFIER, so a match
        /// on any of the three is a match on all of them.
        /// </summary>
        internal const string C_CONTROLBOX_TP_IDENTIFIER = "FlexC";

        internal const string C_CONTROLBOX_MERCURY_IDENTIFIER = "FlexC";

        /// <summary>
        /// Of the four identifiers, this is the only one with different text.
        /// </summary>
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "FLEX Comfort";

        #endregion

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.FLEXComfort;

        public FlexComfort(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.FLEXComfort, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
