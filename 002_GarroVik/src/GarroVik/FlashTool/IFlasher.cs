/*
 * Contract for a firmware flasher. A flash image is read from a file path or a hex string, either
 * directly or through a settable IHexFileParser. FlashFirmware overloads then report their outcome
 * as ECommunicationError. Progress, status text and device counts go out through settable delegate
 * properties, and flags tune the identifier check, legacy adapter support, bootloader updating and
 * multicast.
 */
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.FlashData;
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using System.Windows.Forms;


namespace GarroVik.FlashTool
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IFlasher
    {

        #region EventDelegates

        /// <summary>
        /// A settable delegate property rather than an event: assigning it replaces any earlier
        /// callback, and it may be null when nothing is assigned. The same holds for
        /// InfoUpdateDelegate and PercentageUpdateDelegate.
        /// </summary>
        Action<int, int> DeviceCountUpdate
        {
            set;
            get;
        }

        #endregion

        #region HexFile
        IHexFileParser FlashImageParser { get; set; }

        /// <summary>
        /// The parent Communication obj
        /// </summary>
        Communication.Communication CBCommunicationObject { get; set; }
        #endregion

        #region Event PercentageUpdateDelegate

        /// <summary>
        /// set and get delegate for displaying status information
        /// </summary>
        Action<string> InfoUpdateDelegate { get; set; }

        Action<int> PercentageUpdateDelegate { get; set; }
        #endregion

        #region property CheckHexFileControlboxIdentifier

        /// <summary>
        /// set and get the property about the Indentifacation
        /// </summary>
        bool CheckHexFileControlboxIdentifier { set; get; }
        #endregion

        bool SIMPLICITYframe_Adapter_BETA_LEGACY_SUPPORT { set; get; }

        #region FlashFirmware

        /// <summary>
        /// start the flash process
        /// </summary>
        ECommunicationError FlashFirmware();

        /// <summary>
        /// Takes the identifier check as an argument, next to the CheckHexFileControlboxIdentifier
        /// property of the same name.
        /// </summary>
        ECommunicationError FlashFirmware(Boolean bCheckHexFileControlboxIdentifier, Boolean bFlashImageDeviceAutoDetect);

        ECommunicationError FlashFirmware(Boolean bDevicecCheckAutoDetect);
        
        /// <summary>
        /// Restricts flashing to one EDeviceClasses value; the other overloads take flags or no
        /// arguments.
        /// </summary>
        ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass);

        ECommunicationError KillIDCodes();
        #endregion

        #region ReadFlashImageFile
        /// <summary>
        /// read the source from file
        /// </summary>
        ECommunicationError ReadFlashImageFile(String strHexFilePath);
 
        /// <summary>
        /// The ignore flag matches the one on IHexFileParser.readHexFile, and the string overloads
        /// below follow the same pattern.
        /// </summary>
        ECommunicationError ReadFlashImageFile(String strHexFilePath, bool bIgnoreAppHeaderCheck);
        #endregion

        #region ReadFlashImageString
        ECommunicationError ReadFlashImageString(String strHexData);
 
        ECommunicationError ReadFlashImageString(String strHexData, bool bIgnoreAppHeaderCheck);
        #endregion

		#region property BootloaderUpdater

        bool BootloaderUpdater { get; set; }
        #endregion

        bool MulticastFlashing
        {
            get;
            set;
        }

    }
}
