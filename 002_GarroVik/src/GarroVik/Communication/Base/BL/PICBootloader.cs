/*
 * Talks to a PIC serial bootloader over an IPortWrapper. Commands are framed as escaped,
 * CRC-checked packets, sent after an STX echo handshake, and the escaped answers are decoded;
 * flash, EEPROM, config-fuse and run operations are built on top of that. Every operation goes
 * through TransferData, which builds the packet with BuildBootloaderCommand, sets a timeout from
 * the packet length and retries TransferRawPacket; that method calls SendReadSTXEcho and then
 * ReadEscapedRawDataPacket, which rests on ReadRawDataPacket. GetBootloaderInfo has to come first:
 * it configures the port, parses the info answer, reads the device ID and looks the part up in the
 * dictionaries the constructors fill. Each method taking a StructBootloaderInfo casts its
 * SpecificBootloaderInfo back to StructPICBootloaderInfo and takes sizes, address ranges and
 * packet limits from it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Base.BL
{
    /// <summary>
    /// PIC bootloader (ported from PICBootloader.vb), base of PICOnCANBootloaderHSBUS and the
    /// bootloader PICFlasher drives. Packets are STX, command, payload, CRC-16/CCITT (0x1021, start 0,
    /// little-endian, over command and payload), ETX; STX/ETX/DLE inside a packet are escaped with
    /// DLE. Before a packet the bootloader is synchronised by sending STX until it echoes STX. The
    /// device database holds the PIC18F44K22/45K22/46K22.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class PICBootloader : UnknownBootloader
    {
        /// <summary>
        /// Used as a count rather than a sleep: SendReadSTXEcho makes 0..10, so 11, STX attempts
        /// with it, both junk-byte warning thresholds use it, and CalculateReceiveTimeout
        /// multiplies by it.
        /// </summary>
        private const int WAIT_THREAD_SLEEP_TIME = 10;
        /// <summary>
        /// Only used as the ×1000 factor in CalculateReceiveTimeout.
        /// </summary>
        private const int TIMEOUT_PARAMETER_COMMIT = 1000;
        /// <summary>
        /// Added on top of the computed transfer time in TransferData before the 250 ms floor is
        /// applied.
        /// </summary>
        private const int DISCONNECT_DELAY = 500;
        /// <summary>
        /// Read timeout for each single STX sync attempt; SendReadSTXEcho puts the previous timeout
        /// back in its finally block.
        /// </summary>
        private const int SYNC_WAIT_TIME = 50;
        /// <summary>
        /// Sleep before a read of 64 (0x40) or more bytes in ReadRawDataPacket, so that a large
        /// answer has time to arrive.
        /// </summary>
        private const int BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT = 150;
        /// <summary>
        /// Lower bound for the TransferData timeout, and the whole timeout when no answer bytes are
        /// expected.
        /// </summary>
        private const int BOOTLOADER_COMMAND_TIMEOUT_GENERAL = 250;

        /// <summary>
        /// Tag passed to the debug logger by Debug().
        /// </summary>
        private static readonly string C_DEBUG_NAME = "PICBOOTLOADER";

        #region Enumerations & Structures

        /// <summary>
        /// Holds the same three values as the byte constants further down; the packet code uses
        /// those constants.
        /// </summary>
        private enum EControlCharaters : byte
        {
            CTRL_STX_START_OF_TEXT = 0x0F,
            CTRL_ETX_END_OF_TEXT = 0x04,
            CTRL_DLE_DATA_LINK_ESCAPE = 0x05,
        }

        /// <summary>
        /// Logical command identifiers whose numbers are not the wire bytes. BuildBootloaderCommand
        /// maps them, for example CMD_READ_FLASH_MEMORY (4) goes out as 0x01, and both info
        /// commands go out as 0x00.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public enum enBootloaderCommands
        {
            CMD_READ_BOOTLOADER_INFO_PIC16 = 0,
            CMD_READ_BOOTLOADER_INFO_PIC18 = 1,
            CMD_READ_EEPROM = 2,
            CMD_WRITE_EEPROM = 3,
            CMD_READ_FLASH_MEMORY = 4,
            CMD_READ_FLASH_MEMORY_CRC = 5,
            CMD_WRITE_FLASH_MEMORY = 6,
            CMD_ERASE_FLASH_MEMORY = 7,
            CMD_WRITE_CONFIG_FUSES = 8,
            CMD_RUN_APPLICATION_FIRMWARE = 9,
        }

        /// <summary>
        /// Chooses the range ReadFlashMemory walks: all flash, all flash except chunks that start
        /// inside the bootloader area, or only that area.
        /// </summary>
        public enum enFlashMemoryArea
        {
            OVERALL_FLASH_MEMORY = 0,
            EXCLUDE_BOOTLOADER = 1,
            BOOTLOADER_ONLY = 2,
        }

        /// <summary>
        /// The number comes from the low nibble of info byte 5. Cast to int, it is the first key of
        /// both device dictionaries; the second field of each database string uses the same numbers
        /// (4 = MCU_MODEL_PIC18).
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public enum enMCU_Model
        {
            MCU_MODEL_UNKNOWN = 0,
            MCU_MODEL_BASELINE = 1,
            MCU_MODEL_PIC16 = 2,
            MCU_MODEL_PIC17 = 3,
            MCU_MODEL_PIC18 = 4,
            MCU_MODEL_PIC24 = 5,
            MCU_MODEL_dsPIC30 = 6,
            MCU_MODEL_dsPIC33 = 7,
            MCU_MODEL_PIC32 = 8,
        }

        /// <summary>What the bootloader info answer holds, with the device database entry of the part.</summary>
        public struct StructPICBootloaderInfo
        {
            /// <summary>
            /// Major and minor come from info bytes 2 and 3; the build part is always 0.
            /// </summary>
            public Version BootloaderVersion;
            /// <summary>
            /// Size of the bootloader area, from info bytes 0–1 little-endian; EndBootAddress adds
            /// it to StartBootAddress.
            /// </summary>
            public int BootblockBytes;
            /// <summary>
            /// Drives every family switch in this class. GetBootloaderInfo only goes on for PIC18,
            /// PIC24 and PIC32.
            /// </summary>
            public enMCU_Model FamilyID;
            /// <summary>
            /// Twelve bits: info byte 4 is bits 0–7 and the high nibble of byte 5 is bits 8–11.
            /// </summary>
            public uint CommandMask;
            /// <summary>
            /// 24-bit start of the bootloader area, from info bytes 6–8 little-endian.
            /// </summary>
            public int StartBootAddress;
            /// <summary>
            /// For PIC18/24/32 this is filled from the device ID words read from flash; only a
            /// 12-byte PIC16 answer carries it inside the info.
            /// </summary>
            public int DeviceID;
            /// <summary>
            /// Stays a default (all-zero) struct unless GetBootloaderInfo finds the family and
            /// device in the database.
            /// </summary>
            public StructDeviceDatabase DeviceDB;
            /// <summary>
            /// Left null when the database has no config word list for the device.
            /// </summary>
            public List<StructConfigWords> ConfigWords;

            /// <summary>
            /// Exclusive end of the bootloader area. Example: start 0xFC00 plus 1024 bytes gives
            /// 0x10000 (65536). ReadFlashMemory compares it with "&lt;".
            /// </summary>
            public int EndBootAddress
            {
                get { return this.StartBootAddress + this.BootblockBytes; }
            }

            /// <summary>
            /// Converts address spans into byte counts: 2 for PIC16 and PIC24, 1 for every other
            /// family.
            /// </summary>
            public int BytesPerAddressFlash
            {
                get
                {
                    switch (this.FamilyID)
                    {
                        case enMCU_Model.MCU_MODEL_PIC16: return 2;
                        case enMCU_Model.MCU_MODEL_PIC18: return 1;
                        case enMCU_Model.MCU_MODEL_PIC24: return 2;
                        case enMCU_Model.MCU_MODEL_PIC32: return 1;
                        default: return 1;
                    }
                }
            }

            /// <summary>
            /// Gets ANDed with BlankValue in EraseFlashMemory to form the erased word value, for
            /// example 0x3FFF for PIC16.
            /// </summary>
            public int FlashWordMask
            {
                get
                {
                    switch (this.FamilyID)
                    {
                        case enMCU_Model.MCU_MODEL_PIC16: return 0x3FFF;
                        case enMCU_Model.MCU_MODEL_PIC18: return 0xFFFF;
                        case enMCU_Model.MCU_MODEL_PIC24: return 0xFFFFFF;
                        case enMCU_Model.MCU_MODEL_PIC32: return unchecked((int)0xFFFFFFFF);
                        default: return 0xFFFF;
                    }
                }
            }

            /// <summary>
            /// Width of a config word per family; unchecked((int)0xFFFFFFFF) is -1 as an int.
            /// </summary>
            public int ConfigWordMask
            {
                get
                {
                    switch (this.FamilyID)
                    {
                        case enMCU_Model.MCU_MODEL_PIC16: return 0xFF;
                        case enMCU_Model.MCU_MODEL_PIC18: return 0xFF;
                        case enMCU_Model.MCU_MODEL_PIC24: return 0xFFFF;
                        case enMCU_Model.MCU_MODEL_PIC32: return unchecked((int)0xFFFFFFFF);
                        default: return 0xFF;
                    }
                }
            }

            /// <summary>All bits set (-1 as int, as in the VB code).</summary>
            public int BlankValue
            {
                get { return unchecked((int)0xFFFFFFFF); }
            }

            /// <summary>
            /// Bit 0x100 of CommandMask, which comes from bit 4 of info byte 5. When it is set,
            /// packets need MAC bytes and the packet limit shrinks by 43 more bytes.
            /// </summary>
            public bool HasEncryption
            {
                get { return (this.CommandMask & 0x100) != 0; }
            }

            /// <summary>
            /// False only for a PIC16 whose CommandMask bit 0 is clear. In that case
            /// EraseFlashMemory writes blank words instead of sending erase commands.
            /// </summary>
            public bool HasEraseFlashCommand
            {
                get { return !(this.FamilyID == enMCU_Model.MCU_MODEL_PIC16 && (this.CommandMask & 0x1) == 0); }
            }

            public int MaxPacketSize
            {
                get { return GetMaxPacketSize(); }
            }

            /// <summary>
            /// Largest packet for the bootloader, derived from the size of the bootloader area. The
            /// PIC18 example is in the default branch.
            /// </summary>
            private int GetMaxPacketSize()
            {
                switch (this.FamilyID)
                {
                    // PIC16 uses a fixed 90 bytes, whatever the bootloader area is.
                    case enMCU_Model.MCU_MODEL_PIC16:
                        return 90;
                    case enMCU_Model.MCU_MODEL_PIC24:
                    case enMCU_Model.MCU_MODEL_dsPIC30:
                    case enMCU_Model.MCU_MODEL_dsPIC33:
                        // PIC24/dsPIC: an area larger than 0xFFFF bytes caps at 0x7000; otherwise
                        // the area minus 1024. Example: 0x2000 gives 0x1C00.
                        return (this.EndBootAddress - this.StartBootAddress) > 0xFFFF ? 0x7000 : this.EndBootAddress - this.StartBootAddress - 1024;
                    case enMCU_Model.MCU_MODEL_PIC32:
                        // PIC32 leaves 2048 bytes of the area unused. An area below 2048 gives a
                        // negative size.
                        return this.EndBootAddress - this.StartBootAddress - 2048;
                    default:
                        {
                            // PIC18 and the other families: the area minus 16, or minus 59 with
                            // encryption. Example: 1024 gives 1008, or 965 when encrypted.
                            int iExtraPacketDataSize = 16;
                            if (this.HasEncryption)
                            {
                                iExtraPacketDataSize += 43;
                            }
                            return this.EndBootAddress - this.StartBootAddress - iExtraPacketDataSize;
                        }
                }
            }
        }

        /// <summary>One part of the device database (19 comma-separated entries in the database string).</summary>
        public struct StructDeviceDatabase
        {
            /// <summary>
            /// Matches the value ReadDeviceID4PIC18_PIC24_PIC32 decodes, and is the second key of
            /// the dictionaries.
            /// </summary>
            public int DeviceID;
            public enMCU_Model FamilyID;
            /// <summary>
            /// Only shown through ToString and error messages.
            /// </summary>
            public string PartName;
            /// <summary>
            /// Divisor for PIC24 word counts and address steps.
            /// </summary>
            public int BytePerWordFlash;
            /// <summary>
            /// In address units; multiplied by BytesPerAddressFlash it gives the bytes per write
            /// block. For the PIC18 entries that is 64 × 1 = 64.
            /// </summary>
            public int WriteFlashBlockSize;
            /// <summary>
            /// Step of the erase loop in EraseFlashMemory. PIC16 writes without an erase command
            /// also align to it.
            /// </summary>
            public int EraseFlashBlockSize;
            /// <summary>
            /// Start of flash. The loops treat EndFlash as exclusive, while
            /// ConvertHexFileAddressToDeviceAddress includes it.
            /// </summary>
            public long StartFlash;
            public long EndFlash;
            /// <summary>
            /// EEPROM range. A positive EndEE enables the EEPROM methods, and EndEE − StartEE is
            /// the EEPROM size (1024 bytes for 672, 256 for 680 and 688).
            /// </summary>
            public long StartEE;
            public long EndEE;
            /// <summary>
            /// User ID range, only consulted by ConvertHexFileAddressToDeviceAddress.
            /// </summary>
            public long StartUser;
            public long EndUser;
            /// <summary>
            /// Config range. It decides HasConfigAsFlash versus HasConfigAsFuses by comparing
            /// against EndFlash.
            /// </summary>
            public int StartConfig;
            public int EndConfig;
            public int StartDeviceID;
            public int EndDeviceID;
            public int DeviceIDMask;
            public long StartGPR;
            public long EndGPR;

            /// <summary>
            /// Parses the 19 fields in the order the struct declares them. Example:
            /// "672,4,PIC18F46K22,…" gives DeviceID 672, family PIC18, WriteFlashBlockSize 64 and
            /// EndFlash 65536. int.Parse throws on a non-integer field or an out-of-range field, so
            /// the long fields also accept only int-range values.
            /// </summary>
            public StructDeviceDatabase(string sDatabaseString) : this()
            {
                // Split(',') keeps empty fields. A trailing comma therefore makes 20 entries,
                // which throws.
                string[] asEntries = sDatabaseString.Split(',');
                if (asEntries.Length != 19)
                {
                    throw new Exception("Database string not correct for StructDeviceDatabase. Requires 19 entries separated by colons in a pre-defined order.");
                }
                this.DeviceID = int.Parse(asEntries[0]);
                this.FamilyID = (enMCU_Model)int.Parse(asEntries[1]);
                this.PartName = asEntries[2];
                this.BytePerWordFlash = int.Parse(asEntries[3]);
                this.WriteFlashBlockSize = int.Parse(asEntries[4]);
                this.EraseFlashBlockSize = int.Parse(asEntries[5]);
                this.StartFlash = int.Parse(asEntries[6]);
                this.EndFlash = int.Parse(asEntries[7]);
                this.StartEE = int.Parse(asEntries[8]);
                this.EndEE = int.Parse(asEntries[9]);
                this.StartUser = int.Parse(asEntries[10]);
                this.EndUser = int.Parse(asEntries[11]);
                this.StartConfig = int.Parse(asEntries[12]);
                this.EndConfig = int.Parse(asEntries[13]);
                this.StartDeviceID = int.Parse(asEntries[14]);
                this.EndDeviceID = int.Parse(asEntries[15]);
                this.DeviceIDMask = int.Parse(asEntries[16]);
                this.StartGPR = int.Parse(asEntries[17]);
                this.EndGPR = int.Parse(asEntries[18]);
            }

            /// <summary>
            /// An EndEE of 0 means the part has no EEPROM. ReadEEPROM, WriteEEPROM and EraseEEPROM
            /// then return BL_ERROR_NO_EEPROM_STORAGE_AVAILABLE.
            /// </summary>
            public bool HasEEPROM
            {
                get { return this.EndEE > 0; }
            }

            public bool HasUserMemory
            {
                get { return this.EndUser > 0; }
            }

            /// <summary>
            /// PIC16 is always false. Elsewhere: config lies inside flash when StartConfig &lt;
            /// EndFlash and EndConfig ≤ EndFlash. The non-short-circuit &amp; binds tighter than
            /// &amp;&amp;, so both comparisons form one operand. EraseFlashMemory then keeps the
            /// top erase block.
            /// </summary>
            public bool HasConfigAsFlash
            {
                get
                {
                    if (this.FamilyID == enMCU_Model.MCU_MODEL_PIC16) return false;
                    return this.EndConfig > 0 && this.StartConfig < this.EndFlash & this.EndConfig <= this.EndFlash;
                }
            }

            /// <summary>
            /// For the PIC18 entries StartConfig 3145728 and EndConfig 3145742 are both ≥ EndFlash
            /// 65536, so this is true and HasConfigAsFlash is false.
            /// </summary>
            public bool HasConfigAsFuses
            {
                get
                {
                    if (this.FamilyID == enMCU_Model.MCU_MODEL_PIC16) return false;
                    return this.EndConfig > 0 && this.StartConfig >= this.EndFlash & this.EndConfig >= this.EndFlash;
                }
            }

            /// <summary>
            /// True when either layout applies, which needs EndConfig &gt; 0 and a non-PIC16
            /// family.
            /// </summary>
            public bool HasConfig
            {
                get { return this.HasConfigAsFuses | this.HasConfigAsFlash; }
            }

            /// <summary>
            /// The PIC16 test repeats what HasConfigAsFuses already rules out, so this equals
            /// HasConfigAsFuses.
            /// </summary>
            public bool HasConfigReadCommand
            {
                get { return this.HasConfigAsFuses & this.FamilyID != enMCU_Model.MCU_MODEL_PIC16; }
            }

            /// <summary>
            /// Appears in the exception InitDeviceDatabaseData throws for a duplicate entry.
            /// </summary>
            public override string ToString()
            {
                return string.Format("FamilyID: {0}, DeviceID {1}, PartName: {2}", this.FamilyID, this.DeviceID, this.PartName);
            }
        }

        /// <summary>One configuration word of a part (6 comma-separated entries).</summary>
        public struct StructConfigWords
        {
            /// <summary>
            /// DeviceID and FamilyID pick the list in dicDeviceDatabaseConfigBits that this entry
            /// joins.
            /// </summary>
            public int DeviceID;
            public enMCU_Model FamilyID;
            public string ConfigName;
            /// <summary>
            /// Config address as a plain number, in the same space as StartConfig..EndConfig.
            /// </summary>
            public int Address;
            public int DefaultValue;
            /// <summary>
            /// Mask of the bits the part implements. Example: CONFIG4L has default 133 and mask
            /// 197.
            /// </summary>
            public int ImplementedBits;

            /// <summary>
            /// Parses the 6 fields in declared order and throws for any other count or a
            /// non-integer number.
            /// </summary>
            public StructConfigWords(string sDatabaseString) : this()
            {
                string[] asEntries = sDatabaseString.Split(',');
                if (asEntries.Length != 6)
                {
                    throw new Exception("Database string not correct for StructConfigWordsDatabase. Requires 6 entries separated by colons in a pre-defined order.");
                }
                this.DeviceID = int.Parse(asEntries[0]);
                this.FamilyID = (enMCU_Model)int.Parse(asEntries[1]);
                this.ConfigName = asEntries[2];
                this.Address = int.Parse(asEntries[3]);
                this.DefaultValue = int.Parse(asEntries[4]);
                this.ImplementedBits = int.Parse(asEntries[5]);
            }

            public override string ToString()
            {
                return string.Format("FamilyID: {0}, DeviceID {1}, Address: {2}", this.FamilyID, this.DeviceID, this.Address);
            }
        }

        #endregion

        #region Member variables and commands

        /// <summary>
        /// Family (int) → DeviceID → part. Filled only by InitDeviceDatabaseData and read by
        /// GetBootloaderInfo.
        /// </summary>
        private Dictionary<int, Dictionary<int, StructDeviceDatabase>> dicDeviceDatabaseDevices = new Dictionary<int, Dictionary<int, StructDeviceDatabase>>();
        /// <summary>
        /// Family (int) → DeviceID → list of config words, in the order they were added.
        /// </summary>
        private Dictionary<int, Dictionary<int, List<StructConfigWords>>> dicDeviceDatabaseConfigBits = new Dictionary<int, Dictionary<int, List<StructConfigWords>>>();

        /// <summary>Synchronise with an STX echo before each packet.</summary>
        private bool UseSTXEcho { get; set; } = true;

        private const bool C_PIC16_SUPPORT_ENABLED = false;
        /// <summary>
        /// Packet framing bytes. Inside a packet, any byte equal to one of these three is sent with
        /// a DLE (0x05) in front, and the reader drops the DLE again.
        /// </summary>
        private const byte CTRL_STX_START_OF_TEXT = 0x0F;
        private const byte CTRL_ETX_END_OF_TEXT = 0x04;
        private const byte CTRL_DLE_DATA_LINK_ESCAPE = 0x05;
        /// <summary>
        /// Wire command bytes. Note that CMD_WRITE_FLASH_MEMORY 0x04 equals ETX and CMD_READ_EEPROM
        /// 0x05 equals DLE, so these bytes are escaped both in requests and in the command echoes
        /// of answers.
        /// </summary>
        private const byte CMD_READ_BOOTLOADER_INFO = 0x00;
        /// <summary>
        /// Info answer lengths. GetBootloaderInfo always asks for the 10-byte PIC18 form.
        /// </summary>
        private const int CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH = 12;
        private const int CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH = 10;
        private const byte CMD_READ_FLASH_MEMORY = 0x01;
        /// <summary>
        /// Each *_LENGTH counts the command byte, so LENGTH − 1 is the payload size: here 6 bytes,
        /// made of a 3-byte address, a 0 byte and a 2-byte count.
        /// </summary>
        private const int CMD_READ_FLASH_MEMORY_LENGTH = 7;
        private const byte CMD_READ_FLASH_MEMORY_CRC = 0x02;
        private const int CMD_READ_FLASH_MEMORY_CRC_LENGTH = 7;
        private const byte CMD_ERASE_FLASH_MEMORY = 0x03;
        /// <summary>
        /// 5 payload bytes: address, 0 and a one-byte block count.
        /// </summary>
        private const int CMD_ERASE_FLASH_MEMORY_LENGTH = 6;
        private const byte CMD_WRITE_FLASH_MEMORY = 0x04;
        /// <summary>
        /// The *_WITHOUT_DATA lengths are also one above the fixed payload header that comes before
        /// the data (5 bytes here, 6 for EEPROM).
        /// </summary>
        private const int CMD_WRITE_FLASH_MEMORY_LENGTH_WITHOUT_DATA = 6;
        private const byte CMD_READ_EEPROM = 0x05;
        private const int CMD_READ_EEPROM_LENGTH = 7;
        private const byte CMD_WRITE_EEPROM = 0x06;
        private const int CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA = 7;
        private const byte CMD_WRITE_CONFIG_FUSES = 0x07;
        private const int CMD_WRITE_CONFIG_FUSES_LENGTH_WITHOUT_DATA = 6;
        private const byte CMD_RUN_APPLICATION_FIRMWARE = 0x08;

        #endregion

        /// <summary>
        /// Both constructors fill the device database, so a lookup works on any instance.
        /// </summary>
        public PICBootloader(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
            InitDeviceDatabaseData();
        }

        public PICBootloader(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
            : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            InitDeviceDatabaseData();
        }

        /// <summary>The read timeout goes to the port as well.</summary>
        public override int ReadTimeout
        {
            get { return base.ReadTimeout; }
            // Besides the base value the setter also sets the port's timeout when a port exists;
            // SendReadSTXEcho relies on this to shorten the port timeout during sync.
            set
            {
                base.ReadTimeout = value;
                if (this.Serial != null)
                {
                    this.Serial.ReadTimeout = value;
                }
            }
        }

        /// <summary>
        /// Rebuilds both dictionaries from scratch, so calling it again drops nothing but also adds
        /// no duplicates. A repeated family/DeviceID pair in the device list throws. Repeated
        /// config words are simply added to the list.
        /// </summary>
        private void InitDeviceDatabaseData()
        {
            this.dicDeviceDatabaseDevices = new Dictionary<int, Dictionary<int, StructDeviceDatabase>>();
            this.dicDeviceDatabaseConfigBits = new Dictionary<int, Dictionary<int, List<StructConfigWords>>>();

            var lstDeviceDatabase = new List<StructDeviceDatabase>
            {
                new StructDeviceDatabase("672,4,PIC18F46K22,2,64,64,0,65536,15728640,15729664,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,3896"),
                new StructDeviceDatabase("680,4,PIC18F45K22,2,64,64,0,32768,15728640,15728896,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,1536"),
                new StructDeviceDatabase("688,4,PIC18F44K22,2,64,64,0,16384,15728640,15728896,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,768"),
            };
            // Groups parts by family first: all three entries are family 4 (PIC18), so one inner
            // dictionary holds 672, 680 and 688.
            foreach (StructDeviceDatabase oEntry in lstDeviceDatabase)
            {
                if (!this.dicDeviceDatabaseDevices.TryGetValue((int)oEntry.FamilyID, out var dicFamily))
                {
                    dicFamily = new Dictionary<int, StructDeviceDatabase>();
                    this.dicDeviceDatabaseDevices.Add((int)oEntry.FamilyID, dicFamily);
                }
                if (dicFamily.ContainsKey(oEntry.DeviceID))
                {
                    throw new Exception("Device entry already available in DeviceDataBase: " + oEntry.ToString());
                }
                dicFamily.Add(oEntry.DeviceID, oEntry);
            }

            var lstConfigWordsDB = new List<StructConfigWords>();
            // 672 and 680 get identical config word lists.
            foreach (int iDevice in new[] { 672, 680 })
            {
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG1H,3145729,37,255"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG2L,3145730,31,31"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG2H,3145731,63,63"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG3H,3145733,191,191"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG4L,3145734,133,197"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG5L,3145736,15,15"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG5H,3145737,192,192"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG6L,3145738,15,15"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG6H,3145739,224,224"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG7L,3145740,15,15"));
                lstConfigWordsDB.Add(new StructConfigWords(iDevice + ",4,CONFIG7H,3145741,64,64"));
            }
            // 688 differs from 672 and 680 only in CONFIG5L, CONFIG6L and CONFIG7L, where its
            // default and implemented bits are 3 instead of 15.
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG1H,3145729,37,255"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG2L,3145730,31,31"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG2H,3145731,63,63"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG3H,3145733,191,191"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG4L,3145734,133,197"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG5L,3145736,3,3"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG5H,3145737,192,192"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG6L,3145738,3,3"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG6H,3145739,224,224"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG7L,3145740,3,3"));
            lstConfigWordsDB.Add(new StructConfigWords("688,4,CONFIG7H,3145741,64,64"));
            // Inner lists are created on first use, so each device gets its own list, in the order
            // above.
            foreach (StructConfigWords oConfigWordsEntry in lstConfigWordsDB)
            {
                if (!this.dicDeviceDatabaseConfigBits.TryGetValue((int)oConfigWordsEntry.FamilyID, out var dicFamily))
                {
                    dicFamily = new Dictionary<int, List<StructConfigWords>>();
                    this.dicDeviceDatabaseConfigBits.Add((int)oConfigWordsEntry.FamilyID, dicFamily);
                }
                if (!dicFamily.TryGetValue(oConfigWordsEntry.DeviceID, out var lstEntries))
                {
                    lstEntries = new List<StructConfigWords>();
                    dicFamily.Add(oConfigWordsEntry.DeviceID, lstEntries);
                }
                lstEntries.Add(oConfigWordsEntry);
            }
        }

        #region Port and packets

        /// <summary>Opens the port if needed and sets 115200 8N1 without DTR.</summary>
        public override SCommunicationError InitSerialInterface()
        {
            // The base call runs first; if it reports an error, the port is left untouched and
            // that error is returned.
            SCommunicationError oError = base.InitSerialInterface();
            if (oError.IsError)
            {
                return oError;
            }
            try
            {
                // Pending bytes from an earlier exchange are dropped before the line settings
                // change, so they cannot be read as part of the next answer.
                this.Serial.DiscardOutBuffer();
                this.Serial.DiscardInBuffer();
                this.Serial.DtrEnable = false;
                this.Serial.BaudRate = 115200;
                this.Serial.Parity = System.IO.Ports.Parity.None;
                this.Serial.DataBits = 8;
                this.Serial.StopBits = System.IO.Ports.StopBits.One;
                // The timeouts come from the base fields. ReadTimeout and SetTimeout change them
                // later.
                this.Serial.ReadTimeout = this.iTimeoutRead;
                this.Serial.WriteTimeout = this.iTimeoutWrite;
            }
            catch (Exception e)
            {
                Debug(-1, "InitSerialInterface()", e);
                return new SCommunicationError(ECommunicationError.COMERR_UNKNOWN, e);
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.PIC;
        }

        /// <summary>Sends the packet (after the STX synchronisation, without its own STX) and reads the escaped answer packet.</summary>
        internal SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, ref byte[] aPacketToReceive, int iBytesToReceive, bool bReceivePacketIncludesCRC = true)
        {
            // Counts bytes from the echo or from the answer. TransferData compares it with the
            // packet length it expects.
            int iBytesRead = 0;
            bool bUsedSTXEcho = false;
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            bool bTransferTryout = false;
            try
            {
                // Up to TransferRetriesRawPacket + 1 sends of the same packet; the loop stops at
                // the first attempt that returns bytes without error.
                int iTransferRetries = this.TransferRetriesRawPacket;
                for (int iTransferCount = 0; iTransferCount <= iTransferRetries; iTransferCount++)
                {
                    // Leftovers from a failed attempt are dropped so the next read starts clean.
                    this.Serial.DiscardInBuffer();
                    this.Serial.DiscardOutBuffer();
                    if (!this.UseSTXEcho)
                    {
                        // Without the echo handshake the whole packet goes out, including its
                        // leading STX, but only iBytesToSend bytes of it.
                        this.Serial.Write(aPacketToSend, 0, iBytesToSend);
                    }
                    else
                    {
                        // A sync failure returns at once, with no further attempt in this loop. On
                        // success the count (one byte) stays in iBytesRead.
                        oCommError = SendReadSTXEcho();
                        iBytesRead = oCommError.AffectedDataBytesOrElements;
                        if (oCommError.IsError)
                        {
                            return oCommError;
                        }
                        // Index 0 is skipped because the sync already sent the STX and the
                        // bootloader echoed it; the rest goes out using aPacketToSend.Length, not
                        // iBytesToSend.
                        this.Serial.Write(aPacketToSend, 1, aPacketToSend.Length - 1);
                        bUsedSTXEcho = true;
                    }

                    if (iBytesToReceive > 0)
                    {
                        // After an echo the answer arrives without its own STX; passing false
                        // makes the reader take all waiting bytes and put the STX back in front.
                        oCommError = ReadEscapedRawDataPacket(ref aPacketToReceive, !bUsedSTXEcho, bReceivePacketIncludesCRC);
                        iBytesRead = oCommError.AffectedDataBytesOrElements;
                    }
                    else
                    {
                        // When no answer is expected, whatever is already waiting is taken as is,
                        // with no waiting, framing or CRC.
                        int iBytesToRead = this.Serial.BytesToRead;
                        if (iBytesToRead > 0)
                        {
                            this.Serial.Read(out byte[] aReceiveTemp, 0, iBytesToRead);
                            iBytesRead = iBytesToRead;
                            aPacketToReceive = aReceiveTemp;
                        }
                    }

                    // Records an attempt that came back without error but empty. It only matters
                    // when no later attempt returns bytes.
                    if (!oCommError.IsError && iBytesRead <= 0)
                    {
                        bTransferTryout = true;
                    }
                    if (!oCommError.IsError && bTransferTryout && iBytesRead > 0)
                    {
                        bTransferTryout = false;
                    }
                    // answered: the packet is not sent again (the VB loop went on, so each command went out
                    // TransferRetriesRawPacket + 1 times and a repeated run command found the started application silent)
                    if (!oCommError.IsError && iBytesRead > 0)
                    {
                        break;
                    }
                }
                // Only the result of the last attempt counts. A checksum error on every attempt
                // returns BL_ERROR_READ_PACKET_CHECKSUM.
                if (oCommError.IsError)
                {
                    return oCommError;
                }
                // Every attempt returned nothing, for example without the echo and with no answer
                // bytes waiting.
                if (bTransferTryout)
                {
                    return new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_TIMEOUT);
                }
                // The count is the unescaped length including STX and ETX, as returned by
                // ReadEscapedRawDataPacket.
                return new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
            }
            catch (Exception e)
            {
                Debug(-1, "TransferRawPacket()", e);
                return new SCommunicationError(ECommunicationError.COMERR_UNKNOWN, e);
            }
        }

        /// <summary>Sends STX (50 ms each) until the bootloader echoes it; more than 25 junk bytes end with BL_ERROR_NO_EXPECTED_ECHO.</summary>
        private SCommunicationError SendReadSTXEcho()
        {
            // Holds 1 after an echoed STX. The caller reads it as the result count.
            int iBytesRead = 0;
            // 10 gives attempts 0..10, so up to 11 STX bytes are sent.
            int iReceiveTryoutsForSync = WAIT_THREAD_SLEEP_TIME;
            bool bReceiveTransferTimeout = false;
            int iSyncBytesReceived = 0;
            // Saved so the finally block can restore the command timeout whatever happens.
            int iCommandTimeout = this.ReadTimeout;
            try
            {
                // Sets the port to 50 ms through the ReadTimeout override, so each unanswered STX
                // costs 50 ms.
                this.ReadTimeout = SYNC_WAIT_TIME;
                for (int iSyncTryout = 0; iSyncTryout <= iReceiveTryoutsForSync; iSyncTryout++)
                {
                    this.Serial.DiscardInBuffer();
                    this.Serial.DiscardOutBuffer();
                    Debug(1, "SendReadSTXEcho(): Send STX");
                    // Each attempt starts from empty buffers, so a late echo from the previous
                    // attempt is thrown away before this STX goes out.
                    this.Serial.Write(new byte[] { CTRL_STX_START_OF_TEXT }, 0, 1);
                    // A non-negative result from WaitForBytesReceived means at least one byte is
                    // waiting.
                    if (WaitForBytesReceived(1) >= 0)
                    {
                        iBytesRead = this.Serial.Read(out byte[] aBytesToReceive, 0, 1);
                        if (iBytesRead == 1)
                        {
                            // The echo matched and the sync is done; the timeout flag set by an
                            // earlier attempt is cleared.
                            if (aBytesToReceive[0] == CTRL_STX_START_OF_TEXT)
                            {
                                bReceiveTransferTimeout = false;
                                Debug(1, "SendReadSTXEcho(): Received STX");
                                break;
                            }
                            // Any other byte counts as junk. Counts 1–9 are only logged, 10–25 are
                            // silent, and more than 25 abort.
                            iSyncBytesReceived++;
                            if (iSyncBytesReceived < WAIT_THREAD_SLEEP_TIME)
                            {
                                Debug(0, "SendReadSTXEcho(): Expected STX, received junk");
                            }
                            else if (iSyncBytesReceived > WAIT_THREAD_SLEEP_TIME + 15)
                            {
                                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO);
                            }
                            // Junk on the last of the 11 attempts ends the sync with an error
                            // instead of falling out of the loop.
                            if (iSyncTryout == iReceiveTryoutsForSync)
                            {
                                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO);
                            }
                        }
                    }
                    else
                    {
                        Debug(0, "SendReadSTXEcho(): Timeout receiving STX");
                        // A timeout only becomes the result when its attempt index is at least
                        // TransferRetriesRawPacket; a later echo clears the flag again.
                        bReceiveTransferTimeout = iSyncTryout >= this.TransferRetriesRawPacket;
                    }
                }
            }
            catch (Exception e)
            {
                Debug(-1, "SendReadSTXEcho()", e);
                return new SCommunicationError(ECommunicationError.COMERR_UNKNOWN, e);
            }
            finally
            {
                // Runs on every exit, including the early returns, so the port timeout is never
                // left at 50 ms.
                this.ReadTimeout = iCommandTimeout;
            }
            return bReceiveTransferTimeout
                ? new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_TIMEOUT)
                : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
        }

        /// <summary>Reads an answer packet and checks STX, ETX and (when the packet has one) its CRC.</summary>
        private SCommunicationError ReadEscapedRawDataPacket(ref byte[] aPacketToReceiveBuf, bool bDataLeftStartsWithSTX = true, bool bReceivePacketIncludesCRC = true)
        {
            // Starts empty so that ReadRawDataPacket's finally block always leaves an array here,
            // even after an error.
            byte[] aReceivedPacket = new byte[0];
            SCommunicationError oCommError = ReadRawDataPacket(ref aReceivedPacket, bDataLeftStartsWithSTX);
            int iBytesRead = oCommError.AffectedDataBytesOrElements;
            if (oCommError.IsError)
            {
                return oCommError;
            }
            // ReadRawDataPacket reports its array's length, so a difference here means its count
            // and data went out of step.
            if (iBytesRead != aReceivedPacket.Length)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_INVALID_DATA);
            }
            // The first byte must be STX, either as received or as inserted after an echo. A bad
            // frame is reported as BL_ERROR_NO_EXPECTED_ECHO.
            if (aReceivedPacket.Length < 1 || aReceivedPacket[0] != CTRL_STX_START_OF_TEXT)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO);
            }
            // The frame has to end with the ETX that ended the read.
            if (aReceivedPacket[aReceivedPacket.Length - 1] != CTRL_ETX_END_OF_TEXT)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO);
            }
            if (bReceivePacketIncludesCRC)
            {
                bool bCRCError;
                // STX, two CRC bytes and ETX need at least 4 bytes, so anything shorter counts as
                // a checksum error.
                if (aReceivedPacket.Length < 4)
                {
                    bCRCError = true;
                }
                else
                {
                    // The CRC sits just before ETX, low byte first. Example: a 6-byte frame 0F d0
                    // d1 lo hi 04 has the CRC in bytes 3 and 4.
                    int iReceivedCrc = aReceivedPacket[aReceivedPacket.Length - 3] | (aReceivedPacket[aReceivedPacket.Length - 2] << 8);
                    // Covers everything between STX and the CRC, in unescaped form, with start
                    // value 0, the same rule BuildBootloaderCommand uses for requests.
                    int iCalculatedCrc = CalculateCRC16CCITT1021_PIC(aReceivedPacket, 1, aReceivedPacket.Length - 4, 0);
                    bCRCError = iReceivedCrc != iCalculatedCrc;
                    if (bCRCError)
                    {
                        Debug(0, "ReadEscapedRawDataPacket(): RECEIVE Packet " + BitConverter.ToString(aReceivedPacket, 0));
                    }
                }
                if (bCRCError)
                {
                    return new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_CHECKSUM);
                }
            }
            // Handed out only after every check has passed; on error the caller's buffer stays as
            // it was.
            aPacketToReceiveBuf = aReceivedPacket;
            return new SCommunicationError(ECommunicationError.NO_ERROR, aPacketToReceiveBuf.Length);
        }

        /// <summary>
        /// Reads bytes until the unescaped ETX: DLE escapes the next byte, an unescaped STX inside the
        /// packet is an error, junk before the STX is skipped (more than 100 bytes: error). Without a
        /// leading STX (it was the synchronisation echo) the STX is put in front.
        /// </summary>
        private SCommunicationError ReadRawDataPacket(ref byte[] aPacketToReceiveBuf, bool bDataLeftStartsWithSTX = true)
        {
            // Collects unescaped bytes: DLEs are dropped and the closing ETX is kept.
            var lstReceivedBytes = new List<byte>();
            bool bReadTimeout = false;
            int iNumJunkBytes = 0;
            // Starts by waiting for a single byte (the STX); later rounds read whatever is
            // waiting.
            int iReadPacketLen = 1;
            try
            {
                int iTransferCount = 0;
                bool bDLEFound = false;
                // Ends on ETX (length 0), on enough timeouts, or through a return.
                while (iReadPacketLen > 0 && !bReadTimeout)
                {
                    // Gives a large burst time to finish arriving before the read.
                    if (iReadPacketLen >= 0x40)
                    {
                        Thread.Sleep(BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT);
                    }
                    if (WaitForBytesReceived(iReadPacketLen) >= 0)
                    {
                        // After an echo there is no STX to hunt for, so every waiting byte is read
                        // at once.
                        if (!bDataLeftStartsWithSTX)
                        {
                            int iBytesToRead = this.Serial.BytesToRead;
                            if (iBytesToRead > 0)
                            {
                                iReadPacketLen = iBytesToRead;
                            }
                        }
                        // Reads up to iReadPacketLen bytes into a buffer it puts out.
                        int iBytesReceived = this.Serial.Read(out aPacketToReceiveBuf, 0, iReadPacketLen);
                        Debug(1, "ReadRawDataPacket(): ToRecieve: " + iReadPacketLen + " / Received: " + iBytesReceived);
                        // A short read is retried without touching the timeout counter.
                        if (iBytesReceived != iReadPacketLen)
                        {
                            continue;
                        }
                        // STX hunt: only while nothing has been collected and exactly one byte was
                        // read.
                        if (bDataLeftStartsWithSTX && lstReceivedBytes.Count == 0 && iBytesReceived == 1)
                        {
                            if (aPacketToReceiveBuf[0] == CTRL_STX_START_OF_TEXT)
                            {
                                lstReceivedBytes.AddRange(aPacketToReceiveBuf);
                                // After the STX the next read takes everything already waiting, or
                                // at least one byte.
                                iReadPacketLen = this.Serial.BytesToRead;
                                if (iReadPacketLen == 0)
                                {
                                    iReadPacketLen = 1;
                                }
                                continue;
                            }
                            // Counts bytes before the STX: 1–9 logged, 10–100 silent, 101 and up
                            // abort.
                            iNumJunkBytes++;
                            if (iNumJunkBytes < WAIT_THREAD_SLEEP_TIME)
                            {
                                Debug(0, "ReadRawDataPacket(): Expected STX, received junk:");
                            }
                            else if (iNumJunkBytes > 100)
                            {
                                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO);
                            }
                            continue;
                        }

                        // Unescapes one chunk. A DLE marks the next byte as data and is not
                        // stored; an unescaped STX aborts, and an unescaped ETX ends the packet.
                        int iIndex = 0;
                        bool bEscapedDataCharacterIncoming = false;
                        foreach (byte bReceivedByte in aPacketToReceiveBuf)
                        {
                            iIndex++;
                            // bDLEFound carries the escape across reads: when a chunk ended on a
                            // DLE, the first byte of this chunk is data even if it is 0x04.
                            if (iIndex == 1 && bDLEFound)
                            {
                                // the DLE ended the previous read: this byte is data
                                bEscapedDataCharacterIncoming = true;
                            }
                            bDLEFound = false;
                            // Notes a DLE in the last position for the next chunk.
                            if (aPacketToReceiveBuf.Length == iIndex && bReceivedByte == CTRL_DLE_DATA_LINK_ESCAPE)
                            {
                                bDLEFound = true;
                            }
                            // The DLE itself is dropped; only the byte after it is stored.
                            if (!bEscapedDataCharacterIncoming && bReceivedByte == CTRL_DLE_DATA_LINK_ESCAPE)
                            {
                                bEscapedDataCharacterIncoming = true;
                            }
                            else if (!bEscapedDataCharacterIncoming && bReceivedByte == CTRL_STX_START_OF_TEXT)
                            {
                                // An unescaped STX in mid-packet means a new frame began before
                                // this one ended.
                                Debug(0, "ReadRawDataPacket(): Received STX, expecting data or ETX:");
                                return new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_MISSING_ETX_FOUND_STX);
                            }
                            else if (!bEscapedDataCharacterIncoming && bReceivedByte == CTRL_ETX_END_OF_TEXT)
                            {
                                // Stored, and a length of 0 ends the outer loop; any bytes after
                                // the ETX in this chunk are ignored.
                                iReadPacketLen = 0;
                                lstReceivedBytes.Add(bReceivedByte);
                                break;
                            }
                            else
                            {
                                // Data byte: stored, and the escape flag is used up.
                                bEscapedDataCharacterIncoming = false;
                                lstReceivedBytes.Add(bReceivedByte);
                                // Near the end of the chunk the next read size is set to what is
                                // waiting now (at least 1).
                                if (iIndex >= aPacketToReceiveBuf.Length - 1)
                                {
                                    iReadPacketLen = this.Serial.BytesToRead;
                                    if (iReadPacketLen <= 0)
                                    {
                                        iReadPacketLen = 1;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // A wait that ran out. After TransferRetriesRawPacket + 1 of them the read
                        // gives up with BL_ERROR_READ_PACKET_TIMEOUT.
                        Debug(0, "ReadRawDataPacket(): Receive-timeout of " + this.iTimeoutRead + "ms exceeded.");
                        bReadTimeout = iTransferCount >= this.TransferRetriesRawPacket;
                        iTransferCount++;
                    }
                }
            }
            catch (Exception e)
            {
                Debug(-1, "ReadRawDataPacket()", e);
                return new SCommunicationError(ECommunicationError.COMERR_UNKNOWN, e);
            }
            finally
            {
                // Runs on every exit: after an echo the STX is put back in front so the frame
                // checks in ReadEscapedRawDataPacket still hold, and the caller always gets what
                // was collected.
                if (!bDataLeftStartsWithSTX && lstReceivedBytes.Count > 0)
                {
                    lstReceivedBytes.Insert(0, CTRL_STX_START_OF_TEXT);
                }
                aPacketToReceiveBuf = lstReceivedBytes.ToArray();
            }
            if (bReadTimeout)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_TIMEOUT);
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR, aPacketToReceiveBuf.Length);
        }

        /// <summary>STX, command, payload, CRC (little-endian), ETX, with the control characters inside escaped.</summary>
        internal static SCommunicationError BuildBootloaderCommand(enBootloaderCommands oBootloaderCommand, byte[] aPayload, out byte[] aSendCommandPacket)
        {
            // Empty on error so that no partial packet can be sent.
            aSendCommandPacket = new byte[0];
            byte bCommandByte;
            switch (oBootloaderCommand)
            {
                case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16:
                case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18:
                    // The info and run commands ignore the caller's payload and always go out with
                    // an empty one.
                    aPayload = new byte[0];
                    bCommandByte = CMD_READ_BOOTLOADER_INFO;
                    break;
                case enBootloaderCommands.CMD_ERASE_FLASH_MEMORY: bCommandByte = CMD_ERASE_FLASH_MEMORY; break;
                case enBootloaderCommands.CMD_READ_EEPROM: bCommandByte = CMD_READ_EEPROM; break;
                case enBootloaderCommands.CMD_READ_FLASH_MEMORY: bCommandByte = CMD_READ_FLASH_MEMORY; break;
                case enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC: bCommandByte = CMD_READ_FLASH_MEMORY_CRC; break;
                case enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE:
                    aPayload = new byte[0];
                    bCommandByte = CMD_RUN_APPLICATION_FIRMWARE;
                    break;
                case enBootloaderCommands.CMD_WRITE_CONFIG_FUSES: bCommandByte = CMD_WRITE_CONFIG_FUSES; break;
                case enBootloaderCommands.CMD_WRITE_EEPROM: bCommandByte = CMD_WRITE_EEPROM; break;
                case enBootloaderCommands.CMD_WRITE_FLASH_MEMORY: bCommandByte = CMD_WRITE_FLASH_MEMORY; break;
                // Any value outside the enum list is refused before anything is sent.
                default:
                    return new SCommunicationError(ECommunicationError.BL_ERROR_UNKNOWN_COMMAND);
            }
            int iCommandPacketLen;
            try
            {
                // STX + command + payload + 2 CRC + ETX. Example: read info with an empty payload
                // gives 5 bytes.
                iCommandPacketLen = 1 + 1 + aPayload.Length + 2 + 1;
                byte[] aPacket = new byte[iCommandPacketLen];
                aPacket[0] = CTRL_STX_START_OF_TEXT;
                aPacket[1] = bCommandByte;
                Array.Copy(aPayload, 0, aPacket, 2, aPayload.Length);
                // Covers the command and the payload (length − 4 bytes from index 1). For read
                // info that is the single byte 0x00, CRC 0, so the packet is 0F 00 00 00 04.
                ushort uiCrc = CalculateCRC16CCITT1021_PIC(aPacket, 1, aPacket.Length - 4, 0);
                // CRC low byte first, matching the order ReadEscapedRawDataPacket expects in
                // answers.
                aPacket[aPacket.Length - 3] = (byte)(uiCrc & 0xFF);
                aPacket[aPacket.Length - 2] = (byte)(uiCrc >> 8);
                aPacket[aPacket.Length - 1] = CTRL_ETX_END_OF_TEXT;
                // Escaping comes after the CRC, so the CRC is over the unescaped bytes and the
                // sent packet can be longer than the count returned.
                aSendCommandPacket = EscapeControlCharacters(aPacket);
            }
            catch (Exception e)
            {
                aSendCommandPacket = new byte[0];
                return new SCommunicationError(ECommunicationError.COMERR_UNKNOWN, e);
            }
            // The count is the unescaped length; TransferData sends aSendCommandPacket.Length
            // bytes instead.
            return new SCommunicationError(ECommunicationError.NO_ERROR, iCommandPacketLen);
        }

        /// <summary>A DLE before every STX/ETX/DLE except the first and last byte.</summary>
        internal static byte[] EscapeControlCharacters(byte[] aSendCommandPacket)
        {
            // The first and last byte are the frame's own STX and ETX and are never escaped; every
            // STX, ETX or DLE between them, CRC bytes included, gets a DLE in front. Example: 0F
            // 06 05 x y 04 becomes 0F 06 05 05 x y 04.
            var lstBytes = new List<byte>();
            for (int i = 0; i < aSendCommandPacket.Length; i++)
            {
                byte bDataByte = aSendCommandPacket[i];
                if ((bDataByte == CTRL_STX_START_OF_TEXT || bDataByte == CTRL_ETX_END_OF_TEXT || bDataByte == CTRL_DLE_DATA_LINK_ESCAPE)
                    && i != 0 && i != aSendCommandPacket.Length - 1)
                {
                    lstBytes.Add(CTRL_DLE_DATA_LINK_ESCAPE);
                }
                lstBytes.Add(bDataByte);
            }
            return lstBytes.ToArray();
        }

        /// <summary>CRC-16/CCITT, polynomial 0x1021, over aData[iStart..iStart+iLength).</summary>
        internal static ushort CalculateCRC16CCITT1021_PIC(byte[] aData, int iStart, int iLength, int iStartValue)
        {
            // MSB-first CRC with polynomial 0x1021 and no final XOR. Example: the single byte 0x01
            // with start 0 gives 0x1021, and 0x00 gives 0.
            ushort uiCrc = (ushort)iStartValue;
            for (int i = iStart; i < iStart + iLength; i++)
            {
                uiCrc ^= (ushort)(aData[i] << 8);
                for (int b = 0; b < 8; b++)
                {
                    uiCrc = (ushort)(((uiCrc & 0x8000) != 0) ? ((uiCrc << 1) ^ 0x1021) : (uiCrc << 1));
                }
            }
            return uiCrc;
        }

        /// <summary>
        /// Builds the command, sends it (TransferRetriesData + 1 attempts) and copies the answer's
        /// data (after the STX) into aDataToReceive. The timeout grows with the packet length.
        /// </summary>
        internal SCommunicationError TransferData(enBootloaderCommands oBootloaderCommand, byte[] aDataToSend, int iDataOffsetToSend, int iDataPageSizeOrDataBytesToSend, int iDataPageNumToSend, ref byte[] aDataToReceive, int iDataBytesToReceive)
        {
            // Holds the result of the last attempt, which decides the return.
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            int iDataBytesRead = 0;
            bool bNoExpectedEcho = false;
            int iPacketLen;
            byte[] aReceivePacket;

            // Negative sizes are refused before anything is built.
            if (iDataPageSizeOrDataBytesToSend < 0 || iDataBytesToReceive < 0)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_WRITE_UNALIGNED_DATA);
            }

            // the CRC answer carries no CRC of its own
            bool bUsePacketToReceiveDataBytes = oBootloaderCommand != enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC;
            // No answer expected: TransferRawPacket will only look at bytes already waiting.
            if (iDataBytesToReceive <= 0)
            {
                iPacketLen = 0;
                aReceivePacket = null;
            }
            else
            {
                // STX + data + CRC(2) + ETX, or STX + data + ETX for the CRC read. Example: 2 data
                // bytes give 6, or 4.
                iPacketLen = bUsePacketToReceiveDataBytes ? iDataBytesToReceive + 4 : iDataBytesToReceive + 2;
                aReceivePacket = new byte[iPacketLen];
            }

            oCommError = BuildBootloaderCommand(oBootloaderCommand, aDataToSend, out byte[] aSendCommandPacket);
            if (oCommError.IsError)
            {
                return oCommError;
            }

            // The TransferData lines below compute this as: with an answer, max(bytes × 2 timing +
            // 500, 250). Example: iPacketLen 6 → CalculateReceiveTimeout(12) = 1 → 501 ms.
            int iTransferTimeout = BOOTLOADER_COMMAND_TIMEOUT_GENERAL;
            if (iPacketLen > 0)
            {
                iTransferTimeout = Math.Max(CalculateReceiveTimeout(iPacketLen * 2) + DISCONNECT_DELAY, BOOTLOADER_COMMAND_TIMEOUT_GENERAL);
            }
            // Commands that write get at least 8 ms per byte of iDataPageSizeOrDataBytesToSend.
            // Example: a 69-byte flash write payload gives 552 ms.
            switch (oBootloaderCommand)
            {
                case enBootloaderCommands.CMD_WRITE_EEPROM:
                case enBootloaderCommands.CMD_ERASE_FLASH_MEMORY:
                case enBootloaderCommands.CMD_WRITE_FLASH_MEMORY:
                case enBootloaderCommands.CMD_WRITE_CONFIG_FUSES:
                    if (iDataPageSizeOrDataBytesToSend * 8 > iTransferTimeout)
                    {
                        iTransferTimeout = iDataPageSizeOrDataBytesToSend * 8;
                    }
                    break;
            }

            // Paired with RestoreTimeout after the loop, so the longer timeout only holds for this
            // command.
            SetTimeout(iTransferTimeout);
            // Lets the WinForms message loop run between blocking serial exchanges.
            Application.DoEvents();
            // iTransferRetriesData + 1 attempts, each of which may send up to
            // TransferRetriesRawPacket + 1 times.
            for (int i = 0; i <= this.iTransferRetriesData; i++)
            {
                oCommError = TransferRawPacket(aSendCommandPacket, aSendCommandPacket.Length, ref aReceivePacket, iPacketLen, bUsePacketToReceiveDataBytes);
                iDataBytesRead = oCommError.AffectedDataBytesOrElements;
                Application.DoEvents();
                // From the second attempt on, the info callback reports the attempt number.
                if (this.InfoUpdateDelegate != null && i > 0)
                {
                    DoInvokeInfoUpdate("  Attempt: " + (i + 1));
                }
                // No answer expected: the first error-free attempt is final, and the result count
                // is 0.
                if (!oCommError.IsError && iPacketLen == 0)
                {
                    iDataBytesRead = iPacketLen;
                    break;
                }
                if (!oCommError.IsError)
                {
                    // Only a frame of exactly the expected unescaped length is accepted; any other
                    // length makes another attempt.
                    if (iDataBytesRead == iPacketLen)
                    {
                        bNoExpectedEcho = false;
                        // A missing or too short buffer is replaced; a longer buffer is kept, and
                        // bytes past the copy stay as they were.
                        if (aDataToReceive == null || aDataToReceive.Length < iDataBytesToReceive)
                        {
                            aDataToReceive = new byte[iDataBytesToReceive];
                        }
                        // Skips the STX at index 0 and copies only the data, leaving out CRC and
                        // ETX.
                        Array.Copy(aReceivePacket, 1, aDataToReceive, 0, iDataBytesToReceive);
                        iDataBytesRead = iDataBytesToReceive;
                        break;
                    }
                    // An error-free answer of the wrong length. If no later attempt fits, the
                    // result is COMERR_RECEIVE_DATA.
                    bNoExpectedEcho = true;
                }
            }
            // Restored before the result checks, so every exit after SetTimeout goes through it.
            RestoreTimeout();

            // An error on the last attempt wins over an earlier wrong-length answer.
            if (oCommError.IsError)
            {
                return oCommError;
            }
            if (bNoExpectedEcho)
            {
                return new SCommunicationError(ECommunicationError.COMERR_RECEIVE_DATA);
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR, iDataBytesRead);
        }

        /// <summary>The VB overload (command, data, page size / byte count, answer, answer length).</summary>
        internal SCommunicationError TransferData(enBootloaderCommands oBootloaderCommand, byte[] aDataToSend, int iDataPageSizeOrDataBytesToSend, ref byte[] aDataToReceive, int iDataBytesToReceive)
        {
            // Passes aDataToSend.Length as the byte count used for the write timeout; the value
            // given here ends up in the page-number slot.
            return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeOrDataBytesToSend, ref aDataToReceive, iDataBytesToReceive);
        }

        internal SCommunicationError TransferData(enBootloaderCommands oBootloaderCommand, int iDataBytesToReceive, ref byte[] aDataToReceive)
        {
            // Command without a payload that expects iDataBytesToReceive answer bytes.
            return TransferData(oBootloaderCommand, new byte[0], 0, 0, 0, ref aDataToReceive, iDataBytesToReceive);
        }

        internal SCommunicationError TransferData(enBootloaderCommands oBootloaderCommand)
        {
            byte[] aNone = new byte[0];
            // Command with neither payload nor answer, as RunApplication uses it.
            return TransferData(oBootloaderCommand, new byte[0], 0, 0, 0, ref aNone, 0);
        }

        /// <summary>
        /// Returns bytes × 10 × 1000 / baud, rounded. Example: 28 bytes at 115200 → 2.43 → 2.
        /// </summary>
        private int CalculateReceiveTimeout(int iBytes)
        {
            int iBaud = this.Serial.BaudRate;
            // A port reporting no baud rate is treated as 115200.
            if (iBaud <= 0) iBaud = 115200;
            return (int)Math.Round((double)iBytes * WAIT_THREAD_SLEEP_TIME * TIMEOUT_PARAMETER_COMMIT / iBaud);
        }

        #endregion

        #region Bootloader info

        /// <summary>Reads the bootloader info and the device ID; the PIC info (with its device database entry) stands in SpecificBootloaderInfo.</summary>
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout)
        {
            // Filled only on success; on error the caller gets the freshly constructed info.
            oBootloaderInfo = new StructBootloaderInfo(true);
            SCommunicationError oCommError = GetBootloaderInfo(out StructPICBootloaderInfo oPICBootloaderInfo);
            if (!oCommError.IsError)
            {
                // The PIC-specific struct goes into SpecificBootloaderInfo; every method here that
                // takes a StructBootloaderInfo casts it back.
                oBootloaderInfo.BootloaderType = EBootloader.PIC;
                oBootloaderInfo.MCUModel = oPICBootloaderInfo.FamilyID;
                oBootloaderInfo.SWVersion = oPICBootloaderInfo.BootloaderVersion;
                oBootloaderInfo.SpecificBootloaderInfo = oPICBootloaderInfo;
            }
            return oCommError;
        }

        private SCommunicationError GetBootloaderInfo(out StructPICBootloaderInfo oBootloaderInfo)
        {
            DoInvokeInfoUpdate("Reading bootloader info...");
            oBootloaderInfo = new StructPICBootloaderInfo();
            // Each info read reconfigures the port, so it also serves as the first step of a
            // session.
            SCommunicationError oCommError = InitSerialInterface();
            if (oCommError.IsError)
            {
                return oCommError;
            }

            byte[] aReceiveBuffer = new byte[CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH];
            // Always asks for the 10-byte PIC18 info form.
            oCommError = TransferData(enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18, aReceiveBuffer.Length, ref aReceiveBuffer);
            int iBytesRead = oCommError.AffectedDataBytesOrElements;
            if (oCommError.IsError)
            {
                return oCommError;
            }
            Application.DoEvents();
            // Parsed only when bytes arrived. With 0 bytes FamilyID stays 0, which ends as
            // unsupported below.
            if (iBytesRead > 0)
            {
                if (!ParsePICBootloaderInformation(aReceiveBuffer, out oBootloaderInfo))
                {
                    return new SCommunicationError(ECommunicationError.BL_ERROR_READ_INFO_INVALID);
                }
            }

            // Only PIC18, PIC24 and PIC32 go on to read the device ID; every other family is
            // refused.
            switch (oBootloaderInfo.FamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC18:
                case enMCU_Model.MCU_MODEL_PIC24:
                case enMCU_Model.MCU_MODEL_PIC32:
                    oCommError = ReadDeviceID4PIC18_PIC24_PIC32(oBootloaderInfo.FamilyID, out int iDeviceID);
                    if (oCommError.IsError)
                    {
                        return oCommError;
                    }
                    // A negative ID turns into BL_ERROR_READ_INFO_INVALID with the ID attached.
                    if (iDeviceID >= 0)
                    {
                        oBootloaderInfo.DeviceID = iDeviceID;
                    }
                    else
                    {
                        oCommError = new SCommunicationError(ECommunicationError.BL_ERROR_READ_INFO_INVALID, new SCommunicationError.SErrorSpecifier<int>(iDeviceID));
                    }
                    break;
                default:
                    // PIC16 support is switched off (C_PIC16_SUPPORT_ENABLED), as every other family
                    oCommError = new SCommunicationError(ECommunicationError.BL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE);
                    break;
            }
            if (oCommError.IsError)
            {
                return oCommError;
            }

            // Both the family and the device ID must be in the database; with the data above only
            // PIC18 devices 672, 680 and 688 pass.
            if (this.dicDeviceDatabaseDevices.TryGetValue((int)oBootloaderInfo.FamilyID, out var dicFamily) && dicFamily.TryGetValue(oBootloaderInfo.DeviceID, out StructDeviceDatabase oDeviceDB))
            {
                oBootloaderInfo.DeviceDB = oDeviceDB;
                // A missing config list leaves ConfigWords null without failing.
                if (this.dicDeviceDatabaseConfigBits.TryGetValue((int)oBootloaderInfo.FamilyID, out var dicConfig) && dicConfig.TryGetValue(oBootloaderInfo.DeviceID, out var lstConfigWords))
                {
                    oBootloaderInfo.ConfigWords = lstConfigWords;
                }
                // Success returns the count from the info read.
                return new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
            }
            Debug(0, string.Format("GetBootloaderInfo(): DeviceDB does Not contain necessary information about the connected PIC device: Family :  {0} / DeviceID: {1}", oBootloaderInfo.FamilyID, oBootloaderInfo.DeviceID));
            return new SCommunicationError(ECommunicationError.BL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE);
        }

        /// <summary>Device ID from the device ID words (PIC18: 0x3FFFFE, the ID is the 16-bit word >> 5).</summary>
        private SCommunicationError ReadDeviceID4PIC18_PIC24_PIC32(enMCU_Model oFamilyID, out int iDeviceID)
        {
            // Reads the device ID words through the normal flash read command and decodes them per
            // family.
            iDeviceID = 0;
            long lngDeviceIDAddress;
            int iReadBytes;
            int iBytesToReadPerWord;
            DoInvokeInfoUpdate("Reading device ID...");
            switch (oFamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC18:
                    iBytesToReadPerWord = 2;
                    iReadBytes = iBytesToReadPerWord;
                    // PIC18 device ID word: 2 bytes at 0x3FFFFE.
                    lngDeviceIDAddress = 0x3FFFFE;
                    break;
                case enMCU_Model.MCU_MODEL_PIC24:
                    iBytesToReadPerWord = 2;
                    iReadBytes = iBytesToReadPerWord * 2;
                    lngDeviceIDAddress = 0xFF0000;
                    break;
                case enMCU_Model.MCU_MODEL_PIC32:
                    iBytesToReadPerWord = 1;
                    iReadBytes = iBytesToReadPerWord * 4;
                    lngDeviceIDAddress = 0xBFC00010;
                    break;
                default:
                    return new SCommunicationError(ECommunicationError.BL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE);
            }

            // The buffer and the request are iBytesToReadPerWord bytes, while iReadBytes is what
            // the check below demands.
            byte[] aDeviceID = new byte[iBytesToReadPerWord];
            SCommunicationError oCommError = ReadFlashMemory(lngDeviceIDAddress, iBytesToReadPerWord, ref aDeviceID);
            int iBytesReadLen = oCommError.AffectedDataBytesOrElements;
            if (oCommError.IsError)
            {
                return oCommError;
            }
            // The reply must hold exactly iReadBytes bytes, otherwise the ID is -2 and the result
            // COMERR_RECEIVE_DATA.
            if (iBytesReadLen <= 0 || iBytesReadLen != iReadBytes)
            {
                iDeviceID = -2;
                return new SCommunicationError(ECommunicationError.COMERR_RECEIVE_DATA);
            }
            switch (oFamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC18:
                    // Little-endian word shifted right by 5. Example: bytes 00 54 give 0x5400 >> 5
                    // = 672, the PIC18F46K22 entry.
                    iDeviceID = (((aDeviceID[1] & 0xFF) << 8) | (aDeviceID[0] & 0xFF)) >> 5;
                    break;
                case enMCU_Model.MCU_MODEL_PIC24:
                    iDeviceID = aDeviceID[0] | (aDeviceID[1] << 8);
                    break;
                case enMCU_Model.MCU_MODEL_PIC32:
                    // Takes the high nibble of byte 1 and the low nibble of byte 2 as one 8-bit
                    // ID.
                    iDeviceID = ((aDeviceID[2] & 0x0F) << 4) | ((aDeviceID[1] & 0xF0) >> 4);
                    break;
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR, iDeviceID);
        }

        /// <summary>
        /// The 10-byte (PIC18) or 12-byte (PIC16) info answer: boot block size (2, little-endian),
        /// version major/minor, command mask (byte 4 and the high nibble of byte 5), family (low nibble
        /// of byte 5), boot start address (3), byte 9 zero; PIC16 adds its device ID.
        /// </summary>
        internal static bool ParsePICBootloaderInformation(byte[] aBytesToReceive, out StructPICBootloaderInfo oBootloaderInfo)
        {
            // Left all default when the answer is rejected.
            oBootloaderInfo = new StructPICBootloaderInfo();
            try
            {
                // Only 10- or 12-byte answers with byte 9 equal to 0 are accepted. A shorter array
                // fails the length test and returns false, and the catch turns any exception into
                // false as well.
                if ((aBytesToReceive.Length == CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH || aBytesToReceive.Length == CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH) && aBytesToReceive[9] == 0)
                {
                    // Example: 00 04 01 02 0F 14 00 FC 00 00 gives 1024 boot bytes, version 1.2.0,
                    // CommandMask 0x10F (encryption bit set), family 4 (PIC18) and a boot start of
                    // 0xFC00.
                    oBootloaderInfo.BootblockBytes = aBytesToReceive[0] | (aBytesToReceive[1] << 8);
                    oBootloaderInfo.BootloaderVersion = new Version(aBytesToReceive[2], aBytesToReceive[3], 0);
                    oBootloaderInfo.CommandMask = (uint)(aBytesToReceive[4] | ((aBytesToReceive[5] & 0xF0) << 4));
                    oBootloaderInfo.FamilyID = (enMCU_Model)(aBytesToReceive[5] & 0x0F);
                    oBootloaderInfo.StartBootAddress = aBytesToReceive[6] | (aBytesToReceive[7] << 8) | (aBytesToReceive[8] << 16);
                    if (aBytesToReceive.Length == CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH)
                    {
                        // Only a 12-byte answer carries a device ID, in bytes 10–11 little-endian.
                        oBootloaderInfo.DeviceID = aBytesToReceive[10] | (aBytesToReceive[11] << 8);
                    }
                    return true;
                }
            }
            catch (Exception)
            {
            }
            return false;
        }

        #endregion

        #region Flash

        /// <summary>Reads the flash (optionally without or only the bootloader area) in packets the bootloader can send.</summary>
        public SCommunicationError ReadFlashMemory(StructBootloaderInfo oBootloaderInf, ref byte[] aFlashData, enFlashMemoryArea oBootloaderArea = enFlashMemoryArea.EXCLUDE_BOOTLOADER)
        {
            // Each chunk's result replaces this, so an error returns at once.
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            int iBytesRead = 0;
            // Sized from the database flash range; bytes never read stay 0.
            int iFlashSize = (int)(oPIC.DeviceDB.EndFlash - oPIC.DeviceDB.StartFlash);
            aFlashData = new byte[iFlashSize];
            // Chunk size in bytes. For a PIC18 with a 1024-byte bootloader this is 1000 (see
            // GetMaxReadDataSize).
            int iMaxSizeToRead = GetMaxReadDataSize(oBootloaderInf, iFlashSize);
            long lngReadAddress = oPIC.DeviceDB.StartFlash;
            int iBytesToReceive = iMaxSizeToRead;
            DoInvokeInfoUpdate("Reading flash memory...");
            // EndFlash is exclusive: reading stops once the address reaches it.
            while (lngReadAddress < oPIC.DeviceDB.EndFlash)
            {
                long lngAddressToRead = lngReadAddress;
                // Skips only when a chunk starts inside the bootloader area; a chunk starting just
                // below it can still read into it. Example: chunks of 1000 with a boot area at
                // 64512 read 64000–64999, then jump from 65000 to 65536.
                if (oBootloaderArea == enFlashMemoryArea.EXCLUDE_BOOTLOADER)
                {
                    if (lngReadAddress >= oPIC.StartBootAddress && lngReadAddress < oPIC.EndBootAddress)
                    {
                        lngReadAddress = oPIC.EndBootAddress;
                        continue;
                    }
                }
                else if (oBootloaderArea == enFlashMemoryArea.BOOTLOADER_ONLY)
                {
                    // BOOTLOADER_ONLY starts at the boot area and stops once an address lies past
                    // EndBootAddress.
                    if (lngReadAddress < oPIC.StartBootAddress)
                    {
                        lngReadAddress = oPIC.StartBootAddress;
                    }
                    else if (lngReadAddress > oPIC.EndBootAddress)
                    {
                        break;
                    }
                }

                int iWordsToReceive;
                // Trims the last chunk to what is left and converts bytes into the count the read
                // command carries.
                switch (oPIC.FamilyID)
                {
                    case enMCU_Model.MCU_MODEL_PIC24:
                        if (CalculateAddressRangeFlashBytes(oBootloaderInf, lngReadAddress, oPIC.DeviceDB.EndFlash) <= iBytesToReceive)
                        {
                            iBytesToReceive = CalculateAddressRangeFlashBytes(oBootloaderInf, lngReadAddress, oPIC.DeviceDB.EndFlash);
                        }
                        iWordsToReceive = (int)Math.Round((double)iBytesToReceive / oPIC.DeviceDB.BytePerWordFlash);
                        break;
                    case enMCU_Model.MCU_MODEL_PIC32:
                        if (oPIC.DeviceDB.EndFlash - lngReadAddress <= iBytesToReceive)
                        {
                            iBytesToReceive = (int)(oPIC.DeviceDB.EndFlash - lngReadAddress);
                        }
                        iWordsToReceive = (int)Math.Round((double)iBytesToReceive / oPIC.DeviceDB.BytePerWordFlash);
                        lngAddressToRead = lngReadAddress | unchecked((int)0x80000000);
                        break;
                    default:
                        // PIC18 (and any family without its own case): bytes = address span ×
                        // BytesPerAddressFlash. Example: 536 addresses left → 536 bytes.
                        if ((oPIC.DeviceDB.EndFlash - lngReadAddress) * oPIC.BytesPerAddressFlash <= iBytesToReceive)
                        {
                            iBytesToReceive = (int)((oPIC.DeviceDB.EndFlash - lngReadAddress) * oPIC.BytesPerAddressFlash);
                        }
                        iWordsToReceive = (int)Math.Round((double)iBytesToReceive / oPIC.BytesPerAddressFlash);
                        break;
                }

                byte[] aData = new byte[iBytesToReceive];
                // The word count goes out as the command's count and is also the number of answer
                // bytes TransferData expects.
                oCommError = ReadFlashMemory(lngAddressToRead, iWordsToReceive, ref aData);
                iBytesRead = oCommError.AffectedDataBytesOrElements;
                if (oCommError.IsError)
                {
                    return oCommError;
                }
                if (iBytesRead > 0)
                {
                    // Placed at StartFlash + address; with StartFlash 0, as for all parts in the
                    // database, the offset equals the address.
                    Array.Copy(aData, 0, aFlashData, (int)(oPIC.DeviceDB.StartFlash + lngReadAddress), Math.Min(iBytesRead, aData.Length));
                }
                else
                {
                    // An error-free empty chunk ends the read as a timeout.
                    oCommError = new SCommunicationError(ECommunicationError.BL_ERROR_READ_PACKET_TIMEOUT);
                    break;
                }
                // Moves by the bytes requested rather than the bytes received.
                lngReadAddress = IncrementFlashAddressByBytes(oBootloaderInf, lngReadAddress, iBytesToReceive);
                iBytesRead = 0;
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
        }

        /// <summary>
        /// Caps the bytes of one read answer at several limits in turn and keeps the result even.
        /// </summary>
        private int GetMaxReadDataSize(StructBootloaderInfo oBootloaderInf, int iSize)
        {
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            int iMaxSize;
            switch (oPIC.FamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC24:
                    // Family caps first: 0x2FFF4 for PIC24, 0x3FFF0 for PIC32 and 0xFFFE for the
                    // rest.
                    iMaxSize = iSize > 0x2FFF4 ? 0x2FFF4 : iSize;
                    break;
                case enMCU_Model.MCU_MODEL_PIC32:
                    iMaxSize = iSize > 0x3FFF0 ? 0x3FFF0 : iSize;
                    break;
                default:
                    iMaxSize = iSize > 0xFFFE ? 0xFFFE : iSize;
                    break;
            }
            // Above MaxPacketSize − 4 the size drops to MaxPacketSize − 8. Example: PIC18 with
            // 1008 → cap 1004 → size 1000.
            int iMaxReceiveSysSize = oPIC.MaxPacketSize - 4;
            if (iMaxSize > iMaxReceiveSysSize)
            {
                iMaxSize = iMaxReceiveSysSize - 4;
            }
            // Never more than half the port's read buffer, when that buffer reports a size above
            // 0.
            int iMaxReceiveFifoBufferSize = (int)Math.Round(this.Serial.ReadBufferSize / 2.0);
            if (iMaxReceiveFifoBufferSize > 0 && iMaxSize > iMaxReceiveFifoBufferSize)
            {
                iMaxSize = iMaxReceiveFifoBufferSize;
            }
            // An odd size is rounded down, so each chunk holds whole 2-byte words.
            if (iMaxSize % 2 == 1)
            {
                iMaxSize -= 1;
            }
            return iMaxSize;
        }

        /// <summary>Read command: 3 address bytes (little-endian), 0, the count (2 bytes).</summary>
        public SCommunicationError ReadFlashMemory(long lngAddress, int iDataBytesToReceive, ref byte[] aFlashData)
        {
            // Example: address 0x3FFFFE and count 2 give payload FE FF 3F 00 02 00, and the answer
            // frame is 6 bytes.
            DoInvokeInfoUpdate("Reading flash memory...");
            byte[] aPayload = AddressPayload(lngAddress, CMD_READ_FLASH_MEMORY_LENGTH - 1);
            aPayload[4] = (byte)(iDataBytesToReceive & 0xFF);
            aPayload[5] = (byte)((iDataBytesToReceive >> 8) & 0xFF);
            return TransferData(enBootloaderCommands.CMD_READ_FLASH_MEMORY, aPayload, CMD_READ_FLASH_MEMORY_LENGTH - 1, ref aFlashData, iDataBytesToReceive);
        }

        /// <summary>
        /// Only the low 24 bits of the address go out, little-endian, with byte 3 zero; the rest of
        /// the array stays 0 for the caller to fill.
        /// </summary>
        private static byte[] AddressPayload(long lngAddress, int iLength)
        {
            byte[] aPayload = new byte[iLength];
            aPayload[0] = (byte)(lngAddress & 0xFF);
            aPayload[1] = (byte)((lngAddress >> 8) & 0xFF);
            aPayload[2] = (byte)((lngAddress >> 16) & 0xFF);
            aPayload[3] = 0x00;
            return aPayload;
        }

        /// <summary>
        /// PIC24/dsPIC store 3 bytes per 2 addresses. Example: 0x100 addresses → 384 bytes; PIC32
        /// counts 1 byte per address.
        /// </summary>
        private static int CalculateAddressRangeFlashBytes(StructBootloaderInfo oBootloaderInf, long lngStartAddress, long lngEndAddress)
        {
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            switch (oPIC.FamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC24:
                case enMCU_Model.MCU_MODEL_dsPIC30:
                case enMCU_Model.MCU_MODEL_dsPIC33:
                    return (int)Math.Round((lngEndAddress - lngStartAddress) / 2.0 * 3);
                case enMCU_Model.MCU_MODEL_PIC32:
                    return (int)(lngEndAddress - lngStartAddress);
                default:
                    return (int)((lngEndAddress - lngStartAddress) * oPIC.BytesPerAddressFlash);
            }
        }

        /// <summary>
        /// Inverse of the byte count: PIC24 moves by bytes / BytePerWordFlash × 2, the others by
        /// bytes / BytesPerAddressFlash.
        /// </summary>
        private static long IncrementFlashAddressByBytes(StructBootloaderInfo oBootloaderInf, long lngFlashAddress, int iBytes)
        {
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            switch (oPIC.FamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC24:
                case enMCU_Model.MCU_MODEL_dsPIC30:
                case enMCU_Model.MCU_MODEL_dsPIC33:
                    return (long)Math.Round(lngFlashAddress + (double)iBytes / oPIC.DeviceDB.BytePerWordFlash * 2);
                default:
                    return (long)Math.Round(lngFlashAddress + (double)iBytes / oPIC.BytesPerAddressFlash);
            }
        }

        /// <summary>CRC of iBlocks flash blocks from lngAddress (two bytes each).</summary>
        public SCommunicationError ReadFlashCRC(long lngAddress, int iBlocks, ref byte[] aCRCData)
        {
            // The answer is iBlocks × 2 bytes with no CRC of its own, which TransferData allows
            // for by expecting STX + data + ETX.
            DoInvokeInfoUpdate("Reading flash CRCs...");
            byte[] aPayload = AddressPayload(lngAddress, CMD_READ_FLASH_MEMORY_CRC_LENGTH - 1);
            aPayload[4] = (byte)(iBlocks & 0xFF);
            aPayload[5] = (byte)((iBlocks >> 8) & 0xFF);
            return TransferData(enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, aPayload, CMD_READ_FLASH_MEMORY_CRC_LENGTH - 1, ref aCRCData, iBlocks * 2);
        }

        /// <summary>
        /// Erases the flash from its end downwards, up to 4 erase blocks per command (without an erase
        /// command: writes blank words; the bootloader area is then left out when bExcludeBootloaderArea).
        /// </summary>
        public virtual SCommunicationError EraseFlashMemory(StructBootloaderInfo oBootloaderInf, bool bExcludeBootloaderArea = true)
        {
            // Holds the result of the last erase or write; only an error stops the loop early.
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            int iMaxEraseBlocks;
            // With an erase command, up to 4 erase blocks per packet.
            int iWordsToEraseMax = 4;
            int iBytesErased = 0;
            const int iPayloadLen = 7;
            DoInvokeInfoUpdate("Erasing flash memory...");
            // Without an erase command, the group size follows from how many blank erase blocks
            // fit in one packet.
            if (!oPIC.HasEraseFlashCommand)
            {
                iWordsToEraseMax = (int)Math.Round((double)(oPIC.MaxPacketSize - iPayloadLen) / (oPIC.DeviceDB.EraseFlashBlockSize * oPIC.BytesPerAddressFlash));
            }
            // Works downwards from the exclusive end of flash.
            long lngEraseAddress = oPIC.DeviceDB.EndFlash;
            while (lngEraseAddress > oPIC.DeviceDB.StartFlash)
            {
                // With config stored in flash, the top erase block is stepped over and left alone.
                if (oPIC.DeviceDB.HasConfigAsFlash && lngEraseAddress > oPIC.DeviceDB.EndFlash - oPIC.DeviceDB.EraseFlashBlockSize)
                {
                    lngEraseAddress -= oPIC.DeviceDB.EraseFlashBlockSize;
                }
                // Near StartFlash the group shrinks to the blocks left. Example: 64-byte blocks,
                // address 192 → 3 blocks.
                if (lngEraseAddress - (long)oPIC.DeviceDB.EraseFlashBlockSize * iWordsToEraseMax <= oPIC.DeviceDB.StartFlash)
                {
                    iMaxEraseBlocks = (int)Math.Round((double)(lngEraseAddress - oPIC.DeviceDB.StartFlash) / oPIC.DeviceDB.EraseFlashBlockSize);
                }
                else
                {
                    iMaxEraseBlocks = iWordsToEraseMax;
                }
                // PIC24 keeps at least max(0x200, erase block) below the group by dropping one
                // block.
                if (oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC24)
                {
                    long lngMaxEraseAreaForPacket = Math.Max(0x200, oPIC.DeviceDB.EraseFlashBlockSize);
                    if (lngEraseAddress - (long)oPIC.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks < lngMaxEraseAreaForPacket)
                    {
                        iMaxEraseBlocks -= 1;
                    }
                }
                // A group of zero blocks sends nothing and ends the loop below.
                if (iMaxEraseBlocks > 0)
                {
                    if (oPIC.HasEraseFlashCommand)
                    {
                        // The address is the start of the highest block of the group, with the
                        // count. Example: 65536 − 64 = 65472 with 4 blocks. This branch never
                        // looks at bExcludeBootloaderArea.
                        oCommError = EraseFlashMemory(lngEraseAddress - oPIC.DeviceDB.EraseFlashBlockSize, iMaxEraseBlocks);
                        iBytesErased = oCommError.AffectedDataBytesOrElements;
                    }
                    else
                    {
                        // Erased word: all ones masked to the flash word width, for example 0xFFFF
                        // for PIC18.
                        int iBlankWordValue = oPIC.BlankValue & oPIC.FlashWordMask;
                        int iWordsToProgram = (int)Math.Round((double)oPIC.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks / oPIC.DeviceDB.WriteFlashBlockSize);
                        long lngEraseWriteAddress = lngEraseAddress - (long)oPIC.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks;
                        var lstBlank = new List<byte>();
                        while (lngEraseWriteAddress < lngEraseAddress)
                        {
                            // The address steps 1 per word when BytesPerAddressFlash is 2 and 2
                            // per word otherwise; each step adds two blank bytes.
                            lngEraseWriteAddress += oPIC.BytesPerAddressFlash == 2 ? 1 : 2;
                            lstBlank.Add((byte)(iBlankWordValue & 0xFF));
                            lstBlank.Add((byte)((iBlankWordValue >> 8) & 0xFF));
                        }
                        // The bootloader test uses the address the fill loop ended at; a hit only
                        // steps down, with nothing written.
                        if (bExcludeBootloaderArea && lngEraseWriteAddress >= oPIC.StartBootAddress && lngEraseWriteAddress <= oPIC.EndBootAddress)
                        {
                            // the bootloader area is kept (the VB code went on without lowering the address and never ended)
                            lngEraseAddress -= (long)oPIC.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks;
                            continue;
                        }
                        oCommError = WriteFlashMemory(lngEraseWriteAddress, lstBlank.ToArray(), iWordsToProgram);
                        iBytesErased = oCommError.AffectedDataBytesOrElements;
                    }
                    if (oCommError.IsError)
                    {
                        break;
                    }
                    oCommError = new SCommunicationError(ECommunicationError.NO_ERROR, iBytesErased);
                }
                // Steps down by the whole group, whether it was erased or skipped.
                lngEraseAddress -= (long)oPIC.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks;
                // Ends the loop when the group size reaches 0, so the address can no longer get
                // stuck.
                if (iMaxEraseBlocks <= 0)
                {
                    // nothing more can be erased from here (the VB loop would not end)
                    break;
                }
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesErased);
        }

        /// <summary>Erase command: address, block count; the bootloader answers the command byte.</summary>
        public SCommunicationError EraseFlashMemory(long lngAddress, int iBlockSizedPages)
        {
            // The block count is one byte, so counts above 255 go out modulo 256.
            DoInvokeInfoUpdate("Erasing flash memory...");
            byte[] aPayload = AddressPayload(lngAddress, CMD_ERASE_FLASH_MEMORY_LENGTH - 1);
            aPayload[4] = (byte)(iBlockSizedPages & 0xFF);
            byte[] aReceiveBuffer = new byte[1];
            SCommunicationError oCommError = TransferData(enBootloaderCommands.CMD_ERASE_FLASH_MEMORY, aPayload, CMD_ERASE_FLASH_MEMORY_LENGTH - 1, ref aReceiveBuffer, 1);
            // The bootloader answers the command byte 0x03 as its one data byte.
            return CheckCommandEcho(oCommError, aReceiveBuffer, CMD_ERASE_FLASH_MEMORY);
        }

        /// <summary>
        /// Success needs exactly one byte equal to the command. A longer reply is
        /// BL_ERROR_NO_EXPECTED_ECHO without a count; one wrong byte or none keeps the count.
        /// </summary>
        private static SCommunicationError CheckCommandEcho(SCommunicationError oCommError, byte[] aReceiveBuffer, byte bCommand)
        {
            int iBytes = oCommError.AffectedDataBytesOrElements;
            if (oCommError.IsError)
            {
                return oCommError;
            }
            if (iBytes == 1 && aReceiveBuffer[0] == bCommand)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, iBytes);
            }
            if (iBytes > 1)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO);
            }
            return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EXPECTED_ECHO, iBytes);
        }

        /// <summary>Writes the image outside the bootloader area (an encrypting bootloader needs MAC data: BL_ERROR_MAC_SHORTAGE).</summary>
        public virtual SCommunicationError WriteFlashMemory(StructBootloaderInfo oBootloaderInf, byte[] aFlashImage)
        {
            // Encrypting bootloaders need MAC bytes, which this overload cannot supply.
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            if (oPIC.HasEncryption)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_MAC_SHORTAGE);
            }
            return WriteFlashMemory(oBootloaderInf, aFlashImage, new byte[0]);
        }

        public SCommunicationError WriteFlashMemory(StructBootloaderInfo oBootloaderInf, byte[] aFlashData, byte[] aMacData)
        {
            SCommunicationError oCommError;
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            DoInvokeInfoUpdate("Writing flash memory...");
            // Writes only outside the bootloader area, with the image indexed by device address.
            // Example: boot area 0xFC00–0x10000 on a part with EndFlash 65536 → only bytes
            // 0..64511 are written.
            if (oPIC.StartBootAddress == 0)
            {
                oCommError = WriteFlashMemory(oBootloaderInf, oPIC.EndBootAddress, aFlashData, oPIC.EndBootAddress, (int)(oPIC.DeviceDB.EndFlash - oPIC.EndBootAddress), aMacData);
            }
            else if (oPIC.EndBootAddress == oPIC.DeviceDB.EndFlash)
            {
                oCommError = WriteFlashMemory(oBootloaderInf, 0, aFlashData, 0, oPIC.StartBootAddress, aMacData);
            }
            else if (oPIC.StartBootAddress > 0 && oPIC.EndBootAddress < oPIC.DeviceDB.EndFlash)
            {
                oCommError = WriteFlashMemory(oBootloaderInf, 0, aFlashData, 0, oPIC.StartBootAddress, aMacData);
                if (!oCommError.IsError && oCommError.AffectedDataBytesOrElements >= 0)
                {
                    oCommError = WriteFlashMemory(oBootloaderInf, oPIC.EndBootAddress, aFlashData, oPIC.EndBootAddress, (int)(oPIC.DeviceDB.EndFlash - oPIC.EndBootAddress), aMacData);
                }
            }
            else
            {
                // Any other layout, for example a boot area past EndFlash, is refused.
                return new SCommunicationError(ECommunicationError.BL_ERROR_SEND_PACKET_INVALID);
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, oCommError.AffectedDataBytesOrElements);
        }

        /// <summary>
        /// Writes aFlashData[iOffset..+iLength) from lngFlashWriteStartAddress: whole write blocks are
        /// collected, blocks of only 0xFF are skipped, a packet goes out when the next block would
        /// not fit or at the end.
        /// </summary>
        public SCommunicationError WriteFlashMemory(StructBootloaderInfo oBootloaderInf, long lngFlashWriteStartAddress, byte[] aFlashData, int iOffset, int iLength, byte[] aMacData)
        {
            // Stays NO_ERROR when nothing was sent; the success count is that of the last packet
            // sent.
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            bool bUseData = false;
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            // Whole write blocks waiting to go out together at lngWriteFlashAddress.
            var lstAggregatedData = new List<byte>();
            // The current write block, still being collected.
            var lstPendingData = new List<byte>();
            // Flush threshold in bytes. For a PIC18 with MaxPacketSize 1008 it is 1004.
            int iMaxSize = GetMaxWriteDataSize(oBootloaderInf);
            int iBytesProgrammed = 0;
            int iLastPercentage = 0;
            // Bytes per write block, 64 for the PIC18 entries.
            int iBlockBytes = oPIC.DeviceDB.WriteFlashBlockSize * oPIC.BytesPerAddressFlash;
            DoInvokeInfoUpdate("Writing flash memory...");

            // PIC16 without an erase command widens the range to whole erase blocks. Example:
            // block 32, offset 40, length 10 → offset 32, length 32.
            if (oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC16 && !oPIC.HasEraseFlashCommand)
            {
                int iMod = iOffset % oPIC.DeviceDB.EraseFlashBlockSize;
                iOffset -= iMod;
                iLength += iMod;
                if ((iOffset + iLength) % oPIC.DeviceDB.EraseFlashBlockSize != 0)
                {
                    iLength += oPIC.DeviceDB.EraseFlashBlockSize - ((iOffset + iLength) % oPIC.DeviceDB.EraseFlashBlockSize);
                }
            }
            else if (oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC32)
            {
                // PIC32 packets start with two zero bytes before the data.
                lstAggregatedData.Add(0x00);
                lstAggregatedData.Add(0x00);
            }
            // The range must lie inside the image; this runs after the PIC16 widening, which can
            // move the offset.
            if (iOffset < 0 || iOffset + iLength > aFlashData.Length)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_WRITE_UNALIGNED_DATA);
            }

            long lngWriteFlashAddress = lngFlashWriteStartAddress;
            // Per byte: collect into the current block, decide at each block boundary, flush when
            // needed, and report progress.
            for (int iByteCount = 0; iByteCount < iLength; iByteCount++)
            {
                byte bActualByte = aFlashData[iOffset + iByteCount];
                // One byte other than 0xFF marks the current block as data to write.
                if (!bUseData && bActualByte != 0xFF)
                {
                    bUseData = true;
                }
                lstPendingData.Add(bActualByte);
                // Encrypted writes need MAC data. Each time the image index is a multiple of
                // WriteFlashBlockSize, the next MAC byte goes into the packet ahead of the block.
                if (oPIC.HasEncryption)
                {
                    if (aMacData == null || aMacData.Length == 0)
                    {
                        return new SCommunicationError(ECommunicationError.BL_ERROR_MAC_SHORTAGE);
                    }
                    if ((iOffset + iByteCount) % oPIC.DeviceDB.WriteFlashBlockSize == 0)
                    {
                        lstAggregatedData.Add(aMacData[(int)Math.Round((double)(iOffset + iByteCount) / oPIC.DeviceDB.WriteFlashBlockSize)]);
                    }
                }

                bool bReadBlock = false;
                bool bIncreaseFlashAddress = false;
                // Block complete: data blocks move to the packet. A blank block is dropped, and
                // any waiting packet is flushed first so the address jump does not split it.
                if (lstPendingData.Count % iBlockBytes == 0)
                {
                    if (bUseData)
                    {
                        lstAggregatedData.AddRange(lstPendingData);
                        lstPendingData = new List<byte>();
                        bUseData = false;
                    }
                    else
                    {
                        bReadBlock = true;
                        bIncreaseFlashAddress = lstAggregatedData.Count > 0;
                    }
                }

                // Flushes when a blank block follows data, when one more block would reach
                // iMaxSize, or at the last byte. Example for PIC18: the packet goes out at 960
                // bytes (15 blocks), because 960 + 64 ≥ 1004.
                if (bIncreaseFlashAddress
                    || (lstAggregatedData.Count % iBlockBytes == 0 && lstAggregatedData.Count + iBlockBytes >= iMaxSize)
                    || iByteCount == iLength - 1)
                {
                    // Block count for the command. PIC18: bytes / 64, so 960 bytes → 15.
                    int iBlocksToProgram = oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC24
                        ? (int)Math.Round((double)lstAggregatedData.Count / (oPIC.DeviceDB.BytePerWordFlash * oPIC.BytesPerAddressFlash) / oPIC.DeviceDB.WriteFlashBlockSize)
                        : (int)Math.Round((double)lstAggregatedData.Count / iBlockBytes);
                    oCommError = WriteFlashMemory(lngWriteFlashAddress, lstAggregatedData.ToArray(), iBlocksToProgram);
                    iBytesProgrammed = oCommError.AffectedDataBytesOrElements;
                    if (oCommError.IsError)
                    {
                        break;
                    }
                    // The address moves by the bytes sent, which for PIC18 (1 byte per address)
                    // matches flash addresses.
                    lngWriteFlashAddress += lstAggregatedData.Count;
                    lstAggregatedData = new List<byte>();
                }

                // Reported only when the whole percentage changes; a length of 1 reports 100 at
                // once.
                int iPercentage = iLength - 1 == 0 ? 100 : (int)Math.Round((double)iByteCount / (iLength - 1) * 100);
                if (iLastPercentage != iPercentage)
                {
                    iLastPercentage = iPercentage;
                    DoInvokePercentageUpdate(iLastPercentage);
                }
                // After any flush, a blank block moves the address past itself. Example: data,
                // blank, data from address 0 → 64 bytes at 0, then 64 bytes at 128.
                if (bReadBlock)
                {
                    lngWriteFlashAddress += lstPendingData.Count;
                    lstPendingData = new List<byte>();
                    bUseData = false;
                }
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesProgrammed);
        }

        /// <summary>
        /// Largest number of bytes per write packet, kept even and limited by the port's write
        /// buffer.
        /// </summary>
        private int GetMaxWriteDataSize(StructBootloaderInfo oBootloaderInf)
        {
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            int iMaxDataSize = oPIC.DeviceDB.WriteFlashBlockSize;
            // PIC18 example: 1008 − 4 = 1004.
            int iMaxPacketSize = oPIC.MaxPacketSize - 4;
            switch (oPIC.FamilyID)
            {
                case enMCU_Model.MCU_MODEL_PIC16:
                    // PIC16 doubles the data block and PIC24 uses 1.5 blocks; that size only
                    // matters in the ≥ 256-block case below.
                    iMaxDataSize *= 2;
                    break;
                case enMCU_Model.MCU_MODEL_PIC24:
                    iMaxDataSize = oPIC.DeviceDB.WriteFlashBlockSize + (oPIC.DeviceDB.WriteFlashBlockSize >> 1);
                    break;
            }
            if (oPIC.HasEncryption)
            {
                iMaxDataSize += 16;
            }
            // Never more than half the port's write buffer, when that buffer reports a size above
            // 0.
            int iMaxTransmitBufferSize = (int)Math.Round(this.Serial.WriteBufferSize / 2.0);
            if (iMaxTransmitBufferSize > 0 && iMaxPacketSize > iMaxTransmitBufferSize)
            {
                iMaxPacketSize = iMaxTransmitBufferSize;
            }
            if (iMaxPacketSize % 2 == 1)
            {
                iMaxPacketSize -= 1;
            }
            // If the packet would hold 256 or more write blocks, it is set to the data block size
            // × 256 instead.
            if (oPIC.DeviceDB.WriteFlashBlockSize > 0 && (double)iMaxPacketSize / oPIC.DeviceDB.WriteFlashBlockSize >= 0x100)
            {
                iMaxPacketSize = iMaxDataSize * 0x100;
            }
            return iMaxPacketSize;
        }

        /// <summary>Write command: address, block count, data; the bootloader answers the command byte.</summary>
        public SCommunicationError WriteFlashMemory(long lngAddress, byte[] aFlashData, int iBlocks)
        {
            // Payload: 3 address bytes, 0, a one-byte block count, then the data. The write
            // timeout follows the payload length: 965 bytes → 7720 ms.
            DoInvokeInfoUpdate("Writing flash memory...");
            byte[] aPayload = AddressPayload(lngAddress, CMD_WRITE_FLASH_MEMORY_LENGTH_WITHOUT_DATA - 1 + aFlashData.Length);
            aPayload[4] = (byte)(iBlocks & 0xFF);
            Array.Copy(aFlashData, 0, aPayload, 5, aFlashData.Length);
            byte[] aReceiveBuffer = new byte[1];
            SCommunicationError oCommError = TransferData(enBootloaderCommands.CMD_WRITE_FLASH_MEMORY, aPayload, aPayload.Length, ref aReceiveBuffer, 1);
            // The echo 0x04 equals ETX, so the bootloader must send it escaped for it to arrive as
            // data.
            return CheckCommandEcho(oCommError, aReceiveBuffer, CMD_WRITE_FLASH_MEMORY);
        }

        #endregion

        #region EEPROM, fuses, application

        /// <summary>
        /// Reads the whole EEPROM into an array indexed from StartEE, in chunks no larger than a
        /// flash read.
        /// </summary>
        public SCommunicationError ReadEEPROM(StructBootloaderInfo oBootloaderInf, ref byte[] aEEPROMData)
        {
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            int iEEPROMSize = (int)(oPIC.DeviceDB.EndEE - oPIC.DeviceDB.StartEE);
            int iBytesRead = 0;
            // Allocated before the HasEEPROM check, so the caller gets an empty array when there
            // is no EEPROM.
            aEEPROMData = new byte[Math.Max(iEEPROMSize, 0)];
            if (!oPIC.DeviceDB.HasEEPROM)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EEPROM_STORAGE_AVAILABLE);
            }
            DoInvokeInfoUpdate("Writing EEPROM memory...");
            long lngReadAddress = oPIC.DeviceDB.StartEE;
            long lngEndAddress = oPIC.DeviceDB.EndEE;
            // Example: a 1024-byte EEPROM on a PIC18 with MaxPacketSize 1008 is read as 1000
            // bytes, then 24.
            int iMaxSizeToRead = GetMaxReadDataSize(oBootloaderInf, iEEPROMSize);
            int iBytesToRead = iMaxSizeToRead;
            // PIC24 requests half the bytes per chunk.
            if (oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC24)
            {
                iBytesToRead >>= 1;
            }
            while (lngReadAddress < lngEndAddress)
            {
                // The last chunk asks for just the bytes left.
                if (oPIC.DeviceDB.EndEE - lngReadAddress < iMaxSizeToRead)
                {
                    iBytesToRead = (int)(lngEndAddress - lngReadAddress);
                    if (oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC24)
                    {
                        iBytesToRead >>= 1;
                    }
                }
                byte[] aTemp = new byte[iBytesToRead];
                oCommError = ReadEEPROM(lngReadAddress, iBytesToRead, ref aTemp);
                iBytesRead = oCommError.AffectedDataBytesOrElements;
                if (oCommError.IsError)
                {
                    break;
                }
                if (iBytesRead > 0)
                {
                    // The offset is relative to StartEE, so the array starts at index 0 for the
                    // first EEPROM byte.
                    Array.Copy(aTemp, 0, aEEPROMData, (int)(lngReadAddress - oPIC.DeviceDB.StartEE), iBytesRead);
                }
                else
                {
                    // An error-free empty chunk ends the read as COMERR_RECEIVE_DATA.
                    oCommError = new SCommunicationError(ECommunicationError.COMERR_RECEIVE_DATA);
                    break;
                }
                // Moves by the bytes requested.
                lngReadAddress += iBytesToRead;
                iBytesRead = 0;
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
        }

        public SCommunicationError ReadEEPROM(long lngAddress, int iBytesToRead, ref byte[] aEEPROMData)
        {
            DoInvokeInfoUpdate("Writing EEPROM memory...");
            // Payload: 3 address bytes, 0, and a 2-byte count little-endian.
            byte[] aPayload = AddressPayload(lngAddress, CMD_READ_EEPROM_LENGTH - 1);
            aPayload[4] = (byte)(iBytesToRead & 0xFF);
            aPayload[5] = (byte)((iBytesToRead >> 8) & 0xFF);
            return TransferData(enBootloaderCommands.CMD_READ_EEPROM, aPayload, CMD_READ_EEPROM_LENGTH - 1, ref aEEPROMData, iBytesToRead);
        }

        /// <summary>
        /// Writes aEEPROMData[iOffset..iOffset+iLength) to the EEPROM starting at StartEE, in
        /// packets of the write size limit.
        /// </summary>
        public SCommunicationError WriteEEPROM(StructBootloaderInfo oBootloaderInf, byte[] aEEPROMData, int iOffset, int iLength)
        {
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            int iBytesProgrammed = 0;
            int iMaxEEPROMSize = (int)(oPIC.DeviceDB.EndEE - oPIC.DeviceDB.StartEE);
            if (!oPIC.DeviceDB.HasEEPROM)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EEPROM_STORAGE_AVAILABLE);
            }
            // Longer than the EEPROM is refused before anything is sent.
            if (iLength > iMaxEEPROMSize)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_SEND_PACKET_INVALID);
            }
            DoInvokeInfoUpdate("Writing EEPROM memory...");
            var lstAggregatedData = new List<byte>();
            int iMaxWriteDataSize = GetMaxWriteDataSize(oBootloaderInf);
            // The target always starts at StartEE; iOffset only selects where reading in
            // aEEPROMData begins.
            long lngWriteAddress = oPIC.DeviceDB.StartEE;
            for (int iCount = 0; iCount < iLength; iCount++)
            {
                lstAggregatedData.Add(aEEPROMData[iOffset + iCount]);
                // Sends each time the limit is reached and at the last byte, so the final packet
                // may be shorter.
                if (lstAggregatedData.Count % iMaxWriteDataSize == 0 || iCount == iLength - 1)
                {
                    oCommError = WriteEEPROM(lngWriteAddress, lstAggregatedData.ToArray(), lstAggregatedData.Count);
                    iBytesProgrammed = oCommError.AffectedDataBytesOrElements;
                    if (oCommError.IsError)
                    {
                        break;
                    }
                    lngWriteAddress += lstAggregatedData.Count;
                    lstAggregatedData = new List<byte>();
                }
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesProgrammed);
        }

        public SCommunicationError WriteEEPROM(long lngAddress, byte[] aEEPROMData, int iBytesToWrite)
        {
            DoInvokeInfoUpdate("Writing EEPROM memory...");
            // Payload: 3 address bytes, 0, a 2-byte count, then the data; iBytesToWrite should
            // match aEEPROMData.Length.
            byte[] aPayload = AddressPayload(lngAddress, CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA - 1 + aEEPROMData.Length);
            aPayload[4] = (byte)(iBytesToWrite & 0xFF);
            aPayload[5] = (byte)((iBytesToWrite >> 8) & 0xFF);
            Array.Copy(aEEPROMData, 0, aPayload, 6, aEEPROMData.Length);
            byte[] aReceiveBuffer = new byte[1];
            SCommunicationError oCommError = TransferData(enBootloaderCommands.CMD_WRITE_EEPROM, aPayload, aPayload.Length, ref aReceiveBuffer, 1);
            // The bootloader answers 0x06 as the echo.
            return CheckCommandEcho(oCommError, aReceiveBuffer, CMD_WRITE_EEPROM);
        }

        /// <summary>Erases (writes 0xFF to) the EEPROM in pieces of iBytesToErase.</summary>
        public SCommunicationError EraseEEPROM(StructBootloaderInfo oBootloaderInf, int iBytesToErase)
        {
            // Erases in pieces the caller chooses; a piece size of 0 or less is refused by
            // EraseEEPROMInPieces.
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            if (!oPIC.DeviceDB.HasEEPROM)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EEPROM_STORAGE_AVAILABLE);
            }
            DoInvokeInfoUpdate("Erasing EEPROM memory...");
            return EraseEEPROMInPieces(oPIC, iBytesToErase);
        }

        /// <summary>Erases the EEPROM in pieces of the largest write.</summary>
        public virtual SCommunicationError EraseEEPROM(StructBootloaderInfo oBootloaderInf)
        {
            // Uses the largest write packet as the piece size, for example 1004 on a PIC18 with
            // MaxPacketSize 1008.
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            if (!oPIC.DeviceDB.HasEEPROM)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_NO_EEPROM_STORAGE_AVAILABLE);
            }
            DoInvokeInfoUpdate("Erasing EEPROM memory...");
            return EraseEEPROMInPieces(oPIC, GetMaxWriteDataSize(oBootloaderInf));
        }

        /// <summary>
        /// Walks StartEE..EndEE−1 in steps of iPiece and trims the last piece. Example: a 1024-byte
        /// EEPROM in pieces of 1004 → 1004 bytes, then 20.
        /// </summary>
        private SCommunicationError EraseEEPROMInPieces(StructPICBootloaderInfo oPIC, int iPiece)
        {
            SCommunicationError oCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
            int iBytesProgrammed = 0;
            if (iPiece <= 0)
            {
                return new SCommunicationError(ECommunicationError.BL_ERROR_SEND_PACKET_INVALID);
            }
            // The loop ends when the address passes EndEE − 1, so a piece never reaches past
            // EndEE.
            for (long lngAddress = oPIC.DeviceDB.StartEE; lngAddress <= oPIC.DeviceDB.EndEE - 1; lngAddress += iPiece)
            {
                int iBytes = iPiece;
                if (lngAddress + iPiece > oPIC.DeviceDB.EndEE)
                {
                    iBytes = (int)(oPIC.DeviceDB.EndEE - lngAddress);
                }
                // An error stops the loop; on success the count is that of the last piece.
                oCommError = EraseEEPROM(lngAddress, iBytes);
                iBytesProgrammed = oCommError.AffectedDataBytesOrElements;
                if (oCommError.IsError)
                {
                    break;
                }
            }
            return oCommError.IsError ? oCommError : new SCommunicationError(ECommunicationError.NO_ERROR, iBytesProgrammed);
        }

        /// <summary>EEPROM write of iBytesToErase 0xFF bytes.</summary>
        public SCommunicationError EraseEEPROM(long lngAddress, int iBytesToErase)
        {
            // Erasing here is a normal EEPROM write of iBytesToErase bytes of 0xFF.
            DoInvokeInfoUpdate("Erasing EEPROM memory...");
            byte[] aPayload = AddressPayload(lngAddress, CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA - 1 + iBytesToErase);
            aPayload[4] = (byte)(iBytesToErase & 0xFF);
            aPayload[5] = (byte)((iBytesToErase >> 8) & 0xFF);
            for (int i = 0; i < iBytesToErase; i++)
            {
                // Data starts after the 6-byte header.
                aPayload[i + 6] = 0xFF;
            }
            byte[] aReceiveBuffer = new byte[1];
            SCommunicationError oCommError = TransferData(enBootloaderCommands.CMD_WRITE_EEPROM, aPayload, aPayload.Length, ref aReceiveBuffer, 1);
            return CheckCommandEcho(oCommError, aReceiveBuffer, CMD_WRITE_EEPROM);
        }

        /// <summary>
        /// Payload: 3 address bytes, 0, a one-byte count, then the data; the bootloader answers
        /// 0x07.
        /// </summary>
        public SCommunicationError WriteConfigFuses(long lngAddress, byte[] aConfigFusesData, int iBytesToWrite)
        {
            byte[] aPayload = AddressPayload(lngAddress, CMD_WRITE_CONFIG_FUSES_LENGTH_WITHOUT_DATA - 1 + aConfigFusesData.Length);
            aPayload[4] = (byte)(iBytesToWrite & 0xFF);
            Array.Copy(aConfigFusesData, 0, aPayload, 5, aConfigFusesData.Length);
            byte[] aReceiveBuffer = new byte[1];
            SCommunicationError oCommError = TransferData(enBootloaderCommands.CMD_WRITE_CONFIG_FUSES, aPayload, aPayload.Length, ref aReceiveBuffer, 1);
            return CheckCommandEcho(oCommError, aReceiveBuffer, CMD_WRITE_CONFIG_FUSES);
        }

        /// <summary>Leaves the bootloader (no answer expected).</summary>
        public virtual SCommunicationError RunApplication()
        {
            // No answer is read: with the STX echo this is sent once, and without it, it is
            // retried until a timeout is reported.
            DoInvokeInfoUpdate("Run application...");
            return TransferData(enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE);
        }

        /// <summary>
        /// Starting the application is the same as RunApplication.
        /// </summary>
        public override SCommunicationError StartApplication()
        {
            return RunApplication();
        }

        /// <summary>Maps an Intel hex address to flash, EEPROM, config or user ID space; true when it is outside all of them.</summary>
        public bool ConvertHexFileAddressToDeviceAddress(StructBootloaderInfo oBootloaderInf, long lngHexAddress, ref long lngDeviceAddress)
        {
            // Returns false when the address was mapped and true when it lies outside every range;
            // the check order is flash, EEPROM, config, user IDs.
            var oPIC = (StructPICBootloaderInfo)oBootloaderInf.SpecificBootloaderInfo;
            // The flash test uses the hex address divided by BytesPerAddressFlash; the other
            // ranges use the raw address, shifted by StartFlash for PIC16.
            long lngAddress = (long)Math.Round((double)lngHexAddress / oPIC.BytesPerAddressFlash);
            long lngConfigHexAddress = lngHexAddress;
            long lngEEPROMHexAddress = lngHexAddress;
            long lngUserIDsHexAddress = lngHexAddress;
            if (oPIC.FamilyID == enMCU_Model.MCU_MODEL_PIC16)
            {
                lngConfigHexAddress = lngHexAddress - oPIC.DeviceDB.StartFlash;
                lngEEPROMHexAddress = lngHexAddress - oPIC.DeviceDB.StartFlash;
                lngUserIDsHexAddress = lngHexAddress - oPIC.DeviceDB.StartFlash;
            }
            // Ranges are inclusive at both ends. Example: PIC18 hex 3145729 is above EndFlash
            // 65536, outside EEPROM, and inside config 3145728..3145742, so it maps to itself.
            if (lngAddress >= oPIC.DeviceDB.StartFlash && lngAddress <= oPIC.DeviceDB.EndFlash)
            {
                lngDeviceAddress = lngAddress;
                return false;
            }
            if (lngEEPROMHexAddress >= oPIC.DeviceDB.StartEE && lngEEPROMHexAddress <= oPIC.DeviceDB.EndEE)
            {
                lngDeviceAddress = lngEEPROMHexAddress;
                return false;
            }
            if (lngConfigHexAddress >= oPIC.DeviceDB.StartConfig && lngConfigHexAddress <= oPIC.DeviceDB.EndConfig)
            {
                lngDeviceAddress = lngConfigHexAddress;
                return false;
            }
            if (lngUserIDsHexAddress >= oPIC.DeviceDB.StartUser && lngUserIDsHexAddress <= oPIC.DeviceDB.EndUser)
            {
                lngDeviceAddress = lngUserIDsHexAddress;
                return false;
            }
            return true;
        }

        #endregion

        #region Debug

        /// <summary>VB levels: -1 error (critical with an exception), 0 warning, 1 verbose.</summary>
        private void Debug(int iLevel, string s, Exception e = null,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // -1 becomes CRITICAL when an exception is passed and ERROR otherwise; 0 becomes
            // WARNING and any positive level VERBOSE.
            EDebugLevel eLevel = iLevel < 0 ? (e != null ? EDebugLevel.CRITICAL : EDebugLevel.ERROR) : iLevel == 0 ? EDebugLevel.WARNING : EDebugLevel.VERBOSE;
            // The Lazy wrappers leave building the name, thread ID and message to the logger,
            // which can skip them.
            S_DEBUG.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => S_DEBUG.GetThreadID()),
                new Lazy<string>(() => s), eLevel, this.Serial, e, filePath, memberName, callingLineNum);
        }

        #endregion
    }
}
