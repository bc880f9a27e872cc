using System;
using System.Collections.Generic;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.BL;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using Xunit;

namespace GarroVik.Communication.Tests
{
    /// <summary>The FastLIN BootROM frames, checksums and the chip ID read, against a scripted port.</summary>
    public class FastLinTests
    {
        /// <summary>A port whose every write is answered by the next scripted reply (the single-wire echo included).</summary>
        private sealed class ScriptedPort : DummyPortWrapper, IPortWrapper
        {
            private readonly Queue<byte> oRx = new Queue<byte>();
            public readonly Queue<byte[]> Replies = new Queue<byte[]>();
            public readonly List<byte[]> Written = new List<byte[]>();

            public new bool IsOpen => true;
            public new int BytesToRead => this.oRx.Count;
            public new void DiscardInBuffer() => this.oRx.Clear();

            public new void Write(byte[] buffer, int offset, int count)
            {
                byte[] aFrame = new byte[count];
                Array.Copy(buffer, offset, aFrame, 0, count);
                this.Written.Add(aFrame);
                if (this.Replies.Count > 0)
                {
                    foreach (byte b in this.Replies.Dequeue()) this.oRx.Enqueue(b);
                }
            }

            public new int Read(out byte[] buffer, int offset, int count)
            {
                buffer = new byte[count];
                if (this.oRx.Count == 0) throw new TimeoutException();
                int n = 0;
                while (n < count && this.oRx.Count > 0) buffer[n++] = this.oRx.Dequeue();
                return n;
            }
        }

        [Fact]
        public void ChecksumsOfTheFrames()
        {
            // little-endian words XORed and inverted: 0x0201 ^ 0x0403 = 0x0602 -> 0xF9FD
            Assert.Equal(0xF9FD, FastLINBootROMBootloader.CalculateInverted16BitChecksum(new byte[] { 1, 2, 3, 4 }));
            // the last byte is the checksum slot
            Assert.Equal(0x0A, FastLINBootROMBootloader.CalculateXORChecksum(new byte[] { 0, 0x0A, 0, 0, 0, 0, 0, 0 }));
            Assert.Equal(0xC4, FastLINBootROMBootloader.CalculateXORChecksum(new byte[] { 0, 0x04, 0, 0, 0, 0, 0xC0, 0 }));
        }

        [Fact]
        public void UnalignedDataIsPaddedToWholePages()
        {
            int iAddress = 0x11000050;
            byte[] aData = new byte[100];
            for (int i = 0; i < aData.Length; i++) aData[i] = 0xAA;
            Assert.Equal(0x50, FastLINBootROMBootloader.GetPageAlignedAddressAndData(ref iAddress, ref aData));
            Assert.Equal(0x11000000, iAddress);
            Assert.Equal(256, aData.Length);
            Assert.Equal(0, aData[0x4F]);
            Assert.Equal(0xAA, aData[0x50]);
            Assert.Equal(0xAA, aData[0x50 + 99]);
            Assert.Equal(0, aData[0x50 + 100]);
        }

        [Fact]
        public void ChipIdIsReadAfterTheSynchronisation()
        {
            var oPort = new ScriptedPort();
            // Phase I: the echo of the test byte, then the BootROM's byte
            oPort.Replies.Enqueue(new byte[] { 0x80, 0x55 });
            // Mode A chip ID: acknowledge, SFR_ID, CHIP_ID2, CHIP_ID1, CHIP_ID0, XOR of the five
            byte[] aReply = { 0x50, 0x01, 0x12, 0xF7, 0x6C, 0 };
            aReply[5] = FastLINBootROMBootloader.CalculateXORChecksum(aReply, 0, 5);
            oPort.Replies.Enqueue(aReply);

            var oBootloader = new FastLINBootROMBootloader(oPort);
            SCommunicationError oError = oBootloader.GetBootloaderInfo(out StructBootloaderInfo oInfo, 100);

            Assert.False(oError.IsError);
            Assert.Equal(EBootloader.TLE987_FASTLIN, oInfo.BootloaderType);
            var oChip = (FastLINBootROMBootloader.StructChipID)oInfo.SpecificBootloaderInfo;
            Assert.Equal((int)FastLINBootROMBootloader.EnumChipID_PKG_TYPE.VQFN_48, oChip.PKG_TYPE);
            Assert.True(oChip.DMA);
            Assert.Equal((int)FastLINBootROMBootloader.EnumChipID_Phases.BRIDGEDIRVER_PHASES_3, oChip.Phases);
            Assert.Equal((int)FastLINBootROMBootloader.EnumChipID_Max_Freq.FREQ_40MHZ, oChip.MaxFrequency);
            Assert.Equal((int)FastLINBootROMBootloader.EnumChipID_NVM_Size.NVM_SIZE_128Kbyte, oChip.NVM_Size);
            Assert.Equal((int)FastLINBootROMBootloader.EnumChipID_EEPROM_Size.EEPROM_SIZE_28Kbyte, oChip.EEPROM_Size);
            Assert.Equal(2, oChip.VariantID);
            // the frames: test byte, then 00 0A 00 00 00 00 00 XOR
            Assert.Equal(new byte[] { 0x80 }, oPort.Written[0]);
            Assert.Equal(new byte[] { 0, 0x0A, 0, 0, 0, 0, 0, 0x0A }, oPort.Written[1]);
            Assert.Equal(EBootloaderClasses.FASTLIN_BOOTROM, oBootloader.GetDeviceType());
        }

