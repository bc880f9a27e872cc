/*
 * Connects to a control box over a serial port by passing the port, EDevice.FLEXBasic and the
 * identifier "FlexB" to UnknownXCPOnUARTControlbox.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class FlexBasic : UnknownXCPOnUARTControlbox
    {
        #region Class members

        internal const string C_CONTROLBOX_IDENTIFIER = "FlexB";

        /// <summary>
        /// It holds the same text as C_CONTROLBOX_IDENTIFIER, so a comparison against either one
        /// gives the same result.
        /// </summary>
        internal const string C_CONTROLBOX_DISPLAYNAME = "FlexB";

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.FLEXBasic;
        #endregion

        public FlexBasic(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.FLEXBasic, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
