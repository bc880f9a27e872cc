using System;
using System.ComponentModel;
using System.Linq;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Abstract base type for microcontroller-specific flash image structures.
    /// Defines the method needed for returning the additional content
    /// from the application file needed for all application flash jobs.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class FlashImageStructure
    {
        #region attributes
        #region local constants
        /// <summary>
        /// Least Significant Byte First Magic Number
        /// Byte-array: 0XCA, 0xFE, 0xBA, 0xBE
        /// </summary>
        protected internal const string C_MAGICNUMBER_LE = "BEBAFECA";

        /// <summary>
        /// Most Significant Byte First Magic Number
        /// </summary>
        protected internal const string C_MAGICNUMBER_BE = "FEEDFACE";
        /// <summary>
        /// Number of bytes used to hold the comparison information
        /// for determining the validity and correctness of the image
        /// data representing the application and its flashtool-specific
        /// additions
        /// </summary>
        protected internal const int C_APP_HEADER_DATA_LENGTH = 16;

        #region FM4
        /// <summary>
        /// Boot loader start address
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_START_FM4 = 0x200C0000;

        /// <summary>
        /// Start Address of Cortex Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESETVECTOR_START_FM4 = 8192;

        /// <summary>
        /// Size of C_ADDRESS_RESETVECTOR_START_FM4
        /// </summary>
        protected internal const int C_RESETVECTOR_SIZE_FM4 = 576;

        /// <summary>
        /// End-address of Cortex Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_FM4 = C_ADDRESS_RESETVECTOR_START_FM4 + C_RESETVECTOR_SIZE_FM4- 1;

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        internal const int C_ADDRESS_APPHEADER_START_FM4 = 0x2240;
        /// <summary>
        /// Start Address of Application in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_START_FM4 = C_ADDRESS_APPHEADER_START_FM4 + C_APP_HEADER_DATA_LENGTH;

        /// <summary>
        /// Start address of Boot loader execute block: C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_START
        /// </summary>
        protected internal const int C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_START_FM4 = 0;

        /// <summary>
        /// 8KB: Length of Boot loader execute block: C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_LENGTH
        /// </summary>
        protected internal const int C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_LENGTH_FM4 = 8192;

        /// <summary>
        /// 8KB: End address of Boot loader execute block: C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_END
        /// </summary>
        protected internal const int C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_END_FM4 =
                C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_START_FM4 + C_ADDRESS_BOOTLOADER_EXECUTEBLOCK_LENGTH_FM4 - 1;
        #endregion
        
        #region FM3

        // This device family uses on-chip bootloaders, the actual 
        // first bootloader address does not matter here.

        /// <summary>
        /// Start Address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESETVECTOR_START_FM3 = 16384;

        /// <summary>
        /// Size of C_ADDRESS_RESETVECTOR_START_FM3
        /// </summary>
        protected internal const int C_RESETVECTOR_SIZE_FM3 = 152;

        /// <summary>
        /// End-address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_FM3 = C_ADDRESS_RESETVECTOR_START_FM3 + C_RESETVECTOR_SIZE_FM3 - 1;

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_APPHEADER_START_FM3 = 16640; // @0x04100

        /// <summary>
        /// Start Address of original Application Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_DATA_START_FM3 = C_ADDRESS_RESETVECTOR_START_FM3;  // @0x04000

        /// <summary>
        /// Start Address of Application File Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_START_FM3 = C_ADDRESS_APPHEADER_START_FM3 + C_APP_HEADER_DATA_LENGTH;  // @0x04110
        #endregion

        #region NRF51

        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 256KB = 262144
        /// </summary>
        protected const int C_MAX_CODESIZE_NRF51 = 0x40000;

        /// <summary>
        /// Bootloader start address relevant for flashing the boot loader
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_START_NRF51 = 0x00000;

        /// <summary>
        /// Address of first reset vector entry
        /// </summary>
        protected internal const int C_ADDRESS_RESETVECTOR_START_NRF51 = 12288;

        /// <summary>
        /// Size of reset vector entry
        /// </summary>
        protected internal const int C_RESETVECTOR_SIZE_NRF51 = 192;

        /// <summary>
        /// End Address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_NRF51 =
            C_ADDRESS_RESETVECTOR_START_NRF51 + C_RESETVECTOR_SIZE_NRF51 - 1;

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_APPHEADER_START_NRF51 = 12480;

        /// <summary>
        /// Start Address of Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_DATA_START_NRF51 = C_ADDRESS_RESETVECTOR_START_NRF51;

        /// <summary>
        /// Start Address of Application File Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_START_NRF51 = C_ADDRESS_APPHEADER_START_NRF51 + C_APP_HEADER_DATA_LENGTH;
        #endregion

        #region STM32

        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 256KB = 262144
        /// </summary>
        protected const int C_MAX_CODESIZE_STM32 = 0x00040000;

        /// <summary>
        /// Boot loader start address
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_START_STM32 = 0x08000000;

        /// <summary>
        /// Start Address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESETVECTOR_START_STM32 = C_ADDRESS_BOOTLOADER_START_STM32 + 0x1000;

        /// <summary>
        /// Size of C_ADDRESS_RESETVECTOR_START_STM32
        /// </summary>
        protected internal const int C_RESETVECTOR_SIZE_STM32 = 0x200;

        /// <summary>
        /// End Address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_STM32 =
                C_ADDRESS_RESETVECTOR_START_STM32 + C_RESETVECTOR_SIZE_STM32 - 1;

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_APPHEADER_START_STM32 = C_ADDRESS_RESET_VECTORS_END_STM32 + 1;

        /// <summary>
        /// Start Address of Application File Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_START_STM32 = C_ADDRESS_APPHEADER_START_STM32 + C_APP_HEADER_DATA_LENGTH;

        /// <summary>
        /// This flag is a compile-time constant, set to true.
        /// </summary>
        protected internal const bool C_ADDRESS_IGNORE_BOOTLOADER2RESETVECTOR = true;

        #endregion

        #region STM8

        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 8KB = 8192
        /// </summary>
        protected const int C_MAX_CODESIZE_STM8 = 0x2000;

        /// <summary>
        /// Boot loader start address
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_START_STM8 = 0x8000;

        /// <summary>
        /// Boot loader end address
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_END_STM8 = 34815;


        /// <summary>
        /// Start Address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESETVECTOR_START_STM8 = 0x8840;

        /// <summary>
        /// Size of C_ADDRESS_RESETVECTOR_START_STM8
        /// </summary>
        protected internal const int C_RESETVECTOR_SIZE_STM8 = 0x4;

        /// <summary>
        /// End-address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_STM8 = C_ADDRESS_RESETVECTOR_START_STM8 + C_RESETVECTOR_SIZE_STM8 - 1;

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_APPHEADER_START_STM8 = 34816;

        /// <summary>
        /// Start Address of Application File Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_START_STM8 = C_ADDRESS_RESET_VECTORS_END_STM8 + 1;
        #endregion

        #region PIC

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        internal const int C_ADDRESS_APPHEADER_START_PIC = 4096;
        #endregion

        #region R8C (Renesas)

        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 131072 = 0x20000
        /// </summary>
        protected const int C_MAX_CODESIZE_RENESAS = 0x00020000;

        /// <summary>
        /// Boot loader start address
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_START_RENESAS = 9216;

        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_APPHEADER_START_RENESAS = 0x4000;

        /// <summary>
        /// Start Address of non-Bootloader parts of Application File Data in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_RENESAS = 0xFFFF;

        /// <summary>
        /// This is the last data byte, inclusive. The span 0x4000..0x23FFF therefore holds 0x20000
        /// bytes, which matches C_MAX_CODESIZE_RENESAS.
        /// </summary>
        protected const int C_DATA_END_RENESAS = 147455; // 0x023FFF

        #endregion

        #region TLE987 (Infineon)

        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 131072 = 0x20000
        /// </summary>
        protected const int C_MAX_CODESIZE_TLE987 = 0x00020000;

        /// <summary>
        /// Boot loader start address: 0x11000000
        /// </summary>
        protected const int C_ADDRESS_BOOTLOADER_START_TLE987 = 0x11000000;
        
        /// <summary>
        /// for TLE9877: starting address of area for NAD/NAC information
        /// defining the slave's address within the bus
        /// </summary>
        protected internal const int C_ADDRESS_NAC_NAD_START_TLE987 = 0x110;

        /// <summary>
        /// for TLE9877: amount of bytes reserved for NAD/NAC information
        /// defining the slave's address within the bus
        /// </summary>
        protected internal const int C_NAC_NAD_INFO_SIZE_TLE987 = 4;

        #endregion

        #region RL78 (Renesas M2)

        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 187903 = 0x2DDFF
        /// </summary>
        protected const int C_MAX_CODESIZE_RL78 = 0x0002DDFF;

        /// <summary>
        /// Start address of Application File Data in Byte-Array
        /// </summary>
        protected const int C_ADDRESS_DATA_START_RL78 = 0x2000;
        /// <summary>
        /// Start Address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESETVECTOR_START_RL78 = 0x2000;
        /// <summary>
        /// Size of C_ADDRESS_RESETVECTOR_START_RL78
        /// </summary>
        protected internal const int C_RESETVECTOR_SIZE_RL78 = 0x4;
        /// <summary>
        /// End-address of Reset Vectors in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_RESET_VECTORS_END_RL78 = C_ADDRESS_RESETVECTOR_START_RL78 + C_RESETVECTOR_SIZE_RL78 - 1;
        /// <summary>
        /// Start Address of Application Header in Byte-Array
        /// </summary>
        protected internal const int C_ADDRESS_APPHEADER_START_RL78 = 0x2100;
        #endregion
        /// <summary>
        /// Max. memory (flash + data) amount for this device family: 512KB = 524288
        /// </summary>
        protected const int C_MAX_CODESIZE_FM4 = 0x00080000;

        /// <summary>
        /// On target memory size also limited by RAM-area
        /// </summary>
        protected internal const int C_MAX_IMAGE_SIZE = 0x00080000;

        /// <summary>
        /// This can be used for calculating the right Address
        /// Is mostly the same as the C_MAX_IMAGE_SIZE
        /// but isn't true for FM3 and LPC
        /// </summary>
        protected internal const int C_ADDRESSMODULO = 0x80000;
        #endregion
        /// <summary>
        /// This holds the protocol that selects every per-family address below. Until it is
        /// assigned it keeps the enum's default value.
        /// </summary>
        protected GarroVik.Communication.Base.DataTypes.EBootloader oSupportedBootloader;
        
        /// <summary>
        /// Amount of bytes needed to compare the current flash image's content with this value,
        /// will always be four
        /// </summary>
        protected int intMagicNumberLength = (int)(C_MAGICNUMBER_LE.Length / 2d);

        /// <summary>
        /// Holds the entire flash image data of the application; it
        /// will be completed by some additional content in accordance with
        /// the memory layout of the corresponding, aimed microcontroller device
        /// </summary>
        protected byte[] btarFlashImageData = new byte[C_MAX_IMAGE_SIZE];

        #region properties
        /// <summary>
        /// Flash image data address aka. bootloader data address start wise
        /// </summary>
        internal int StartAddressModulo { get; set; } = C_MAX_IMAGE_SIZE;
        #endregion
        #endregion
        /// <summary>
        /// The given array replaces the 512 KB buffer allocated by the field initializer. Its
        /// length overrides the default StartAddressModulo.
        /// </summary>
        public FlashImageStructure(byte[] btarFlashImageData)
        {
            this.btarFlashImageData = btarFlashImageData;
            // The array must not be null, because reading Length here would throw a
            // NullReferenceException.
            this.StartAddressModulo = btarFlashImageData.Length;
        } 

        #region interface
        #region properties
        /// <summary>
        /// Required array of flash data containing the
        /// padded data of the application + additional flashtool-required data
        /// (application header, reset vectors, etc.)
        /// </summary>
        public virtual byte[] FlashImageData
        {
            get
            {
                return this.btarFlashImageData;
            }
            set
            {
                this.btarFlashImageData = value;
            }
        }
        /// <summary>
        /// MCU-family specific boot loader derived instance type
        /// </summary>
        protected internal virtual GarroVik.Communication.Base.DataTypes.EBootloader SupportedBootloader
        {
            get
            {
                return this.oSupportedBootloader;
            }
            protected set
            {
                this.oSupportedBootloader = value;
            }
        }
        /// <summary>
        /// This flag defaults to false.
        /// </summary>
        internal bool NRF51_USE_OLD_MEMORY_LAYOUT_LEGACY_SUPPORT { get; set; } = false;

        /// <summary>
        /// Device-dependent page size, used for the reset vector layout of R8C devices
        /// </summary>
        protected internal int PageSize { get; set; } = default(int);
        #endregion

        #region methods
        /// <summary>
        /// This maps an MCU family to the bootloader protocol it is flashed with. Several families
        /// share one protocol: STM32G070, INFINEON_TLE and both GIGADEVICE types all use MISADEX. Any
        /// family not listed gives Unknown. The result is only returned; SupportedBootloader is not
        /// set here.
        /// </summary>
        protected internal GarroVik.Communication.Base.DataTypes.EBootloader GetBootloaderType(EMCUFamilyType eMCUType)
        {
            switch (eMCUType)
            {
                case EMCUFamilyType.RENESAS_R8C_TINY:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.R8C;
                case EMCUFamilyType.STM32F10X:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.STM32;
                case EMCUFamilyType.STM32G070:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX;
                case EMCUFamilyType.STM8:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.STM8;
                case EMCUFamilyType.SPANSION_CYPRESS_FM4:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.FM4;
                case EMCUFamilyType.PIC18:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.PIC;
                case EMCUFamilyType.SPANSION_CYPRESS_FM3:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.FM3;
                case EMCUFamilyType.NRF51:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.NRF51;
                case EMCUFamilyType.RENESAS_RL78:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.RL78;
                case EMCUFamilyType.INFINEON_TLE:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX;
                case EMCUFamilyType.CYPRESS_PSOC4:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.Cypress;
                case EMCUFamilyType.GIGADEVICE32E:
                case EMCUFamilyType.GIGADEVICE32L:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX;
                default:
                    return GarroVik.Communication.Base.DataTypes.EBootloader.Unknown;
            }

        }
        #region AppHeader

        /// <summary>
        /// Application header data section's start address within entire flash image stream
        /// </summary>
        /// <remarks>
        /// This property must be used when downloading the array
        /// of bytes making up the entire image which will include
        /// the bootloader code itself!
        /// </remarks>
        protected internal virtual int AppHeader_StartAddress
        {
            get
            {
                // Every address getter switches on SupportedBootloader, so it has to be set before
                // these values are read. Any protocol without a fixed layout here gives 0.
                switch (this.SupportedBootloader)
                {
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM32:
                        return C_ADDRESS_APPHEADER_START_STM32;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM8:
                        return C_ADDRESS_APPHEADER_START_STM8;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM4:
                        return C_ADDRESS_APPHEADER_START_FM4;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM3:
                        return C_ADDRESS_APPHEADER_START_FM3;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.R8C:
                        return C_ADDRESS_APPHEADER_START_RENESAS;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.PIC:
                        return 0; // this needs to be here - PIC bootloader replies 0
                                  // on GetInfo/Header command, hence the returned address is redundant
                    case GarroVik.Communication.Base.DataTypes.EBootloader.LOGIClinkAPI:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.NRF51:
                        return C_ADDRESS_APPHEADER_START_NRF51;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.TLE987_FASTLIN:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX:
                        // MISADEX covers several MCU families, so no single header address applies
                        // here and 0 is returned.
                        return 0;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.RL78:
                        // The RL78 header at 0x2100 follows the 4-byte reset vector area at
                        // 0x2000..0x2003.
                        return C_ADDRESS_APPHEADER_START_RL78;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.None: // correct default case
                    case GarroVik.Communication.Base.DataTypes.EBootloader.Unknown: // bootloader has to be defined
                        return 0;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// Reset Vectors data section's start address within entire flash image stream
        /// </summary>
        /// <remarks>
        /// This property must be used when downloading the array of bytes making up the entire image which will include the bootloader code itself!
        /// </remarks>
        protected internal virtual int ResetVector_StartAddress
        {
            get
            {
                switch (this.SupportedBootloader)
                {
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM32:
                        // The STM32 reset vectors start 0x1000 bytes above the flash base of
                        // 0x08000000, at 0x08001000.
                        return C_ADDRESS_RESETVECTOR_START_STM32;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM8:
                        return C_ADDRESS_RESETVECTOR_START_STM8;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM4:
                        return C_ADDRESS_RESETVECTOR_START_FM4;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM3:
                        return C_ADDRESS_RESETVECTOR_START_FM3;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.R8C:
                        // The R8C reset vectors fill the last page that ends at 0xFFFF, so the
                        // start depends on PageSize. With a page size of 256 the start is 0xFF00.
                        // With PageSize left at its default of zero the start becomes 0x10000, one
                        // past the end address, and the data length is zero.
                        return C_ADDRESS_RESET_VECTORS_END_RENESAS - PageSize + 1;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.PIC:
                        return 0; // this needs to be here - PIC bootloader replies 0
                                  // on GetInfo/Header command, hence the returned address is redundant
                    case GarroVik.Communication.Base.DataTypes.EBootloader.NRF51:
                        return C_ADDRESS_RESETVECTOR_START_NRF51;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.LOGIClinkAPI:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.TLE987_FASTLIN:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX:
                        return 0;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.RL78:
                        // The RL78 reset vectors start at the same address as the application
                        // data, 0x2000.
                        return C_ADDRESS_RESETVECTOR_START_RL78;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.None: // correct default case
                    case GarroVik.Communication.Base.DataTypes.EBootloader.Unknown: // bootloader has to be defined
                        return 0;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// Reset Vectors data section's end address within entire flash image stream
        /// </summary>
        /// <remarks>
        /// This property must be used when downloading the array of bytes making up the entire image which will include the bootloader code itself!
        /// </remarks>
        protected internal virtual int ResetVector_EndAddress
        {
            get
            {
                switch (this.SupportedBootloader)
                {
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM32:
                        // For STM32 this is 0x08001000 + 0x200 - 1 = 0x080011FF. The application
                        // header starts on the next byte.
                        return C_ADDRESS_RESET_VECTORS_END_STM32;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM8:
                        // For STM8 this is 0x8840 + 4 - 1 = 0x8843.
                        return C_ADDRESS_RESET_VECTORS_END_STM8;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM4:
                        return C_ADDRESS_RESET_VECTORS_END_FM4;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM3:
                        return C_ADDRESS_RESET_VECTORS_END_FM3;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.R8C:
                        // The R8C end address is fixed at 0xFFFF whatever the page size.
                        return C_ADDRESS_RESET_VECTORS_END_RENESAS;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.PIC:
                        return 0; // this needs to be here - PIC bootloader replies 0
                                  // on GetInfo/Header command, hence the returned address is redundant
                    case GarroVik.Communication.Base.DataTypes.EBootloader.NRF51:
                        return C_ADDRESS_RESET_VECTORS_END_NRF51;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.LOGIClinkAPI:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.TLE987_FASTLIN:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX:
                        return 0;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.RL78:
                        // For RL78 this is 0x2000 + 4 - 1 = 0x2003.
                        return C_ADDRESS_RESET_VECTORS_END_RL78;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.None: // correct default case
                    case GarroVik.Communication.Base.DataTypes.EBootloader.Unknown: // bootloader has to be defined
                        return 0;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// Amount of bytes denoting the length of the reset vectors data section
        /// within the entire flash image stream
        /// </summary>
        /// <remarks>
        /// This property must be used when downloading the array
        /// of bytes making up the entire image which will include
        /// the bootloader code itself!
        /// </remarks>
        protected internal virtual int ResetVector_DataLength
        {
            get
            {
                switch (this.SupportedBootloader)
                {
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM32:
                        return C_RESETVECTOR_SIZE_STM32;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.STM8:
                        return C_RESETVECTOR_SIZE_STM8;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM4:
                        return C_RESETVECTOR_SIZE_FM4;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.FM3:
                        return C_RESETVECTOR_SIZE_FM3;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.R8C:
                        // This length comes from PageSize and not from a constant, so it stays in
                        // step with the R8C start address above. It is zero until PageSize is set.
                        return this.PageSize;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.PIC:
                        return 0; // this needs to be here - PIC bootloader replies 0
                                  // on GetInfo/Header command, hence the returned address is redundant
                    case GarroVik.Communication.Base.DataTypes.EBootloader.NRF51:
                        return C_RESETVECTOR_SIZE_NRF51;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.LOGIClinkAPI:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.TLE987_FASTLIN:
                        return 0;
                    case GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX:
                        return 0;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.RL78:
                        return C_RESETVECTOR_SIZE_RL78;

                    case GarroVik.Communication.Base.DataTypes.EBootloader.None: // correct default case
                    case GarroVik.Communication.Base.DataTypes.EBootloader.Unknown: // bootloader has to be defined
                        return 0;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// Required offset into the entire flash image for downloading the
        /// actual start address of the application header's data
        /// </summary>
        protected internal virtual int AppHeader_StartAddressInByteArray
        {
            get
            {
                int intAdjustedAddress;
                // Only the offset within a 512 KB window is kept. For STM32 the header sits at
                // 0x08001200, and 0x08001200 % 0x80000 gives 0x1200, because the flash base
                // 0x08000000 is a whole multiple of 0x80000. Addresses below 0x80000, such as STM8
                // at 34816, pass through unchanged.
                intAdjustedAddress = this.AppHeader_StartAddress % C_MAX_IMAGE_SIZE;
                return intAdjustedAddress;
            }
        }

        /// <summary>
        /// Amount of bytes denoting the length of the
        /// application header's data section
        /// </summary>
        protected internal int AppHeader_DataLength
        {
            get
            {
                // The header length is the same 16 bytes for every MCU family.
                return C_APP_HEADER_DATA_LENGTH;
            }
        }
        #endregion

        #region ResetVector
        /// <summary>
        /// Required offset into the entire flash image for downloading
        /// the actual start address of the reset vector's data
        /// </summary>
        protected internal int ResetVector_StartAddressInByteArray
        {
            get
            {
                int intAdjustedAddress;
                // The modulo is taken on the full device address, as for the header. For STM32,
                // 0x08001000 % 0x80000 gives 0x1000.
                intAdjustedAddress = this.ResetVector_StartAddress % C_MAX_IMAGE_SIZE;
                return intAdjustedAddress;
            }
        }

        /// <summary>
        /// Required offset into the entire flash image download
        /// byte array for locating the reset vector's data end-address
        /// </summary>
        protected internal int ResetVector_EndAddressInByteArray
        {
            get
            {
                int intAdjustedAddress;
                // For STM32, 0x080011FF % 0x80000 gives 0x11FF. The end address is inclusive, so
                // the reset vectors cover end minus start plus one bytes, which is 0x200 here.
                intAdjustedAddress = this.ResetVector_EndAddress % C_MAX_IMAGE_SIZE;
                return intAdjustedAddress;
            }
        }
        #endregion

        #region Write full file
        /// <summary>
        /// Write the set flash image data to the given file path, one byte value per line,
        /// intended for debugging; returns false when writing failed
        /// </summary>
        public bool saveFlashImageData(string strPath)
        {
            // This stays true unless writing the lines throws.
            bool isValid = true;

            // FileMode.Create overwrites any existing file. The stream is opened before the try
            // block, so a bad path or denied access throws to the caller instead of returning
            // false.
            System.IO.FileStream writer = new System.IO.FileStream(strPath, System.IO.FileMode.Create);
            System.IO.StreamWriter sw = new System.IO.StreamWriter(writer);

            try
            {
                for (int i = 0; i < this.FlashImageData.Length; i++)
                {
                    // Each byte is written as its decimal value, one per line. For example 0xCA is
                    // written as "202".
                    sw.WriteLine(this.FlashImageData[i]);
                }
                // Closing the StreamWriter flushes its buffered text. This happens before the
                // underlying FileStream is closed, so no lines are lost.
                sw.Close();
                writer.Close();
            }
            catch (Exception)
            {
                // Any exception raised while writing or closing is reported only through the false
                // return value.
                isValid = false;
            }

            return isValid;
        }
        #endregion
        #endregion
        #endregion
    }
}
