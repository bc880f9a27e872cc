/*
 * Declares the managed shapes of data exchanged with unmanaged code: enums, sequential-layout
 * structs whose field order, inline strings and fixed arrays must match the unmanaged definitions
 * byte for byte, and Cdecl delegate types through which unmanaged code hands frames, signals,
 * errors, events, macro states and transport results back. Packed flag words are modeled as
 * structs around one private uint, whose properties read and write bit ranges through GetField and
 * SetField. Explicit-layout unions overlay generic, LIN and CAN views of the same word at offset
 * 0. Two ToString overrides turn error and signal records into readable text.
 */
#pragma warning disable 1591

namespace de.lorrezo.BLC {
  
  
  using System;
  using System.Runtime.InteropServices;
  using System.Security;
  using System.Text;
  
  
  public static partial class BabyLin {
    /// <summary>
    /// Values are implicit: LD_COMPLETED is 0, LD_FAILED 1, LD_IN_PROGRESS 2. As a field of
    /// BLC_dtl_t it marshals as its int underlying type, so reordering members changes how received
    /// numbers are read.
    /// </summary>
    public enum BLC_DTL_STATUS
     {
          LD_COMPLETED = 0,
          LD_FAILED,
          LD_IN_PROGRESS
     };

    /// <summary>
    /// Numbers are explicit and 4 is skipped, so casting a raw 4 yields an unnamed enum value
    /// rather than an error. The CAN protocol flag word stores this type in 6 bits, so values up to
    /// 63 round-trip.
    /// </summary>
    public enum AdHocProtocolType
    {
        RAW = 0,
        DTL_ISOTP = 1,
        ISOTP_WITHOUT_NAD = 2,
        WEBASTO_UHW2 = 3,
        WEBASTO_STD = 5,
        KLINE_RAW = 6,
    };

    /// <summary>
    /// Five 4-byte fields in declaration order, 20 bytes with no padding; the order must stay as is
    /// because marshaling maps fields by position.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_macrostate_t
    {
	    public int channelid;
	    public int macronr;
	    public int cmdnr;
        public int state;
        public uint timestamp;
    };

