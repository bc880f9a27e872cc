/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMART_2_KB and the
 * identifier "SMART-2-KB" to UnknownXCPOnUARTControlbox.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    /// <summary>
    /// Wrapper class for connection to a SMART2KB control box.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMART2KB : UnknownXCPOnUARTControlbox
    {
        #region Class members

        internal const string C_CONTROLBOX_IDENTIFIER = "SMART-2-KB";

        /// <summary>
        /// The eco variants insert "-e" or "-e+" after "SMART". Of the three identifiers, only
        /// C_CONTROLBOX_IDENTIFIER reaches the base.
        /// </summary>
        internal const string C_CONTROLBOX_ECO_IDENTIFIER = "SMART-e-2-KB";

        internal const string C_CONTROLBOX_ECO_PLUS_IDENTIFIER = "SMART-e+-2-KB";

        #endregion


        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMART_2_KB;

        public SMART2KB(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMART_2_KB, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// It does no work of its own, apart from the implicit call to the base Finalize.
        /// </summary>
        ~SMART2KB()
        {
        }

    }
}
