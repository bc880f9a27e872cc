/*
 * Converts two device storage header records, an info header and a task header, to and from a
 * fixed binary layout written with BinaryWriter. Each serialized record ends with a CRC32 over all
 * of the bytes before it. Callers fill a FileInfoHeader or FileTaskHeader, call its
 * UpdateOffsetAndCRC to derive the size, count, offset and CRC fields, and then call SerializeInfo
 * or SerializeTask. The Deserialize methods walk the same layout in the same order and return the
 * trailing CRC without checking it. The size calculators and UpdateOffsetAndCRC methods must agree
 * with the byte counts that the writers produce.
 */
#region ":: Includes"


#endregion

#region "Namespace"

using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace GarroVik.Communication.Base_Types.Device
{
    /// <summary>
    /// Holds only static helpers and nested record types; no instance state is used.
    /// </summary>
    public class StorageFile
    {
        /// <summary>
        /// Adds 24 fixed bytes, one marshalled SRestriction per counted product, each string's
        /// ASCII bytes plus its terminator, and 4 CRC bytes. It reads supportedProductsCount rather
        /// than the array length, so the count must be set first. Example from the round-trip test:
        /// 24 + 20 + 17 ("user@workstation" plus 0) + 15 ("THIS IS SPARTA" plus 0) + 4 = 80.
        /// </summary>
        public static uint CalculateTotalSizeInfoHeader(in FileInfoHeader header)
        {
            uint headerSize = FIXED_INFO_HEADER_SIZE;
            headerSize += (uint)(header.supportedProductsCount * Marshal.SizeOf<SRestriction>());

            headerSize += (uint)(Encoding.ASCII.GetByteCount(header.userAndMachineName ?? "") + 1);
            headerSize += (uint)(Encoding.ASCII.GetByteCount(header.payload ?? "") + 1);
            headerSize += (uint)sizeof(uint); // for the CRC
            return headerSize;
        }
        /// <summary>
        /// Adds the 36 fixed bytes, the file name's ASCII bytes plus its terminator, the raw
        /// payload length and 4 CRC bytes; a null payload adds nothing. For the test header this is
        /// 36 + 13 ("testfile.dat" plus 0) + 4 + 4 = 57.
        /// </summary>
        public static uint CalculateTotalSizeTaskHeader(in FileTaskHeader header)
        {
            uint headerSize = FIXED_TASK_HEADER_SIZE;

            headerSize += (uint)(Encoding.ASCII.GetByteCount(header.fileName ?? "") + 1);

            if (header.payload != null)
                headerSize += (uint)header.payload.Length;
            headerSize += (uint)sizeof(uint);  // for the CRC
            return headerSize;
        }

        /// <summary>
        /// Unlike SerializeTask, this does not call UpdateOffsetAndCRC, so the caller must have
        /// done so. Otherwise supportedProductsCount may not match the array written out, and
        /// DeserializeInfo, which trusts the count, would misread everything after it.
        /// </summary>
        public static byte[] SerializeInfo(FileInfoHeader header)
        {
            byte[] data = SerializeInfoFull(header);
            // CRC32 covers every byte produced by SerializeInfoFull, and its four bytes go at the
            // very end, where DeserializeInfo reads them back as overallCRc.
            byte[] crcvalue = BitConverter.GetBytes(CRCFunctions.CalculateCRC32(data));
            byte[] result = new byte[data.Length + crcvalue.Length];
            Buffer.BlockCopy(data, 0, result, 0, data.Length);
            Buffer.BlockCopy(crcvalue, 0, result, data.Length, crcvalue.Length);
            return result;
        }

        /// <summary>
        /// Writes the 24-byte fixed part, then each restriction as 20 bytes (id plus two 8-byte
        /// versions), then the two zero-terminated strings. Padding is always written as zero
        /// rather than taken from the struct fields.
        /// </summary>
        private static byte[] SerializeInfoFull(FileInfoHeader header)
        {
            using var ms = new MemoryStream();
            using var writer = new BinaryWriter(ms, Encoding.ASCII);

            writer.Write(header.size);
            writer.Write(header.structureByte);
            writer.Write(header.index);
            writer.Write((byte)0); // _padding1
            writer.Write(header.createDate);
            writer.Write(header.supportedProductsCount);
            writer.Write(header.payloadOffset);
            writer.Write(header.payloadSize);
            writer.Write((ushort)0); // _padding2
            // A null array writes no records; the count written above is then 0 when
            // UpdateOffsetAndCRC has run.
            if (header.supportedProducts != null)
            {


                foreach (SRestriction sRestriction in header.supportedProducts)
                {

                    SRestriction restriction = sRestriction;
                    writer.Write(restriction.ProductId);
                    writer.Write(restriction.MinVersion.Major);
                    writer.Write(restriction.MinVersion.Minor);
                    writer.Write(restriction.MinVersion.Build);
                    writer.Write(restriction.MinVersion.Revision);
                    writer.Write((byte)restriction.MinVersion.Level);
                    writer.Write((byte)0); // _padding1
                    writer.Write(restriction.MaxVersion.Major);
                    writer.Write(restriction.MaxVersion.Minor);
                    writer.Write(restriction.MaxVersion.Build);
                    writer.Write(restriction.MaxVersion.Revision);
                    writer.Write((byte)restriction.MaxVersion.Level);
                    writer.Write((byte)0); // _padding1
                }
            }

            // A null or empty string is written as the single 0 byte, so it reads back as an empty
            // string, not null.
            WriteNullTerminated(writer, header.userAndMachineName);
            WriteNullTerminated(writer, header.payload);

            return ms.ToArray();
        }
        /// <summary>
        /// Reads fields in exactly the order SerializeInfoFull writes them, skipping each padding
        /// value. payloadOffset and payloadSize are read but not used for positioning; the strings
        /// are found by scanning to their terminators. The trailing CRC is returned through
        /// overallCRc and not compared, so callers must check it. Truncated input throws
        /// EndOfStreamException from BinaryReader.
        /// </summary>
        public static FileInfoHeader DeserializeInfo(byte[] data, out uint overallCRc)
        {
            FileInfoHeader header = new FileInfoHeader();
            using var ms = new MemoryStream(data);
            using var reader = new BinaryReader(ms, Encoding.ASCII);

            header.size = reader.ReadUInt32();
            header.structureByte = reader.ReadUInt16();
            header.index = reader.ReadByte();
            reader.ReadByte();
            header.createDate = reader.ReadUInt64();
            header.supportedProductsCount = reader.ReadUInt16();
            header.payloadOffset = reader.ReadUInt16();
            header.payloadSize = reader.ReadUInt16();
            reader.ReadUInt16();

            // The stored count decides how many 20-byte records are read; a count of 0 gives an
            // empty array, never null.
            header.supportedProducts = new SRestriction[header.supportedProductsCount];

            for (int i = 0; i < header.supportedProductsCount; i++)
            {
                header.supportedProducts[i] = new SRestriction
                {
                    ProductId = reader.ReadUInt32(),
                    MinVersion = ReadVersion(reader),
                    MaxVersion = ReadVersion(reader)
                };
            }

            header.userAndMachineName = ReadNullTerminatedString(reader);
            header.payload = ReadNullTerminatedString(reader);
            overallCRc = reader.ReadUInt32();

            return header;
        }

        /// <summary>
        /// header is a struct passed by value, so UpdateOffsetAndCRC recomputes size, offset,
        /// payloadSize and both CRCs on this copy only. The bytes therefore always carry consistent
        /// derived fields, while the caller's struct is left unchanged.
        /// </summary>
        public static byte[] SerializeTask(FileTaskHeader header)
        {
            header.UpdateOffsetAndCRC();
            byte[] data = SerializeTaskFull(header);
            byte[] crcvalue = BitConverter.GetBytes(CRCFunctions.CalculateCRC32(data));
            byte[] result = new byte[data.Length + crcvalue.Length];
            Buffer.BlockCopy(data, 0, result, 0, data.Length);
            Buffer.BlockCopy(crcvalue, 0, result, data.Length, crcvalue.Length);
            return result;
        }

        /// <summary>
        /// Writes only the 36-byte fixed part. headerCRC occupies its last four bytes, so the first
        /// 32 bytes are exactly what the header CRC covers, which is why UpdateOffsetAndCRC and
        /// CheckHeaderCRCs take 32 bytes from this output.
        /// </summary>
        private static byte[] SerializeTaskHeader(FileTaskHeader header)
        {
            using var ms = new MemoryStream();
            using var writer = new BinaryWriter(ms, Encoding.ASCII);

            writer.Write(header.size);
            writer.Write(header.structureByte);
            writer.Write(header.index);
            writer.Write((byte)0); // _padding1
            writer.Write(header.fileVersion.Major);
            writer.Write(header.fileVersion.Minor);
            writer.Write(header.fileVersion.Build);
            writer.Write(header.fileVersion.Revision);
            writer.Write((byte)header.fileVersion.Level);
            writer.Write((byte)0); // _padding2
            writer.Write((byte)header.layerType);
            writer.Write((byte)header.fileType);
            writer.Write((ushort)header.features);
            writer.Write(header.payloadOffset);
            writer.Write((ushort)0); // _padding3
            writer.Write(header.payloadSize);
            writer.Write(header.payloadCRC);
            writer.Write(header.headerCRC);

            return ms.ToArray();
        }
        /// <summary>
        /// Writes the fixed header, then the zero-terminated file name, then the raw payload bytes
        /// with no terminator; the payload's length is known only from payloadSize.
        /// </summary>
        private static byte[] SerializeTaskFull(FileTaskHeader header)
        {
            using var ms = new MemoryStream();
            using var writer = new BinaryWriter(ms, Encoding.ASCII);

            byte[] headerData = SerializeTaskHeader(header);
            writer.Write(headerData);

            WriteNullTerminated(writer, header.fileName);

            if (header.payload != null)
                writer.Write(header.payload);

            return ms.ToArray();
        }

        /// <summary>
        /// Mirrors SerializeTaskFull. The header and payload CRCs are read into the struct but not
        /// verified here; CheckHeaderCRCs and CheckPayloadCRC do that. overallCRc must be compared
        /// by the caller against a CRC32 of all but the last four bytes.
        /// </summary>
        public static FileTaskHeader DeserializeTask(byte[] data, out uint overallCRc)
        {
            FileTaskHeader header = new FileTaskHeader();

            using var ms = new MemoryStream(data);
            using var reader = new BinaryReader(ms, Encoding.ASCII);

            header.size = reader.ReadUInt32();
            header.structureByte = reader.ReadUInt16();
            header.index = reader.ReadByte();
            reader.ReadByte();

            header.fileVersion = ReadVersion(reader);

            header.layerType = (SupportedLayerType)reader.ReadByte();
            header.fileType = (StorageFileType)reader.ReadByte();
            header.features = (StorageFileFeatures)reader.ReadUInt16();

            header.payloadOffset = reader.ReadUInt16();
            reader.ReadUInt16();
            header.payloadSize = reader.ReadUInt32();
            header.payloadCRC = reader.ReadUInt32();
            header.headerCRC = reader.ReadUInt32();

            header.fileName = ReadNullTerminatedString(reader);

            // With payloadSize 0, payload stays null, matching a null payload on the writing side.
            // If the data ends early, ReadBytes returns fewer bytes and the CRC read after it
            // throws.
            if (header.payloadSize > 0)
                header.payload = reader.ReadBytes((int)header.payloadSize);
            overallCRc = reader.ReadUInt32(); // read the total file crc for trailing it

            return header;
        }
        /// <summary>
        /// Reads the 8-byte Version layout: two bytes, two ushorts, the Level byte and one padding
        /// byte that is discarded. Level is cast without checking that it is a defined enum value.
        /// </summary>
        private static Version ReadVersion(BinaryReader reader)
        {
            var version = new Version
            {
                Major = reader.ReadByte(),
                Minor = reader.ReadByte(),
                Build = reader.ReadUInt16(),
                Revision = reader.ReadUInt16(),
                Level = (EnumVersionDefinition)reader.ReadByte()
            };
            reader.ReadByte();
            return version;
        }

        /// <summary>
        /// Encoding.ASCII turns each non-ASCII character into one '?' byte, so the byte count
        /// matches what GetByteCount reports in the size calculations. A value containing a 0
        /// character would be cut short when read back.
        /// </summary>
        private static void WriteNullTerminated(BinaryWriter writer, string value)
        {
            if (!string.IsNullOrEmpty(value))
                writer.Write(Encoding.ASCII.GetBytes(value));
            writer.Write((byte)0);
        }

        /// <summary>
        /// Consumes bytes up to and including the 0 terminator, leaving the reader at the next
        /// field. If no terminator appears before the data ends, ReadByte throws
        /// EndOfStreamException.
        /// </summary>
        private static string ReadNullTerminatedString(BinaryReader reader)
        {
            var bytes = new System.Collections.Generic.List<byte>();
            byte b;
            while ((b = reader.ReadByte()) != 0)
                bytes.Add(b);
            return Encoding.ASCII.GetString(bytes.ToArray());
        }


        private static void TestSizeOffsets()
        {
        }
        /// <summary>
        /// Builds one sample of each header, serializes both, recomputes each trailing CRC from the
        /// preceding bytes and parses both back. With these values the task record is 57 bytes and
        /// the info record is 80 bytes.
        /// </summary>
        public static void Test_Serialization_Roundtrip()
        {
            var info = new FileInfoHeader
            {
                index = 0,
                createDate = 1234567890,
                supportedProducts = new[]
                {
                    new SRestriction
                    {
                        ProductId = 100,
                        MinVersion = new Version
                        {
                            Major = 1,
                            Minor = 2,
                            Build = 3,
                            Revision = 4,
                            Level = EnumVersionDefinition.Minor
                        },
                        MaxVersion = new Version
                        {
                            Major = 9,
                            Minor = 8,
                            Build = 7,
                            Revision = 6,
                            Level = EnumVersionDefinition.Minor
                        }
                    }
                },
                userAndMachineName = "user@workstation",
                payload = "THIS IS SPARTA"
            };

            info.UpdateOffsetAndCRC();

            var task = new FileTaskHeader
            {
                index = 1,
                fileType = StorageFileType.Parameter_Global,
                layerType = SupportedLayerType.UART,
                fileVersion = new Version
                {
                    Major = 1,
                    Minor = 2,
                    Build = 3,
                    Revision = 4,
                    Level = EnumVersionDefinition.Complete
                },
                features = StorageFileFeatures.FLASH_SAME_FIRMWARE | StorageFileFeatures.ENCRYPTED_FLASHING,
                fileName = "testfile.dat",
                payload = new byte[] { 0x01, 0x02, 0x03, 0x04 }
            };
            task.UpdateOffsetAndCRC();

            byte[] taskBytes = SerializeTask(task);
            byte[] infoBytes = SerializeInfo(info);

            // The last four bytes are the CRC written by SerializeTask, and CRC32 over all earlier
            // bytes should equal it; the same holds for the info record below.
            var crcTask1 = BitConverter.ToUInt32(taskBytes, taskBytes.Length - 4);
            var calcCrcTask = CRCFunctions.CalculateCRC32(taskBytes.Take(taskBytes.Length - 4).ToArray());

            var crcInfo1 = BitConverter.ToUInt32(infoBytes, infoBytes.Length - 4);
            var calcCrcInfo = CRCFunctions.CalculateCRC32(infoBytes.Take(infoBytes.Length - 4).ToArray());

            var parsedTask = DeserializeTask(taskBytes, out var overall);
            var parsedInfo = DeserializeInfo(infoBytes, out var overallInfoCRC);

            for (int i = 0; i < task.payload.Length; i++)
            {

            }

            for (int i = 0; i < info.supportedProducts.Length; i++)
            {

            }

        }

        #region "public data structures"
        /// <summary>
        /// Stored in the task header as one byte.
        /// </summary>
        public enum StorageFileType : byte
        {
            Firmware_Application = 1,
            Parameter_Global = 20,

        }

        /// <summary>
        /// Values follow declaration order, so Major is 1, Minor 2 and Build 3; a Version stores
        /// the value as one byte.
        /// </summary>
        public enum EnumVersionDefinition : byte
        {
            Complete = 0,
            Major,
            Minor,
            Build,
        }

        /// <summary>
        /// Marked as flags, but the serializer writes the value as a single byte whatever bits are
        /// set.
        /// </summary>
        [Flags]
        public enum SupportedLayerType : byte
        {
            None = 0,
            LIN = 1,
            UART = 2,

        }

        /// <summary>
        /// Eight bytes in both marshalled and serialized form; the serializer always writes 0 for
        /// _padding and ReadVersion discards that byte.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        public struct Version
        {
            public byte Major;
            public byte Minor;
            public ushort Build;
            public ushort Revision;
            public EnumVersionDefinition Level;
            private byte _padding; // for memory aligment

        }
        /// <summary>
        /// Twenty bytes per entry: the id followed by the two versions.
        /// CalculateTotalSizeInfoHeader uses the marshalled size, which must stay equal to the 20
        /// bytes SerializeInfoFull writes for each entry.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        public struct SRestriction
        {
            public uint ProductId;
            public Version MinVersion;
            public Version MaxVersion;
        }
        /// <summary>
        /// Bit flags combined with | and written as a ushort; the test header combines bits 1 and 2
        /// into the value 6.
        /// </summary>
        [Flags]
        public enum StorageFileFeatures : ushort
        {
            NONE = 0,
            BOOTLOADER_FLASHING = 1 << 0,
            FLASH_SAME_FIRMWARE = 1 << 1,
            ENCRYPTED_FLASHING = 1 << 2
        }



        /// <summary>
        /// The fields up to _padding2 form the 24-byte fixed block; the array and strings are
        /// variable-length and follow it in the serialized bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        public struct FileInfoHeader
        {
            /// <summary>
            /// Total serialized length including the trailing CRC, set by UpdateOffsetAndCRC.
            /// </summary>
            public uint size;
            public ushort structureByte;
            public byte index;
            public byte _padding1;
            public ulong createDate;
            public ushort supportedProductsCount;
            public ushort payloadOffset;                 // Offset from the beginning of these bytes
            public ushort payloadSize;                 // Used for storing the payload

            public ushort _padding2;
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 5)]
            public SRestriction[] supportedProducts;
            public string userAndMachineName;
            public string payload;

            /// <summary>
            /// Derives the count, size, payloadOffset and payloadSize fields from the array and
            /// strings, and must run before SerializeInfo. The count is set before size because
            /// CalculateTotalSizeInfoHeader reads it. This struct holds no CRC field; SerializeInfo
            /// computes the CRC and appends it.
            /// </summary>
            public void UpdateOffsetAndCRC()
            {
                structureByte = 0x0000; //0x0000 will be the first structure
                supportedProductsCount = (ushort)(supportedProducts?.Length ?? 0);
                // This first payloadSize is a character count. It is overwritten below with the
                // byte count plus terminator, and nothing in between reads it.
                payloadSize = (ushort)(payload?.Length ?? 0);

                size = CalculateTotalSizeInfoHeader(in this);

                // Compute payloadOffset: right after all supportedProducts structs
                int supportedProductsSize = 24; // Base size of the header
                if (supportedProducts != null)
                {

                    int restrictionSize = Marshal.SizeOf<SRestriction>();
                    supportedProductsSize += supportedProductsCount * restrictionSize;
                }

                supportedProductsSize += Encoding.ASCII.GetByteCount(userAndMachineName ?? "") + 1; // +1 for null terminator
                // Example from the test: 24 + 1 * 20 + 17 = 61, the offset at which the payload
                // string begins in the serialized bytes.
                payloadOffset = (ushort)(supportedProductsSize);
                // Counts the terminator, giving 15 for "THIS IS SPARTA"; the ushort cast keeps
                // only the low 16 bits of larger counts.
                payloadSize = (ushort)(Encoding.ASCII.GetByteCount(payload ?? "") + 1); // +1 for null terminator
            }
        }
        /// <summary>
        /// The fixed part is 36 bytes, from size through headerCRC; fileName and payload follow it
        /// when serialized.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 4)]
        public struct FileTaskHeader
        {
            public uint size;
            public ushort structureByte;
            public byte index;
            public byte _padding1;
            public Version fileVersion;
            public SupportedLayerType layerType;
            public StorageFileType fileType;
            public StorageFileFeatures features;
            public ushort payloadOffset;
            public ushort _padding2;
            public uint payloadSize;
            public uint payloadCRC;
            public uint headerCRC;
            public string fileName;
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 11)]
            public byte[] payload;

            /// <summary>
            /// Recomputes the CRC32 over the first 32 serialized bytes of the current fields and
            /// compares it with the stored headerCRC, so any field changed after UpdateOffsetAndCRC
            /// makes the check fail.
            /// </summary>
            public bool CheckHeaderCRCs()
            {
                return CheckHeaderCRCs(this.headerCRC);
            }
            public bool CheckHeaderCRCs(uint headerCRCValue)
            {
                var crc = CRCFunctions.CalculateCRC32(StorageFile.SerializeTaskHeader(this).Take(32).ToArray());
                return crc == headerCRCValue;
            }
            public bool CheckPayloadCRC()
            {
                return CheckPayloadCRC(this.payloadCRC);
            }
            /// <summary>
            /// A null payload counts as CRC 0, so it matches only a stored value of 0. Both sides
            /// are cast to int, which compares the same bits as a uint comparison.
            /// </summary>
            public bool CheckPayloadCRC(uint payloadCRCValue)
            {
                return unchecked((int)(payload != null ? CRCFunctions.CalculateCRC32(payload) : 0)) == unchecked((int)payloadCRCValue);
            }
            /// <summary>
            /// Order matters: payloadSize, size, payloadCRC and payloadOffset all lie within the 32
            /// bytes covered by headerCRC, so they must be set before headerCRC is computed last.
            /// </summary>
            public void UpdateOffsetAndCRC()
            {
                structureByte = 0x0000; //0x0000 will be the first structure
                payloadSize = (uint)(payload?.Length ?? 0);
                // For the test header, size becomes 36 + 13 + 4 + 4 = 57.
                size = CalculateTotalSizeTaskHeader(in this);
                // Compute crc
                payloadCRC = unchecked((uint)(payload != null ? CRCFunctions.CalculateCRC32(payload) : 0));

                int offset = 36;  // We say payload is added after the header, not really helpful, but hey
                // With "testfile.dat", offset is 36 + 13 = 49, where the payload starts in the
                // serialized bytes.
                offset += Encoding.ASCII.GetByteCount(fileName ?? "") + 1;

                payloadOffset = (ushort)offset;

                // compute header crc
                headerCRC = CRCFunctions.CalculateCRC32(StorageFile.SerializeTaskHeader(this).Take(32).ToArray());
            }
        }


        #endregion

        #region "private declarations"

        private const int MAX_PAYLOAD_SIZE = 200000;
        /// <summary>
        /// Byte length of the fixed FileInfoHeader block, from size through _padding2.
        /// </summary>
        private const ushort FIXED_INFO_HEADER_SIZE = 24;
        /// <summary>
        /// Byte length of the fixed FileTaskHeader block, from size through headerCRC.
        /// </summary>
        private const ushort FIXED_TASK_HEADER_SIZE = 36;

        #endregion
    }

}
#endregion
