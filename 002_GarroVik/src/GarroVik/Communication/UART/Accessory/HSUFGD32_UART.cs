/*
 * Models a handset control unit reached over a serial bus. Both constructors pass the fixed device
 * class, device enum and identifier text to UnknownDORTERIOControlUnit, clear IsCANDevice and set
 * the bus type: UART in one case, the caller's choice in the other. The unit reports MISADEX_UART
 * as its bootloader, both per instance and statically. Version queries forward to overloads that
 * take a control type, and EnterBootloader adds a pause after the base call.
 */
using System.ComponentModel;
using System.Threading;
using GarroVik.Communication.Base.Accessory;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.CAN.Accessory;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.UART.Accessory
{
    /// <summary>
    /// Handset control unit reached over a serial bus, identified by C_CONTROLBOX_IDENTIFIER and
    /// using the MISADEX_UART bootloader.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class HSUFGD32_UART : UnknownDORTERIOControlUnit
    {
        #region Constants

        internal const string C_CONTROLBOX_IDENTIFIER = "HSUF GD32";
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.CBI_HSUF_GD32;
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.DORTERIOHandsetDevices;

        #endregion
        #region Constructor(s)

        /// <summary>
        /// Serial default: the bus type is always UART, set after the base constructor has received
        /// the fixed class, enum and identifier.
        /// </summary>
        public HSUFGD32_UART(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
            EBUSType eBusType = EBUSType.UART;
            this.IsCANDevice = false;

            this.BusType = eBusType;
        }

        /// <summary>
        /// Same as the UART constructor except that the bus type comes from the caller. The class
        /// argument has the same value as C_DEVICECLASS_TYPE, so both constructors register the
        /// unit with the same class.
        /// </summary>
        public HSUFGD32_UART(IPortWrapper oSerialInterfaceInstance, EBUSType oBusType)
            : base(oSerialInterfaceInstance, EDeviceClasses.DORTERIOHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        {
            EBUSType eBusType = oBusType;
            this.IsCANDevice = false;

            this.BusType = eBusType;
        }

        #endregion
        #region Properties

        /// <summary>
        /// The instance value forwards to the static one, so code that has no instance gets the
        /// same bootloader class.
        /// </summary>
        public override EBootloaderClasses SupportedBootloader => HSUFGD32_UART.SupportedBootloaderStatic;
        public static EBootloaderClasses SupportedBootloaderStatic => EBootloaderClasses.MISADEX_UART;

        #endregion
        #region Public Methods

        /// <summary>
        /// No device-specific port setup is done; the call reports OK without touching the
        /// interface.
        /// </summary>
        protected override SCommunicationError InitSerialInterfaceInternal()
        {
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.OK);
            return oResult;
        }

        #endregion
        #region Internal Methods

        internal override bool SupportIdentifyCommand { get { return true; } }

        #endregion

        #region Public Methods

        public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            return GetVersion((EControlTypeID)131, out SVersionInfo, false, false);
        }

        #endregion
        #region Internal Methods

        internal string GetVersionSimpleOld2Digits()
        {
            return null;
        }

        internal string GetVersionSimple()
        {
            // Uses the HSPaddleGD control type for the simple version query.
            return GetVersionSimple(EControlTypeID.HSPaddleGD);
        }

        #endregion
        #region Overrides

        /// <summary>
        /// Device needs some time to actualize its internal semaphores to detect a transition from Application to Bootloader mode
        /// without this delay it will lead to an Receive error when sending the second REQ
        /// </summary>
        public override SCommunicationError EnterBootloader()
        {
            // The pause runs whether or not the base call failed, and the base result is returned
            // unchanged.
            var oResult = base.EnterBootloader();

            Thread.Sleep(DISCONNECT_DELAY);

            return oResult;
        }

        #endregion
    }
}
