/*
 * Ties the AiO paddle to the shared PDP handset base. It adds no behaviour and only hands the port
 * wrapper and its three constants to the base constructor.
 */
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// All-in-one paddle hand control on LIN (PDP protocol).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class AiOPaddle_LIN : UnknownPDPHandsetDevice
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "AiO Paddle";

        internal const EDevice C_CONTROLBOX_ENUM = EDevice.AiO_PADDLE_LIN;

        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;

        /// <summary>
        /// The base receives the device class first, then the enum value, then the identifier text.
        /// </summary>
        public AiOPaddle_LIN(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
