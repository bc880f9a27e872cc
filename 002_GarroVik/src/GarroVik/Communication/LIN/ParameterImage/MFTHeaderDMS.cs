/*
 * Builds and parses the 28-byte MFT header at the start of an EEPROM image. BuildMFT appends each
 * field as a small byte array to a list in a fixed order, computes a CRC16 over the first 26
 * bytes, then appends that CRC and concatenates the list, so the order of the Add calls alone
 * fixes every offset. ParseMFTElements reads the fields back from hard-coded offsets through one
 * private parser per field. Each parser checks bounds with CheckByteLimits first and returns -1,
 * zero or a default value instead of throwing when the image is too short. Multi-byte values go
 * through BitConverter, which puts the low byte first on little-endian hosts.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class MFTHeaderDMS
    {
        #region Constants ------------------------------------------------------

        public const Boolean C_USE_FIXED_EEPROM_IMAGE_SIZE = true;          

        /// <summary>
        /// Version der MetaDataHeaderStruktur
        /// </summary>
        internal const Byte C_IMAGE_STRUCTURE_VERSION = 0x00;

        public const Int32 C_MAGICNUMBER_BYTES = 2;
        public const Int32 C_POINTER_BYTES = 2;

        // Bytelength einzelnen Elemente
        // Case DMS 04/2022: Angleich an das neue MFT der LIN-mAG-WFT2IO bit by bit
        internal const Int32 C_POINTER_TO_MFT_OFFSET_BYTES = 1;
        internal const Int32 C_IMAGEVERSION_BYTES = 1;
        internal const Int32 C_IMAGETYPE_ALIGNMENTMODEL_BYTES = 1;
        internal const Int32 C_ALIGNMENTLIMIT_BYTES = 1;
        internal const Int32 C_FIRMWAREIDENTITY_BYTES = 4;
        internal const Int32 C_CONFIG_MAJOR_VERSION_BYTES = 1;
        internal const Int32 C_CONFIG_MINOR_VERSION_BYTES = 1;
        internal const Int32 C_CONFIG_BUILD_VERSION_BYTES = 1;
        /// <summary>
        /// ParseConfigVersion uses this 3-byte span to check bounds once for major, minor and build
        /// at offsets 12 to 14.
        /// </summary>
        internal const Int32 C_CONFIGVERSION_BYTES = 3;                     // bis Case DMS 04/2022 separate Major-, Minor-, Buildnr.

        internal const Int32 C_CONFIGVERSION_APPLICABLE_BYTES = 1;


        internal const Int32 C_CONFIG_BUILD_BYTES = 1;
        internal const Int32 C_RESERVED_MFT_BYTES = 1;
        internal const Int32 C_PASSWORD_BYTES = 2;
        internal const Int32 C_CUSTOMERID_BRANDING_BYTES = 2;               // Case DMS 04/2022: Branding von 1 Byte auf 2 Byte geändert

        public const Int32 C_OVERALLCRC_BYTES = 2;
        public const Int32 C_MFTCRC_BYTES = 2;
            

        /// <summary>
        /// Written as a single byte at offset 2 of the header and reported by the parser as the MFT
        /// CRC position; it equals the 26 header bytes that come before the CRC.
        /// </summary>
        private const Byte C_HEADERCRCOFFSET = 26;                      // MFT CRC ab Case DMS 04/2022 in den letzten 2 bytes

        /// <summary>
        /// 26 header bytes plus the 2-byte MFT CRC; BuildMFT reaches this length only when
        /// FirmwareIdentity.ToByteArray yields exactly four bytes.
        /// </summary>
        public const Int32 C_MFT_LENGTH = 28;                           // Länge des 04/2022 definierten MFTs

        #endregion

        #region Public Interface -----------------------------------------------

        /// <summary>
        /// Returns the header bytes and, through iMFTCRC, the CRC16 computed over everything
        /// appended before the CRC. Fields wider than their slot are truncated to their low bytes,
        /// so a ConfigVersion.Major of 300 is stored as 44. A Version built from only two
        /// components has Build -1, which is stored as 0xFF.
        /// </summary>
        public static Byte[] BuildMFT(HardwareInfo oHardwareInfo, SEEPROMImageBuildElements oElements, out Int32 iMFTCRC)
        {
            List<Byte[]> lstMetaDataHeader = new List<Byte[]>();

            //  Magic Number (2)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray((Int32)oHardwareInfo.MagicNumber, C_MAGICNUMBER_BYTES));

            //  Case DMS 04/2022: MFT CRC erst ganz am Ende                                                         (26-27)
            lstMetaDataHeader.Add(new Byte[] { MFTHeaderDMS.C_HEADERCRCOFFSET });

            //  reserved MFT (1)                                                                                    (03)
            lstMetaDataHeader.Add(new Byte[1]);                                      // leere 1 Byte für Ausrichtung an das MFT Case ABS

            //  ImageType, AlignmentModel Packed Together (1)                                                       (04)
            lstMetaDataHeader.Add(new Byte[] { (Byte)(((byte)oElements.ImageType & 0x0F) + (((byte)oHardwareInfo.AlignmentModel & 0x0F) << 4)) });

            //  AlignmentLimit (1)                                                                                  (05)
            lstMetaDataHeader.Add(new Byte[1]);                                 // leere 1 Byte für Ausrichtung

            //  PointerToOverallCRC (2)                                                                             (06-07)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.PointerToOverAllCRC, MFTHeaderDMS.C_POINTER_BYTES));

            //  FirmwareIdentity (4)                                                                                (08-11) 
            lstMetaDataHeader.Add(oHardwareInfo.FirmwareIdentity.ToByteArray());

            //  ConfigVersion.Major (1)                                                                             (12)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.ConfigVersion.Major, C_CONFIG_MAJOR_VERSION_BYTES));
            //  ConfigVersion.Minor (1)                                                                             (13)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.ConfigVersion.Minor, C_CONFIG_MINOR_VERSION_BYTES));
            //  ConfigVersion.Build (1)                                                                             (14)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.ConfigVersion.Build, C_CONFIG_BUILD_VERSION_BYTES));

            //  ConfigVersionApplicable (1)                                                                         (15)
            lstMetaDataHeader.Add(new Byte[] { 0x01 });

            //  Config Build No (1)                                                                                 (16)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.ConfigBuild, MFTHeaderDMS.C_CONFIG_BUILD_BYTES));

            //  reserved (1)                                                                                        (17)
            lstMetaDataHeader.Add(new Byte[1]);                                 // leere 1 Byte

            //  Password (2)                                                                                        (18-19)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.Password, MFTHeaderDMS.C_PASSWORD_BYTES));

            //  Branding (2)                                                                                        (20-21)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.Branding, MFTHeaderDMS.C_CUSTOMERID_BRANDING_BYTES));

            //  Pointer to Payload Data (2)                                                                         (22-23)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.PointerToPayloadDataStart, C_POINTER_BYTES));

            //  Pointer to Metadata (2)                                                                             (24-25)
            lstMetaDataHeader.Add(ConvertInteger2ByteArray(oElements.PointerToMetadataStart, C_POINTER_BYTES));

            // Calculate CRC for MFT
            iMFTCRC = ControlBoxXCP.CalculateCRC16CCITT1021(lstMetaDataHeader);

            // The CRC is stored low byte first, so a CRC of 0xA1B2 becomes the bytes B2 A1 at
            // offsets 26 and 27.
            Byte[] Bytes = BitConverter.GetBytes(iMFTCRC);
            Byte[] iSwapedMFTCRC = GetLastTwoBytesFromInt(iMFTCRC);

            //  MFT Header CRC (2)                                                                                    (26-27)
            lstMetaDataHeader.Add(new Byte[] { Bytes[0], Bytes[1] });

            // Concatenates the arrays in the order they were added, giving the byte offsets noted
            // on each field above.
            return ConvertListOfByteArraysToByteArray(lstMetaDataHeader);
        }

        /// <summary>
        /// Fills the parsed structure from fixed header offsets. The MFT CRC itself is not read;
        /// only its fixed offset is reported.
        /// </summary>
        public static SEEPROMImageParsedElements ParseMFTElements(Byte[] oEEPROMImage)
        {
            SEEPROMImageParsedElements oParsedMetaDataHeaderElements = new SEEPROMImageParsedElements();

            oParsedMetaDataHeaderElements.PointerToMftCRC = MFTHeaderDMS.C_HEADERCRCOFFSET;                               // Offset MFTCRC Adresse
            // If the image is shorter than 8 bytes this is -1, ParseOverallCRC then fails its
            // bounds check and also returns -1, and the size becomes 1.
            oParsedMetaDataHeaderElements.PointerToOverAllCRC = ParsePointerToOverallCRC(oEEPROMImage);                       // Offset OverallCRC Adresse
            oParsedMetaDataHeaderElements.OverallCrc = ParseOverallCRC(oEEPROMImage, oParsedMetaDataHeaderElements.PointerToOverAllCRC); // OverallCRC
            // The overall CRC is taken to be the last two bytes of the image, so a pointer of
            // 0x0100 (256) gives an image size of 258.
            oParsedMetaDataHeaderElements.EpromImageSize = oParsedMetaDataHeaderElements.PointerToOverAllCRC + MFTHeaderDMS.C_OVERALLCRC_BYTES; // Length Image
            oParsedMetaDataHeaderElements.ImageVersion = ParseImageVersion(oEEPROMImage);
            oParsedMetaDataHeaderElements.ImageType = ParseImageType(oEEPROMImage);
            oParsedMetaDataHeaderElements.AlignmentModel = ParseAlignmentModel(oEEPROMImage);
            oParsedMetaDataHeaderElements.AlignmentLimit = ParseAlignementLimit(oEEPROMImage);
            oParsedMetaDataHeaderElements.FirmwareIdentity = ParseFirmwareIdentity(oEEPROMImage); // ProductLine+FirmwareType+ProductType+ProductVariant
            oParsedMetaDataHeaderElements.ConfigVersion = ParseConfigVersion(oEEPROMImage);
            oParsedMetaDataHeaderElements.ConfigVersionApplicable = ParseConfigVersionApplicable(oEEPROMImage);
            oParsedMetaDataHeaderElements.ConfigBuild = ParseConfigBuildNr(oEEPROMImage);
            oParsedMetaDataHeaderElements.Password = ParsePassword(oEEPROMImage);
            oParsedMetaDataHeaderElements.Branding = ParseBrandingCustomerID(oEEPROMImage);
            oParsedMetaDataHeaderElements.PointerToPayloadDataStart = ParsePointerToPayload(oEEPROMImage);
            oParsedMetaDataHeaderElements.PointerToMetadataStart = ParsePointerToMetadata(oEEPROMImage);

            return oParsedMetaDataHeaderElements;
        }

        /// <summary>
        /// Reads the 2-byte pointer at offsets 6 and 7, which BuildMFT fills from
        /// PointerToOverAllCRC; for example, bytes 00 01 give 256.
        /// </summary>
        private static Int32 ParsePointerToOverallCRC(Byte[] oEEPROMImage)
        {
            Int32 iRet = 0;
            Int32 iOffset = 6;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_POINTER_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_POINTER_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }

        /// <summary>
        /// Reads the two bytes at the given pointer, low byte first. A negative pointer or one
        /// closer than two bytes to the end yields -1.
        /// </summary>
        private static Int32 ParseOverallCRC(Byte[] oEEPROMImage, Int32 iPointerToOverAllCRC)
        {
            Int32 iRet = 0;
            if (CheckByteLimits(oEEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }


        /// <summary>
        /// Reads the single byte at offset 3, the byte BuildMFT writes as zero.
        /// </summary>
        private static Int32 ParseImageVersion(Byte[] oEEPROMImage)
        {
            Int32 iRet = 0;
            Int32 iOffset = 3;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_IMAGEVERSION_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_IMAGEVERSION_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }

        /// <summary>
        /// Offset 4 packs two values: the image type in the low nibble and the alignment model in
        /// the high nibble, so 0x12 gives image type 2 here and alignment model 1 in
        /// ParseAlignmentModel. The result falls back to GLOBAL when the image is too short.
        /// </summary>
        private static HardwareInfo.EFWParameterGroupType ParseImageType(Byte[] oEEPROMImage)
        {
            HardwareInfo.EFWParameterGroupType oRet = HardwareInfo.EFWParameterGroupType.GLOBAL;
            Int32 iOffset = 4;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_IMAGETYPE_ALIGNMENTMODEL_BYTES))
            {
                // first four bits aka low nibble
                oRet = (HardwareInfo.EFWParameterGroupType)(ConvertByteArray2Int32(oEEPROMImage, iOffset, C_IMAGETYPE_ALIGNMENTMODEL_BYTES) & 0x0F);
            }
            else
            {
                oRet = HardwareInfo.EFWParameterGroupType.GLOBAL;
            }
            return oRet;
        }

        /// <summary>
        /// Takes the high nibble of offset 4 and falls back to LINEAR when the image is too short.
        /// </summary>
        private static HardwareInfo.EAlignmentModel ParseAlignmentModel(Byte[] oEEPROMImage)
        {
            HardwareInfo.EAlignmentModel oRet;
            Int32 iOffset = 4;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_IMAGETYPE_ALIGNMENTMODEL_BYTES))
            {
                // last 4 bits are aka high nib
                oRet = (HardwareInfo.EAlignmentModel)((ConvertByteArray2Int32(oEEPROMImage, iOffset, C_IMAGETYPE_ALIGNMENTMODEL_BYTES) & 0xF0) >> 4);
            }
            else
            {
                oRet = HardwareInfo.EAlignmentModel.LINEAR;
            }
            return oRet;
        }

        /// <summary>
        /// Reads offset 5 with a length of 1, which BuildMFT writes as a zero byte.
        /// </summary>
        private static Int32 ParseAlignementLimit(Byte[] oEEPROMImage)
        {
            Int32 iRet = 0;
            Int32 iOffset = 5;      // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_CONFIGVERSION_APPLICABLE_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_CONFIGVERSION_APPLICABLE_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }


        /// <summary>
        /// Passes the raw four bytes at offsets 8 to 11 to the SFirmwareIdentity constructor in
        /// image order, with no integer conversion. A too-short image gives a default
        /// SFirmwareIdentity.
        /// </summary>
        private static SFirmwareIdentity ParseFirmwareIdentity(Byte[] oEEPROMImage)
        {
            SFirmwareIdentity oRet;
            Int32 iOffset = 8;            // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_FIRMWAREIDENTITY_BYTES))
            {
                oRet = new SFirmwareIdentity(oEEPROMImage.Skip(iOffset).Take(C_FIRMWAREIDENTITY_BYTES).ToArray());
            }
            else
            {
                oRet = new SFirmwareIdentity();
            }
            return oRet;
        }

        /// <summary>
        /// Reads the same four bytes as ParseFirmwareIdentity, but as one Int32 with the low byte
        /// first, or -1 when out of range.
        /// </summary>
        private static Int32 ParseProductVariantProductTypeFirmwareTypeProductLine(Byte[] oEEPROMImage)
        {
            Int32 iRet = 0;
            Int32 iOffset = 8;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_FIRMWAREIDENTITY_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_FIRMWAREIDENTITY_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }

        private static Version ParseConfigVersion(Byte[] oEEPROMImage)
        {
            Version oRet;
            Int32 iOffset = 12;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_CONFIGVERSION_BYTES))
            {
                Int32 major = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_CONFIG_MAJOR_VERSION_BYTES);
                Int32 minor = ConvertByteArray2Int32(oEEPROMImage, iOffset + C_CONFIG_MAJOR_VERSION_BYTES, C_CONFIG_MINOR_VERSION_BYTES);
                // The offset works out to 14 because both single-byte constants in the sum are 1.
                Int32 build = ConvertByteArray2Int32(oEEPROMImage, iOffset + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_BUILD_BYTES, C_CONFIG_BUILD_BYTES);
                oRet = new Version(major, minor, build);
            }
            else
            {
                // A too-short image yields version 0.0.0 rather than -1 values, so callers cannot
                // tell it apart from a stored zero version.
                oRet = new Version(0, 0, 0);
            }
            return oRet;
        }

        private static Boolean ParseConfigVersionApplicable(Byte[] oEEPROMImage)
        {
            Boolean oRet = false;
            Int32 iOffset = 15;      // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_CONFIGVERSION_APPLICABLE_BYTES))
            {
                // Only bit 0 of offset 15 counts, so 0x01 and 0xFF both give true. BuildMFT always
                // writes 0x01.
                oRet = Convert.ToBoolean(ConvertByteArray2Int32(oEEPROMImage, iOffset, C_CONFIGVERSION_APPLICABLE_BYTES) & 0x01);
            }
            else
            {
                oRet = false;
            }
            return oRet;
        }

        /// <summary>
        /// Returns the raw byte at offset 16 directly, without the Int32 conversion helper.
        /// </summary>
        private static Byte ParseConfigBuildNr(Byte[] oEEPROMImage)
        {
            Byte oRet;
            Int32 iOffset = 16;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_CONFIG_BUILD_BYTES))
            {
                oRet = oEEPROMImage[iOffset];
            }
            else
            {
                oRet = 0;
            }
            return oRet;
        }

        /// <summary>
        /// Two bytes at offsets 18 and 19, low byte first; bytes 34 12 give 0x1234.
        /// </summary>
        private static UInt16 ParsePassword(Byte[] oEEPROMImage)
        {
            UInt16 oRet;
            Int32 iOffset = 18;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_PASSWORD_BYTES))
            {
                oRet = ConvertByteArray2UInt16(oEEPROMImage, iOffset, C_PASSWORD_BYTES);
            }
            else
            {
                oRet = 0;
            }
            return oRet;
        }

        /// <summary>
        /// Two bytes at offsets 20 and 21, low byte first, matching the 2-byte slot BuildMFT
        /// writes.
        /// </summary>
        private static UInt16 ParseBrandingCustomerID(Byte[] oEEPROMImage)
        {
            UInt16 oRet;
            Int32 iOffset = 20;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_CUSTOMERID_BRANDING_BYTES))
            {
                oRet = ConvertByteArray2UInt16(oEEPROMImage, iOffset, C_CUSTOMERID_BRANDING_BYTES);
            }
            else
            {
                oRet = 0;
            }
            return oRet;
        }

        /// <summary>
        /// Start offset of the payload data, from offsets 22 and 23, or -1 when the image is too
        /// short.
        /// </summary>
        private static Int32 ParsePointerToPayload(Byte[] oEEPROMImage)
        {
            Int32 iRet = 0;
            Int32 iOffset = 22;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_POINTER_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_POINTER_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }

        /// <summary>
        /// Start offset of the metadata, from offsets 24 and 25, or -1 when the image is too short.
        /// </summary>
        private static Int32 ParsePointerToMetadata(Byte[] oEEPROMImage)
        {
            Int32 iRet = 0;
            Int32 iOffset = 24;       // Zeiger auf Anfang

            if (CheckByteLimits(oEEPROMImage, iOffset, C_POINTER_BYTES))
            {
                iRet = ConvertByteArray2Int32(oEEPROMImage, iOffset, C_POINTER_BYTES);
            }
            else
            {
                iRet = -1;
            }
            return iRet;
        }

        /// <summary>
        /// Keeps the first intLength bytes of the 4-byte BitConverter form, which are the low bytes
        /// on little-endian hosts. For example, 0x1234 with length 2 gives {0x34, 0x12}, and a
        /// length above 4 pads with zeros.
        /// </summary>
        public static Byte[] ConvertInteger2ByteArray(Int32 intValue, Int32 intLength)
        {
            byte[] bValue = BitConverter.GetBytes(intValue);
            Array.Resize(ref bValue, intLength);
            return bValue;
        }

        /// <summary>
        /// Copies iLength bytes into a zeroed 4-byte buffer and reads it as an Int32, so short
        /// fields are zero-extended. Bytes {0x34, 0x12} give 4660. With bInvertEndian set, bytes
        /// fill the buffer from its last slot backwards. An iLength above 4 overruns the buffer and
        /// throws.
        /// </summary>
        private static Int32 ConvertByteArray2Int32(Byte[] bValue, Int32 iStart, Int32 iLength, Boolean bInvertEndian = false)
        {
            byte[] iValue32 = new byte[4];              // Äußeres Byte Array zu nutzen 4 Arrays             
            for (int i = 0; i < iLength; i++)
            {
                if (bInvertEndian)
                {
                    iValue32[iValue32.Length - 1 - i] = bValue[iStart + i];
                }
                else
                {
                    iValue32[i] = bValue[iStart + i];
                }
            }
            return BitConverter.ToInt32(iValue32, 0);
        }

        /// <summary>
        /// Uses the same 4-byte buffer fill as the Int32 helper but reads only its first two slots,
        /// so a length of 1 returns that byte's value.
        /// </summary>
        private static UInt16 ConvertByteArray2UInt16(Byte[] bValue, Int32 iStart, Int32 iLength, Boolean bInvertEndian = false)
        {
            byte[] iValue32 = new byte[4];              // Äußeres Byte Array zu nutzen 4 Arrays
            for (int i = 0; i < iLength; i++)
            {
                if (bInvertEndian)        
                {
                    iValue32[iValue32.Length - 1 - i] = bValue[iStart + i];
                }
                else
                {
                    iValue32[i] = bValue[iStart + i];
                }
            }
            return BitConverter.ToUInt16(iValue32, 0);
        }

        /// <summary>
        /// Returns the two lowest bytes of the value, low byte first on little-endian hosts.
        /// </summary>
        private static Byte[] GetLastTwoBytesFromInt(Int32 iValue)
        {
            Byte[] Bytes = BitConverter.GetBytes(iValue);
            return new Byte[] { Bytes[0], Bytes[1] };
        }

        /// <summary>
        /// Zusammenführung einer Liste von Byte-Arrays in ein Byte-Array mit LINQ
        /// </summary>
        /// <param name="lstByteArray"></param>
        /// <returns></returns>
        public static Byte[] ConvertListOfByteArraysToByteArray(List<Byte[]> lstByteArray)
        {
            return lstByteArray.SelectMany(x => x).ToArray();
        }

        /// <summary>
        /// Checks that a read of iLength bytes starting at iStart stays inside the array. A
        /// negative start fails, while a null array throws instead of returning false.
        /// </summary>
        private static Boolean CheckByteLimits(Byte[] bValue, Int32 iStart, Int32 iLength)
        {
            return (iStart >= 0 && bValue.Length >= (iStart + iLength));
        }

        #endregion
    }
}
