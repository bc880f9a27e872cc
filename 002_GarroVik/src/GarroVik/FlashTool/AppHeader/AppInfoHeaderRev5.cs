/*
 * Reads a revision 5 application header out of a flash image byte array and fills the inherited
 * header properties, then renders them as a text report. parseAppHeaderInfo first reads the MCU
 * model, then uses the MCU family to pick a pointer width and a padding size. It follows a pointer
 * to a version table and from there a chain of nested pointer tables for products, build data, SVN
 * data and the SVN change list. Every pointer read from the image is a target address, and is
 * turned into an array index by subtracting the parser's AddressOffset and taking the remainder by
 * StartAddressModulo. ToString reads the properties only after parsing has filled them, and logs
 * the report it returns.
 */
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.FlashTool.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Text;

namespace GarroVik.FlashTool.AppHeader
{
    /// <summary>
    /// Header parser for revision 5. FlashImageData, AppHeaderByteArrayAddress, MagicNumberLength
    /// and Endian come from the base class. The FlashAppHeaderInfoParser supplies the address
    /// translation values used for every pointer.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class AppInfoHeaderRev5 : AppInfoHeaderAbstract
    {
        #region Constructor(s)

        /// <summary>
        /// Constructor without a target platform. The parser and the endianness go straight to the
        /// base; no parsing happens here, so parseAppHeaderInfo must be called before the
        /// properties hold values.
        /// </summary>
        public AppInfoHeaderRev5(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess) :
            base(ref oFlashAppHeaderInfoParser, oEndianess)
        {
        }

        /// <summary>
        /// Same as the other constructor, but also hands the target platform to the base.
        /// </summary>
        public AppInfoHeaderRev5(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
        {

        }

        /// <summary>
        /// One byte that sits between the magic number and the two MCU model bytes.
        /// </summary>
        protected const int C_UNUSED_BYTES_LENGTH = 1;
        /// <summary>
        /// Bit width of the product type, which matches getProductTypeInfoTableEntry: 4 bits from
        /// the 0x0f mask plus one full byte make 12 bits, so the largest value is 0xFFF.
        /// </summary>
        protected const int C_PRODUCTTYPE_BITLENGTH = 12;
        /// <summary>
        /// One byte between the MCU model and the table start pointer; it is skipped when that
        /// pointer is read.
        /// </summary>
        protected const int C_MINMAXKNOWNHWREVISION_LENGTH = 1;

        #endregion

        #region Methods
        /// <summary>
        /// Identifies this layout as Rev5. ToString prints it as the first report line.
        /// </summary>
        public override EAPPINFO_ID AppInfoID { get { return EAPPINFO_ID.Rev5; } }

        private DateTime _parseAppHeaderInfo_oWarningMessageDateTime = DateTime.MinValue;

        /// <summary>
        /// Returns true when every field was read. It returns false when the MCU family is not in
        /// the switch, or when any read outside the change list section throws. Fields read before
        /// a failure keep their new values.
        /// </summary>
        public override bool parseAppHeaderInfo()
        {
            bool bRet = true;
            try
            {
                // Width in bytes of a pointer in the image, either 2 or 4. It sets the size of
                // every pointer read, every table entry length and every alignment below.
                int iMCUTypeLength = 0;
                // Extra bytes after the one-byte OSType; 0 or 1 depending on the MCU family. They
                // shift every version table field from OSVersion onward.
                int iUnusedMCUPaddingInMultiproductTablesLength = 0;

                bool bBigEndian = (Endian == EEndian.BigEndian);


                // The two bytes are combined with the first as the high byte, whatever Endian
                // says. For example, 0x12 followed by 0x34 gives model 0x1234.
                MCUModel = (EMCUModel)((FlashImageData[AppHeaderByteArrayAddress + MagicNumberLength + C_UNUSED_BYTES_LENGTH] << 8) + FlashImageData[AppHeaderByteArrayAddress + MagicNumberLength + C_UNUSED_BYTES_LENGTH + 1]);

                int iTableStartAddress = 0;
                // The switch runs right after MCUModel is assigned. Families with 4-byte pointers
                // all use padding 1; the 2-byte families use padding 0, except RENESAS_RL78, which
                // uses 2 and 1.
                switch (MCUType)
                {
                    // EMCU with Type = 1 Byte; No padding in Multiprocess Tables (AppVersion, FactoryParameter etc.)
                    case EMCUFamilyType.RENESAS_R8C_TINY:
                        iMCUTypeLength = 2;
                        iUnusedMCUPaddingInMultiproductTablesLength = 0;
                        break;

                    // EMCU with Type = 2 Byte; 1 Byte Padding in Multiprocess Tables (AppVersion, FactoryParameter etc.)
                    case EMCUFamilyType.STM32F10X:
                    case EMCUFamilyType.STM32G070:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.STM8:
                        iMCUTypeLength = 2;
                        iUnusedMCUPaddingInMultiproductTablesLength = 0;
                        break;

                    case EMCUFamilyType.SPANSION_CYPRESS_FM4:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.SPANSION_CYPRESS_FM3:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.NRF51:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.RENESAS_RL78:
                        iMCUTypeLength = 2;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.INFINEON_TLE:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.GIGADEVICE32E:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    case EMCUFamilyType.GIGADEVICE32L:
                        iMCUTypeLength = 4;
                        iUnusedMCUPaddingInMultiproductTablesLength = 1;
                        break;

                    // Any other family leaves the method at once with false. MCUModel is already
                    // set at that point, and no table is read.
                    default:
                        return false;
                }
                iTableStartAddress = 0;
                // The table start pointer follows the magic number, the unused byte, the two MCU
                // model bytes and the HW revision byte. It is iMCUTypeLength bytes wide and is
                // read in the image's endianness.
                iTableStartAddress = Tools.ConvertByteArray2Int(FlashImageData,
                        AppHeaderByteArrayAddress + MagicNumberLength + C_UNUSED_BYTES_LENGTH + 2 + C_MINMAXKNOWNHWREVISION_LENGTH,
                        iMCUTypeLength, bBigEndian);

                // Turns the target address into an index into FlashImageData. For example, with
                // AddressOffset 0x1000 and StartAddressModulo 0x10000, the pointer 0x1240 gives
                // index 0x240. A pointer below AddressOffset gives a negative index, so the reads
                // that follow throw and the method returns false.
                iTableStartAddress = (iTableStartAddress - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                string strAppVersionError = "";
                // 8 / 2 is integer arithmetic and gives 4 version parts. The offsets that follow
                // all count from iTableStartAddress. With padding 1 they are: DiagVersion +6,
                // OSType +8, OSVersion +10, Config +14, Factory +18, Adaptive +22, CASType +26,
                // CASVersion +27, DORTERIOType +29, DORTERIOVersion +30, product table +32. With padding 0,
                // every offset from OSVersion onward is one byte lower.
                AppVersion = getVersion((iTableStartAddress), bBigEndian, 8 / 2, ref strAppVersionError);

                string strDiagVersionError = "";
                // DiagVersion has two parts and starts 6 bytes into the table, straight after
                // AppVersion.
                DiagVersion = getVersion((iTableStartAddress) + 3 * 2, bBigEndian, 4 / 2, ref strDiagVersionError);

                // 2 / 2 makes this a single-byte read. The padding bytes that follow it are what
                // iUnusedMCUPaddingInMultiproductTablesLength skips.
                OSType = (EOSType)Tools.ConvertByteArray2Int(FlashImageData,
                    (iTableStartAddress) + 3 * 2 + 2,
                    2 / 2, bBigEndian);


                string strOSVersionError = "";
                // Each of OSVersion, ConfigVersion, FactoryParameterVersion and
                // AdaptiveParameterVersion is read as three parts. They are spaced 4 bytes apart.
                OSVersion = getVersion((iTableStartAddress) + 3 * 2 + 2 + 1 + iUnusedMCUPaddingInMultiproductTablesLength,
                                       bBigEndian, 6 / 2, ref strOSVersionError);

                string strConfigVersionError = "";
                ConfigVersion = getVersion((iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength,
                                       bBigEndian, 6 / 2, ref strConfigVersionError);

                string strFactoryParameterVersionError = "";
                FactoryParameterVersion = getVersion((iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4,
                                       bBigEndian, 6 / 2, ref strFactoryParameterVersionError);

                string strAdaptiveParameterVersionError = "";
                AdaptiveParameterVersion = getVersion((iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4 + 4,
                                       bBigEndian, 6 / 2, ref strAdaptiveParameterVersionError);

                // One-byte CAS type, read just after the 4-byte adaptive parameter version.
                CASType = (ECASType)Tools.ConvertByteArray2Int(FlashImageData,
                                                        (iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4 + 4 + 4,
                                                        1, bBigEndian);

                string strCASVersionError = "";
                CASVersion = getVersion((iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4 + 4 + 4 + 1,
                                       bBigEndian, 4 / 2, ref strCASVersionError);

                // One-byte type read just after the 2-byte CASVersion. It is cast to ELDPType.
                DORTERIOType = (ELDPType)Tools.ConvertByteArray2Int(FlashImageData,
                                                        (iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4 + 4 + 4 + 1 + 2,
                                                        1, bBigEndian);

                string strDORTERIOVersionError = "";
                DORTERIOVersion = getVersion((iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4 + 4 + 4 + 1 + 2 + 1,
                                       bBigEndian, 4 / 2, ref strDORTERIOVersionError);

                #region Product Type Info
                // This offset must stay equal to the DORTERIOVersion offset plus its 2 bytes. If a
                // field is inserted above, this sum and all the sums above it have to change
                // together.
                int iProductTableOffset = (iTableStartAddress) + 3 * 2 + 2 + 1 + 4 + iUnusedMCUPaddingInMultiproductTablesLength + 4 + 4 + 4 + 1 + 2 + 1 + 2;

                // The first byte of the product table is the number of product type entries. A
                // value of 0 skips the whole product loop.
                int iNumberOfProductTypes = Tools.ConvertByteArray2Int(FlashImageData,
                                                                      iProductTableOffset, 1, bBigEndian);

                // Length of one supported product entry: 4 bytes, a pointer, 1 byte and a second
                // pointer. That is 13 bytes with 4-byte pointers and 9 with 2-byte pointers.
                int iSupportedProductTableEntryLength = 4 + iMCUTypeLength + 1 + iMCUTypeLength;
                // Each product table entry is 2 bytes plus one pointer. The entries start right
                // after the count byte.
                int iProductEntryTableLength = 2 + iMCUTypeLength;
                // A firmware product info table starts with a ProductLine byte and a count byte;
                // its pointer entries follow them.
                int iFWProductInfoHeaderLength = 1 + 1;
                int iFWProductInfoHeaderEntryLength = 2 + iMCUTypeLength;

                // ProductLine and FirmwareType are overwritten on each pass, and
                // SupportedProductInfoList is replaced on each inner pass. After the loops they
                // hold the values from the last tables read.
                for (int m = 0; m < iNumberOfProductTypes; m++)
                {
                    // With 4-byte pointers, entry m = 1 sits at table + 1 + 6 = table + 7 before
                    // alignment. The pointer is then read at the offset that
                    // Tools.getAlignedOffsetForByte returns for the pointer width.
                    int iProductOffset = Tools.getAlignedOffsetForByte((iProductTableOffset + 1 + m * iProductEntryTableLength), iMCUTypeLength);
                    int iProductInfoTableOffset = Tools.ConvertByteArray2Int(FlashImageData, iProductOffset, iMCUTypeLength, this.Endian == EEndian.BigEndian);

                    iProductInfoTableOffset = (iProductInfoTableOffset - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                    // The first byte of the pointed-to product info table.
                    ProductLine = (EProductLine)Tools.ConvertByteArray2Int(FlashImageData, iProductInfoTableOffset, 1, bBigEndian);

                    int iNumOfFWProductInfosInTable = Tools.ConvertByteArray2Int(FlashImageData, iProductInfoTableOffset + 1, 1, bBigEndian);

                    for (int n = 0; n < iNumOfFWProductInfosInTable; n++)
                    {
                        // Entry n starts after the 2-byte header at n times (2 + pointer width),
                        // and is passed through the same alignment helper.
                        int iFWProductInfoOffset = Tools.getAlignedOffsetForByte((iProductInfoTableOffset + iFWProductInfoHeaderLength + (n * iFWProductInfoHeaderEntryLength)), iMCUTypeLength);
                        int iFWProductInfoTableOffset = Tools.ConvertByteArray2Int(FlashImageData, iFWProductInfoOffset, iMCUTypeLength, bBigEndian);

                        iFWProductInfoTableOffset = (iFWProductInfoTableOffset - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        FirmwareType = (EFWPlatformType)Tools.ConvertByteArray2Int(FlashImageData, iFWProductInfoTableOffset, 1, bBigEndian);

                        // The count of supported products and a pointer to their table come right
                        // after the firmware type byte. The pointer is placed through the
                        // alignment helper.
                        int iNumberOfSupportedProducts = Tools.ConvertByteArray2Int(FlashImageData, iFWProductInfoTableOffset + 1, 1, bBigEndian);
                        int iSupportedProductsTableOffsetOffset = Tools.getAlignedOffsetForByte((iFWProductInfoTableOffset + 1 + 1), iMCUTypeLength); // [1 Byte for Firmware Type] + [1 Byte for NumberOfSupportedProducts]
                        int iSupportedProductsTableOffset = Tools.ConvertByteArray2Int(FlashImageData, iSupportedProductsTableOffsetOffset, iMCUTypeLength, bBigEndian);

                        iSupportedProductsTableOffset = (iSupportedProductsTableOffset - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        // The list is created fresh here, so products from an earlier firmware
                        // product info table are dropped.
                        SupportedProductInfoList = new List<clsProductInfoTableEntry>();

                        for (int p = 0; p < iNumberOfSupportedProducts; p++)
                        {
                            // Entry p sits at p times the entry length past the table start,
                            // passed through the alignment helper. The resulting index is handed
                            // to getProductTypeInfoTableEntry.
                            int iActualTableEntryPointer = Tools.getAlignedOffsetForByte((iSupportedProductsTableOffset + (p * iSupportedProductTableEntryLength)), iMCUTypeLength);
                            SupportedProductInfoList.Add(getProductTypeInfoTableEntry(iActualTableEntryPointer, iMCUTypeLength, bBigEndian));
                        }

                    }
                }
                #endregion

                #region Build Info
                // The build info block is found from iProductTableOffset plus the count byte and
                // one pointer width, not from the end of the nested tables. With 4-byte pointers
                // and T as the table offset, that is T + 5 before alignment.
                int iBuildInfoDatasetOffset = Tools.getAlignedOffsetForByte(iProductTableOffset + 1 + iMCUTypeLength, iMCUTypeLength);

                // Block layout: a 4-byte core frequency, then single bytes for build type,
                // parameter location, oscillator flag, default set flag, memo positions, MF
                // channels, PWM channels, MF groups, PWM groups and node count, at +4 through +13.
                MCUCoreFrequency = Tools.ConvertByteArray2Int(FlashImageData,
                                                              iBuildInfoDatasetOffset,
                                                              4, bBigEndian);

                BuildType = (EBuildType)Tools.ConvertByteArray2Int(FlashImageData,
                                                                   iBuildInfoDatasetOffset + 4,
                                                                   1, bBigEndian);

                ParameterRuntimeLocation = (EParameterRuntimeLocation)Tools.ConvertByteArray2Int(FlashImageData,
                    iBuildInfoDatasetOffset + 4 + 1,
                    1, bBigEndian);

                // Convert.ToBoolean turns any nonzero byte into true and 0 into false.
                ExternalOscillatorUsed = Convert.ToBoolean(Tools.ConvertByteArray2Int(FlashImageData,
                                                        iBuildInfoDatasetOffset + 4 + 1 + 1,
                                                        1, bBigEndian));

                DefaultParameterSetIncluded = Convert.ToBoolean(Tools.ConvertByteArray2Int(FlashImageData,
                                                                 iBuildInfoDatasetOffset + 4 + 1 + 2,
                                                                 1, bBigEndian));


                NumberMemoPositions = Tools.ConvertByteArray2Int(FlashImageData,
                                                        iBuildInfoDatasetOffset + 4 + 1 + 3,
                                                        1, bBigEndian);

                NumberMFChannels = Tools.ConvertByteArray2Int(FlashImageData,
                                                        iBuildInfoDatasetOffset + 4 + 1 + 4,
                                                        1, bBigEndian);

                NumberPWMChannels = Tools.ConvertByteArray2Int(FlashImageData,
                                                        iBuildInfoDatasetOffset + 4 + 1 + 5,
                                                        1, bBigEndian);

                NumberMFGroups = Tools.ConvertByteArray2Int(FlashImageData,
                                                        iBuildInfoDatasetOffset + 4 + 1 + 6,
                                                        1, bBigEndian);

                NumberPWMGroups = Tools.ConvertByteArray2Int(FlashImageData,
                                                        iBuildInfoDatasetOffset + 4 + 1 + 7,
                                                        1, bBigEndian);

                MaxNetworkNodes = Tools.ConvertByteArray2Int(FlashImageData,
                                                         iBuildInfoDatasetOffset + 4 + 1 + 8,
                                                        1, bBigEndian);

                // The 4-byte baud rate is read at +14 passed through the alignment helper with 4,
                // not with the pointer width.
                MaxNetworkBaudrate = Tools.ConvertByteArray2Int(FlashImageData,
                                                         Tools.getAlignedOffsetForByte(iBuildInfoDatasetOffset + 4 + 1 + 9, 4),
                                                        4, bBigEndian);

                // Four entries follow the baud rate, one after another: a name pointer, a build
                // date pointer, a build time pointer and an SVN URL pointer. Each is one pointer
                // wide.
                int iBuildInfoPtrArRmDestPath = Tools.getAlignedOffsetForByte(iBuildInfoDatasetOffset + 4 + 1 + 9, 4) + 4;

                int iAppName = Tools.ConvertByteArray2Int(FlashImageData, iBuildInfoPtrArRmDestPath, iMCUTypeLength, bBigEndian);

                iAppName = (iAppName - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
                // The name is read from the translated index, with 32 passed as the limit argument
                // of getName.
                DeviceOrFirmwareName = getName(iAppName, 32);


                int iBuildDate = 0;
                int iBuildTime = 0;

                // The date and time pointers are translated like every other pointer and then
                // handed to getBuildDate and getBuildTime.
                iBuildDate = Tools.ConvertByteArray2Int(FlashImageData, iBuildInfoPtrArRmDestPath + iMCUTypeLength, iMCUTypeLength, bBigEndian);
                iBuildDate = (iBuildDate - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                iBuildTime = Tools.ConvertByteArray2Int(FlashImageData, iBuildInfoPtrArRmDestPath + iMCUTypeLength * 2, iMCUTypeLength, bBigEndian);
                iBuildTime = (iBuildTime - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                BuildDateString = getBuildDate(iBuildDate);
                BuildTimeString = getBuildTime(iBuildTime);
                #endregion

                #region SVN Info


                // The SVN URL pointer is the fourth pointer after the baud rate. The 4-byte base
                // revision follows it directly.
                int iSVN_URL_PtrOffset = iBuildInfoPtrArRmDestPath + iMCUTypeLength * 3;

                int iSVN_URL_Ptr = Tools.ConvertByteArray2Int(FlashImageData, iSVN_URL_PtrOffset, iMCUTypeLength, bBigEndian);
                iSVN_URL_Ptr = (iSVN_URL_Ptr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                // The URL string is read from the translated pointer, with 255 as the limit
                // argument.
                string sSVN_URL = getStringFromByteArray(iSVN_URL_Ptr, 255);

                int iSVN_Rev = Tools.ConvertByteArray2Int(FlashImageData, iSVN_URL_PtrOffset + iMCUTypeLength, 4, bBigEndian);

                SVNInfo = new SSVNInfo()
                {
                    URL = sSVN_URL,
                    BaseRevision = iSVN_Rev
                };
                #endregion


                #region SVN ChangeList Info
                // The change list pointer follows the 4-byte revision, passed through the
                // alignment helper with the pointer width.
                int iSVNChangeListPtrOffset = Tools.getAlignedOffsetForByte(iSVN_URL_PtrOffset + iMCUTypeLength + 4, iMCUTypeLength);

                // This inner try keeps a bad change list from failing the whole parse. On an
                // exception only the change list fields are reset, and bRet stays true.
                try
                {
                    int iSVNChangeListPtr = Tools.ConvertByteArray2Int(FlashImageData, iSVNChangeListPtrOffset, iMCUTypeLength, bBigEndian);

                    // A zero pointer means there is no change list. The comparison is made before
                    // the address translation, because 0 minus AddressOffset would not be 0.
                    if (iSVNChangeListPtr != 0)
                    {
                        iSVNChangeListPtr = (iSVNChangeListPtr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        // The change list record holds three string pointers, for user name,
                        // computer name and project root, each one pointer wide. A 2-byte file
                        // count follows them.
                        int iUserName_Ptr = Tools.ConvertByteArray2Int(FlashImageData, iSVNChangeListPtr, iMCUTypeLength, bBigEndian);
                        iUserName_Ptr = (iUserName_Ptr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        UserName = getStringFromByteArray(iUserName_Ptr, 255);


                        int iComputerName_Ptr = Tools.ConvertByteArray2Int(FlashImageData, iSVNChangeListPtr + iMCUTypeLength, iMCUTypeLength, bBigEndian);
                        iComputerName_Ptr = (iComputerName_Ptr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        ComputerName = getStringFromByteArray(iComputerName_Ptr, 255);


                        int iProjectRoot_Ptr = Tools.ConvertByteArray2Int(FlashImageData, iSVNChangeListPtr + (iMCUTypeLength * 2), iMCUTypeLength, bBigEndian);
                        iProjectRoot_Ptr = (iProjectRoot_Ptr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        ProjectRoot = getStringFromByteArray(iProjectRoot_Ptr, 255);


                        // 4 / 2 makes this a 2-byte read. The same count limits the loop below.
                        NumberOfChangedFiles = Tools.ConvertByteArray2Int(FlashImageData, iSVNChangeListPtr + (iMCUTypeLength * 3), 4 / 2, bBigEndian);

                        // The pointer to the file name pointer array comes after the 2-byte count,
                        // passed through the alignment helper.
                        int iArrayPointerOffset = Tools.getAlignedOffsetForByte((iSVNChangeListPtr + (iMCUTypeLength * 3) + 4 / 2), iMCUTypeLength);

                        int iArrayPointer = Tools.ConvertByteArray2Int(FlashImageData, iArrayPointerOffset, iMCUTypeLength, bBigEndian);
                        iArrayPointer = (iArrayPointer - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

                        ListOfChangedFiles = new List<string>();

                        // Each array element is a pointer to one file name. Element i sits at i
                        // times the pointer width before alignment.
                        for (int i = 0; i < NumberOfChangedFiles; i++)
                        {
                            int iArrayEntryOffset = Tools.getAlignedOffsetForByte(iArrayPointer + (iMCUTypeLength * i), iMCUTypeLength);
                            int iPtrArRmDestPath_SVN_Filename = Tools.ConvertByteArray2Int(FlashImageData, iArrayEntryOffset, iMCUTypeLength, bBigEndian);
                            iPtrArRmDestPath_SVN_Filename = (iPtrArRmDestPath_SVN_Filename - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
                            string strSVN_Filename = getStringFromByteArray(iPtrArRmDestPath_SVN_Filename, 255);
                            ListOfChangedFiles.Add(strSVN_Filename);
                        }
                    }
                    else
                    {
                        // With no change list, the fields are cleared to empty strings, a zero
                        // count and an empty list. That empty list is what leads ToString to print
                        // only the count line.
                        UserName = "";
                        ComputerName = "";
                        ProjectRoot = "";

                        NumberOfChangedFiles = 0;
                        ListOfChangedFiles = new List<string>();
                    }
                }
                catch (Exception Ex)
                {
                    UserName = "";
                    ComputerName = "";
                    ProjectRoot = "";

                    NumberOfChangedFiles = 0;
                    ListOfChangedFiles = new List<string>();
                }
                #endregion
            }
            catch (Exception Ex)
            {
                // Any exception outside the change list section lands here, for example an index
                // outside FlashImageData caused by a bad pointer. The result is false.
                bRet = false;
            }
            return bRet;
        }

        //!< Returns filled struct clsProductInfoTableEntry given the fileposition of the current
        //supported product entry and the with of an pointer entry
        private clsProductInfoTableEntry getProductTypeInfoTableEntry(int iActualTableEntryPointer, int iPointerLength, bool bBigEndian)
        {
            // The entry starts with a 2-byte product type, then a min HW revision byte, a max HW
            // revision byte and a product name pointer. Only these first 4 + pointer-width bytes
            // are read here.
            clsProductInfoTableEntry current = new clsProductInfoTableEntry();

            // The argument is already an array index, so only the remainder by StartAddressModulo
            // is taken, without subtracting AddressOffset.
            iActualTableEntryPointer = iActualTableEntryPointer % FlashAppHeaderInfoParser.StartAddressModulo;

            int iProductTypeNamePtr = Tools.ConvertByteArray2Int(FlashImageData,
                                                    iActualTableEntryPointer + 2 + 2,
                                                    iPointerLength, bBigEndian);

            iProductTypeNamePtr = (iProductTypeNamePtr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;


            //ProductType
            Byte b1 = FlashImageData[iActualTableEntryPointer];
            // The product type is built with the second byte as its high nibble and the first byte
            // as its low 8 bits, whatever bBigEndian says.
            Byte b2 = FlashImageData[iActualTableEntryPointer + 1];

            // For example, b1 = 0x34 and b2 = 0xA2 give ((0xA2 & 0x0F) << 8) + 0x34 = 0x234; the
            // upper nibble of b2 is dropped.
            current.ProductType = (EProductType)(((b2 & 0x0f) << 8) + b1);

            //MinKnownHWRev
            current.MinKnownHWRev = Tools.ConvertByteArray2Int(FlashImageData,
                                         iActualTableEntryPointer + 2,
                                         1, bBigEndian);

            //MaxKnownHWRev
            current.MaxKnownHWRev = Tools.ConvertByteArray2Int(FlashImageData,
                                         iActualTableEntryPointer + 2 + 1,
                                         1, bBigEndian);

            //ProductTypeName
            current.ProductName = getName(iProductTypeNamePtr, 32);

            // The returned entry is added to SupportedProductInfoList by parseAppHeaderInfo.
            return current;
        }

        /// <summary>
        /// Builds a tab-aligned report from the properties that parseAppHeaderInfo filled. On an
        /// exception the report keeps the lines built so far and ends with a fixed notice. In both
        /// cases the text is logged at VERBOSE level and returned.
        /// </summary>
        public override string ToString()
        {
            string strRet;
            StringBuilder sbMessage = new StringBuilder();

            try
            {
                sbMessage.AppendLine("AppHeader:\t\t" + AppInfoID.ToString());
                sbMessage.AppendLine("Device:\t\t\t" + DeviceOrFirmwareName);
                sbMessage.AppendLine("ProductLine:\t\t" + ProductLine.ToString());
                sbMessage.AppendLine("FirmwareType:\t\t" + FirmwareType.ToString());
                sbMessage.AppendLine("BuildType:\t\t" + BuildType.ToString());

                sbMessage.AppendLine("");
                sbMessage.AppendLine("AppVersion:\t\t" + AppVersion4String);
                sbMessage.AppendLine("ConfigVersion:\t\t" + ConfigVersionString);
                sbMessage.AppendLine("FactoryParameterVersion:\t" + FactoryParameterVersionString);
                sbMessage.AppendLine("AdaptiveParameterVersion:\t" + AdaptiveParameterVersionString);
                sbMessage.AppendLine("OSType:\t\t\t" + OSType.ToString());
                sbMessage.AppendLine("OSVersion:\t\t" + OSVersionString);
                sbMessage.AppendLine("DiagVersion:\t\t" + DiagVersionString);
                sbMessage.AppendLine("CASType:\t\t" + CASType.ToString());
                sbMessage.AppendLine("CASVersion:\t\t" + CASVersionString);
                // DORTERIOType is printed as its number, not as its enum name.
                sbMessage.AppendLine("DORTERIOType:\t\t" + ((int)(DORTERIOType)).ToString());
                sbMessage.AppendLine("DORTERIOVersion:\t\t" + DORTERIOVersionString);

                sbMessage.AppendLine("");
                sbMessage.AppendLine("Build date:\t\t" + BuildDateString);
                sbMessage.AppendLine("Build time:\t\t" + BuildTimeString);

                sbMessage.AppendLine("");
                sbMessage.AppendLine("Param. Runtime Loc.:\t" + ParameterRuntimeLocation.ToString());
                sbMessage.AppendLine("Ext. Oscillator:\t\t" + ExternalOscillatorUsed.ToString());
                sbMessage.AppendLine("Default PS incl.:\t\t" + DefaultParameterSetIncluded.ToString());

                sbMessage.AppendLine("");
                sbMessage.AppendLine("MCUType:\t\t" + MCUType.ToString());
                sbMessage.AppendLine("MCUGroup:\t\t" + MCUGroup.ToString());
                sbMessage.AppendLine("MCUModel:\t\t" + MCUModel.ToString());
                sbMessage.AppendLine("MCUCoreFrequ.:\t\t" + MCUCoreFrequency.ToString());

                sbMessage.AppendLine("");
                sbMessage.AppendLine("MotorChannels:\t\t" + NumberMotorChannels.ToString());
                sbMessage.AppendLine("PWMChannels:\t\t" + NumberPWMChannels.ToString());
                sbMessage.AppendLine("MFChannels:\t\t" + NumberMFChannels.ToString());
                sbMessage.AppendLine("MotorGroups:\t\t" + NumberMotorGroups.ToString());
                sbMessage.AppendLine("PWMGroups:\t\t" + NumberPWMGroups.ToString());
                sbMessage.AppendLine("MFGroups:\t\t" + NumberMFGroups.ToString());
                sbMessage.AppendLine("MemoPositions:\t\t" + NumberMemoPositions.ToString());

                sbMessage.AppendLine("");
                sbMessage.AppendLine("MaxNetworkNodes:\t\t" + MaxNetworkNodes.ToString());
                sbMessage.AppendLine("MaxNetworkBaudrate:\t" + MaxNetworkBaudrate.ToString());

                sbMessage.AppendLine("");
                sbMessage.AppendLine("Supported Products:");
                // One line per supported product: name/type, followed by the min and max known HW
                // revision.
                foreach (clsProductInfoTableEntry oEntry in SupportedProductInfoList)
                {
                    sbMessage.AppendLine(oEntry.ProductName.ToString() + "/" + oEntry.ProductType.ToString() + "   Supported HW Rev. " + oEntry.MinKnownHWRev.ToString() + " up to Rev. " + oEntry.MaxKnownHWRev.ToString());
                }

                sbMessage.AppendLine("");
                sbMessage.AppendLine("SVN Revision:\t\t" + SVNInfo.BaseRevision.ToString());
                sbMessage.AppendLine("SVN URL:\t\t" + SVNInfo.URL.ToString());

                // User, computer and project root are printed only when the change list has at
                // least one file. Otherwise only the count line appears.
                if (ListOfChangedFiles.Count > 0)
                {
                    sbMessage.AppendLine("UserName:\t\t" + UserName.ToString());
                    sbMessage.AppendLine("ComputerName:\t\t" + ComputerName.ToString());
                    sbMessage.AppendLine("ProjectRoot:\t\t" + ProjectRoot.ToString());
                    sbMessage.AppendLine("No. of Changed Files:\t" + NumberOfChangedFiles.ToString() + getEasterEgg(NumberOfChangedFiles));

                    // Append, not AppendLine, keeps the first file name on the label's line. The
                    // flag gives that first name one tab and every later name three tabs, so all
                    // names line up under each other.
                    sbMessage.Append("List of Changed Files:");
                    bool first = false;
                    ListOfChangedFiles.ForEach(delegate (string s) { sbMessage.AppendLine((first ? "\t\t\t" : "\t") + "☆\t" + s); first = true; });

                }
                else
                {
                    sbMessage.AppendLine("No. of Changed Files:\t" + NumberOfChangedFiles.ToString());
                }
            }
            catch (Exception Ex)
            {
                // Logs the exception at CRITICAL level, with an empty message, before the notice
                // line is added.
                ShowAndLogDebugMessage("", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.CRITICAL, Ex);
                sbMessage.AppendLine("No further info available!");
            }

            strRet = sbMessage.ToString();

            // The final text is logged through the base class every time the method runs,
            // including after an exception.
            base.ShowAndLogDebugMessage(strRet, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

            return strRet;
        }

        /// <summary>
        /// Returns an empty string unless the lowercased Environment.UserName contains one of two
        /// fixed substrings. In that case it returns a tab followed by a fixed text picked by the
        /// count.
        /// </summary>
        private string getEasterEgg(int iNumberofChangedFiles)
        {
            try
            {
                if (Environment.UserName.ToLower().Contains("devuserone") | Environment.UserName.ToLower().Contains("devusertwo"))
                {
                    // The thresholds are checked in ascending order, so the first match wins: 0 or
                    // less, 1, 2, 3–4, 5, 6–7, 8–9, 10–13, 14–15, then anything above 15. For
                    // example, a count of 3 fails the first three tests and takes the fourth text.
                    if (iNumberofChangedFiles <= 0)
                        return ("\t" + "( ಠ_ರೃ )");
                    if (iNumberofChangedFiles <= 1)
                        return ("\t" + "( ٩๏̯͡๏۶ )");
                    if (iNumberofChangedFiles <= 2)
                        return ("\t" + "( ๏̯͡๏ )");
                    if (iNumberofChangedFiles <= 4)
                        return ("\t" + "*෴*");
                    if (iNumberofChangedFiles <= 5)
                        return ("\t" + "(  ⁀⊙﹏☉⁀ )");
                    if (iNumberofChangedFiles <= 7)
                        return ("\t" + "( ⊙.☉ )");
                    if (iNumberofChangedFiles <= 9)
                        return ("\t" + " ¯\\_(ツ)_/¯ ");
                    if (iNumberofChangedFiles <= 13)
                        return ("\t" + " \\" + "\uFEFF" + " (•◡•) / ");
                    if (iNumberofChangedFiles <= 15)
                        return ("\t" + "( ≧❂◡❂≦ )");

                    return ("\t" + "( ≧✯◡✯≦ )");
                }

                return "";
            }
            catch (Exception Ex)
            {
                // Any exception yields an empty string, so this suffix never stops the report line
                // from being added.
                return "";
            }
        }
        #endregion

    }
}
