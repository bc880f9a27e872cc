namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    /// <summary>
    /// Control box model that reports "CBC-RENLATIX" over the serial line. Only the port is passed in,
    /// and the base class does all the protocol handling.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class CBCRenlatix : UnknownXCPOnUARTControlbox
    {
        #region Class members

        internal const string C_CONTROLBOX_IDENTIFIER = "CBC-RENLATIX";

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.CBCRenlatix;
        #endregion

        /// <summary>
        /// Passes the fixed device type and the identifier to the base class, so the caller
        /// supplies only the port.
        /// </summary>
        public CBCRenlatix(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.CBCRenlatix, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
