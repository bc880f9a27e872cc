/*
 * Flashes an image through a MISADEX bootloader in a fixed sequence: connect, read bootloader
 * info, write the image, then a start-application step. The sequence stops and disconnects at the
 * first step that fails. Reading the bootloader info also writes the device's page size into
 * FlashData. The later write step depends on that page size when it pads non-FlashDataJos images
 * to whole pages. FlashImageData picks which bytes to send, and IsSecure picks whether they go
 * through the encrypted download calls. Both pick the APPLICATION or BOOTLOADER block according to
 * BootloaderUpdater, checking the main FlashDataJos block before its AdditionalDataBlocks.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.FlashData;
using GarroVik.FlashTool.Parser;

namespace GarroVik.FlashTool.Flasher
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class MISADEXFlasher : GarroVik.Communication.FlashTool.Interfaces.IConcreteFlasher
    {
        private static string C_DEBUG_NAME = "FLASHER_MISADEX";

        /// <summary>
        /// Backing field for FlashData; null when the bootloader-only constructor is used.
        /// </summary>
        protected FlashDataAbstract oFlashData;
        /// <summary>
        /// Backing field for Bootloader; constructors assign it directly, bypassing the setter's
        /// cast, so any IBootloader can be stored, but the write steps cast it to
        /// UnknownMISADEXBootloader and throw for other types.
        /// </summary>
        protected IBootloader oBootloader;
        /// <summary>
        /// Filled by ReadBootloaderData through GetBootloaderInfo's out parameter.
        /// </summary>
        protected GarroVik.Communication.Base.BL.DataTypes.StructBootloaderInfo oBootloaderInfo;


        void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { ShowAndLogDebugMessageStatic(s, iDebugLevel, Bootloader?.Serial, e,filePath,memberName,callingLineNum); }
        static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { ShowAndLogDebugMessageStatic(new Lazy<string>(()=> s), iDebugLevel, port, e,filePath,memberName,callingLineNum); }
        static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID()), s , iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }
        void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Bootloader?.Serial, null, filePath, memberName, callingLineNum); }

        /// <summary>
        /// Protected so subclasses can fill it from an override of initSupportedBootloader.
        /// </summary>
        protected List<EBootloader> lstSupportedBootloader = new List<EBootloader>();

        /// <summary>
        /// Defaults to true; nothing in this class reads it.
        /// </summary>
        public bool MulticastFlashing { get; set; } = true;
        /// <summary>
        /// Every constructor stores the bootloader and optional flash data in the fields, then
        /// fills the supported list.
        /// </summary>
        public MISADEXFlasher(GarroVik.Communication.Base.BL.UnknownBootloader oLDSecureBootloader, FlashDataAbstract oParsedFlashData)
        {
            oBootloader = oLDSecureBootloader;
            oFlashData = oParsedFlashData;
            initSupportedBootloader();
        }
        public MISADEXFlasher(GarroVik.Communication.Base.BL.UnknownMISADEXBootloader oLDSecureBootloader, FlashDataAbstract oParsedFlashData)
        {
            oBootloader = oLDSecureBootloader;
            oFlashData = oParsedFlashData;
            initSupportedBootloader();
        }
        public MISADEXFlasher(GarroVik.Communication.Base.BL.IBootloader oLDSecureBootloader, FlashDataAbstract oParsedFlashData)
        {
            oBootloader = oLDSecureBootloader;
            oFlashData = oParsedFlashData;
            initSupportedBootloader();
        }
        /// <summary>
        /// Leaves FlashData null; it must be set before FlashFirmware, because ReadBootloaderData
        /// writes FlashData.PageSize and a null there throws, which FlashFirmware turns into
        /// FLASHING_GENERAL_ERROR.
        /// </summary>
        public MISADEXFlasher(GarroVik.Communication.Base.BL.IBootloader oLDSecureBootloader)
        {
            oBootloader = oLDSecureBootloader;
            initSupportedBootloader();
        }

        /// <summary>
        /// Called from the constructors, so a subclass override runs before the subclass's own
        /// constructor body has run.
        /// </summary>
        protected virtual void initSupportedBootloader()
        {
            
            lstSupportedBootloader = new List<EBootloader>() { GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX };
        }

        public FlashDataAbstract FlashData
        {
            get
            {
                return oFlashData;
            }
            set
            {
                oFlashData = value;
            }
        }

        /// <summary>
        /// Built on every read rather than cached, so sliced or padded images are copied again each
        /// time the property is accessed; null FlashData gives an empty array.
        /// </summary>
        byte[] FlashImageData
        {
            get
            {
                if (this.FlashData != null)
                {
                    switch (this.FlashData)
                    {
                        case FlashDataJos oJosFlashData:


                            // A main APPLICATION block is used only when BootloaderUpdater is
                            // false, and a main BOOTLOADER block only when it is true; otherwise
                            // the break falls through to the additional-block search.
                            switch (oJosFlashData.FlashDataType)
                            {
                                case SolleDex.EFlashImageType.APPLICATION:
                                    if (!BootloaderUpdater)
                                    {
                                        switch (oJosFlashData.ImageFormat)
                                        {
                                            case SolleDex.EFlashImageFormat.INTELHEX:
                                                // Slices the address range out of the image, e.g.
                                                // FirstStartAddress 0x1000 and LastAddress 0x1FFF
                                                // give 4096 bytes copied from offset
                                                // FirstAddressInByteArray; Array.Copy throws if the
                                                // source array is shorter than that.
                                                byte[] fwData1 = new byte[oJosFlashData.LastAddress - oJosFlashData.FirstStartAddress+1];
                                                Array.Copy(oJosFlashData.FlashImageData, oJosFlashData.FirstAddressInByteArray, fwData1, 0, fwData1.Length);
                                                return fwData1;
                                            
                                            // Formats other than Intel HEX are sent exactly as
                                            // stored.
                                            default:
                                                return oJosFlashData.FlashImageData;
                                        }

                                    
                                    }
                                    break;
                                case SolleDex.EFlashImageType.BOOTLOADER:
                                    if (BootloaderUpdater)
                                    {
                                        switch (oJosFlashData.ImageFormat)
                                        {
                                            case SolleDex.EFlashImageFormat.INTELHEX:
                                                byte[] fwData = new byte[oJosFlashData.LastAddress - oJosFlashData.FirstStartAddress+1];
                                                Array.Copy(oJosFlashData.FlashImageData, oJosFlashData.FirstAddressInByteArray, fwData,0, fwData.Length);
                                                return fwData;
                                            default:
                                                return oJosFlashData.FlashImageData;
                                        }
                                    }
                                    break;
                            }
                            // The first additional FlashDataJos block whose type matches the mode
                            // wins; blocks of other types are skipped. If none match, the empty
                            // array is returned, which the write step rejects as
                            // FLASHIMAGE_NOTAVAILABLE_ERROR.
                            if (oJosFlashData.AdditionalDataBlocks != null)
                            {
                                byte[] returnData = Array.Empty<byte>();
                                foreach (var oDataBlock in oJosFlashData.AdditionalDataBlocks)
                                {
                                    if (oDataBlock is FlashDataJos oAdditionalJosFlashData)
                                    {
                                        bool bBreak = false;
                                        switch (oAdditionalJosFlashData.FlashDataType)
                                        {
                                            case SolleDex.EFlashImageType.APPLICATION:
                                                if (!BootloaderUpdater)
                                                {
                                                    // An additional APPLICATION block is returned whole,
                                                    // with no Intel HEX slicing, whatever its
                                                    // ImageFormat.
                                                    returnData = oAdditionalJosFlashData.FlashImageData;
                                                    bBreak = true;
                                                }
                                                break;
                                            case SolleDex.EFlashImageType.BOOTLOADER:
                                               if (BootloaderUpdater)
                                                {
                                                    switch (oAdditionalJosFlashData.ImageFormat)
                                                    {
                                                        case SolleDex.EFlashImageFormat.INTELHEX:
                                                            // Same address-range slice as for the main block:
                                                            // LastAddress minus FirstStartAddress plus one
                                                            // bytes.
                                                            byte[] fwData = new byte[oAdditionalJosFlashData.LastAddress - oAdditionalJosFlashData.FirstStartAddress+1];
                                                            Array.Copy(oAdditionalJosFlashData.FlashImageData, oAdditionalJosFlashData.FirstAddressInByteArray, fwData, 0, fwData.Length);
                                                            returnData = fwData;
                                                            bBreak = true;
                                                            break;
                                                        case SolleDex.EFlashImageFormat.BINARY_BASE64:
                                                            returnData = oAdditionalJosFlashData.FlashImageData;
                                                            bBreak = true;
                                                            break;
                                                        default:
                                                            returnData = oAdditionalJosFlashData.FlashImageData;
                                                            bBreak = true;
                                                            break;
                                                    }
                                                }
                                                break;
                                        }
                                        // A break inside the switch only leaves the switch, so
                                        // this flag is what stops the foreach at the first match.
                                        if (bBreak)
                                            break;
                                    }

                                }
                                return returnData;

                            }
                            // Reached when the main block did not match the mode and there are no
                            // additional blocks, so the main image is returned whole even if its
                            // type differs from the mode.
                            return oJosFlashData.FlashImageData;
                    
                        default:
                            // Pads the image up to whole pages using the PageSize read from the
                            // bootloader. For example, FlashImageSize 1000 with PageSize 256 gives
                            // ceil(3.9) = 4 pages, a 1024-byte array whose last 24 bytes stay
                            // zero.
                            byte[] firmContainer = { };
                            int picCount = (int)Math.Ceiling((double)this.FlashData.FlashImageSize / this.FlashData.PageSize);
                            firmContainer = new byte[picCount * (this.FlashData.PageSize)];
                            Array.Copy(this.FlashData.FlashImageData, this.FlashData.FirstAddressInByteArray, firmContainer, 0, this.FlashData.FlashImageSize);
                            return firmContainer;
                    
                    }
                }
                else
                    return new byte[0];
             
            }
        }
        /// <summary>
        /// Follows the same block choice as FlashImageData and answers whether that block's format
        /// counts as secure; null or non-FlashDataJos flash data gives false.
        /// </summary>
        bool IsSecure
        {
            get
            {
                if (this.FlashData != null)
                {
                    switch (this.FlashData)
                    {
                        case FlashDataJos oJosFlashData:
                            switch (oJosFlashData.FlashDataType)
                            {
                                case SolleDex.EFlashImageType.APPLICATION:
                                    if (!BootloaderUpdater)
                                    {
                                        return CheckImageTypeForSecure(oJosFlashData.ImageFormat);
                                    }
                                    break;
                                case SolleDex.EFlashImageType.BOOTLOADER:
                                    if (BootloaderUpdater)
                                    {
                                        return CheckImageTypeForSecure(oJosFlashData.ImageFormat);
                                    }
                                    break;
                            }
                            // The first matching additional block decides the result; if none
                            // match, the image is treated as not secure.
                            if (oJosFlashData.AdditionalDataBlocks != null)
                            {
                               
                                foreach (var oDataBlock in oJosFlashData.AdditionalDataBlocks)
                                {
                                    if (oDataBlock is FlashDataJos oAdditionalJosFlashData)
                                    {
                                        switch (oAdditionalJosFlashData.FlashDataType)
                                        {
                                            case SolleDex.EFlashImageType.APPLICATION:
                                                if (!BootloaderUpdater)
                                                {
                                                    return CheckImageTypeForSecure(oAdditionalJosFlashData.ImageFormat);
                                                }
                                                break;
                                            case SolleDex.EFlashImageType.BOOTLOADER:
                                                if (BootloaderUpdater)
                                                {
                                                    return CheckImageTypeForSecure(oAdditionalJosFlashData.ImageFormat);
                                                }
                                                break;
                                        }
                                    }

                                }
                                return false;

                            }
                            // With no additional blocks and no matching main block the result is
                            // false, so the non-encrypted download is chosen for the whole main
                            // image that FlashImageData returns in that case.
                            return false;
                    }
                    
                }
                return false;
            }
            
        }
        public List<EBootloader> SupportedBootloader
        {
            get
            {
                return lstSupportedBootloader;
            }
        }

        /// <summary>
        /// The setter only accepts an UnknownMISADEXBootloader. Any other type leaves the field null
        /// instead of throwing.
        /// </summary>
        public GarroVik.Communication.Base.BL.IBootloader Bootloader
        {
            // Returns whatever the constructors stored, which need not be an
            // UnknownMISADEXBootloader.
            get
            {
                return oBootloader;
            }
            set
            {
                try
                {
                    oBootloader = (UnknownMISADEXBootloader)value;
                }
                catch (Exception)
                {
                    oBootloader = null;
                }

            }
        }

        /// <summary>
        /// Selects the bootloader-update path over the application path in FlashImageData, IsSecure
        /// and both write methods; defaults to false.
        /// </summary>
        public bool BootloaderUpdater { get; set; }

        public ECommunicationError KillIDCodes()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
        
        /// <summary>
        /// Each step's exceptions are caught and mapped to FLASHING_GENERAL_ERROR, except Connect,
        /// which maps its own. A failing step triggers Disconnect and its code is returned at once;
        /// the elapsed time of each step is logged.
        /// </summary>
        public ECommunicationError FlashFirmware()
        {
            ECommunicationError returnValue = ECommunicationError.OK;
            DateTime startSessionTimeStamp = DateTime.Now;

            //step 1: Check for boot 
            returnValue = this.Connect();
            // Lets the GUI refresh between the blocking steps.
            Communication.Communication.GUIUpdate();
            // Logs milliseconds rounded to an integer, e.g. 1234.6 ms logs "1235"; the timestamp
            // is reset afterwards, so each log covers only its own step.
            this.ShowAndLogDebugMessage("BootloaderConnect Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(startSessionTimeStamp).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            startSessionTimeStamp = DateTime.Now;
            // Compares the enum values as shorts; any code other than OK ends the session.
            if ((short)returnValue != (short)ECommunicationError.OK)
            {
                Disconnect();
                return returnValue;
            }
          
            //step 2: Read Bootloader data (if available)
            try
            {
                // Must run before the write step, since it sets the PageSize that FlashImageData
                // uses to pad pages.
                returnValue = ReadBootloaderData();
            }
            catch (Exception)
            {
                returnValue = ECommunicationError.FLASHING_GENERAL_ERROR;
            }
            Communication.Communication.GUIUpdate();
            this.ShowAndLogDebugMessage("BootloaderInf Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(startSessionTimeStamp).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            startSessionTimeStamp = DateTime.Now;
            if ((short)returnValue != (short)ECommunicationError.OK)
            {
                Disconnect();
                return returnValue;
            }

            //step 3: Write Flash Data
            try
            {
                // Despite the method name, this picks the encrypted or non-encrypted download
                // according to IsSecure.
                returnValue = WriteImageEncrypted();
            }
            catch (Exception)
            {
                returnValue = ECommunicationError.FLASHING_GENERAL_ERROR;
            }
            Communication.Communication.GUIUpdate();
            this.ShowAndLogDebugMessage("BootloaderInf Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(startSessionTimeStamp).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            startSessionTimeStamp = DateTime.Now;
            if ((short)returnValue != (short)ECommunicationError.OK)
            {
                Disconnect();
                return returnValue;
            }

            // step 4: Comms: Start App (optional)
            try
            {
                // StartApplication always returns OK, so a session that reaches this step reports
                // success and is not disconnected here.
                returnValue = StartApplication();
            }
            catch (Exception)
            {
                returnValue = ECommunicationError.FLASHING_GENERAL_ERROR;
            }
            Communication.Communication.GUIUpdate();
            this.ShowAndLogDebugMessage("SendReady Timing [ms]: " + ((int)Math.Round(DateTime.Now.Subtract(startSessionTimeStamp).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
            startSessionTimeStamp = DateTime.Now;
            return returnValue;
        }
        public ECommunicationError FlashRam()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
        public ECommunicationError FlashAlternativeFirmware()
        {

            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
        /// <summary>
        /// Both a reported error and any exception, including a null bootloader, map to
        /// BOOTLOADER_CMDBLINF_ERROR.
        /// </summary>
        protected ECommunicationError Connect()
        {
            ECommunicationError returnValue = ECommunicationError.OK;

            this.ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);
           
            //Send connect package via Comms
            try
            {
                if (oBootloader.Connect().IsError)
                {
                    returnValue = ECommunicationError.BOOTLOADER_CMDBLINF_ERROR;
                }
            }
            catch (Exception)
            {
                returnValue = ECommunicationError.BOOTLOADER_CMDBLINF_ERROR;
            }
            return returnValue;
        }

        /// <summary>
        /// Exceptions are swallowed so that cleanup after a failed step cannot replace that step's
        /// error code.
        /// </summary>
        protected void Disconnect()
        {
            this.ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);
            try
            {
                oBootloader.Disconnect();
            }
            catch (Exception)
            {
            }

        }

        /// <summary>
        /// The out parameter replaces the freshly created struct. SpecificBootloaderInfo is cast to
        /// SXModemBootloaderInfo, so another info type or a null FlashData throws, and
        /// FlashFirmware reports that as FLASHING_GENERAL_ERROR.
        /// </summary>
        protected ECommunicationError ReadBootloaderData()
        {
            ECommunicationError returnValue = ECommunicationError.OK;
            oBootloaderInfo = new GarroVik.Communication.Base.BL.DataTypes.StructBootloaderInfo();
            if (oBootloader.GetBootloaderInfo(out oBootloaderInfo).IsError)
            {
                returnValue = ECommunicationError.BOOTLOADER_CMDBLINF_ERROR;
            }
            else
            {
                this.FlashData.PageSize = ((UnknownMISADEXBootloader.SXModemBootloaderInfo)oBootloaderInfo.SpecificBootloaderInfo).PageSize;
            }

            return returnValue;
        }
        protected ECommunicationError WriteImageEncrypted()
        {
            // A null FlashData or no block matching the mode yields an empty image and stops here
            // before any download.
            if (FlashImageData == null || FlashImageData.Length == 0)
                return ECommunicationError.FLASHIMAGE_NOTAVAILABLE_ERROR;
            ECommunicationError returnValue = ECommunicationError.OK;
            // Four downloads are possible: secure or not, crossed with bootloader update or
            // application; each reports only BOOTLOADER_CMDWRITEPAGE_ERROR on failure.
            if (IsSecure)
            {
                if (BootloaderUpdater)
                {
                    if (((UnknownMISADEXBootloader)oBootloader).DownloadBootloaderEncrypted(this.FlashImageData).IsError)
                    {
                        returnValue = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
                    }
                }
                else
                {
                    if (((UnknownMISADEXBootloader)oBootloader).DownloadAppEncrytped(this.FlashImageData).IsError)
                    {
                        returnValue = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
                    }
                }
                
            }
            else
            {
                if (BootloaderUpdater)
                {
                   if(((UnknownMISADEXBootloader)oBootloader).DownloadBootloaderUpdateNonEncrypted(this.FlashImageData).IsError)
                    {
                        returnValue = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
                    }
                }
                else
                {
                    if (((UnknownMISADEXBootloader)oBootloader).DownloadAppNonEncrypted(this.FlashImageData).IsError)
                    {
                        returnValue = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
                    }
                }

            }
            return returnValue;
        }

        /// <summary>
        /// Same checks as WriteImageEncrypted but always uses the non-encrypted downloads, ignoring
        /// IsSecure.
        /// </summary>
        protected ECommunicationError WriteImageNonEncrypted()
        {
            if (FlashImageData == null || FlashImageData.Length == 0)
                return ECommunicationError.FLASHIMAGE_NOTAVAILABLE_ERROR;

            ECommunicationError returnValue = ECommunicationError.OK;
            
            if (BootloaderUpdater)
            {
                if (((UnknownMISADEXBootloader)oBootloader).DownloadBootloaderUpdateNonEncrypted(this.FlashImageData).IsError)
                {
                    returnValue = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
                }
            }
            else
            {
                if (((UnknownMISADEXBootloader)oBootloader).DownloadAppNonEncrypted(this.FlashImageData).IsError)
                {
                    returnValue = ECommunicationError.BOOTLOADER_CMDWRITEPAGE_ERROR;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Returns OK without contacting the bootloader, so step 4 cannot fail.
        /// </summary>
        protected ECommunicationError StartApplication()
        {
           return  ECommunicationError.OK;
        }

        /// <summary>
        /// Intel HEX and Base64 binary images count as plain; every other format is treated as
        /// secure and goes through the encrypted downloads.
        /// </summary>
        bool CheckImageTypeForSecure(SolleDex.EFlashImageFormat enImageFormat)
        {
            switch (enImageFormat)
            {
                case SolleDex.EFlashImageFormat.INTELHEX:
                case SolleDex.EFlashImageFormat.BINARY_BASE64:
                    return false;
                default:
                    break;
            }
            return true;
        }
    }
}
