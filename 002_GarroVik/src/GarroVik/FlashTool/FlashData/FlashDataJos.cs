/*
 * Builds a flash image from a container element or raw bytes and derives its address bounds from
 * the application header. The main constructor stores the format, the bytes, the parser and the
 * given addresses, sets the bootloader type from the parser, then runs parseAppHeader. That method
 * walks the header's flash block organization to fill the application range, the reset vector, the
 * header address and the write-page bounds. The overrides expose those values only while the
 * header parser is valid and report 0 otherwise. Bootloader images skip the block walk and span
 * the whole byte array.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL.DataTypes;
using static GarroVik.Communication.Base.BL.CypressBootloader;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Parser;
using GarroVik.FlashTool.AppHeader;

namespace GarroVik.FlashTool.FlashData
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class FlashDataJos : FlashDataAbstract
    {
        #region constructors and properties
        /// <summary>
        /// Main flash image start.<para />
        /// Check IsBootloader to select the correct type.
        /// </summary>
        public SolleDex.EFlashImageType FlashDataType { get; set; } = SolleDex.EFlashImageType.APPLICATION;

        /// <summary>
        /// Keeps the 512 KB 0xFF buffer from the base constructor and has no header parser, so
        /// IsValid stays false.
        /// </summary>
        internal FlashDataJos(EBootloader oSupportedBootloaderType) : base(oSupportedBootloaderType)
        {
        }

        /// <summary>
        /// Uses only the first element of the container's list, where an empty list throws
        /// ArgumentOutOfRangeException, and passes null for the Cypress rows.
        /// </summary>
        private FlashDataJos (FlashImageContainerFile.FlashImageDataType flashImageData) : this (flashImageData.FlashImageData[0].Type, flashImageData.FlashImageData[0].Format, flashImageData.FlashImageData[0].ImageBinary, flashImageData.FlashImageData[0].AddressStart, flashImageData.FlashImageData[0].AddressEnd, null, flashImageData.AppHeader.AppHeaderParser)
        {}

        /// <summary>
        /// Start and end are passed as 0 instead of the element's addresses; parseAppHeader sets
        /// them for valid application images.
        /// </summary>
        internal FlashDataJos (FlashImageContainerFile.FlashImageElement flashImage, FlashAppHeaderInfoParser appHeaderParser) : this (flashImage.Type, flashImage.Format, flashImage.ImageBinary, 0, 0, null, appHeaderParser)
        {}

        internal FlashDataJos (SolleDex.EFlashImageType flashDataType, SolleDex.EFlashImageFormat flashImageFormat, byte[] flashImage, FlashAppHeaderInfoParser appHeaderParser) : this (flashDataType, flashImageFormat, flashImage, 0, 0, null, appHeaderParser)
        {}

        /// <summary>
        /// Chains to the parameterless base constructor, so a 512 KB 0xFF buffer is allocated first
        /// and then replaced by flashImage.
        /// </summary>
        internal FlashDataJos (SolleDex.EFlashImageType flashDataType, SolleDex.EFlashImageFormat flashImageFormat, byte[] flashImage, int iStartAddr, int iEndAddr, List<SCypressDataLine> CypressFlashImage, FlashAppHeaderInfoParser appHeaderParser)
        {
            this.ImageFormat = flashImageFormat;
            FlashImageData = flashImage;
            // the container element holds the whole image (none: Cypress rows only)
            this.Empty = flashImage == null || flashImage.Length == 0;
            // The parser must be in place before the bootloader setter and parseAppHeader, because
            // both read it through SupportedBootloader and IsValid.
            this.AppHeaderInfoParser = appHeaderParser;
            this.FirstStartAddress = iStartAddr;
            this.LastAddress = iEndAddr;
            this.CypressFlashImage = CypressFlashImage;
            if (AppHeaderInfoParser == null)
            {
                SupportedBootloader = EBootloader.Unknown;
            }
            else
            {
                SupportedBootloader = AppHeaderInfoParser.SupportedBootloader;
            }
            // Set before parseAppHeader because IsBootloader, which is read there, depends on it.
            FlashDataType = flashDataType;
            parseAppHeader();
        }

        /// <summary>
        /// Relies on enum order: any AppInfoID whose value is at least HARDWARE_ERASE_INDICATOR
        /// counts as valid.
        /// </summary>
        internal bool IsValid { get { return AppHeaderInfoParser != null && AppHeaderInfoParser.AppInfoID >= EAPPINFO_ID.HARDWARE_ERASE_INDICATOR; } }

        public List<SCypressDataLine> CypressFlashImage { get; set; }

        public SolleDex.EFlashImageFormat ImageFormat { get; private set; }

        /// <summary>
        /// Returns true if it is a bootloader image.
        /// </summary>
        public bool IsBootloader { get { return FlashDataType == SolleDex.EFlashImageType.BOOTLOADER; } }
        #endregion


        #region own implementation of virtual properties
        /// <summary>
        /// These overrides hide the stored values behind IsValid, so an image without a valid
        /// header reports 0 for all of them and FlashImageSize is 0.
        /// </summary>
        protected internal override int FirstAddressInByteArray4WritePage { get { return (IsValid ? iFirstAddressInByteArray4WritePage : 0); } }

        protected internal override int LastAddressInByteArray4WritePage { get { return (IsValid ? iLastAddressInByteArray4WritePage : 0); } }

        protected internal override int AppHeader_StartAddress { get { return (IsValid ? iAppHeader_StartAddress : 0); } }

        protected internal override int ResetVector_StartAddress { get { return (IsValid ? iResetVector_StartAddress : 0); } }

        protected internal override int ResetVector_EndAddress { get { return (IsValid ? iResetVector_EndAddress : 0); } }
        #endregion


        private int iResetVector_StartAddress = 0;
        private int iResetVector_EndAddress = 0;
        private int iAppHeader_StartAddress = 0;
        private int iFirstAddressInByteArray4WritePage = 0;
        private int iLastAddressInByteArray4WritePage = 0;

        protected internal override ECommunicationError parseAppHeader()
        {
            // Resets every derived field first so a rerun never keeps bounds from an earlier
            // header.
            this.iResetVector_StartAddress = 0;
            this.iResetVector_EndAddress = 0;
            this.iAppHeader_StartAddress = 0;
            this.iFirstAddressInByteArray4WritePage = 0;
            this.iLastAddressInByteArray4WritePage = 0;

            if (IsValid == true)
            {
                if (IsBootloader == false)
                {
                    // Blocks are handled in header order. A repeated APPLICATION block overwrites
                    // the earlier one, and an UNKNOWN block or an unsupported format returns at
                    // once, leaving the fields set by earlier blocks in place.
                    foreach (var flashBlockOrg in AppHeaderInfoParser.AppInfoHeader.FlashBlockOrganization)
                    {
                        switch (flashBlockOrg.BlockType)
                        {
                            case EFlashBlockType.APPLICATION:
                                this.FirstStartAddress = flashBlockOrg.BaseAddress;
                                // End is base plus size, so base 0x8000 with size 0x10000 gives
                                // LastAddress 0x18000.
                                this.LastAddress = flashBlockOrg.BaseAddress + flashBlockOrg.Size;
                                this.iFirstAddressInByteArray4WritePage = 0;
                                this.iLastAddressInByteArray4WritePage = 0;
                                switch (this.ImageFormat)
                                {
                                    case SolleDex.EFlashImageFormat.INTELHEX:
                                    case SolleDex.EFlashImageFormat.BINARY_BASE64:
                                        // Absolute addresses: with the values above,
                                        // FlashImageSize becomes 0x18000 - 0x8000 = 0x10000.
                                        this.iFirstAddressInByteArray4WritePage = this.FirstStartAddress;
                                        this.iLastAddressInByteArray4WritePage = this.LastAddress;
                                        break;

                                    case SolleDex.EFlashImageFormat.TEA_BASE64:
                                        this.iFirstAddressInByteArray4WritePage = 0;
                                        // TEA images are indexed from the start of the byte array,
                                        // so the span is the whole array length.
                                        this.iLastAddressInByteArray4WritePage = FlashImageData.Length;
                                        break;

                                    case SolleDex.EFlashImageFormat.CYPRESS:
                                        this.iFirstAddressInByteArray4WritePage = this.FirstStartAddress;
                                        this.iLastAddressInByteArray4WritePage = this.LastAddress;
                                        break;

                                    case SolleDex.EFlashImageFormat.Unknown:
                                        return ECommunicationError.FLASHIMAGE_GENERAL_ERROR;

                                    default:
                                        return ECommunicationError.FLASHIMAGE_GENERAL_ERROR;
                                }
                                break;

                            case EFlashBlockType.RESET_VECTOR:
                                this.iResetVector_StartAddress = flashBlockOrg.BaseAddress;
                                // Same base-plus-size rule, so ResetVector_DataLength equals the
                                // block's Size.
                                this.iResetVector_EndAddress = flashBlockOrg.BaseAddress + flashBlockOrg.Size;
                                break;

                            case EFlashBlockType.FLASHBLOCKTYPE_HEADER:
                                this.iAppHeader_StartAddress = flashBlockOrg.BaseAddress;
                                break;

                            case EFlashBlockType.UNKNOWN:
                                return ECommunicationError.FLASHIMAGE_GENERAL_ERROR;

                            // These block types are accepted without changing any field.
                            case EFlashBlockType.FACTORY_PARAMETER:
                                break;

                            case EFlashBlockType.USER_PARAMETER:
                                break;

                            case EFlashBlockType.DEVICE_SETTINGS:
                                break;

                        }
                    }
                }
                else
                {
                    // Bootloader images ignore the block organization and cover the full byte
                    // array.
                    this.iFirstAddressInByteArray4WritePage = 0;
                    this.iLastAddressInByteArray4WritePage = FlashImageData.Length;
                }
            }
            else
            {
                // An invalid or missing parser leaves every derived field at 0.
                return ECommunicationError.FLASHIMAGE_GENERAL_ERROR;
            }

            return ECommunicationError.OK;
        }


        public override string ToString()
        {
            string result = "Flash Block: " + this.FlashDataType.ToString();

            // Appends each additional block's text on its own line and skips blocks whose ToString
            // returns an empty string.
            if (this.AdditionalDataBlocks != null && this.AdditionalDataBlocks.Count > 0)
            {
                foreach (FlashDataAbstract adb in this.AdditionalDataBlocks)
                {
                    string part = adb.ToString();
                    if (!part.Equals(string.Empty))
                    {
                        result += "\r\n" + part + " (Additional Data Block)";
                    }
                }
            }
            return result;
        }
    }
}
