/*
 * Parses Intel HEX text, from a string or a file, into one or more FlashDataAbstract blocks, then
 * picks a block with a valid app header as FlashData. Each line goes to the two-argument
 * parseHexFileLine, which calls the five-argument overload. That overload validates the record
 * with checkRecordLine, copies data bytes into a block chosen by address, and keeps the address
 * base from extended address records in two static fields. The outer overload then widens the
 * chosen block's first and last address. Both readers clear the static address state and the block
 * array before the first line.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.FlashData;

namespace GarroVik.FlashTool.Parser
{
    // Fields:
    //    CHARS.  VALUE
    //    0…….... Start code, one char, an ASCII colon ' : '.
    //    1..2.... Byte count, two hex digits, number of bytes in the data field.
    //    3..6.... Address, four hex digits, 16-bit address of the beginning of the memory position for the data.
    //    7..8.... Record type, two hex digits,  00 to 05, defines the meaning of the data field.
    //    9..n.... Data, a sequence of n bytes of data, represented by 2n hex digits.
    //    n+1..n+2 Checksum, two hex digits, least significant byte of the two's complement of the sum of the values of all fields except field 0.

    // Example with EOF-Marker
    // :00000001FF

    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)]
    public class IntelHexFileParser : IHexFileParser
    {
        /// <summary>
        /// This limit is compared with the byte count field, so a record holds at most 32 data
        /// bytes; 11 framing characters plus 64 data characters give the 75 of C_IHEX_MAX_REC_LEN.
        /// </summary>
        private const int C_IHEX_MAX_DATA_LEN = 32; //max. no of hex characters in data portion of a hex record(32 x2)
        private const int C_IHEX_MAX_REC_LEN = 75; //max. length of a hex record (incl. ':' prefix)
        /// <summary>
        /// One ':' plus 2 count, 4 address, 2 type and 2 checksum characters makes 11, the length
        /// of a record with no data, such as the EOF record.
        /// </summary>
        private const int C_IHEX_MIN_REC_LEN = 11; //min. length of a hex record (incl. ':' prefix)

        private const int C_IHEX_MAX_OFFSET = 0xFFFF; //max. allowed offset in a hex rec.

        private const int C_IHEX_TYPE_DATA = 0;
        private const int C_IHEX_TYPE_EOF = 1;
        private const int C_IHEX_TYPE_SEGMENT = 2;
        private const int C_IHEX_TYPE_LINADDR = 4;

        private const int C_STARTMARKER_LENGTH = 1;
        private const int C_RECLEN_LENGTH = 2;
        private const int C_OFFSET_LENGTH = 4;
        private const int C_RECTYP_LENGTH = 2;

        private const int C_STARTMARKER = ':';

        /// <summary>
        /// These fields are static, so every instance shares them. intAddress holds the absolute
        /// address of the latest data record, and intSegmentAddress holds the base added to each
        /// record's 16-bit offset. Both readers set them to 0 before the first line.
        /// </summary>
        private static Int32 intAddress;
        private static Int32 intSegmentAddress;

        /// <summary>
        /// This is the block the latest data record went into; the two-argument parseHexFileLine
        /// updates its bounds, and no reader resets it.
        /// </summary>
        private FlashDataAbstract oCurrentFlashDataBlock;
        /// <summary>
        /// This is the backing field of FlashDataBlocks; the record parser grows it with
        /// Array.Resize, which needs the field itself as a ref argument.
        /// </summary>
        private FlashDataAbstract[] oFlashDataBlocks;

        public IAppInfoHeader AppInfoHeader
        {
            // There are no null checks here, so a missing FlashData or header parser throws;
            // ToString catches that.
            get { return FlashData.AppHeaderInfoParser.AppInfoHeader; }
        }

        /// <summary>
        /// After a read that produced blocks, this is replaced by one of the parsed blocks.
        /// </summary>
        public FlashDataAbstract FlashData { get; set; } = new GarroVik.FlashTool.FlashData.FlashData();

        internal FlashDataAbstract[] FlashDataBlocks
        {
            get { return this.oFlashDataBlocks; }
            set { this.oFlashDataBlocks = value; }
        }

        public string FilePath { get; set; }

        /// <summary>
        /// Reads all records from the string, then resolves the blocks. No blocks is incompatible,
        /// one block becomes FlashData, and several are split by app header. bIgnoreAppHeaderCheck
        /// skips parseAppHeader and gives each block an AppInfoHeaderNotImplemented instead.
        /// </summary>
        public ECommunicationError readHexData(string strHexData, bool bIgnoreAppHeaderCheck)
        {
            ECommunicationError oError = ECommunicationError.OK;
            bool bEOF = false;
            // These resets act on the current FlashData, which the block choice below replaces.
            // Setting FlashDataBlocks to null makes the first valid record create a new block
            // array.
            FlashData.FirstStartAddress = int.MaxValue;
            FlashData.LastAddress = 0;
            FlashDataBlocks = null;

            FilePath = "embedded";

            try
            {
                StringReader oSR = new StringReader(strHexData);

                // The address base is cleared so that an extended address record from an earlier
                // read does not shift this image.
                intAddress = 0;
                intSegmentAddress = 0;

                try
                {
                    while (oSR.Peek() >= 0)
                    {
                        oError = parseHexFileLine(oSR.ReadLine(), ref bEOF);

                        // The loop stops at the EOF record, so any later lines are not read. It
                        // also stops at the first failing line, whose error is returned.
                        if (oError != ECommunicationError.OK || bEOF) break;
                    }
                }
                catch (System.Exception)
                {
                    oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }

                oSR.Close();
            }
            catch (System.Exception)
            {
                oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
            }

            if (oError == ECommunicationError.OK)
            {
                // Check App header
                if (FlashDataBlocks == null)
                {
                    oError = ECommunicationError.FLASHIMAGE_INCOMPATIBLE_ERROR;
                }
                else if (FlashDataBlocks.Length > 1)
                {
                    // The first block whose header parses becomes FlashData. Every other block
                    // goes to AdditionalDataBlocks, whether its header failed or it came after the
                    // main one. For blocks A (header fails), B (ok) and C (ok), B is the main
                    // block and A and C are additional.
                    List<FlashDataAbstract> additionalBlocks = new List<FlashDataAbstract>();
                    bool bFoundMainBlock = false;

                    foreach (var FlashdataBlock in FlashDataBlocks)
                    {
                        if (!bIgnoreAppHeaderCheck)
                        {
                            // When the check is skipped, oError is not reassigned in this loop and
                            // stays OK, so the first block becomes the main one.
                            oError = FlashdataBlock.parseAppHeader();
                        }
                        else
                        {
                            FlashdataBlock.AppHeaderInfoParser.AppInfoHeader =
                                new AppInfoHeaderNotImplemented();
                        }

                        if (oError == ECommunicationError.OK && bFoundMainBlock == false)
                        {
                            FlashData = FlashdataBlock;
                            bFoundMainBlock = true;
                        }
                        else
                        {
                            additionalBlocks.Add(FlashdataBlock);
                        }
                    }

                    if (bFoundMainBlock)
                    {
                        // A header failure on a later additional block would otherwise be
                        // returned, so OK is restored once a main block exists.
                        oError = ECommunicationError.OK;
                        FlashData.AdditionalDataBlocks = additionalBlocks;
                    }
                    else
                    {
                        oError = ECommunicationError.FLASHIMAGE_INCOMPATIBLE_ERROR;
                    }
                }
                else if (FlashDataBlocks.Length == 1)
                {
                    FlashData = FlashDataBlocks[0];
                    if (!bIgnoreAppHeaderCheck)
                    {
                        // With a single block its header result is returned unchanged, so a
                        // failing header fails the read even though FlashData is already set.
                        oError = FlashData.parseAppHeader();
                    }
                    else
                    {
                        FlashData.AppHeaderInfoParser.AppInfoHeader = new AppInfoHeaderNotImplemented();
                    }
                }
                else
                {
                    oError = ECommunicationError.FLASHIMAGE_INCOMPATIBLE_ERROR;
                }
            }

            return (oError);
        }

        public ECommunicationError readHexData(string strHexData)
        {
            return readHexData(strHexData, false);
        }

        public ECommunicationError readHexFile(string strPath, bool bIgnoreAppHeaderCheck)
        {
            ECommunicationError oError = ECommunicationError.OK;
            bool bEOF = false;

            // check Filepath
            string strPathFull = "";
            try
            {
                strPathFull = Path.GetFullPath(strPath);
            }
            catch (System.Exception)
            {
                return (ECommunicationError.FLASHIMAGE_READ_ERROR);
            }

            // This runs the same record loop as readHexData over a read-only FileStream. A missing
            // file gives FLASHIMAGE_READ_ERROR, and oError is then not OK, so the block handling
            // below is skipped.
            if (File.Exists(strPathFull))
            {
                this.FilePath = strPathFull;

                this.FlashData.FirstStartAddress = int.MaxValue;
                this.FlashData.LastAddress = 0;
                this.FlashDataBlocks = null;

                try
                {
                    var fl = new FileInfo(strPathFull);
                    FileStream oFS = new FileStream(strPathFull, FileMode.Open, FileAccess.Read);

                    StreamReader oSR = new StreamReader(oFS);

                    intAddress = 0;
                    intSegmentAddress = 0;

                    try
                    {
                        while (!oSR.EndOfStream)
                        {
                            oError = parseHexFileLine(oSR.ReadLine(), ref bEOF);

                            if (oError != ECommunicationError.OK || bEOF) break;
                        }
                    }
                    catch (System.Exception)
                    {
                        oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                    }

                    oSR.Close();
                    oFS.Close();
                }
                catch (System.Exception)
                {
                    oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }
            }
            else oError = ECommunicationError.FLASHIMAGE_READ_ERROR;

            // Array handling
            if (oError == ECommunicationError.OK)
            {
                // Blocks are resolved as in readHexData: none is incompatible, one is taken
                // directly, and several go through the header-based choice.
                if (FlashDataBlocks == null)
                {
                    oError = ECommunicationError.FLASHIMAGE_INCOMPATIBLE_ERROR;
                }
                else if (FlashDataBlocks.Length > 1)
                {
                    List<FlashDataAbstract> additionalBlocks = new List<FlashDataAbstract>();
                    bool bFoundMainBlock = false;

                    foreach (var FlashdataBlock in FlashDataBlocks)
                    {
                        if (!bIgnoreAppHeaderCheck)
                        {
                            oError = FlashdataBlock.parseAppHeader();
                        }
                        else
                        {
                            FlashdataBlock.AppHeaderInfoParser.AppInfoHeader =
                                new AppInfoHeaderNotImplemented();
                        }

                        if (oError == ECommunicationError.OK && bFoundMainBlock == false)
                        {
                            FlashData = FlashdataBlock;
                            bFoundMainBlock = true;
                        }
                        else
                        {
                            additionalBlocks.Add(FlashdataBlock);
                        }
                    }

                    if (bFoundMainBlock)
                    {
                        oError = ECommunicationError.OK;
                        FlashData.AdditionalDataBlocks = additionalBlocks;
                    }
                    else
                    {
                        oError = ECommunicationError.FLASHIMAGE_INCOMPATIBLE_ERROR;
                    }
                }
                else if (FlashDataBlocks.Length == 1)
                {
                    FlashData = FlashDataBlocks[0];
                    if (!bIgnoreAppHeaderCheck)
                    {
                        oError = FlashData.parseAppHeader();
                    }
                    else
                    {
                        FlashData.AppHeaderInfoParser.AppInfoHeader = new AppInfoHeaderNotImplemented();
                    }
                }
                else
                {
                    oError = ECommunicationError.FLASHIMAGE_INCOMPATIBLE_ERROR;
                }
            }

            return (oError);
        }

        public ECommunicationError readHexFile(string strPath)
        {
            return (readHexFile(strPath, false));
        }

        private ECommunicationError parseHexFileLine(string strHexRecordLine, ref bool bEOF)
        {
            ECommunicationError oError = ECommunicationError.OK;

            int intByteCount = 0;
            enRecordType intRecordType = enRecordType.DATA_RECORD;

            // The inner overload sets oCurrentFlashDataBlock through the ref argument, which here
            // is this instance's field.
            oError = parseHexFileLine(strHexRecordLine, ref bEOF, ref intByteCount, ref intRecordType,
                ref oCurrentFlashDataBlock);

            //Statistik mitführen
            if (oCurrentFlashDataBlock != null)
            {
                if (oError == ECommunicationError.OK)
                {
                    // The EOF record returns before the bounds update, so it never changes them.
                    if (bEOF) return oError;

                    // Only data records can lower FirstStartAddress. For other records, intAddress
                    // still holds the latest data record's address and intByteCount is 0.
                    if (intAddress < oCurrentFlashDataBlock.FirstStartAddress && intRecordType == enRecordType.DATA_RECORD)
                    {
                        oCurrentFlashDataBlock.FirstStartAddress = intAddress;
                    }
                    // This is the address of the record's last byte: a 16-byte data record at
                    // 0x1000 gives 0x1000 + 16 - 1 = 0x100F.
                    if ((intAddress + intByteCount - 1) > oCurrentFlashDataBlock.LastAddress)
                    {
                        oCurrentFlashDataBlock.LastAddress = intAddress + intByteCount - 1;
                    }
                }
                else return oError;
            }
            else
            {
                oError = ECommunicationError.FLASHIMAGE_GENERAL_ERROR;
            }

            return (oError);
        }

        /// <summary>
        /// Validates one record and applies it. Data records go into a block chosen by address,
        /// extended address records set the base for later records, and the EOF record sets bEOF.
        /// </summary>
        private ECommunicationError parseHexFileLine(string strRecordLine, ref bool bEOF, ref int intByteCount,
            ref enRecordType intRecordType, ref GarroVik.FlashTool.FlashData.FlashDataAbstract oCurrentFlashDataBlock)
        {
            //parse records of a hexfile

            ECommunicationError oError = ECommunicationError.OK;

            int intRECLEN = 0;
            int intOffset = 0;
            enRecordType intRECTYP = enRecordType.DATA_RECORD; //Message type
            int intChecksum = 0;
            byte[] btarData = null;
            int intAddressMapping = 0;

            // The outputs are reset first, so a record that is not a data record reports 0 bytes,
            // and bEOF stays false unless this is the EOF record.
            bEOF = false;
            intByteCount = 0;

            oError = checkRecordLine(strRecordLine, ref intRECLEN, ref intOffset, ref intRECTYP, ref btarData,
                ref intChecksum);

            if (oError == ECommunicationError.OK)
            {
                // The first valid record of a read, of any type, creates the first block, so a
                // file with only an EOF record still yields one block.
                if (this.FlashDataBlocks == null || this.FlashDataBlocks.Length == 0)
                {
                    oCurrentFlashDataBlock = new GarroVik.FlashTool.FlashData.FlashData();
                    FlashDataBlocks = new GarroVik.FlashTool.FlashData.FlashDataAbstract[1];
                    FlashDataBlocks[0] = oCurrentFlashDataBlock;
                }

                intRecordType = intRECTYP;

                switch (intRECTYP)
                {
                    case enRecordType.DATA_RECORD:

                        // The absolute address is the base from the latest extended record plus
                        // the 16-bit offset; base 0x10000 and offset 0x0200 give 0x10200.
                        intAddress = intSegmentAddress + intOffset;

                        if (this.FlashDataBlocks == null || this.FlashDataBlocks.Length == 0)
                        {
                            oCurrentFlashDataBlock = new GarroVik.FlashTool.FlashData.FlashData();

                            FlashDataBlocks = new GarroVik.FlashTool.FlashData.FlashDataAbstract[1];
                            FlashDataBlocks[0] = oCurrentFlashDataBlock;
                        }
                        else
                        {
                            bool bFoundMatchingBlock = false;

                            // The loop does not break, so when several blocks match (an empty
                            // block, or one whose range holds the address), the last one in array
                            // order is used.
                            foreach (var oFDA in FlashDataBlocks)
                            {
                                if (oFDA.Empty || (
                                        intAddress >= oFDA.BlockStartAddress && intAddress <= oFDA.BlockEndAddress))
                                {
                                    oCurrentFlashDataBlock = oFDA;
                                    bFoundMatchingBlock = true;
                                }
                            }

                            // When no block matches, a new one is appended, and the array grows by
                            // one element.
                            if (!bFoundMatchingBlock || oCurrentFlashDataBlock == null)
                            {
                                oCurrentFlashDataBlock = new GarroVik.FlashTool.FlashData.FlashData();
                                Array.Resize(ref oFlashDataBlocks, oFlashDataBlocks.Length + 1);
                                FlashDataBlocks[this.oFlashDataBlocks.Length - 1] = oCurrentFlashDataBlock;
                            }
                        }

                        // The address is taken modulo 0x80000 to index FlashImageData, so 0x81000
                        // maps to 0x1000. Data running past the end of that array makes Array.Copy
                        // throw, which the reader reports as FLASHIMAGE_PARSING_ERROR.
                        intAddressMapping = intAddress % 0x80000;

                        Array.Copy(btarData, 0, oCurrentFlashDataBlock.FlashImageData, intAddressMapping, btarData.Length);

                        // Once Empty is cleared, a later record only picks this block when its
                        // address lies inside the block's range.
                        if (oCurrentFlashDataBlock.Empty)
                            oCurrentFlashDataBlock.Empty = false;

                        intByteCount = btarData.Length;

                        break;

                    case enRecordType.EOF_RECORD:

                        bEOF = true;

                        break;

                    case enRecordType.EXTENDED_SEGMENT_ADDRESS_RECORD:

                        // The value converted from the record's data bytes is multiplied by 16, so
                        // 0x1000 gives a base of 0x10000 for the data records that follow.
                        intSegmentAddress = Tools.ConvertByteArray2Int(btarData, 0, btarData.Length, true, false) * 16;

                        break;

                    case enRecordType.EXTENDED_LINEAR_ADDRESS_RECORD:

                        // The value is multiplied by 65536: 0x0008 gives 0x80000 as the base until
                        // the next extended address record.
                        intSegmentAddress = Tools.ConvertByteArray2Int(btarData, 0, btarData.Length, true, false) * 64 * 1024;

                        break;

                    // Start segment and start linear address records (types 3 and 5) pass
                    // checkRecordLine but change nothing here.
                    default:

                        //nop
                        break;
                }
            }

            return (oError);
        }

        /// <summary>
        /// Checks length, the ':' prefix, byte count, offset, record type and checksum in that
        /// order, each only if every earlier check passed, then decodes the data bytes. The first
        /// failure decides the returned error.
        /// </summary>
        private ECommunicationError checkRecordLine(string strRecordLine, ref Int32 intRECLEN, ref Int32 intOffset,
            ref enRecordType intRECTYP, ref Byte[] btarData, ref Int32 intChecksum)
        {
            ECommunicationError oError = ECommunicationError.OK;

            //validate recordline for length check
            int intRecLen = strRecordLine.Length;

            // A record is ':' followed by pairs of hex digits, so its length must be odd and
            // between 11 and 75. Empty lines and lines with one extra character fail here.
            if (intRecLen < C_IHEX_MIN_REC_LEN)
            {
                oError = ECommunicationError.RECORDLINE_LENGTH_ERROR;
            }
            else if (intRecLen > C_IHEX_MAX_REC_LEN)
            {
                oError = ECommunicationError.RECORDLINE_LENGTH_ERROR;
            }
            else if ((intRecLen % 2) != 1)
            {
                //even no of chars, not allowed!
                oError = ECommunicationError.RECORDLINE_LENGTH_ERROR;
            }

            if (oError == ECommunicationError.OK)
            {
                //check if first char is startmarker ':'
                if (!strRecordLine.StartsWith(":"))
                {
                    oError = ECommunicationError.RECORDLINE_PREFIX_ERROR;
                }
            }

            if (oError == ECommunicationError.OK)
            {
                //check if 2-digit hex contains valid length info
                intRECLEN =
                    Int32.Parse(strRecordLine.Substring(1, 2), System.Globalization.NumberStyles.HexNumber);

                intOffset =
                    Int32.Parse(strRecordLine.Substring(3, 4), System.Globalization.NumberStyles.HexNumber);

                if (intRECLEN > C_IHEX_MAX_DATA_LEN)
                {
                    oError = ECommunicationError.RECORDLINE_LENGTH_ERROR;
                }

                if (intOffset > C_IHEX_MAX_OFFSET)
                {
                    oError = ECommunicationError.RECORDLINE_OFFSET_ERROR;
                }
            }

            if (oError == ECommunicationError.OK)
            {
                // Any two-digit value parses here, so the switch below is what rejects types above
                // 5.
                intRECTYP = (enRecordType)Int32.Parse(strRecordLine.Substring(7, 2),
                    System.Globalization.NumberStyles.HexNumber);

                //check if recordtype is a valid hex-number
                switch (intRECTYP)
                {
                    case enRecordType.DATA_RECORD:
                    case enRecordType.EOF_RECORD:
                    case enRecordType.EXTENDED_SEGMENT_ADDRESS_RECORD:
                    case enRecordType.START_SEGMENT_ADDRESS_RECORD:
                    case enRecordType.EXTENDED_LINEAR_ADDRESS_RECORD:
                    case enRecordType.START_LINEAR_ADDRESS_RECORD:
                        break;

                    default:

                        oError = ECommunicationError.RECORDLINE_UNKNOWN_RECTYPE_ERROR;

                        break;
                }
            }

            if (oError == ECommunicationError.OK)
            {
                //calculate and check checksum
                intChecksum = 0;

                // Every byte after ':', the checksum included, is added modulo 256, and a valid
                // record sums to 0. For :00000001FF, 00+00+00+01+FF = 0x100, which is 0 modulo
                // 256.
                for (int intIndex = 1; intIndex < intRecLen; intIndex += 2)
                {
                    intChecksum = (intChecksum + Int32.Parse(
                                       strRecordLine.Substring(intIndex, 2),
                                       System.Globalization.NumberStyles.HexNumber)) %
                                  0x100;
                }

                if (intChecksum != 0)
                {
                    oError = ECommunicationError.RECORDLINE_CHECKSUM_ERROR;
                }
            }

            if (oError == ECommunicationError.OK)
            {
                btarData = new Byte[intRECLEN];

                // Data starts at character 9 (1+2+4+2). A byte count larger than the characters
                // present makes Substring throw, which the reader reports as
                // FLASHIMAGE_PARSING_ERROR.
                int intStart = C_STARTMARKER_LENGTH + C_RECLEN_LENGTH + C_OFFSET_LENGTH + C_RECTYP_LENGTH;

                for (int intIndex = 0; intIndex < intRECLEN; intIndex++)
                {
                    btarData[intIndex] = Byte.Parse(strRecordLine.Substring(intStart + (intIndex * 2), 2),
                        System.Globalization.NumberStyles.HexNumber);
                }
            }

            return (oError);
        }

        /// <summary>
        /// Bitwise CRC-16 with polynomial 0x1021, most significant bit first, starting from
        /// iInitChecksum with no final XOR. Each byte is moved into the high half, and each of its
        /// eight bits is compared with the top bit of the running value to decide whether the
        /// polynomial is applied. Example: the single byte 0x01 from 0 gives 0x1021.
        /// </summary>
        private static int CalculateChecksumCRC16CCITT(byte[] aData, int iOffset, int iLength, int iInitChecksum = 0)
        {
            UInt32 chksm = (UInt32)iInitChecksum;
            UInt32 data;

            for (Int32 j = 0; j < iLength; j++)
            {
                data = (UInt32)((aData[iOffset + j] << 8) & 0xFF00);
                for (Int32 i = 0; i < 8; i++)
                {
                    // if it shifts out a one
                    if (((chksm ^ data) & 0x8000) == 0x8000)
                    {
                        chksm = (chksm << 1) & 0xFFFF;
                        chksm = chksm ^ 0x1021;
                    }
                    // if it shifts out a zero
                    else
                    {
                        chksm = (chksm << 1) & 0xFFFF;
                    }

                    // move over one bit each time
                    data = (data << 1) & 0xFFFF;
                }
            }

            return (int)(chksm & 0xFFFF);
        }

        public EDeviceClasses getSupportedDeviceClasses()
        {
            EDeviceClasses eResult = EDeviceClasses.None;

            if (FlashData != null)
            {
                // Each product entry ORs in the DeviceClass of every device in
                // ControlBox.SupportedDevices whose product type matches, compared as ints; an
                // empty list gives None.
                foreach (GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract.clsProductInfoTableEntry oPITE in
                         FlashData.AppHeaderInfoParser.AppInfoHeader.SupportedProductInfoList)
                {
                    ControlBox.SupportedDevices.ForEach(o =>
                    {
                        if ((int)oPITE.ProductType == (int)o.InternalProductType) eResult = eResult | o.DeviceClass;
                    });
                }
            }

            return (eResult);
        }

        public SolleDex.EFlashImageType getAvailableFlashImageTypes()
        {
            return SolleDex.EFlashImageType.Unknown;
        }

        public override string ToString()
        {
            string strResult = "";

            try
            {
                strResult = strResult + "File Type:\tIntel Hex Image file" + "\r\n\r\n";

                strResult = strResult + "File:\t" + FilePath + "\r\n\r\n";

                // A missing header throws in the AppInfoHeader getter or here; the catch then
                // appends a second File line and a fixed note.
                strResult = strResult + AppInfoHeader.ToString();
            }
            catch (Exception)
            {
                strResult = strResult + "File:\t\t" + FilePath + "\r\n\r\n";

                strResult = strResult + "No further info available!";
            }

            return (strResult);
        }

        /// <summary>
        /// The values equal the two-digit record type field, so the cast in checkRecordLine maps
        /// the field directly to a member.
        /// </summary>
        private enum enRecordType
        {
            DATA_RECORD = 0,
            EOF_RECORD = 1,
            EXTENDED_SEGMENT_ADDRESS_RECORD = 2,
            START_SEGMENT_ADDRESS_RECORD = 3,
            EXTENDED_LINEAR_ADDRESS_RECORD = 4,
            START_LINEAR_ADDRESS_RECORD = 5,
        };
    }
}
