using System.ComponentModel;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.LIN.BL
{
    /// <summary>
    /// C# side of the FastLIN BootROM bootloader (the protocol itself stands in FastLINBootROMBootloader.vb
    /// of the VB side and is not ported yet): the class Communication creates for a box in its BootROM and
    /// the chip id the MISADEX bootloader parses.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class FastLINBootROMBootloader : UnknownBootloader
    {
        /// <summary>Chip id registers; ID0: bits 0-1 package, bit 2 DMA, bit 3 phases, bit 4 op-amp, bits 5-6 max frequency; ID1: EEPROM / NVM size nibbles; ID2: variant, RAM.</summary>
        public struct StructChipID
        {
            public byte SFR_ID;
            public byte CHIP_ID2;
            public byte CHIP_ID1;
            public byte CHIP_ID0;
            public int PKG_TYPE;
            public bool DMA;
            public int Phases;
            public bool OP_AMP;
            public int MaxFrequency;
            public bool Reserved_ChipID0;
            public int EEPROM_Size;
            public int NVM_Size;
            public int VariantID;
            public int RAMID;
            public int Reserved_ChipID2;

            public StructChipID(byte bSFR_ID, byte bCHIP_ID2, byte bCHIP_ID1, byte bCHIP_ID0) : this()
            {
                this.SFR_ID = bSFR_ID;
                this.CHIP_ID2 = bCHIP_ID2;
                this.CHIP_ID1 = bCHIP_ID1;
                this.CHIP_ID0 = bCHIP_ID0;
                parseData();
            }

            public void parseData()
            {
                this.PKG_TYPE = this.CHIP_ID0 & 0x03;
                this.DMA = (this.CHIP_ID0 & 0x04) != 0;
                this.Phases = (this.CHIP_ID0 & 0x08) >> 3;
                this.OP_AMP = (this.CHIP_ID0 & 0x10) != 0;
                this.MaxFrequency = (this.CHIP_ID0 & 0x60) >> 5;
                this.Reserved_ChipID0 = (this.CHIP_ID0 & 0x80) != 0;
                this.EEPROM_Size = this.CHIP_ID1 & 0x0F;
                this.NVM_Size = (this.CHIP_ID1 & 0xF0) >> 4;
                this.VariantID = this.CHIP_ID2 & 0x0F;
                this.RAMID = (this.CHIP_ID2 & 0x30) >> 4;
                this.Reserved_ChipID2 = (this.CHIP_ID2 & 0xC0) >> 6;
            }
        }

        public FastLINBootROMBootloader(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
        }

        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.FASTLIN_BOOTROM;
        }
    }
}
