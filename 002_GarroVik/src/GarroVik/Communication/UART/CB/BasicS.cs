/*
 * Declares the BasicS controlbox type, which adds no behaviour of its own and passes its port
 * wrapper, EDevice.BasicS and the identifier "BasicS" to the UnknownXCPOnUARTControlbox base.
 */
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.UART.CB
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class BasicS : UnknownXCPOnUARTControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "BasicS";
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.BasicS;

        public BasicS(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
