// Stand-in for an HS-Touch handset (the TOUCH family that 002 names HSTOUCH and 009's HSTouchTool edits)
// on the HS bus behind the USB2LOGICdrive adapter (SimUsb2LogicDrive in its HS bus mode). It has its
// own parameter memory (256 bytes of EEPROM, at first holding a factory layout: ARROW_UP and ARROW_DOWN
// buttons, key lock on, the default touch and immunity values) and answers the telegrams of 002's
// UnknownDORTERIOControlUnit/HSTOUCH as the library sends them: the first byte carries the command in
// its high nibble (0x9_) and the count of the bytes that follow in its low nibble, the last byte is
// the XOR of all before it.
//  - GET_ID 0x94 0x16 0x01 0x01: 0x96 0x01 0x01 major minor build (its firmware version);
//  - READ 0x95 0x04 count address(2): 0x96 0x05 and four bytes from its memory (count of them used);
//  - WRITE 0x99 0x03 count address(2) four bytes: stores count bytes, 0x93 0x06 0x00 (0xFF past its memory);
//  - ENTER BOOTLOADER 0x93 0x05 0x01: 0x93 0x07 0x01, then its PIC bootloader (SimPICBootloader, a PIC18F46K22)
//    takes over and erases the application; the adapter's HS bootloader mode hands it the bus, and the
//    handset answers telegrams again once the bootloader has run the application it was flashed with.
// Other telegrams (the identify command of newer units, the version channels of other handsets) go
// unanswered, as by a handset that does not know them. A pause of more than 20 ms between bytes ends
// a telegram that is not complete.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public class SimHsTouch
    {
        public const int MemorySize = 256;

        /// <summary>The parameter memory (EEPROM) the handset keeps its layout in.</summary>
        public byte[] Memory { get; } = Enumerable.Repeat((byte)0xFF, MemorySize).ToArray();
        public Version Firmware { get; } = new Version(1, 7, 2);
        /// <summary>Its PIC bootloader; while it is active the application does not run.</summary>
        public SimPICBootloader Bootloader { get; } = new SimPICBootloader();

        private readonly List<byte> telegram = new List<byte>();
        private DateTime lastByte = DateTime.MinValue;

        public SimHsTouch()
        {
            // magic 0xCA, 2 keys: ARROW_UP (0) and ARROW_DOWN (2) with one button each, status (key lock),
            // self/mutual touch threshold and scan time, XOR; immunity values and their XOR
            byte[] main = { 0xCA, 2, 0, 1, 20, 20, 120, 100, 2, 1, 135, 20, 235, 100, 0x01, 100, 32, 250, 50 };
            byte[] immunity = { 15, 30, 40, 10, 6, 9, 80 };
            byte[] image = main.Concat(new[] { Xor(main, main.Length) }).Concat(immunity).Concat(new[] { Xor(immunity, immunity.Length) }).ToArray();
            image.CopyTo(Memory, 0);
        }

        /// <summary>One byte from the bus; the answer once it completes a telegram addressed to the handset, else null.</summary>
        public byte[] Receive(byte b)
        {
            if (Bootloader.Active) return null;
            DateTime now = DateTime.Now;
            if ((now - lastByte).TotalMilliseconds > 20) telegram.Clear();
            lastByte = now;
            if (telegram.Count == 0 && (b & 0xF0) != 0x90) return null;   // not the start of a telegram
            telegram.Add(b);
            int length = (telegram[0] & 0x0F) + 1;
            if (telegram.Count < length) return null;
            byte[] t = telegram.ToArray();
            telegram.Clear();
            return t[length - 1] == Xor(t, length - 1) ? Handle(t) : null;
        }

        private byte[] Handle(byte[] t)
        {
            if (t[0] == 0x94 && t[1] == 0x16 && t[2] == 0x01 && t[3] == 0x01)
                return Answer(0x01, 0x01, (byte)Firmware.Major, (byte)Firmware.Minor, (byte)Firmware.Build);
            if (t[0] == 0x93 && t[1] == 0x05 && t[2] == 0x01)
            {
                Bootloader.Enter();
                return Answer(0x07, 0x01);
            }
            if (t[0] == 0x95 && t[1] == 0x04)
            {
                int count = t[2], address = (t[3] << 8) | t[4];
                if (count > 4 || address + count > MemorySize) return null;
                byte[] data = new byte[4];
                Array.Copy(Memory, address, data, 0, count);
                return Answer(new byte[] { 0x05 }.Concat(data).ToArray());
            }
            if (t[0] == 0x99 && t[1] == 0x03)
            {
                int count = t[2], address = (t[3] << 8) | t[4];
                if (count > 4 || address + count > MemorySize) return Answer(0x06, 0xFF);
                Array.Copy(t, 5, Memory, address, count);
                return Answer(0x06, 0x00);
            }
            return null;
        }

        /// <summary>A telegram 0x9n (n: the bytes that follow), data, XOR.</summary>
        private static byte[] Answer(params byte[] data)
        {
            byte[] t = new byte[data.Length + 2];
            t[0] = (byte)(0x90 | (data.Length + 1));
            data.CopyTo(t, 1);
            t[t.Length - 1] = Xor(t, t.Length - 1);
            return t;
        }

        private static byte Xor(byte[] data, int count)
        {
            byte x = 0;
            for (int i = 0; i < count; i++) x ^= data[i];
            return x;
        }
    }
}
