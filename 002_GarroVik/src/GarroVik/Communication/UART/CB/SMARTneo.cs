/*
 * Connects to a control box over a serial port by passing the port, the current value of
 * C_CONTROLBOX_ENUM and the identifier "SMARTneo" to UnknownXCPOnUARTControlbox. It also declares
 * numbered, CBC-OV and suffix strings, none of which the constructor uses.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMARTneo : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMARTneo: "SMARTneo"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo";

        /// <summary>
        /// Identifier SMARTneo-1
        /// </summary>
        internal const string C_CONTROLBOX_1_IDENTIFIER = "SMARTneo-1";

        /// <summary>
        /// Identifier SMARTneo-2
        /// </summary>
        internal const string C_CONTROLBOX_2_IDENTIFIER = "SMARTneo-2";

        /// <summary>
        /// Identifier CBC-OV-1
        /// </summary>
        internal const string C_CONTROLBOX_OV1_IDENTIFIER = "CBC-OV-1";

        /// <summary>
        /// Identifier CBC-OV-2
        /// </summary>
        internal const string C_CONTROLBOX_OV2_IDENTIFIER = "CBC-OV-2";

        /// <summary>
        /// This suffix differs from the next one only in its last character. For example, appended
        /// to C_CONTROLBOX_OV1_IDENTIFIER it gives "CBC-OV-1-C2.1".
        /// </summary>
        internal const string C_CONTROLBOX_OV_SENSORENABLED_SUFFIX = "-C2.1";

        internal const string C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX = "-C2.0";

        #endregion

        /// <summary>
        /// This is a static field, not a const or readonly value, and the constructor reads it on
        /// every construction. Assigning it therefore changes the EDevice passed for every instance
        /// created afterward.
        /// </summary>
        internal static EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneo;

        public SMARTneo(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
        ~SMARTneo()
        {
        }
    }
}
