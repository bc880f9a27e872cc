using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.UART.Base;

namespace GarroVik.Communication.UART.CB
{
    /// <summary>
    /// Everything beyond the device enum and identifier passed to the constructor is inherited from
    /// UnknownXCPOnUARTControlbox.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class VICI_ABF : UnknownXCPOnUARTControlbox
    {

        #region Constants

        /// <summary>
        /// Port ownership stays with the caller. The instance is only handed to the base class.
        /// </summary>
        public VICI_ABF(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance , EDevice.VICI_ABF,C_CONTROLBOX_IDENTIFIER)
        {
        }
        ~VICI_ABF()
        {
            // No destructor needed.
        }

        /// <summary>
        /// The identifier of the control box.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "VICI-ABF";

        /// <summary>
        /// The enum value of the control box.
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.VICI_ABF;

        #endregion
    }
}
