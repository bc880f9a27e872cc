/*
 * Holds a factory parameter image in RawData and keeps it in step with the public fields of the
 * runtime type that carry FwField attributes, whose offsets count from a payload start chosen by
 * the image structure. Construction sets the structure, builds the field map by reflection, then
 * either writes a fresh header or checks the magic number and CRCs of supplied bytes, and finally
 * copies payload bytes into the mapped fields. SetField, SetBitField and UpdateField write field
 * values back into RawData, leaving the trailing two-byte CRC stale until UpdateOverallCRC runs.
 * MergePayload assembles a new payload from runs of the current and a supplied payload, following
 * a count-and-marker pattern.
 */
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.ParameterImage;
using GarroVik.Communication.UART.Base;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using static GarroVik.Communication.Base.DataTypes.HardwareInfo;

namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    /// <summary>
    /// Beschreibt, wie die Felder gespeichert werden sollen (Offset + Größe).
    /// </summary>
    public class FwFieldAttribute : Attribute
    {
        /// <summary>
        /// Byte offset relative to PayloadStart, not to the start of RawData; ParseRawData and
        /// UpdateFieldInRawData both add PayloadStart.
        /// </summary>
        public int Offset { get; }
        /// <summary>
        /// For uint and int fields this must be 4: ParseRawData reads four bytes from the slice and
        /// UpdateFieldInRawData copies Size bytes out of a four-byte array.
        /// </summary>
        public int Size { get; }

        public FwFieldAttribute(int offset, int size)
        {
            Offset = offset;
            Size = size;
        }
    }

    /// <summary>
    /// Attribut für Bitfields: BitOffset (0..7) und BitLength.
    /// Beispiel [BitField(0, 1)] -> 1 Bit an Position 0.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class BitFieldAttribute : Attribute
    {
        /// <summary>
        /// Shift applied to the host field's value before masking; GetBitField shows a worked
        /// example.
        /// </summary>
        public int BitOffset { get; }
        /// <summary>
        /// Width of the mask, built as (1 &lt;&lt; BitLength) - 1.
        /// </summary>
        public int BitLength { get; }

        public BitFieldAttribute(int bitOffset, int bitLength)
        {
            BitOffset = bitOffset;
            BitLength = bitLength;
        }
    }

    public class FactoryFwImage
    {
        /// <summary>
        /// Interner Helfer, der die Metadaten der einzelnen Felder verwaltet.
        /// </summary>
        private class FieldUpdateInfo
        {
            /// <summary>
            /// Public field of the runtime type, read and written through reflection.
            /// </summary>
            public FieldInfo Field { get; set; }
            public FwFieldAttribute Descriptor { get; set; }
            /// <summary>
            /// Cached FieldInfo.FieldType; ParseRawData and UpdateFieldInRawData branch on it and
            /// handle only uint, int and byte[].
            /// </summary>
            public Type FieldType { get; set; }
        }

        /// <summary>
        /// Mappt Feldnamen -> FieldInfo + FwFieldAttribute + Typ
        /// </summary>
        private Dictionary<string, FieldUpdateInfo> _fieldUpdateMap;
        /// <summary>
        /// Vollständiges Firmware-Image (Rohdaten im Byte-Array).
        /// </summary>
        public byte[] RawData { get; protected set; }

        /// <summary>
        /// Fixed at 256 even when the second constructor receives an array of another length;
        /// PayloadLength follows this value while PayloadData follows RawData.Length.
        /// </summary>
        public int ImageSize { get; } = C_FACTORY_IMAGE_SIZE;
        /// <summary>
        /// Header-Informationen (MFT etc.), falls vorhanden
        /// </summary>
        protected SEEPROMImageParsedElements oMFTHeader;
        protected const int C_FACTORY_IMAGE_SIZE = 256;

        /* 🏭  Optional meta-data at the very top */
        public uint Version;          // 2-byte
        /// <summary>
        /// Like Version, this carries no FwField attribute, so nothing in this class reads it from
        /// or writes it to RawData.
        /// </summary>
        public ushort CRC;              // 2-byte

        /// <summary>
        /// Passed to GetHardwareInfo by the parameterless ParseMFTHeader; holds Unknown unless
        /// something assigns it.
        /// </summary>
        protected EDevice deviceType = EDevice.Unknown;
        /// <summary>
        /// Reset to 0.0.0 at the start of each ParseMFTHeader and set to the header's ConfigVersion
        /// only once the CRC checks pass.
        /// </summary>
        protected Version oFactoryConfigVersion = new Version(0, 0, 0);
        /// <summary>
        /// Konstruktor: Legt ein leeres/neues FW-Image an oder parst ein existierendes Byte-Array.
        /// </summary>
        public FactoryFwImage(EFactoryImageStructure structure, EDevice deviceType, Version factoryConfigVersion)
        {
            // Set before anything else, because PayloadStart and BuildMFTHeader both switch on it.
            StructureType = structure;
            // Fresh all-zero image of ImageSize bytes.
            RawData = new byte[ImageSize];
            //Build a list of all FwFieldAttribute attributes to better handle the read and write procedure
            BuildFieldUpdateMap();
            // Writes the structure's header into RawData and records the outcome in
            // ValidMFTHeader.
            BuildMFTHeader(deviceType, factoryConfigVersion);
            // Needs the field map built above; it fills the mapped fields from the payload of the
            // new image.
            ParseRawData();
        }

        public FactoryFwImage(EFactoryImageStructure structure, EDevice deviceType, byte[] data)
        {
            StructureType = structure;
            // Stores the caller's array itself rather than a copy, so later writes through this
            // object change that array and vice versa.
            RawData = data;
            //Build a list of all FwFieldAttribute attributes to better handle the read and write procedure
            BuildFieldUpdateMap();
            // The error list is discarded and only pass or fail is kept; the magic number and CRCs
            // are checked whatever StructureType is.
            ValidMFTHeader = ParseMFTHeader(out List<string> lstErrors);
            // Runs even when the header check fails, so fields are still filled from the supplied
            // bytes; the array must hold PayloadStart plus each field's Offset and Size bytes or
            // Array.Copy throws.
            ParseRawData();
        }
        public EFactoryImageStructure StructureType { get; private set; }

        public MFTHeaderDMS Header
        {
            get; set;
        }
        /// <summary>
        /// Gibt die Startposition des Payload im RawData-Array zurück.
        /// </summary>
        public int PayloadStart
        {
            get
            {
                // Offset of the first payload byte: 0 with no header, 2 after the two version
                // bytes, 28 after the LD2 header, matching PointerToPayloadDataStart in
                // GetEEPROMImageElements.
                switch (StructureType)
                {
                    case EFactoryImageStructure.PLAIN_NOHEADER_CRC:
                        return 0;
                    case EFactoryImageStructure.VERSION_CRC:
                        return 2;
                    case EFactoryImageStructure.LD2_STRUCTURE:
                        return 28;
                    default: return 0;
                }
            }
        }

        /// <summary>
        /// Gibt die länge des Payload im RawData-Array zurück.
        /// </summary>
        public int PayloadLength
        {
            get
            {
                // The last two image bytes hold the overall CRC, so for the 256-byte image this
                // gives 254, 252 or 226 bytes.
                return (ImageSize - 2) - PayloadStart;
            }
        }

        /// <summary>
        /// Gibt die Payload-Daten aus dem RawData-Array zurück.
        /// </summary>
        public byte[] PayloadData
        {
            get
            {
                byte[] data = Array.Empty<byte>();
                if (RawData != null)
                {
                    // Uses RawData.Length rather than ImageSize, so only a 256-byte array yields
                    // exactly PayloadLength bytes.
                    data = RawData.Skip(PayloadStart).Take(RawData.Length - 2 - PayloadStart).ToArray();
                }
                return data;
            }
        }

        /// <summary>
        /// Gibt zurück, ob ein gültiger MFT-Header im EEPROM-Image vorhanden ist.
        /// </summary>
        public bool ValidMFTHeader
        {
            // Set by BuildMFTHeader in the first constructor and by the header check in the
            // second.
            get;
            private set;
        }
        /// <summary>
        /// Erzeugt den MFT-Header für das FW-Image
        /// </summary>
        /// <returns>MFT-Header</returns>
        public bool BuildMFTHeader(EDevice deviceType, Version oConfigVersion)
        {
            try
            {
                switch (StructureType)
                {
                    case EFactoryImageStructure.VERSION_CRC:
                        // This writes Major and Minor into the two header bytes that precede the
                        // payload.
                        Byte[] bHeader = new byte[2] { (byte)oConfigVersion.Major, (byte)oConfigVersion.Minor };
                        Array.Copy(bHeader, 0, RawData, 0, bHeader.Length);
                        // Falls through so that the header is also marked valid.
                        goto case EFactoryImageStructure.PLAIN_NOHEADER_CRC;
                    case EFactoryImageStructure.LD2_STRUCTURE:
                        // Builds an MFT sized for the full 256-byte image with a three-part config
                        // version; an MFT longer than RawData makes Array.Copy throw, which leaves
                        // ValidMFTHeader false.
                        Byte[] bMFT = GetFactoryParameterMFTHeader(deviceType, oConfigVersion, C_FACTORY_IMAGE_SIZE);
                        Array.Copy(bMFT, 0, RawData, 0, bMFT.Length);
                        goto case EFactoryImageStructure.PLAIN_NOHEADER_CRC;
                    case EFactoryImageStructure.PLAIN_NOHEADER_CRC:
                        // PLAIN_NOHEADER_CRC has no header bytes to write, so reaching here only
                        // records success.
                        ValidMFTHeader = true;
                        break;
                    default:
                        // Unknown structures leave RawData untouched.
                        ValidMFTHeader = false;
                        return false;
                }
            }
            catch (Exception)
            {
                ValidMFTHeader = false;
            }

            return ValidMFTHeader;
        }
        /// <summary>
        /// Parst den MFT-Header im RawData-Image.
        /// </summary>
        private bool ParseMFTHeader(out List<string> lstErrors)
        {
            // Uses the deviceType field and the current RawData.
            return ParseMFTHeader(deviceType, RawData, out lstErrors);
        }
        private bool ParseMFTHeader(EDevice deviceType, Byte[] btEEPROM, out List<string> lstErrors)
        {
            // Both outputs are reset first, so a failed parse never leaves values from an earlier
            // header.
            oMFTHeader = new SEEPROMImageParsedElements();
            oFactoryConfigVersion = new Version(0, 0, 0);
            lstErrors = new List<string>();
            if (btEEPROM == null || btEEPROM.Length == 0)
            {
                lstErrors.Add("EEPROM image is null!");
                return false;
            }

            try
            {
                // The magic word is the first two bytes, assembled in BitConverter's byte order,
                // little-endian on common platforms.
                ushort iMagicWord = ConvertByteArray2UInt16(btEEPROM, 0, 2);
                // GetHardwareInfo returns the STANDARD magic number for every device type.
                HardwareInfo oInfo = GetHardwareInfo(deviceType);
                if (iMagicWord == (UInt16)oInfo.MagicNumber)
                {
                    SEEPROMImageParsedElements oParsedEEPROMImageElements = MFTHeaderDMS.ParseMFTElements(btEEPROM);
                    // Both pointers are absolute indices into the image, taken from the parsed
                    // MFT.
                    int iMFTPointer = oParsedEEPROMImageElements.PointerToMftCRC;
                    int iMFTPointeroverall = oParsedEEPROMImageElements.PointerToOverAllCRC;
                    // The stored MFT CRC is two bytes at the pointer, so pointer plus 2 must fit:
                    // in a 256-byte array 254 passes and 255 fails.
                    if (CheckByteLimits(btEEPROM, iMFTPointer, 2))
                    {
                        int iCRCfromEEPROM_MFT = ConvertByteArray2Int32(btEEPROM, iMFTPointer, 2);
                        // Recomputed from the start of the image up to the MFT CRC pointer,
                        // covering the header bytes before the stored CRC.
                        uint iCalculatedCRCfromMFT = ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, 0, iMFTPointer);
                        if (iCalculatedCRCfromMFT != iCRCfromEEPROM_MFT)
                        {
                            lstErrors.Add("Error: Mft CRC of the factory parameter image is not correct");
                            // The throw lands in the catch below, which adds a second "Internal
                            // Exception" entry, so a CRC failure leaves two messages in lstErrors
                            // and returns false.
                            throw new Exception("Error: Mft CRC of the factory parameter image is not correct");
                        }
                        // If the overall CRC pointer lies outside the array this check is skipped
                        // and the header is still accepted.
                        if (CheckByteLimits(btEEPROM, iMFTPointeroverall, 2))
                        {
                            int iCRCfromEEPROM_Overall = ConvertByteArray2Int32(btEEPROM, iMFTPointeroverall, 2);
                            // Starts after the two MFT CRC bytes and runs up to the overall CRC
                            // pointer.
                            uint iCRCCalculatedFromMFT_Overall = (ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, iMFTPointer + 2, iMFTPointeroverall));
                            if (iCRCCalculatedFromMFT_Overall != iCRCfromEEPROM_Overall)
                            {
                                lstErrors.Add("Error: Overall CRC of the factory parameter image is not correct");
                                throw new Exception("Error: Overall CRC of the factory parameter image is not correct");
                            }
                        }
                        // Header and config version are only taken over once every check that ran
                        // has passed.
                        oMFTHeader = oParsedEEPROMImageElements;
                        oFactoryConfigVersion = oMFTHeader.ConfigVersion;
                    }
                    else
                    {
                        lstErrors.Add("Error: Mft CRC pointer of the factory parameter image is out of range");
                        return false;
                    }
                }
                else
                {
                    lstErrors.Add("Error: Invalid Magic number");
                    return false;
                }
            }
            catch (System.Exception ex)
            {
                lstErrors.Add("Internal Exception: " + ex.ToString());
                return false;
            }

            return true;
        }
        private byte[] GetFactoryParameterMFTHeader(EDevice deviceType, Version oConfigVersion, int iEEPROMImageSize = C_FACTORY_IMAGE_SIZE)
        {
            // Normalized to three parts, so 1.2 becomes 1.2.0, before it goes into the header; the
            // MFT size output of BuildMFT is not used.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            int iMFTSize;
            return MFTHeaderDMS.BuildMFT(GetHardwareInfo(deviceType), GetEEPROMImageElements(oConfigVersion, iEEPROMImageSize), out iMFTSize);
        }
        /// <summary>
        /// Berechnet den CRC16 (CCITT-1021) über den gesamten Payload und schreibt ihn in die letzten Bytes
        /// des RawData-Arrays.
        /// </summary>
        public bool UpdateOverallCRC()
        {
            try
            {
                // The CRC starts at PayloadStart, so header bytes are not included.
                uint crc = ControlBoxXCP.CalculateCRC16CCITT1021(RawData, PayloadStart, RawData.Length - 2);
                // BitConverter.GetBytes returns four bytes in machine order; only the first two
                // are stored, low byte first on little-endian machines, the order
                // ConvertByteArray2Int32 reads back in ParseMFTHeader.
                var crcBytes = BitConverter.GetBytes(crc);
                RawData[RawData.Length - 2] = crcBytes[0];
                RawData[RawData.Length - 1] = crcBytes[1];
            }
            catch (Exception)
            {
                // Any failure, such as a null RawData, is reported as false.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Works with INC and WILD Cards "*" and "#"
        /// Definition:
        /// x* = X aktuell gelesene Bytes zurückgeben
        /// 2* = Die nächsten beiden aktuell gelesenen Bytes zurückgeben
        /// 
        /// Zusammenfassend können so beliebige Folgen von Bytes neu zusammengestellt werden:
        /// 
        /// 10#5*2#3*7* = Die nächsten 10 Bytes vom Upload zurückgeben, dann 5 Bytes vom Download,
        /// danach 2 Bytes vom Upload, dann 3 Bytes vom Download und zuletzt 7 Bytes vom Download
        /// </summary>
        /// <param name="payload"></param>
        /// <param name="mergePattern"></param>
        /// <param name="mergedPayload"></param>
        /// <returns></returns>
        public SCommunicationError MergePayload(Byte[] payload, string mergePattern, out Byte[] mergedPayload)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.SUCCESS);
            string mergedData = String.Empty;
            mergedPayload = Array.Empty<Byte>();
            try
            {
                // Both payloads become uppercase hex strings without separators, two characters
                // per byte, so the string overload can index bytes as character pairs; a null
                // payload throws here and is reported as FACTORY_IMAGE_MERGING_NOT_POSSIBLE.
                oError = MergePayload(BitConverter.ToString(PayloadData).Replace("-", string.Empty), BitConverter.ToString(payload).Replace("-", string.Empty), mergePattern, out mergedData);
                if (!oError.IsError)
                {
                    // Turns the merged hex back into bytes two characters at a time; on any error
                    // mergedPayload stays empty.
                    mergedPayload = Enumerable
                    .Range(0, mergedData.Length / 2)
                    .Select(i => Convert.ToByte(mergedData.Substring(i * 2, 2), 16))
                    .ToArray();
                }
            }
            catch (Exception e)
            {
                oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_MERGING_NOT_POSSIBLE, e);
            }
            return oError;

        }

        /// <summary>
        /// '*' copies from strPayloadDataString, which the byte overload fills with this image's
        /// payload, and '#' copies from strUploadedPayloadData; a count before a marker sets the
        /// run length and a bare marker counts as one byte.
        /// </summary>
        public SCommunicationError MergePayload(string strPayloadDataString, string strUploadedPayloadData, string strPayloadDataMergePattern, out string strMergedPayloadDataString)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.SUCCESS);
            strMergedPayloadDataString = string.Empty;
            // The pattern must cover exactly PayloadLength bytes, for example 226 for
            // LD2_STRUCTURE.
            int iDataAmount = this.PayloadLength;


            bool bNumber = false;
            int iLenParsed = 0;
            int iCount = 0;
            string strDigit = "";
            // '-' means no marker seen yet, so the first bare marker always starts a new entry.
            char cCurrentMarker = '-';

            List<string> lstParsedPattern = new List<string>();

            try
            {
                foreach (char cByte in strPayloadDataMergePattern)
                {
                    if (cByte >= '0' && cByte <= '9')
                    {
                        bNumber = true;
                        strDigit += cByte;
                    }
                    else
                    {
                        if ((cByte == '*' || cByte == '#') && bNumber)
                        {
                            bNumber = false;
                            // A digit run too long for int throws OverflowException, which the
                            // outer catch reports as FAILED.
                            iCount = int.Parse(strDigit);
                            // Counted runs are always added as their own entry, so 2*3* stays as
                            // two entries.
                            lstParsedPattern.Add(iCount.ToString() + cByte);
                            cCurrentMarker = cByte;
                        }
                        else if (cByte == '*' || cByte == '#')
                        {
                            if (!bNumber)
                            {
                                iCount = 1;
                                if (cByte != cCurrentMarker)
                                {
                                    lstParsedPattern.Add("1" + cByte);
                                    cCurrentMarker = cByte;
                                }
                                else
                                {
                                    // A bare marker equal to the previous one extends the last
                                    // entry by one byte: 3** parses to 4* and ** to 2*. The list
                                    // cannot be empty here, because cCurrentMarker only changes
                                    // when an entry is added.
                                    string strLastPattern = lstParsedPattern[lstParsedPattern.Count - 1];
                                    int iOldPattern = int.Parse(strLastPattern.Substring(0, strLastPattern.Length - 1)) + 1;
                                    lstParsedPattern[lstParsedPattern.Count - 1] = iOldPattern.ToString() + cByte;
                                }
                            }
                            else
                            {
                                oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_MERGE_PATTERN_INCORRECT);
                                break;
                            }
                        }
                        else
                        {
                            // Any character other than a digit, '*' or '#' rejects the pattern.
                            oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_MERGE_PATTERN_INCORRECT);
                            break;
                        }
                        // Digits that end the pattern with no marker are never counted, so they do
                        // not add to the length.
                        iLenParsed += iCount;
                        strDigit = "";
                    }
                }
                // validate result
                if (!oError.IsError)
                {
                    // For LD2_STRUCTURE with 226 payload bytes, 100#126* sums to 226 and passes,
                    // while 100#125* sums to 225 and fails.
                    if (iLenParsed != iDataAmount)
                    {
                        oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_MERGE_PATTERN_INCORRECT);
                    }
                    else if (strPayloadDataString.Length != (iDataAmount * 2))
                    {
                        // Each hex string needs two characters per payload byte; when RawData is
                        // not 256 bytes the current payload's string has another length and the
                        // merge is refused.
                        oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_SET_NOT_POSSIBLE);
                    }
                    else if (strUploadedPayloadData.Length != (iDataAmount * 2))
                    {
                        oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_SET_NOT_POSSIBLE);
                    }
                }
                if (!oError.IsError)
                {
                    // Create the final string depending on the pattern
                    int iCurPos = 0;
                    foreach (string strPattern in lstParsedPattern)
                    {
                        int iBytesToCopy = int.Parse(strPattern.Substring(0, strPattern.Length - 1));
                        char cSourceMarker = strPattern[strPattern.Length - 1];
                        if (cSourceMarker == '*')
                        {
                            // Runs take bytes from the same position they occupy in the result, so
                            // 100#126* yields bytes 0 to 99 of the uploaded payload followed by
                            // bytes 100 to 225 of the current payload.
                            strMergedPayloadDataString += strPayloadDataString.Substring(iCurPos, iBytesToCopy * 2);
                        }
                        else if (cSourceMarker == '#')
                        {
                            strMergedPayloadDataString += strUploadedPayloadData.Substring(iCurPos, iBytesToCopy * 2);
                        }
                        else
                        {
                            oError = new SCommunicationError(ECommunicationError.FACTORY_IMAGE_MERGE_PATTERN_INCORRECT);
                            break;
                        }
                        // The position advances whichever source was used, keeping each output
                        // byte aligned with the same index in both inputs.
                        iCurPos += iBytesToCopy * 2;
                    }
                }
            }
            catch
            {
                // Any other exception, such as a count overflow, replaces the result with FAILED.
                oError = new SCommunicationError(ECommunicationError.FAILED);
            }

            return oError;
        }

        /// <summary>
        /// Erzeugt die EEPROM-Image-Elemente, die für den MFT-Header benötigt werden.
        /// </summary>
        /// <param name="iEEPROMImageSize">Größe des EEPROM-Images</param>
        /// <returns>EEPROM-Image-Elemente</returns>
        private SEEPROMImageBuildElements GetEEPROMImageElements(Version oConfigVersion, int iEEPROMImageSize = C_FACTORY_IMAGE_SIZE)
        {
            // The same three-part normalization as in GetFactoryParameterMFTHeader, so both entry
            // points yield the same version.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            // The overall CRC pointer is the last two bytes, 254 for 256, and the payload starts
            // at 28, matching PayloadStart for LD2_STRUCTURE and the slot UpdateOverallCRC writes.
            return new SEEPROMImageBuildElements()
            {
                ImageType = HardwareInfo.EFWParameterGroupType.FACTORY,
                PointerToOverAllCRC = (iEEPROMImageSize - 2),
                ConfigVersion = oConfigVersion,
                ConfigBuild = 0,
                Password = 0,
                Branding = 0xFF,
                PointerToPayloadDataStart = 28,
                PointerToMetadataStart = 0, //Factory does not have any
            };
        }

        public static Version GetParsedVersion(string strVersion, int intCount)
        {
            try
            {
                string[] strSplittedVersion = strVersion.Split('.');
                if (intCount <= 1)
                {
                    intCount = 2;
                }

                if (intCount > 4)
                {
                    intCount = 4;
                }

                string[] strMissing = new string[intCount];
                for (int i = 0; i < intCount; i++)
                {
                    if (strSplittedVersion.Length - 1 >= i)
                    {
                        try
                        {
                            // Only tests that the part parses as an int; the original text is
                            // kept.
                            Convert.ToInt32(strSplittedVersion[i]);
                            strMissing[i] = strSplittedVersion[i];
                        }
                        catch (Exception)
                        {
                            strMissing[i] = "0";
                            continue;
                        }
                    }
                    else
                    {
                        strMissing[i] = "0";
                    }
                }
                // If Version still rejects the string, for example because of a negative part, the
                // outer catch returns 0.0.0.0.
                return new Version(String.Join(".", strMissing));
            }
            catch (Exception)
            {
                return new Version(0, 0, 0, 0);
            }
        }

        public static HardwareInfo GetHardwareInfo(EDevice deviceType)
        {
            // Every device type gets 256; the switch assigns the same value for the three listed
            // devices.
            int iFactoryImageSize = C_FACTORY_IMAGE_SIZE;
            switch (deviceType)
            {
                case EDevice.Dynamic_Motion:
                case EDevice.DMDinline:
                case EDevice.COMPACTneo:
                    iFactoryImageSize = C_FACTORY_IMAGE_SIZE;
                    break;
            }
            // Apart from DeviceType, every setting is the same for all device types, including the
            // STANDARD magic number that ParseMFTHeader checks.
            return new HardwareInfo
            {
                DeviceType = deviceType,
                MagicNumber = EMagicNumber.STANDARD,
                UseAlignment = true,
                AlignmentModel = EAlignmentModel.LINEAR,
                AlignmentLimit = 2,
                Endian = EEndian.LittleEndian,
                MaxEpromImageSize = iFactoryImageSize,
                UseFixedEpromImageSize = true,
                PointerLength = 2
            };
        }

        /* ------------------------------------------------------------------
         * 1)  Ermittelt via Reflection alle Felder mit [FwField]-Attribut.
         * 2)  Baut für jedes solche Feld eine Info auf (Offset, Size, Typ).
         * ----------------------------------------------------------------*/
        private void BuildFieldUpdateMap()
        {
            // Rebuilt from scratch, keyed by field name.
            _fieldUpdateMap = new Dictionary<string, FieldUpdateInfo>();

            // Alle öffentlichen Felder durchgehen
            FieldInfo[] fields = this.GetType().GetFields();
            // GetFields on the runtime type returns its public fields, including those declared by
            // subclasses, so a derived image defines its layout by adding attributed fields.
            foreach (FieldInfo field in fields)
            {
                // get all attributes
                object[] attrs = field.GetCustomAttributes(typeof(FwFieldAttribute), false);
                if (attrs.Length == 0)
                    continue;

                foreach (var attrObj in attrs)
                {
                    FwFieldAttribute fwAttr = attrObj as FwFieldAttribute;
                    if (fwAttr != null)
                    {
                        // Merken: Feld + Attribut + Typ
                        _fieldUpdateMap[field.Name] = new FieldUpdateInfo
                        {
                            Field = field,
                            Descriptor = fwAttr,
                            FieldType = field.FieldType
                        };
                    }
                }
            }
        }

        /* ------------------------------------------------------------------
         * 3)  Parst RawData -> schreibt alle Felder anhand Offset/Size rein.
         * ----------------------------------------------------------------*/
        protected void ParseRawData()
        {
            // Für jedes Feld in der Map:
            int payloadStart = PayloadStart;
            // Each mapped field is read on its own, so overlapping offsets are allowed; an offset
            // plus size beyond RawData makes Array.Copy throw, and fields of types other than
            // uint, int and byte[] keep their current value.
            foreach (var item in _fieldUpdateMap.Values)
            {
                // Offset + Size
                int absoluteOffset = payloadStart + item.Descriptor.Offset;
                int size = item.Descriptor.Size;

                // Temporäres Byte-Array
                byte[] tmp = new byte[size];
                Array.Copy(RawData, absoluteOffset, tmp, 0, size);

                // Je nach Typ in Feld schreiben
                if (item.FieldType == typeof(uint))
                {
                    // Reads the first four bytes of the slice in BitConverter order, so Size must
                    // be at least 4.
                    uint value = BitConverter.ToUInt32(tmp, 0);
                    item.Field.SetValue(this, value);
                }
                else if (item.FieldType == typeof(int))
                {
                    int value = BitConverter.ToInt32(tmp, 0);
                    item.Field.SetValue(this, value);
                }
                else if (item.FieldType == typeof(byte[]))
                {
                    // Bytes direkt zuweisen
                    item.Field.SetValue(this, tmp);
                }
            }
        }


        /* ------------------------------------------------------------------
         * 4)  Getter: Gets the Bitfield value from the specific bitfield in a byte field
         * ----------------------------------------------------------------*/
        public byte GetBitField(string fieldName, string bitfieldname)
        {
            // Attributdaten holen
            var fieldInfo = this.GetType().GetField(bitfieldname);
            // Returns 0 when no public field of that name exists or it has no BitField attribute;
            // otherwise the first attribute's offset and length are applied to the FwField named
            // fieldName.
            if (fieldInfo != null)
            {
                object[] attrs = fieldInfo.GetCustomAttributes(typeof(BitFieldAttribute), false);
                if (attrs.Length == 0)
                {
                    return (byte)0;
                }
                foreach (var attrObj in attrs)
                {
                    BitFieldAttribute fwAttr = attrObj as BitFieldAttribute;
                    if (fwAttr != null)
                    {
                        // Bit-only (Bitfeld) normal weitergeben
                        return GetBitField(fieldName, fwAttr.BitOffset, fwAttr.BitLength);
                    }
                }
            }
            return (byte)0;
        }

        public byte GetBitField(string fieldName, int bitOffset, int bitLength)
        {
            // Unknown field names throw, unlike UpdateField, which ignores them.
            if (!_fieldUpdateMap.TryGetValue(fieldName, out var fieldInfo))
            {
                throw new ArgumentException($"Field {fieldName} not found");
            }

            // The unboxing cast only succeeds when the field holds a uint.
            uint value = (uint)fieldInfo.Field.GetValue(this);
            // Maske: bitLength von 1..8

            uint hrr = value >> bitOffset;
            // Worked example: value 0xB4 (180), offset 2, length 3 gives 180 >> 2 = 45 (101101b),
            // masked with 7 to 101b = 5.
            uint mask = (1u << bitLength) - 1u; //shifting
            uint hrr1 = hrr & mask;
            // Only the low 8 bits of the extracted value are returned.
            return (byte)hrr1;
        }

        /* ------------------------------------------------------------------
         * 4)  Setter: Setzt einen Bitfield im Byte-Feld "MyBitField".
         * ----------------------------------------------------------------*/
        public void SetBitField(string fieldName, string bitfieldname, byte bitValue)
        {
            // Attributdaten holen
            System.Reflection.FieldInfo fieldInfo = this.GetType().GetField(bitfieldname);
            // A missing field or attribute leaves everything unchanged; unlike the getter, every
            // BitField attribute found is applied, not only the first.
            if (fieldInfo != null)
            {
                object[] attrs = fieldInfo.GetCustomAttributes(typeof(BitFieldAttribute), false);
                if (attrs.Length == 0)
                {
                    return;
                }
                foreach (var attrObj in attrs)
                {
                    BitFieldAttribute fwAttr = attrObj as BitFieldAttribute;
                    if (fwAttr != null)
                    {
                        // Bit-only (Bitfeld) normal weitergeben
                        SetBitField(fieldName, fwAttr.BitOffset, fwAttr.BitLength, bitValue);
                    }
                }
            }
        }

        public void SetBitField(string fieldName, int bitOffset, int bitLength, byte bitValue)
        {
            if (!_fieldUpdateMap.TryGetValue(fieldName, out var fieldInfo))
            {
                throw new ArgumentException($"Field {fieldName} not found");
            }

            // As in GetBitField, the field must hold a uint.
            uint value = (uint)fieldInfo.Field.GetValue(this);
            // Maske: bitLength von 1..8
            uint mask = ((1u << bitLength) - 1u); //shifting

            // Feld zuerst löschen, dann neues Bit reinsetzen
            uint newValue = (value & ~(mask << bitOffset)) | ((uint)bitValue << bitOffset);

            // Worked example: value 0xB4, offset 2, length 3, bitValue 2: the mask 7 << 2 = 0x1C
            // clears bits 2 to 4 giving 0xA0, then 2 << 2 = 0x08 is ORed in for 0xA8. bitValue is
            // not masked, so it must fit in bitLength bits or it sets bits above the field.
            fieldInfo.Field.SetValue(this, newValue);
            // Nach Änderung -> direkt ins RawData zurück schreiben:
            UpdateFieldInRawData(fieldInfo);
        }

        /* ------------------------------------------------------------------
         * 5)  Setter: Setzt ein Feld "byVal" (z. B. uint MyInt, byte[] IDData)
         *             und schreibt es anschließend ins RawData.
         * ----------------------------------------------------------------*/
        public void SetField(string fieldName, object value)
        {
            // Unknown names throw ArgumentException before any value changes.
            if (!_fieldUpdateMap.TryGetValue(fieldName, out var fieldInfo))
            {
                throw new ArgumentException($"Field {fieldName} not found");
            }

            // 1) Typ-Prüfung / -Konvertierung vor dem Setzen des Wertes
            var convertedValue = ConvertValueToFieldType(value, fieldInfo.Field.FieldType);

            // 2) Danach zuweisen
            fieldInfo.Field.SetValue(this, convertedValue);

            // 2) anschließend zurück ins RawData spiegeln
            UpdateFieldInRawData(fieldInfo);
        }

        /// <summary>
        /// Versucht, den gelieferten 'value' (z. B. ein 'long', 'uint', etc.) in den Zieltyp (z. B. 'int', 'byte',
        /// 'ushort', etc.) zu casten. Bei einer Enum wird die Textdarstellung des Wertes
        /// (Name oder Zahl) in den passenden Enum-Wert gewandelt.
        /// Schlägt die Konvertierung fehl, wird eine InvalidCastException ausgelöst.
        /// </summary>
        /// <param name="value">Der neue Wert (z. B. from parameters/GUI auslesen).</param>
        /// <param name="targetType">Der Zieltyp (z. B. field.FieldType).</param>
        /// <returns>Konvertierter Wert mit passendem Typ.</returns>
        private object ConvertValueToFieldType(object value, Type targetType)
        {
            // Null is returned as is and handed to FieldInfo.SetValue unchanged.
            if (value == null)
            {
                return null;
            }

            // Falls der Ziel-Typ schon genau passt, kann man direkt rechnen
            var valueType = value.GetType();
            // Values whose type is already assignable skip conversion, such as a uint for a uint
            // field or a byte[] for a byte[] field.
            if (targetType.IsAssignableFrom(valueType))
            {
                return value; // z.B. uint == uint
            }

            // Bei 'Nullable<...>' -> Typ entpacken
            Type underlyingTargetType = Nullable.GetUnderlyingType(targetType) ?? targetType;

            try
            {
                // Allgemeine numerische Konvertierung (int <-> byte, short, uint, ...)
                if (underlyingTargetType == typeof(int))
                {
                    // Convert.ToX throws OverflowException for out-of-range input, such as -1 into
                    // uint or 300 into byte, which is rethrown below as InvalidCastException.
                    return Convert.ToInt32(value);
                }
                else if (underlyingTargetType == typeof(uint))
                {
                    return Convert.ToUInt32(value);
                }
                else if (underlyingTargetType == typeof(short))
                {
                    return Convert.ToInt16(value);
                }
                else if (underlyingTargetType == typeof(ushort))
                {
                    return Convert.ToUInt16(value);
                }
                else if (underlyingTargetType == typeof(long))
                {
                    return Convert.ToInt64(value);
                }
                else if (underlyingTargetType == typeof(ulong))
                {
                    return Convert.ToUInt64(value);
                }
                else if (underlyingTargetType == typeof(byte))
                {
                    return Convert.ToByte(value);
                }
                else if (underlyingTargetType == typeof(sbyte))
                {
                    return Convert.ToSByte(value);
                }
                else if (underlyingTargetType == typeof(float))
                {
                    return Convert.ToSingle(value);
                }
                else if (underlyingTargetType == typeof(double))
                {
                    return Convert.ToDouble(value);
                }
                else if (underlyingTargetType == typeof(decimal))
                {
                    return Convert.ToDecimal(value);
                }
                else if (underlyingTargetType == typeof(bool))
                {
                    return Convert.ToBoolean(value);
                }
                else if (underlyingTargetType == typeof(char))
                {
                    return Convert.ToChar(value);
                }
                else if (underlyingTargetType.IsEnum)
                {
                    // Wandelt numerische Werte oder Strings in den Enum-Typ
                    return Enum.Parse(underlyingTargetType, value.ToString());
                }

                // Fallback
                return Convert.ChangeType(value, underlyingTargetType);
            }
            catch (Exception ex)
            {
                // The original exception is kept as InnerException.
                throw new InvalidCastException(string.Format("Failed to convert value '{0}' of type {1} to {2}", value, value.GetType(), targetType), ex);
            }
        }

        /// <summary>
        /// Forces the resync of a single field in the raw byte array, with validity checks being performed. 
        /// After a suitable conversion of a received value (see SetField), UpdateField() must be called 
        /// so as to writing the desired new value to the internal RawData byte array. 
        /// </summary>
        /// <param name="fieldName">Name of the field to be updated and transferred</param>
        public void UpdateField(string fieldName)
        {
            // Unknown names are ignored, so a misspelt name leaves RawData unchanged without any
            // error.
            if (_fieldUpdateMap.TryGetValue(fieldName, out var fieldInfo))
            {
                UpdateFieldInRawData(fieldInfo);
            }
        }

        /// <summary>
        /// Aktualisiert ein als [FwField] markiertes Feld im RawData.
        /// </summary>
        private void UpdateFieldInRawData(FieldUpdateInfo fieldInfo)
        {
            // Wert des Feldes lesen
            byte[] fieldBytes = null;

            // Only uint, int and byte[] are serialized; other field types are converted and stored
            // by SetField but never reach RawData.
            if (fieldInfo.FieldType == typeof(uint))
            {
                uint val = (uint)fieldInfo.Field.GetValue(this);
                // GetBytes yields four bytes in machine order and only Descriptor.Size of them are
                // copied: on a little-endian machine a uint 0x12345678 with Size 2 writes 78 34.
                fieldBytes = BitConverter.GetBytes(val);
            }
            else if (fieldInfo.FieldType == typeof(int))
            {
                int val = (int)fieldInfo.Field.GetValue(this);
                fieldBytes = BitConverter.GetBytes(val);
            }
            else if (fieldInfo.FieldType == typeof(byte[]))
            {
                // A null byte[] field leaves RawData unchanged; an array shorter than
                // Descriptor.Size makes Array.Copy throw.
                fieldBytes = (byte[])fieldInfo.Field.GetValue(this);
            }
            int iPayloadStart = PayloadStart;
            // Copy into RawData
            if (fieldBytes != null)
            {
                // The CRC in the last two bytes is not updated here; call UpdateOverallCRC after
                // the last change.
                Array.Copy(fieldBytes, 0,
                           RawData, iPayloadStart + fieldInfo.Descriptor.Offset,
                           fieldInfo.Descriptor.Size);
            }
        }

        /// <summary>
        /// Aktualisiert alle Felder (die [FwField]-markiert sind) im RawData gleichzeitig.
        /// </summary>
        private void UpdateRawData()
        {
            // Jedes Feld auf RawData spiegeln
            foreach (var item in _fieldUpdateMap.Values)
            {
                // Writes every mapped field with the same rules as a single UpdateField.
                UpdateFieldInRawData(item);
            }
        }

        private bool CheckByteLimits(Byte[] bValue, int iStart, int iLength)
        {
            // True when iLength bytes from iStart fit, so start 254 with length 2 in 256 bytes
            // passes.
            if (bValue.Length >= iStart + iLength)
            {
                return true;
            }
            return false;
        }

        private int ConvertByteArray2Int32(Byte[] bValue, int iStart, int iLength, bool bInvertEndian = false)
        {
            int iMock;
            Byte[] bBytes = new Byte[4] { 0x0, 0x0, 0x0, 0x0 };
            // Copies iLength bytes into a zeroed four-byte buffer, so an iLength above 4 throws
            // IndexOutOfRangeException; with bInvertEndian the bytes fill the buffer from its end
            // in reverse order.
            for (int i = 0; i <= iLength - 1; i++)
            {
                if (bInvertEndian)
                {
                    bBytes[bBytes.Length - 1 - i] = bValue[iStart + i];
                }
                else
                {
                    bBytes[i] = bValue[iStart + i];
                }
            }
            // Without inversion, bytes 34 12 become 34 12 00 00, read as 0x1234 on a little-endian
            // machine.
            iMock = BitConverter.ToInt32(bBytes, 0);
            return iMock;
        }
        private UInt16 ConvertByteArray2UInt16(Byte[] bValue, int iStart, int iLength, bool bInvertEndian = false)
        {
            Byte[] bBytes = new Byte[4] { 0x0, 0x0, 0x0, 0x0 };
            for (int i = 0; i <= iLength - 1; i++)
            {
                if (bInvertEndian)
                {
                    bBytes[bBytes.Length - 1 - i] = bValue[iStart + i];
                }
                else
                {
                    bBytes[i] = bValue[iStart + i];
                }
            }
            // Only the first two buffer bytes are read, so without inversion bytes 34 12 give
            // 0x1234 on a little-endian machine.
            var imock = BitConverter.ToUInt16(bBytes, 0);
            return imock;
        }
    }

}
