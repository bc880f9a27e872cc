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
    /// <title>Service LIN DMIBlue</title>
    /// <description>
    /// <para>Device specific and devirtualised communication wrapper to use services with the LIN handset <b>DMIBlue</b>.</para>
    /// </description>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DMIBlue : UnknownPDPHandsetDevice
    {
        #region Private constants

        /// <summary>
        /// the controlbox identifier
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "DMIBlue";

        /// <summary>
        /// the controlbox enumeration
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.DMI_BLUE;

        /// <summary>
        /// the device type
        /// </summary>
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;
        /// <summary>
        /// Bootloader entry command specific to this hand control; the base class sends it when
        /// entering the bootloader.
        /// </summary>
        private const int C_ENTERBOOTLOADER_CMD = 0x0000A0B0;
        #endregion

        #region Public constructors

        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        public DMIBlue(
            IPortWrapper oSerialInterfaceInstance)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // Both constructors must set the command, or the base class lacks the device-specific
            // value.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        /// <summary>
        /// Initializes a new instance of the PDPHandsetDevice
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port to use for communication</param>
        /// <param name="bIsCANDevice">is this a can device</param>
        /// <param name="oBusType">Bustype</param>
        public DMIBlue(
            IPortWrapper oSerialInterfaceInstance,
            bool bIsCANDevice,
            EBUSType oBusType)
            : base(
                  oSerialInterfaceInstance,
                  EDeviceClasses.PDPHandsetDevices,
                  C_CONTROLBOX_ENUM,
                  C_CONTROLBOX_IDENTIFIER)
        {
            // The extra constructor parameters do not change the set-up; it matches the
            // single-argument constructor.
            this.BootloaderCmd = C_ENTERBOOTLOADER_CMD;
        }
        #endregion
    }
}