        [Fact]
        public void SilentBootRomIsNotFound()
        {
            var oPort = new ScriptedPort();
            var oBootloader = new FastLINBootROMBootloader(oPort);
            Assert.True(oBootloader.GetBootloaderInfo(out StructBootloaderInfo _, 100).IsError);
        }

        [Fact]
        public void SectorEraseSendsTheAbsoluteSectorAddress()
        {
            var oPort = new ScriptedPort();
            oPort.Replies.Enqueue(new byte[] { 0x50 });
            oPort.Replies.Enqueue(new byte[] { 0x50 });
            var oBootloader = new FastLINBootROMBootloader(oPort);
            Assert.Equal(1, oBootloader.PerformPhaseII_Mode4(0x11001234, FastLINBootROMBootloader.EnumOptionMode4.NVM_SECTOR_ERASE, 2));
            Assert.Equal(new byte[] { 0, 0x04, 0x11, 0x00, 0x10, 0x00, 0x40, 0x45 }, oPort.Written[0]);
            Assert.Equal(new byte[] { 0x11, 0x00, 0x20, 0x00 }, new[] { oPort.Written[1][2], oPort.Written[1][3], oPort.Written[1][4], oPort.Written[1][5] });
            // below the NVM start: refused before anything is sent
            Assert.Equal(-5, oBootloader.PerformPhaseII_Mode4(0x10000000, FastLINBootROMBootloader.EnumOptionMode4.NVM_PAGE_ERASE));
            Assert.Equal(2, oPort.Written.Count);
        }

        [Fact]
        public void DataFlashEndsAfterItsFourKilobytes()
        {
            var oBootloader = new FastLINBootROMBootloader(new ScriptedPort());
            Assert.Equal(0x1101FFFF, oBootloader.NVM_End_Address);
        }

        [Fact]
        public void PageChecksumCheckStopsAtAFailedPageAndMovesOnPerPage()
        {
            var oPort = new ScriptedPort();
            byte[] aPass = { 0x50, 0x00, 0, 0, 0, 0 };
            aPass[5] = FastLINBootROMBootloader.CalculateXORChecksum(aPass, 0, 5);
            byte[] aFail = { 0x50, 0x80, 0, 0, 0, 0 };
            aFail[5] = FastLINBootROMBootloader.CalculateXORChecksum(aFail, 0, 5);
            oPort.Replies.Enqueue(aPass);
            oPort.Replies.Enqueue(aFail);
            oPort.Replies.Enqueue(aPass);
            var oBootloader = new FastLINBootROMBootloader(oPort);
            Assert.Equal(6, oBootloader.ChecksumNVMPageCheck(0x11000000, 3, new byte[384]));
            Assert.Equal(2, oPort.Written.Count);
            Assert.NotEqual(oPort.Written[0], oPort.Written[1]);
        }

        [Fact]
        public void DownloadSendsHeaderDataAndEndBlocks()
        {
            var oPort = new ScriptedPort();
            for (int i = 0; i < 4; i++) oPort.Replies.Enqueue(new byte[] { 0x50 });
            var oBootloader = new FastLINBootROMBootloader(oPort);
            byte[] aData = new byte[300];
            Assert.Equal(1, oBootloader.PerformPhaseII_Mode2(0x11000000, aData));
            // header (more pages follow: 0x82), two DATA blocks of 128, the EOT with 44 bytes padded to 128
            Assert.Equal(4, oPort.Written.Count);
            Assert.Equal(0x82, oPort.Written[0][6]);
            Assert.Equal(130, oPort.Written[1].Length);
            Assert.Equal(130, oPort.Written[2].Length);
            Assert.Equal(131, oPort.Written[3].Length);
            Assert.Equal(44, oPort.Written[3][1]);
        }
    }
}
