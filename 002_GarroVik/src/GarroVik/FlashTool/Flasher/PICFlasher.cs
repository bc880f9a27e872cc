/*
 * Flashes a firmware image onto a PIC device through a bootloader, as a fixed sequence: connect,
 * read bootloader info, erase flash, write the image, erase EEPROM, then start the application.
 * FlashFirmware runs each stage in turn and logs how long it took. If a stage returns anything but
 * OK, FlashFirmware disconnects and returns that error. The bootloader info read in the second
 * stage is kept in a field and passed to the erase, write and EEPROM calls, so those stages depend
 * on that order. RAM flashing, alternative firmware and ID code removal just report the command as
 * not supported.
 */
using System;
using System.Collections.Generic;
using GarroVik.Communication;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.FlashData;
using System.Runtime.CompilerServices;

namespace GarroVik.FlashTool.Flasher
{
    /// <summary>
    /// Flasher for the PIC bootloader that takes a bootloader and a parsed flash image, and keeps
    /// the bootloader info between stages of one FlashFirmware run.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    class PICFlasher : IConcreteFlasher
    {
        #region Private Members

        // Selected flash data
        private FlashDataAbstract oFlashData;

        // Selected bootloader
        private IBootloader oBootloader;

        // Bootloader Info
        private StructBootloaderInfo oBootloaderInfo;

        // Own debug function, needed because the complete debug name needs to be set
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The caller info attributes are passed on explicitly so the log shows the original
            // caller, not this wrapper; Bootloader?.Serial gives a null port when no bootloader is
            // set.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Bootloader?.Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the plain string in a Lazy so both string overloads end in the same Lazy-based
            // logging call.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The debug name and thread id go in as Lazy values, whose factories run only if the
            // logger reads Value.
            Communication.Communication.ShowAndLogDebugMessage(new(() => cDEBUG_NAME), new(() => Communication.Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump is built lazily. For example, data {0x01, 0xAB} logs "s : 01-AB". For a
            // null array, data?.Length > 0 is false, so null and empty arrays both log
            // "null|empty".
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s + " : " + (data?.Length > 0 ? BitConverter.ToString(data) : "null|empty"); }), iDebugLevel, Bootloader?.Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Initializes the default Bootloader of the Pic Flasher class.
        /// </summary>
        private List<EBootloader> lstSupportedBootloader = new List<EBootloader>();

        /// <summary>
        /// Constructor with UnknownBootloader, for test purpose only
        /// </summary>
        /// <param name="oPICBootloader"></param>
        /// <param name="oParsedFlashData"></param>
        public PICFlasher(UnknownBootloader oPICBootloader, FlashDataAbstract oParsedFlashData)
        {
            // Unlike the Bootloader setter, the constructors store the bootloader without casting.
            // An UnknownBootloader is kept as is, and the later stages that cast to PICBootloader
            // then throw; FlashFirmware catches that as FLASHING_GENERAL_ERROR.
            this.oBootloader = oPICBootloader;
            this.oFlashData = oParsedFlashData;

            initSupportedBootloader();
        }
        /// <summary>
        /// Constructor with known PIC Bootloader
        /// </summary>
        /// <param name="oPICBootloader"></param>
        /// <param name="oParsedFlashData"></param>
        public PICFlasher(PICBootloader oPICBootloader, FlashDataAbstract oParsedFlashData)
        {
            // Same body as the other constructors; overload resolution picks this one when the
            // argument's static type is PICBootloader.
            this.oBootloader = oPICBootloader;
            this.oFlashData = oParsedFlashData;

            initSupportedBootloader();
        }

        /// <summary>
        /// Main Constructor
        /// </summary>
        /// <param name="oPICBootloader"></param>
        /// <param name="oParsedFlashData"></param>
        public PICFlasher(IBootloader oPICBootloader, FlashDataAbstract oParsedFlashData)
        {
            // Takes any IBootloader; the PIC-specific stages still cast it to PICBootloader when
            // they run.
            this.oBootloader = oPICBootloader;
            this.oFlashData = oParsedFlashData;

            initSupportedBootloader();
        }

        /// <summary>
        /// Replaces the list on each call, so it always holds just EBootloader.PIC after
        /// construction.
        /// </summary>
        private void initSupportedBootloader()
        {
            lstSupportedBootloader = new List<EBootloader> {
                EBootloader.PIC
            };
        }
        #endregion

        #region IFlasher interface

        /// <summary>
        /// Property to check if loaded bootloader supported by this flasher class
        /// </summary>
        public List<EBootloader> SupportedBootloader
        {
            get
            {
                // Returns the stored list itself, so a caller that changes it changes this
                // flasher's list.
                return lstSupportedBootloader;
            }
        }
        /// <summary>
        /// Property to set Bootloader informations for flashing progress
        /// </summary>

        public IBootloader Bootloader
        {
            get
            {
                return oBootloader;
            }
            set
            {
                try
                {
                    // Any value that is not a PICBootloader makes the cast throw, and the field is
                    // set to null instead; a null value casts to null as well. A later Connect on
                    // a null bootloader throws inside its try and reports
                    // BOOTLOADER_CMDBLINF_ERROR.
                    this.oBootloader = (PICBootloader)value;
                }
                catch (Exception)
                {
                    this.oBootloader = null;
                }
            }
        }

        public bool BootloaderUpdater { get; set; }

        public bool MulticastFlashing { get; set; }

        /// <summary>
        /// Property to set FlashDataAbstract class for flashing
        /// </summary>
        public FlashDataAbstract FlashData
        {
            get
            {
                return this.oFlashData;
            }
            set
            {
                this.oFlashData = value;
            }
        }

        /// <summary>
        /// Flash to flash memory
        /// </summary>
        /// <returns>>ECommunicationError</returns>
        public ECommunicationError FlashFirmware()
        {
            ECommunicationError eComError = ECommunicationError.OK;
            // One timestamp is reset after each stage, so each timing log covers just the stage
            // before it.
            DateTime dt = DateTime.Now;

            // Not wrapped in try like the other stages, because Connect catches its own
            // exceptions.
            eComError = this.Connect();

            Communication.Communication.GUIUpdate();
            // Elapsed time is rounded to whole milliseconds, for example 1234.6 ms logs as 1235.
            ShowAndLogDebugMessage("BootloaderConnect Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(dt).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            dt = DateTime.Now;

            // Every failing stage disconnects before returning, so the port is released and later
            // stages never run on a failed link.
            if (eComError != ECommunicationError.OK)
            {
                Disconnect();
                return eComError;
            }

            try
            {
                // Wrapped in try because this and the later stages call into the bootloader and
                // may cast it; any exception becomes FLASHING_GENERAL_ERROR.
                eComError = this.ReadBootloaderData();
            }
            catch (Exception)
            {
                eComError = ECommunicationError.FLASHING_GENERAL_ERROR;
            }

            Communication.Communication.GUIUpdate();
            ShowAndLogDebugMessage("ReadBootloaderInfo Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(dt).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            dt = DateTime.Now;

            if (eComError != ECommunicationError.OK)
            {
                Disconnect();
                return eComError;
            }

            try
            {
                eComError = this.EraseFlashMemory();
            }
            catch (Exception)
            {
                eComError = ECommunicationError.FLASHING_GENERAL_ERROR;
            }

            Communication.Communication.GUIUpdate();
            ShowAndLogDebugMessage("EraseFlashMemory Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(dt).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            dt = DateTime.Now;

            if (eComError != ECommunicationError.OK)
            {
                Disconnect();
                return eComError;
            }

            try
            {
                // Runs only after a successful erase, and uses the bootloader info read earlier in
                // this run.
                eComError = this.WriteFlashDataPages();
            }
            catch (Exception)
            {
                eComError = ECommunicationError.FLASHING_GENERAL_ERROR;
            }

            Communication.Communication.GUIUpdate();
            ShowAndLogDebugMessage("WriteFlashMemory Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(dt).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            dt = DateTime.Now;

            if (eComError != ECommunicationError.OK)
            {
                Disconnect();
                return eComError;
            }

            try
            {
                eComError = this.EraseEEPROMData();
            }
            catch (Exception)
            {
                eComError = ECommunicationError.FLASHING_GENERAL_ERROR;
            }

            Communication.Communication.GUIUpdate();
            ShowAndLogDebugMessage("EraseEEPROMMemory Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(dt).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            dt = DateTime.Now;

            if (eComError != ECommunicationError.OK)
            {
                Disconnect();
                return eComError;
            }

            try
            {
                // The last stage; its result is returned directly and no Disconnect call follows
                // it.
                eComError = this.SendReady();
            }
            catch (Exception)
            {
                eComError = ECommunicationError.FLASHING_GENERAL_ERROR;
            }

            Communication.Communication.GUIUpdate();
            ShowAndLogDebugMessage("RunApplicationFirmware Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(dt).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            dt = DateTime.Now;

            return eComError;
        }

        public ECommunicationError FlashRam()
        {
            // The PIC bootloader path has no RAM flashing, so this always reports the command as
            // unsupported.
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }

        public ECommunicationError FlashAlternativeFirmware()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }

        /// <summary>
        /// Connect to bootloader
        /// </summary>
        /// <returns>ECommunicationError</returns>
        private ECommunicationError Connect()
        {
            ECommunicationError eComError = ECommunicationError.OK;

            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            try
            {
                // Both a reported error and an exception, such as a null bootloader, map to the
                // same BOOTLOADER_CMDBLINF_ERROR code.
                if (this.oBootloader.Connect().IsError)
                {
                    eComError = ECommunicationError.BOOTLOADER_CMDBLINF_ERROR;
                }
            }
            catch (Exception)
            {
                eComError = ECommunicationError.BOOTLOADER_CMDBLINF_ERROR;
            }

            return eComError;
        }

        /// <summary>
        /// Disconnect 
        /// </summary>
        private void Disconnect()
        {
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            try
            {
                // Exceptions are swallowed so that the stage error FlashFirmware is about to
                // return is not replaced.
                this.oBootloader.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Bootloader Command - Read data of Bootloader (BOOT0 Mode only)
        /// </summary>
        /// <returns>ECommunicationError</returns>
        private ECommunicationError ReadBootloaderData()
        {
            ECommunicationError eComError = ECommunicationError.OK;

            // Clears the info left from any earlier flash run before GetBootloaderInfo fills it
            // through the out parameter.
            this.oBootloaderInfo = default(StructBootloaderInfo);

            if (this.oBootloader.GetBootloaderInfo(out this.oBootloaderInfo).IsError)
            {
                eComError = ECommunicationError.BOOTLOADER_CMDBLINF_ERROR;
            }

            return eComError;
        }

        /// <summary>
        /// Bootloader Command - Erase the Flash Memory
        /// </summary>
        /// <returns>ECommunicationError</returns>
        private ECommunicationError EraseFlashMemory()
        {
            ECommunicationError eComError = ECommunicationError.OK;

            // Uses the bootloader info from ReadBootloaderData, so it must run after that stage in
            // the same run.
            if (((PICBootloader)this.oBootloader).EraseFlashMemory(this.oBootloaderInfo, true).IsError)
            {
                eComError = ECommunicationError.BOOTLOADER_CMDERASEPAGE_ERROR;
            }

            return eComError;
        }

        /// <summary>
        /// Puts HEX data in flash data pages format and writes it to the device
        /// </summary>
        /// <returns>ECommunicationError</returns>
        private ECommunicationError WriteFlashDataPages()
        {
            ECommunicationError eComError = ECommunicationError.OK;

            // Checks for a missing or empty image before contacting the device. A null FlashData
            // throws here, which FlashFirmware turns into FLASHING_GENERAL_ERROR.
            if ((this.FlashData.FlashImageData == null) || (this.FlashData.FlashImageData.Length == 0))
            {
                return ECommunicationError.FLASHIMAGE_NOTAVAILABLE_ERROR;
            }

            // The whole image array goes to the bootloader in one call, together with the info
            // read earlier.
            if (((PICBootloader)this.oBootloader).WriteFlashMemory(this.oBootloaderInfo, this.FlashData.FlashImageData).IsError)
            {
                eComError = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
            }

            return eComError;
        }

        /// <summary>
        /// Send EEPROM erase command to Bootloader
        /// </summary>
        /// <returns>ECommunicationError</returns>
        private ECommunicationError EraseEEPROMData()
        {
            ECommunicationError eComError = ECommunicationError.OK;

            if (((PICBootloader)this.oBootloader).EraseEEPROM(this.oBootloaderInfo).IsError)
            {
                // Uses the same error code as the flash erase stage, so the returned code alone
                // does not tell which erase failed.
                eComError = ECommunicationError.BOOTLOADER_CMDERASEPAGE_ERROR;
            }

            return eComError;
        }

        /// <summary>
        /// Send Ready command to Bootloader
        /// </summary>
        /// <returns>ECommunicationError</returns>
        private ECommunicationError SendReady()
        {
            ECommunicationError eComError = ECommunicationError.OK;

            // Asks the bootloader to start the application; a failure maps to
            // BOOTLOADER_CMDREADY_ERROR.
            if (((PICBootloader)this.oBootloader).RunApplication().IsError)
            {
                eComError = ECommunicationError.BOOTLOADER_CMDREADY_ERROR;
            }

            return eComError;
        }

        /// <summary>
        /// ID code removal is not offered for this bootloader, so the call always returns
        /// BOOTLOADER_CMD_NOT_SUPPORTED.
        /// </summary>
        public ECommunicationError KillIDCodes()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }

        // Debug name
        static string cDEBUG_NAME = "FLASHER_PIC";
        #endregion
    }
}
