using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.FlashTool
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IFlasher
    {

        /// <summary>
        /// Sets the function delegate to signalize actions within this class
        /// <para>1st int: Total number of devices to flash</para>
        /// <para>2nd int: Current (0..N-1) device flashed</para>
        /// </summary>
        Action<int,int> DeviceCountUpdate
        {
            get;
            set;
        }

        /// <summary>
        /// HEX-file-parser, flashtool is aggregating
        /// </summary>
        IHexFileParser FlashImageParser
        {
            get;
            set;
        }

       
        /// <summary>
        /// The communication object used to reach the control box. It must be set before flashing.
        /// </summary>
        Communication.Communication CBCommunicationObject
        {
            get;
            set;
        }

        /// <summary>
        /// Sets the function delegate to return e.g. serial number of device.
        /// </summary>
        Action<String> InfoUpdateDelegate
        {
            get;
            set;
        }

        /// <summary>
        /// Sets the function delegate to return progress-information in 0%-100% range.
        /// </summary>
        Action<int> PercentageUpdateDelegate
        {
            get;
            set;
        }

        /// <summary>
        /// Only flash devices which have same control-box identifier as flash image
        /// </summary>
        Boolean CheckHexFileControlboxIdentifier
        {
            get;
            set;
        }


        /// <summary>
        /// Enables a legacy adapter mode. It is only set and read through this property.
        /// </summary>
        Boolean SIMPLICITYframe_Adapter_BETA_LEGACY_SUPPORT
        {
            get;
            set;
        }


        /// <summary>
        /// The overloads differ only in which checks or device limits apply. They all report the
        /// result as ECommunicationError.
        /// </summary>
        ECommunicationError FlashFirmware();
        ECommunicationError FlashFirmware(Boolean bCheckHexFileControlboxIdentifier, Boolean bFlashImageDeviceAutoDetect);
        ECommunicationError FlashFirmware(Boolean bDevicecCheckAutoDetect);
        ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass);

        /// <summary>
        /// Used on its own, separate from flashing.
        /// </summary>
        ECommunicationError KillIDCodes();

       
        /// <summary>
        /// An image must be read before FlashFirmware is called. bIgnoreAppHeaderCheck loads an
        /// image even when its header check fails.
        /// </summary>
        ECommunicationError ReadFlashImageFile(String strHexFilePath);
        ECommunicationError ReadFlashImageFile(String strHexFilePath, bool bIgnoreAppHeaderCheck);


        ECommunicationError ReadFlashImageString(String strHexData);      
        ECommunicationError ReadFlashImageString(String strHexData, bool bIgnoreAppHeaderCheck);


        /// <summary>
        /// Flash this device type
        /// </summary>
        Boolean BootloaderUpdater
        {
            get;
            set;
        }


        /// <summary>
        /// Flash multiple devices on one bus at a time.
        /// </summary>
        Boolean MulticastFlashing
        {
            get;
            set;
        }
    }
}
