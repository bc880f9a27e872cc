/*
 * Ties the GD32 paddle to the shared PDP handset base. It has no state or behaviour of its own
 * beyond passing the port wrapper and three constants to the base constructor.
 */
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// Paddle hand control with GD32 MCU on LIN (PDP protocol).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class PaddleGD32_LIN : UnknownPDPHandsetDevice
    {
        /// <summary>
        /// As internal constants, code elsewhere in the assembly can read them without an instance.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "Paddle GD32";

        internal const EDevice C_CONTROLBOX_ENUM = EDevice.PADDLE_GD32_LIN;

        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;

        public PaddleGD32_LIN(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
