/*
 * Reads a flash image through the given parser and flashes it over the port of the Communication
 * object. Every FlashFirmware overload ends in the one taking a device-class limit. That overload
 * checks the port and the image, creates a SubFlasher for the port type, copies this object's
 * settings and callbacks onto it, and returns that flasher's result. A Read method must succeed
 * first so the parser holds FlashData. Settings are copied only when flashing starts, so a change
 * made afterwards applies to the next call.
 */
using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.FlashTool.PortTypeFlasher;

namespace GarroVik.FlashTool
{
    /// <summary>
    /// The flasher the programs create: reads the flash image through its parser and flashes it over the
    /// port of the Communication object with the flasher of that port type (COM, LIN, CAN adapter,
    /// LOGIClink dongle).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class clsFlasher : IFlasher
    {
        /// <summary>
        /// The parser can be swapped later through FlashImageParser. The Read methods call it
        /// directly, so they need a non-null parser, while FlashFirmware reports a null parser as
        /// FLASHIMAGE_READ_ERROR.
        /// </summary>
        public clsFlasher(IHexFileParser oFlashImageParser)
        {
            this.FlashImageParser = oFlashImageParser;
        }

        public Action<int, int> DeviceCountUpdate { get; set; }

        public IHexFileParser FlashImageParser { get; set; }

        public Communication.Communication CBCommunicationObject { get; set; }

        public Action<string> InfoUpdateDelegate { get; set; }

        public Action<int> PercentageUpdateDelegate { get; set; }

        public bool CheckHexFileControlboxIdentifier { get; set; }

        public bool SIMPLICITYframe_Adapter_BETA_LEGACY_SUPPORT { get; set; }

        public bool BootloaderUpdater { get; set; }

        /// <summary>
        /// Starts as true and is handed unchanged to each sub flasher.
        /// </summary>
        public bool MulticastFlashing { get; set; } = true;

        public ECommunicationError ReadFlashImageFile(string strHexFilePath)
        {
            return this.FlashImageParser.readHexFile(strHexFilePath);
        }

        public ECommunicationError ReadFlashImageFile(string strHexFilePath, bool bIgnoreAppHeaderCheck)
        {
            return this.FlashImageParser.readHexFile(strHexFilePath, bIgnoreAppHeaderCheck);
        }

        public ECommunicationError ReadFlashImageString(string strHexData)
        {
            return this.FlashImageParser.readHexData(strHexData);
        }

        public ECommunicationError ReadFlashImageString(string strHexData, bool bIgnoreAppHeaderCheck)
        {
            return this.FlashImageParser.readHexData(strHexData, bIgnoreAppHeaderCheck);
        }

        /// <summary>Flashes whatever device of the port's classes answers.</summary>
        public ECommunicationError FlashFirmware()
        {
            return FlashFirmware(EDeviceClasses.None);
        }

        /// <summary>With bDevicecCheckAutoDetect only the device classes the image names are looked for.</summary>
        public ECommunicationError FlashFirmware(bool bDevicecCheckAutoDetect)
        {
            EDeviceClasses eLimit = EDeviceClasses.None;
            // Auto-detect runs only when an image has been read. Any exception while reading the
            // classes falls back to None, which means no limit, so flashing goes ahead for every
            // class of the port.
            if (bDevicecCheckAutoDetect && this.FlashImageParser?.FlashData != null)
            {
                try
                {
                    eLimit = this.FlashImageParser.getSupportedDeviceClasses();
                }
                catch (Exception)
                {
                    eLimit = EDeviceClasses.None;
                }
            }
            return FlashFirmware(eLimit);
        }

        public ECommunicationError FlashFirmware(bool bCheckHexFileControlboxIdentifier, bool bFlashImageDeviceAutoDetect)
        {
            // The flag is stored on this object, so it stays in force for later FlashFirmware
            // calls as well.
            this.CheckHexFileControlboxIdentifier = bCheckHexFileControlboxIdentifier;
            return FlashFirmware(bFlashImageDeviceAutoDetect);
        }

        /// <summary>Flashes through the flasher of the port type; None as limit means every device class of that port.</summary>
        public ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass)
        {
            // The port is checked before the image, so with neither present the result is
            // PORT_NOT_OPEN.
            if (this.CBCommunicationObject == null || this.CBCommunicationObject.SerialPort == null)
            {
                return ECommunicationError.PORT_NOT_OPEN;
            }
            if (this.FlashImageParser?.FlashData == null)
            {
                return ECommunicationError.FLASHIMAGE_READ_ERROR;
            }
            SubFlasher oFlasher = CreateSubFlasher(this.CBCommunicationObject.SerialPort.PortType, oLimitToDeviceClass);
            if (oFlasher == null)
            {
                return ECommunicationError.PORT_TYPE_NOT_SUPPORTED;
            }
            // A new sub flasher is built on every call and gets the current values, so nothing
            // carries over between flashes except through this object.
            oFlasher.FlashImageParser = this.FlashImageParser;
            oFlasher.CBCommunicationObject = this.CBCommunicationObject;
            oFlasher.InfoUpdateDelegate = this.InfoUpdateDelegate;
            oFlasher.PercentageUpdateDelegate = this.PercentageUpdateDelegate;
            oFlasher.DeviceCountUpdate = this.DeviceCountUpdate;
            oFlasher.CheckHexFileControlboxIdentifier = this.CheckHexFileControlboxIdentifier;
            oFlasher.BootloaderUpdater = this.BootloaderUpdater;
            oFlasher.MulticastFlashing = this.MulticastFlashing;
            return oFlasher.FlashFirmware(oLimitToDeviceClass);
        }

        /// <summary>CAN boxes sit behind the USB2LOGICdrive adapter on a COM port: a limit to CAN classes only takes the CAN flasher there.</summary>
        private static SubFlasher CreateSubFlasher(EPortType ePortType, EDeviceClasses eLimit)
        {
            switch (ePortType)
            {
                case EPortType.SERIALPORT:
                    // Example: a limit with only CAN bits set takes FlasherCAN. None (0) fails the
                    // first test, and a limit mixing CAN with common serial classes fails the
                    // second, so both of these take FlasherCOM.
                    if ((eLimit & EDeviceClasses.ALL_CAN_DEVICES) != 0 && (eLimit & EDeviceClasses.ALL_COMMON_SERIALPORT_DEVICES_INCL_TESTDEVICES) == 0)
                    {
                        return new FlasherCAN();
                    }
                    return new FlasherCOM();
                case EPortType.BABYLIN_II_DIRECTMODE_WRAPPER:
                case EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER:
                case EPortType.CHANTAL:
                case EPortType.USNIFF:
                    return new FlasherLIN();
                case EPortType.USB2LOGICDRIVE:
                    return new FlasherCAN();
                case EPortType.LOGICLINK_WRAPPER:
                    return new FlasherLOGIClink();
                // Any other port type yields null, which FlashFirmware turns into
                // PORT_TYPE_NOT_SUPPORTED.
                default:
                    return null;
            }
        }

        /// <summary>Erasing the ID codes is done by the bootloader-specific flashers only.</summary>
        public ECommunicationError KillIDCodes()
        {
            // No device is contacted here, and every call gets this same result.
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
    }
}
