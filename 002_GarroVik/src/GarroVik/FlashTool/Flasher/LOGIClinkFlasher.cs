/*
 * Adapts a LOGIClink device to the concrete-flasher interface. The constructors store the same
 * device object as both LogicLinkDevice and Bootloader. Flashing a firmware file is handed
 * entirely to the device's FlashFirmwareThreading call on FilePath. Only the LOGIClinkAPI
 * bootloader kind is reported as supported. RAM flashing, alternative firmware and ID-code removal
 * all answer BOOTLOADER_CMD_NOT_SUPPORTED. Debug messages are tagged with this flasher's debug
 * name and, when a bootloader is set, its Serial port identifier.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.FlashData;

namespace GarroVik.FlashTool.Flasher
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    class LOGIClinkFlasher : GarroVik.Communication.FlashTool.Interfaces.IConcreteFlasher
    {
        /// <summary>
        /// Source tag passed with every debug message from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "FLASHER_LL";


        /// <summary>
        /// Bootloader?.Serial yields a null port rather than throwing when no bootloader is set, so
        /// logging works before construction completes.
        /// </summary>
        void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { ShowAndLogDebugMessageStatic(s, iDebugLevel, Bootloader?.Serial, e, filePath, memberName, callingLineNum); }

        /// <summary>
        /// Wraps the ready string in a Lazy so every message goes through the single Lazy-based
        /// overload below.
        /// </summary>
        static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum); }

        static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The source name and thread ID are also passed as Lazy values, so they are only
            // computed if the logger reads their Value.
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }
        /// <summary>
        /// Appends the bytes in BitConverter's hex form, e.g. {0x01, 0xAB} gives "text : 01-AB", or
        /// "null|empty" for a null or zero-length array; the formatting runs only when the Lazy is
        /// read.
        /// </summary>
        void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Bootloader?.Serial, null, filePath, memberName, callingLineNum); }

        List<EBootloader> lstSupportedBootloader = new List<EBootloader>();

        public string FilePath { get; set; } = "";
        public FlashDataAbstract FlashData { get; set; } = new GarroVik.FlashTool.FlashData.FlashData();

        /// <summary>
        /// Stores the device in both LogicLinkDevice and Bootloader; the given path is what the
        /// parameterless FlashFirmware passes to the device.
        /// </summary>
        public LOGIClinkFlasher(LOGIClink oLogicLinkDevice, string sFilePath)
        {
            LogicLinkDevice = oLogicLinkDevice;
            Bootloader = oLogicLinkDevice;
            FilePath = sFilePath;
            initSupportedBootloader();
        }
        /// <summary>
        /// FilePath keeps its "" default here, so FlashFirmware(string) or the FilePath setter must
        /// supply a path before flashing.
        /// </summary>
        public LOGIClinkFlasher(LOGIClink oLogicLinkDevice)
        {
            LogicLinkDevice = oLogicLinkDevice;
            Bootloader = oLogicLinkDevice;
            initSupportedBootloader();
        }

        /// <summary>
        /// Replaces the default FlashData with the parsed data; FilePath stays "".
        /// </summary>
        public LOGIClinkFlasher(LOGIClink oLogicLinkDevice, FlashDataAbstract oParsedFlashData)
        {
            LogicLinkDevice = oLogicLinkDevice;
            Bootloader = oLogicLinkDevice;
            this.FlashData = oParsedFlashData;
            initSupportedBootloader();
        }
        /// <summary>
        /// Replaces the list on each call, so repeated calls leave exactly one entry.
        /// </summary>
        void initSupportedBootloader()
        {

            lstSupportedBootloader = new List<EBootloader>() { GarroVik.Communication.Base.DataTypes.EBootloader.LOGIClinkAPI };

        }
        public LOGIClink LogicLinkDevice { get; set; } = null;
        public IBootloader Bootloader { get; set; } = null;
        public bool BootloaderUpdater { get; set; } = false;
        public bool MulticastFlashing { get; set; } = false;

        public List<EBootloader> SupportedBootloader
        {
            get
            {
                return lstSupportedBootloader;
            }
        }

        /// <summary>
        /// Requires LogicLinkDevice to be non-null, otherwise a NullReferenceException escapes; any
        /// device error collapses to FLASHING_GENERAL_ERROR with no finer code.
        /// </summary>
        public ECommunicationError FlashFirmware()
        {
            if (!LogicLinkDevice.FlashFirmwareThreading(FilePath).IsError)
            {
                return ECommunicationError.OK;
            }
            else
            {
                return ECommunicationError.FLASHING_GENERAL_ERROR;
            }
        }
        /// <summary>
        /// Fixed answer; the device offers no RAM flashing through this flasher.
        /// </summary>
        public ECommunicationError FlashRam()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
        public ECommunicationError FlashAlternativeFirmware()
        {

            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
        /// <summary>
        /// Overwrites FilePath before delegating, so later parameterless calls reuse this path.
        /// </summary>
        public ECommunicationError FlashFirmware(string sFilePath)
        {
            this.FilePath = sFilePath;
            return this.FlashFirmware();
        }
        public ECommunicationError KillIDCodes()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
    }
}
