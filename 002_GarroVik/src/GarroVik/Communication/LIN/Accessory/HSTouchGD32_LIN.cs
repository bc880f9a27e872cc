using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;
using static GarroVik.Communication.Base.DataTypes.SCommunicationError;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// Implementation for the GD32 touch handset on LIN
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class HSTouchGD32_LIN : UnknownPDPHandsetDevice
    {
        #region Private constants

        /// <summary>
        /// the controlbox identifier
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "TOUCH_FX_GD32";

        /// <summary>
        /// the controlbox enumeration
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.TOUCH_FX_GD32_LIN;

        /// <summary>
        /// the device type
        /// </summary>
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;
        /// <summary>
        /// Bootloader entry command specific to the GD32 touch hand control on LIN, set in both
        /// constructors.
        /// </summary>
        private const int C_ENTERBOOTLOADER_CMD = 0x0000E55E;
        #endregion

        #region Public constructors

        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        public HSTouchGD32_LIN(
            IPortWrapper oSerialInterfaceInstance)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // Every constructor must set the command before EnterBootloader is used.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        /// <param name="bIsCANDevice">is this a can device</param>
        /// <param name="oBusType">Bustype</param>
        public HSTouchGD32_LIN(
            IPortWrapper oSerialInterfaceInstance,
            bool bIsCANDevice,
            EBUSType oBusType)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // Same set-up as the single-argument constructor; the extra parameters are not
            // evaluated.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        #endregion
    }
}
