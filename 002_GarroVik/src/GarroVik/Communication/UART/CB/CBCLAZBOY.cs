/*
 * Declares the CBCLAZBOY controlbox type, whose constructor passes the port wrapper,
 * EDevice.CBCLAZBOY and the identifier "Flex-LAZ" to the UnknownXCPOnUARTControlbox base, which
 * holds all behaviour.
 */
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.DataTypes;
using System.ComponentModel;

namespace GarroVik.Communication.UART.CB
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class CBCLAZBOY : UnknownXCPOnUARTControlbox
    {
        /// <summary>
        /// This string, not the class name, is what the constructor hands to the base.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "Flex-LAZ";
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "CBC-ELRERIX"; //Can be used, if device or controlbox reports an alternative ID string
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.CBCLAZBOY;

        public CBCLAZBOY(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
