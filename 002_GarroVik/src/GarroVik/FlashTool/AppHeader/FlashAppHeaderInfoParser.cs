namespace GarroVik.FlashTool.AppHeader
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Runtime.CompilerServices;
    using GarroVik.Communication.Base.BL.DataTypes;
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.Utilities;
    using GarroVik.FlashTool.DataTypes;

    /// <summary>
    /// Provides the functionality to parse a flash image to detect (and parse) the app info structure.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class FlashAppHeaderInfoParser : FlashTool.DataTypes.FlashImageStructure
    {
        #region Properties

        /// <summary>
        /// Gets or sets the id of application info.
        /// </summary>
        /// <value>The id of application info.</value>
        protected internal EAPPINFO_ID AppInfoID { get; set; } = EAPPINFO_ID.UNKNOWN;

        #endregion Properties

        #region constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="FlashAppHeaderInfoParser" /> class.
        /// </summary>
        /// <param name="btarFlashImageData">byte array, contains flash image data</param>
        public FlashAppHeaderInfoParser(byte[] btarFlashImageData)
            : base(btarFlashImageData)
        {
            // Starts with a header whose AppInfoID is UNKNOWN, so SupportedBootloader is not
            // resolved before a header has been parsed.
            this.AppInfoHeader = new AppInfoHeaderNotSupported();
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="FlashAppHeaderInfoParser" /> class.
        /// </summary>
        /// <param name="btarFlashImageData">byte array, contains flash image data</param>
        /// <param name="iAddressOffset">Address-Offset of Flash image</param>
        public FlashAppHeaderInfoParser(byte[] btarFlashImageData, int iAddressOffset)
            : base(btarFlashImageData)
        {
            this.AppInfoHeader = new AppInfoHeaderNotSupported();
            // Subtracted from caller addresses in parseAppHeader(EMCUFamilyType, int) to turn a
            // device address into an index into the image array.
            this.AddressOffset = iAddressOffset;
        }


        #endregion constructor

        #region Properties

        /// <summary>
        /// Gets or sets the offset original start address of the flash image.
        /// </summary>
        /// <value>The offset original start address of the flash image.</value>
        internal int AddressOffset { get; set; }


        /// <summary>
        /// Gets or sets the app header_ start address in byte array.
        /// </summary>
        /// <value>The app header_ start address in byte array.</value>
        internal int AppHeader_StartAddressInByteArray { get; set; }


        /// <summary>
        /// Gets the length of the magic number.
        /// </summary>
        /// <value>The length of the magic number.</value>
        protected internal int MagicNumberLength
        {
            get { return intMagicNumberLength; }
        }


        /// <summary>
        /// Gets or sets the app info header.
        /// </summary>
        /// <value>The app info header.</value>
        protected internal IAppInfoHeader AppInfoHeader { get; set; }


        /// <summary>
        /// Gets the type of the supported boot loader.
        /// </summary>
        /// <value>The type of the supported boot loader.</value>
        protected internal override EBootloader SupportedBootloader
        {
            get
            {
                // use lazy assignment
                if (oSupportedBootloader == default(EBootloader))
                {
                    // The bootloader is resolved only after a known header exists; while it is
                    // UNKNOWN the default value is returned and resolution is tried again on the
                    // next read.
                    if ((AppInfoHeader.AppInfoID != EAPPINFO_ID.UNKNOWN))
                    {
                        // The result is cached, so a later header change does not update it unless
                        // the value is reset through the setter.
                        this.oSupportedBootloader = this.GetBootloaderType();
                    }
                }
                else
                {
                    // pass SupportedBootloader
                }

                return oSupportedBootloader;
            }

            protected set
            {
                this.oSupportedBootloader = value;
            }
        }

        #endregion Properties

        #region methods

        /// <summary>
        /// Checks the magic number.
        /// </summary>
        /// <param name="iMagicNumberStartAddress">The i magic number start address.</param>
        /// <param name="oEndian">Endianness of the magic number.</param>
        /// <returns>ECommunicationError.OK if magic number is correct</returns>
        private ECommunicationError checkMagicNumber(int iMagicNumberStartAddress, ref EEndian oEndian)
        {
            ECommunicationError oECommunicationError = ECommunicationError.OK;
            string strReadValue = "";
            bool[] bCheckMagicNumber = { true, true };

            // check with actual start addresses for nearly max app-header length
            for (int i = 0; i < MagicNumberLength; i++)
            {
                // Bytes are compared as two-digit uppercase hex text against the marker strings,
                // two characters per byte.
                strReadValue = string.Format("{0:X2}", FlashImageData[iMagicNumberStartAddress + i]);

                // Both markers are tracked at once; each one drops out at its first mismatch and
                // is not checked again.
                if (bCheckMagicNumber[0])
                {
                    if (strReadValue != C_MAGICNUMBER_LE.Substring(i * 2, 2))
                    {
                        bCheckMagicNumber[0] = false;
                    }
                    else
                    {
                        // pass matching values
                    }
                }
                else
                {
                    // pass matching values
                }

                if (bCheckMagicNumber[1])
                {
                    if (strReadValue != C_MAGICNUMBER_BE.Substring(i * 2, 2))
                    {
                        bCheckMagicNumber[1] = false;
                    }
                    else
                    {
                        // pass matching values
                    }
                }
                else
                {
                    // pass matching values
                }

                // signal error if no options for magic number are available any more
                if (!bCheckMagicNumber[0] && !bCheckMagicNumber[1])
                {
                    // Stops early once neither marker can still match, so the remaining bytes are
                    // not read.
                    oECommunicationError = ECommunicationError.WRONG_MAGICNUMBER_ERROR;
                    break;
                }
                else
                {
                    // pass on  because there is at least one option left
                }
            }


            // check which magic number configuration was successful
            if (bCheckMagicNumber[0])
            {
                // Little endian wins when both markers match the whole length.
                oEndian = EEndian.LittleEndian;
                oECommunicationError = ECommunicationError.OK;
            }
            else if (bCheckMagicNumber[1])
            {
                oEndian = EEndian.BigEndian;
                oECommunicationError = ECommunicationError.OK;
            }
            else
            {
                // A full mismatch ends as GENERAL_ERROR here, replacing the
                // WRONG_MAGICNUMBER_ERROR set inside the loop.
                oECommunicationError = ECommunicationError.GENERAL_ERROR;
            }

            // if magic number was successful, store the start address for later use
            if (oECommunicationError == ECommunicationError.OK)
            {
                // Stored only when a marker matched, so a failed check leaves the earlier start
                // address in place.
                AppHeader_StartAddressInByteArray = iMagicNumberStartAddress;
            }
            else
            {
                // pass magic number not matching
            }

            return oECommunicationError;
        }


        /// <summary>
        /// Parses the app header.
        /// </summary>
        /// <param name="oTargetPlatformType">Type of the o target platform.</param>
        /// <param name="iAppHeaderStartAddress">The i app header start address.</param>
        /// <param name="iBINAddressStart">The app-header start address in the binary image file (not the start address of the flashimage)</param>
        /// <returns>ECommunicationError.OK if app header was parsed correctly</returns>
        protected internal ECommunicationError parseAppHeader(ref ETargetPlatformType oTargetPlatformType, int iAppHeaderStartAddress, int iBINAddressStart = 0)
        {
            ECommunicationError oECommunicationError = ECommunicationError.OK;
            EEndian oEndian = EEndian.LittleEndian;

            // Addresses wrap into a 512 KB window; for example 0x80010 becomes 0x10.
            iAppHeaderStartAddress %= 0x80000; // 512KB possible, 0x80000

            oECommunicationError = this.checkMagicNumber(iAppHeaderStartAddress, ref oEndian);

            if (oECommunicationError == ECommunicationError.OK)
            {
                // The byte right after the marker selects the header revision and so the class
                // that parses the rest.
                this.AppInfoID = (EAPPINFO_ID)FlashImageData[iAppHeaderStartAddress + this.MagicNumberLength];
                FlashAppHeaderInfoParser _oFlashAppHeader = this;

                switch (this.AppInfoID)
                {
                    case EAPPINFO_ID.Rev0:
                        this.AppInfoHeader = new AppInfoHeaderRev0(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        break;

                    case EAPPINFO_ID.Rev1:
                        this.AppInfoHeader = new AppInfoHeaderRev1(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        break;

                    case EAPPINFO_ID.Rev2:
                        this.AppInfoHeader = new AppInfoHeaderRev2(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        break;

                    case EAPPINFO_ID.Rev3:
                        this.AppInfoHeader = new AppInfoHeaderRev3(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        break;

                    case EAPPINFO_ID.Rev4:
                        this.AppInfoHeader = new AppInfoHeaderRev4(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        break;

                    case EAPPINFO_ID.Rev5:
                        this.AppInfoHeader = new AppInfoHeaderRev5(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        break;

                    case EAPPINFO_ID.Rev6:
                        this.AppInfoHeader = new AppInfoHeaderRev6(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        ((AppInfoHeaderRev6)this.AppInfoHeader).BINAddressStart = iBINAddressStart;
                        break;

                    default:
                        this.AppInfoHeader = new AppInfoHeaderNotSupported(ref _oFlashAppHeader, oTargetPlatformType, oEndian);
                        ((AppInfoHeaderNotSupported)this.AppInfoHeader).AppInfoRev = (int)this.AppInfoID;
                        break;
                }

                // Check for some unsupported info ID or endian combinations
                if ((this.AppInfoID == EAPPINFO_ID.Rev3) && (oEndian == EEndian.LittleEndian))
                {
                    // Rev3 headers are accepted only with the big-endian marker.
                    oECommunicationError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }

                // Let the app header do it's own parsing
                if (oECommunicationError == ECommunicationError.OK)
                {
                    // The revision-specific parse runs only while no error has been set, so Rev3
                    // little endian is never parsed further.
                    if (!AppInfoHeader.parseAppHeaderInfo())
                    {
                        oECommunicationError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                    }
                    else
                    {
                        // pass no error
                    }
                }
                else
                {
                    // Parsing failed, do nothing
                }

                if (oECommunicationError == ECommunicationError.OK)
                {
                    // Only info IDs from 1 up are used to pick the platform; an ID of 0 keeps the
                    // platform the caller passed in.
                    if (this.AppInfoHeader != null && (int)this.AppInfoHeader.AppInfoID >= 1)
                    {
                        // An MCU family with no case here leaves the platform unchanged and still
                        // returns OK; only UNKNOWN is an error.
                        switch (this.AppInfoHeader.MCUType)
                        {
                            case EMCUFamilyType.UNKNOWN:
                                oECommunicationError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                                break;

                            case EMCUFamilyType.RENESAS_R8C_TINY:
                                oTargetPlatformType = ETargetPlatformType.RENESAS;
                                break;

                            case EMCUFamilyType.RENESAS_RL78:
                                oTargetPlatformType = ETargetPlatformType.RL78;
                                break;

                            case EMCUFamilyType.STM32F10X:
                            case EMCUFamilyType.STM32G070:
                                oTargetPlatformType = ETargetPlatformType.STM32;
                                break;

                            case EMCUFamilyType.SPANSION_CYPRESS_FM3:
                                oTargetPlatformType = ETargetPlatformType.FM3;
                                break;

                            case EMCUFamilyType.SPANSION_CYPRESS_FM4:
                                oTargetPlatformType = ETargetPlatformType.FM4;
                                break;

                            case EMCUFamilyType.NRF51:
                                oTargetPlatformType = ETargetPlatformType.NRF51;
                                break;

                            case EMCUFamilyType.PIC18:
                                oTargetPlatformType = ETargetPlatformType.PIC;
                                break;

                            case EMCUFamilyType.STM8:
                                oTargetPlatformType = ETargetPlatformType.STM8;
                                break;

                            case EMCUFamilyType.INFINEON_TLE:
                                oTargetPlatformType = ETargetPlatformType.TLE987;
                                break;

                            case EMCUFamilyType.CYPRESS_PSOC4:
                                oTargetPlatformType = ETargetPlatformType.CYPRESS;
                                break;

                            case EMCUFamilyType.GIGADEVICE32E:
                            case EMCUFamilyType.GIGADEVICE32L:
                                oTargetPlatformType = ETargetPlatformType.GIGADEVICE32;
                                break;
                        }
                    }
                    else
                    {
                        // Parse inner _oFlashAppHeader failed, do nothing
                    }
                }
                else
                {
                    // Parsing failed, do nothing
                }
            }
            else
            {
                // magic number not matching, do nothing
            }

            return oECommunicationError;
        }


        /// <summary>
        /// Determines the name of the current class.
        /// </summary>
        /// <returns>The class name of the current instance</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string GetCurrentClassName()
        {
            // Frame 1 is the caller of this method, so the name returned is the caller's declaring
            // class; NoInlining keeps that frame in place.
            StackTrace stackTrace = new StackTrace(new StackFrame(1));
            StackFrame stackFrame = stackTrace.GetFrame(0);
            System.Reflection.MethodBase methodBase = stackFrame.GetMethod();
            Type declaringType = methodBase.DeclaringType;

            return declaringType.Name.ToString();
        }


        /// <summary>
        /// Parses the app header with a given microcontroller family type
        /// </summary>
        /// <param name="eMCUType">microcontroller family type</param>
        /// <param name="lAppHeaderStartAddress">app-header start address</param>
        /// <returns>return ECommunicationError.OK if parsing was successful</returns>
        public ECommunicationError parseAppHeader(FlashTool.DataTypes.EMCUFamilyType eMCUType, int lAppHeaderStartAddress)
        {
            // The bootloader is set from the given family before the platform switch, so it is set
            // even when UNKNOWN_DEVICE_TYPE is returned.
            this.SupportedBootloader = this.GetBootloaderType(eMCUType);
            ETargetPlatformType _oTargetPlatformType;

            switch (eMCUType)
            {
                case EMCUFamilyType.RENESAS_R8C_TINY:
                    _oTargetPlatformType = ETargetPlatformType.RENESAS;
                    break;

                case EMCUFamilyType.STM32F10X:
                case EMCUFamilyType.STM32G070:
                    _oTargetPlatformType = ETargetPlatformType.STM32;
                    break;

                case EMCUFamilyType.STM8:
                    _oTargetPlatformType = ETargetPlatformType.STM8;
                    break;

                case EMCUFamilyType.SPANSION_CYPRESS_FM4:
                    _oTargetPlatformType = ETargetPlatformType.FM4;
                    break;

                case EMCUFamilyType.PIC18:
                    _oTargetPlatformType = ETargetPlatformType.PIC;
                    break;

                case EMCUFamilyType.SPANSION_CYPRESS_FM3:
                    _oTargetPlatformType = ETargetPlatformType.FM3;
                    break;

                case EMCUFamilyType.NRF51:
                    _oTargetPlatformType = ETargetPlatformType.NRF51;
                    break;

                case EMCUFamilyType.INFINEON_TLE:
                    _oTargetPlatformType = ETargetPlatformType.TLE987;
                    break;

                case EMCUFamilyType.GIGADEVICE32E:
                case EMCUFamilyType.GIGADEVICE32L:
                    _oTargetPlatformType = ETargetPlatformType.GIGADEVICE32;
                    break;

                // Families with no case here, such as RL78 and PSOC4, stop before any parsing.
                default:
                    // No supported EMCU type
                    // Getting the parsed platform type is cancelled
                    return ECommunicationError.UNKNOWN_DEVICE_TYPE;
            }

            // Turns the device address into an image index; for example 0x08004000 with offset
            // 0x08000000 gives 0x4000.
            return this.parseAppHeader(ref _oTargetPlatformType, lAppHeaderStartAddress - AddressOffset);
        }


        /// <summary>
        /// Finds the app-header info structure in the flash image and parses it.
        /// </summary>
        /// <param name="oTargetPlatForm">output target platform</param>
        /// <param name="iBINAddressStart">The start address of the app-header in the binary file (not of the flash image)</param>
        /// <returns>ECommunicationError, if search and parsing was successful</returns>
        public ECommunicationError findAndParseAppHeader(ref ETargetPlatformType oTargetPlatForm, int iBINAddressStart = 0)
        {
            /// magic number can have several BL_type versions
            /// *  BE magic number1               Little endian constant                because little endianess is used by most BLs it is tried first
            /// *  BE magic number2               Big endian constant                   good to have, but endianess assigned by found magic number is relevant for the following
            /// *
            /// * Following data is decoded, different methods depending what found at selected index
            /// * - length
            /// * - info type
            /// * - BL type
            int iStartIndex_AppHeader = 0;
            EEndian oEndian = EEndian.BigEndian;
            int[] iMagicNumberCounters = new int[2];
            int iCurrentIndex = 0,
                iHeaderLength;
            EMCUModel oEMCUModel;

            // search in whole image begin
            for (int i = 0; i < FlashImageData.Length; i++) // search in whole image
            {
                string strReadValue = string.Format("{0:X2}", FlashImageData[i]);

                // Each counter is how many marker bytes matched in a row; a mismatch sets it back
                // to zero without rechecking the current byte as a new start.
                if (strReadValue == C_MAGICNUMBER_LE.Substring(iMagicNumberCounters[0] * 2, 2))
                {
                    iMagicNumberCounters[0]++;
                }
                else
                {
                    iMagicNumberCounters[0] = 0;
                }

                if (iMagicNumberCounters[0] * 2 == C_MAGICNUMBER_LE.Length)
                {
                    // Index of the first marker byte; for example with a 4-byte marker finishing
                    // at i = 0x103 the header starts at 0x100.
                    iStartIndex_AppHeader = i - this.MagicNumberLength + 1;
                    oEndian = EEndian.LittleEndian;
                    break;
                }

                // questionable, but not likely to happen.
                // If only BE format is searched, this magic number will be found first always
                if (strReadValue == C_MAGICNUMBER_BE.Substring(iMagicNumberCounters[1] * 2, 2))
                {
                    iMagicNumberCounters[1]++;
                }
                else
                {
                    iMagicNumberCounters[1] = 0;
                }

                if (iMagicNumberCounters[1] * 2 == C_MAGICNUMBER_BE.Length)
                {
                    iStartIndex_AppHeader = i - this.MagicNumberLength + 1;
                    // The endianness is set to big here, and parseAppHeader checks the
                    // marker again and uses the endianness it finds.
                    oEndian = EEndian.BigEndian;
                    break;
                }
            } // search in whole image end

            // decode found data
            iCurrentIndex = iStartIndex_AppHeader;

            // length not relevant right now
            iCurrentIndex = iStartIndex_AppHeader + MagicNumberLength;
            // If no marker is found the start stays 0 and the byte after a marker-length prefix at
            // the image start is read as the header length.
            iHeaderLength = FlashImageData[iCurrentIndex];

            switch (iHeaderLength)
            {
                case 0x00:
                    // not supported
                    return ECommunicationError.GENERAL_ERROR;
                case 0x01:
                    // not supported
                    return ECommunicationError.GENERAL_ERROR;
                case 0x02:
                    // not supported
                    return ECommunicationError.GENERAL_ERROR;
                case 0x03:
                    iCurrentIndex = iStartIndex_AppHeader + 5;
                    // Only length 3 reads the model in the marker's byte order; the other lengths
                    // always read it as big endian.
                    oEMCUModel = (EMCUModel)Tools.ConvertByteArray2Int(FlashImageData, iCurrentIndex, 2, oEndian == EEndian.BigEndian, false);
                    break;
                case 0x04:
                    iCurrentIndex = iStartIndex_AppHeader + 5;
                    // The model is the two bytes at header start + 5, high byte first; for example
                    // 0x12 0x34 gives 0x1234.
                    oEMCUModel = (EMCUModel)((FlashImageData[iCurrentIndex] << 8) + FlashImageData[iCurrentIndex + 1]);
                    break;
                case 0x05:
                    iCurrentIndex = iStartIndex_AppHeader + 5;
                    oEMCUModel = (EMCUModel)((FlashImageData[iCurrentIndex] << 8) + FlashImageData[iCurrentIndex + 1]);
                    break;
                case 0x06:
                    iCurrentIndex = iStartIndex_AppHeader + 5;
                    oEMCUModel = (EMCUModel)((FlashImageData[iCurrentIndex] << 8) + FlashImageData[iCurrentIndex + 1]);
                    break;
                default:
                    // default, not supported
                    return ECommunicationError.GENERAL_ERROR;
            }

            // set MCU info
            switch (oEMCUModel)
            {
                // default
                case EMCUModel.UNKNOWN:
                    // not supported
                    oTargetPlatForm = ETargetPlatformType.Unknown;
                    // An UNKNOWN model still goes on to the full parse with platform Unknown,
                    // unlike an unlisted model, which returns at once.
                    break;
                // R8C
                case EMCUModel.RENESAS2125_LOW_VAL_OR_RENESAS21254:
                case EMCUModel.RENESAS21256:
                case EMCUModel.RENESAS21257:
                case EMCUModel.RENESAS21258:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                // RL78
                case EMCUModel.RENESAS212B_LOW_VAL_OR_RENESAS212B7:
                case EMCUModel.RENESAS212B8:
                case EMCUModel.RENESAS212BA:
                case EMCUModel.RENESAS212BC:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                // RL78 10pin R5F10W16/17
                case EMCUModel.RENESAS212D_LOW_VAL_OR_RENESAS212D7:
                case EMCUModel.RENESAS212D8:
                case EMCUModel.RENESAS212DA:
                case EMCUModel.RENESAS212DC:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                // RL78 20 pin G1H R5F11MEC, R5F11MCC, R5F11MLC, R5F11MGC, R5F11MFC/E
                case EMCUModel.RENESAS21331C:
                case EMCUModel.RENESAS21332C:
                case EMCUModel.RENESAS21334C:
                case EMCUModel.RENESAS21335C:
                case EMCUModel.RENESAS21336C:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                // R5F2L35P R5F2L35M R5F2L35K R5F2L35D
                case EMCUModel.RENESAS2L357M:
                case EMCUModel.RENESAS2L358M:
                case EMCUModel.RENESAS2L35AM:
                case EMCUModel.RENESAS2L35CM:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                // RX
                case EMCUModel.RENESAS100LH:
                case EMCUModel.RENESAS100LJ:
                case EMCUModel.RENESAS100LK:
                case EMCUModel.RENESAS100LL:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                case EMCUModel.RENESAS104MH:
                case EMCUModel.RENESAS104MJ:
                case EMCUModel.RENESAS104MK:
                case EMCUModel.RENESAS104ML:
                case EMCUModel.RENESAS104ME:
                    oTargetPlatForm = ETargetPlatformType.RENESAS;
                    break;
                // ST STM32
                case EMCUModel.STM32F100_LOW_VAL_OR_STM32F100RB:
                case EMCUModel.STM32F100VC:
                case EMCUModel.STM32F101VC:
                case EMCUModel.STM32F103VC:
                    oTargetPlatForm = ETargetPlatformType.STM32;
                    break;
                case EMCUModel.STM32G070RB:
                    oTargetPlatForm = ETargetPlatformType.STM32;
                    break;
                // PIC18F
                case EMCUModel.PIC18LFK22_LOW_VAL_OR_PIC18F44K22:
                case EMCUModel.PIC18F45K22:
                case EMCUModel.PIC18F46K22:
                    oTargetPlatForm = ETargetPlatformType.PIC;
                    break;
                // MSM
                case EMCUModel.MB9BF166NPMC:
                case EMCUModel.MB9BF167NPMC:
                case EMCUModel.MB9BF168NPMC:
                    oTargetPlatForm = ETargetPlatformType.FM4;
                    break;
                // Cypress S6E2H
                case EMCUModel.S6E2H14F0A:
                case EMCUModel.S6E2H16F0A:
                    oTargetPlatForm = ETargetPlatformType.FM4;
                    break;
                // Cypress FM3 Uxx
                case EMCUModel.MB9BF521K:
                case EMCUModel.MB9BF522K:
                case EMCUModel.MB9BF524K:
                    oTargetPlatForm = ETargetPlatformType.FM3;
                    break;
                // ST STM8
                case EMCUModel.STM8S003F3:     // no specific answer regarding the deviceID was found, apart from "16Kbyte Flash"
                    oTargetPlatForm = ETargetPlatformType.STM8;
                    break;
                case EMCUModel.STM8S005K6:     // no specific answer regarding the deviceID was found, apart from "32Kbyte Flash" and "muc-module named "S005"
                    oTargetPlatForm = ETargetPlatformType.STM8;
                    break;
                //  NRF52
                case EMCUModel.NRF51822_XXAA:
                case EMCUModel.NRF51822_XXAB:
                case EMCUModel.NRF51822_XXAC:
                    oTargetPlatForm = ETargetPlatformType.NRF51;
                    break;
                // Infineon TLE987
                case EMCUModel.TLE9877QXA40:
                case EMCUModel.TLE9879QXA40:
                    oTargetPlatForm = ETargetPlatformType.TLE987;
                    break;
                // Cypress PSOC4
                case EMCUModel.CY8C4126AZI_455:
                    oTargetPlatForm = ETargetPlatformType.CYPRESS;
                    break;
                // GigaDevice GD32E230 series
                case EMCUModel.GD32E230K4:
                case EMCUModel.GD32E230K6:
                case EMCUModel.GD32E230K8:
                    oTargetPlatForm = ETargetPlatformType.GIGADEVICE32;
                    break;
                // GigaDevice GD32L230 series
                case EMCUModel.GD32L233KB:
                    oTargetPlatForm = ETargetPlatformType.GIGADEVICE32;
                    break;
                default:
                    // Models with no case here end the search before the header is parsed.
                    return ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
            }

            // The full parse may override the platform chosen here, based on the MCU family stored
            // in the header.
            return this.parseAppHeader(ref oTargetPlatForm, iStartIndex_AppHeader, iBINAddressStart);
        }


        /// <summary>
        /// Gets the type of the boot loader.
        /// </summary>
        /// <returns>The boot loader type of the parsed ECU</returns>
        internal EBootloader GetBootloaderType()
        {
            // Requires AppInfoHeader to be set; the constructors always assign one.
            return this.GetBootloaderType(this.AppInfoHeader.MCUType);
        }


        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>A string that represents the current object.</returns>
        public override string ToString()
        {
            if (this.AppInfoHeader != null)
            {
                return this.AppInfoHeader.ToString();
            }
            else
            {
                // Returns an empty string only if AppInfoHeader was set to null.
                return "";
            }
        }

        #endregion methods
    }
}
