/*
 * Connects to a control box over a serial port by passing the port, the current value of
 * C_CONTROLBOX_ENUM and the identifier "SMARTneo2G" to UnknownXCPOnUARTControlbox. It also
 * declares numbered, CBC-OV and suffix strings that the constructor does not use.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMARTneoV2 : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMARTneo2G: "SMARTneo2G"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo2G";

        /// <summary>
        /// Identifier SMARTneo2G-1
        /// </summary>
        internal const string C_CONTROLBOX_1_IDENTIFIER = "SMARTneo2G-1";

        /// <summary>
        /// Identifier SMARTneo2G-2
        /// </summary>
        internal const string C_CONTROLBOX_2_IDENTIFIER = "SMARTneo2G-2";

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
        /// to C_CONTROLBOX_OV2_IDENTIFIER it gives "CBC-OV-2-C2.1".
        /// </summary>
        internal const string C_CONTROLBOX_OV_SENSORENABLED_SUFFIX = "-C2.1";

        internal const string C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX = "-C2.0";

        #endregion

        /// <summary>
        /// This is a static field that is not readonly, and it is read on each construction. An
        /// assignment to it changes the EDevice of every instance created afterward.
        /// </summary>
        internal static EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoV2;

        public SMARTneoV2(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// Empty apart from the implicit call to the base Finalize.
        /// </summary>
        ~SMARTneoV2()
        {
        }
    }
}
