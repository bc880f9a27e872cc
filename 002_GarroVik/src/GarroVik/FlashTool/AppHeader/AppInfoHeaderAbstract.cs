/*
 * Holds the metadata read from an application header inside a flash image: application, OS,
 * config, parameter, diagnostic, CAS and DORTERIO versions, build date and time, MCU model,
 * product support tables, version-control details and the flash and CRC block layout. A subclass
 * gets a FlashAppHeaderInfoParser through a constructor and reads FlashImageData from
 * AppHeaderByteArrayAddress with the protected helpers getVersion, getStringFromByteArray,
 * getBuildDate, getBuildTime and getName, using the length constants to step through the bytes.
 * parseAppHeaderInfo returns false in this class and is virtual. Setting TargetPlatform also sets
 * PointerLength. MCUType, MCUGroup and the motor totals are worked out from the stored fields each
 * time they are read. Debug output goes to Communication.ShowAndLogDebugMessage, with the message
 * text built only on demand.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Utilities;
using GarroVik.Communication;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.FlashTool.AppHeader
{
    /// <summary>
    /// Class for accessing AppHeader Information
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class AppInfoHeaderAbstract : IAppInfoHeader
    {
        /// <summary>
        /// One entry of the flash layout. Entries are kept as values in FlashBlockOrganization.
        /// </summary>
        public struct SFlashBlockOrganization
        {
            /// <summary>
            /// Block type information: Bootprojekt, Flashtool, Config, Parameter ...
            /// </summary>
            public EFlashBlockType BlockType;

            /// <summary>
            /// Start address of the first block element inc. its CRC 
            /// </summary>
            public int BaseAddress;

            /// <summary>
            /// Total Size of all block elements ( without CRC)
            /// </summary>
            public int Size;

            /// <summary>
            /// Shows the base address in decimal and in hex with at least two digits, so 10 gives
            /// "10 (0x0A)" and 4660 gives "4660 (0x1234)".
            /// </summary>
            public override string ToString()
            {
                string result = "Type: " + BlockType.ToString() + "\r\n\t BaseAddress: " + BaseAddress.ToString() + " (0x" +
                    String.Format("{0:X2}", BaseAddress).ToString() + ")" +
                    "\r\n\tSize: " + Size.ToString();
                return result;
            }
        }

        #region Properties
        /// <summary>
        /// Starts as an empty list, not null. Its elements are structs, so the indexer returns a
        /// copy: to change an entry, assign a whole new value to its index.
        /// </summary>
        public List<SFlashBlockOrganization> FlashBlockOrganization { get; set; } = new List<SFlashBlockOrganization>();
        #endregion


        /// <summary>
        /// Describes where one expected CRC is stored and which chunks of memory it covers.
        /// </summary>
        public struct SCRCBlockOrganization
        {
            /// <summary>
            /// CRC type: Appli, config or whole bootproject
            /// </summary>
            public ECRCType CRCType;

            /// <summary>
            /// The address of the expected CRC 
            /// </summary>
            public int CRCAddress;

            /// <summary>
            /// byte order
            /// </summary>
            public EByteOrder ByteOrder;

            /// <summary>
            /// Null in a default-constructed value. Callers should test IsValid or use
            /// null-conditional access before walking it.
            /// </summary>
            public List<SCRCChunk> CRCBlocks;

            /// <summary>
            /// True only when CRCBlocks exists and holds at least one chunk. A null list makes the
            /// ?. yield null, and null &gt; 0 is false.
            /// </summary>
            public bool IsValid
            {
                get
                {
                    if (CRCBlocks?.Count > 0)
                    {
                        return true;
                    }
                    return false;
                }
            }

            /// <summary>
            /// Prints the type, the CRC address in decimal and hex and the byte order, then one
            /// "Block:" line for each chunk. A null or empty chunk list adds nothing after the
            /// header lines.
            /// </summary>
            public override string ToString()
            {
                System.Text.StringBuilder sBlocks = new System.Text.StringBuilder();
                if (CRCBlocks?.Count > 0)
                {
                    CRCBlocks.ForEach(o =>
                    {
                        sBlocks.Append("Block: \t");
                        sBlocks.Append(o.ToString() + "\r\n");
                    }
                    );
                }


                string result = "\tType: " + CRCType.ToString() + "\r\n\t BaseAddress: " + CRCAddress.ToString() + " (0x" +
                    String.Format("{0:X2}", CRCAddress) + ")" + "\r\n\tByteOrder: " + ByteOrder.ToString() + "\r\n" +
                    sBlocks.ToString();
                return result;
            }
        }

        /// <summary>
        /// A single contiguous range, from BaseAddress for Size bytes, that goes into a CRC.
        /// </summary>
        public struct SCRCChunk
        {
            /// <summary>
            /// The address of the beginning CRC chunk
            /// </summary>
            public int BaseAddress;

            /// <summary>
            /// The byte size  of the CRC chunk
            /// </summary>
            public int Size;

            public override string ToString()
            {
                string result = "BaseAddress: " + BaseAddress.ToString() + " (0x" +
                    String.Format("{0:X2}", BaseAddress).ToString() +
                    ")" + "\r\n\tSize: " + Size.ToString();
                return result;
            }

        }

        /// <summary>
        /// A struct property, so reading it gives a copy. Changing a field means assigning the
        /// whole value back. The CRCBlocks list inside is shared by reference between copies.
        /// </summary>
        public SCRCBlockOrganization CRCBlockOrganization { get; set; }

        /// <summary>
        /// Same shape as CRCBlockOrganization, kept as a separate value for the header's own CRC
        /// layout.
        /// </summary>
        public SCRCBlockOrganization CRCHeaderBlockOrganization { get; set; }

        #region Debugging
        /// <summary>
        /// Tag passed as the debug name with every log message this class sends.
        /// </summary>
        private static string C_DEBUG_NAME = "APPINFO_HEADER";

        /// <summary>
        /// Instance entry point for logging. The Caller attributes fill in the calling file, member
        /// and line, and the port is always null here.
        /// </summary>
        protected void ShowAndLogDebugMessage(
            string s,
            EDebugLevel iDebugLevel = EDebugLevel.INFORMATION,
            Exception e = null,
            [CallerFilePath]string filePath = "",
            [CallerMemberName]string memberName = "",
            [CallerLineNumber]int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Wraps a text that is already built in a Lazy, so both overloads end up on the same
        /// Lazy-based path.
        /// </summary>
        static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Wraps the debug name and the thread ID in Lazy values, so GetThreadID runs only if the
        /// logging layer reads Value.
        /// </summary>
        static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            Lazy<string> debugName = new Lazy<string>(() => C_DEBUG_NAME);
            Lazy<string> threadID = new Lazy<string>(() => Communication.Communication.GetThreadID());
            Communication.Communication.ShowAndLogDebugMessage(debugName, threadID, s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }
        /// <summary>
        /// Overload for raw bytes. The message becomes the text, " : " and BitConverter's
        /// dash-separated hex, so {0x01, 0xAB} gives "01-AB". A null or empty array gives
        /// "null|empty". The concatenation runs only when the Lazy is read.
        /// </summary>
        protected void ShowAndLogDebugMessage(
            string s,
            EDebugLevel iDebugLevel,
            byte[] data,
            [CallerFilePath]string filePath = "",
            [CallerMemberName]string memberName = "",
            [CallerLineNumber]int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum);


        }
        #endregion
        #region Member Variables

        /// <summary>
        /// RENESAS default, consistent with the 2-byte pointer length below. The field initializers
        /// do not go through setTargetPlatform.
        /// </summary>
        private ETargetPlatformType oTargetPlatform = ETargetPlatformType.RENESAS;

        private EEndian oEndian = EEndian.LittleEndian;

        /// <summary>
        /// Width in bytes of pointer-sized header fields. It follows TargetPlatform unless it is
        /// set directly.
        /// </summary>
        private int iPointerLength = C_POINTER_R8C_LENGTH;

        private Version oAppVersion = new Version();

        /// <summary>
        /// Fourth version component, kept apart from oAppVersion so that a three-part AppVersion
        /// can still show four parts.
        /// </summary>
        private int iAppVersionSecretPatchLevel;

        private string strBuildDate = "";

        private string strBuildTime = "";

        private string strDeviceOrFirmwareName = "";

        private EBuildType oBuildType;

        private EOSType oOSType;

        private Version oOSVersion = new Version();

        private EMCUModel oMCUModel;

        #region ConfigVersion_Device_and_Driver_include_BillOfMaterialVersion

        /// <summary>
        /// Bill of material (key card (PCB))
        /// </summary>
        private int iBillOfMaterial = -1;

        private EProductLine oProductLine;

        private EFWPlatformType oFirmwareType;

        /// <summary>
        /// MCU Frequency : approx. 16, 32MHz
        /// </summary>
        private int intMCUCoreFreq = -1;
        #endregion

        #region Parameter Version
        private EParameterRuntimeLocation oParamRuntimeLocation;

        private bool bExternalOscillatorUsed;

        private bool bDefaultParameterSetIncluded;

        /// <summary>
        /// These counters start at -1. NumberMotorChannels and NumberMotorGroups add them without
        /// checking, so two unset counts give -2.
        /// </summary>
        private int intNumberMemoPositions = -1;
        private int intNumberMFChannels = -1;
        private int intNumberPWMChannels = -1;
        private int intNumberMFGroups = -1;
        private int intNumberPWMGroups = -1;
        #endregion
        #region Config Version
        private Version oConfigVersion = new Version();
        #endregion
        #region Parameter Version

        /// <summary>
        /// Factory  version
        /// </summary>
        private Version oFactoryParameterVersion = new Version();

        /// <summary>
        /// Adaptive Version
        /// </summary>
        private Version oAdaptiveParameterVersion = new Version();
        #endregion
        #region Diag Version
        private Version oDiagVersion = new Version();
        #endregion
        #region CAS Version
        private ECASType oCASType;

        private Version oCASVersion = new Version();
        #endregion
        #region DORTERIO Version
        private Version oDORTERIOVersion = new Version();

        private ELDPType oDORTERIOType;
        #endregion
        #region Global Version
        private int iMaxNetworkNodes = -1;

        private int iMaxNetworkBaudrate = -1;

        /// <summary>
        /// Table searched by isProductTypeSupported, isProductVariantSupported and
        /// isDeviceSupported. It starts empty, which makes those searches return false.
        /// </summary>
        private List<clsProductInfoTableEntry> lstSupportedProductInfoList = new List<clsProductInfoTableEntry>();
        #endregion
        #region VersionHeader
        private int iNumberOfChangedFiles = -1;

        private string sUserName = "";

        private string sComputerName = "";

        private string sProjectRoot = "";

        /// <summary>
        /// Starts empty. NumberOfChangedFiles is stored on its own and is not taken from this
        /// list's count.
        /// </summary>
        private List<string> lstListOfChangedFiles = new List<string>();
        #endregion
        #endregion

        #region Constants

        /// <summary>
        /// Length of the POINTER that will be used for elements such as Length of image etc. ( for AVR and IAR based project 4 bytes)
        /// </summary>
        protected const int C_POINTER_R8C_LENGTH = 2;

        /// <summary>
        /// Pointer width for 32-bit ARM targets. setTargetPlatform picks it for ARM and ARM32.
        /// </summary>
        protected const int C_POINTER_STM32_LENGTH = 4;

        protected const int C_POINTER_STM8_LENGTH = 2;

        protected const int C_POINTER_PIC_LENGTH = 2;

        protected const int C_POINTER_FM4_LENGTH = 4;

        protected const int C_POINTER_FM3_LENGTH = 4;
        protected const int C_POINTER_NRF51_LENGTH = 4;

        /// <summary>
        /// One byte that identifies the header layout.
        /// </summary>
        protected const int C_APPINFO_ID_LENGTH = 1;

        /// <summary>
        /// Byte lengths of the app version forms: 4 for one byte each of major and minor plus a
        /// 2-byte build, and 6 with a further 2-byte revision. getVersion reads 4 bytes for three
        /// elements and 6 bytes for four.
        /// </summary>
        protected const int C_APPVERSION_LENGTH = 4;

        protected const int C_APPVERSION_LONG_LENGTH = 6;
        /// <summary>
        /// Width of each multi-byte version element that getVersion reads, for both the third and
        /// fourth components.
        /// </summary>
        protected const int C_APPVERSION_SECRETPATCHLEVEL_LENGTH = 2;

        protected const int C_DIAGVERSION_LENGTH = 2;

        protected const int C_CAS_VERSION_LENGTH = 2;

        protected const int C_DORTERIO_VERSION_LENGTH = 2;

        protected const int C_GLBL_VERSION_LENGTH = 4;

        protected const int C_GLBL_VERSION_LONG_LENGTH = 6;
        /// <summary>
        /// Length of Version for System-, Config- , Factory- and AdaptiveParameterVersion  
        /// </summary>
        protected const int C_GLBL_SIMPLEVERSION_LENGTH = 2;

        protected const int C_GLBL_TYPE_INFO_LENGTH = 1;

        /// <summary>
        /// Fixed field widths for the build date and time. getStringFromByteArray stops earlier at
        /// the first zero byte.
        /// </summary>
        protected const int C_BUILDDATE_LENGTH = 12;

        protected const int C_BUILDTIME_LENGTH = 12;

        /// <summary>
        /// Default upper bound for getName. A name fills at most 32 bytes, or less if a zero byte
        /// ends it.
        /// </summary>
        protected const int C_MAX_DEVICENAME_OR_FRIMWARENAME_LENGTH = 32;

        protected const int C_MCUMODEL_LENGTH = 2;

        protected const int C_NUM_ENTRIES_PRODUCTTYPEINFOTABLE_LENGTH = 1;

        /// <summary>
        /// Length of Bill of Material
        /// </summary>
        protected const int C_BILLOFMATERIAL_LENGTH = 2;

        protected const int C_MCUCOREFREQ_LENGTH = 4;

        /// <summary>
        /// VERSION HEADER 
        /// </summary>
        protected const int C_SVNBASEREVISION_LENGTH = 4;

        protected const int C_NUMBEROFCHANGEDFILES_LENGTH = 2;

        protected const int C_VCSTYPE_LENGTH = 1;

        /// <summary>
        /// END VERSION HEADER
        /// </summary>

        /// <summary>
        /// for internal usage, how many different Block/Segment should be marked for erase action
        /// ( currently only 1 block should be supports, but should be possible to extend in future 
        /// to support more blocks
        /// </summary>
        protected const int C_NUMBEROFFLASHBLOCKS_LENGTH = 1;

        /// <summary>
        /// for internal usage, how many separated CRC ares are used
        /// ( usually starting in ram (0x5xx) and reaching till the end of flash
        /// </summary>
        protected const int C_NUMBEROFCRCBLOCKS_LENGTH = 1;

        /// <summary>
        /// Width of an address or size entry in the flash and CRC block tables.
        /// </summary>
        protected const int C_ADDRESSSIZE_LENGTH = 4;


        /// <summary>
        /// Leaves FlashAppHeaderInfoParser null. FlashImageData, AppHeaderByteArrayAddress,
        /// MagicNumberLength and every read helper throw NullReferenceException until a parser is
        /// assigned.
        /// </summary>
        public AppInfoHeaderAbstract()
        {
        }

        /// <summary>
        /// Stores the parser and the byte order. TargetPlatform stays RENESAS and PointerLength
        /// stays 2.
        /// </summary>
        public AppInfoHeaderAbstract(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser,
            EEndian oEndianess)
        {
            FlashAppHeaderInfoParser = oFlashAppHeaderInfoParser;
            this.oEndian = oEndianess;
        }

        /// <summary>
        /// Runs the two-argument constructor first, then sets TargetPlatform, which also updates
        /// PointerLength.
        /// </summary>
        public AppInfoHeaderAbstract(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser,
            ETargetPlatformType oTargetPlatform,
        EEndian oEndianess) : this(ref oFlashAppHeaderInfoParser, oEndianess)
        {
            TargetPlatform = oTargetPlatform;
        }
        #endregion

        #region Properties

        protected FlashAppHeaderInfoParser FlashAppHeaderInfoParser { get; set; } = null;

        /// <summary>
        /// Pass-through to the parser's image bytes. Every offset the read helpers take is an index
        /// into this array.
        /// </summary>
        protected byte[] FlashImageData
        {
            get { return FlashAppHeaderInfoParser.FlashImageData; }
        }

        /// <summary>
        /// Index in FlashImageData where the application header starts, as found by the parser.
        /// </summary>
        protected int AppHeaderByteArrayAddress
        {
            get { return FlashAppHeaderInfoParser.AppHeader_StartAddressInByteArray; }
        }

        protected int MagicNumberLength
        {
            get { return FlashAppHeaderInfoParser.MagicNumberLength; }
        }

        /// <summary>
        /// Can be set directly, but a later TargetPlatform assignment overwrites it.
        /// </summary>
        public int PointerLength
        {
            get { return iPointerLength; }
            set { iPointerLength = value; }
        }

        /// <summary>
        /// The setter stores the platform and then derives PointerLength from it.
        /// </summary>
        public ETargetPlatformType TargetPlatform
        {
            get { return oTargetPlatform; }
            set
            {
                oTargetPlatform = value;
                setTargetPlatform(oTargetPlatform);
            }
        }


        /// <summary>
        /// Maps the platform to a pointer width: ARM and ARM32 get 4, PIC and RENESAS get 2. Any
        /// other platform also gets 2 but returns false. The TargetPlatform setter does not look at
        /// the result.
        /// </summary>
        private bool setTargetPlatform(ETargetPlatformType oTargetPlatForm)
        {
            bool retValue = false;
            switch (oTargetPlatForm)
            {
                case ETargetPlatformType.ARM:
                case ETargetPlatformType.ARM32: PointerLength = C_POINTER_STM32_LENGTH; retValue = true; break;
                case ETargetPlatformType.PIC: PointerLength = C_POINTER_PIC_LENGTH; retValue = true; break;
                case ETargetPlatformType.RENESAS: PointerLength = C_POINTER_R8C_LENGTH; retValue = true; break;
                default: PointerLength = C_POINTER_R8C_LENGTH; retValue = false; break;
            }
            return retValue;
        }


        /// <summary>
        /// UNKNOWN here. Subclasses can override it with the layout they parse.
        /// </summary>
        public virtual EAPPINFO_ID AppInfoID
        {
            get { return EAPPINFO_ID.UNKNOWN; }
        }

        public EEndian Endian
        {
            get { return oEndian; }
        }

        /// <summary>
        /// Set-only alias of oEndian. No constructor or method in this class uses it.
        /// </summary>
        private EEndian Endianess
        {
            set { oEndian = value; }
        }

        public Version AppVersion
        {
            get { return oAppVersion; }
            set
            {
                oAppVersion = value;
                if (oAppVersion.Revision > -1)
                {
                    AppVersionSecretPatchLevel = oAppVersion.Revision;
                }
            }
        }

        /// <summary>
        /// Version.ToString(3) throws ArgumentException when fewer than three components are set.
        /// The default new Version() has only two.
        /// </summary>
        public string AppVersion3String
        {
            get
            {
                return AppVersion.ToString(3);
            }
        }

        public string AppVersion4String
        {
            get
            {
                try
                {
                    return AppVersion.ToString(4);

                }
                catch (Exception)
                {
                    return AppVersionWSecretPatchLevelString;
                }
            }
        }

        public int AppVersionSecretPatchLevel
        {
            get { return iAppVersionSecretPatchLevel; }
            set { iAppVersionSecretPatchLevel = value; }
        }

        public string AppVersionWSecretPatchLevelString
        {
            get
            {
                return new Version(AppVersion.ToString(3) + "." + AppVersionSecretPatchLevel.ToString()).ToString(4);
            }
        }

        public string BuildDateString
        {
            get { return strBuildDate; }
            set { strBuildDate = value; }
        }

        public string BuildTimeString
        {
            get { return strBuildTime; }
            set { strBuildTime = value; }
        }

        public string DeviceOrFirmwareName
        {
            get { return strDeviceOrFirmwareName; }
            set { strDeviceOrFirmwareName = value; }
        }

        /// <summary>
        /// UNKNOWN and the five listed types count as supported whatever the table holds. Any other
        /// type is supported only if some SupportedProductInfoList entry has the same ProductType,
        /// and the loop stops at the first match.
        /// </summary>
        public virtual bool isProductTypeSupported(EProductType oProductType)
        {
            bool bIsProductTypeSupported = false;

            switch (oProductType)
            {
                case EProductType.UNKNOWN:
                    bIsProductTypeSupported = true;
                    break;
                case EProductType.FLR:
                case EProductType.BLDC:
                case EProductType.BLDCSpecial:
                case EProductType.BLDC_V2:
                case EProductType.BLDC_V2Special:
                    bIsProductTypeSupported = true;
                    break;
                default:

                    foreach (clsProductInfoTableEntry oProductInfo in SupportedProductInfoList)
                    {
                        if (oProductInfo.ProductType == oProductType)
                        {
                            bIsProductTypeSupported = true;
                            break;
                        }
                    };

                    break;
            }
            return bIsProductTypeSupported;
        }

        /// <summary>
        /// The same fixed types are accepted at once. For other types, every table entry with a
        /// matching ProductType is searched for a variant whose stored int equals the enum's value.
        /// The loops do not stop early, but the result is the same.
        /// </summary>
        public virtual bool isProductVariantSupported(EProductType oProductType, EInternalProductVariant oProductVariant)
        {
            bool bIsProductVariantSupported = false;

            switch (oProductType)
            {
                case EProductType.UNKNOWN:
                    bIsProductVariantSupported = true;
                    break;
                case EProductType.FLR:
                case EProductType.BLDC:
                case EProductType.BLDCSpecial:
                case EProductType.BLDC_V2:
                case EProductType.BLDC_V2Special:
                    bIsProductVariantSupported = true;
                    break;
                default:

                    foreach (clsProductInfoTableEntry oProductInfo in SupportedProductInfoList)
                    {
                        if (oProductInfo.ProductType == oProductType)
                        {
                            foreach (clsSupportedProductVariants oSupportedProductVariant in oProductInfo.SupportedProductVariants)
                            {
                                if (oSupportedProductVariant.ProductVariant == (int)oProductVariant)
                                {
                                    bIsProductVariantSupported = true;
                                }
                            }
                        }
                    };

                    break;
            }
            return bIsProductVariantSupported;
        }

        /// <summary>
        /// Each named device has a fixed answer whatever the product type. For other devices, the
        /// table decides: an entry with ProductType UNKNOWN accepts any product, otherwise an entry
        /// must match oProductType. An empty table returns false.
        /// </summary>
        public virtual bool isDeviceSupported(EDevice oDeviceType, EProductType oProductType)
        {
            bool bIsDeviceSupported = false;

            switch (oDeviceType)
            {
                case EDevice.None: bIsDeviceSupported = false; break;
                case EDevice.Unknown: bIsDeviceSupported = false; break;
                case EDevice.CBX1:
                case EDevice.CBX2:
                case EDevice.CBXI:
                case EDevice.UnknownCBXX:
                    bIsDeviceSupported = false; break;

                case EDevice.LogicS:
                case EDevice.LogicB:
                case EDevice.LogicK:
                case EDevice.UnknownLogicX:
                    bIsDeviceSupported = false; break;

                case EDevice.FLEX: bIsDeviceSupported = false; break;
                case EDevice.UnknownXCP: bIsDeviceSupported = true; break;

                case EDevice.UnknownXCPOnCAN: bIsDeviceSupported = true; break;

                case EDevice.UnknownHandsetDevice: bIsDeviceSupported = false; break;
                case EDevice.UnknownTestDevice: bIsDeviceSupported = true; break;

                case EDevice.UnknownXCPOnLIN: bIsDeviceSupported = true; break;

                default:
                    {
                        foreach (clsProductInfoTableEntry oProductInfo in SupportedProductInfoList)
                        {

                            if (oProductInfo.ProductType == EProductType.UNKNOWN)
                            {
                                bIsDeviceSupported = true;
                                break;
                            }
                            else if (oProductInfo.ProductType == oProductType)
                            {
                                bIsDeviceSupported = true;
                                break;
                            }
                        }
                    };
                    break;
            }

            return bIsDeviceSupported;
        }



        public EBuildType BuildType
        {
            get { return oBuildType; }
            set { oBuildType = value; }
        }

        public EOSType OSType
        {
            get { return oOSType; }
            set { oOSType = value; }
        }

        public Version OSVersion
        {
            get { return oOSVersion; }
            set { oOSVersion = value; }
        }

        public string OSVersionString
        {
            get
            {
                return OSVersion.ToString(3);
            }
        }

        public EMCUModel MCUModel
        {
            get { return oMCUModel; }
            set { oMCUModel = value; }
        }

        /// <summary>
        /// Plain auto-properties with no logic in this class. Their values come from whoever parses
        /// the header.
        /// </summary>
        public EPointerModel PointerModel { get; set; }

        public EAlignmentModel AlignmentModel { get; set; }

        public int AlignmentLimit { get; set; }

        /// <summary>
        /// Turns MCUModel into two bytes through Tools, reverses them, renders them as hex text and
        /// drops the last hex digit. Formatting a string with {0:X2} returns it unchanged, so the
        /// remaining text is parsed as a decimal number. Any A–F digit left in it makes TryParse
        /// fail and gives UNKNOWN.
        /// </summary>
        public EMCUGroup MCUGroup
        {
            get
            {
                byte[] data = Tools.ConvertInteger2ByteArray((int)MCUModel, 2);

                string strdata = Tools.ConvertByteArray2HexString(Tools.reverseByteArray(data, 0, data.Length));
                strdata = strdata.Remove(strdata.Length - 1);
                int i;
                if (Int32.TryParse(string.Format("{0:X2}", strdata), out i))
                {
                    return (EMCUGroup)i;
                }
                return EMCUGroup.UNKNOWN;
            }
        }

        /// <summary>
        /// Only positive values that are defined in EMCUModel are looked at. The ranges compare
        /// underlying enum values, so each family relies on its models being numbered in one block.
        /// The first range that matches decides the family.
        /// </summary>
        public EMCUFamilyType MCUType
        {
            get
            {
                if ((int)MCUModel > 0 && Enum.IsDefined(typeof(EMCUModel), MCUModel))
                {
                    //Family  
                    //Renesas - R8C_TINY family 
                    if ((int)MCUModel >= (int)EMCUModel.R5F21134FP &&
                        (int)MCUModel <= (int)EMCUModel.R5F21389FP)
                    {
                        return EMCUFamilyType.RENESAS_R8C_TINY;
                    }
                    //Renesas - RL78 family 
                    else if ((int)MCUModel >= (int)EMCUModel.R5F10AMCAFP &&
                        (int)MCUModel <= (int)EMCUModel.R5F10AMGAFP)
                    {
                        return EMCUFamilyType.RENESAS_RL78;
                    }
                    else if ((int)MCUModel >= (int)EMCUModel.R7F100GE9AFP &&
                        (int)MCUModel <= (int)EMCUModel.R7F100GF8AFP)
                    {
                        return EMCUFamilyType.RENESAS_RL78;
                    }
                    //STM32F10X family 
                    else if (((int)MCUModel >= (int)EMCUModel.STM32F100CB &&
                        (int)MCUModel <= (int)EMCUModel.STM32F103C8) ||
                        // the STM32F10x models the header search takes (0x600..0x603)
                        ((int)MCUModel >= (int)EMCUModel.STM32F100_LOW_VAL_OR_STM32F100RB &&
                        (int)MCUModel <= (int)EMCUModel.STM32F103VC))
                    {
                        return EMCUFamilyType.STM32F10X;
                    }
                    //STM32G070 family 
                    else if (MCUModel == EMCUModel.STM32G070RB)
                    {
                        return EMCUFamilyType.STM32G070;
                    }
                    //PIC family 
                    else if ((int)MCUModel >= (int)EMCUModel.PIC18F6722 &&
                        (int)MCUModel <= (int)EMCUModel.PIC18F65K22)
                    {
                        return EMCUFamilyType.PIC18;
                    }
                    //FM4 family S6E2CC_KEY_WIN_3.5.1 - S6E2CC_KEY_WINL_3.5.4 - FM4_KEY_WIN_3.5.4
                    if ((int)MCUModel >= (int)EMCUModel.MB9BF568T &&
                        (int)MCUModel <= (int)EMCUModel.MB9BG549B)
                    {
                        return EMCUFamilyType.SPANSION_CYPRESS_FM4;
                    }
                    else if ((int)MCUModel >= (int)EMCUModel.MB9BG308B &&
                        (int)MCUModel <= (int)EMCUModel.MB9BG309B)
                    {
                        return EMCUFamilyType.SPANSION_CYPRESS_FM4;
                    }
                    //FM3 family 
                    else if ((int)MCUModel >= (int)EMCUModel.MB9B510T &&
                        (int)MCUModel <= (int)EMCUModel.MB9BF506R)
                    {
                        return EMCUFamilyType.SPANSION_CYPRESS_FM3;
                    }
                    //STM8 family
                    else if (MCUModel == EMCUModel.STM8S003F3)
                    {
                        return EMCUFamilyType.STM8;
                    }
                    else if (MCUModel == EMCUModel.STM8S005K6)
                    {
                        return EMCUFamilyType.STM8;
                    }
                    //NRF51 family
                    else if ((int)MCUModel >= (int)EMCUModel.NRF52810 &&
                        (int)MCUModel <= (int)EMCUModel.NRF52832)
                    {
                        return EMCUFamilyType.NRF51;
                    }
                    else if ((int)MCUModel >= (int)EMCUModel.XMC1302 &&
                     (int)MCUModel <= (int)EMCUModel.XMC1301)
                    {
                        return EMCUFamilyType.INFINEON_TLE;
                    }
                    //CY8C4126AZI_455
                    else if (MCUModel == EMCUModel.CY8C4126AZI_455)
                    {
                        return EMCUFamilyType.CYPRESS_PSOC4;
                    }
                    //GigaDevice group types  
                    // GD32E103 / GD32E230 
                    else if ((int)MCUModel >= (int)EMCUModel.GD32E103TBT6 && (int)MCUModel <= (int)EMCUModel.GD32E230FBT6)
                    {
                        return EMCUFamilyType.GIGADEVICE32E;
                    }
                    // GD32L233 
                    else if (MCUModel == EMCUModel.GD32L233KB)
                    {
                        return EMCUFamilyType.GIGADEVICE32L;
                    }
                    else
                    {
                        return EMCUFamilyType.UNKNOWN;
                    }
                }
                else
                {
                    return EMCUFamilyType.UNKNOWN;
                }
            }
        }


        public EProductLine ProductLine
        {
            get { return oProductLine; }
            set { oProductLine = value; }
        }

        public EFWPlatformType FirmwareType
        {
            get { return oFirmwareType; }
            set { oFirmwareType = value; }
        }

        public int MCUCoreFrequency
        {
            get { return intMCUCoreFreq; }
            set { intMCUCoreFreq = value; }
        }

        public int BillOfMaterial
        {
            get { return iBillOfMaterial; }
            set { iBillOfMaterial = value; }
        }

        public EParameterRuntimeLocation ParameterRuntimeLocation
        {
            get { return oParamRuntimeLocation; }
            set { oParamRuntimeLocation = value; }
        }

        public bool ExternalOscillatorUsed
        {
            get { return bExternalOscillatorUsed; }
            set { bExternalOscillatorUsed = value; }
        }

        public bool DefaultParameterSetIncluded
        {
            get { return bDefaultParameterSetIncluded; }
            set { bDefaultParameterSetIncluded = value; }
        }

        public int NumberMemoPositions
        {
            get { return intNumberMemoPositions; }
            set { intNumberMemoPositions = value; }
        }

        public int NumberMFChannels
        {
            get { return intNumberMFChannels; }
            set { intNumberMFChannels = value; }
        }

        public int NumberPWMChannels
        {
            get { return intNumberPWMChannels; }
            set { intNumberPWMChannels = value; }
        }

        /// <summary>
        /// Sum of the two channel counts, for example 4 MF plus 2 PWM gives 6. If neither count has
        /// been set, the result is -2.
        /// </summary>
        public int NumberMotorChannels
        {
            get
            {
                return NumberMFChannels + NumberPWMChannels;
            }
        }

        public int NumberMFGroups
        {
            get { return intNumberMFGroups; }
            set { intNumberMFGroups = value; }
        }

        public int NumberPWMGroups
        {
            get { return intNumberPWMGroups; }
            set { intNumberPWMGroups = value; }
        }

        /// <summary>
        /// Sum of the group counts in the same way. Two unset values give -2.
        /// </summary>
        public int NumberMotorGroups
        {
            get
            {
                return NumberMFGroups + NumberPWMGroups;
            }
        }

        public Version ConfigVersion
        {
            get { return oConfigVersion; }
            set { oConfigVersion = value; }
        }

        /// <summary>
        /// Shows three parts, so this and the Factory and Adaptive strings below throw
        /// ArgumentException when the stored Version has only major and minor set.
        /// </summary>
        public string ConfigVersionString
        {
            get
            {
                return ConfigVersion.ToString(3);
            }
        }

        public Version FactoryParameterVersion
        {
            get { return oFactoryParameterVersion; }
            set { oFactoryParameterVersion = value; }
        }

        public string FactoryParameterVersionString
        {
            get
            {
                return FactoryParameterVersion.ToString(3);
            }
        }

        public Version AdaptiveParameterVersion
        {
            get { return oAdaptiveParameterVersion; }
            set { oAdaptiveParameterVersion = value; }
        }

        public string AdaptiveParameterVersionString
        {
            get
            {
                return AdaptiveParameterVersion.ToString(3);
            }
        }

        public Version DiagVersion
        {
            get { return oDiagVersion; }
            set { oDiagVersion = value; }
        }

        /// <summary>
        /// Two-part view, which works even for the default 0.0 version.
        /// </summary>
        public string DiagVersionString
        {
            get
            {
                return DiagVersion.ToString(2);
            }
        }

        public ECASType CASType
        {
            get { return oCASType; }
            set { oCASType = value; }
        }

        public Version CASVersion
        {
            get { return oCASVersion; }
            set { oCASVersion = value; }
        }

        public string CASVersionString
        {
            get
            {
                return CASVersion.ToString(2);
            }
        }

        public Version DORTERIOVersion
        {
            get { return oDORTERIOVersion; }
            set { oDORTERIOVersion = value; }
        }

        public string DORTERIOVersionString
        {
            get
            {
                return DORTERIOVersion.ToString(2);
            }
        }

        public ELDPType DORTERIOType
        {
            get { return oDORTERIOType; }
            set { oDORTERIOType = value; }
        }

        public int MaxNetworkNodes
        {
            get { return iMaxNetworkNodes; }
            set { iMaxNetworkNodes = value; }
        }

        public int MaxNetworkBaudrate
        {
            get { return iMaxNetworkBaudrate; }
            set { iMaxNetworkBaudrate = value; }
        }

        /// <summary>
        /// The setter accepts any list, including null. The support checks then enumerate whatever
        /// is stored here.
        /// </summary>
        public List<clsProductInfoTableEntry> SupportedProductInfoList
        {
            get { return lstSupportedProductInfoList; }
            set { lstSupportedProductInfoList = value; }
        }
        /// <summary>
        /// Set on its own, and not kept in step with ListOfChangedFiles.Count.
        /// </summary>
        public int NumberOfChangedFiles
        {
            get { return iNumberOfChangedFiles; }
            set { iNumberOfChangedFiles = value; }
        }

        /// <summary>
        /// VCSType says which of SVNInfo and GITInfo is relevant. Both are structs, so reading one
        /// gives a copy.
        /// </summary>
        public EVCSInfoType VCSType { get; set; }
        public SSVNInfo SVNInfo { get; set; }
        public SGITInfo GITInfo { get; set; }

        public string UserName
        {
            get { return sUserName; }
            set { sUserName = value; }
        }

        public string ComputerName
        {
            get { return sComputerName; }
            set { sComputerName = value; }
        }

        public string ProjectRoot
        {
            get { return sProjectRoot; }
            set { sProjectRoot = value; }
        }

        public List<String> ListOfChangedFiles
        {
            get { return lstListOfChangedFiles; }
            set { lstListOfChangedFiles = value; }
        }
        #endregion

        #region Private Member Functions

        /// <summary>
        /// Reads at most 12 bytes from the absolute image offset and stops at the first zero byte.
        /// </summary>
        protected string getBuildDate(int intStartPointer)
        {
            return getStringFromByteArray(FlashImageData, intStartPointer, C_BUILDDATE_LENGTH);
        }

        protected string getBuildTime(int intStartPointer)
        {
            return getStringFromByteArray(FlashImageData, intStartPointer, C_BUILDTIME_LENGTH);
        }

        /// <summary>
        /// The maximum defaults to 32 bytes. A zero byte ends the name earlier.
        /// </summary>
        protected string getName(int intStartPointer, int iMaxStringLength = C_MAX_DEVICENAME_OR_FRIMWARENAME_LENGTH)
        {
            return getStringFromByteArray(FlashImageData, intStartPointer, iMaxStringLength);
        }

        /// <summary>
        /// A simple version has two elements and a full one has three. The simple flag never asks
        /// for four.
        /// </summary>
        protected Version getVersion(int intStartPointer, bool bEndian, ref string strVersion, bool bSimpleVersion = false)
        {
            return getVersion(intStartPointer, bEndian, bSimpleVersion ? C_GLBL_SIMPLEVERSION_LENGTH : 3, ref strVersion);
        }

        /// <summary>
        /// Major and minor are one byte each. The third and fourth elements are 2-byte integers
        /// whose byte order bEndian chooses, so up to 2 elements uses 2 bytes, 3 uses 4 bytes and
        /// anything above 3 uses 6 bytes. For example, bytes 01 02 followed by a build of 3 give
        /// 1.2.3. Offsets are not checked against the array length.
        /// </summary>
        protected Version getVersion(int intStartPointer, bool bEndian, int iVersionElements, ref string strVersion)
        {
            Version returnVersion;
            if (iVersionElements <= C_GLBL_SIMPLEVERSION_LENGTH)
            {
                returnVersion = new Version(FlashImageData[intStartPointer], FlashImageData[intStartPointer + 1]);
                strVersion = returnVersion.ToString(2);
            }
            else if (iVersionElements == 3)
            {
                returnVersion = new Version(FlashImageData[intStartPointer],
                   FlashImageData[intStartPointer + 1],
                   Tools.ConvertByteArray2Int(FlashImageData, intStartPointer + 2, C_APPVERSION_SECRETPATCHLEVEL_LENGTH, bEndian));
                strVersion = returnVersion.ToString(3);
            }
            else
            {
                returnVersion = new Version(FlashImageData[intStartPointer],
                   FlashImageData[intStartPointer + 1],
                   Tools.ConvertByteArray2Int(FlashImageData, intStartPointer + 2, C_APPVERSION_SECRETPATCHLEVEL_LENGTH, bEndian),
                   Tools.ConvertByteArray2Int(FlashImageData, intStartPointer + 4, C_APPVERSION_SECRETPATCHLEVEL_LENGTH, bEndian));
                strVersion = returnVersion.ToString(4);
            }

            return returnVersion;
        }

        /// <summary>
        /// Instance shortcut that reads from this header's FlashImageData.
        /// </summary>
        internal string getStringFromByteArray(int iStart, int iMaxLength)
        {
            return getStringFromByteArray(FlashImageData, iStart, iMaxLength);
        }
        /// <summary>
        /// Each byte becomes one char by a plain cast, so only codes 0–255 appear. Reading stops at
        /// a zero byte or after iMaxLength bytes, so 'A','B',0,'C' with a maximum of 4 gives "AB".
        /// Running past the end of the array throws IndexOutOfRangeException.
        /// </summary>
        internal static string getStringFromByteArray(byte[] btarImage, int iStart, int iMaxLength)
        {
            String strData = "";

            for (int i = 0; i < iMaxLength; i++)
            {
                char cChar = (char)btarImage[iStart + i];
                if (cChar == 0) break;
                strData += cChar;
            }

            return strData;
        }

        /// <summary>
        /// Returns false in this class. A subclass overrides it to fill the properties from
        /// FlashImageData.
        /// </summary>
        public virtual bool parseAppHeaderInfo()
        {
            return false;
        }

        /// <summary>
        /// Empty in this class, so a subclass that does not override it prints nothing.
        /// </summary>
        public override string ToString()
        {
            return "";
        }

        /// <summary>
        /// A fixed pair of a product type and a raw variant number, set once in the constructor.
        /// isProductVariantSupported compares the variant number.
        /// </summary>
        public class clsSupportedProductVariants
        {
            #region Member Variables
            private EProductType oProductType;

            private int iProductVariant;
            #endregion

            #region Constructors

            public clsSupportedProductVariants(EProductType iProductType, int iProductVariant)
            {
                this.oProductType = iProductType;
                this.iProductVariant = iProductVariant;
            }

            #endregion

            #region Properties
            internal EProductType ProductType
            {
                get
                {
                    return oProductType;
                }
            }

            internal int ProductVariant
            {
                get
                {
                    return iProductVariant;
                }
            }

            /// <summary>
            /// Casts the stored int back to EInternalProductVariant to look up the display name,
            /// and ToString returns the same text.
            /// </summary>
            internal String Name
            {
                get
                {
                    return GarroVik.Communication.Base.DataTypes.ProductVariant.GetProductVariantAsString(oProductType, (EInternalProductVariant)iProductVariant);
                }
            }
            #endregion

            #region Override
            public override string ToString()
            {
                return Name;
            }
            #endregion
        }


        /// <summary>
        /// Shape of one product table entry. The support checks read ProductType and
        /// SupportedProductVariants.
        /// </summary>
        public interface IProductInfo
        {
            EProductType ProductType { get; set; }
            String ProductName { get; set; }
            int MaxKnownHWRev { get; set; }
            int MinKnownHWRev { get; set; }
            List<clsSupportedProductVariants> SupportedProductVariants { get; set; }
        }

        #endregion
        /// <summary>
        /// Table of products and variants, the application will run on.
        /// </summary>
        public class clsProductInfoTableEntry : IProductInfo
        {
            #region Member Variables
            private String strProductName = "";

            /// <summary>
            /// Both hardware revision bounds stay -1 until they are assigned.
            /// </summary>
            private int intMaxKnownHWRev = -1;

            private int intMinKnownHWRev = -1;

            private EProductType oProductType;

            private List<clsSupportedProductVariants> lstSupportedProductVariants = new List<clsSupportedProductVariants>();
            #endregion

            #region Properties

            public EProductType ProductType
            {
                get
                {
                    return oProductType;
                }
                set
                {
                    oProductType = value;
                }
            }

            /// <summary>
            /// A null variant list counts as 0 instead of throwing.
            /// </summary>
            public int NumberOfSupportedProductVariants
            {
                get
                {
                    if (SupportedProductVariants != null)
                    {
                        return SupportedProductVariants.Count;
                    }
                    else
                    {
                        return 0;
                    }
                }
            }

            public List<clsSupportedProductVariants> SupportedProductVariants
            {
                get { return lstSupportedProductVariants; }
                set { lstSupportedProductVariants = value; }
            }

            public String ProductName
            {
                get { return strProductName; }
                set { strProductName = value; }
            }

            public int MaxKnownHWRev
            {
                get { return intMaxKnownHWRev; }
                set { intMaxKnownHWRev = value; }
            }

            public int MinKnownHWRev
            {
                get { return intMinKnownHWRev; }
                set { intMinKnownHWRev = value; }
            }

            #endregion
        }

        /// <summary>
        /// Git details for the build. Hash is an array, so copies of the struct share the same
        /// bytes.
        /// </summary>
        public struct SGITInfo
        {
            public string PrimaryRemote;
            public string CurrentBranch;
            public byte[] Hash;
        }

        /// <summary>
        /// SVN details for the build. BaseRevision is read with the 4-byte width
        /// C_SVNBASEREVISION_LENGTH.
        /// </summary>
        public struct SSVNInfo
        {
            public string URL;
            public int BaseRevision;
        }
    }
}
