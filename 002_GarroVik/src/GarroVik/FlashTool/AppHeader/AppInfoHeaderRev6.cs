/*
 * Parses a revision-6 application header out of a flash image byte array and renders the result as
 * text. parseAppHeaderInfo starts right after the magic number and takes pointer width and
 * alignment from one packed byte. It then follows a chain of embedded pointers into the version
 * fields, product tables, strings, version-control and workspace data, and the flash block and CRC
 * layouts. Each pointer is turned into a file position by subtracting the parser's AddressOffset
 * and taking the remainder by its StartAddressModulo. getProductTypeInfoTableEntry decodes one
 * product table entry for that walk, and the results are stored in inherited properties that
 * ToString formats and writes to the log.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Text;

using GarroVik.FlashTool;
using GarroVik.FlashTool.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL.DataTypes;

namespace GarroVik.FlashTool.AppHeader
{
    #region AppInfoHeaderRev6
    /// <summary>
    /// Header reader for revision 6. All offsets are computed from FlashImageData and
    /// AppHeaderByteArrayAddress, which the base class supplies. The Endian setting passed to the
    /// constructor picks the byte order for most multi-byte reads.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class AppInfoHeaderRev6 : AppInfoHeaderAbstract
    {
        #region HeaderIncludes
        /*
         * Business Process Specified Data
         */
        protected const int C_ALGNMENTPOINTERMODELALIGNMENTLIMIT_LENGTH = 1;
        /// <summary>
        /// Twelve bits is the width that getProductTypeInfoTableEntry builds for a product type:
        /// the low nibble of one byte followed by a full byte.
        /// </summary>
        protected const int C_PRODUCTTYPE_BITLENGTH = 12;
        protected const int C_MINMAXKNOWNHWREVISION_LENGTH = 1;

        #endregion HeaderIncludes

        /// <summary>
        /// Hands the shared header parser and byte order to the base class. The parser is later
        /// used for its AddressOffset and StartAddressModulo in every pointer translation.
        /// </summary>
        public AppInfoHeaderRev6(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oEndianess)
        { }

        /// <summary>
        /// Same as the two-argument form, but also passes a target platform to the base class.
        /// </summary>
        public AppInfoHeaderRev6(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
        { }

        /// <summary>
        /// Read at the start of parseAppHeaderInfo. A positive value replaces the parser's
        /// StartAddressModulo before any pointer is translated, so it must be set before parsing to
        /// take effect. Zero or a negative value leaves the modulo as it is.
        /// </summary>
        public int BINAddressStart { get; set; }

        /// <summary>
        /// Identifies this reader as the Rev6 layout. ToString prints this value first.
        /// </summary>
        public override EAPPINFO_ID AppInfoID
        {
            get { return EAPPINFO_ID.Rev6; }
        }

        /// <summary>
        /// Method to read and split the APPHEADERINFO part of the .bin file into its elements and convert it to textual elements.  
        /// This method is rev-dependend and needs to be adjusted if a new Revision of APPHEADERINFO is NEEDED.
        /// </summary>
        /// <returns>true -> if operation succeeded.</returns>
        public override bool parseAppHeaderInfo()
        {
            // Becomes false only when the outer catch runs. Properties assigned before the failing
            // step keep their new values, so a false result can leave a partly filled header.
            bool ok = true;
            try
            {
                // Width in bytes of every embedded pointer read below. The switch on PointerModel
                // sets it.
                int iPointerLength = 0;
                // Extra byte inserted before OSVersion when pointers are four bytes wide. It
                // shifts every fixed field from OSVersion onward by one.
                int iRevPadding = 0;
                // Passed to each multi-byte read. Exceptions are MCUModel and the product type,
                // which are assembled by hand, and the CASType and similar fields, which are
                // single bytes.
                bool bBigEndian = Endian == EEndian.BigEndian;

                // Two bytes after the revision byte are combined high byte first whatever the
                // endianness, e.g. 0x01 then 0x23 gives 0x0123.
                MCUModel = (EMCUModel)((FlashImageData[AppHeaderByteArrayAddress + MagicNumberLength
                    + 1]) << 8) + FlashImageData[AppHeaderByteArrayAddress + MagicNumberLength + 1 + 1];


                //Alignment Pointer Model MUST be fetched in an endianess independent manner (probably done manually for this reason)

                this.AlignmentModel = (EAlignmentModel)(this.FlashImageData[AppHeaderByteArrayAddress +
                    MagicNumberLength + 1 + 2] & 0x03);// MASK ->bits 0,1

                // Bits 2 and 3 of the packed byte give the pointer model. Example: byte 0x46 gives
                // alignment model 2 (0x46 & 0x03), pointer model 1 ((0x46 & 0x0C) >> 2) and
                // alignment limit 4 ((0x46 & 0xF0) >> 4).
                this.PointerModel = (EPointerModel)((this.FlashImageData[AppHeaderByteArrayAddress +
                    MagicNumberLength + 1 + 2] & 0x0C) >> 2);// MASK ->bits 2,3 

                // Alignment handed to every getAlignedOffsetForByte call in the table walk. It is
                // the alignment limit when that is non-zero, otherwise the pointer length.
                int appHeaderRevSpecificPointer;

                // Only NEAR_4_FAR_4 selects four-byte pointers and the padding byte. Both two-byte
                // models and any unlisted value fall back to two-byte pointers with no padding.
                switch (PointerModel)
                {
                    case EPointerModel.NEAR_2_FAR_2:
                        iPointerLength = 2;
                        iRevPadding = 0;
                        break;
                    case EPointerModel.NEAR_2_FAR_4:
                        iPointerLength = 2;
                        iRevPadding = 0;
                        break;
                    case EPointerModel.NEAR_4_FAR_4:
                        iPointerLength = 4;
                        iRevPadding = 1;
                        break;
                    default:
                        iPointerLength = 2;
                        iRevPadding = 0;
                        break;
                }

                // The upper nibble gives a limit of 0 to 15. Zero means no explicit limit is
                // given.
                AlignmentLimit = (this.FlashImageData[AppHeaderByteArrayAddress + MagicNumberLength + 1 + 2] & 0xF0) >> 4;// MASK ->bits 4,5,6,7

                // Example: a limit of 0 with NEAR_4_FAR_4 aligns to 4, while a limit of 2 with the
                // same model aligns to 2.
                if (AlignmentLimit != 0)
                    appHeaderRevSpecificPointer = AlignmentLimit;
                else
                    appHeaderRevSpecificPointer = iPointerLength;


                // File position of the fixed version block. It is derived from the pointer that
                // sits right after the packed alignment/pointer byte.
                int appHeaderBaseAddress;

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                if (this.BINAddressStart > 0)
                    this.FlashAppHeaderInfoParser.StartAddressModulo = this.BINAddressStart;
              
                // The modulo must already be final here, because this is the first translation
                // that uses it. A StartAddressModulo of zero makes the remainder throw, and the
                // outer catch then returns false.
                appHeaderBaseAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(
                    FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1 + 2 + 1,
                    iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                appHeaderBaseAddress = (appHeaderBaseAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // Each version field is read through getVersion with an offset from the header
                // base and a format selector. The text form goes to the ref string, and the value
                // is assigned to the property.
                string strAppVersion = "";
                // The fixed part of the header is packed with no alignment: AppVersion 6 bytes,
                // DiagVersion 2, OSType 1, then optional padding, OSVersion 4, ConfigVersion 4,
                // FactoryParameterVersion 4, CASType 1, CASVersion 2, DORTERIOType 1, DORTERIOVersion 2. The
                // offsets below add these sizes in order.
                AppVersion = this.getVersion(appHeaderBaseAddress, bBigEndian, 4, ref strAppVersion);

         
                string strDiagVersion = "";
                // DiagVersion starts 6 bytes after the header base.
                DiagVersion = this.getVersion(appHeaderBaseAddress + 6, bBigEndian, 2, ref strDiagVersion);

                // OSType is a single byte at base+8, so the endian flag has no effect on it.
                OSType = (EOSType)(GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData, appHeaderBaseAddress + 6 + 2,
                    1, bBigEndian, false));

                string strOSVersion = "";
                // With two-byte pointers OSVersion lies at base+9. With NEAR_4_FAR_4 the padding
                // byte moves it to base+10.
                OSVersion = this.getVersion(appHeaderBaseAddress + 6 + 2 + 1 + iRevPadding, bBigEndian, 3, ref strOSVersion);

                string strConfigVersion = "";
                // ConfigVersion follows the four-byte OSVersion, at base+13 plus padding.
                ConfigVersion = this.getVersion(appHeaderBaseAddress + 6 + 2 + 1 + 4 + iRevPadding, bBigEndian, 3, ref strConfigVersion);

                string strFactoryParameterVersion = "";
                // FactoryParameterVersion is at base+17 plus padding.
                FactoryParameterVersion = this.getVersion(appHeaderBaseAddress + 6 + 2 + 1 + 4 + iRevPadding + 4, bBigEndian, 3, ref strFactoryParameterVersion);

                // CASType is one byte at base+21 plus padding. The "+ 8" covers the ConfigVersion
                // and FactoryParameterVersion fields.
                CASType = (ECASType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData, appHeaderBaseAddress + 6 + 2 + 1 +
                    4 + iRevPadding + 8, 1, bBigEndian, false);

                string strCASVersion = "";
                // CASVersion is at base+22 plus padding.
                CASVersion = this.getVersion(appHeaderBaseAddress + 6 + 2 + 1 + 4 + iRevPadding + 8 + 1, bBigEndian, 2, ref strCASVersion);

                // DORTERIOType is one byte at base+24 plus padding.
                DORTERIOType = (ELDPType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData, appHeaderBaseAddress + 6 + 2 + 1 +
                    4 + iRevPadding + 8 + 1 + 2, 1, bBigEndian, false);

                string strDORTERIOVersion = "";
                // DORTERIOVersion is at base+25 plus padding, which makes base+27 plus padding the
                // first byte after it.
                DORTERIOVersion = this.getVersion(appHeaderBaseAddress + 6 + 2 + 1 + 4 + iRevPadding + 8 + 1 + 2 + 1, bBigEndian, 2, ref strDORTERIOVersion);


                // Position of the product table count byte, right after DORTERIOVersion. With no
                // padding it lies 33 bytes past the header base; with padding 34.
                int appHdrPositionBeforeProductInfo = appHeaderBaseAddress + 6 + 2 + 1 + 4 + iRevPadding + 8 + 1 + 2 + 1 + 2;
                //  4															//address of APPHDR
                // + 1 +1+1+1+1+1+2+2+2 +4 +4+4+4+4+4  =IRO100 Version Structure			
                //+1 +1+1 =OSType, OSVersion, Pointerlength(1byte) In case of PointerModel == nonNearPointers, Header aligns to 4 -byte boundaries
                //   +   (iProductTableLength = ProductTypes)
                //for each product type -> 2 bytes productType  
                //+ 2 bytes pointerandAlignment + 2*IntelligentUSB pointerandalignment +4+4 pointerandalignment
                //second run align: 
                // +2*2+4
                //+(pointerToStrin+bytealignment)* (IUSB1-3 + ProductName)


                int iProductTableLength = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, appHdrPositionBeforeProductInfo, 1, bBigEndian, false);

                // Stride between product table entries in the inner loop. With two-byte pointers
                // it is 4+2+1+2 = 9 bytes, and with four-byte pointers 4+4+1+4 = 13 bytes.
                int iUSBHeaderSize = 4 + iPointerLength + 1 + iPointerLength ;   //4+pointerlength(for USBInfoTable)+1+pointerlength(for ProductName)
                // Stride between device-type pointers inside one cluster: a two-byte prefix plus
                // one pointer.
                int iProductTypeInfoTableEntrySize = 2 + iPointerLength;       //pointerlength(to ProductTypeInfo wit ProductTypeVariant counter)
                // Stride between cluster pointers after the cluster count byte. It uses the same
                // 2+pointer size as the device-type stride.
                int iProductTypeInfoTypeEntrySize = 2 + iPointerLength;      //2nd byte for device type cluster 
                // A count of zero from the table byte skips the loop, so SupportedProductInfoList,
                // ProductLine and FirmwareType keep whatever values they had before.
                int iProductCluster = 0;

                // Each pass overwrites ProductLine. After the loop it holds the product line of
                // the last cluster read.
                while (iProductCluster < iProductTableLength)
                {
                    // Slot position for the cluster: one byte past the count, plus the cluster
                    // index times the stride, passed through alignment with the header's limit.
                    int tableProductTypeAddressPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte
                        (appHdrPositionBeforeProductInfo + 1 + iProductCluster * iProductTypeInfoTypeEntrySize, appHeaderRevSpecificPointer);
                    // The value read here is a target address, not a file position, and is
                    // translated on the next statement.
                    int tableProductTypeAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int
                        (FlashImageData, tableProductTypeAddressPointer, iPointerLength, bBigEndian, false);

                    //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                    tableProductTypeAddress = (tableProductTypeAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                    // First byte of the cluster record. The second byte is the number of device
                    // types in the cluster.
                    ProductLine = (EProductLine)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableProductTypeAddress, 1, bBigEndian, false);
                    // Drives the inner loop. A value of zero leaves FirmwareType and the product
                    // list from earlier passes untouched.
                    int numberOfProductTypesPerDeviceTypeCluster = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableProductTypeAddress + 1, 1, bBigEndian, false);

                    // Index of the device type within the current cluster.
                    int deviceProductType = 0;

                    // Walks the device-type pointers that follow the two-byte cluster prefix.
                    while (deviceProductType < numberOfProductTypesPerDeviceTypeCluster)
                    {
                        // Example with two-byte pointers and no limit: device type 1 of a cluster
                        // at 0x200 sits at 0x200+2+1*4 = 0x206 before alignment.
                        int tableSubEntryAddressPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableProductTypeAddress + 2 + (deviceProductType * iProductTypeInfoTableEntrySize), appHeaderRevSpecificPointer);
                        // Target address of the device-type record, translated below.
                        int tableSubEntryAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableSubEntryAddressPointer, iPointerLength, bBigEndian, false);

                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        tableSubEntryAddress = (tableSubEntryAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                        // Like ProductLine, FirmwareType is overwritten for each device type, so
                        // the last one read remains.
                        FirmwareType = (EFWPlatformType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData, tableSubEntryAddress, 1, bBigEndian, false);
                        // Count of product entries for this device type, read from the byte right
                        // after the firmware type.
                        int iNumberOfProductTypesPerDeviceType = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData, tableSubEntryAddress + 1, 1, bBigEndian, false);
                        // The pointer to the product entry table comes after the two-byte prefix,
                        // passed through alignment with the header's limit.
                        int iProductTypeInfoTableAddressPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableSubEntryAddress + 1 + 1, appHeaderRevSpecificPointer);

                        // Start of the product entry table, still as a target address until the
                        // next translation.
                        int iProductTypeInfoTableAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, iProductTypeInfoTableAddressPointer, iPointerLength, bBigEndian, false);

                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        iProductTypeInfoTableAddress = (iProductTypeInfoTableAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;



                        // A new list is created for each device type. When several device types
                        // exist, only the entries of the last one remain after both loops.
                        SupportedProductInfoList = new List<clsProductInfoTableEntry>();

                        // Entries are laid out back to back at iUSBHeaderSize intervals from the
                        // table start.
                        for (int i = 0; i < iNumberOfProductTypesPerDeviceType; i++)
                        {
                            // The entry start is aligned before decoding, and
                            // getProductTypeInfoTableEntry then reads all of its fields relative
                            // to that position.
                            int iActualTableEntryPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(iProductTypeInfoTableAddress + i * iUSBHeaderSize, appHeaderRevSpecificPointer);
                            // The pointer length is passed both as pointer width and as the
                            // alignment for the variant pointer inside the entry.
                            SupportedProductInfoList.Add(this.getProductTypeInfoTableEntry(iActualTableEntryPointer, iPointerLength, iPointerLength, bBigEndian));
                        }



                        // Moves to the next device type in this cluster.
                        deviceProductType++;
                    }

                    // Moves to the next cluster.
                    iProductCluster++;
                }


                // The bill-of-material field follows the count byte and one pointer-sized slot
                // after the fixed block, aligned to the limit. It is read as two bytes.
                int tableBillOfMaterialPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(appHdrPositionBeforeProductInfo + 1 + iPointerLength, appHeaderRevSpecificPointer);
                // The two-byte BOM value is stored as a plain integer.
                BillOfMaterial = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableBillOfMaterialPointer, 2, bBigEndian, false);

                // The core frequency is aligned after the two-byte BOM and anchors the run of
                // one-byte fields that follow.
                int tableMCUCoreFrequ = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableBillOfMaterialPointer + 2, appHeaderRevSpecificPointer);
                // Four-byte frequency value. The one-byte fields after it start at +4.
                MCUCoreFrequency = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ, 4, bBigEndian, false);
                // BuildType, ParameterRuntimeLocation, the two flags and the channel, group and
                // node counts are consecutive single bytes from tableMCUCoreFrequ+4 to +13.
                BuildType = (EBuildType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4, 1, bBigEndian, false);
                ParameterRuntimeLocation = (EParameterRuntimeLocation)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1, 1, bBigEndian, false);
                // Convert.ToBoolean is true for any non-zero byte, so only 0 reads as false.
                ExternalOscillatorUsed = Convert.ToBoolean(GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 1, 1, bBigEndian, false));
                DefaultParameterSetIncluded = Convert.ToBoolean(GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 2, 1, bBigEndian, false));
                // The memo position count is the fourth single byte after the frequency.
                NumberMemoPositions = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 3, 1, bBigEndian, false);
                // One byte, counted between NumberMemoPositions and NumberPWMChannels.
                NumberMFChannels = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 4, 1, bBigEndian, false); //=NumberMotorChannels & NumberPWMChannels
                NumberPWMChannels = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 5, 1, bBigEndian, false);
                // One byte, following the PWM channel count.
                NumberMFGroups = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 6, 1, bBigEndian, false);//=NumberMotorGroups
                NumberPWMGroups = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 7, 1, bBigEndian, false);
                // The last single byte, at tableMCUCoreFrequ+13.
                MaxNetworkNodes = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableMCUCoreFrequ + 4 + 1 + 8, 1, bBigEndian, false);
                // The baud rate field starts after the last single byte and is aligned to the
                // limit before its four bytes are read.
                MaxNetworkBaudrate = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte
                    (tableMCUCoreFrequ + 4 + 1 + 9, appHeaderRevSpecificPointer), 4, bBigEndian, false);

                // The string pointer table starts right after the four-byte baud rate. It holds
                // pointers to the device name, build date, build time and the version-control
                // record, in that order.
                int tableStringsPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableMCUCoreFrequ + 4 + 1 + 9, appHeaderRevSpecificPointer) + 4;
                // First pointer slot: the device or firmware name.
                int devicenameAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableStringsPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                devicenameAddress = (devicenameAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

                // Name text is read with a 32-byte cap, the same cap used for product names.
                DeviceOrFirmwareName = getName(devicenameAddress, 32);

                // Both hold translated file positions, not date or time values. getBuildDate and
                // getBuildTime read the text found there.
                int buildDate = 0;
                int buildTime = 0;

                // Second pointer slot.
                buildDate = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableStringsPointer + iPointerLength, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                buildDate = (buildDate - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // Third pointer slot.
                buildTime = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableStringsPointer + iPointerLength * 2, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                buildTime = (buildTime - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // The build date and build time strings are filled from the translated positions.
                BuildDateString = getBuildDate(buildDate);
                BuildTimeString = getBuildTime(buildTime);

                // This slot and the slots after it are read in order: version-control record,
                // workspace record, flash block table, CRC table and header CRC table, each
                // pointer-sized.
                int tableVCSPointer = tableStringsPointer + iPointerLength * 3;  //third pointer
                // Target address of the version-control record, translated below.
                int vcsPos = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableVCSPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                vcsPos = (vcsPos - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // The type byte sits at the record start itself. Only its content pointer is
                // aligned.
                VCSType = (EVCSInfoType)FlashImageData[vcsPos];
                // The content pointer follows the one-byte type and is aligned to the limit.
                int tableVCSContentPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(vcsPos + 1, appHeaderRevSpecificPointer);
                // Target address of the version-control content, translated below.
                int tableVCScontentAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableVCSContentPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                tableVCScontentAddress = (tableVCScontentAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // The zero test is made on the translated value. A raw pointer equal to
                // AddressOffset also counts as absent, and then SVNInfo and GITInfo keep their
                // previous values.
                if (tableVCScontentAddress != 0)
                {
                    // Only SVN and GIT records are decoded. Any other type leaves both info
                    // structures unchanged.
                    switch (VCSType)
                    {

                        // SVN layout: a URL pointer followed by a four-byte revision aligned to
                        // the limit.
                        case EVCSInfoType.SVN:
                            // Target address of the URL string, translated below.
                            int urlAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableVCScontentAddress, iPointerLength, bBigEndian, false);

                            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                            urlAddress = (urlAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                            // A translated URL address of zero skips the whole SVN record,
                            // including the revision.
                            if (urlAddress != 0)
                            {
                                // Reads at most 255 bytes starting at the translated address.
                                string strSvnURL = this.getStringFromByteArray(urlAddress, 255);
                                // The revision sits right after the URL pointer, aligned to the
                                // limit.
                                int revision = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,

                                    GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableVCScontentAddress + iPointerLength, appHeaderRevSpecificPointer), 4, bBigEndian, false);
                                // SVNInfo is set only when the URL pointer is present.
                                SVNInfo = new SSVNInfo { URL = strSvnURL, BaseRevision = revision };
                            }
                            // SVN record done.
                            break;

                        // GIT layout: remote pointer, branch pointer, then a 20-byte hash stored
                        // inline two pointer widths into the content.
                        case EVCSInfoType.GIT:
                            // A failure inside the GIT record is swallowed here, so the rest of
                            // the header is still parsed and GITInfo stays as it was.
                            try
                            {
                                // Target address of the remote URL string, translated below.
                                int remoteAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableVCScontentAddress, iPointerLength, bBigEndian, false);

                                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                                remoteAddress = (remoteAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                                // GITInfo is assigned only when both the remote and branch
                                // pointers translate to non-zero.
                                if (remoteAddress != 0)
                                {
                                    // The remote URL is read with a 255-byte cap.
                                    string gitPrimaryRemoteURL = this.getStringFromByteArray(remoteAddress, 255);

                                    // The branch pointer is read at the next pointer slot without
                                    // an alignment step.
                                    int branchAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableVCScontentAddress + iPointerLength, iPointerLength, bBigEndian, false);

                                    //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                                    branchAddress = (branchAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                                    // A missing branch pointer skips the hash and leaves GITInfo
                                    // untouched.
                                    if (branchAddress != 0)
                                    {
                                        // The branch name is read with a 255-byte cap.
                                        string gitBranch = this.getStringFromByteArray(branchAddress, 255);
                                        // Fixed 20-byte buffer for the hash bytes.
                                        byte[] vcsHash = new byte[20];

                                        // Array.Copy throws if fewer than 20 bytes remain, and the
                                        // surrounding catch then swallows it.
                                        Array.Copy(FlashImageData, tableVCScontentAddress + (iPointerLength * 2), vcsHash, 0, 20);
                                        // For big-endian images the copied bytes are reversed, so
                                        // the stored order depends on the image's endianness.
                                        if (bBigEndian)
                                        { Array.Reverse(vcsHash); }

                                        // Only built once remote, branch and hash have all been
                                        // read.
                                        GITInfo = new SGITInfo
                                        {
                                            PrimaryRemote = gitPrimaryRemoteURL,
                                            CurrentBranch = gitBranch,
                                            Hash = vcsHash
                                        };
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                            // GIT record done.
                            break;
                    }
                }



                // The workspace record pointer follows the version-control pointer, aligned to the
                // limit.
                int workspaceInfoPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableVCSPointer + iPointerLength, appHeaderRevSpecificPointer);


                // Any exception while reading the workspace data resets the workspace fields to
                // empty instead of failing the whole parse.
                try
                {

                    // This zero test is made on the raw pointer before translation, unlike the
                    // version-control check.
                    int workspaceInfoContentAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, workspaceInfoPointer, iPointerLength, bBigEndian, false);
                    // Non-zero raw pointer: decode user, computer, project root and the list of
                    // changed files.
                    if (workspaceInfoContentAddress != 0)
                    {


                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        workspaceInfoContentAddress = (workspaceInfoContentAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                        // Workspace layout: three string pointers (user, computer, project root),
                        // a two-byte file count, then an aligned pointer to the file-name pointer
                        // table.
                        int usernameAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, workspaceInfoContentAddress, iPointerLength, bBigEndian, false);

                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        usernameAddress = (usernameAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                        // User name text, capped at 255 bytes.
                        UserName = this.getStringFromByteArray(usernameAddress, 255);

                        // Second pointer slot of the workspace record.
                        int computernameAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, workspaceInfoContentAddress + iPointerLength, iPointerLength, bBigEndian, false);

                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        computernameAddress = (computernameAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                        // Computer name text, capped at 255 bytes.
                        ComputerName = this.getStringFromByteArray(computernameAddress, 255);

                        // Third pointer slot of the workspace record.
                        int projectrootAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, workspaceInfoContentAddress + iPointerLength * 2, iPointerLength, bBigEndian, false);

                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        projectrootAddress = (projectrootAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                        // Project root text, capped at 255 bytes.
                        ProjectRoot = this.getStringFromByteArray(projectrootAddress, 255);

                        // Two-byte count read right after the three pointers. It sets how many
                        // file-name pointers the loop reads.
                        NumberOfChangedFiles = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, workspaceInfoContentAddress + iPointerLength * 3, 2, bBigEndian, false);

                        // The table pointer comes after the count, aligned to the limit.
                        int changedFilesEntryPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(workspaceInfoContentAddress + iPointerLength * 3
                            + 2, appHeaderRevSpecificPointer);
                        // Target address of the file-name pointer table, translated below.
                        int changedFilesTableAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, changedFilesEntryPointer, iPointerLength, bBigEndian, false);

                        //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                        changedFilesTableAddress = (changedFilesTableAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                        // Always replaced on this path, so a count of zero yields an empty list
                        // rather than a stale one.
                        ListOfChangedFiles = new List<string>();

                        // Example with two-byte pointers and no limit: entry 2 sits at
                        // tableAddress+4.
                        for (int i = 0; i < NumberOfChangedFiles; i++)
                        {
                            // Each entry is aligned before it is read.
                            int changedFilesTableentryAddressPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(changedFilesTableAddress + iPointerLength * i, appHeaderRevSpecificPointer);
                            // Target address of the file name, translated below.
                            int changedFilesTableEntryAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, changedFilesTableentryAddressPointer, iPointerLength, bBigEndian, false);

                            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                            changedFilesTableEntryAddress = (changedFilesTableEntryAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                            // Each file name is read with a 255-byte cap.
                            string changedFile = this.getStringFromByteArray(changedFilesTableEntryAddress, 255);

                            // Files are added in table order.
                            ListOfChangedFiles.Add(changedFile);
                        }
                    }
                    else
                    {
                        // A zero workspace pointer produces the same empty state as a read
                        // failure, so ToString shows only the count line.
                        UserName = "";
                        ComputerName = "";
                        ProjectRoot = "";
                        NumberOfChangedFiles = 0;
                        // Empty list, never null, on this path.
                        ListOfChangedFiles = new List<string>();
                    }
                }
                catch (Exception)
                {
                    // Same reset as the absent-record branch, applied after any exception in the
                    // workspace block.
                    UserName = "";
                    ComputerName = "";
                    ProjectRoot = "";
                    NumberOfChangedFiles = 0;
                    // Empty list, never null, after a failure.
                    ListOfChangedFiles = new List<string>();
                }

                // The flash block table pointer is the slot after the workspace pointer.
                int tableFlashBlockOrganizationPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableVCSPointer + iPointerLength * 2, appHeaderRevSpecificPointer);
                // Target address of the flash block table, translated below.
                int tableFlashBlockOrganizationAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableFlashBlockOrganizationPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                tableFlashBlockOrganizationAddress = (tableFlashBlockOrganizationAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // One-byte block count, so at most 255 blocks are listed.
                int flashBlockOrganizationNumberOfBlocks = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableFlashBlockOrganizationAddress, 1, bBigEndian, false);


                // Block records start after the count byte, aligned to the limit.
                int flashBlockAddressPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableFlashBlockOrganizationAddress + 1, appHeaderRevSpecificPointer);
                // Block records are read from this translated position, and the cursor advances
                // through them.
                int flashBlockAddressPos = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, flashBlockAddressPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                flashBlockAddressPos = (flashBlockAddressPos - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

                // Built locally and assigned only after the loop completes. An exception mid-loop
                // leaves the previous FlashBlockOrganization in place.
                List<SFlashBlockOrganization> flashBlockOrganization = new List<SFlashBlockOrganization>();

                // Each record is a type byte, an aligned four-byte base address and an aligned
                // four-byte length.
                for (int i = 0; i < flashBlockOrganizationNumberOfBlocks; i++)
                {
                    // The cursor moves past each field as it is read.
                    EFlashBlockType blockType = (EFlashBlockType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, flashBlockAddressPos, 1, bBigEndian, false);

                    // The type byte is followed by alignment to the limit before the base address.
                    flashBlockAddressPos = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(flashBlockAddressPos + 1, appHeaderRevSpecificPointer);

                    // Base and length stay as read and are not translated, because they describe
                    // target memory rather than file positions.
                    int baseAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, flashBlockAddressPos, 4, bBigEndian, false);

                    // The cursor is aligned to the limit after the four-byte base address.
                    flashBlockAddressPos = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(flashBlockAddressPos + 4, appHeaderRevSpecificPointer);

                    // Four-byte block length.
                    int length = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, flashBlockAddressPos, 4, bBigEndian, false);

                    // This final step uses alignment 1 instead of the limit before the next
                    // record's type byte.
                    flashBlockAddressPos = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(flashBlockAddressPos + 4, 1);

                    // One entry is added for each record read.
                    flashBlockOrganization.Add(new SFlashBlockOrganization { BlockType = blockType, BaseAddress = baseAddress, Size = length });
                }

                // The finished block list is published.
                FlashBlockOrganization = flashBlockOrganization;

                // The CRC table pointer is the slot after the flash block pointer.
                int tableCRCBlockOrganizationPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableFlashBlockOrganizationPointer + iPointerLength , appHeaderRevSpecificPointer);
                // Target address of the CRC table, translated below.
                int tableCRCBlockOrganizationAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableCRCBlockOrganizationPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                tableCRCBlockOrganizationAddress = (tableCRCBlockOrganizationAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // CRC table layout: count byte, CRC type byte, aligned four-byte CRC address, one
                // byte order byte, then an aligned pointer to the base/length pairs.
                int cRCBlockOrganizationNumberOfBlocks = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableCRCBlockOrganizationAddress, 1, bBigEndian, false);

                //fetch CRC type and CRC address
                ECRCType blockCRCType = (ECRCType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableCRCBlockOrganizationAddress + 1, 1, bBigEndian, false);

                // The CRC result address is read as four bytes and not translated.
                int blockCRCAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                    GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableCRCBlockOrganizationAddress + 1 + 1, appHeaderRevSpecificPointer), 4, bBigEndian, false);

                // The byte order byte sits directly after the four-byte CRC address.
                EByteOrder blockCRCByteOrder = (EByteOrder)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                   GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableCRCBlockOrganizationAddress + 1 + 1, appHeaderRevSpecificPointer) + 4, 1, bBigEndian, false);

                // Like the header CRC block below, this container pointer is aligned to the
                // alignment limit.
                int addressPointerContainerPosPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(
                    GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableCRCBlockOrganizationAddress + 1 + 1, appHeaderRevSpecificPointer)
                    + 4 + 1, appHeaderRevSpecificPointer);
                // Target address of the base/length pairs, translated below.
                int addressPointerContainerAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, addressPointerContainerPosPointer, iPointerLength, bBigEndian, false);

                //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                addressPointerContainerAddress = (addressPointerContainerAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                // Collects the base/length pairs.
                List<SCRCChunk> cRCBlockOrgString = new List<SCRCChunk>();

                // Each pair is two four-byte values, each aligned to the limit, e.g. with limit 4
                // a container at 0x300 yields pairs at 0x300/0x304, 0x308/0x30C.
                for (int i = 0; i < cRCBlockOrganizationNumberOfBlocks; i++)
                {
                    // The cursor is realigned before each read as well as after each advance.
                    int baseAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                        GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressPointerContainerAddress, appHeaderRevSpecificPointer), 4, bBigEndian, false);


                    // The cursor is aligned after the four-byte base address.
                    addressPointerContainerAddress = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressPointerContainerAddress + 4, appHeaderRevSpecificPointer);

                    // Four-byte chunk length.
                    int length = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                        GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressPointerContainerAddress, appHeaderRevSpecificPointer), 4, bBigEndian, false);

                    // The cursor moves to the next pair.
                    addressPointerContainerAddress = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressPointerContainerAddress + 4, appHeaderRevSpecificPointer);



                    // Chunk values stay as read and are not translated.
                    cRCBlockOrgString.Add(new SCRCChunk { BaseAddress = baseAddress, Size = length });
                }
                {
                    // Groups the CRC type, address, byte order and chunk list into one structure.
                    SCRCBlockOrganization cRCBlockOrg = new SCRCBlockOrganization
                    {
                        CRCType = blockCRCType,
                        CRCAddress = blockCRCAddress,
                        ByteOrder = blockCRCByteOrder,
                        CRCBlocks = cRCBlockOrgString
                    };

                    // Assigned even when the count is zero, in which case CRCBlocks is empty.
                    CRCBlockOrganization = cRCBlockOrg;
                }
                //
                //  HEADER CRC
                //
                try
                { 

                    // The header CRC table pointer follows the CRC table pointer and uses the same
                    // layout as the main CRC table.
                    int tableHeaderCRCBlockOrganizationPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableCRCBlockOrganizationPointer + iPointerLength, appHeaderRevSpecificPointer);
                    // Raw pointer to the header CRC table.
                    int tableHeaderCRCBlockOrganizationAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableHeaderCRCBlockOrganizationPointer, iPointerLength, bBigEndian, false);

                    // A raw zero means no header CRC table, and CRCHeaderBlockOrganization is then
                    // left as it was.
                    if (tableHeaderCRCBlockOrganizationAddress != 0)
                        {

                            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                            tableHeaderCRCBlockOrganizationAddress = (tableHeaderCRCBlockOrganizationAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                            // One-byte count of header CRC chunks.
                            int cRCHeaderBlockOrganizationNumberOfBlocks = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableHeaderCRCBlockOrganizationAddress, 1, bBigEndian, false);

                            //fetch CRC type and CRC address
                            ECRCType blockHeaderCRCType = (ECRCType)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, tableHeaderCRCBlockOrganizationAddress + 1, 1, bBigEndian, false);

                            // The header CRC address is read as four bytes after the count and
                            // type bytes, aligned to the limit.
                            int blockHeaderCRCAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                                GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableHeaderCRCBlockOrganizationAddress + 1 + 1,
                                appHeaderRevSpecificPointer), 4, bBigEndian, false);

                            // The byte order byte follows the four-byte header CRC address.
                            EByteOrder blockHeaderCRCByteOrder = (EByteOrder)GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                               GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableHeaderCRCBlockOrganizationAddress + 1 + 1, appHeaderRevSpecificPointer) + 4, 1, bBigEndian, false);

                            // The chunk container pointer is aligned twice, as in the main CRC
                            // table.
                            int addressHeaderPointerContainerPosPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(
                                GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(tableHeaderCRCBlockOrganizationAddress + 1 + 1, appHeaderRevSpecificPointer) + 4 + 1,
                                appHeaderRevSpecificPointer);
                            // Target address of the header chunk pairs, translated below.
                            int addressHeaderPointerContainerAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, addressHeaderPointerContainerPosPointer, iPointerLength, bBigEndian, false);

                            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
                            addressHeaderPointerContainerAddress = (addressHeaderPointerContainerAddress - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


                            // Collects the header base/length pairs.
                            List<SCRCChunk> cRCHeaderBlockOrgString = new List<SCRCChunk>();

                            // Same aligned base/length pair walk as the main CRC chunks.
                            for (int i = 0; i < cRCHeaderBlockOrganizationNumberOfBlocks; i++)
                            {
                                // Base address of the chunk, read after realigning the cursor.
                                int baseAddress = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                                    GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressHeaderPointerContainerAddress, appHeaderRevSpecificPointer), 4, bBigEndian, false);


                                // The cursor is aligned after the four-byte base.
                                addressHeaderPointerContainerAddress = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressHeaderPointerContainerAddress + 4, appHeaderRevSpecificPointer);

                                // Four-byte length of the header chunk.
                                int length = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData,
                                    GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressHeaderPointerContainerAddress, appHeaderRevSpecificPointer), 4, bBigEndian, false);

                                // The cursor moves to the next pair.
                                addressHeaderPointerContainerAddress = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(addressHeaderPointerContainerAddress + 4, appHeaderRevSpecificPointer);



                                // Header chunk values stay as read and are not translated.
                                cRCHeaderBlockOrgString.Add(new SCRCChunk { BaseAddress = baseAddress, Size = length });
                            }

                            // Groups the header CRC type, address, byte order and chunk list.
                            SCRCBlockOrganization cRCHeaderBlockOrg = new SCRCBlockOrganization
                            {
                                CRCType = blockHeaderCRCType,
                                CRCAddress = blockHeaderCRCAddress,
                                ByteOrder = blockHeaderCRCByteOrder,
                                CRCBlocks = cRCHeaderBlockOrgString
                            };

                            // Assigned only when the header pointer is present.
                            CRCHeaderBlockOrganization = cRCHeaderBlockOrg;
                    }
                }
                catch (Exception)
                {
                    // On failure an empty default structure replaces any earlier value, so
                    // ToString tests its IsValid flag rather than null.
                    SCRCBlockOrganization cRCHeaderBlockOrg = new SCRCBlockOrganization
                    {
                    };
                    // The empty structure is stored as the header CRC layout.
                    CRCHeaderBlockOrganization = cRCHeaderBlockOrg;
                }
                //
                //  HEADER CRC END
                //
            }
            catch (Exception)
            {
                // Any exception not caught by an inner block ends up here, including out-of-range
                // reads and a zero modulo.
                ok = false;
            }


            // Callers must check this flag. The properties are not rolled back.
            return ok;
        }

        /// <summary>
        /// Method to read and split the APPHEADERINFO part of the .bin file into its elements and convert it to textual elements, with respect to one specific ProductTypeInfoTableEntry.  
        /// This method is rev-dependend and needs to be adjusted if a new Revision of APPHEADERINFO is NEEDED.
        /// Called by ParseAppInfoHeader.
        /// </summary>
        /// <param name="iActualTableEntryPointer">the (relative / real flash image file position) address of the product type info table entry.</param>
        /// <param name="iPointerLength">length of the pointer used in the header.</param>
        /// <param name="iPointerAlignment">pointer to block alignment.</param>
        /// <param name="bBigEndian">true -> the ProductTypeInfoTableEntry uses Big Endian convention.</param>
        /// <returns>containing the productInfoTableEntry.</returns>
        private clsProductInfoTableEntry getProductTypeInfoTableEntry(int iActualTableEntryPointer, int iPointerLength, int iPointerAlignment, bool bBigEndian)
        {
            // A fresh entry is created for each call, so entries never share state.
            clsProductInfoTableEntry oProductInfoTableEntry = new clsProductInfoTableEntry();

            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
            iActualTableEntryPointer = iActualTableEntryPointer % this.FlashAppHeaderInfoParser.StartAddressModulo;


            // Entry layout: two type bytes, min and max hardware revision bytes, the product-name
            // pointer at +4, a variant count at +4+pointer, then an aligned pointer to the variant
            // bytes.
            int productTypeInfoPointer = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, iActualTableEntryPointer + 2 + 2,
                iPointerAlignment, bBigEndian, false);

            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
            productTypeInfoPointer = (productTypeInfoPointer - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


            // The product type takes 12 bits: the low nibble of the more significant byte and the
            // whole other byte.
            if (bBigEndian)
            {
                // Example, big-endian bytes 0x31 0x05 give ((0x31 & 0x0F) << 8) + 0x05 = 0x105.
                oProductInfoTableEntry.ProductType = (EProductType)(((this.FlashImageData[iActualTableEntryPointer] & 0x0F) << 8) + this.FlashImageData[iActualTableEntryPointer + 1]);
            }
            else
            {
                // Little-endian stores the bytes swapped, so bytes 0x05 0x31 give the same 0x105.
                oProductInfoTableEntry.ProductType = (EProductType)(((this.FlashImageData[iActualTableEntryPointer + 1] & 0x0F) << 8) + this.FlashImageData[iActualTableEntryPointer]);
            }


            // Minimum hardware revision, one byte at +2.
            oProductInfoTableEntry.MinKnownHWRev = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData,
                iActualTableEntryPointer + 2, 1, bBigEndian, false);

            // Maximum hardware revision, one byte at +3.
            oProductInfoTableEntry.MaxKnownHWRev = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData,
                iActualTableEntryPointer + 2 + 1, 1, bBigEndian, false);

            // The product name is read with a 32-byte cap from the translated pointer.
            oProductInfoTableEntry.ProductName = getName(productTypeInfoPointer, 32);

            // Number of variant bytes to read for this entry.
            int numberOfSupportedProductVariants;
            // The count byte sits directly after the name pointer, without alignment.
            int productVariantArrayPointer = iActualTableEntryPointer + 2 + 2 + iPointerLength;
            numberOfSupportedProductVariants = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData,
                productVariantArrayPointer, 1, bBigEndian, false);


            // Filled in storage order.
            List<clsSupportedProductVariants> supportedProductVariants = new List<clsSupportedProductVariants>();

            //now fetch address where the supportedProductVariants are stored 

            int supportedProductVariantsAddressPointer = GarroVik.Communication.Utilities.Tools.getAlignedOffsetForByte(iActualTableEntryPointer + 2 +
                2 + iPointerLength + 1, iPointerAlignment);

            // The parameter is reused from here on to hold the translated address of the variant
            // byte array.
            iActualTableEntryPointer = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(FlashImageData, supportedProductVariantsAddressPointer, iPointerAlignment, bBigEndian, false);

            //calculate Apphdr address in case flash image has been created by FlashCreater with CodingOffset as Start Pos Iro set to non-zero value
            iActualTableEntryPointer = (iActualTableEntryPointer - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;


            // Variants are consecutive single bytes. A count of zero gives an empty list.
            for (int i = 0; i < numberOfSupportedProductVariants; i++)
            {
                // Each byte is read at the array start plus its index.
                int tmpSupportedProductVariantValue = GarroVik.Communication.Utilities.Tools.ConvertByteArray2Int(this.FlashImageData,
                    iActualTableEntryPointer + i, 1, bBigEndian, false);

                // Each variant is tagged with the product type decoded above.
                supportedProductVariants.Add(new clsSupportedProductVariants(oProductInfoTableEntry.ProductType,
                    tmpSupportedProductVariantValue));
            }

            // The variant list is attached to the entry.
            oProductInfoTableEntry.SupportedProductVariants = supportedProductVariants;

            // The caller appends the entry to SupportedProductInfoList.
            return oProductInfoTableEntry;
        }

        #region toString()

        /// <summary>
        /// Method returns a string containing the textual representation of an AppHeader.
        /// </summary>
        /// <returns>the string.</returns>
        public override String ToString()
        {
            // Collects the text. Lines appended before an exception are kept.
            StringBuilder sbMessage = new StringBuilder();
            String message;

            // Any exception in the formatting body is logged as critical, and the text then ends
            // with a fallback line.
            try
            {
                // The header revision comes first.
                sbMessage.AppendLine("AppHeader:\t\t" + this.AppInfoID.ToString());
                sbMessage.AppendLine("Device:\t\t\t" + this.DeviceOrFirmwareName);
                sbMessage.AppendLine("ProductLine:\t\t" + this.ProductLine.ToString());
                sbMessage.AppendLine("FirmwareType:\t\t" + this.FirmwareType.ToString());
                sbMessage.AppendLine("BuildType:\t\t" + this.BuildType.ToString());
                sbMessage.AppendLine("");
                // The version lines use the string forms that the base class exposes.
                sbMessage.AppendLine("AppVersion:\t\t" + this.AppVersion4String);
                sbMessage.AppendLine("ConfigVersion:\t\t" + this.ConfigVersionString);
                sbMessage.AppendLine("FactoryParameterVersion:\t" + this.FactoryParameterVersionString);
                sbMessage.AppendLine("OSType:\t\t\t" + this.OSType.ToString());
                sbMessage.AppendLine("OSVersion:\t\t" + this.OSVersionString);
                sbMessage.AppendLine("DiagVersion:\t\t" + this.DiagVersionString);
                sbMessage.AppendLine("CASType:\t\t" + this.CASType.ToString());
                sbMessage.AppendLine("CASVersion:\t\t" + this.CASVersionString);
                sbMessage.AppendLine("DORTERIOType:\t\t" + this.DORTERIOType.ToString());
                sbMessage.AppendLine("DORTERIOVersion:\t\t" + this.DORTERIOVersionString);
                sbMessage.AppendLine("");
                sbMessage.AppendLine("Build date:\t\t" + this.BuildDateString);
                sbMessage.AppendLine("Build time:\t\t" + this.BuildTimeString);
                sbMessage.AppendLine("");
                sbMessage.AppendLine("Param. Runtime Loc.:\t" + this.ParameterRuntimeLocation.ToString());
                sbMessage.AppendLine("Ext. Oscillator:\t\t" + this.ExternalOscillatorUsed.ToString());
                sbMessage.AppendLine("Default PS incl.:\t\t" + this.DefaultParameterSetIncluded.ToString());
                sbMessage.AppendLine("");
                sbMessage.AppendLine("BOM:\t\t\t" + this.BillOfMaterial.ToString());
                // MCUType, MCUGroup and the motor counts come from the base class and are not set
                // by this parser.
                sbMessage.AppendLine("MCUType:\t\t" + this.MCUType.ToString());
                sbMessage.AppendLine("MCUGroup:\t\t" + this.MCUGroup.ToString());
                sbMessage.AppendLine("MCUModel:\t\t" + this.MCUModel.ToString());
                sbMessage.AppendLine("MCUCoreFrequ.:\t\t" + this.MCUCoreFrequency.ToString());
                sbMessage.AppendLine("");
                sbMessage.AppendLine("MotorChannels:\t\t" + this.NumberMotorChannels.ToString());
                sbMessage.AppendLine("PWMChannels:\t\t" + this.NumberPWMChannels.ToString());
                sbMessage.AppendLine("MFChannels:\t\t" + this.NumberMFChannels.ToString());
                sbMessage.AppendLine("MotorGroups:\t\t" + this.NumberMotorGroups.ToString());
                sbMessage.AppendLine("PWMGroups:\t\t" + this.NumberPWMGroups.ToString());
                sbMessage.AppendLine("MFGroups:\t\t" + this.NumberMFGroups.ToString());
                sbMessage.AppendLine("MemoPositions:\t\t" + this.NumberMemoPositions.ToString());
                sbMessage.AppendLine("");
                sbMessage.AppendLine("MaxNetworkNodes:\t\t" + this.MaxNetworkNodes.ToString());
                sbMessage.AppendLine("MaxNetworkBaudrate:\t" + this.MaxNetworkBaudrate.ToString());
                sbMessage.AppendLine("");

                //show supported products

                sbMessage.AppendLine("Supported Products:");

                // For each product, its name, type and supported hardware revision range are
                // listed.
                foreach (clsProductInfoTableEntry productInfoTable in this.SupportedProductInfoList)
                {

                    // ProductName is read through ToString, so an entry with a null name raises an
                    // exception that the outer catch handles.
                    sbMessage.AppendLine(productInfoTable.ProductName.ToString() + "/" + productInfoTable.ProductType.ToString()
                        + "   Supported HW Rev. " + (productInfoTable.MinKnownHWRev).ToString() + " up to Rev. " + (productInfoTable.MaxKnownHWRev).ToString());

                    // A single variant is printed on the same indent level as the label. Several
                    // variants get a header line and one line each.
                    if (productInfoTable.NumberOfSupportedProductVariants > 0)
                    {
                        if (productInfoTable.NumberOfSupportedProductVariants == 1)
                        {
                            // Uses the first and only variant.
                            sbMessage.AppendLine("\tVariant: " + productInfoTable.SupportedProductVariants[0].ToString());
                        }
                        else
                        {
                            // Header line for a list of variants.
                            sbMessage.AppendLine("\tVariants:");
                            foreach (clsSupportedProductVariants productVariant in productInfoTable.SupportedProductVariants)
                            {
                                // Each variant goes on its own doubly indented line.
                                sbMessage.AppendLine("\t\t" + productVariant.ToString());
                            }
                        }
                    }
                }


                sbMessage.AppendLine("");

                // The version-control type is always printed, even when no details were parsed.
                sbMessage.AppendLine("VCS Type:\t\t" + VCSType.ToString());

                // Only SVN and GIT have detail lines. Other types print just the type.
                switch (VCSType)
                {
                    case EVCSInfoType.SVN:
                        // Prints the revision read during parsing.
                        sbMessage.AppendLine("SVN Revision:\t\t" + SVNInfo.BaseRevision.ToString());
                        sbMessage.AppendLine("SVN URL:\t\t" + SVNInfo.URL.ToString());
                        break;
                    case EVCSInfoType.GIT:
                        try
                        {
                            // Errors while printing GIT details are swallowed, so a missing record
                            // only drops these lines.
                            sbMessage.AppendLine("GIT PrimaryRemote:\t\t" + this.GITInfo.PrimaryRemote.ToString());
                            sbMessage.AppendLine("GIT CurrentBranch:\t\t" + this.GITInfo.CurrentBranch.ToString());
                            // Hash text is built from the stored bytes.
                            String gitHash = "";
                            foreach (byte b in GITInfo.Hash)
                            {
                                // Inserting each byte at the front reverses the stored order, e.g.
                                // bytes AB CD become "CDAB", printed as "cdab".
                                gitHash = gitHash.Insert(0, b.ToString("X2"));
                            }
                            sbMessage.AppendLine("GIT Hash:\t\t" + gitHash.ToLower());
                        }
                        catch (Exception)
                        {
                        }
                        break;
                }

                // The workspace details are printed only when at least one changed file was
                // recorded.
                if (this.ListOfChangedFiles.Count > 0)
                {
                    sbMessage.AppendLine("UserName:\t\t" + this.UserName.ToString());
                    sbMessage.AppendLine("ComputerName:\t\t" + this.ComputerName.ToString());
                    sbMessage.AppendLine("ProjectRoot:\t\t" + this.ProjectRoot.ToString());
                    sbMessage.AppendLine("No. of Changed Files:\t" + this.NumberOfChangedFiles.ToString());
                    // Append without a newline puts the first file name on the same line as this
                    // label.
                    sbMessage.Append("List of Changed Files:");

                    // False until the first file is written, so the first name gets a single tab
                    // after the label and the rest are indented three tabs on their own lines.
                    bool first = false;
                    ListOfChangedFiles.ForEach(delegate (String s)
                    {
                        // Each file name line starts with the marker character.
                        sbMessage.AppendLine((first ? "\t\t\t" : "\t") + "☆\t" + s);
                        first = true;
                    });


                }
                else
                {
                    // Otherwise only the count is shown, which is 0 after an absent or failed
                    // workspace record.
                    sbMessage.AppendLine("No. of Changed Files:\t" + this.NumberOfChangedFiles.ToString());
                }

                // The block section is printed only when blocks were parsed.
                if (FlashBlockOrganization.Count > 0)
                {
                    sbMessage.AppendLine("");
                    sbMessage.AppendLine("Flash Block Organization:");

                    // Each block is printed through its own ToString.
                    this.FlashBlockOrganization.ForEach(delegate (SFlashBlockOrganization o)
                    { sbMessage.AppendLine("Block:\t" + o.ToString()); });
                }

                // The CRC sections are shown only when their IsValid flag is set. An empty default
                // structure stays hidden.
                if (CRCBlockOrganization.IsValid)
                {
                    sbMessage.AppendLine("");
                    sbMessage.AppendLine("CRC Block Organization:");
                    sbMessage.AppendLine(this.CRCBlockOrganization.ToString());
                }

                // The header CRC section follows the same rule, which hides the empty structure
                // set after a parse failure.
                if (CRCHeaderBlockOrganization.IsValid)
                {
                    sbMessage.AppendLine("");
                    sbMessage.AppendLine("Header CRC Block Organization:");
                    sbMessage.AppendLine(this.CRCHeaderBlockOrganization.ToString());
                }
                
                // display info on pointers and alignment
                sbMessage.AppendLine("");
                // The alignment model, limit and pointer model decoded from the packed header byte
                // are printed last.
                sbMessage.AppendLine("Alignment/Pointer:");
                sbMessage.AppendLine("Alignment Model:\t\t" + this.AlignmentModel.ToString());
                sbMessage.AppendLine("Alignment Limit:\t\t" + this.AlignmentLimit.ToString());

                sbMessage.AppendLine("Pointer Model:\t\t" + this.PointerModel.ToString());

            }
            catch (Exception ex)
            {
                // The exception goes to the log at CRITICAL with an empty message.
                this.ShowAndLogDebugMessage("", EDebugLevel.CRITICAL, ex);
                // Marks the text as incomplete after a formatting failure.
                sbMessage.AppendLine("No further info available!");
            }

            // The text is built once and used for both the log and the return value.
            message = sbMessage.ToString();

            // Each call writes the full text to the log at VERBOSE level.
            ShowAndLogDebugMessage(message, EDebugLevel.VERBOSE);  // write header contents to log file
            // The same text is returned to the caller.
            return message;
        }
        #endregion
    }
    #endregion
}
