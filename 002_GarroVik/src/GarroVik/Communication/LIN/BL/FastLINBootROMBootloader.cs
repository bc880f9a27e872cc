using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.LIN.BL
{
    /// <summary>
    /// Bootloader of a TLE987 in its FastLIN BootROM (ported from FastLINBootROMBootloader.vb):
    /// Phase I (synchronisation with the test byte) and the Phase II modes: A (chip ID, NVM page /
    /// mass / 100TP checksum checks, NVM page and 100TP page reads), 6 (password), 4 (page, sector and
    /// mass erase), 3, 2 (NVM download in 128-byte blocks), 1 and 0 (RAM and configuration-sector
    /// download). The internal methods return the VB codes: the number of bytes received, or a
    /// negative code (-1 exception, -2 no reply, -5/-6/-7 range, -10 port, -20 timeout restore,
    /// -30/-35 reply check, -50 not acknowledged, -254 error reply).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class FastLINBootROMBootloader : UnknownBootloader
    {
        #region Enums and structs

        /// <summary>Phases of the BSL.</summary>
        public enum EnumFastLINBSLPhase
        {
            PHASE_I,
            PHASE_II,
        }

        /// <summary>BSL communication modes.</summary>
        public enum EnumFastLINBSLCommunicationMode : byte
        {
            Mode0 = 0x00,
            Mode1 = 0x01,
            Mode2 = 0x02,
            Mode3 = 0x03,
            Mode4 = 0x04,
            Mode6 = 0x06,
            ModeA = 0x0A,
        }

        /// <summary>Reply codes of the BSL.</summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public enum EnumErrorPacketCode : byte
        {
            C_ACKNOWLEDGE = 0x50,
            C_BLOCKTYPE_ERROR = 0xFF,
            C_CHECKSUM_ERROR = 0xFE,
            C_PROTECTION_ERROR = 0xFD,
            C_COMBINED_OFFSET_ERROR = 0xFB,
            C_ID_OFFSET_ERROR = 0xFA,
            C_IN_PAGE_OFFSET_ERROR = 0xF9,
        }

        /// <summary>Chip id registers; ID0: bits 0-1 package, bit 2 DMA, bit 3 phases, bit 4 op-amp, bits 5-6 max frequency; ID1: EEPROM / NVM size nibbles; ID2: variant, RAM.</summary>
        /// <remarks>The decoded fields are ints (the MISADEX bootloader fills this structure too); the
        /// EnumChipID_* types name their values.</remarks>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public struct StructChipID
        {
            public byte SFR_ID;
            public byte CHIP_ID2;
            public byte CHIP_ID1;
            public byte CHIP_ID0;
            /// <summary><see cref="EnumChipID_PKG_TYPE"/></summary>
            public int PKG_TYPE;
            public bool DMA;
            /// <summary><see cref="EnumChipID_Phases"/></summary>
            public int Phases;
            public bool OP_AMP;
            /// <summary><see cref="EnumChipID_Max_Freq"/></summary>
            public int MaxFrequency;
            public bool Reserved_ChipID0;
            /// <summary><see cref="EnumChipID_EEPROM_Size"/></summary>
            public int EEPROM_Size;
            /// <summary><see cref="EnumChipID_NVM_Size"/></summary>
            public int NVM_Size;
            public int VariantID;
            /// <summary><see cref="EnumChipID_RAM_ID"/></summary>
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

            /// <summary>Example: ID0 = 0x6C gives VQFN_48, DMA, three phases, no op-amp and FREQ_40MHZ.</summary>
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

        public enum EnumChipID_PKG_TYPE
        {
            VQFN_48 = 0x0,
            RESERVED01 = 0x1,
            RESERVED10 = 0x2,
            RESERVED11 = 0x3,
        }

        public enum EnumChipID_Phases
        {
            BRIDGEDRIVER_PHASES_2 = 0x0,
            BRIDGEDIRVER_PHASES_3 = 0x1,
        }

        public enum EnumChipID_Max_Freq
        {
            RESERVED = 0x0,
            FREQ_20MHZ = 0x1,
            FREQ_24MHZ = 0x2,
            FREQ_40MHZ = 0x3,
        }

        /// <summary>The value times 4 kB.</summary>
        public enum EnumChipID_EEPROM_Size
        {
            EEPROM_SIZE_0Kbyte = 0x0,
            EEPROM_SIZE_4Kbyte = 0x1,
            EEPROM_SIZE_8Kbyte = 0x2,
            EEPROM_SIZE_12Kbyte = 0x3,
            EEPROM_SIZE_16Kbyte = 0x4,
            EEPROM_SIZE_20Kbyte = 0x5,
            EEPROM_SIZE_24Kbyte = 0x6,
            EEPROM_SIZE_28Kbyte = 0x7,
            EEPROM_SIZE_32Kbyte = 0x8,
            EEPROM_SIZE_36Kbyte = 0x9,
            EEPROM_SIZE_40Kbyte = 0xA,
            EEPROM_SIZE_44Kbyte = 0xB,
            EEPROM_SIZE_48Kbyte = 0xC,
            EEPROM_SIZE_52Kbyte = 0xD,
            EEPROM_SIZE_56Kbyte = 0xE,
            EEPROM_SIZE_60Kbyte = 0xF,
        }

        /// <summary>Not linear (16 kB jumps between groups of four).</summary>
        public enum EnumChipID_NVM_Size
        {
            NVM_SIZE_24Kbyte = 0x0,
            NVM_SIZE_28Kbyte = 0x1,
            NVM_SIZE_32Kbyte = 0x2,
            NVM_SIZE_36Kbyte = 0x3,
            NVM_SIZE_52Kbyte = 0x4,
            NVM_SIZE_56Kbyte = 0x5,
            NVM_SIZE_60Kbyte = 0x6,
            NVM_SIZE_64Kbyte = 0x7,
            NVM_SIZE_84Kbyte = 0x8,
            NVM_SIZE_88Kbyte = 0x9,
            NVM_SIZE_92Kbyte = 0xA,
            NVM_SIZE_96Kbyte = 0xB,
            NVM_SIZE_116Kbyte = 0xC,
            NVM_SIZE_120Kbyte = 0xD,
            NVM_SIZE_124Kbyte = 0xE,
            NVM_SIZE_128Kbyte = 0xF,
        }

        /// <summary>Codes 0 and 3 both stand for 3 kB.</summary>
        public enum EnumChipID_RAM_ID
        {
            RAM_ID_3kB = 0x0,
            RAM_ID_4kB = 0x1,
            RAM_ID_6kB = 0x2,
            RAM_ID_3kB_1 = 0x3,
        }

        public enum EnumTransferBlockType : byte
        {
            HEADER = 0x00,
            DATA = 0x01,
            EOT = 0x02,
        }

        /// <summary>Option byte of Mode A (byte 6 of the frame).</summary>
        public enum EnumOptionModeA : byte
        {
            GET_CHIP_ID = 0x00,
            NVM_PAGE_CHECKSUM_CHECK = 0x10,
            NVM_MASS_CHECKSUM_CHECK = 0x18,
            PAGE_100TP_CHECKSUM_CHECK = 0x50,
            NVM_PAGE_READ = 0xC0,
            PAGE_100TP_READ = 0xF0,
        }

        /// <summary>Bit 7 of the Mode 6 password byte.</summary>
        public enum EnumOptionMode6_NVMType : byte
        {
            NVM_Linearly = 0x00,
            NVM_Non_Linearly_And_Linearly = 0x01,
        }

        public enum EnumOptionMode4 : byte
        {
            NVM_PAGE_ERASE = 0x00,
            NVM_SECTOR_ERASE = 0x40,
            NVM_MASS_ERASE = 0xC0,
        }

        public enum EnumOptionMode0 : byte
        {
            RAM_DOWNLOAD = 0x00,
            /// <summary>Forces the RAM address to the 100TP preload offset and limits the data to 127 bytes.</summary>
            RAM_CONFIGURATION_SECTOR_DOWNLOAD = 0xF0,
        }

        public enum EnumPassFailIdentifator : byte
        {
            Pass = 0x00,
            Fail = 0x80,
        }

        public enum EnumConfigurationSectorPage : byte
        {
            PAGE1_100TP = 0x11,
            PAGE2_100TP = 0x12,
            PAGE3_100TP = 0x13,
            PAGE4_100TP = 0x14,
            PAGE5_100TP = 0x15,
            PAGE6_100TP = 0x16,
            PAGE7_100TP = 0x17,
            PAGE8_100TP = 0x18,
        }

        /// <summary>One 100TP byte: WriteCSPageData packs these as offset/data pairs after a count byte.</summary>
        public struct StructCSPageData
        {
            public byte AddressOffset;
            public byte DataByte;
        }

        /// <summary>NVM sizes of the devices (kB).</summary>
        public enum EnumNVMSizes
        {
            NVM_SIZE_36kB = 36,
            NVM_SIZE_64kB = 0x40,
            NVM_SIZE_128kB = 0x80,
        }

        /// <summary>Code flash sizes (linear, from 0).</summary>
        public enum EnumNVM_CFLASH_LinearSize
        {
            NVM_CODEFLASH_SIZE_36kB = 0x8000,
            NVM_CODEFLASH_SIZE_64kB = 0xF000,
            NVM_CODEFLASH_SIZE_128kB = 0x1F000,
        }

        /// <summary>Data flash sizes (by address).</summary>
        public enum EnumNVM_DFLASH_Size
        {
            NVM_DATAFLASH_SIZE_36kB = 0x11008000,
            NVM_DATAFLASH_SIZE_64kB = 0x1100F000,
            NVM_DATAFLASH_SIZE_128kB = 0x1101F000,
        }

        #endregion

        #region Constants

        /// <summary>Sent during Phase I; a single reply byte is expected.</summary>
        private const byte C_TESTBYTE = 0x80;
        private const int PHASE_I_SYNC_WAIT_TIME = 100;
        private const int PHASE_II_DEFAULT_TIME = 50;
        private const int PHASE_II_NVM_MASS_CHECKSUM_CHECK_TIME = 150;
        private const int NVM_SECTOR_SIZE = 0x1000;
        private const int NVM_PAGE_SIZE = 0x80;
        /// <summary>Code flash base; Mode A addresses are sent relative to it.</summary>
        private const int NVM_STARTING_ADDRESS_NSA = 0x11000000;
        /// <summary>Also the 1024 multiplier that turns the kB count into bytes.</summary>
        private const int RAM_PRELOADING_100TP_ADDRESS_OFFSET = 0x400;
        private const int CS_PAGE_100TP_PAGE_SIZE = 0x80;
        private const int NVM_NUMBER_OF_PAGES_PER_SECTOR = 0x20;

        #endregion

        private byte oCurrentAddressOffset;

        public FastLINBootROMBootloader(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
        }

        public FastLINBootROMBootloader(IPortWrapper oSerialInterfaceInstance, byte oAddressOffset) : base(oSerialInterfaceInstance)
        {
            this.oCurrentAddressOffset = oAddressOffset;
        }

        public FastLINBootROMBootloader(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate) : base(oSerialInterfaceInstance)
        {
            this.InfoUpdateDelegate = dInfoUpdate;
        }

        public FastLINBootROMBootloader(IPortWrapper oSerialInterfaceInstance, byte oAddressOffset, Action<string> dInfoUpdate) : base(oSerialInterfaceInstance)
        {
            this.InfoUpdateDelegate = dInfoUpdate;
            this.oCurrentAddressOffset = oAddressOffset;
        }

        /// <summary>Set only by the constructors that take an offset.</summary>
        public byte AddressOffset
        {
            get { return this.oCurrentAddressOffset; }
        }

        /// <summary>The read timeout goes to the port as well, where the reads wait.</summary>
        public override int ReadTimeout
        {
            get { return base.ReadTimeout; }
            set
            {
                base.ReadTimeout = value;
                if (this.Serial != null)
                {
                    this.Serial.ReadTimeout = value;
                }
            }
        }

        #region NVM size properties

        /// <summary>NVM size of the connected device.</summary>
        public EnumNVMSizes NVM_Device_Size { get; set; } = EnumNVMSizes.NVM_SIZE_128kB;

        public int NVM_DataFlash_End_Address
        {
            get { return NVM_DataFlash_Starting_Address + NVM_DataFlash_Size - 1; }
        }

        /// <summary>Inclusive end every Phase II range check uses.</summary>
        public int NVM_End_Address
        {
            get { return NVM_DataFlash_End_Address; }
        }

        public int NVM_DataFlash_Size
        {
            get { return (int)this.NVM_Device_Size * 1024 - NVM_CodeFlash_Size; }
        }

        public int NVM_DataFlash_Starting_Address
        {
            get { return DataFlashValue(); }
        }

        private int DataFlashValue()
        {
            switch (this.NVM_Device_Size)
            {
                case EnumNVMSizes.NVM_SIZE_36kB: return (int)EnumNVM_DFLASH_Size.NVM_DATAFLASH_SIZE_36kB;
                case EnumNVMSizes.NVM_SIZE_64kB: return (int)EnumNVM_DFLASH_Size.NVM_DATAFLASH_SIZE_64kB;
                case EnumNVMSizes.NVM_SIZE_128kB: return (int)EnumNVM_DFLASH_Size.NVM_DATAFLASH_SIZE_128kB;
                default: return 0;
            }
        }

        /// <summary>Always the fixed NSA.</summary>
        public int NVM_Starting_Address
        {
            get { return NVM_STARTING_ADDRESS_NSA; }
        }

        public int NVM_CodeFlash_Size
        {
            get
            {
                switch (this.NVM_Device_Size)
                {
                    case EnumNVMSizes.NVM_SIZE_36kB: return (int)EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_36kB;
                    case EnumNVMSizes.NVM_SIZE_64kB: return (int)EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_64kB;
                    case EnumNVMSizes.NVM_SIZE_128kB: return (int)EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_128kB;
                    default: return 0;
                }
            }
        }

        /// <summary>Inclusive end; 128 kB: 0x1101EFFF.</summary>
        public int NVM_CodeFlash_End_Address
        {
            get { return NVM_Starting_Address + NVM_CodeFlash_Size - 1; }
        }

        /// <summary>kB times 1024 / 4096: 128 kB gives 32 sectors.</summary>
        public int NVM_Number_of_Sectors
        {
            get { return (int)this.NVM_Device_Size * RAM_PRELOADING_100TP_ADDRESS_OFFSET / NVM_SECTOR_SIZE; }
        }

        #endregion

        #region Bootloader interface

        /// <summary>Opens the port if needed; FastLIN is always 19200 8N1 without DTR.</summary>
        public override SCommunicationError InitSerialInterface()
        {
            SCommunicationError oError = base.InitSerialInterface();
            if (oError.IsError)
            {
                return oError;
            }
            return InitSerialParameters() < 0 ? new SCommunicationError(ECommunicationError.PORT_NOT_OPEN) : oError;
        }

        /// <summary>Returns -10 if any setting throws, 0 when all are applied.</summary>
        private int InitSerialParameters()
        {
            try
            {
                this.Serial.DiscardOutBuffer();
                this.Serial.DiscardInBuffer();
                this.Serial.DtrEnable = false;
                this.Serial.BaudRate = 19200;
                this.Serial.Parity = System.IO.Ports.Parity.None;
                this.Serial.DataBits = 8;
                this.Serial.StopBits = System.IO.Ports.StopBits.One;
                this.Serial.ReadTimeout = this.iTimeoutRead;
                this.Serial.WriteTimeout = this.iTimeoutWrite;
            }
            catch (Exception)
            {
                return -10;
            }
            return 0;
        }

        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.FASTLIN_BOOTROM;
        }

        /// <summary>Phase I and the chip ID (Mode A); the chip ID stands in SpecificBootloaderInfo, the version is 1.0.0 (the BootROM has none).</summary>
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout)
        {
            int iRetVal = GetBootloaderInfo(out oBootloaderInfo);
            if (iRetVal >= 0)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            return new SCommunicationError(iRetVal == -7 || iRetVal == -2 ? ECommunicationError.RD_TIMEOUT : ECommunicationError.BOOTLOADER_GET_BOOTLOADER_INFO_COMMAND_RECEIVED_BUT_NO_BOOTLOADER);
        }

        /// <summary>The VB form: the number of bytes of the chip ID reply, or a negative code.</summary>
        internal int GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo)
        {
            // The structure is replaced up front; type, version and chip ID are filled only when the whole chain succeeds.
            oBootloaderInfo = new StructBootloaderInfo(true);
            int iRetVal = GetBootloaderInfo(out StructChipID oChipID);
            if (iRetVal >= 0)
            {
                oBootloaderInfo.BootloaderType = EBootloader.TLE987_FASTLIN;
                oBootloaderInfo.SWVersion = new Version(1, 0, 0);
                oBootloaderInfo.SpecificBootloaderInfo = oChipID;
            }
            return iRetVal;
        }

        private int GetBootloaderInfo(out StructChipID SChipID)
        {
            SChipID = new StructChipID();
            DoInvokeInfoUpdate("Reading bootloader info...");

            // 1) serial port to 19,200bps 8-N-1
            int iRetVal = InitSerialParameters();
            if (iRetVal >= 0)
            {
                // 2) Phase I (synchronisation), detects the bootloader
                iRetVal = PerformPhaseI();
                if (iRetVal >= 0)
                {
                    // 3) Phase II, mode A: chip ID
                    iRetVal = GetChipID(out SChipID);
                }
            }
            return iRetVal;
        }

        #endregion

        #region Phase I / II

        /// <summary>
        /// Phase I: the test byte goes out with a 100 ms read timeout; then one more byte is read
        /// (on the single-wire line the first byte read is the echo of the test byte). Returns the
        /// number of bytes read, -7 without a bootloader answer, -10 port, -20 timeout restore, -1
        /// other exceptions (a read that times out among them).
        /// </summary>
        internal int PerformPhaseI()
        {
            int iNumBytesRead = 0;
            int iSaveReadTimeout = this.ReadTimeout;
            bool bTimeoutExpired = false;
            try
            {
                try
                {
                    this.ReadTimeout = PHASE_I_SYNC_WAIT_TIME;
                }
                catch (Exception)
                {
                    return -10;
                }

                byte[] aReadBytes = new byte[1];
                int iReadFirst = TransferRawPacket(new byte[] { C_TESTBYTE }, 1, ref aReadBytes, 1);
                if (iReadFirst >= 0)
                {
                    iNumBytesRead = this.Serial.Read(out byte[] aReadExpectedFirst, 0, 1);
                }
                else
                {
                    bTimeoutExpired = true;
                    iNumBytesRead = iReadFirst;
                }
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                try
                {
                    this.ReadTimeout = iSaveReadTimeout;
                }
                catch (Exception)
                {
                    iNumBytesRead = -20;
                }
            }

            return bTimeoutExpired ? -7 : iNumBytesRead;
        }

        /// <summary>Chip ID through Mode A: 4 on success, -10 for another positive count, else the Mode A code.</summary>
        internal int GetChipID(out StructChipID SChipID)
        {
            SChipID = new StructChipID();
            byte[] aDataReceived = new byte[0];
            int iRetVal = PerformPhaseII_ModeA(EnumOptionModeA.GET_CHIP_ID, ref aDataReceived, 0, EnumConfigurationSectorPage.PAGE1_100TP);
            if (iRetVal == 4 && aDataReceived != null && aDataReceived.Length == 4)
            {
                // reply order SFR_ID, CHIP_ID2, CHIP_ID1, CHIP_ID0
                SChipID = new StructChipID(aDataReceived[0], aDataReceived[1], aDataReceived[2], aDataReceived[3]);
            }
            else if (iRetVal > 0)
            {
                iRetVal = -10;
            }
            return iRetVal;
        }

        /// <summary>Checksum check of each whole 128-byte page of aData from iStartAddress; stops at the first result other than a pass (4).</summary>
        internal int ChecksumNVMPageCheck(int iStartAddress, int iNumberOfPages, byte[] aData)
        {
            int iRetVal = 0;
            byte[] aDataOnePage = new byte[CS_PAGE_100TP_PAGE_SIZE];
            for (int i = 0; i <= aData.Length / CS_PAGE_100TP_PAGE_SIZE - 1; i++)
            {
                byte[] aDataReceived = new byte[0];
                if (aData.Length >= i * CS_PAGE_100TP_PAGE_SIZE + CS_PAGE_100TP_PAGE_SIZE)
                {
                    Array.Copy(aData, i * CS_PAGE_100TP_PAGE_SIZE, aDataOnePage, 0, CS_PAGE_100TP_PAGE_SIZE);
                    iRetVal = PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK, ref aDataReceived, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, aDataOnePage);
                }
                else
                {
                    iRetVal = -100;
                }
                if (iRetVal != 4) break;
                iStartAddress += CS_PAGE_100TP_PAGE_SIZE;
            }
            return iRetVal;
        }

        /// <summary>One request over the first 128 bytes (after realignment).</summary>
        internal int ChecksumNVMPageCheck(int iStartAddress, byte[] aData)
        {
            byte[] aDataReceived = new byte[0];
            return PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK, ref aDataReceived, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, aData);
        }

        /// <summary>Checksum over the whole array, sent with both address bytes zero.</summary>
        internal int ChecksumNVMMassCheck(int iStartAddress, byte[] aData)
        {
            byte[] aDataReceived = new byte[0];
            return PerformPhaseII_ModeA(EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK, ref aDataReceived, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, aData);
        }

        internal int Checksum100TPPageCheck(EnumConfigurationSectorPage oConfigurationSectorPage, byte[] aData)
        {
            byte[] aDataReceived = new byte[0];
            return PerformPhaseII_ModeA(EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK, ref aDataReceived, 0, oConfigurationSectorPage, aData);
        }

        /// <summary>Reads iNumberOfPages pages; aData grows by 128 after each successful read.</summary>
        internal int ReadNVMPage(int iStartAddress, int iNumberOfPages, ref byte[] aData)
        {
            int iRetVal = 0;
            byte[] aDataOnePage = new byte[CS_PAGE_100TP_PAGE_SIZE];
            for (int i = 1; i <= iNumberOfPages; i++)
            {
                iRetVal = PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_READ, ref aDataOnePage, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, null);
                if (iRetVal <= 0) break;

                byte[] aGrown = new byte[i * CS_PAGE_100TP_PAGE_SIZE];
                if (aData != null)
                {
                    Array.Copy(aData, aGrown, Math.Min(aData.Length, aGrown.Length));
                }
                aData = aGrown;
                Array.Copy(aDataOnePage, 0, aData, (i - 1) * CS_PAGE_100TP_PAGE_SIZE, CS_PAGE_100TP_PAGE_SIZE);
                iStartAddress += CS_PAGE_100TP_PAGE_SIZE;
            }
            return iRetVal;
        }

        /// <summary>One page; success returns 129 (acknowledge and 128 data bytes) with 128 bytes in aData.</summary>
        internal int ReadNVMPage(int iStartAddress, ref byte[] aData)
        {
            return PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_READ, ref aData, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, null);
        }

        internal int ReadConfigurationSector100TPPage(EnumConfigurationSectorPage oConfigurationSectorPage, ref byte[] aData)
        {
            return PerformPhaseII_ModeA(EnumOptionModeA.PAGE_100TP_READ, ref aData, 0, oConfigurationSectorPage, null);
        }

        /// <summary>Phase II mode A (chip ID, checksum checks, page reads).</summary>
        internal int PerformPhaseII_ModeA(EnumOptionModeA oOptionByte, ref byte[] aUploadedDataBytes, int iStartAddress = 0, EnumConfigurationSectorPage oCSPage = EnumConfigurationSectorPage.PAGE1_100TP, byte[] aData = null)
        {
            int iSaveReadTimeout = 0;
            byte[] aReceivedRaw = new byte[0];
            int iRawRxReceivedDataLength = 0;
            ushort[] aChksum = new ushort[0];
            int iRepeats = 1;
            int iChecksumIndex = 0;
            byte[] aModeAData = aData;

            // The VB code returned -4 for option 0 (GET_CHIP_ID) without data, which is how the chip
            // ID is always asked for, so no BootROM was ever found; here -4 stands for a checksum
            // check without the data to check.
            bool bChecksumCheck = oOptionByte == EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK || oOptionByte == EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK || oOptionByte == EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK;
            if (bChecksumCheck && aModeAData == null) return -4;
            if (oOptionByte != 0 && aModeAData != null) iChecksumIndex = aModeAData.Length / CS_PAGE_100TP_PAGE_SIZE;

            switch (oOptionByte)
            {
                case EnumOptionModeA.GET_CHIP_ID:
                    iRepeats = 1;
                    break;

                case EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK:
                case EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK:
                    if (GetPageAlignedAddressAndData(ref iStartAddress, ref aModeAData) > 0) iChecksumIndex = aModeAData.Length / CS_PAGE_100TP_PAGE_SIZE;
                    if (iStartAddress < NVM_STARTING_ADDRESS_NSA || iStartAddress > NVM_End_Address || (iStartAddress + (iChecksumIndex * CS_PAGE_100TP_PAGE_SIZE)) > NVM_End_Address)
                    {
                        return -5;
                    }
                    if (aModeAData.Length > (NVM_End_Address - NVM_STARTING_ADDRESS_NSA))
                    {
                        return -6;
                    }
                    iRepeats = 1;
                    aChksum = new ushort[1];
                    aChksum[0] = oOptionByte == EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK
                        ? CalculateInverted16BitChecksum(aModeAData)
                        : CalculateInverted16BitChecksum(aModeAData, 0, CS_PAGE_100TP_PAGE_SIZE);
                    break;

                case EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK:
                    iRepeats = 1;
                    aChksum = new ushort[] { CalculateInverted16BitChecksum(aModeAData, 0, CS_PAGE_100TP_PAGE_SIZE) };
                    break;

                case EnumOptionModeA.NVM_PAGE_READ:
                case EnumOptionModeA.PAGE_100TP_READ:
                    iRepeats = 1;
                    break;

                default:
                    return -7;
            }

            try
            {
                iSaveReadTimeout = this.ReadTimeout;
                this.ReadTimeout = oOptionByte == EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK ? PHASE_II_NVM_MASS_CHECKSUM_CHECK_TIME : PHASE_II_DEFAULT_TIME;

                for (int i = 0; i <= iRepeats - 1; i++)
                {
                    byte[] aTransmitRaw = new byte[8];
                    aTransmitRaw[0] = 0;    // start byte
                    aTransmitRaw[1] = 0x0A; // mode A
                    switch (oOptionByte)
                    {
                        case EnumOptionModeA.GET_CHIP_ID:
                            aReceivedRaw = new byte[6];
                            break;
                        case EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK:
                            {
                                // page number relative to NSA, high byte first (0x11008080 -> 01 01)
                                int iOffset = iStartAddress + (i * CS_PAGE_100TP_PAGE_SIZE) - NVM_Starting_Address;
                                aTransmitRaw[2] = checked((byte)(iOffset >> 15));
                                aTransmitRaw[3] = (byte)((iOffset >> 7) & 0xFF);
                                aTransmitRaw[4] = (byte)((aChksum[i] & 0xFF00) >> 8);
                                aTransmitRaw[5] = (byte)(aChksum[i] & 0xFF);
                                aReceivedRaw = new byte[6];
                                break;
                            }
                        case EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK:
                            aTransmitRaw[4] = (byte)((aChksum[0] & 0xFF00) >> 8);
                            aTransmitRaw[5] = (byte)(aChksum[0] & 0xFF);
                            aReceivedRaw = new byte[6];
                            break;
                        case EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK:
                            aTransmitRaw[2] = (byte)oCSPage;
                            aTransmitRaw[4] = (byte)((aChksum[0] & 0xFF00) >> 8);
                            aTransmitRaw[5] = (byte)(aChksum[0] & 0xFF);
                            aReceivedRaw = new byte[6];
                            break;
                        case EnumOptionModeA.NVM_PAGE_READ:
                            {
                                // the low seven bits drop: an unaligned address reads the page containing it
                                int iOffset = iStartAddress - NVM_Starting_Address;
                                aTransmitRaw[2] = checked((byte)(iOffset >> 15));
                                aTransmitRaw[3] = (byte)((iOffset >> 7) & 0xFF);
                                aReceivedRaw = new byte[129];
                                break;
                            }
                        case EnumOptionModeA.PAGE_100TP_READ:
                            // the page code in byte 5 (the 100TP checksum check has it in byte 2)
                            aTransmitRaw[5] = (byte)oCSPage;
                            aReceivedRaw = new byte[129];
                            break;
                        default:
                            return -7;
                    }
                    aTransmitRaw[6] = (byte)oOptionByte;
                    aTransmitRaw[aTransmitRaw.Length - 1] = CalculateXORChecksum(aTransmitRaw);

                    SPacketInfo oPacketInfo = new SPacketInfo(EDeviceClasses.None);
                    iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, 8, ref aReceivedRaw, aReceivedRaw.Length, ref oPacketInfo);
                    if (iRawRxReceivedDataLength > 0)
                    {
                        if (aReceivedRaw[0] == (byte)EnumErrorPacketCode.C_ACKNOWLEDGE)
                        {
                            switch (oOptionByte)
                            {
                                case EnumOptionModeA.GET_CHIP_ID:
                                    // acknowledge, SFR_ID, CHIP_ID2, CHIP_ID1, CHIP_ID0, XOR of the first five
                                    if (aReceivedRaw.Length == 6 && aReceivedRaw[5] == CalculateXORChecksum(aReceivedRaw, 0, 5))
                                    {
                                        aUploadedDataBytes = new byte[4];
                                        Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 4);
                                        iRawRxReceivedDataLength = 4;
                                    }
                                    else
                                    {
                                        iRawRxReceivedDataLength = -30;
                                    }
                                    break;
                                case EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK:
                                case EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK:
                                case EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK:
                                    if (aReceivedRaw.Length == 6 && aReceivedRaw[5] == CalculateXORChecksum(aReceivedRaw, 0, 5))
                                    {
                                        // Pass gives 4; any other identifier leaves the raw count 6
                                        if (aReceivedRaw[1] == (byte)EnumPassFailIdentifator.Pass)
                                        {
                                            aUploadedDataBytes = new byte[4];
                                            Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 4);
                                            iRawRxReceivedDataLength = 4;
                                        }
                                    }
                                    else
                                    {
                                        iRawRxReceivedDataLength = -30;
                                    }
                                    break;
                                case EnumOptionModeA.NVM_PAGE_READ:
                                case EnumOptionModeA.PAGE_100TP_READ:
                                    if (aReceivedRaw.Length == 129)
                                    {
                                        aUploadedDataBytes = new byte[128];
                                        Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 128);
                                    }
                                    else
                                    {
                                        iRawRxReceivedDataLength = -35;
                                    }
                                    break;
                                default:
                                    return -7;
                            }
                        }
                        else
                        {
                            // not acknowledged: no further repeat
                            iRawRxReceivedDataLength = -50;
                            break;
                        }
                    }
                    else if (iRawRxReceivedDataLength == 0)
                    {
                        break;
                    }
                }
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                try
                {
                    this.ReadTimeout = iSaveReadTimeout;
                }
                catch (Exception)
                {
                    iRawRxReceivedDataLength = -20;
                }
            }
            return iRawRxReceivedDataLength;
        }

        /// <summary>Mode 6: the NVM type in bit 7, the password in bits 0-6 (type 1, password 0x25 -> 0xA5).</summary>
        internal int PerformPhaseII_Mode6(EnumOptionMode6_NVMType oNVMType, byte bt7BitUserPassword)
        {
            return PerformPhaseII_Mode6((byte)(((byte)oNVMType << 7) | bt7BitUserPassword));
        }

        /// <summary>Mode 6 with the password byte in byte 2.</summary>
        internal int PerformPhaseII_Mode6(byte btUserPassword)
        {
            return PerformSimpleMode(0x06, btUserPassword, false);
        }

        /// <summary>
        /// Mode 4: page (0x00), sector (0x40) or mass (0xC0) erase; the address is rounded down to
        /// its page or sector and sent as the absolute 32-bit address. -4 unknown option, -5 start
        /// out of range, -6 sectors / -7 pages past the end.
        /// </summary>
        internal int PerformPhaseII_Mode4(int iStartAddress, EnumOptionMode4 oOptionByte, int iNumberOfPagesOrSectors = 1)
        {
            int iSaveReadTimeout = 0;
            int iRawRxReceivedDataLength = 0;

            switch (oOptionByte)
            {
                case EnumOptionMode4.NVM_PAGE_ERASE:
                    iStartAddress -= iStartAddress % NVM_PAGE_SIZE;
                    break;
                case EnumOptionMode4.NVM_SECTOR_ERASE:
                    iStartAddress -= iStartAddress % NVM_SECTOR_SIZE;
                    break;
                case EnumOptionMode4.NVM_MASS_ERASE:
                    break;
                default:
                    return -4;
            }

            if (oOptionByte != EnumOptionMode4.NVM_MASS_ERASE)
            {
                if (iStartAddress < NVM_STARTING_ADDRESS_NSA || iStartAddress > NVM_End_Address)
                {
                    return -5;
                }
                if (oOptionByte == EnumOptionMode4.NVM_SECTOR_ERASE && (iStartAddress + (iNumberOfPagesOrSectors * NVM_SECTOR_SIZE)) > NVM_End_Address)
                {
                    return -6;
                }
                if (oOptionByte == EnumOptionMode4.NVM_PAGE_ERASE && (iStartAddress + iNumberOfPagesOrSectors * NVM_PAGE_SIZE) > NVM_End_Address)
                {
                    return -7;
                }
            }

            if (iNumberOfPagesOrSectors < 1 || oOptionByte == EnumOptionMode4.NVM_MASS_ERASE) iNumberOfPagesOrSectors = 1;

            try
            {
                iSaveReadTimeout = this.ReadTimeout;
                try
                {
                    // mass erase: 4.5 ms per sector + 4.5 ms + 10 ms margin, at least 50 ms
                    this.ReadTimeout = oOptionByte == EnumOptionMode4.NVM_MASS_ERASE
                        ? (int)Math.Max(50, Math.Ceiling(4.5 + NVM_Number_of_Sectors * 4.5 + 10))
                        : PHASE_II_DEFAULT_TIME;
                }
                catch (Exception)
                {
                    return -10;
                }

                for (int i = 1; i <= iNumberOfPagesOrSectors; i++)
                {
                    switch (oOptionByte)
                    {
                        case EnumOptionMode4.NVM_SECTOR_ERASE:
                            if (i > 1) iStartAddress += NVM_SECTOR_SIZE;
                            break;
                        case EnumOptionMode4.NVM_PAGE_ERASE:
                            if (i > 1) iStartAddress += NVM_PAGE_SIZE;
                            break;
                        case EnumOptionMode4.NVM_MASS_ERASE:
                            iStartAddress = 0;
                            break;
                    }
                    byte[] aTransmitRaw = new byte[8];
                    aTransmitRaw[0] = 0;
                    aTransmitRaw[1] = 0x04;
                    WriteAddress32(aTransmitRaw, 2, iStartAddress);
                    aTransmitRaw[6] = (byte)oOptionByte;
                    aTransmitRaw[7] = CalculateXORChecksum(aTransmitRaw);

                    byte[] aReceivedRaw = new byte[1];
                    SPacketInfo oPacketInfo = new SPacketInfo(EDeviceClasses.None);
                    iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, 8, ref aReceivedRaw, 1, ref oPacketInfo);
                    if (iRawRxReceivedDataLength > 0)
                    {
                        if (aReceivedRaw[0] != (byte)EnumErrorPacketCode.C_ACKNOWLEDGE)
                        {
                            iRawRxReceivedDataLength = -50;
                            break;
                        }
                    }
                    else
                    {
                        break;
                    }
                }
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                try
                {
                    this.ReadTimeout = iSaveReadTimeout;
                }
                catch (Exception)
                {
                    iRawRxReceivedDataLength = -20;
                }
            }
            return iRawRxReceivedDataLength;
        }

        /// <summary>Mode 3: the mode byte with zero parameters, one reply byte.</summary>
        internal int PerformPhaseII_Mode3()
        {
            return PerformSimpleMode(0x03, 0, false);
        }

        /// <summary>Mode 1: the mode byte with zero parameters; a reply other than the acknowledge gives -50.</summary>
        internal int PerformPhaseII_Mode1()
        {
            return PerformSimpleMode(0x01, 0, true);
        }

        /// <summary>
        /// One 8-byte frame (start byte 0, mode, byte 2, zeros, XOR) with one reply byte. Mode 6 and
        /// 3 return the byte count whatever the byte is (the VB code only looked at it); Mode 1
        /// turns a reply other than the acknowledge into -50.
        /// </summary>
        private int PerformSimpleMode(byte bMode, byte bByte2, bool bNakIsError)
        {
            int iSaveReadTimeout = 0;
            int iRawRxReceivedDataLength = 0;
            try
            {
                iSaveReadTimeout = this.ReadTimeout;
                try
                {
                    this.ReadTimeout = PHASE_II_DEFAULT_TIME;
                }
                catch (Exception)
                {
                    return -10;
                }
                byte[] aTransmitRaw = new byte[8];
                aTransmitRaw[1] = bMode;
                aTransmitRaw[2] = bByte2;
                aTransmitRaw[7] = CalculateXORChecksum(aTransmitRaw);
                byte[] aReceivedRaw = new byte[1];
                SPacketInfo oPacketInfo = new SPacketInfo(EDeviceClasses.None);
                iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, 8, ref aReceivedRaw, 1, ref oPacketInfo);
                if (iRawRxReceivedDataLength > 0 && bNakIsError && aReceivedRaw[0] != (byte)EnumErrorPacketCode.C_ACKNOWLEDGE)
                {
                    iRawRxReceivedDataLength = -50;
                }
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                try
                {
                    this.ReadTimeout = iSaveReadTimeout;
                }
                catch (Exception)
                {
                    iRawRxReceivedDataLength = -20;
                }
            }
            return iRawRxReceivedDataLength;
        }

        /// <summary>
        /// Moves the address down to its 128-byte page and pads the data with zeros in front and up
        /// to the page end (0x11000050 with 100 bytes: 0x11000000, 80 zeros, the data, 76 zeros).
        /// Returns the offset; positive only when it realigned (the caller's array is left alone).
        /// </summary>
        internal static int GetPageAlignedAddressAndData(ref int iAddress, ref byte[] aData)
        {
            int iAddressOffset = iAddress % 0x80;
            if (iAddressOffset > 0)
            {
                iAddress -= iAddressOffset;
                int iNumberOfBytes = iAddressOffset + aData.Length;
                int iMissingBytes = (CS_PAGE_100TP_PAGE_SIZE - (iNumberOfBytes % 0x80)) % 0x80;
                iNumberOfBytes += iMissingBytes;
                byte[] aAlignedData = new byte[iNumberOfBytes];
                Array.Copy(aData, 0, aAlignedData, iAddressOffset, aData.Length);
                aData = aAlignedData;
            }
            return iAddressOffset;
        }

        /// <summary>
        /// Mode 2: NVM download. Header (absolute address, 0x82 when more than one page follows,
        /// else 0x83), one DATA block per full page while more than 128 bytes remain, then the EOT
        /// block with the rest (zero-padded to 128 in a multi-page transfer). Retries drop to 1
        /// during the download. -5 address range, -6 data missing or too large.
        /// </summary>
        internal int PerformPhaseII_Mode2(int iStartAddress, byte[] aData)
        {
            if (aData == null) return -6;
            byte[] aModeAData = aData;
            int iChecksumIndex = aModeAData.Length / CS_PAGE_100TP_PAGE_SIZE;
            if (GetPageAlignedAddressAndData(ref iStartAddress, ref aModeAData) > 0) iChecksumIndex = aModeAData.Length / CS_PAGE_100TP_PAGE_SIZE;
            if (iStartAddress < NVM_STARTING_ADDRESS_NSA || iStartAddress > NVM_End_Address || (iStartAddress + (iChecksumIndex * CS_PAGE_100TP_PAGE_SIZE)) > NVM_End_Address)
            {
                return -5;
            }
            if (aModeAData.Length > (NVM_End_Address - NVM_STARTING_ADDRESS_NSA))
            {
                return -6;
            }
            return DownloadBlocks(0x02, iStartAddress, aModeAData, false, EnumConfigurationSectorPage.PAGE1_100TP, EnumOptionMode0.RAM_DOWNLOAD);
        }

        /// <summary>Writes 100TP bytes (count byte, then offset/data pairs) through Mode 0 into the configuration sector page.</summary>
        internal int WriteCSPageData(EnumConfigurationSectorPage CSPage, List<StructCSPageData> lstCSPageData)
        {
            byte[] aCompleteData = new byte[lstCSPageData.Count * 2 + 1];
            aCompleteData[0] = checked((byte)lstCSPageData.Count);
            int i = 1;
            foreach (StructCSPageData oByteData in lstCSPageData)
            {
                aCompleteData[i] = oByteData.AddressOffset;
                aCompleteData[i + 1] = oByteData.DataByte;
                i += 2;
            }
            return PerformPhaseII_Mode0(RAM_PRELOADING_100TP_ADDRESS_OFFSET, EnumOptionMode0.RAM_CONFIGURATION_SECTOR_DOWNLOAD, aCompleteData, CSPage);
        }

        /// <summary>
        /// Mode 0: RAM download (header with the low 16 address bits and the length of the next
        /// frame) or configuration-sector download (address forced to 0x400, at most 127 bytes,
        /// else -15, one EOT block).
        /// </summary>
        internal int PerformPhaseII_Mode0(int iStartAddress, EnumOptionMode0 oOptionByte, byte[] aData, EnumConfigurationSectorPage oCSPage = EnumConfigurationSectorPage.PAGE1_100TP)
        {
            if (oOptionByte == EnumOptionMode0.RAM_CONFIGURATION_SECTOR_DOWNLOAD)
            {
                iStartAddress = RAM_PRELOADING_100TP_ADDRESS_OFFSET;
                if (aData.Length > 0x7F) return -15;
            }
            return DownloadBlocks(0x00, iStartAddress, aData, oOptionByte == EnumOptionMode0.RAM_CONFIGURATION_SECTOR_DOWNLOAD, oCSPage, oOptionByte);
        }

        /// <summary>The header / DATA / EOT block sequence of modes 2 and 0.</summary>
        private int DownloadBlocks(byte bMode, int iStartAddress, byte[] aData, bool bConfigurationSector, EnumConfigurationSectorPage oCSPage, EnumOptionMode0 oMode0Option)
        {
            int iSaveReadTimeout = 0;
            int iSaveTransferRetriesRawPacket = this.TransferRetriesRawPacket;
            int iSaveTransferRetriesData = this.TransferRetriesData;
            int iRawRxReceivedDataLength = 0;
            EnumTransferBlockType oBlockType = EnumTransferBlockType.HEADER;
            bool bHasNextPage = aData.Length > CS_PAGE_100TP_PAGE_SIZE && !bConfigurationSector;
            bool bDownloadSuccess = false;
            int iDataAdded = 0;

            try
            {
                iSaveReadTimeout = this.ReadTimeout;
                try
                {
                    this.ReadTimeout = PHASE_II_DEFAULT_TIME;
                }
                catch (Exception)
                {
                    return -10;
                }
                // bad NVM states may make the slave repeat its status byte: no retries while downloading
                this.TransferRetriesRawPacket = 1;
                this.TransferRetriesData = 1;

                do
                {
                    byte[] aTransmitRaw;
                    switch (oBlockType)
                    {
                        case EnumTransferBlockType.HEADER:
                            aTransmitRaw = new byte[8];
                            aTransmitRaw[0] = (byte)oBlockType;
                            aTransmitRaw[1] = bMode;
                            if (bMode == 0x02)
                            {
                                WriteAddress32(aTransmitRaw, 2, iStartAddress);
                                aTransmitRaw[6] = (byte)(bHasNextPage ? 0x82 : 0x83);
                            }
                            else
                            {
                                int iPageSize = bHasNextPage ? 128 : aData.Length;
                                aTransmitRaw[2] = (byte)((iStartAddress & 0xFF00) >> 8);
                                aTransmitRaw[3] = (byte)(iStartAddress & 0xFF);
                                // length of the frame that follows: data + 3 for one EOT block, 128 + 2 for a DATA block
                                aTransmitRaw[4] = checked((byte)(iPageSize + (bHasNextPage ? 2 : 3)));
                                aTransmitRaw[5] = bConfigurationSector ? (byte)oCSPage : (byte)0;
                                aTransmitRaw[6] = (byte)oMode0Option;
                            }
                            oBlockType = bHasNextPage ? EnumTransferBlockType.DATA : EnumTransferBlockType.EOT;
                            break;

                        case EnumTransferBlockType.DATA:
                            if (aData.Length <= iDataAdded + CS_PAGE_100TP_PAGE_SIZE)
                            {
                                // the rest goes in the EOT block (the previous reply was positive, so the loop goes on)
                                oBlockType = EnumTransferBlockType.EOT;
                                continue;
                            }
                            aTransmitRaw = new byte[130];
                            aTransmitRaw[0] = (byte)oBlockType;
                            Array.Copy(aData, iDataAdded, aTransmitRaw, 1, CS_PAGE_100TP_PAGE_SIZE);
                            iDataAdded += CS_PAGE_100TP_PAGE_SIZE;
                            break;

                        default:
                            {
                                int iLastPageSize = checked((byte)(aData.Length - iDataAdded));
                                if (bHasNextPage)
                                {
                                    // type, length, data zero-padded to 128, XOR
                                    aTransmitRaw = new byte[131];
                                }
                                else
                                {
                                    aTransmitRaw = new byte[iLastPageSize + 3];
                                }
                                aTransmitRaw[0] = (byte)EnumTransferBlockType.EOT;
                                aTransmitRaw[1] = (byte)iLastPageSize;
                                Array.Copy(aData, iDataAdded, aTransmitRaw, 2, iLastPageSize);
                                iDataAdded += iLastPageSize;
                                // set before the EOT goes out: the loop ends after its reply
                                bDownloadSuccess = true;
                                break;
                            }
                    }

                    aTransmitRaw[aTransmitRaw.Length - 1] = CalculateXORChecksum(aTransmitRaw);
                    byte[] aDataReceived = new byte[1];
                    SPacketInfo oPacketInfo = new SPacketInfo(EDeviceClasses.None);
                    iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, aTransmitRaw.Length, ref aDataReceived, 1, ref oPacketInfo);
                    if (iRawRxReceivedDataLength > 0)
                    {
                        if (aDataReceived[0] != (byte)EnumErrorPacketCode.C_ACKNOWLEDGE)
                        {
                            iRawRxReceivedDataLength = -50;
                            break;
                        }
                    }
                    else if (iRawRxReceivedDataLength != 0)
                    {
                        break;
                    }
                }
                while (!(bDownloadSuccess || iRawRxReceivedDataLength <= 0));
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                try
                {
                    this.ReadTimeout = iSaveReadTimeout;
                }
                catch (Exception)
                {
                    iRawRxReceivedDataLength = -20;
                }
                this.TransferRetriesRawPacket = iSaveTransferRetriesRawPacket;
                this.TransferRetriesData = iSaveTransferRetriesData;
            }
            return iRawRxReceivedDataLength;
        }

        #endregion

        #region Checksums and transfer

        private static void WriteAddress32(byte[] aFrame, int iIndex, int iAddress)
        {
            aFrame[iIndex] = (byte)((iAddress >> 24) & 0xFF);
            aFrame[iIndex + 1] = (byte)((iAddress >> 16) & 0xFF);
            aFrame[iIndex + 2] = (byte)((iAddress >> 8) & 0xFF);
            aFrame[iIndex + 3] = (byte)(iAddress & 0xFF);
        }

        internal static ushort CalculateInverted16BitChecksum(byte[] aData)
        {
            return CalculateInverted16BitChecksum(aData, 0, aData.Length);
        }

        /// <summary>
        /// XOR of little-endian 16-bit words, inverted: 01 02 03 04 gives 0x0201 ^ 0x0403 = 0x0602,
        /// returned as 0xF9FD. An odd trailing byte is left out; the range is clipped to the array.
        /// </summary>
        internal static ushort CalculateInverted16BitChecksum(byte[] aData, int iStartIndex, int iLength)
        {
            ushort uiChecksum = 0;
            for (int i = iStartIndex; i <= Math.Min(iStartIndex + iLength, aData.Length) - 2; i += 2)
            {
                uiChecksum ^= BitConverter.ToUInt16(aData, i);
            }
            return (ushort)~uiChecksum;
        }

        /// <summary>XOR of every byte but the last (the checksum slot): the chip ID frame 00 0A 00 00 00 00 00 gives 0x0A.</summary>
        internal static byte CalculateXORChecksum(byte[] aData)
        {
            return CalculateXORChecksum(aData, 0, aData.Length - 1);
        }

        internal static byte CalculateXORChecksum(byte[] aData, int iStartIndex, int iLength)
        {
            byte bChecksum = 0;
            for (int i = iStartIndex; i <= iStartIndex + iLength - 1; i++)
            {
                bChecksum ^= aData[i];
            }
            return bChecksum;
        }

        /// <summary>A one-byte reply that is the acknowledge.</summary>
        private static bool CheckSuccessResponse(byte[] aDataReceived, ref byte[] aErrorCodeDataPacket)
        {
            if (aDataReceived != null && aDataReceived.Length == 1)
            {
                aErrorCodeDataPacket = new byte[] { aDataReceived[0] };
                return aDataReceived[0] == (byte)EnumErrorPacketCode.C_ACKNOWLEDGE;
            }
            return false;
        }

        /// <summary>A one-byte reply other than the acknowledge.</summary>
        private static bool CheckDataErrorMessage(byte[] aDataReceived, ref EnumErrorPacketCode oErrorPacketCode, ref byte[] aErrorCodeDataPacket)
        {
            if (aDataReceived != null && aDataReceived.Length == 1)
            {
                oErrorPacketCode = (EnumErrorPacketCode)aDataReceived[0];
                aErrorCodeDataPacket = new byte[] { aDataReceived[0] };
                return aDataReceived[0] != (byte)EnumErrorPacketCode.C_ACKNOWLEDGE;
            }
            return false;
        }

        /// <summary>A request and its reply (FastLIN adds no framing).</summary>
        internal int TransferEncapsulatedLINData(byte[] aDataToSend, int iDataBytesToSend, ref byte[] aDataToReceive, int iDataBytesToReceive, ref SPacketInfo oPacketInfo)
        {
            return TransferData(true, aDataToSend, iDataBytesToSend, ref aDataToReceive, iDataBytesToReceive, ref oPacketInfo);
        }

        /// <summary>
        /// Sends the frame and sorts the reply: a one-byte acknowledge or error reply ends at once,
        /// a data packet of the wrong length is tried again (TransferRetriesData times). Returns
        /// the bytes received, -1 wrong length, -2 no reply, -254 error reply, -5 more than 255
        /// bytes to send, 0 when nothing is to be received.
        /// </summary>
        internal int TransferData(bool bCapsulatedLINPacket, byte[] aDataToSend, int iDataBytesToSend, ref byte[] aDataToReceive, int iDataBytesToReceive, ref SPacketInfo oPacketInfo)
        {
            byte[] aPacketToSend = aDataToSend;
            byte[] aPacketToReceive;
            int iNumBytesSent = 0;
            int iNumBytesReceived;
            int iNumRxBytesReceived = 0;
            bool bTxFailure = false;
            bool bRxFailure = false;
            bool bByteRxFailure = false;
            byte[] aErrorCodeDataPacket = new byte[0];
            EnumErrorPacketCode oErrorEvent = 0;

            if (iDataBytesToSend < 0 || iDataBytesToSend > 0xFF)
            {
                return -5;
            }
            if (iDataBytesToReceive <= 0)
            {
                iNumBytesReceived = 0;
                aPacketToReceive = null;
            }
            else
            {
                iNumBytesReceived = iDataBytesToReceive;
                aPacketToReceive = new byte[iNumBytesReceived];
            }

            for (int i = 0; i <= this.iTransferRetriesData; i++)
            {
                iNumBytesSent = TransferRawPacket(aPacketToSend, aPacketToSend.Length, ref aPacketToReceive, iNumBytesReceived);
                if (iNumBytesReceived == 0) return 0;

                if (iNumBytesSent > 0)
                {
                    bByteRxFailure = false;
                    if (bCapsulatedLINPacket)
                    {
                        // the reply as received (it may be shorter or longer than asked for)
                        aDataToReceive = aPacketToReceive;
                        iNumRxBytesReceived = aDataToReceive.Length;
                    }
                    if (CheckSuccessResponse(aPacketToReceive, ref aErrorCodeDataPacket))
                    {
                        bTxFailure = false;
                        oPacketInfo.PacketType = EPacketType.SUCCESS_MESSAGE;
                        oPacketInfo.RawDataPacket = aPacketToReceive;
                        oPacketInfo.ErrorCodeDataPacket = aErrorCodeDataPacket;
                        oPacketInfo.DateTimeString = DateTime.Now.ToString();
                        break;
                    }
                    if (CheckDataErrorMessage(aPacketToReceive, ref oErrorEvent, ref aErrorCodeDataPacket))
                    {
                        bTxFailure = true;
                        oPacketInfo.PacketType = EPacketType.ERROR_MESSAGE;
                        oPacketInfo.ErrorCode = oErrorEvent;
                        oPacketInfo.ErrorCodeDataPacket = aErrorCodeDataPacket;
                        oPacketInfo.RawDataPacket = aPacketToReceive;
                        oPacketInfo.DateTimeString = DateTime.Now.ToString();
                        break;
                    }
                    bTxFailure = false;
                    oPacketInfo.PacketType = EPacketType.DATA_PACKET;
                    oPacketInfo.ErrorCodeDataPacket = new byte[0];
                    oPacketInfo.RawDataPacket = aPacketToReceive;
                    oPacketInfo.DateTimeString = DateTime.Now.ToString();
                    bByteRxFailure = iDataBytesToReceive != iNumRxBytesReceived;
                    if (!bByteRxFailure)
                    {
                        break;
                    }
                }
                else
                {
                    // no reply: not repeated here, the raw layer has already retried the frame
                    bRxFailure = true;
                    break;
                }
            }

            if (bByteRxFailure) return -1;
            if (bRxFailure) return -2;
            if (bTxFailure) return -254;
            return iNumBytesSent;
        }

        /// <summary>
        /// Writes the frame (buffers emptied before every attempt) and reads the reply, up to
        /// TransferRetriesRawPacket + 1 attempts. When the bytes are not all there in time, the
        /// bytes that are there are returned (a longer reply replaces the buffer). Returns the
        /// count of the last attempt, 0 for write-only transfers, -1 on an exception.
        /// </summary>
        internal int TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, ref byte[] aPacketToReceive, int iBytesToReceive)
        {
            int iBytesTransferred = 0;
            try
            {
                for (int i = 0; i <= this.iTransferRetriesRawPacket; i++)
                {
                    this.Serial.DiscardInBuffer();
                    this.Serial.DiscardOutBuffer();
                    this.Serial.Write(aPacketToSend, 0, iBytesToSend);
                    if (iBytesToReceive <= 0)
                    {
                        break;
                    }
                    if (WaitForBytesReceived(iBytesToReceive) >= 0)
                    {
                        iBytesTransferred = this.Serial.Read(out byte[] aRead, 0, iBytesToReceive);
                        if (aRead != null)
                        {
                            if (aPacketToReceive == null || aPacketToReceive.Length < iBytesToReceive)
                            {
                                aPacketToReceive = new byte[iBytesToReceive];
                            }
                            Array.Copy(aRead, 0, aPacketToReceive, 0, Math.Min(Math.Max(iBytesTransferred, 0), Math.Min(aRead.Length, aPacketToReceive.Length)));
                        }
                        if (iBytesTransferred == iBytesToReceive)
                        {
                            break;
                        }
                    }
                    else
                    {
                        System.Windows.Forms.Application.DoEvents();
                        int iBytesAlreadyReceived = this.Serial.BytesToRead;
                        if (iBytesAlreadyReceived > 0)
                        {
                            this.Serial.Read(out byte[] aFullPacketToReceive, 0, iBytesAlreadyReceived);
                            iBytesTransferred = iBytesAlreadyReceived;
                            if (iBytesAlreadyReceived >= iBytesToReceive)
                            {
                                aPacketToReceive = aFullPacketToReceive;
                                break;
                            }
                            else
                            {
                                aPacketToReceive = new byte[iBytesAlreadyReceived];
                                Array.Copy(aFullPacketToReceive, aPacketToReceive, iBytesAlreadyReceived);
                            }
                        }
                    }
                }
                return iBytesTransferred;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        #endregion
    }
}
