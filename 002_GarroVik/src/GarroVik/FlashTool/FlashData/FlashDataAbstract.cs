/*
 * Holds a flash image as a 512 KB byte buffer and derives block-relative addresses and
 * bootloader-specific exclude ranges from it. Both constructors replace the empty base buffer with
 * a fresh 0x80000-byte array filled with 0xFF and reset the address bounds to the empty markers.
 * The bootloader type is either assigned or resolved on read from AppHeaderInfoParser, and both
 * paths rebuild the exclude range list. Subclasses supply parseAppHeader and the write-page bounds
 * from which FlashImageSize is computed.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.AppHeader;


namespace GarroVik.FlashTool.FlashData
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class FlashDataAbstract : FlashImageStructure
    {
        #region constructors and properties
        /// <summary>
        /// Stays null until a subclass assigns it; SupportedBootloader only resolves from it when
        /// it is set and its AppInfoID is not UNKNOWN.
        /// </summary>
        /// <summary>Size of one flash block (512 KB); addresses are mapped into the image modulo this size.</summary>
        protected internal const int C_FLASH_SIZE = 0x80000;

        protected internal FlashAppHeaderInfoParser AppHeaderInfoParser = null;

        /// <summary>
        /// Starts true and nothing in this class clears it, so a subclass must set it when it loads
        /// data.
        /// </summary>
        protected internal bool Empty { get; set; } = true;

        /// <summary>
        /// Contents can be of type FlashData
        /// </summary>
        protected internal List<FlashDataAbstract> AdditionalDataBlocks { get; set; } = new List<FlashDataAbstract>();

        /// <summary>
        /// -1 (FFFFFFFF) if not defined will be 0x7FFFFFFF
        /// </summary>
        protected internal int FirstStartAddress { get; set; } = int.MaxValue;


        protected internal FlashDataAbstract() : base(new byte[0])
        {
            // Replaces the zero-length array handed to the base constructor.
            createEmptyFlashImage();
        }

        protected internal FlashDataAbstract(EBootloader oSupportedBootloaderType) : base(new byte[0])
        {
            createEmptyFlashImage();
            // Assigning through the setter instead of the field also builds the exclude ranges for
            // this bootloader.
            SupportedBootloader = oSupportedBootloaderType;
        }
        #endregion


        #region own implementation of virtual properties
        protected internal override EBootloader SupportedBootloader {
            get
            {
                // Once a known type is stored, the first condition fails and later reads return
                // the stored value directly; a parser whose AppInfoID is UNKNOWN leaves the type
                // Unknown.
                if (oSupportedBootloader == EBootloader.Unknown && AppHeaderInfoParser != null && AppHeaderInfoParser.AppInfoID != EAPPINFO_ID.UNKNOWN)
                {
                    oSupportedBootloader = AppHeaderInfoParser.GetBootloaderType();
                    createExcludeAddressRanges();
                }
                return oSupportedBootloader;
            }
            protected set
            {
                oSupportedBootloader = value;
                createExcludeAddressRanges();
            }
        }

        /// <summary>
        /// Its value is dependend on the microcontroller type
        /// </summary>
        protected internal override int ResetVector_DataLength { get { return this.ResetVector_EndAddress - this.ResetVector_StartAddress; } }

        protected internal List<SFlashDataRange> ExcludeFlashDataAddressRanges { get { return lstExcludeFlashDataAddressRange; } }

        /// <summary>
        /// C# remainder keeps the sign of the dividend, so this is an offset inside a 512 KB block
        /// only for non-negative addresses; 0x84000 gives 0x4000, and the empty marker int.MaxValue
        /// gives 0x7FFFF.
        /// </summary>
        protected internal int FirstAddressInByteArray { get { return FirstStartAddress % C_FLASH_SIZE; } }

        protected internal int LastAddressInByteArray { get { return LastAddress % C_FLASH_SIZE; } }

        protected internal int LastAddress { get; set; }

        /// <summary>
        /// Rounds FirstStartAddress down to a multiple of 0x80000, e.g. 0x84000 - 0x4000 = 0x80000.
        /// </summary>
        protected internal int BlockStartAddress { get { return FirstStartAddress - (FirstStartAddress % C_FLASH_SIZE); } }

        protected internal int BlockEndAddress
        {
            get
            {
                // Keeps the addition from overflowing int: 0x7FFFFFFF - 0x80000 + 1 = 0x7FF80000,
                // the highest block start, whose end 0x7FF80000 + 0x7FFFF is int.MaxValue anyway;
                // the empty marker int.MaxValue lands in this block.
                if (BlockStartAddress >= (int.MaxValue - C_FLASH_SIZE + 1))
                {
                    return int.MaxValue;
                }
                return BlockStartAddress + C_FLASH_SIZE - 1;
            }
        }

        protected internal int BlockSize
        {
            get
            {
                int iRet = 0;

                try
                {
                    // Both bounds are inclusive, hence the +1: 0xFFFFF - 0x80000 + 1 = 0x80000.
                    iRet = BlockEndAddress - BlockStartAddress + 1;
                }
                catch (Exception)
                {
                    iRet = 0;
                }

                return iRet;
            }
        }

        /// <summary>
        /// Span between the subclass write-page bounds; it is 0 whenever both bounds are 0.
        /// </summary>
        public int FlashImageSize { get { return LastAddressInByteArray4WritePage - FirstAddressInByteArray4WritePage; } }
        #endregion


        protected internal abstract int FirstAddressInByteArray4WritePage { get; }

        protected internal abstract int LastAddressInByteArray4WritePage { get; }

        protected System.Collections.Generic.List<SFlashDataRange> lstExcludeFlashDataAddressRange =
            new System.Collections.Generic.List<SFlashDataRange>();

        /// <summary>
        /// creates the FlashData exclude address ranges
        /// </summary>
        private void createExcludeAddressRanges()
        {
            // A new list replaces the old one, so a bootloader change drops the previous ranges;
            // bootloaders other than FM4 and TLE987_FASTLIN leave it empty.
            lstExcludeFlashDataAddressRange = new System.Collections.Generic.List<SFlashDataRange>();
            switch (SupportedBootloader)
            {
                case EBootloader.FM4:
                    lstExcludeFlashDataAddressRange.Add(new SFlashDataRange(0, 8192u));
                    break;
                case EBootloader.TLE987_FASTLIN:
                    lstExcludeFlashDataAddressRange.Add(new SFlashDataRange(C_ADDRESS_NAC_NAD_START_TLE987, 4));
                    break;
            }
            return;
        }

        protected internal abstract ECommunicationError parseAppHeader();

        protected byte[] createEmptyFlashImage()
        {
            byte[] FlashImage = new byte[C_FLASH_SIZE]; //--> max. size for flashing is 512 Kb
            FlashImageData = FlashImage; //--> max. size for flashing is 512 Kb

            for (int i = 0; i <= (FlashImageData.Length - 1); i++)
            {
                FlashImageData[i] = 0xFF;
            }

            //lets handle as empty Flash image
            FirstStartAddress = int.MaxValue;
            // The start marker is the largest int and the end marker is 0, so the image counts as
            // holding no data.
            LastAddress = 0;

            return FlashImageData;
        }
    }
}
