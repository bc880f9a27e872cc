// Stand-in for the MISADEX XModem bootloader of a device on UART or LIN (a device, not rebuilt; part of
// stubs/ControlBoxSim): its application area and the protocol the library (002,
// UnknownMISADEXBootloaderOnUART / UnknownMISADEXBootloaderOnLIN, MISADEXFlasher) speaks, answered from
// that area. On UART, command frames are 8 bytes and a checksum byte (sum with carry added back,
// inverted), answers the same; on LIN they are the data of a frame on PID 0x0A, answered in the frame of
// the next PID 0x0B header (SimLinBus), and XModem blocks go as one long frame.
//  - 0xC1 node, 0 (connect, to its node address only): 0x42, node address, flash base (2), MCU model (2,
//    little endian), version;
//  - 0xC1 node, 1 (bootloader info, type 1): 0x43, flash protocol (UART 3: XModem, page + 5 bytes; LIN 1:
//    133-byte frames), page size as a power of two, application pages (2), bootloader pages, user pages,
//    product line;
//  - 0xC1 node, 4 (transfer info, type 1): 0x43, flags (no multicast, no retry), answer time, blocks per
//    answer, baud rates, erase time in 10 ms;
//  - 0xB0 / 0xA0 (upload, encrypted / plain): the application area is erased, answer 'C' (ready for XModem);
//  - anything else: 0xBD (NAK).
// Then XModem blocks: 0x01, block number, its complement, one page, CRC-16 CCITT (start 0xFFFF, high byte
// first), on UART a checksum byte; each good block in sequence is stored and answered with ACK (6) and its number,
// a block whose CRC, checksum or number does not fit with NAK (21) and the number expected. The
// end-of-transfer frame (0x04 and a page of filler) is answered with ACK; with blocks stored and none
// refused the device starts its application. An encrypted image is stored as it arrives (the device's key
// is not simulated); what it holds is what was written.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public class SimMISADEXBootloader : SimBootloader
    {
        private const byte CONNECT = 0xC1, SEC_UPLOAD = 0xB0, UPLOAD = 0xA0, SOH = 0x01, EOT = 0x04, ACK = 0x06, NAK = 0x15;
        public const byte MISADEX_ACK = 0x42, MISADEX_NAK = 0xBD;
        public const int PageShift = 7, AppPages = 64;
        public int PageSize => 1 << PageShift;

        private readonly byte[] flash = new byte[AppPages << PageShift];
        private bool receiving, blockFailed;
        private byte expectedBlock;
        private int blocks;

        public SimMISADEXBootloader(bool lin = false)
        {
            OnLin = lin;
            Erase();
        }

        /// <summary>Behind the LIN bus (SimLinBus) instead of a UART line.</summary>
        public bool OnLin { get; }
        public byte NodeAddress { get; set; }

        /// <summary>MCU model the bootloader reports (EMCUModel numbering; 0xF01 GD32L233KB).</summary>
        public ushort McuModel { get; set; } = 0xF01;
        public Version Version { get; set; } = new Version(2, 1);
        /// <summary>Product line (EProductLine numbering; 3 handset).</summary>
        public byte ProductLine { get; set; } = 3;
        public bool Encrypted { get; private set; }
        public override byte[] Flash => flash;
        public override int PagesProgrammed => blocks;

        protected override void Erase()
        {
            for (int i = 0; i < flash.Length; i++) flash[i] = 0xFF;
            receiving = blockFailed = ApplicationValid = false;
            blocks = 0;
            expectedBlock = 1;
        }

        /// <summary>Frame checksum: sum of the bytes before it with the carry added back, inverted.</summary>
        public static byte Checksum(IList<byte> frame, int count)
        {
            int sum = 0;
            for (int i = 0; i < count; i++)
            {
                sum += frame[i];
                if (sum > 0xFF) sum -= 0xFF;
            }
            return (byte)~sum;
        }

        public override int Take(IList<byte> received, out byte[] answer)
        {
            answer = null;
            if (received.Count == 0) return 0;
            byte first = received[0];
            bool block = first == SOH || first == EOT;
            if (!block && first < 0x40) return 1;   // not the start of a frame: dropped
            int length = block ? PageSize + 6 : 9;
            if (received.Count < length) return 0;
            byte[] frame = received.Take(length).ToArray();
            if (CorruptNextPage && first == SOH)
            {
                frame[3] ^= 0x01;
                CorruptNextPage = false;
            }
            byte[] result;
            if (frame[length - 1] != Checksum(frame, length - 1))
            {
                CrcErrors++;
                if (block) blockFailed = true;
                result = block ? new[] { NAK, expectedBlock } : new[] { MISADEX_NAK };
            }
            else result = block ? Block(frame) : Command(frame);
            if (Answering && result != null)
            {
                answer = new byte[9];
                Array.Copy(result, answer, result.Length);
                answer[8] = Checksum(answer, 8);
            }
            return length;
        }

        /// <summary>
        /// The data of a LIN frame on PID 0x0A (its checksum already checked by the bus): the answer for
        /// the next PID 0x0B header (8 bytes), or null when the bootloader stays silent.
        /// </summary>
        public byte[] Lin(byte[] data)
        {
            if (!Active || !Answering || data.Length == 0) return null;
            if (data[0] == SOH && data.Length >= PageSize + 5 && CorruptNextPage)
            {
                // two bytes changed so that the frame's 8-bit checksum still fits: only the block CRC tells
                data[3]++;
                data[4]--;
                CorruptNextPage = false;
            }
            byte[] result = data[0] == SOH || data[0] == EOT ? (data.Length >= PageSize + 5 ? Block(data) : null) : Command(data);
            if (result == null) return null;
            byte[] answer = new byte[8];
            Array.Copy(result, answer, result.Length);
            return answer;
        }

        private byte[] Command(byte[] frame)
        {
            if (frame[0] == CONNECT && frame[1] != NodeAddress) return null;   // another node
            switch (frame[0])
            {
                case CONNECT when frame[2] == 0:
                    return new byte[] { MISADEX_ACK, NodeAddress, 0x00, 0x08, (byte)McuModel, (byte)(McuModel >> 8), (byte)Version.Major, (byte)Version.Minor };
                case CONNECT when frame[2] == 1:
                    return new byte[] { MISADEX_ACK + 1, (byte)(OnLin ? 1 : 3), PageShift, AppPages & 0xFF, AppPages >> 8, 16, 2, ProductLine };
                case CONNECT when frame[2] == 4:
                    return new byte[] { MISADEX_ACK + 1, 0, 7, 0, 0, 0, 0, 10 };
                case SEC_UPLOAD:
                case UPLOAD:
                    Erase();
                    Encrypted = frame[0] == SEC_UPLOAD;
                    receiving = true;
                    return new[] { (byte)'C' };
                default:
                    return new[] { MISADEX_NAK };
            }
        }

        private byte[] Block(byte[] frame)
        {
            if (!receiving) return new[] { NAK, expectedBlock };
            if (frame[0] == EOT)
            {
                receiving = false;
                ApplicationValid = blocks > 0 && !blockFailed;
                if (ApplicationValid) Active = false;
                return new[] { ACK };
            }
            byte number = frame[1];
            ushort crc = (ushort)((frame[3 + PageSize] << 8) | frame[4 + PageSize]);
            bool good = crc == Crc16(frame, 3, PageSize, 0xFFFF);
            if (!good) CrcErrors++;
            if (!good || number != expectedBlock || (byte)~frame[2] != number || blocks >= AppPages)
            {
                blockFailed = true;
                return new[] { NAK, expectedBlock };
            }
            Array.Copy(frame, 3, flash, blocks * PageSize, PageSize);
            blocks++;
            expectedBlock++;
            return new[] { ACK, number };
        }
    }
}
