using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.FlashData;
using System.Collections.Generic;

namespace GarroVik.Communication.FlashTool.Interfaces
{
    /// <summary>
    /// Interface that all concrete flashers have to consider
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IConcreteFlasher
    {
        #region "ABSTRACT METHODS"

        /// <summary>
        /// write Firmware to controller
        /// </summary>
        /// <returns></returns>
        ECommunicationError FlashFirmware();

        /// <summary>
        /// write RAM to controller (in STM32 case -> write app to flash)
        /// </summary>
        /// <returns></returns>
        ECommunicationError FlashRam();

        /// <summary>
        /// write alternative firmware to controller (in CCACS_R8C case - FCflash an ACS 01.xx.xx)
        /// </summary>
        /// <returns></returns>
        ECommunicationError FlashAlternativeFirmware();

        /// <summary>
        /// Send erase protection word (ID Codes)
        /// </summary>
        /// <returns>error_code</returns>
        ECommunicationError KillIDCodes();

        /// <summary>
        /// abstract property to select a proper downloader
        /// </summary>
        FlashDataAbstract FlashData { get; set; }

        /// <summary>
        /// abstract property to select a proper Bootloader
        /// </summary>
        Base.BL.IBootloader Bootloader { get; set; }

        /// <summary>
        /// List of supported Bootloaders
        /// </summary>
        List<EBootloader> SupportedBootloader { get; }

        /// <summary>
        /// Determines if the flasher will be used for Bootloader Updates.
        /// True -> Yes it will be used
        /// false -> No, it will be used as firmware update tool
        /// </summary>
        bool BootloaderUpdater { get; set; }

        /// <summary>
        /// Determine if the flasher shall use multicast (true) or unicast (false) to flash ECUs
        /// </summary>
        bool MulticastFlashing { get; set; }
        #endregion
    }
}
