using System;
using System.Text;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base_Types.Device;
using GarroVik.Communication.CAN.DataTypes.Fault;
using GarroVik.Communication.UART.DataTypes.Parameter;
using GarroVik.Communication.UART.Parameter;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Parser;
using Xunit;

namespace GarroVik.Communication.Tests
{
    public class PortSelectionTests
    {
        // Communication.PortName picks the wrapper by the name's prefix ("LIN-LL" before "LIN").
        [Theory]
        [InlineData("COM3", "SerialPortWrapper")]
        [InlineData("LIN1", "BabyLINII_DirectMode_PortWrapper")]
        [InlineData("LIN-LL0", "LOGIClink_TunnelWrapper")]
        [InlineData("USB-LL0", "LOGIClink_PortWrapper")]
        [InlineData("DMS-PCIA1", "ChantalPortWrapper")]
        [InlineData("USNIFF2", "UsniffPortWrapper")]
        [InlineData("PIPE9", "DummyPortWrapper")]
        public void PortNamePrefixSelectsWrapper(string sPortName, string sWrapper)
        {
            Communication oComm = new Communication();
            oComm.PortName = sPortName;
            Assert.Equal(sWrapper, oComm.SerialPort.GetType().Name);
            Assert.Equal(sPortName, oComm.SerialPort.PortName);
        }
    }

    public class HexFileTests
    {
        private const string C_HEX =
            ":0400000001020304F2\n" +
            ":02000004080AE8\n" +
            ":00000001FF\n";

        [Fact]
        public void IntelHexDataLandsAtItsAddress()
        {
            IntelHexFileParser oParser = new IntelHexFileParser();
            Assert.Equal(ECommunicationError.OK, oParser.readHexData(C_HEX, true));
            Assert.Equal(0x0000, oParser.FlashData.FirstStartAddress);
            Assert.Equal(0x0003, oParser.FlashData.LastAddress);
            Assert.Equal(new byte[] { 1, 2, 3, 4, 0xFF }, new ArraySegment<byte>(oParser.FlashData.FlashImageData, 0, 5));
            Assert.Equal(4, oParser.FlashData.FlashImageSize);
        }

        [Fact]
        public void IntelHexRecordWithWrongChecksumIsRefused()
        {
            IntelHexFileParser oParser = new IntelHexFileParser();
            Assert.NotEqual(ECommunicationError.OK, oParser.readHexData(":0400000001020304F3\n:00000001FF\n", true));
        }
    }

    public class AppHeaderTests
    {
        private static byte[] Image(params byte[] aHeader)
        {
            byte[] aImage = new byte[0x400];
            for (int i = 0; i < aImage.Length; i++) aImage[i] = 0xFF;
            Array.Copy(aHeader, 0, aImage, 0x100, aHeader.Length);
            return aImage;
        }

        [Fact]
        public void MagicNumberGivesEndianAndRevision()
        {
            ETargetPlatformType eTarget = ETargetPlatformType.Unknown;
            // Little endian marker, revision 3: revision 3 comes only with the big endian marker.
            FlashAppHeaderInfoParser oParser = new FlashAppHeaderInfoParser(Image(0xBE, 0xBA, 0xFE, 0xCA, 0x03), 0);
            Assert.Equal(ECommunicationError.FLASHIMAGE_PARSING_ERROR, oParser.parseAppHeader(ref eTarget, 0x100));
            Assert.Equal(EAPPINFO_ID.Rev3, oParser.AppInfoID);
            // A revision the tool does not know gets the "not supported" header.
            oParser = new FlashAppHeaderInfoParser(Image(0xFE, 0xED, 0xFA, 0xCE, 0x09), 0);
            oParser.parseAppHeader(ref eTarget, 0x100);
            Assert.IsType<AppInfoHeaderNotSupported>(oParser.AppInfoHeader);
            // No marker at the address.
            oParser = new FlashAppHeaderInfoParser(Image(0x12, 0x34, 0x56, 0x78, 0x01), 0);
            Assert.NotEqual(ECommunicationError.OK, oParser.parseAppHeader(ref eTarget, 0x100));
        }
    }

    public class ChecksumTests
    {
        private static readonly byte[] Check = Encoding.ASCII.GetBytes("123456789");

