using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.DataTypes;
using System.ComponentModel;

namespace GarroVik.Communication.UART.CB
{
    /// <summary>
    /// Only C_CONTROLBOX_IDENTIFIER is passed to the base; the alternative and eco identifiers are
    /// constants here and are never passed to the base class.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class CBCKB : UnknownXCPOnUARTControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "CBC-KB";
        /// <summary>
        /// This has the same value as the primary identifier.
        /// </summary>
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "CBC-KB"; //Can be used, if device or controlbox reports an alternative ID string
        internal const string C_CONTROLBOX_ECO_IDENTIFIER = "CBC-KB-e"; //Can be used, if device or controlbox reports an alternative ID string
        internal const string C_CONTROLBOX_ECO_PLUS_IDENTIFIER = "CBC-KB-e+"; //Can be used, if device or controlbox reports an alternative ID string
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.CBCKB;

        public CBCKB(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
