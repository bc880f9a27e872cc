/*
 * Ties the Ology DMI paddle to the shared PDP handset base. The class keeps no state and passes
 * the port wrapper with its class, enum and identifier constants to the base constructor.
 */
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// DMI paddle (Ology) hand control with GD32 MCU on LIN (PDP protocol).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DMIPaddle_Ology_GD32 : UnknownPDPHandsetDevice
    {
        /// <summary>
        /// As internal constants, these are readable across the assembly without an instance.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "DMIPaddle Ology GD32";

        internal const EDevice C_CONTROLBOX_ENUM = EDevice.DMIPaddle_Ology_GD32;

        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;

        public DMIPaddle_Ology_GD32(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