        [Fact]
        public void Crc16CcittOfParameterImages()
        {
            Assert.Equal(0x29B1, ControlBoxXCP.CalculateCRC16CCITT1021(Check));
            Assert.Equal(0x29B1, ControlBoxXCP.CalculateCRC16CCITT1021(new System.Collections.Generic.List<byte[]> { Encoding.ASCII.GetBytes("1234"), Encoding.ASCII.GetBytes("56789") }));
            Assert.Equal(0x29B1, UnknownBootloader.CalculateChecksumCRC16CCITT(Check, 0, Check.Length, 0xFFFF));
            // the (image, length) form: only the first bytes count
            byte[] aImage = Encoding.ASCII.GetBytes("123456789XYZ");
            Assert.Equal(0x29B1, ControlBoxXCP.CalculateCRC16CCITT1021(aImage, 9));
        }

        [Fact]
        public void Crc32OfStorageFiles()
        {
            Assert.Equal(0xCBF43926u, CRCFunctions.CalculateCRC32(Check));
        }

        [Fact]
        public void UartFrameChecksumIsLowByteOfSum()
        {
            Assert.Equal(0x0F, ControlBoxXCP.CalculateCheckSum(new byte[] { 0xFF, 0x10, 0x77 }, 2));
        }
    }

    public class XcpPacketTests
    {
        [Fact]
        public void ErrorPacketGivesItsCode()
        {
            Assert.True(ControlBoxXCP.CheckDataErrorMessage(new byte[] { 0xFE, 0x25, 0x01 }, ControlBoxXCP.EXCPStyle.Serial, out ControlBoxXCP.EXCPErrorPacketCode eCode, out byte[] aData));
            Assert.Equal(ControlBoxXCP.EXCPErrorPacketCode.ERR_ACCESS_LOCKED, eCode);
            Assert.Equal(new byte[] { 0x01 }, aData);
            // On LIN the node address comes first.
            Assert.True(ControlBoxXCP.CheckDataErrorMessage(new byte[] { 0x05, 0xFE, 0x22 }, ControlBoxXCP.EXCPStyle.LIN, out eCode, out _));
            Assert.Equal(ControlBoxXCP.EXCPErrorPacketCode.ERR_OUT_OF_RANGE, eCode);
            Assert.False(ControlBoxXCP.CheckDataErrorMessage(new byte[] { 0xFF, 0x00 }, ControlBoxXCP.EXCPStyle.Serial, out _, out _));
            Assert.True(ControlBoxXCP.CheckSuccessMessage(new byte[] { 0xFF, 0x12, 0x34 }, ControlBoxXCP.EXCPStyle.Serial, out aData));
            Assert.Equal(new byte[] { 0x12, 0x34 }, aData);
        }
    }

    public class FaultTests
    {
        [Fact]
        public void VisibleFaultShowsItsDisplayCode()
        {
            SVisibleFaultLOGICDrive oFault = new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_CON, new System.Collections.Generic.List<SDiagFaultLOGICDrive>());
            Assert.Equal(" Con", oFault.ErrorCode);
            // A code the table does not name shows its number.
            Assert.Equal("4711", new SVisibleFaultLOGICDrive((EVisibleFaultsLOGICDrive)4711, null).ErrorCode);
        }
    }

    public class FactoryParameterTests
    {
        [Fact]
        public void FirmwareImageToPcParameters()
        {
            COMAPCTneo_FactoryFWImage_V100 oImage = new COMAPCTneo_FactoryFWImage_V100();
            oImage.SetBitField("ControlRegister", 0, 4, 1);
            oImage.SetBitField("ControlRegister", 4, 3, 5);
            COMAPCTneo_FactoryPCParameter_V100 oPc = (COMAPCTneo_FactoryPCParameter_V100)FactoryFWtoPCConverter<FactoryFwImage>.ToPcParameters(oImage);
            Assert.Equal(EDeviceMode.DUMMY, oPc.Mode);
            Assert.Equal(0.5, oPc.Voltage, 6);
        }

        [Fact]
        public void PcParametersToFirmwareImage()
        {
            COMAPCTneo_FactoryPCParameter_V100 oPc = new COMAPCTneo_FactoryPCParameter_V100 { Mode = EDeviceMode.DUMMY };
            COMAPCTneo_FactoryFWImage_V100 oImage = (COMAPCTneo_FactoryFWImage_V100)FactoryPCtoFWConverter<COMAPCTneo_FactoryPCParameter_V100>.ToFwImage(oPc);
            Assert.Equal(1, oImage.ModeBits);
            Assert.True(oImage.ValidMFTHeader);
        }
    }
}
