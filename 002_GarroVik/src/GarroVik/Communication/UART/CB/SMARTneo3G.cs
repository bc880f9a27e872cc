/*
 * Declares the SMARTneo3G controlbox type, which forwards its port wrapper, EDevice.SMARTneo3G and
 * the identifier "SMARTneo3G" to the UnknownXCPOnUARTControlbox base; all behaviour comes from
 * that base class.
 */
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.DataTypes;
using System.ComponentModel;

namespace GarroVik.Communication.UART.CB
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class SMARTneo3G : UnknownXCPOnUARTControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo3G";
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.SMARTneo3G;

        public SMARTneo3G(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
