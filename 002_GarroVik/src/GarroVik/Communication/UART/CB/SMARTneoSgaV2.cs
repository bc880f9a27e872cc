/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMARTneoSgaV2 and the
 * identifier "SMARTneo2G" to UnknownXCPOnUARTControlbox. The numbered sga variants are declared
 * but are not passed on.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMARTneoSgaV2 : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMARTneo2G_sga: "SMARTneo2G"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo2G";

        /// <summary>
        /// Identifier SMARTneo2G-sga-1
        /// </summary>
        internal const string C_CONTROLBOX_1_IDENTIFIER = "SMARTneo2G-sga-1";

        /// <summary>
        /// Identifier SMARTneo2G-sga-2
        /// </summary>
        internal const string C_CONTROLBOX_2_IDENTIFIER = "SMARTneo2G-sga-2";

        #endregion

        /// <summary>
        /// The primary identifier "SMARTneo2G" has the same text that SMARTneoV2 passes. This
        /// EDevice value is the only argument to the base that differs between the two classes.
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoSgaV2;

        public SMARTneoSgaV2(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoSgaV2, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// Empty apart from the implicit call to the base Finalize.
        /// </summary>
        ~SMARTneoSgaV2()
        {
        }
    }
}
