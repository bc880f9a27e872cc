using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.FlashTool.FlashData
{
    /// <summary>
    /// Flash data of a hex file (Intel hex, TEA hex, LOGIClink): one block of the 512 KB image, filled
    /// by the parser at address modulo C_FLASH_SIZE; parseAppHeader searches the app header in it.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class FlashData : FlashDataAbstract
    {
        /// <summary>The bootloader is Unknown until the app header found in the image names it.</summary>
        public FlashData() : base(EBootloader.Unknown)
        {
            this.AppHeaderInfoParser = new FlashAppHeaderInfoParser(this.FlashImageData, 0);
        }

        public FlashData(EBootloader oSupportedBootloaderType) : base(oSupportedBootloaderType)
        {
            this.AppHeaderInfoParser = new FlashAppHeaderInfoParser(this.FlashImageData, 0);
        }

        /// <summary>
        /// An image handed in whole (a TEA or LOGIClink file) goes to the start of the block, erased
        /// bytes after it: it is written from its first byte to its last.
        /// </summary>
        public override byte[] FlashImageData
        {
            get { return base.FlashImageData; }
            set
            {
                if (value == null || value.Length >= C_FLASH_SIZE)
                {
                    base.FlashImageData = value;
                    return;
                }
                byte[] aBlock = createEmptyFlashImage();
                Array.Copy(value, aBlock, value.Length);
                this.FirstStartAddress = 0;
                this.LastAddress = value.Length - 1;
                this.Empty = value.Length == 0;
            }
        }

        /// <summary>First byte to write: the lowest address the file holds, as index into the block.</summary>
        protected internal override int FirstAddressInByteArray4WritePage => this.Empty ? 0 : this.FirstAddressInByteArray;

        /// <summary>End of the written range (exclusive): the highest address the file holds plus one.</summary>
        protected internal override int LastAddressInByteArray4WritePage => this.Empty ? 0 : this.LastAddressInByteArray + 1;

        /// <summary>Searches the app header in the image; on success the bootloader it names is taken over.</summary>
        protected internal override ECommunicationError parseAppHeader()
        {
            this.AppHeaderInfoParser = new FlashAppHeaderInfoParser(this.FlashImageData, this.BlockStartAddress == int.MaxValue ? 0 : this.BlockStartAddress);
            ETargetPlatformType oTargetPlatform = ETargetPlatformType.Unknown;
            ECommunicationError oError = this.AppHeaderInfoParser.findAndParseAppHeader(ref oTargetPlatform);
            if (oError == ECommunicationError.OK && this.SupportedBootloader == EBootloader.Unknown)
            {
                this.SupportedBootloader = this.AppHeaderInfoParser.GetBootloaderType();
            }
            return oError;
        }
    }
}
