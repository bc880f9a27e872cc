// Stand-in for the Cypress (PSoC 4) bootloader of a control box or handset (a device, not rebuilt; part
// of stubs/ControlBoxSim): its program flash in rows of 128 bytes and the packet protocol the library
// (002, CypressBootloader / LDCypressFlasher) speaks on the UART line, answered from that flash.
// Packets: 0x01, command, length (2 bytes, little endian), data, checksum (2 bytes, high byte first:
// CRC-16 X.25 over the bytes before it, as the library computes it), 0x17; answers the same with a status
// byte in place of the command:
//  - 0x38 enter bootloader (6 key bytes): silicon ID (4), silicon revision, bootloader version (build,
//    minor, major);
//  - 0x32 get flash size: first and last application row (2 bytes each, little endian);
//  - 0x37 send data: the bytes are kept for the next row;
//  - 0x39 program row (array, row number little endian): the kept bytes are programmed into the row;
//  - 0x3A get row checksum (array, row): the row's check value, 1 - (sum of its bytes and of its
//    length's two bytes), which the library compares with the .cyacd line of that row;
//  - 0x3B exit bootloader (no answer): with rows programmed and none refused the box runs its
//    application.
// A packet whose checksum does not fit gets status 0x08, an unknown command 0x05, a row outside the
// application rows 0x0A, a row with the wrong number of bytes 0x03.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public class SimCypressBootloader : SimBootloader
    {
        private const byte SOP = 0x01, EOP = 0x17;
        private const byte ENTER = 0x38, FLASH_SIZE = 0x32, SEND_DATA = 0x37, PROGRAM_ROW = 0x39, ROW_CHECKSUM = 0x3A, EXIT = 0x3B;
        public const byte SUCCESS = 0x00, ERR_LENGTH = 0x03, ERR_CMD = 0x05, ERR_CHECKSUM = 0x08, ERR_ROW = 0x0A;
        public const int RowSize = 128, FirstRow = 0x20, LastRow = 0xFF;

        private readonly byte[] flash = new byte[(LastRow + 1) * RowSize];
        private readonly List<byte> rowData = new List<byte>();
        private readonly HashSet<int> programmed = new HashSet<int>();
        private bool rowFailed;

        public SimCypressBootloader()
        {
            Erase();
        }

        public uint SiliconId { get; set; } = 0x04C81193;
        public Version Version { get; set; } = new Version(1, 30, 0);
        public override byte[] Flash => flash;
        public override int PagesProgrammed => programmed.Count;

        protected override void Erase()
        {
            for (int i = FirstRow * RowSize; i < flash.Length; i++) flash[i] = 0;
            programmed.Clear();
            rowData.Clear();
            rowFailed = ApplicationValid = false;
        }

        /// <summary>CRC-16 X.25 (reflected 0x1021, start 0xFFFF, inverted): the packet checksum.</summary>
        public static ushort PacketChecksum(IList<byte> data, int count)
        {
            ushort crc = 0xFFFF;
            for (int i = 0; i < count; i++)
            {
                crc ^= data[i];
                for (int b = 0; b < 8; b++) crc = (ushort)((crc & 1) != 0 ? (crc >> 1) ^ 0x8408 : crc >> 1);
            }
            return (ushort)~crc;
        }

        public override int Take(IList<byte> received, out byte[] answer)
        {
            answer = null;
            if (received.Count == 0) return 0;
            if (received[0] != SOP) return 1;   // not the start of a packet: dropped
            if (received.Count < 4) return 0;
            int length = received[2] | (received[3] << 8);
            int total = 4 + length + 3;
            if (received.Count < total) return 0;
            byte[] packet = received.Take(total).ToArray();
            if (CorruptNextPage && packet[1] == SEND_DATA)
            {
                packet[4] ^= 0x01;
                CorruptNextPage = false;
            }
            byte status;
            byte[] data = new byte[0];
            ushort sum = (ushort)((packet[total - 3] << 8) | packet[total - 2]);
            if (packet[total - 1] != EOP || sum != PacketChecksum(packet, total - 3))
            {
                CrcErrors++;
                rowFailed = true;
                status = ERR_CHECKSUM;
            }
            else
            {
                status = Command(packet[1], packet.Skip(4).Take(length).ToArray(), out data);
            }
            if (packet[1] == EXIT || !Answering) return total;   // exit gets no answer
            answer = Packet(status, data);
            return total;
        }

        private static byte[] Packet(byte status, byte[] data)
        {
            var p = new List<byte> { SOP, status, (byte)data.Length, (byte)(data.Length >> 8) };
            p.AddRange(data);
            ushort sum = PacketChecksum(p, p.Count);
            p.Add((byte)(sum >> 8));
            p.Add((byte)sum);
            p.Add(EOP);
            return p.ToArray();
        }

        private byte Command(byte command, byte[] data, out byte[] result)
        {
            result = new byte[0];
            switch (command)
            {
                case ENTER:
                    result = BitConverter.GetBytes(SiliconId).Concat(new byte[] { 0x11, (byte)Version.Build, (byte)Version.Minor, (byte)Version.Major }).ToArray();
                    return SUCCESS;
                case FLASH_SIZE:
                    result = new byte[] { FirstRow & 0xFF, FirstRow >> 8, LastRow & 0xFF, LastRow >> 8 };
                    return SUCCESS;
                case SEND_DATA:
                    rowData.AddRange(data);
                    return SUCCESS;
                case PROGRAM_ROW:
                    {
                        int row = Row(data);
                        byte status = row < FirstRow || row > LastRow ? ERR_ROW : rowData.Count != RowSize ? ERR_LENGTH : SUCCESS;
                        if (status == SUCCESS)
                        {
                            rowData.CopyTo(flash, row * RowSize);
                            programmed.Add(row);
                        }
                        else rowFailed = true;
                        rowData.Clear();
                        return status;
                    }
                case ROW_CHECKSUM:
                    {
                        int row = Row(data);
                        if (row < FirstRow || row > LastRow) return ERR_ROW;
                        int sum = RowSize + (RowSize >> 8);
                        for (int i = 0; i < RowSize; i++) sum += flash[row * RowSize + i];
                        result = new[] { (byte)(1 - sum) };
                        return SUCCESS;
                    }
                case EXIT:
                    ApplicationValid = programmed.Count > 0 && !rowFailed;
                    if (ApplicationValid) Active = false;
                    return SUCCESS;
                default:
                    return ERR_CMD;
            }
        }

        /// <summary>Row number of a program/checksum command: array, row (little endian).</summary>
        private static int Row(byte[] data) => data.Length >= 3 ? data[1] | (data[2] << 8) : -1;
    }
}
