// Stand-in for the PIC bootloader of a handset (a device, not rebuilt; part of stubs/ControlBoxSim):
// a PIC18F46K22 (device ID 672 in its device ID word at 0x3FFFFE) with 64 KB of program flash in
// erase/write blocks of 64 bytes, its bootloader in the boot block 0xFC00..0xFFFF and 1 KB of
// EEPROM, speaking the packet protocol the library (002, PICBootloader / PICFlasher) sends:
//  - STX (0x0F) is echoed and opens a packet; the packet is command, payload, CRC-16 CCITT (start 0,
//    little endian, over command and payload), ETX (0x04), with STX/ETX/DLE inside escaped by DLE
//    (0x05). An STX inside a packet starts it again; a packet whose CRC does not fit is dropped
//    unanswered (the host times out and sends it again).
//  - answers: data, CRC of the data, ETX (escaped, no STX: the echo was the STX);
//    0x00 bootloader info (boot block size, version, command mask, family PIC18, boot block start);
//    0x01 read flash (address 3 bytes, 0, count 2 bytes; the device ID word at 0x3FFFFE);
//    0x02 CRC per erase block (2 bytes each, no CRC of its own); 0x03 erase n blocks downwards
//    from the address; 0x04 write n blocks; 0x05/0x06 read/write EEPROM; 0x07 config fuses
//    (answered with the command byte, as are erase and writes);
//    0x08 run application: without an answer; the device starts its application when its reset
//    vector (the first block) is programmed.
// The boot block keeps the bootloader: erases and writes there leave it as it is.
// On the HS bus of a USB2LOGICdrive adapter (PIC-HSBUS), SimUsb2LogicDrive hands it the raw bytes
// once the adapter is in its HS bootloader mode (HsBus below): a box's bootloader, or the one an
// HS-Touch handset (SimHsTouch) hands over to on the enter-bootloader request.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public class SimPICBootloader : SimBootloader
    {
        public const byte STX = 0x0F, ETX = 0x04, DLE = 0x05;
        private const int BLOCK = 64, BOOT_START = 0xFC00, EEPROM_START = 0xF00000, DEVICE_ID = 672;

        private readonly byte[] flash = new byte[0x10000];
        private readonly byte[] eeprom = new byte[1024];
        private readonly HashSet<int> programmed = new HashSet<int>();
        private bool inPacket;

        public SimPICBootloader()
        {
            for (int i = 0; i < flash.Length; i++) flash[i] = 0xFF;   // the bootloader's own code is not simulated
            for (int i = 0; i < eeprom.Length; i++) eeprom[i] = 0x5A;
            Erase();
        }

        public Version Version { get; set; } = new Version(1, 5);
        public override byte[] Flash => flash;
        /// <summary>Write blocks programmed since the last erase.</summary>
        public override int PagesProgrammed => programmed.Count;
        public int EepromBytesWritten { get; private set; }

        protected override void Erase()
        {
            for (int i = 0; i < BOOT_START; i++) flash[i] = 0xFF;
            programmed.Clear();
            ApplicationValid = false;
        }

        public override int Take(IList<byte> received, out byte[] answer)
        {
            answer = null;
            if (received.Count == 0) return 0;
            if (!inPacket)
            {
                if (received[0] != STX) return 1;   // not a packet: the bootloader waits for STX
                inPacket = true;
                if (Answering) answer = new[] { STX };
                return 1;
            }
            var body = new List<byte>();
            for (int i = 0; i < received.Count; i++)
            {
                byte b = received[i];
                if (b == DLE)
                {
                    if (++i == received.Count) return 0;
                    body.Add(received[i]);
                }
                else if (b == STX)
                {
                    // a new synchronisation: the packet so far is dropped
                    if (Answering) answer = new[] { STX };
                    return i + 1;
                }
                else if (b == ETX)
                {
                    inPacket = false;
                    byte[] reply = Packet(body);
                    if (Answering && reply != null) answer = reply;
                    return i + 1;
                }
                else body.Add(b);
            }
            return 0;
        }

        /// <summary>The unescaped packet (command, payload, CRC): the escaped answer, or null.</summary>
        private byte[] Packet(List<byte> body)
        {
            if (body.Count < 3) return null;
            if (CorruptNextPage && body[0] == 0x04 && body.Count > 8)
            {
                body[7] ^= 0x01;
                CorruptNextPage = false;
            }
            byte[] packet = body.ToArray();
            int crc = packet[packet.Length - 2] | (packet[packet.Length - 1] << 8);
            if (crc != Crc16(packet, 0, packet.Length - 2, 0))
            {
                CrcErrors++;
                return null;
            }
            byte command = packet[0];
            int address = packet.Length >= 4 ? packet[1] | (packet[2] << 8) | (packet[3] << 16) : 0;
            int count = packet.Length >= 7 ? packet[5] | (packet[6] << 8) : 0;
            switch (command)
            {
                case 0x00:
                    return Escape(new byte[] { 0x00, 0x04, (byte)Version.Major, (byte)Version.Minor, 0xFF, 0x04, 0x00, 0xFC, 0x00, 0x00 }, true);
                case 0x01:
                    if (address == 0x3FFFFE && count == 2) return Escape(new byte[] { unchecked((byte)(DEVICE_ID << 5)), (byte)((DEVICE_ID << 5) >> 8) }, true);
                    return address + count <= flash.Length ? Escape(Slice(flash, address, count), true) : null;
                case 0x02:
                    {
                        var crcs = new List<byte>();
                        for (int b = 0; b < count && address + (b + 1) * BLOCK <= flash.Length; b++)
                        {
                            ushort block = Crc16(flash, address + b * BLOCK, BLOCK, 0);
                            crcs.Add((byte)block);
                            crcs.Add((byte)(block >> 8));
                        }
                        return Escape(crcs.ToArray(), false);
                    }
                case 0x03:
                    // n blocks from the block at the address downwards; the boot block stays
                    for (int b = 0; b < packet[5]; b++)
                    {
                        int start = address - b * BLOCK;
                        if (start < 0 || start >= BOOT_START) continue;
                        for (int i = start; i < start + BLOCK; i++) flash[i] = 0xFF;
                        programmed.Remove(start / BLOCK);
                    }
                    return Escape(new[] { command }, true);
                case 0x04:
                    {
                        int length = packet.Length - 8;
                        if (length != packet[5] * BLOCK || address % BLOCK != 0 || address + length > BOOT_START) return null;
                        Array.Copy(packet, 6, flash, address, length);
                        for (int b = 0; b < packet[5]; b++) programmed.Add(address / BLOCK + b);
                        return Escape(new[] { command }, true);
                    }
                case 0x05:
                    return address >= EEPROM_START && address - EEPROM_START + count <= eeprom.Length ? Escape(Slice(eeprom, address - EEPROM_START, count), true) : null;
                case 0x06:
                    if (address < EEPROM_START || address - EEPROM_START + count > eeprom.Length || packet.Length - 9 != count) return null;
                    Array.Copy(packet, 7, eeprom, address - EEPROM_START, count);
                    EepromBytesWritten += count;
                    return Escape(new[] { command }, true);
                case 0x07:
                    return Escape(new[] { command }, true);
                case 0x08:
                    // the application runs when its reset vector is there
                    ApplicationValid = programmed.Contains(0);
                    if (ApplicationValid) Active = false;
                    return null;
                default:
                    return null;
            }
        }

        private static readonly List<byte> hsBus = new List<byte>();

        /// <summary>A byte on the HS bus (the adapter in its HS bootloader mode): the device (box or handset) whose PIC bootloader runs takes it.</summary>
        internal static void HsBus(IEnumerable<SimBootloader> bootloaders, byte b, Action<byte[]> write)
        {
            SimBootloader bootloader = bootloaders.FirstOrDefault(x => x is SimPICBootloader && x.Active);
            if (bootloader == null) return;
            hsBus.Add(b);
            for (int used; hsBus.Count > 0 && (used = bootloader.Take(hsBus, out byte[] answer)) > 0; hsBus.RemoveRange(0, used))
                if (answer != null) write(answer);
        }

        private static byte[] Slice(byte[] source, int start, int count)
        {
            byte[] part = new byte[count];
            Array.Copy(source, start, part, 0, count);
            return part;
        }

        /// <summary>Data (with its CRC when withCrc) escaped and closed by ETX.</summary>
        private static byte[] Escape(byte[] data, bool withCrc)
        {
            var raw = new List<byte>(data);
            if (withCrc)
            {
                ushort crc = Crc16(data, 0, data.Length, 0);
                raw.Add((byte)crc);
                raw.Add((byte)(crc >> 8));
            }
            var escaped = new List<byte>();
            foreach (byte b in raw)
            {
                if (b == STX || b == ETX || b == DLE) escaped.Add(DLE);
                escaped.Add(b);
            }
            escaped.Add(ETX);
            return escaped.ToArray();
        }
    }
}
