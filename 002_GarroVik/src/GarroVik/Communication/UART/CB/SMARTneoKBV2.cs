/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMARTneoKBV2 and the
 * identifier "SMARTneo2G-KB" to UnknownXCPOnUARTControlbox.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMARTneoKBV2 : UnknownXCPOnUARTControlbox
    {
        #region Class members

        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo2G-KB";

        /// <summary>
        /// The numbered variants append "-1" or "-2" to C_CONTROLBOX_IDENTIFIER.
        /// </summary>
        internal const string C_CONTROLBOX_KB1_IDENTIFIER = "SMARTneo2G-KB-1";

        internal const string C_CONTROLBOX_KB2_IDENTIFIER = "SMARTneo2G-KB-2";

        #endregion


        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoKBV2;

        public SMARTneoKBV2(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoKBV2, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// Empty apart from the implicit call to the base Finalize.
        /// </summary>
        ~SMARTneoKBV2()
        {
        }

    }
}
