/*
 * Ties the LogicISP D to the PDP accessory base, not the handset base the paddle classes use. It
 * only forwards the port wrapper and its three constants to the base constructor.
 */
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// LogicISP D accessory on LIN (PDP protocol).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LogicISP_D : UnknownPDPAccessoryDevice
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "LogicISP D";

        internal const EDevice C_CONTROLBOX_ENUM = EDevice.LOGIC_ISP_D;

        /// <summary>
        /// The accessory device class matches the accessory base type this class derives from.
        /// </summary>
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPAccessoryDevices;

        public LogicISP_D(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
