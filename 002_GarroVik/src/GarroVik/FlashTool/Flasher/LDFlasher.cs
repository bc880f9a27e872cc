/*
 * LDFlasher pairs a bootloader with a parsed FlashDataAbstract image and drives the whole flashing
 * run in FlashFirmware. Each step is a separate bootloader call, and the first error code stops
 * the run, so later steps are skipped. The byte order comes from the image's app header. The
 * subclasses either change only the wake-up time handed to the page writes, or replace
 * FlashFirmware entirely and narrow the supported bootloader list in their constructors.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.FlashTool.FlashData;

namespace GarroVik.FlashTool.Flasher
{
    /// <summary>
    /// Flashes an application through an LD bootloader (R8C, STM32, FM3/FM4, STM8, RL78): bootloader
    /// info (page size), the pages outside reset vectors and app header, then the reset vectors, then the
    /// app header, then READY (starts the application).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LDFlasher : IConcreteFlasher
    {
        /// <summary>
        /// Parsed image read by FlashFirmware. It can be replaced through FlashData between runs;
        /// null counts as an empty image.
        /// </summary>
        protected FlashDataAbstract oFlashData;
        protected IBootloader oBootloader;
        /// <summary>
        /// Returned as SupportedBootloader. The Cypress and TLE subclasses overwrite it in their
        /// constructors with a single-entry list.
        /// </summary>
        protected List<EBootloader> lstSupportedBootloader = new List<EBootloader>()
        {
            EBootloader.R8C, EBootloader.STM32, EBootloader.FM4, EBootloader.STM8, EBootloader.FM3, EBootloader.RL78,
        };

        /// <summary>
        /// Typed entry point that forwards to the IBootloader constructor. FlashFirmware still
        /// checks the runtime type again.
        /// </summary>
        public LDFlasher(UnknownLDBootloader oBootloader, FlashDataAbstract oParsedFlashData)
            : this((IBootloader)oBootloader, oParsedFlashData)
        {
        }

        public LDFlasher(IBootloader oBootloader, FlashDataAbstract oParsedFlashData)
        {
            this.oBootloader = oBootloader;
            this.oFlashData = oParsedFlashData;
        }

        public FlashDataAbstract FlashData
        {
            get { return this.oFlashData; }
            set { this.oFlashData = value; }
        }

        public IBootloader Bootloader
        {
            get { return this.oBootloader; }
            set { this.oBootloader = value; }
        }

        public List<EBootloader> SupportedBootloader => this.lstSupportedBootloader;

        public bool BootloaderUpdater { get; set; }

        public bool MulticastFlashing { get; set; }

        /// <summary>Wake-up time handed to the page writes (-1: none).</summary>
        protected virtual int SendWakeUpTime => -1;

        private EEndian Endian
        {
            get
            {
                // Falls back to little endian when the image, its parser or its header is null.
                EEndian eEndian = this.oFlashData?.AppHeaderInfoParser?.AppInfoHeader?.Endian ?? EEndian.LittleEndian;
                return (eEndian == EEndian.UNKNOWN) ? EEndian.LittleEndian : eEndian;
            }
        }

        public virtual ECommunicationError FlashFirmware()
        {
            // Only an UnknownLDBootloader can run this sequence. Any other IBootloader passed to
            // the general constructor ends here without touching the device.
            if (!(this.oBootloader is UnknownLDBootloader oLD))
            {
                return ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
            }
            if (this.oFlashData == null || this.oFlashData.Empty)
            {
                return ECommunicationError.FLASHIMAGE_READ_ERROR;
            }
            // Bootloader info is fetched first because the page size used by every later write
            // comes from it.
            SCommunicationError oError = oLD.GetBootloaderInfo(out StructBootloaderInfo oInfo);
            if (oError.IsError)
            {
                return oError.ErrorCode;
            }
            // Info that is not LD-specific, or that reports a page size of zero or less, gives 0
            // here and makes the run fail with BOOTLOADER_ERROR.
            int iPageSize = (oInfo.SpecificBootloaderInfo is UnknownLDBootloader.SLDBootloaderInfo oLDInfo) ? oLDInfo.PageSize : 0;
            if (iPageSize <= 0)
            {
                return ECommunicationError.BOOTLOADER_ERROR;
            }
            byte[] aImage = this.oFlashData.FlashImageData;
            // Start is inclusive and end is exclusive, so the length is their difference. For
            // example, a file holding block offsets 0x100 to 0x1FF gives start 256 and length 256.
            int iStart = this.oFlashData.FirstAddressInByteArray4WritePage;
            int iLength = this.oFlashData.LastAddressInByteArray4WritePage - iStart;
            int iResetStart = this.oFlashData.ResetVector_StartAddressInByteArray;
            int iResetLength = this.oFlashData.ResetVector_DataLength;
            int iHeaderStart = this.oFlashData.AppHeader_StartAddressInByteArray;
            int iHeaderLength = this.oFlashData.AppHeader_DataLength;

            // The reset-vector range, the app-header range and the exclude ranges are all handed
            // in with the write range. The bootloader's WritePages uses them to decide which bytes
            // of aImage it sends now.
            oError = oLD.WritePages(aImage, this.Endian, iPageSize, iResetStart, iResetLength, iHeaderStart, iHeaderLength,
                this.oFlashData.ExcludeFlashDataAddressRanges, iStart, iLength, this.SendWakeUpTime);
            if (oError.IsError) return oError.ErrorCode;
            // A length of 0 means the image has no reset vector, so this write is skipped.
            if (iResetLength > 0)
            {
                oError = oLD.WriteResetVector(aImage, this.Endian, iResetStart, iPageSize);
                if (oError.IsError) return oError.ErrorCode;
            }
            // The header is written after the reset vector and only if one was found in the image.
            if (iHeaderLength > 0)
            {
                oError = oLD.WriteAppHeader(aImage, this.Endian, iPageSize, iHeaderStart);
                if (oError.IsError) return oError.ErrorCode;
            }
            // READY is sent only after every earlier write succeeded. If a write fails, the run
            // ends without READY.
            oError = oLD.SendReadyCommand();
            return oError.IsError ? oError.ErrorCode : ECommunicationError.OK;
        }

        /// <summary>
        /// LD bootloaders get no RAM, alternative-firmware or ID-code handling from this class.
        /// These three methods always report the command as not supported.
        /// </summary>
        public ECommunicationError FlashRam()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }

        public ECommunicationError FlashAlternativeFirmware()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }

        public ECommunicationError KillIDCodes()
        {
            return ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED;
        }
    }

    /// <summary>LD flashing through the USB2LOGICdrive adapter: the adapter gets a wake-up before the pages.</summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LDFlasherForAdapter : LDFlasher
    {
        public LDFlasherForAdapter(UnknownLDBootloader oBootloader, FlashDataAbstract oParsedFlashData) : base(oBootloader, oParsedFlashData)
        {
        }

        /// <summary>
        /// 65000 replaces the base value -1 and is passed to WritePages as its wake-up argument.
        /// </summary>
        protected override int SendWakeUpTime => 65000;
    }

    /// <summary>Flashes a Cypress image (rows of the .cyacd file) through a Cypress bootloader.</summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LDCypressFlasher : LDFlasher
    {
        public LDCypressFlasher(CypressBootloader oBootloader, FlashDataAbstract oParsedFlashData) : base(oBootloader, oParsedFlashData)
        {
            // Only the Cypress bootloader is listed, replacing the six LD types set by the base.
            this.lstSupportedBootloader = new List<EBootloader>() { EBootloader.Cypress };
        }

        public LDCypressFlasher(IBootloader oBootloader, FlashDataAbstract oParsedFlashData) : base(oBootloader, oParsedFlashData)
        {
            this.lstSupportedBootloader = new List<EBootloader>() { EBootloader.Cypress };
        }

        public override ECommunicationError FlashFirmware()
        {
            if (!(this.oBootloader is CypressBootloader oCypress))
            {
                return ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
            }
            // Rows exist only on FlashDataJos. Any other data type yields null here, which is
            // reported as a read error.
            List<CypressBootloader.SCypressDataLine> lstRows = (this.oFlashData as FlashDataJos)?.CypressFlashImage;
            if (lstRows == null || lstRows.Count == 0)
            {
                return ECommunicationError.FLASHIMAGE_READ_ERROR;
            }
            // The whole row list goes to the bootloader in one call. The page size, endianness and
            // ranges used by the base run play no part here.
            SCommunicationError oError = oCypress.TransferImage(lstRows);
            return oError.IsError ? oError.ErrorCode : ECommunicationError.OK;
        }
    }

    /// <summary>
    /// Flashes a TLE987 through its FastLIN BootROM. The BootROM's modes (erase, NVM download,
    /// checksum checks, reads) are in FastLINBootROMBootloader; no source holds the order in which
    /// a flashing run uses them (the VB side had none either), so this flasher answers not supported.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class TLEFastLINFlasher : LDFlasher
    {
        public TLEFastLINFlasher(GarroVik.Communication.LIN.BL.FastLINBootROMBootloader oBootloader, FlashDataAbstract oParsedFlashData) : base(oBootloader, oParsedFlashData)
        {
            // The constructor accepts only the FastLIN BootROM bootloader type, and the list names
            // TLE987_FASTLIN alone.
            this.lstSupportedBootloader = new List<EBootloader>() { EBootloader.TLE987_FASTLIN };
        }

        public override ECommunicationError FlashFirmware()
        {
            return ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
        }
    }
}
