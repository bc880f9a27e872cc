// Stand-in for a LOGICpower power supply (a device, not rebuilt; 002's CAN.Accessory.LOGICpower) on the
// HS bus behind the USB2LOGICdrive adapter (SimUsb2LogicDrive in its HS bus mode). It keeps its EEPROM
// parameters (one 4-byte cell per parameter address 0..31; at first the values a unit leaves production
// with) and answers the telegrams of 002's UnknownDORTERIOControlUnit/LOGICpower: the first byte carries
// the command in its high nibble (0x9_) and the count of the bytes that follow in its low nibble, the
// last byte is the XOR of all before it.
//  - GET_ID 0x94 0x16 0x05 0x01 (power supply channel): 0x96 0x01 0x05 major minor build (its firmware);
//  - READ 0x93 0x27 address: 0x97 0xB2, the four bytes of the cell, status 0x00;
//  - WRITE 0x97 0x26 address four bytes: stores them, 0x94 0xB3 0x00 0x00 (0xFF for an address it does not have);
//  - ENTER BOOTLOADER 0x93 0x05 0x01: 0x93 0x07 0x01, then its LD bootloader (SimLDBootloader, an STM8S003F3,
//    pages of 64 bytes counted from address 0) takes over and erases the application; the adapter's PS
//    bootloader mode hands it the bus, and the unit answers telegrams again once the bootloader has left.
// Telegrams for other channels (the handsets' version channels) go unanswered.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public class SimPowerSupply
    {
        public const int Cells = 32;

        /// <summary>The EEPROM cells, four bytes per parameter address.</summary>
        public byte[][] Eeprom { get; } = Enumerable.Range(0, Cells).Select(i => new byte[4]).ToArray();
        public Version Firmware { get; set; } = new Version(1, 0, 3);
        public int Writes { get; private set; }
        /// <summary>Its LD bootloader (STM8S003F3, 640 pages of 64 bytes: its flash ends at 0x9FFF); while it is active the application does not run.</summary>
        public SimLDBootloader Bootloader { get; } = new SimLDBootloader(0x0A00, 6, 640);

        private readonly List<byte> telegram = new List<byte>();
        private DateTime lastByte = DateTime.MinValue;

        public SimPowerSupply()
        {
            // calibration time, temperatures and constants of the polyfuse and the indoor air, maximum current
            ushort[] operating = { 600, 85, 120, 240, 300, 70, 40, 360 };
            for (int i = 0; i < operating.Length; i++) BitConverter.GetBytes(operating[i]).CopyTo(Eeprom[i], 0);
            for (int i = 8; i <= 12; i++) BitConverter.GetBytes(0x50000 + i).CopyTo(Eeprom[i], 0);   // production data
            BitConverter.GetBytes((ushort)2).CopyTo(Eeprom[17], 0);     // power supply type
            BitConverter.GetBytes((ushort)30).CopyTo(Eeprom[18], 0);    // respawn time
        }

        /// <summary>One byte from the bus; the answer once it completes a telegram addressed to the power supply, else null.</summary>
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
            if (t[0] == 0x94 && t[1] == 0x16 && t[2] == 0x05 && t[3] == 0x01)
                return Answer(0x01, 0x05, (byte)Firmware.Major, (byte)Firmware.Minor, (byte)Firmware.Build);
            if (t[0] == 0x93 && t[1] == 0x05 && t[2] == 0x01)
            {
                Bootloader.Enter();
                return Answer(0x07, 0x01);
            }
            if (t[0] == 0x93 && t[1] == 0x27)
                return t[2] < Cells ? Answer(new byte[] { 0xB2 }.Concat(Eeprom[t[2]]).Concat(new byte[] { 0x00 }).ToArray()) : null;
            if (t[0] == 0x97 && t[1] == 0x26)
            {
                if (t[2] >= Cells) return Answer(0xB3, 0xFF, 0x00);
                Array.Copy(t, 3, Eeprom[t[2]], 0, 4);
                Writes++;
                return Answer(0xB3, 0x00, 0x00);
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
