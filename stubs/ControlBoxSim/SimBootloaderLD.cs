// Stand-in for the LD bootloader of a control box (a device, not rebuilt; part of stubs/ControlBoxSim):
// the box's program flash and the byte protocol its bootloader speaks on the UART line, written from
// what the communication library (002, LDBootloader / LDFlasher) sends:
//  - 0x60 0x00 bootloader info: version major, minor, MCU model (2 bytes, big endian), page size as
//    a power of two, number of pages (2 bytes, big endian), reset vector write time in seconds;
//  - 0x20 page / 0x30 reset vector page / 0x38 app header page: page number (2 bytes, big endian),
//    the page, CRC-16 CCITT (start 0xFFFF, 2 bytes, big endian) over page number (little endian) and
//    page; the bootloader checks the CRC, programs the page and echoes the command byte, or answers
//    0x00 (error) for a wrong CRC or a page outside its flash;
//  - 0x40 0x00 ready: with reset vector (or header) programmed and every page good the application is
//    valid: the bootloader answers 0x40 and leaves (the box runs its application); else 0x00.
// On LIN (SimBootloaderOnLin: the adapter in UART mode, 2400 8N1) the same bytes, error answer 0x55.
// The box enters the bootloader on XCP PROGRAM_START (which erases the application), or sits in it from
// power-up while its flash holds no valid application.
using System;
using System.Collections.Generic;

namespace ControlBoxSim
{
    public class SimLDBootloader : SimBootloader
    {
        public const byte CMD_INFO = 0x60, CMD_PAGE = 0x20, CMD_RESET_VECTOR = 0x30, CMD_APP_HEADER = 0x38, CMD_READY = 0x40, ERROR = 0x00;

        public SimLDBootloader(ushort mcuModel = 0x103C, int pageShift = 8, int pages = 256)
        {
            McuModel = mcuModel;
            PageShift = pageShift;
            flash = new byte[pages << pageShift];
            Erase();
        }

        public Version Version { get; set; } = new Version(1, 4);
        /// <summary>The error answer: 0x00 on UART and CAN, 0x55 for the LD bootloader on LIN.</summary>
        public byte ErrorAnswer { get; set; } = ERROR;
        /// <summary>MCU model the bootloader reports (EMCUModel numbering; 0x103C STM32F103RB).</summary>
        public ushort McuModel { get; }
        public int PageShift { get; }
        public int PageSize => 1 << PageShift;
        private readonly byte[] flash;
        public override byte[] Flash => flash;
        public override int PagesProgrammed => programmed.Count;

        private readonly HashSet<int> programmed = new HashSet<int>();
        private bool resetVectorWritten, headerWritten, pageFailed;

        protected override void Erase()
        {
            for (int i = 0; i < Flash.Length; i++) Flash[i] = 0xFF;
            programmed.Clear();
            resetVectorWritten = headerWritten = pageFailed = ApplicationValid = false;
        }

        public override int Take(IList<byte> received, out byte[] answer)
        {
            answer = null;
            if (received.Count == 0) return 0;
            byte command = received[0];
            switch (command)
            {
                case CMD_INFO:
                case CMD_READY:
                    if (received.Count < 2) return 0;
                    if (Answering) answer = command == CMD_INFO ? Info() : Ready();
                    return 2;
                case CMD_PAGE:
                case CMD_RESET_VECTOR:
                case CMD_APP_HEADER:
                    int length = 1 + 2 + PageSize + 2;
                    if (received.Count < length) return 0;
                    byte[] packet = new byte[length];
                    for (int i = 0; i < length; i++) packet[i] = received[i];
                    byte result = Program(packet);
                    if (Answering) answer = new[] { result };
                    return length;
                default:
                    return 1;   // not a command: the bootloader drops the byte
            }
        }

        private byte[] Info()
        {
            int pages = Flash.Length >> PageShift;
            return new byte[] { (byte)Version.Major, (byte)Version.Minor, (byte)(McuModel >> 8), (byte)McuModel, (byte)PageShift, (byte)(pages >> 8), (byte)pages, 18 };
        }

        private byte Program(byte[] packet)
        {
            if (CorruptNextPage)
            {
                packet[3] ^= 0x01;
                CorruptNextPage = false;
            }
            int page = (packet[1] << 8) | packet[2];
            // the CRC covers the page number in little endian order, then the page
            byte[] covered = new byte[2 + PageSize];
            covered[0] = packet[2];
            covered[1] = packet[1];
            Array.Copy(packet, 3, covered, 2, PageSize);
            ushort crc = (ushort)((packet[3 + PageSize] << 8) | packet[4 + PageSize]);
            if (crc != Crc16(covered, 0, covered.Length, 0xFFFF))
            {
                CrcErrors++;
                pageFailed = true;
                return ErrorAnswer;
            }
            if ((page + 1) * PageSize > Flash.Length)
            {
                pageFailed = true;
                return ErrorAnswer;
            }
            Array.Copy(packet, 3, Flash, page * PageSize, PageSize);
            programmed.Add(page);
            if (packet[0] == CMD_RESET_VECTOR) resetVectorWritten = true;
            if (packet[0] == CMD_APP_HEADER) headerWritten = true;
            return packet[0];
        }

        private byte[] Ready()
        {
            ApplicationValid = (resetVectorWritten || headerWritten) && !pageFailed;
            if (!ApplicationValid) return new[] { ErrorAnswer };
            Active = false;
            return new[] { CMD_READY };
        }
    }
}
