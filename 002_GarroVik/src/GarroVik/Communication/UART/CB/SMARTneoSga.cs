/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMARTneoSga and the
 * identifier "SMARTneo-sga" to UnknownXCPOnUARTControlbox. The numbered variants "-1" and "-2" are
 * declared but are not passed on.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMARTneoSga : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMARTneo_sga: "SMARTneo-sga"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo-sga";

        /// <summary>
        /// Identifier SMARTneo-sga-1
        /// </summary>
        internal const string C_CONTROLBOX_1_IDENTIFIER = "SMARTneo-sga-1";

        /// <summary>
        /// Identifier SMARTneo-sga-2
        /// </summary>
        internal const string C_CONTROLBOX_2_IDENTIFIER = "SMARTneo-sga-2";

        #endregion

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoSga;

        /// <summary>
        /// Only C_CONTROLBOX_IDENTIFIER and the fixed EDevice value are handed to the base.
        /// </summary>
        public SMARTneoSga(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoSga, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// Empty apart from the implicit call to the base Finalize.
        /// </summary>
        ~SMARTneoSga()
        {
        }
    }
}
