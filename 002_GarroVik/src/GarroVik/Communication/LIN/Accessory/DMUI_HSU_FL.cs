using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;
using static GarroVik.Communication.Base.DataTypes.SCommunicationError;

namespace GarroVik.Communication.LIN.Accessory
{
    /// <summary>
    /// communication wrapper for use with services based communication on LIN
    /// </summary>
    /// <title>Service LIN DMUI_HSU_FL</title>
    /// <description>
    /// <para>Device specific and devirtualised communication wrapper to use services with the LIN handset <b>DMUI_HSU_FL</b>.</para>
    /// </description>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DMUI_HSU_FL : UnknownPDPHandsetDevice
    {
        #region Private constants

        /// <summary>
        /// the controlbox identifier
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "DMUI_HSU_FL";

        /// <summary>
        /// the controlbox enumeration
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.DMUI_HSU_FL;

        /// <summary>
        /// the device type
        /// </summary>
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;
        /// <summary>
        /// Bootloader entry command specific to DMUI_HSU_FL, set in both constructors for the base
        /// class to send.
        /// </summary>
        private const int C_ENTERBOOTLOADER_CMD = 0x0000D15C;
        #endregion

        #region Public constructors

        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        public DMUI_HSU_FL(
            IPortWrapper oSerialInterfaceInstance)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // Without this assignment the base class would not have this device's bootloader
            // command.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        /// <param name="bIsCANDevice">is this a can device</param>
        /// <param name="oBusType">Bustype</param>
        public DMUI_HSU_FL(
            IPortWrapper oSerialInterfaceInstance,
            bool bIsCANDevice,
            EBUSType oBusType)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // The CAN flag and bus type are taken but do not change the set-up.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        #endregion
    }
}
