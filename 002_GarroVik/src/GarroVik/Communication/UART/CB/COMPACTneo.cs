/*
 * Declares the COMPACTneo controlbox type, internal to this assembly, which forwards its port
 * wrapper, EDevice.COMPACTneo and the identifier "COMPACTneo" to the UnknownXCPOnUARTControlbox
 * base and adds no behaviour.
 */
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.UART.CB
{
    internal class COMPACTneo : UnknownXCPOnUARTControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "COMPACTneo";
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.COMPACTneo;

        public COMPACTneo(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {

        }

        ~COMPACTneo()
        {
        }
    }
}