    /// <summary>
    /// StructLayout defaults to CharSet.Ansi, so name is a 128-byte inline buffer holding at most
    /// 127 characters plus the terminating null; longer managed strings are truncated when
    /// marshaled out.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_targetid_t
     {
      public ushort type;
      public ushort version;
      public ushort build;
      public ushort flags;
      public int serial;
      public int heapsize;
      public int numofchannels;
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] 
      public string name;
     }
    /// <summary>
    /// name is an inline 256-byte ANSI buffer with 255 usable characters; the two version fields
    /// marked obsolete still occupy their slots and must stay so the layout keeps its size.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public struct BLC_sdfInfo_t {
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
      public string name;
      public short sectionCount;
      public short version_major; // obsolet
      public short version_minor; // obselet
    }
    /// <summary>
    /// The inline 4096-byte description makes each marshaled instance over 4 KB, all of it copied
    /// on every marshal.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public struct SDF_sectionInfo_t {
      public int sectionNr;
      public int type;
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
      public string name;
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 4096)]
      public string description;
    }

    /// <summary>
    /// Eight bytes: timestamp, then type, which selects the message in ToString, and status, whose
    /// meaning depends on type.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_error_t 
    {
        public uint timestamp;
        public ushort type;
        public ushort status;

        /// <summary>
        /// Maps type to a fixed English text and, for most types, appends status in decimal under a
        /// label that says how to read it (frame id, internal status, speed, KWP code, bitmap).
        /// Type 7 and any other unlisted value, such as 0 or 21, fall to the default branch, which
        /// prints only status, so the type number itself is not shown. Example: type 4, status 33
        /// gives "Checksum failed, Frame-ID: 33".
        /// </summary>
        public override string ToString() {
            StringBuilder sb = new StringBuilder();
            switch (type)
            {
            case 1: 
                sb.Append("Parity error in ID"); 
                break;
            case 2: 
                sb.Append("Read data from BUS does not match send data");
                sb.Append(", ");
                sb.Append("Frame-ID: " + status); 
                break;
            case 3:
                sb.Append("Framing error in data reception");
                sb.Append(", ");
                sb.Append("Frame-ID: " + status); 
                break;

            case 4:
                sb.Append("Checksum failed");
                sb.Append(", ");
                sb.Append("Frame-ID: " + status);
                break;
                
            case 5:
                sb.Append("Data timed out");
                sb.Append(" (incomplete msg reception; ");
                sb.Append("typ. not responding slave)");
                sb.Append(", ");
                sb.Append("Frame-ID: " + status);
                break;
                
            case 6:
                sb.Append("Unexpected state sequencing");
                sb.Append(", ");
                sb.Append("Internal status: " + status);
                break;
                
            case 8:
                sb.Append("Error in macro execution");                
                sb.Append(", ");
                sb.Append("Internal status: " + status);
                break;
                
            case 9:
                sb.Append("Bus is already used");
                sb.Append(" (Bus busy or short circuited to ground)");                
                sb.Append(", ");
                sb.Append("Internal status: " + status);
                break;
                
            case 10:
                sb.Append("Bus is offline");
                sb.Append(" (no bus power)");                
                sb.Append(", ");
                sb.Append("Internal status: " + status);
                break;

            case 11:
                sb.Append("Actual bus-speed differs from LDF bus speed (Warning)");                
                sb.Append(", ");
                sb.Append("Actual speed : " + status);
                break;

            case 12:
                sb.Append("Error in KWP");
                sb.Append(", ");
                sb.Append("KWP error code: " + status);
                break;

            case 13:
                sb.Append("Application error");
                break;

            case 14:
                sb.Append("Response send buffer overflow occured");
                break;

            case 15:
                sb.Append("CAN error disappeared");
                break;

            // Here status is a bitmap: each of the low six bits adds one label in ascending bit
            // order, while higher bits appear only in the number. Example: status 5 (bits 0 and 2)
            // yields "CAN error, Bitmap: 5, no Ack, framing error"; status 0 yields just "CAN
            // error, Bitmap: 0".
            case 16:
                sb.Append("CAN error");
                sb.Append(", ");
                sb.Append("Bitmap: " + status);
                if (status != 0)
                {
                    if ((status & 1) != 0)
                    {
                        sb.Append(", ");
                        sb.Append("no Ack");
                    }
                    if ((status & 2) != 0)
                    {
                        sb.Append(", ");
                        sb.Append("stuffing error");
                    }
                    if ((status & 4) != 0)
                    {
                        sb.Append(", ");
                        sb.Append("framing error");
                    }
                    if ((status & 8) != 0)
                    {
                        sb.Append(", ");
                        sb.Append("recessive bit error");
                    }
                    if ((status & 16) != 0)
                    {
                        sb.Append(", ");
                        sb.Append("dominant bit error");
                    }
                    if ((status & 32) != 0)
                    {
                        sb.Append(", ");
                        sb.Append("checksum error ");
                    }
                }
                break;

            case 17:
                sb.Append("A received Frame does not match its definition in the SDF");
                sb.Append(", ");
                sb.Append("The Frame number in the SDF : " + status);
                break;

            case 18:
                sb.Append("LIN master Bus Low level too lang");
                sb.Append(" (master pull-up destroying danger)");
                break;

            case 19:
                sb.Append("Queue overflow of an internal buffer/queue");
                sb.Append(", ");
                sb.Append("Internal status: " + status);
                break;

            case 20:
                sb.Append("Error while loading SDF from persistent memory");
                sb.Append(", ");
                sb.Append("Internal status: " + status);
                break;

            case 0xFFFF:
                sb.Append("Error in DLL occurred");
                sb.Append(", ");
                sb.Append("DLL status code : " + status);
                break;
            default:
                sb.Append("Unknown Error: " + status);
                break;
            }
            return sb.ToString();

        }
    };
    
    /// <summary>
    /// Four 4-byte fields, 16 bytes; event_nr and data are passed on as raw ints with no decoding
    /// here.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_event_t {
      public uint timestamp; // local-time from target
      public uint pc_timestamp; // pc-time at recipt of event - may not be packetloss independent / big time-drifts are possible
      public int event_nr;
      public int data; 
    };
    /// <summary>
    /// frameData is an 8-byte buffer embedded inline, not a pointer, and lenOfData is a separate
    /// single byte. Sequential layout inserts padding where natural alignment requires it, so the
    /// unmanaged definition must use the same packing.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_frame_t {
        public uint chId;
        public uint timestamp;
        public int intime;
        public uint frameId;
        public byte lenOfData;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public byte[] frameData;
        public short frameFlags;
        public short busFlags;
        public byte checksum;
    };
    /// <summary>
    /// Same field order as BLC_frame_t, but lenOfData widens to uint and the inline buffer to 1024
    /// bytes, so the two types are not interchangeable when marshaling and each jumbo callback
    /// copies over 1 KB.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_jumboframe_t {
        public uint chId;
        public uint timestamp;
        public int intime;
        public uint frameId;
        public uint lenOfData;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1024)]
        public byte[] frameData;
        public short frameFlags;
        public short busFlags;
        public byte checksum;
    };    
    /// <summary>
    /// Four ints, 16 bytes, no padding.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_ADHOC_EXECUTE_t {
        public int nad;
        public int p2_extended;
        public int flow_control_st_min;
        public int flow_control_block_size;
    }
    /// <summary>
    /// value is a 64-bit unsigned scalar; arrayData is an 8-byte inline buffer whose used entries
    /// ToString counts by arrayLength.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_signal_t {
        public int index;
        public int isArray;
        public UInt64 value;
        public int arrayLength;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
        public byte[] arrayData;
        public uint timestamp;
        public byte chId;

        /// <summary>
        /// Prints every field except timestamp and chId, listing arrayData entries 0 to
        /// arrayLength-1 whatever isArray holds. A zero or negative arrayLength prints "[]"; a
        /// length above the array's size, or a positive length with a null array, throws. Example:
        /// arrayLength 3 with data 1, 2, 3 gives "arrayData=[1,2,3]".
        /// </summary>
        override public string ToString() {
            StringBuilder sb = new StringBuilder();
            sb.Append("BLC_signal_t: ");
            sb.AppendFormat("index={0} ", index);
            sb.AppendFormat("isArray={0} ", isArray);
            sb.AppendFormat("value={0} ", value);
            sb.AppendFormat("arrayLength={0} ", arrayLength);
            sb.Append("arrayData=[");
            for (int i = 0; i < arrayLength; i ++) {
                // The comma goes only between entries, never leading or trailing.
                if (i > 0) sb.Append(",");
                sb.Append(arrayData[i]);
            }
            sb.Append("]");
            return sb.ToString();
        }
    }
    /// <summary>
    /// The three reserved ints are never read here but keep associatedWithSectionNr at its
    /// unmanaged offset.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public  struct BLC_channelInfo_t {
        public ushort id;                     // the phisical channel id e.g 1 or 2,(0: no channel; 1..n for channel 1..n)
        public ushort type;                   // type of the channel (LIN, KLINE, ...)
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
        public string name;                   // name of the channel (as defined in SDF)
        public int maxBaudrate;               // max. supported baudrate, if the channel supports different speeds otherwise 0
        public int reserved1;               
        public int reserved2;
        public int reserved3;
        public int associatedWithSectionNr; // SectionNr in SDF-file (used for master-service, optional also for Slaves)
    }

    

    /// <summary>
    /// A 128-byte ANSI name, then int type and short nr; sequential layout pads the total up to the
    /// struct's alignment.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_sectionInfo_t {
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
        public string name;
        public int type;
        public short nr;
    }
    /// <summary>
    /// Two 256-byte ANSI buffers; managed strings longer than 255 characters are truncated when
    /// marshaled out.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BLC_portInfo_t {
        public int portNr;
        public int type;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
        public string name;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
        public string device;
    }   

    /// <summary>
    /// C# structs default to sequential layout, so the missing attribute changes nothing. status
    /// marshals as int, and after the byte nad alignment pads before the int length. data is a
    /// 4096-byte inline buffer, so each transfer copies the full 4 KB even when length is small.
    /// </summary>
    public struct BLC_dtl_t
    {
        public BLC_DTL_STATUS status;
        public byte nad;
        public int length;
        [MarshalAs(UnmanagedType.ByValArray,SizeConst=4096)]
        public byte[] data;
    }


    /// <summary>
    /// Reads the bit range of the given width that starts at bit offset of a packed flag word.
    /// </summary>
    private static uint GetField(uint mem, int offset, int width)
    {
        // The mask is built in 64 bits so width 32 yields 0xFFFFFFFF; a 32-bit shift by 32 would
        // wrap to 1 and give a zero mask. Example: mem 0x530, offset 4, width 2: 0x530 >> 4 is
        // 0x53, and 0x53 & 3 is 3.
        return (mem >> offset) & (uint)((1UL << width) - 1);
    }

    /// <summary>
    /// Writes value into the bit range of the given width that starts at bit offset; the other
    /// bits of the word keep their value.
    /// </summary>
    private static void SetField(ref uint mem, uint value, int offset, int width)
    {
        // Example: mem 0xFF, value 1, offset 4, width 2: mask is 0x30, mem & ~mask is 0xCF, (1 <<
        // 4) & 0x30 is 0x10, and the result is 0xDF.
        uint mask = (uint)((1UL << width) - 1) << offset;
        // Masking the shifted value drops bits of value beyond width, so writing 5 to a 2-bit
        // field stores 1 and leaves neighbouring fields untouched.
        mem = (mem & ~mask) | ((value << offset) & mask);
    }

    /// <summary>
    /// Wraps one private uint; the thirteen properties split it into ranges that cover bits 0 to 31
    /// exactly once, so no setter disturbs another field. As a value type, setting a property on a
    /// copy, such as one returned by another property, leaves the original word unchanged.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public struct BLC_ADHOC_SERVICE_FLAGS_GENERIC_t
     {
            uint __mem;
            public uint Unused1 { get { return GetField(__mem, 0, 2); }    set { SetField(ref __mem, value, 0, 2); } }
            public uint Unused2 { get { return GetField(__mem, 2, 2); }    set { SetField(ref __mem, value, 2, 2); } }
            public uint TxShortenSF { get { return GetField(__mem, 4, 2); }    set { SetField(ref __mem, value, 4, 2); } }
            public uint ExpectShortenedSF { get { return GetField(__mem, 6, 2); }    set { SetField(ref __mem, value, 6, 2); } }
            public uint TxShortenLCF { get { return GetField(__mem, 8, 2); }    set { SetField(ref __mem, value, 8, 2); } }
            public uint ExpectShortenedLCF { get { return GetField(__mem, 10, 2); }    set { SetField(ref __mem, value, 10, 2); } }
            public uint Unused3 { get { return GetField(__mem, 12, 8); }    set { SetField(ref __mem, value, 12, 8); } }
            public uint UseStdPosRsp { get { return GetField(__mem, 20, 2); }    set { SetField(ref __mem, value, 20, 2); } }
            public uint UseStdNegativeRsp { get { return GetField(__mem, 22, 2); }    set { SetField(ref __mem, value, 22, 2); } }
            public uint RequestOnly { get { return GetField(__mem, 24, 1); }    set { SetField(ref __mem, value, 24, 1); } }
            public uint Unused4 { get { return GetField(__mem, 25, 2); }    set { SetField(ref __mem, value, 25, 2); } }
            public uint AcceptAnyContainerSize { get { return GetField(__mem, 27, 2); }    set { SetField(ref __mem, value, 27, 2); } }
            public uint Unused5 { get { return GetField(__mem, 29, 3); }    set { SetField(ref __mem, value, 29, 3); } }
    };

    /// <summary>
    /// Same bit map as the generic view, except bits 0-1 and 2-3 carry the transmit and expected
    /// checksum type instead of unused bits.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public struct BLC_ADHOC_SERVICE_FLAGS_LIN_t
     {
            uint __mem;
            public uint TxChecksumType { get { return GetField(__mem, 0, 2); }    set { SetField(ref __mem, value, 0, 2); } }
            public uint ExpectChecksumType { get { return GetField(__mem, 2, 2); }    set { SetField(ref __mem, value, 2, 2); } }
            public uint TxShortenSF { get { return GetField(__mem, 4, 2); }    set { SetField(ref __mem, value, 4, 2); } }
            public uint ExpectShortenedSF { get { return GetField(__mem, 6, 2); }    set { SetField(ref __mem, value, 6, 2); } }
            public uint TxShortenLCF { get { return GetField(__mem, 8, 2); }    set { SetField(ref __mem, value, 8, 2); } }
            public uint ExpectShortenedLCF { get { return GetField(__mem, 10, 2); }    set { SetField(ref __mem, value, 10, 2); } }
            public uint Unused3 { get { return GetField(__mem, 12, 8); }    set { SetField(ref __mem, value, 12, 8); } }
            public uint UseStdPosRsp { get { return GetField(__mem, 20, 2); }    set { SetField(ref __mem, value, 20, 2); } }
            public uint UseStdNegativeRsp { get { return GetField(__mem, 22, 2); }    set { SetField(ref __mem, value, 22, 2); } }
            public uint RequestOnly { get { return GetField(__mem, 24, 1); }    set { SetField(ref __mem, value, 24, 1); } }
            public uint Unused4 { get { return GetField(__mem, 25, 2); }    set { SetField(ref __mem, value, 25, 2); } }
            public uint AcceptAnyContainerSize { get { return GetField(__mem, 27, 2); }    set { SetField(ref __mem, value, 27, 2); } }
            public uint Unused5 { get { return GetField(__mem, 29, 3); }    set { SetField(ref __mem, value, 29, 3); } }
    };

    /// <summary>
    /// Shares bits 4-11, 20-24 and 27-31 with the generic view; bits 0-3 hold frame id sizes, 12-19
    /// CAN FD settings and 25-26 TxNoFlowControlWait instead of unused bits.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public struct BLC_ADHOC_SERVICE_FLAGS_CAN_t
     {
            uint __mem;
            public uint TxFrameIdSize { get { return GetField(__mem, 0, 2); }    set { SetField(ref __mem, value, 0, 2); } }
            public uint ExpectFrameIdSize { get { return GetField(__mem, 2, 2); }    set { SetField(ref __mem, value, 2, 2); } }
            public uint TxShortenSF { get { return GetField(__mem, 4, 2); }    set { SetField(ref __mem, value, 4, 2); } }
            public uint ExpectShortenedSF { get { return GetField(__mem, 6, 2); }    set { SetField(ref __mem, value, 6, 2); } }
            public uint TxShortenLCF { get { return GetField(__mem, 8, 2); }    set { SetField(ref __mem, value, 8, 2); } }
            public uint ExpectShortenedLCF { get { return GetField(__mem, 10, 2); }    set { SetField(ref __mem, value, 10, 2); } }
            public uint TxCanFDBaudSwitch { get { return GetField(__mem, 12, 2); }    set { SetField(ref __mem, value, 12, 2); } }
            public uint ExpectCanFDBaudSwitch { get { return GetField(__mem, 14, 2); }    set { SetField(ref __mem, value, 14, 2); } }
            public uint TxCanFDFrame { get { return GetField(__mem, 16, 2); }    set { SetField(ref __mem, value, 16, 2); } }
            public uint ExpectCanFDFrame { get { return GetField(__mem, 18, 2); }    set { SetField(ref __mem, value, 18, 2); } }
            public uint UseStdPosRsp { get { return GetField(__mem, 20, 2); }    set { SetField(ref __mem, value, 20, 2); } }
            public uint UseStdNegativeRsp { get { return GetField(__mem, 22, 2); }    set { SetField(ref __mem, value, 22, 2); } }
            public uint RequestOnly { get { return GetField(__mem, 24, 1); }    set { SetField(ref __mem, value, 24, 1); } }
            public uint TxNoFlowControlWait { get { return GetField(__mem, 25, 2); }    set { SetField(ref __mem, value, 25, 2); } }
            public uint AcceptAnyContainerSize { get { return GetField(__mem, 27, 2); }    set { SetField(ref __mem, value, 27, 2); } }
            public uint Unused1 { get { return GetField(__mem, 29, 3); }    set { SetField(ref __mem, value, 29, 3); } }
    };


    /// <summary>
    /// Each view is one uint at offset 0, so all three alias the same four bytes: writing
    /// lin.TxChecksumType also changes generic.Unused1, since both use bits 0-1. The marshaled size
    /// stays 4 bytes.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, CharSet = CharSet.Ansi)]
    public struct BLC_ADHOC_SERVICE_FLAGS_t
     {
            [FieldOffset(0)] public BLC_ADHOC_SERVICE_FLAGS_GENERIC_t generic;
            [FieldOffset(0)] public BLC_ADHOC_SERVICE_FLAGS_LIN_t lin;
            [FieldOffset(0)] public BLC_ADHOC_SERVICE_FLAGS_CAN_t can;
     };
    /// <summary>
    /// Default sequential layout applies; name is pointer-sized, so offsets and total size differ
    /// between 32- and 64-bit processes, and alignment of the Int64 fields may add padding. name is
    /// a raw pointer, so no string conversion happens and the memory it points to must stay valid
    /// while unmanaged code reads it.
    /// </summary>
    public struct BLC_ADHOC_SERVICE_t {
        public IntPtr name;
        public BLC_ADHOC_SERVICE_FLAGS_t flags;
        public Int32 req_frame_id;
        public Int64 req_container_size;
        public Int64 req_payload_size;
        public Int32 req_slot_time;
        public Int32 rsp_frame_id;
        public Int64 rsp_container_size;
        public Int64 rsp_payload_size;
        public Int32 rsp_slot_time;
        public Int32 rsp_delay;
    };

    public partial struct BLC_ADHOC_PROTOCOL_FLAGS_LIN_t
     {
            /// <summary>
            /// These properties sit at the same bit positions as the like-named ones in the CAN
            /// protocol view, while bits 23-27 stay Unused3 where the CAN view holds CAN FD
            /// expectations and TxNoFlowControlWait.
            /// </summary>
            public uint TxShortenLCF { get { return GetField(__mem, 12, 1); }   set { SetField(ref __mem, value, 12, 1); } }
            public uint Unused2 { get { return GetField(__mem, 13, 3); }    set { SetField(ref __mem, value, 13, 3); } }
            public uint UseStdPosRsp { get { return GetField(__mem, 16, 1); }    set { SetField(ref __mem, value, 16, 1); } }
            public uint UseStdNegativeRsp { get { return GetField(__mem, 17, 1); }   set { SetField(ref __mem, value, 17, 1); } }
            public uint IsSlaveProtocol { get { return GetField(__mem, 18, 1); }  set { SetField(ref __mem, value, 18, 1); } }
            public uint ExpectShortenedSF { get { return GetField(__mem, 19, 2); }   set { SetField(ref __mem, value, 19, 2); } }
            public uint ExpectShortenedLCF { get { return GetField(__mem, 21, 2); }  set { SetField(ref __mem, value, 21, 2); } }
            public uint Unused3 { get { return GetField(__mem, 23, 5); }   set { SetField(ref __mem, value, 23, 5); } }
            public uint AcceptAnyContainerSize { get { return GetField(__mem, 28, 1); }  set { SetField(ref __mem, value, 28, 1); } }
            public uint TxShortenedFlowcontrol { get { return GetField(__mem, 29, 1); }    set { SetField(ref __mem, value, 29, 1); } }
    };

    /// <summary>
    /// Unlike the service flags, many fields here are single bits, so SetField keeps only bit 0 of
    /// the value: setting TxCanFDFrame to 2 stores 0. Properties cover bits 0 to 29; bits 30 and 31
    /// have no accessor and keep whatever the word was given.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public struct BLC_ADHOC_PROTOCOL_FLAGS_CAN_t
     {
            uint __mem;
            /// <summary>
            /// The getter casts the low 6 bits straight to the enum, so a pattern matching no
            /// member, such as 4, comes back as an unnamed value.
            /// </summary>
            public AdHocProtocolType ProtocolType { get { return (AdHocProtocolType)GetField(__mem, 0, 6); }   set { SetField(ref __mem, (UInt32)value, 0, 6); } }
            public uint TxCanFDBaudSwitch { get { return GetField(__mem, 6, 1); }   set { SetField(ref __mem, value, 6, 1); } }
            public uint TxCanFDFrame { get { return GetField(__mem, 7, 1); }  set { SetField(ref __mem, value, 7, 1); } }
            public uint TxFrameIdSize { get { return GetField(__mem, 8, 1); } set { SetField(ref __mem, value, 8, 1); } }
            public uint ExpectFrameIdSize { get { return GetField(__mem, 9, 2); }   set { SetField(ref __mem, value, 9, 2); } }
            public uint TxShortenSF { get { return GetField(__mem, 11, 1); }   set { SetField(ref __mem, value, 11, 1); } }
            public uint TxShortenLCF { get { return GetField(__mem, 12, 1); }   set { SetField(ref __mem, value, 12, 1); } }
            public uint Unused1 { get { return GetField(__mem, 13, 3); }  set { SetField(ref __mem, value, 13, 3); } }
            public uint UseStdPosRsp { get { return GetField(__mem, 16, 1); }    set { SetField(ref __mem, value, 16, 1); } }
            public uint UseStdNegativeRsp { get { return GetField(__mem, 17, 1); }   set { SetField(ref __mem, value, 17, 1); } }
            public uint IsSlaveProtocol { get { return GetField(__mem, 18, 1); }  set { SetField(ref __mem, value, 18, 1); } }
            public uint ExpectShortenedSF { get { return GetField(__mem, 19, 2); }   set { SetField(ref __mem, value, 19, 2); } }
            public uint ExpectShortenedLCF { get { return GetField(__mem, 21, 2); }  set { SetField(ref __mem, value, 21, 2); } }
            public uint ExpectCanFDBaudSwitch { get { return GetField(__mem, 23, 2); }   set { SetField(ref __mem, value, 23, 2); } }
            public uint ExpectCanFDFrame { get { return GetField(__mem, 25, 2); } set { SetField(ref __mem, value, 25, 2); } }
            public uint TxNoFlowControlWait { get { return GetField(__mem, 27, 1); }   set { SetField(ref __mem, value, 27, 1); } }
            public uint AcceptAnyContainerSize { get { return GetField(__mem, 28, 1); }  set { SetField(ref __mem, value, 28, 1); } }
            public uint TxShortenedFlowcontrol { get { return GetField(__mem, 29, 1); }    set { SetField(ref __mem, value, 29, 1); } }
    };

    /// <summary>
    /// All views overlay offset 0, so setting can.ProtocolType and then reading lin properties
    /// reads the same word.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, CharSet = CharSet.Ansi)]
    public struct BLC_ADHOC_PROTOCOL_FLAGS_t
     {
            [FieldOffset(0)] public BLC_ADHOC_PROTOCOL_FLAGS_GENERIC_t generic;
            [FieldOffset(0)] public BLC_ADHOC_PROTOCOL_FLAGS_LIN_t lin;
            [FieldOffset(0)] public BLC_ADHOC_PROTOCOL_FLAGS_CAN_t can;
     };

    /// <summary>
    /// Default sequential layout; the byte active is followed by padding before req_slot_time, and
    /// fill_byte at the end gets trailing padding up to the struct's alignment.
    /// </summary>
    public struct BLC_ADHOC_PROTOCOL_t {
        public IntPtr name;
        public BLC_ADHOC_PROTOCOL_FLAGS_t flags;
        public byte active;
        public int req_slot_time;      // optional: complete time for transmission (usec)
        public int rsp_slot_time;      // optional: complete time for reception (usec)
        public int rsp_delay;          // optional (usec)
        public byte fill_byte;
    };

    /// <summary>
    /// Implicit values 0 to 5 in declaration order; BLC_ANSWER_TYPE_UNKNOWN is 5.
    /// </summary>
    public enum BLC_ANSWER_TYPE 
    {
        BLC_ANSWER_TYPE_INT = 0,
        BLC_ANSWER_TYPE_STR,
        BLC_ANSWER_TYPE_BIN,
        BLC_ANSWER_TYPE_INT64,
        BLC_ANSWER_TYPE_FLOAT,
        BLC_ANSWER_TYPE_UNKNOWN
    }

    /// <summary>
    /// Each delegate type is called from unmanaged code with the Cdecl convention, and struct
    /// arguments arrive by value as marshaled copies. An instance handed to unmanaged code must
    /// stay referenced from managed code as long as it may be called, or the garbage collector can
    /// reclaim it.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackDTLDelegate(IntPtr handle, BLC_dtl_t dtl);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackDebugDelegate(IntPtr handle, [MarshalAs(UnmanagedType.LPStr)] string data);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackErrorDelegate(IntPtr handle, BLC_error_t error);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackFrameDelegate(IntPtr handle, BLC_frame_t frame);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackJumboFrameDelegate(IntPtr handle, BLC_jumboframe_t frame);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackMacroStateDelegate(IntPtr handle, BLC_macrostate_t macrostate);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackSignalDelegate(IntPtr handle, BLC_signal_t signal);

    /// <summary>
    /// The UserData variants add a trailing IntPtr userdata after the same arguments, received as
    /// an opaque pointer.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataDTLDelegate(IntPtr handle, BLC_dtl_t dtl, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataDebugDelegate(IntPtr handle, [MarshalAs(UnmanagedType.LPStr)] string data, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataErrorDelegate(IntPtr handle, BLC_error_t error, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataEventDelegate(IntPtr handle, BLC_event_t eventData, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataFrameDelegate(IntPtr handle, BLC_frame_t frame, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataJumboFrameDelegate(IntPtr handle, BLC_jumboframe_t frame, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataMacroStateDelegate(IntPtr handle, BLC_macrostate_t macrostate, IntPtr userdata);
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataSignalDelegate(IntPtr handle, BLC_signal_t signal, IntPtr userdata);
    /// <summary>
    /// Puts an int result before the handle, unlike the other delegates, which start with the
    /// handle.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataUnifiedAccessAsyncDelegate(int result, IntPtr handle, IntPtr userdata);
    /// <summary>
    /// Receives only the handle and userdata, with no payload.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CallBackUserDataUnifiedAccessDelegate(IntPtr handle, IntPtr userdata);
 
  } // END public static partial class BabyLin
} // END namespace de.lorrezo.BLC
