// Stand-in for an actuator control box (a device, not rebuilt): a simulated XCP slave with its own
// memory, written from what the communication library (002) sends. It keeps ID data, RAM (with
// measurement values that change while it runs), a parameter image (EEPROM, written through a
// download buffer and made permanent by a commit), a fault log and DAQ lists, and answers every
// command from that state. The bus seams (SimLinBus for LIN, SimSerialPort for UART) hand it the
// command packets and carry its answers.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public partial class SimControlBox
    {
        // XCP command codes and packet identifiers
        private const byte CONNECT = 0xFF, DISCONNECT = 0xFE, GET_STATUS = 0xFD, SYNCH = 0xFC, GET_COMM_MODE_INFO = 0xFB,
            GET_SEED = 0xF8, UNLOCK = 0xF7, SET_MTA = 0xF6, UPLOAD = 0xF5, SHORT_UPLOAD = 0xF4, USER_CMD = 0xF1,
            DOWNLOAD = 0xF0, SHORT_DOWNLOAD = 0xED, SET_DAQ_PTR = 0xE2, WRITE_DAQ = 0xE1, SET_DAQ_LIST_MODE = 0xE0,
            START_STOP_DAQ_LIST = 0xDE, START_STOP_SYNCH = 0xDD, GET_DAQ_CLOCK = 0xDC, GET_DAQ_PROCESSOR_INFO = 0xDA,
            GET_DAQ_RESOLUTION_INFO = 0xD9, FREE_DAQ = 0xD6, ALLOC_DAQ = 0xD5, ALLOC_ODT = 0xD4, ALLOC_ODT_ENTRY = 0xD3;
        public const byte RES = 0xFF, ERR = 0xFE;
        // a DORTERIO handset key passed through XCP: 0xC7, then [0x94, key, motor group, 0, XOR of the four]
        private const byte HANDSET_KEY = 0xC7, KEY_UP = 0x51, KEY_DOWN = 0x52, KEY_STOP = 0x43;
        public const byte ERR_CMD_SYNCH = 0x00, ERR_CMD_UNKNOWN = 0x20, ERR_CMD_SYNTAX = 0x21, ERR_OUT_OF_RANGE = 0x22,
            ERR_ACCESS_DENIED = 0x24, ERR_ACCESS_LOCKED = 0x25, ERR_SEQUENCE = 0x29, ERR_DAQ_CONFIG = 0x2A, ERR_MEMORY_OVERFLOW = 0x30;

        // user command sub codes (USER_CMD + sub code)
        private const byte UC_BEGIN_FACTORY_DOWNLOAD = 0x01, UC_COMMIT_FACTORY = 0x02, UC_BEGIN_ADAPTIVE_DOWNLOAD = 0x03,
            UC_COMMIT_ADAPTIVE = 0x04, UC_RELOAD_DEFAULT_ADAPTIVE = 0x05, UC_DO_S0 = 0x06, UC_RESET = 0x07,
            UC_CLEAR_FAULTS = 0x0D, UC_PARAMETER_COMMIT = 0x0B, UC_BEGIN_PARAMETER_DOWNLOAD = 0x0C;
        // commit results
        public const byte COMMIT_OK = 0x00, COMMIT_PARAMETER_ERROR = 0x02, COMMIT_NO_CONFIG = 0x04;

        // address extensions (memory spaces)
        public const byte SPACE_RAM = 0, SPACE_EEPROM = 1, SPACE_FLASH = 2, SPACE_ID = 3, SPACE_FAULTS = 4;
        private const byte RESOURCE_CAL = 0x01, RESOURCE_DAQ = 0x04, RESOURCE_PGM = 0x10;

        // RAM measurement values (little endian) that DAQ lists point at
        public const int RAM_POSITION = 0x100, RAM_CURRENT = 0x102, RAM_TEMPERATURE = 0x104, RAM_TICKS = 0x108;

        private readonly object sync = new object();
        private readonly Random random;

        /// <summary>The box families: their fault entry layout and key algorithm differ.</summary>
        public enum EFamily { Lin, Uart, Can }

        /// <summary>A box of the LIN family or, with uart, of the UART family.</summary>
        public SimControlBox(byte nodeAddress, uint uniqueIdHash, bool uart)
            : this(nodeAddress, uniqueIdHash, uart ? EFamily.Uart : EFamily.Lin)
        {
        }

        public SimControlBox(byte nodeAddress, uint uniqueIdHash, EFamily family = EFamily.Lin)
        {
            NodeAddress = nodeAddress;
            Family = family;
            SeedType = (byte)(family == EFamily.Lin ? 1 : family == EFamily.Can ? 2 : 0);
            UniqueIdHash = uniqueIdHash;
            random = new Random((int)uniqueIdHash);
            SetId(0x00, 2, 5, 1, 7);                 // application version
            SetId(0x03, 0x4D, 0x53, 0x33, 0x32);     // bootloader CPU info
            SetId(0x04, 1, 0, 0, 0);                 // configuration version
            SetId(0x05, 1, 2, 0, 0);                 // diagnosis version
            SetId(0x06, 1, 4, 0, 0);                 // bootloader version
            SetId(0x07, 1, 2, 0, 0);                 // user command protocol version
            SetId(0x0A, 1, 0, 0, 0);                 // factory configuration version
            byte[] production = new byte[32];
            for (int i = 0; i < production.Length; i++) production[i] = (byte)(uniqueIdHash >> (8 * (i % 4)) ^ i);
            IdData[0x10] = production;              // production information
            IdData[0x18] = System.Text.Encoding.ASCII.GetBytes("SIM-DMS".PadRight(30, '\0'));   // displayed product name, 30 bytes
            SetId(0x19, 0x21, 0x00);                 // internal product type
            SetId(0x33, 16, 0);                      // fault entry length
            SetId(0x34, 32, 0);                      // maximum fault list entries
            InitProductionData();                    // IU characteristic, product info, HW calibration (SimProductionData.cs)
            SetId(0x11, 0x00, 0x02);                 // room for the global parameters: the parameter image (EEPROM), 512 bytes
            SetId(0x77, 0x00, 0x02);                 // room for the factory parameters (the same EEPROM)
            SetId(0x78, 0x00, 0x02);                 // room for the adaptive parameters (the same EEPROM)
            for (int i = 0; i < Eeprom.Length; i++) Eeprom[i] = (byte)(i * 7);
            Eeprom[0x10] = 50;                       // two parameters with limits the firmware checks at commit
            Eeprom[0x11] = 120;
            ParameterLimits[0x10] = (0, 100);
            ParameterLimits[0x11] = (10, 200);
            WriteRam16(RAM_POSITION, 500);
            WriteRam16(RAM_CURRENT, 0);
            WriteRam16(RAM_TEMPERATURE, 25);
            // LIN: TEMPERATURE, UNDER_VOLTAGE; UART: relay of motor 2 sticks off, MOSFET of motor 3 defect;
            // CAN: overspeed, slave lost
            LogFault((ushort)(family == EFamily.Uart ? 0x0102 : family == EFamily.Can ? 0x01 : 10), 3);
            LogFault((ushort)(family == EFamily.Uart ? 0x0201 : family == EFamily.Can ? 0x04 : 13), 1);
        }

        /// <summary>Service node address on the LIN bus.</summary>
        public byte NodeAddress { get; set; }
        public uint UniqueIdHash { get; }
        /// <summary>False makes the box silent (a slave that does not answer).</summary>
        public bool Answering { get; set; } = true;
        /// <summary>The box's bootloader (SimBootloader); XCP PROGRAM_START (0xD2) enters it.</summary>
        public SimBootloader Bootloader { get; set; }
        /// <summary>XCP opened through the LIN service channel (XCP_ON).</summary>
        public bool XcpOn { get; set; }
        public bool Connected { get; private set; }
        public int Resets { get; private set; }
        public int S0Resets { get; private set; }

        public readonly Dictionary<int, byte[]> IdData = new Dictionary<int, byte[]>();
        public readonly byte[] Ram = new byte[0x1000];
        public readonly byte[] Eeprom = new byte[0x200];
        public readonly byte[] Flash = new byte[0x400];
        /// <summary>Limits the firmware checks at commit: image offset of a byte parameter → allowed range.</summary>
        public readonly Dictionary<int, (byte Min, byte Max)> ParameterLimits = new Dictionary<int, (byte, byte)>();
        /// <summary>Fault log: fault number, occurrences, operating hours, temperature when it was logged.</summary>
        public readonly List<(ushort Number, byte Count, ushort Hours, byte Temperature)> FaultLog = new List<(ushort, byte, ushort, byte)>();
        public EFamily Family { get; }
        public int TotalFaultsSinceClear { get; private set; }
        /// <summary>Drive direction the handset side commands: -1 down, 0 stop, 1 up.</summary>
        public int Drive
        {
            get { lock (sync) return drive; }
            set { lock (sync) { drive = value; driveUntil = DateTime.MaxValue; } }
        }
        private int drive;
        private DateTime driveUntil = DateTime.MaxValue;
        private DateTime lastMove = DateTime.Now;
        /// <summary>Drive position (RAM), which moves while the box drives.</summary>
        public int Position { get { lock (sync) return ReadRam16(RAM_POSITION); } }

        private byte[] downloadBuffer;
        private byte mtaSpace;
        private long mtaAddress;
        private int mtaOffset;
        private byte protection = RESOURCE_CAL | RESOURCE_PGM;
        private byte[] seed = new byte[0];
        private byte seedResource;
        /// <summary>Key = seed XOR this byte XOR the pattern (the key algorithm of the box family: UART 0, LIN 1, CAN 2).</summary>
        public byte SeedType { get; set; }
        public byte[] SeedPattern { get; set; } = new byte[8];
        private uint ticks;

        // DAQ lists: list → ODTs → entries (size, address extension, address)
        private class DaqList { public List<List<(byte Size, byte Ext, long Address)>> Odts = new List<List<(byte, byte, long)>>(); public bool Selected, Running, Timestamp; public byte FirstPid; }
        private List<DaqList> daqLists = new List<DaqList>();
        private (int List, int Odt, int Entry) daqPtr;
        private bool daqRunning;

        private void SetId(int id, params byte[] data) { IdData[id] = data; }

        public void LogFault(ushort number, byte count)
        {
            lock (sync)
            {
                FaultLog.Add((number, count, (ushort)(100 * (FaultLog.Count + 1) + ticks / 3600), ReadRam(RAM_TEMPERATURE)));
                TotalFaultsSinceClear++;
                UpdateFaultIds();
            }
        }

        /// <summary>
        /// A fault entry as the box stores it (16 bytes). LIN boxes: size (2 bytes), operating hours (2),
        /// fault number, occurrences, temperature. UART and CAN boxes: fault number (2 bytes; CAN
        /// numbers fit the first), occurrences, operating hours (2), temperature.
        /// </summary>
        private byte[] FaultEntry(int index)
        {
            var f = FaultLog[index];
            byte[] entry = new byte[16];
            if (Family == EFamily.Lin)
            {
                entry[0] = 16;
                entry[2] = (byte)f.Hours; entry[3] = (byte)(f.Hours >> 8);
                entry[4] = (byte)f.Number; entry[5] = f.Count; entry[6] = f.Temperature;
            }
            else
            {
                entry[0] = (byte)f.Number; entry[1] = (byte)(f.Number >> 8);
                entry[2] = f.Count;
                entry[3] = (byte)f.Hours; entry[4] = (byte)(f.Hours >> 8); entry[5] = f.Temperature;
            }
            return entry;
        }

        private void UpdateFaultIds()
        {
            SetId(0x35, (byte)FaultLog.Count, (byte)(FaultLog.Count >> 8));
            SetId(0x36, (byte)TotalFaultsSinceClear, (byte)(TotalFaultsSinceClear >> 8));
        }

        private byte ReadRam(int address) => Ram[address];
        private void WriteRam16(int address, int value) { Ram[address] = (byte)value; Ram[address + 1] = (byte)(value >> 8); }
        private int ReadRam16(int address) => Ram[address] | (Ram[address + 1] << 8);

        /// <summary>Advances the box's own values by one cycle (drive position, motor current, time).</summary>
        public void Tick()
        {
            lock (sync)
            {
                ticks++;
                BitConverter.GetBytes(ticks).CopyTo(Ram, RAM_TICKS);
                // the drive moves 3 per 20 ms while it runs; a handset key holds it for a while only
                DateTime now = DateTime.Now;
                if (now > driveUntil) drive = 0;
                int steps = (int)((now - lastMove).TotalMilliseconds / 20);
                if (steps > 0) lastMove = lastMove.AddMilliseconds(20 * steps);
                int position = ReadRam16(RAM_POSITION) + drive * 3 * steps;
                WriteRam16(RAM_POSITION, Math.Max(0, Math.Min(1000, position)));
                WriteRam16(RAM_CURRENT, drive == 0 ? 0 : 1800 + random.Next(0, 200));
                SetId(0x37, BitConverter.GetBytes(ticks));
            }
        }

        /// <summary>
        /// Handles one command packet (command code + parameters) and returns the response packet
        /// (0xFF + data or 0xFE + error code), or null when the box stays silent.
        /// </summary>
        public byte[] Handle(byte[] cmd)
        {
            lock (sync)
            {
                if (Environment.GetEnvironmentVariable("SIMLOG") != null) Console.Error.WriteLine("box " + NodeAddress + " <- " + BitConverter.ToString(cmd));
                if (!Answering || cmd.Length == 0 || Bootloader?.Active == true) return null;
                if (cmd[0] == CONNECT)
                {
                    Connected = true;
                    return new byte[] { RES, RESOURCE_CAL | RESOURCE_DAQ | RESOURCE_PGM, 0x00, 8, 8, 0, 1, 1 };
                }
                if (!Connected) return null;   // a box that is not connected ignores everything else
                try
                {
                    return Command(cmd);
                }
                catch (IndexOutOfRangeException)
                {
                    return Error(ERR_CMD_SYNTAX);
                }
                catch (ArgumentException)
                {
                    return Error(ERR_OUT_OF_RANGE);
                }
            }
        }

        private static byte[] Ok(params byte[] data) => new[] { RES }.Concat(data).ToArray();
        private static byte[] Error(byte code) => new byte[] { ERR, code };
        private static long Address(byte[] c, int at) => (uint)(c[at] | (c[at + 1] << 8) | (c[at + 2] << 16) | (c[at + 3] << 24));

        private byte[] Command(byte[] c)
        {
            switch (c[0])
            {
                case DISCONNECT:
                    Connected = false;
                    StopDaq();
                    return Ok();
                case GET_STATUS:
                    return Ok((byte)(daqRunning ? 0x40 : 0x00), protection, 0, 0, 0);
                case SYNCH:
                    return Error(ERR_CMD_SYNCH);
                case GET_COMM_MODE_INFO:
                    return Ok(0, 0x01, 0, 4, 0, 0, 0x10);
                case GET_SEED:
                    return GetSeed(c[2]);
                case UNLOCK:
                    return Unlock(c.Skip(2).Take(c[1]).ToArray());
                case SET_MTA:
                    mtaSpace = c[3];
                    mtaAddress = Address(c, 4);
                    mtaOffset = 0;
                    return Ok();
                case UPLOAD:
                    return Ok(ReadMemory(c[1]));
                case SHORT_UPLOAD:
                    mtaSpace = c[3]; mtaAddress = Address(c, 4); mtaOffset = 0;
                    return Ok(ReadMemory(c[1]));
                case DOWNLOAD:
                    return WriteMemory(c.Skip(2).Take(c[1]).ToArray());
                case SHORT_DOWNLOAD:
                    mtaSpace = c[3]; mtaAddress = Address(c, 4); mtaOffset = 0;
                    return WriteMemory(c.Skip(8).Take(c[1]).ToArray());
                case USER_CMD:
                    return UserCommand(c);
                case HANDSET_KEY:
                    HandsetKey(c.Skip(1).ToArray());
                    return null;                 // a key is not answered
                case 0xD2 when Bootloader != null:   // PROGRAM_START: the bootloader takes over
                    Connected = false;
                    Bootloader.Enter();
                    return Ok(0, 0, 8, 0, 0, 0);
                case FREE_DAQ:
                    StopDaq();
                    daqLists = new List<DaqList>();
                    return Ok();
                case ALLOC_DAQ:
                    for (int i = 0; i < (c[2] | (c[3] << 8)); i++) daqLists.Add(new DaqList());
                    return Ok();
                case ALLOC_ODT:
                    {
                        DaqList list = List(c, 2);
                        if (list == null) return Error(ERR_OUT_OF_RANGE);
                        for (int i = 0; i < c[4]; i++) list.Odts.Add(new List<(byte, byte, long)>());
                        return Ok();
                    }
                case ALLOC_ODT_ENTRY:
                    {
                        DaqList list = List(c, 2);
                        if (list == null || c[4] >= list.Odts.Count) return Error(ERR_OUT_OF_RANGE);
                        for (int i = 0; i < c[5]; i++) list.Odts[c[4]].Add((0, 0, 0));
                        return Ok();
                    }
                case SET_DAQ_PTR:
                    {
                        DaqList list = List(c, 2);
                        if (list == null || c[4] >= list.Odts.Count || c[5] >= list.Odts[c[4]].Count) return Error(ERR_OUT_OF_RANGE);
                        daqPtr = (c[2] | (c[3] << 8), c[4], c[5]);
                        return Ok();
                    }
                case WRITE_DAQ:
                    {
                        if (daqPtr.List >= daqLists.Count) return Error(ERR_DAQ_CONFIG);
                        List<(byte, byte, long)> odt = daqLists[daqPtr.List].Odts[daqPtr.Odt];
                        if (daqPtr.Entry >= odt.Count) return Error(ERR_DAQ_CONFIG);
                        if (c[3] != SPACE_RAM || Address(c, 4) + c[2] > Ram.Length) return Error(ERR_OUT_OF_RANGE);
                        odt[daqPtr.Entry] = (c[2], c[3], Address(c, 4));
                        daqPtr.Entry++;
                        return Ok();
                    }
                case SET_DAQ_LIST_MODE:
                    {
                        DaqList list = List(c, 2);
                        if (list == null) return Error(ERR_OUT_OF_RANGE);
                        list.Timestamp = (c[1] & 0x10) != 0;
                        return Ok();
                    }
                case START_STOP_DAQ_LIST:
                    {
                        DaqList list = List(c, 2);
                        if (list == null) return Error(ERR_OUT_OF_RANGE);
                        list.FirstPid = (byte)daqLists.TakeWhile(l => l != list).Sum(l => l.Odts.Count);
                        if (c[1] == 0) list.Running = false;
                        if (c[1] == 1) list.Running = true;
                        if (c[1] == 2) list.Selected = true;
                        daqRunning = daqLists.Any(l => l.Running);
                        return Ok(list.FirstPid);
                    }
                case START_STOP_SYNCH:
                    foreach (DaqList list in daqLists)
                    {
                        if (c[1] == 0) list.Running = false;
                        if (c[1] == 1 && list.Selected) list.Running = true;
                        if (c[1] == 2 && list.Selected) list.Running = false;
                        if (c[1] != 0) list.Selected = false;
                    }
                    daqRunning = daqLists.Any(l => l.Running);
                    return Ok();
                case GET_DAQ_CLOCK:
                    return Ok(0, 0, 0).Concat(BitConverter.GetBytes(ticks)).ToArray();
                case GET_DAQ_PROCESSOR_INFO:
                    return Ok(0x11, 16, 0, 5, 0, 0, 0x00);     // dynamic, time stamps; 16 lists, 5 events, absolute ODT numbers
                case GET_DAQ_RESOLUTION_INFO:
                    return Ok(1, 4, 1, 4, 0x62, 1, 0);         // time stamp 2 bytes, unit 1 ms, 1 tick
                default:
                    return Error(ERR_CMD_UNKNOWN);
            }
        }

        /// <summary>A DORTERIO key: up or down drives for 300 ms (the handset repeats a held key), stop stops.</summary>
        private void HandsetKey(byte[] key)
        {
            if (key.Length < 5 || key[0] != 0x94 || (key[0] ^ key[1] ^ key[2] ^ key[3]) != key[4]) return;
            Tick();
            drive = key[1] == KEY_UP ? 1 : key[1] == KEY_DOWN ? -1 : key[1] == KEY_STOP ? 0 : drive;
            driveUntil = DateTime.Now.AddMilliseconds(300);
        }

        private DaqList List(byte[] c, int at)
        {
            int n = c[at] | (c[at + 1] << 8);
            return n < daqLists.Count ? daqLists[n] : null;
        }

        private void StopDaq()
        {
            foreach (DaqList list in daqLists) list.Running = list.Selected = false;
            daqRunning = false;
        }

        /// <summary>Cycle of the DAQ event: the box samples its lists at most this often.</summary>
        public int DaqPeriodMs { get; set; } = 50;
        private DateTime nextSample;

        /// <summary>True while at least one DAQ list runs.</summary>
        public bool DaqRunning { get { lock (sync) return daqRunning; } }

        /// <summary>
        /// Samples the running DAQ lists once per DAQ cycle: one data packet per ODT (its absolute
        /// number, the time stamp in the first ODT of a list with time stamps, then the values its
        /// entries point at), after one cycle of the box's own values; nothing between two cycles.
        /// </summary>
        public List<byte[]> SampleDaq()
        {
            lock (sync)
            {
                var packets = new List<byte[]>();
                if (!daqRunning || !Answering || DateTime.Now < nextSample) return packets;
                nextSample = DateTime.Now.AddMilliseconds(DaqPeriodMs);
                Tick();
                foreach (DaqList list in daqLists.Where(l => l.Running))
                {
                    for (int o = 0; o < list.Odts.Count; o++)
                    {
                        var dto = new List<byte> { (byte)(list.FirstPid + o) };
                        if (o == 0 && list.Timestamp) dto.AddRange(new[] { (byte)ticks, (byte)(ticks >> 8) });
                        foreach (var entry in list.Odts[o]) dto.AddRange(Ram.Skip((int)entry.Address).Take(entry.Size));
                        packets.Add(dto.ToArray());
                    }
                }
                return packets;
            }
        }

        private byte[] GetSeed(byte resource)
        {
            seedResource = resource;
            if ((protection & resource) == 0) return Ok(0, 0, 0, 0, 0);   // seed length 0 (unprotected), the answer as long as one with a seed
            seed = new byte[4];
            random.NextBytes(seed);
            return Ok(new byte[] { (byte)seed.Length }.Concat(seed).ToArray());
        }

        private byte[] Unlock(byte[] key)
        {
            if (seed.Length == 0) return Error(ERR_SEQUENCE);
            bool good = key.Length == seed.Length;
            for (int i = 0; good && i < key.Length; i++)
                good = key[i] == (byte)(seed[i] ^ SeedPattern[i % SeedPattern.Length] ^ SeedType);
            seed = new byte[0];
            if (!good) return Error(ERR_ACCESS_LOCKED);
            protection &= (byte)~seedResource;
            return Ok(protection);
        }

        /// <summary>The bytes of the current memory space; the ID and fault spaces are addressed per item.</summary>
        private byte[] Space(bool forWrite)
        {
            switch (mtaSpace)
            {
                case SPACE_RAM: return RamSpace();   // SimDongle.cs
                case SPACE_EEPROM: return forWrite ? downloadBuffer : Eeprom;
                case SPACE_FLASH: return Flash;
                case SPACE_ID: return IdData.TryGetValue((int)mtaAddress, out byte[] id) ? id : null;
                case SPACE_FAULTS: return mtaAddress < FaultLog.Count ? FaultEntry((int)mtaAddress) : null;
                default: return null;
            }
        }

        private bool ItemSpace => mtaSpace == SPACE_ID || mtaSpace == SPACE_FAULTS;

        private byte[] ReadMemory(int count)
        {
            byte[] space = Space(false);
            long start = ItemSpace ? mtaOffset : mtaAddress + mtaOffset;
            if (space == null || start + count > (ItemSpace ? Math.Max(space.Length, start + count) : space.Length))
                throw new ArgumentException("address");
            byte[] data = new byte[count];
            for (int i = 0; i < count; i++) data[i] = start + i < space.Length ? space[start + i] : (byte)0;
            mtaOffset += count;
            return data;
        }

        private byte[] WriteMemory(byte[] data)
        {
            if (mtaSpace == SPACE_EEPROM && (protection & RESOURCE_CAL) != 0) return Error(ERR_ACCESS_LOCKED);
            if (mtaSpace == SPACE_FLASH && (protection & RESOURCE_PGM) != 0) return Error(ERR_ACCESS_LOCKED);
            if (IsWritableId) return WriteId(data);   // SimParametrizationInfo.cs
            if (IsProductionId) return WriteProductionId(data);   // SimProductionData.cs
            if (mtaSpace == SPACE_ID || mtaSpace == SPACE_FAULTS) return Error(ERR_ACCESS_DENIED);
            byte[] space = Space(true);
            if (space == null) return Error(ERR_SEQUENCE);      // parameters only after a begin of download
            long start = mtaAddress + mtaOffset;
            if (start + data.Length > space.Length) return Error(ERR_OUT_OF_RANGE);
            Array.Copy(data, 0, space, start, data.Length);
            mtaOffset += data.Length;
            return Ok();
        }

        private byte[] UserCommand(byte[] c)
        {
            switch (c[1])
            {
                case UC_BEGIN_FACTORY_DOWNLOAD:
                case UC_BEGIN_ADAPTIVE_DOWNLOAD:
                case UC_BEGIN_PARAMETER_DOWNLOAD:
                    downloadBuffer = (byte[])Eeprom.Clone();
                    return Ok();
                case UC_COMMIT_FACTORY:
                case UC_COMMIT_ADAPTIVE:
                case UC_PARAMETER_COMMIT:
                    return Ok(Commit(c.Length > 2 ? c[2] : (byte)0));
                case UC_RELOAD_DEFAULT_ADAPTIVE:
                    for (int i = Eeprom.Length / 2; i < Eeprom.Length; i++) Eeprom[i] = (byte)(i * 7);
                    return Ok();
                case UC_DO_S0:
                    S0Resets++;
                    Reset();
                    return Ok();
                case UC_RESET:
                    Reset();
                    return Ok();
                case UC_READ_SINGLE_PARAMETER:     // SimSingleParameter.cs
                case UC_WRITE_SINGLE_PARAMETER:
                case UC_COMMIT_SINGLE_PARAMETER:
                    return SingleParameter(c);
                case UC_CLEAR_FAULTS:
                    FaultLog.Clear();
                    TotalFaultsSinceClear = 0;
                    UpdateFaultIds();
                    return Ok();
                default:
                    return Error(ERR_CMD_UNKNOWN);
            }
        }

        /// <summary>
        /// Makes the download buffer the parameter image after checking each parameter against its
        /// limits; an image type of 0x80..0x82 only finalises (the box restarts with the image).
        /// </summary>
        private byte Commit(byte type)
        {
            if (type >= 0x80)
            {
                Reset();
                return COMMIT_OK;
            }
            if (downloadBuffer == null) return COMMIT_NO_CONFIG;
            foreach (var limit in ParameterLimits)
            {
                byte value = downloadBuffer[limit.Key];
                if (value < limit.Value.Min || value > limit.Value.Max)
                {
                    downloadBuffer = null;
                    return COMMIT_PARAMETER_ERROR;
                }
            }
            Array.Copy(downloadBuffer, Eeprom, Eeprom.Length);
            downloadBuffer = null;
            protection |= RESOURCE_CAL;
            return COMMIT_OK;
        }

        /// <summary>Restart: RAM values and session state start again; EEPROM, ID data and fault log stay.</summary>
        private void Reset()
        {
            Resets++;
            StopDaq();
            downloadBuffer = null;
            protection = RESOURCE_CAL | RESOURCE_PGM;
            Drive = 0;
            WriteRam16(RAM_CURRENT, 0);
        }

        /// <summary>The LIN service channel's S0 command (without XCP).</summary>
        public void ServiceS0()
        {
            lock (sync)
            {
                S0Resets++;
                Reset();
                XcpOn = false;
                Connected = false;
            }
        }
    }
}
