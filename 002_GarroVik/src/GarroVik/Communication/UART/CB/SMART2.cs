/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMART_2 and the
 * identifier "SMART-2" to UnknownXCPOnUARTControlbox. The eco identifiers are declared but are not
 * passed on.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMART2 : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMART_2: "SMART-2"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMART-2";

        internal const string C_CONTROLBOX_ECO_IDENTIFIER = "SMART-e+-2";
        internal const string C_CONTROLBOX_ECO_PLUS_IDENTIFIER = "SMART-e-2";

        #endregion

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMART_2;

        public SMART2(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMART_2, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// The finalizer body is empty. By C# rules a finalizer still calls the base class
        /// Finalize, so any base cleanup still runs.
        /// </summary>
        ~SMART2()
        {
        }

    }
}
