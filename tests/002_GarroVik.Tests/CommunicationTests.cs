/*
 * Unit tests of the communication library, one class per area. The areas are port wrapper choice
 * by name, Intel hex and app header parsing, CRC and sum checksums, XCP packet checks, DAQ ODT
 * layout, PDP and fault data, settings files and factory parameter images. Device protocols are
 * driven through small port classes derived from DummyPortWrapper, which record what the library
 * writes and queue what it reads next, or through subclasses that override a transfer method. The
 * LOGIClink tests instead talk to an adapter over the LOGIClink API on USB. One of them reflashes
 * the adapter's core firmware and flashes 1.2 back afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base_Types.Device;
using GarroVik.Communication.CAN.DataTypes.Fault;
using GarroVik.Communication.LIN.ParameterImage;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.UART.DataTypes.Parameter;
using GarroVik.Communication.UART.Parameter;
using GarroVik.Communication.VirtualHandset.PDP.DataTypes;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Parser;
using Xunit;

namespace GarroVik.Communication.Tests
{
    /// <summary>
    /// Checks which port wrapper class Communication creates for a port name, and how port names
    /// are ordered.
    /// </summary>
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
            // The wrapper is compared by its type name only, so renaming a wrapper class breaks
            // this test.
            Assert.Equal(sWrapper, oComm.SerialPort.GetType().Name);
            // The wrapper keeps the whole name, prefix included, not just the number after it.
            Assert.Equal(sPortName, oComm.SerialPort.PortName);
        }

        [Fact]
        public void PortNamesSortTheSameWhicheverComesFirst()
        {
            var oComparer = new GarroVik.Communication.Wrapper.PortList.PortTypeComparer();
            // A name that extends another sorts after it in both argument orders. This keeps
            // Compare antisymmetric, so sorting the port list gives the same order whichever name
            // the sort meets first.
            Assert.True(oComparer.Compare("COM1A", "COM1") > 0);
            Assert.True(oComparer.Compare("COM1", "COM1A") < 0);
        }
    }

    /// <summary>
    /// Intel hex parsing into FlashData: addresses, fill bytes, size, reuse of one parser and
    /// refusal of a bad checksum.
    /// </summary>
    public class HexFileTests
    {
        /// <summary>
        /// The data record holds 01 02 03 04 at address 0, and its checksum F2 is the two's
        /// complement of 04+00+00+00+01+02+03+04 = 0x0E. The type 04 record sets upper address
        /// 0x080A, with checksum E8 from 0x18. No data follows it before the end-of-file record.
        /// </summary>
        private const string C_HEX =
            ":0400000001020304F2\n" +
            ":02000004080AE8\n" +
            ":00000001FF\n";

        [Fact]
        public void IntelHexDataLandsAtItsAddress()
        {
            IntelHexFileParser oParser = new IntelHexFileParser();
            Assert.Equal(ECommunicationError.OK, oParser.readHexData(C_HEX, true));
            // The extended address record carries no data, so the first and last addresses come
            // only from the four data bytes. LastAddress is inclusive: 0x0003, not 0x0004.
            Assert.Equal(0x0000, oParser.FlashData.FirstStartAddress);
            Assert.Equal(0x0003, oParser.FlashData.LastAddress);
            // The byte after the data is the 0xFF fill, and FlashImageSize counts the four written
            // bytes.
            Assert.Equal(new byte[] { 1, 2, 3, 4, 0xFF }, new ArraySegment<byte>(oParser.FlashData.FlashImageData, 0, 5));
            Assert.Equal(4, oParser.FlashData.FlashImageSize);
        }

        [Fact]
        public void SecondImageReadByTheSameParserHoldsOnlyItsOwnData()
        {
            IntelHexFileParser oParser = new IntelHexFileParser();
            Assert.Equal(ECommunicationError.OK, oParser.readHexData(C_HEX, true));
            // Record 05 06 at 0x0010, checksum E3 from 02+00+10+00+05+06 = 0x1D.
            Assert.Equal(ECommunicationError.OK, oParser.readHexData(":020010000506E3\n:00000001FF\n", true));
            Assert.Equal(0x0010, oParser.FlashData.FirstStartAddress);
            // Offsets 0 and 1 read 0xFF again. The parser starts the second image from a fresh
            // fill instead of keeping the 01 02 from the first read.
            Assert.Equal(new byte[] { 0xFF, 0xFF }, new ArraySegment<byte>(oParser.FlashData.FlashImageData, 0, 2));
        }

        [Fact]
        public void IntelHexRecordWithWrongChecksumIsRefused()
        {
            IntelHexFileParser oParser = new IntelHexFileParser();
            // The right checksum of this record is F2, so F3 must make the read fail.
            Assert.NotEqual(ECommunicationError.OK, oParser.readHexData(":0400000001020304F3\n:00000001FF\n", true));
        }
    }

    /// <summary>
    /// App header search and parsing in a flash image whose header starts with a four-byte marker
    /// and a revision byte.
    /// </summary>
    public class AppHeaderTests
    {
        /// <summary>
        /// Builds a 1 KiB image filled with 0xFF and copies the given header bytes to offset 0x100.
        /// </summary>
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
            // Revision 3 with this marker is refused, yet AppInfoID already reads Rev3. The
            // revision byte is therefore taken before the combination is checked.
            Assert.Equal(ECommunicationError.FLASHIMAGE_PARSING_ERROR, oParser.parseAppHeader(ref eTarget, 0x100));
            Assert.Equal(EAPPINFO_ID.Rev3, oParser.AppInfoID);
            // A revision the tool does not know gets the "not supported" header.
            oParser = new FlashAppHeaderInfoParser(Image(0xFE, 0xED, 0xFA, 0xCE, 0x09), 0);
            oParser.parseAppHeader(ref eTarget, 0x100);
            // The parse result is ignored here; only the header object chosen for revision 9
            // counts.
            Assert.IsType<AppInfoHeaderNotSupported>(oParser.AppInfoHeader);
            // No marker at the address.
            oParser = new FlashAppHeaderInfoParser(Image(0x12, 0x34, 0x56, 0x78, 0x01), 0);
            // With no marker at 0x100, any result but OK passes.
            Assert.NotEqual(ECommunicationError.OK, oParser.parseAppHeader(ref eTarget, 0x100));
        }

        [Fact]
        public void BigEndianRev3HeaderIsFoundWithItsModel()
        {
            // Big endian marker, revision 3, model STM32F103VC (0x0603), no products, versions at 0x200.
            byte[] aImage = Image(0xFE, 0xED, 0xFA, 0xCE, 0x03, 0x06, 0x03, 0x00, 0x00, 0x00, 0x02, 0x00);
            // The 256 bytes from 0x200, where the header points for its versions, are zeroed
            // instead of keeping the 0xFF fill.
            Array.Clear(aImage, 0x200, 0x100);
            ETargetPlatformType eTarget = ETargetPlatformType.Unknown;
            FlashAppHeaderInfoParser oParser = new FlashAppHeaderInfoParser(aImage, 0);
            // findAndParseAppHeader takes no address, so it has to locate the header at 0x100
            // itself. It hands back the model's platform through the ref argument.
            Assert.Equal(ECommunicationError.OK, oParser.findAndParseAppHeader(ref eTarget));
            Assert.Equal(ETargetPlatformType.STM32, eTarget);
        }
    }

    public class ChecksumTests
    {
        /// <summary>
        /// "123456789" is the usual CRC check input. 0x29B1 is the known CRC-16 result for
        /// polynomial 0x1021 with start value 0xFFFF, and 0xCBF43926 is the result of the common
        /// CRC-32.
        /// </summary>
        private static readonly byte[] Check = Encoding.ASCII.GetBytes("123456789");

        [Fact]
        public void Crc16CcittOfParameterImages()
        {
            Assert.Equal(0x29B1, ControlBoxXCP.CalculateCRC16CCITT1021(Check));
            // The list form carries the CRC on from chunk to chunk: "1234" then "56789" gives the
            // same value as the whole string.
            Assert.Equal(0x29B1, ControlBoxXCP.CalculateCRC16CCITT1021(new System.Collections.Generic.List<byte[]> { Encoding.ASCII.GetBytes("1234"), Encoding.ASCII.GetBytes("56789") }));
            // Here the start value 0xFFFF is passed in, and offset 0 with length 9 covers the
            // whole string.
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
            // Only the first two bytes are summed: 0xFF + 0x10 = 0x10F, low byte 0x0F. 0x77 lies
            // past the count.
            Assert.Equal(0x0F, ControlBoxXCP.CalculateCheckSum(new byte[] { 0xFF, 0x10, 0x77 }, 2));
        }
    }

    /// <summary>
    /// Recognition of XCP responses: 0xFE starts an error packet and 0xFF a positive one.
    /// </summary>
    public class XcpPacketTests
    {
        [Fact]
        public void ErrorPacketGivesItsCode()
        {
            // Serial style: 0xFE, then error code 0x25 (ERR_ACCESS_LOCKED). The bytes after the
            // code come back as aData.
            Assert.True(ControlBoxXCP.CheckDataErrorMessage(new byte[] { 0xFE, 0x25, 0x01 }, ControlBoxXCP.EXCPStyle.Serial, out ControlBoxXCP.EXCPErrorPacketCode eCode, out byte[] aData));
            Assert.Equal(ControlBoxXCP.EXCPErrorPacketCode.ERR_ACCESS_LOCKED, eCode);
            Assert.Equal(new byte[] { 0x01 }, aData);
            // On LIN the node address comes first.
            Assert.True(ControlBoxXCP.CheckDataErrorMessage(new byte[] { 0x05, 0xFE, 0x22 }, ControlBoxXCP.EXCPStyle.LIN, out eCode, out _));
            Assert.Equal(ControlBoxXCP.EXCPErrorPacketCode.ERR_OUT_OF_RANGE, eCode);
            // A positive response is not taken for an error packet.
            Assert.False(ControlBoxXCP.CheckDataErrorMessage(new byte[] { 0xFF, 0x00 }, ControlBoxXCP.EXCPStyle.Serial, out _, out _));
            // CheckSuccessMessage hands back the bytes after the 0xFF.
            Assert.True(ControlBoxXCP.CheckSuccessMessage(new byte[] { 0xFF, 0x12, 0x34 }, ControlBoxXCP.EXCPStyle.Serial, out aData));
            Assert.Equal(new byte[] { 0x12, 0x34 }, aData);
        }
    }

    /// <summary>
    /// ODT layout that XCPDAQ computes for DAQ measurements.
    /// </summary>
    public class DaqLayoutTests
    {
        // a measurement of iSize bytes at iAddress in a time interval, its own parameter
        private class Measurement : DAQ.XCP.IXCPDAQMeasurement, DAQ.XCP.IXCPDAQParameter
        {
            /// <summary>
            /// Only interval, address and byte count feed the layout; the other members are fixed
            /// or left at their defaults.
            /// </summary>
            public Measurement(DAQ.XCP.EDAQTimeInterval eInterval, int iAddress, int iSize) { DAQTimeInterval = eInterval; Address = iAddress; UsedBytes = iSize; }
            public DAQ.XCP.IXCPDAQParameter IXCPDAQParameter => this;
            /// <summary>
            /// Layout positions start at -1, so a position the parsing does not set keeps that
            /// value.
            /// </summary>
            public int DAQListIndex { get; set; } = -1;
            public int ODTListNumber { get; set; } = -1;
            public int ODTEntryNumber { get; set; } = -1;
            public int ODTEntryByteIndex { get; set; } = -1;
            /// <summary>
            /// The entry byte count is the measurement's own size, whatever granularity is asked
            /// for.
            /// </summary>
            public int GetODTEntryByteCount(int iGranularityODTEntrySize_DAQ) => UsedBytes;
            public bool IsInternal { get; set; }
            public string ParameterName { get; set; }
            public string ShortName { get; set; }
            public string AxisName { get; set; }
            public string UnitString => "";
            public DAQ.XCP.EDAQTimeInterval DAQTimeInterval { get; set; }
            public int BaseAddress => Address;
            public int AddressOffset => 0;
            public int Address { get; }
            public bool Signed => false;
            public int BitCount { get; set; }
            public int UsedBytes { get; }
            public string BitMask { get; set; } = "FF";
            public int BitOffset => 0;
            public decimal Calculate(ulong u64Value) => u64Value;
            public decimal Calculate(long lngValue) => lngValue;
            public bool IsIDData => false;
            public int IDDataID { get; set; }
        }

        // the layout of the debug set-up: ODTs of 17 bytes, the first one of a list with a 2-byte time stamp
        private static Measurement[] Layout(params Measurement[] aMeasurements)
        {
            // The dictionary holds the Measurement objects themselves, so the positions the
            // parsing writes are read back through the returned array. The keys M0, M1 … only keep
            // the entries apart.
            DAQ.XCP.XCPDAQ oDaq = new DAQ.XCP.XCPDAQ();
            var dMeasurements = new System.Collections.Generic.Dictionary<string, DAQ.XCP.IXCPDAQMeasurement>();
            for (int i = 0; i < aMeasurements.Length; i++) dMeasurements.Add("M" + i, aMeasurements[i]);
            oDaq.DriveTestMeasurementDAQ = dMeasurements;
            oDaq.DoTestParsingDAQODTParameter();
            return aMeasurements;
        }

        [Fact]
        public void AdjacentValuesMergeOnlyWhileTheyFit()
        {
            // five adjacent 4-byte values: 16 bytes in one entry, the fifth in its own
            Measurement[] aM = Layout(new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x100, 4), new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x104, 4),
                new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x108, 4), new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x10C, 4), new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x110, 4));
            // With the sizes in the layout comment, the merged 16 bytes exceed the 15 bytes left
            // beside the time stamp in ODT 0. They go to ODT 1 (17 bytes), while the fifth value
            // fits in ODT 0.
            Assert.Equal(new[] { 1, 1, 1, 1, 0 }, Array.ConvertAll(aM, m => m.ODTListNumber));
        }

        [Fact]
        public void AbsoluteOdtNumbersFollowThePreviousList()
        {
            // five separate 4-byte values fill ODTs 0 and 1 of the first list; the second list starts at ODT 2
            Measurement[] aM = Layout(new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x100, 4), new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x108, 4),
                new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x110, 4), new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x118, 4), new Measurement(DAQ.XCP.EDAQTimeInterval.SHORTTASK, 0x120, 4),
                new Measurement(DAQ.XCP.EDAQTimeInterval.MAINTASK, 0x200, 4));
            // ODT 0 takes three values (12 of its 15 free bytes) and ODT 1 the other two. The
            // MAINTASK value opens the next list, and its ODT is counted on from the previous list
            // as 2 instead of starting again at 0.
            Assert.Equal(new[] { 0, 0, 0, 1, 1, 2 }, Array.ConvertAll(aM, m => m.ODTListNumber));
        }
    }

    /// <summary>
    /// Decoding of a PDP display height package.
    /// </summary>
    public class PdpPacketTests
    {
        [Fact]
        public void DisplayHeightKeepsItsPositionFlag()
        {
            // Bytes 1 and 2 hold the height, high byte first: 0x01F4 = 500. Byte 4 holds the
            // position flag.
            DisplayHeight oHeight = new DisplayHeight(new byte[] { 0x60, 0x01, 0xF4, 50, 0x11, 0x00 });
            Assert.Equal(500, oHeight.Height);
            Assert.Equal(EPositionRepresents.AbitraryHeight, oHeight.PositionRepresents);
            // The raw package keeps byte 4 as received.
            Assert.Equal(0x11, oHeight.RawPackage[4]);
        }
    }

    /// <summary>
    /// Display codes of visible LOGICdrive faults.
    /// </summary>
    public class FaultTests
    {
        [Fact]
        public void VisibleFaultShowsItsDisplayCode()
        {
            SVisibleFaultLOGICDrive oFault = new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_CON, new System.Collections.Generic.List<SDiagFaultLOGICDrive>());
            // The display code keeps its leading space.
            Assert.Equal(" Con", oFault.ErrorCode);
            // A code the table does not name shows its number.
            Assert.Equal("4711", new SVisibleFaultLOGICDrive((EVisibleFaultsLOGICDrive)4711, null).ErrorCode);
        }
    }

    /// <summary>
    /// Reading a setting from a config file that has only the userSettings group.
    /// </summary>
    public class SettingsTests
    {
        [Fact]
        public void BothGroupsReadUserSettingsWithoutApplicationGroup()
        {
            // a user config holds only the userSettings group
            string sFile = System.IO.Path.GetTempFileName();
            // Assembly-qualified suffix for the section declarations, so the configuration system
            // can resolve the section types.
            const string sType = ", System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089";
            System.IO.File.WriteAllText(sFile, "<?xml version=\"1.0\" encoding=\"utf-8\"?><configuration><configSections>"
                + "<sectionGroup name=\"userSettings\" type=\"System.Configuration.UserSettingsGroup" + sType + "\">"
                + "<section name=\"GarroVik.Communication.Properties.Settings\" type=\"System.Configuration.ClientSettingsSection" + sType + "\" />"
                + "</sectionGroup></configSections><userSettings><GarroVik.Communication.Properties.Settings>"
                + "<setting name=\"Port_Net_Address\" serializeAs=\"String\"><value>127.0.0.1:2048</value></setting>"
                + "</GarroVik.Communication.Properties.Settings></userSettings></configuration>");
            try
            {
                // Both asks for both groups. The missing applicationSettings group must not stop
                // the userSettings value from being found, and the empty default must not be
                // returned.
                Assert.Equal("127.0.0.1:2048", Utilities.clsSettings.getConfigString(sFile, Properties.Settings.Default, Utilities.clsSettings.ESettingsSectionGroup.Both, "Port_Net_Address", ""));
            }
            finally
            {
                // The temporary config file is removed whether the assertion passes or not.
                System.IO.File.Delete(sFile);
            }
        }
    }

    /// <summary>
    /// Factory parameters: conversion between firmware bit fields and PC values, image headers, and
    /// the DMS image build and parse.
    /// </summary>
    public class FactoryParameterTests
    {
        [Fact]
        public void FirmwareImageToPcParameters()
        {
            COMAPCTneo_FactoryFWImage_V100 oImage = new COMAPCTneo_FactoryFWImage_V100();
            // Bits 0-3 of ControlRegister get 1, and bits 4-6 get 5.
            oImage.SetBitField("ControlRegister", 0, 4, 1);
            oImage.SetBitField("ControlRegister", 4, 3, 5);
            COMAPCTneo_FactoryPCParameter_V100 oPc = (COMAPCTneo_FactoryPCParameter_V100)FactoryFWtoPCConverter<FactoryFwImage>.ToPcParameters(oImage);
            // Mode value 1 is DUMMY. The field value 5 comes out as a voltage of 0.5, compared to
            // six decimals.
            Assert.Equal(EDeviceMode.DUMMY, oPc.Mode);
            Assert.Equal(0.5, oPc.Voltage, 6);
        }

        [Fact]
        public void PcParametersToFirmwareImage()
        {
            COMAPCTneo_FactoryPCParameter_V100 oPc = new COMAPCTneo_FactoryPCParameter_V100 { Mode = EDeviceMode.DUMMY };
            COMAPCTneo_FactoryFWImage_V100 oImage = (COMAPCTneo_FactoryFWImage_V100)FactoryPCtoFWConverter<COMAPCTneo_FactoryPCParameter_V100>.ToFwImage(oPc);
            // The converter writes DUMMY back as mode bits 1 and also sets up a valid header.
            Assert.Equal(1, oImage.ModeBits);
            Assert.True(oImage.ValidMFTHeader);
        }

        [Fact]
        public void ImageWithAnotherMagicWordHasNoValidHeader()
        {
            // 256 zero bytes lack the header's magic word, so the header is reported invalid.
            Assert.False(new COMAPCTneo_FactoryFWImage_V100(new byte[256]).ValidMFTHeader);
        }

        [Fact]
        public void VersionHeaderLeavesPayloadEmpty()
        {
            FactoryFwImage oImage = new FactoryFwImage(EFactoryImageStructure.VERSION_CRC, EDevice.Unknown, new Version(1, 2, 3));
            // Major and minor land in raw bytes 0 and 1, and the payload's first byte stays 0.
            Assert.Equal(new byte[] { 1, 2, 0 }, new[] { oImage.RawData[0], oImage.RawData[1], oImage.PayloadData[0] });
        }

        /// <summary>
        /// Builds a DMS image of the given layout from the default of each parameter that is
        /// neither a firmware-only parameter nor complex. Build's result is asserted, so a failed
        /// build stops the calling test here.
        /// </summary>
        private static byte[] BuildDefaultDmsImage(Version oVersion)
        {
            FactoryParameterDMS oDms = new FactoryParameterDMS();
            Dictionary<int, decimal> dictPc = new Dictionary<int, decimal>();
            foreach (SParameterDefinition oDef in oDms.ParameterSetDefinitionsDict[oVersion].Values)
                if (oDef.ParamClassificationEn != EParameterClassification.FW_PARAMETER && oDef.ParameterTypeEn != EFWParameterType.COMPLEX)
                    dictPc[oDef.ParameterID] = oDef.DefaultValue;
            Assert.True(oDms.Build(oVersion, out byte[] aImage, dictPc, out _));
            return aImage;
        }

        [Fact]
        public void DmsImageParsesBackToTheValuesItWasBuiltFrom()
        {
            Version oVersion = new Version(1, 5, 0);
            byte[] aImage = BuildDefaultDmsImage(oVersion);
            // Parsing and then building again must reproduce the image byte for byte.
            Assert.True(new FactoryParameterDMS().Parse(oVersion, aImage, out _, out Dictionary<int, decimal> dictParsed));
            Assert.True(new FactoryParameterDMS().Build(oVersion, out byte[] aRebuilt, dictParsed, out _));
            Assert.Equal(aImage, aRebuilt);
        }

        [Fact]
        public void DmsImageCutShortIsRefused()
        {
            Version oVersion = new Version(1, 5, 0);
            byte[] aImage = BuildDefaultDmsImage(oVersion);
            // the header and its CRC are whole, the overall CRC at the end is cut off
            byte[] aShort = new byte[200];
            Array.Copy(aImage, aShort, aShort.Length);
            Assert.False(new FactoryParameterDMS().Parse(oVersion, aShort, out _, out _));
        }

        [Fact]
        public void ThreadedConversionFromAnUnknownVersionFails()
        {
            FactoryParameterDMS oDms = new FactoryParameterDMS { UseThreading = true };
            // Version 9.9.9 has no definition, so the threaded conversion fails and reports
            // exactly one error.
            Assert.False(oDms.ConvertParameterImage(new Version(9, 9, 9), new Dictionary<int, decimal>(), new Version(1, 5, 0), out _, out _, out List<string> lstErrors));
            Assert.Single(lstErrors);
        }
    }

    /// <summary>Parameter download to a PDP unit on LIN, against a scripted unit.</summary>
    public class PdpDownloadTests
    {
        /// <summary>A LIN port whose unit acknowledges every command and the address, and keeps the data frames' payload.</summary>
        private sealed class PdpUnitPort : DummyPortWrapper, IPortWrapper
        {
            /// <summary>
            /// Payload bytes of the data frames, in the order they were written.
            /// </summary>
            public readonly List<byte> Data = new List<byte>();
            /// <summary>
            /// The 11 bytes the unit's CRC is taken over: six from the E1 frame, then the E2
            /// command byte and four bytes of the E2 frame.
            /// </summary>
            private readonly byte[] aCrcData = new byte[11];
            /// <summary>
            /// The command byte of the last frame written decides the next answer, and bCrc goes
            /// back in every answer except the one to EE.
            /// </summary>
            private byte bCommand, bCrc;

            public override EPortType PortType => EPortType.BABYLIN_II_DIRECTMODE_WRAPPER;

            /// <summary>
            /// Declared public with new, and the class lists IPortWrapper again, so calls through
            /// the interface reach this method instead of the base one.
            /// </summary>
            public new int Write(byte[] address, byte[] buffer, int offset, int count)
            {
                // the PDP package follows the two leading LIN bytes
                bCommand = buffer[2];
                // E1: six bytes from the command byte on start the CRC data.
                if (bCommand == 0xE1) Array.Copy(buffer, 2, aCrcData, 0, 6);
                if (bCommand == 0xE2)
                {
                    aCrcData[6] = buffer[2];
                    Array.Copy(buffer, 4, aCrcData, 7, 4);
                    // The CRC comes by reflection from the private static CRC6_CDMA2000_A of
                    // UnknownPDPControlUnit over 88 bits, the whole 11 bytes. The answer thus
                    // holds the library's own value.
                    bCrc = (byte)typeof(UnknownPDPControlUnit).GetMethod("CRC6_CDMA2000_A", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { aCrcData, 88 });
                }
                // E4 data frames: the four bytes from offset 4 are kept as payload.
                if (bCommand == 0xE4) Data.AddRange(new ArraySegment<byte>(buffer, 4, 4));
                // Every write reports all its bytes as sent.
                return count;
            }

            public new int Read(byte[] address, out byte[] buffer, int offset, int count)
            {
                // a command is answered with its acknowledge, the address and the data with a read/write response OK
                buffer = bCommand == 0xEE ? new byte[] { 0, 0, 0xEF, 0xFF, 0, 0, 0, 0 } : new byte[] { 0, 0, 0xE5, bCrc, 0, 0, 0, 0 };
                return buffer.Length;
            }
        }

        [Fact]
        public void WholeParameterImageReachesTheUnit()
        {
            // 254 bytes: 63 full packets and a last one of two bytes
            byte[] aImage = new byte[UnknownPDPControlUnit.C_OVERALL_PARAMETER_IMAGE_SIZE];
            // Values 1, 2, 3 … so a byte that is missing or out of order changes the compared
            // list.
            for (int i = 0; i < aImage.Length; i++) aImage[i] = (byte)(i + 1);
            PdpUnitPort oPort = new PdpUnitPort();
            Assert.False(new UnknownPDPAccessoryDevice(oPort).Write(aImage, 0, aImage.Length).IsError);
            // The port keeps four bytes of every frame, so the 64 frames give 256 bytes. Only the
            // first 254 are compared with the image.
            Assert.Equal(64 * 4, oPort.Data.Count);
            Assert.Equal(aImage, oPort.Data.GetRange(0, aImage.Length));
        }
    }

    /// <summary>
    /// Bootloader entry of the HSCOV handset against a scripted port.
    /// </summary>
    public class HandsetTests
    {
        /// <summary>A port that answers each write with the next scripted reply.</summary>
        private sealed class ScriptedPort : DummyPortWrapper, IPortWrapper
        {
            /// <summary>
            /// Bytes waiting to be read; only Write fills this queue.
            /// </summary>
            private readonly Queue<byte> oRx = new Queue<byte>();
            /// <summary>
            /// One reply per write, taken in order. A write with no reply left queues nothing.
            /// </summary>
            public readonly Queue<byte[]> Replies = new Queue<byte[]>();

            public new bool IsOpen => true;
            public new int BytesToRead => this.oRx.Count;
            public new void DiscardInBuffer() => this.oRx.Clear();

            /// <summary>
            /// Each write, whatever it holds, releases the next reply into the receive queue.
            /// </summary>
            public new void Write(byte[] buffer, int offset, int count)
            {
                if (this.Replies.Count > 0)
                    foreach (byte b in this.Replies.Dequeue()) this.oRx.Enqueue(b);
            }

            /// <summary>
            /// Copies at most count waiting bytes and returns how many it copied, so a short or
            /// empty read can occur.
            /// </summary>
            public new int Read(out byte[] buffer, int offset, int count)
            {
                buffer = new byte[count];
                int n = 0;
                while (n < count && this.oRx.Count > 0) buffer[n++] = this.oRx.Dequeue();
                return n;
            }
        }

        [Fact]
        public void HscovEntersItsBootloaderOnTheGenericAnswer()
        {
            ScriptedPort oPort = new ScriptedPort();
            // 93 07 01 and its XOR checksum
            oPort.Replies.Enqueue(new byte[] { 0x93, 0x07, 0x01, 0x95 });
            Assert.False(new HSCOV(oPort).EnterBootloader().IsError);
        }
    }

    /// <summary>
    /// EEPROM writes of a CBX control box.
    /// </summary>
    public class LegacyBoxTests
    {
        /// <summary>A CBX box's EEPROM port: every byte write [address][data] is answered 0xFF 0xFF.</summary>
        private sealed class CbxEepromPort : DummyPortWrapper, IPortWrapper
        {
            private readonly Queue<byte> oRx = new Queue<byte>();
            /// <summary>
            /// The first byte of each write, in the order written.
            /// </summary>
            public readonly List<int> Addresses = new List<int>();

            public new bool IsOpen => true;
            public new int BytesToRead => this.oRx.Count;
            public new void DiscardInBuffer() => this.oRx.Clear();

            public new void Write(byte[] buffer, int offset, int count)
            {
                // Only the address byte is kept, and each write queues the two-byte 0xFF 0xFF
                // answer.
                this.Addresses.Add(buffer[offset]);
                this.oRx.Enqueue(0xFF);
                this.oRx.Enqueue(0xFF);
            }

            public new int Read(out byte[] buffer, int offset, int count)
            {
                buffer = new byte[count];
                int n = 0;
                while (n < count && this.oRx.Count > 0) buffer[n++] = this.oRx.Dequeue();
                return n;
            }
        }

        [Fact]
        public void CbxWriteStopsAtTheByteCount()
        {
            CbxEepromPort oPort = new CbxEepromPort();
            // Four data bytes are given, but the count is 2, starting at address 0x10.
            SCommunicationError oError = new Legacy.UnknownCBXXControlbox(oPort).Write(new byte[] { 1, 2, 3, 4 }, 0x10, 2);
            Assert.False(oError.IsError);
            // Only 0x10 and 0x11 are written: one write per byte, at consecutive addresses.
            Assert.Equal(new[] { 0x10, 0x11 }, oPort.Addresses);
        }
    }

    /// <summary>
    /// Which pages LDBootloader.WritePages sends.
    /// </summary>
    public class LDBootloaderPageTests
    {
        /// <summary>An LD bootloader that records the offset of each page written and acknowledges it.</summary>
        private sealed class RecordingLDBootloader : LDBootloader
        {
            public readonly List<int> Pages = new List<int>();

            public RecordingLDBootloader() : base(new DummyPortWrapper()) { }

            internal override SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataOffsetToSend, int iDataPageSizeOrDataBytesToSend, int iDataPageNumToSend, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive)
            {
                // Records the offset into the image, not a page number.
                this.Pages.Add(iDataOffsetToSend);
                // The reply is a copy of the write page command with OK. The copy keeps the shared
                // command array from being handed out.
                aDataToReceive = (byte[])CMD_BOOTLOADER_WRITE_PAGE.Clone();
                return new SCommunicationError(ECommunicationError.OK, aDataToReceive.Length);
            }
        }

        [Fact]
        public void LengthZeroFromAnUnalignedStartWritesUpToTheLastPage()
        {
            // four 256-byte pages, data from offset 300 on: pages 256, 512 and 768 hold data
            byte[] aImage = new byte[1024];
            // Bytes before 300 are 0xFF, the rest 0x11.
            for (int i = 0; i < aImage.Length; i++) aImage[i] = (byte)(i < 300 ? 0xFF : 0x11);
            RecordingLDBootloader oLD = new RecordingLDBootloader();
            // Start offset 300 and length 0. With length 0 the writing runs on to the end of the
            // image.
            Assert.False(oLD.WritePages(aImage, EEndian.LittleEndian, 256, 0x10000, 0, 0x10000, 0, new List<Base.BL.DataTypes.SFlashDataRange>(), 300, 0).IsError);
            // Page 0 ends before offset 300 and is skipped. Page 256 is written although it starts
            // before 300, because it holds bytes from 300 on.
            Assert.Equal(new[] { 256, 512, 768 }, oLD.Pages);
        }
    }

    /// <summary>
    /// LOGIClink adapter scan and uptime; these tests need the adapter on USB.
    /// </summary>
    public class LogiclinkScanTests
    {
        /// <summary>A core firmware file of the LOGIClink stand-in: 12-byte header, no image, CRC-32.</summary>
        private static string CoreFirmwareFile(byte bMajor, byte bMinor)
        {
            // Major at byte 1, minor at byte 2; the rest of the header is fixed.
            byte[] aHeader = { 0, bMajor, bMinor, 0, 0, 1, 1, 0, 0, 0, 0, 0 };
            string sFile = System.IO.Path.GetTempFileName();
            // The CRC-32 of the 12 header bytes follows them, in the byte order BitConverter gives
            // on this machine.
            System.IO.File.WriteAllBytes(sFile, aHeader.Concat(BitConverter.GetBytes(Base_Types.Device.CRCFunctions.CalculateCRC32(aHeader))).ToArray());
            return sFile;
        }

        private static void FlashCore(byte bMajor, byte bMinor)
        {
            var oApi = Wrapper.LogicLink.LOGIClinkAPI.GetInstance;
            // Connects over USB to the dongle's address, and the test fails at once if that does
            // not work.
            Assert.Equal(LOGIClinkAPINet.ll_status_t.ll_status_ok, oApi.Connect(LOGIClinkAPINet.ll_intf.ll_intf_flag_usb, LOGIClinkAPINet.LOGIClink.DongleAddress));
            try
            {
                Assert.Equal(LOGIClinkAPINet.ll_status_t.ll_status_ok, oApi.UpdateFirmware(CoreFirmwareFile(bMajor, bMinor)));
            }
            finally
            {
                // Disconnects even when the update fails, so the next connect can succeed.
                oApi.Disconnect();
            }
        }

        [Fact]
        public void AdapterWithFirmwareTwoZeroIsListedAsLinTunnel()
        {
            // 2.0 is above the lowest firmware 1.2 the tunnel takes
            FlashCore(2, 0);
            try
            {
                // Once the firmware is 2.0, the displayable LIN port list names the adapter
                // LIN-LL0.
                Assert.Contains("LIN-LL0", Wrapper.LIN.LOGIClink_TunnelWrapper.GetLOGIClinkLINPortsDisplayable());
            }
            finally
            {
                // Flashes 1.2 back whatever the outcome, so later tests see the adapter as before.
                FlashCore(1, 2);
            }
        }

        [Fact]
        public void UptimeReachesTheCaller()
        {
            var oApi = Wrapper.LogicLink.LOGIClinkAPI.GetInstance;
            Assert.Equal(LOGIClinkAPINet.ll_status_t.ll_status_ok, oApi.Connect(LOGIClinkAPINet.ll_intf.ll_intf_flag_usb, LOGIClinkAPINet.LOGIClink.DongleAddress));
            try
            {
                // Waits 1.1 s after connecting before asking, so an uptime of at least 1 is
                // expected.
                System.Threading.Thread.Sleep(1100);
                Assert.Equal(LOGIClinkAPINet.ll_status_t.ll_status_ok, oApi.GetUptime(out uint uUptime));
                Assert.True(uUptime >= 1);
            }
            finally
            {
                oApi.Disconnect();
            }
        }
    }

    /// <summary>
    /// Timeouts of the MISADEX bootloader on a LIN port through a LOGIClink tunnel.
    /// </summary>
    public class MisadexLinTimeoutTests
    {
        private sealed class RecalcBootloader : LIN.BL.UnknownMISADEXBootloaderOnLIN
        {
            public RecalcBootloader(Wrapper.LIN.ISharedPortWrapperLIN oPort) : base(oPort, 0) { }
            /// <summary>
            /// Exposes the protected timeout recalculation with fixed arguments.
            /// </summary>
            public void Recalc(bool bLastRunWasRead) => RecalcTimeoutForTranferData(8, bLastRunWasRead, 10);
        }

        [Fact]
        public void PortSetUpAgainAfterAReadRunKeepsTheTimeoutsApplied()
        {
            Communication oComm = new Communication();
            oComm.PortName = "LIN-LL0";
            // The bootloader shares the Communication's tunnel wrapper, so its timeout changes
            // show on oComm.SerialPort.
            RecalcBootloader oBL = new RecalcBootloader((Wrapper.LIN.ISharedPortWrapperLIN)oComm.SerialPort);
            oBL.Recalc(true);
            int iRead = oComm.SerialPort.ReadTimeout, iWrite = oComm.SerialPort.WriteTimeout;
            // After a read run, the read timeout is set above the write timeout.
            Assert.True(iRead > iWrite);
            // Setting the interface up again must keep the timeouts the recalculation applied.
            oBL.InitSerialInterface();
            Assert.Equal(iRead, oComm.SerialPort.ReadTimeout);
            Assert.Equal(iWrite, oComm.SerialPort.WriteTimeout);
        }
    }

    public class CanTransferTests
    {
        /// <summary>A CAN box (send address 01 02, receive address 03 04) whose replies carry a wrong checksum.</summary>
        private sealed class BadChecksumCanBox : CAN.Base.UnknownXCPOnCANControlbox
        {
            /// <summary>
            /// The byte array gives send address 01 02 and receive address 03 04.
            /// </summary>
            public BadChecksumCanBox() : base(new DummyPortWrapper(), new byte[] { 1, 2, 3, 4 }) { }

            internal override SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
            {
                // A reply from receive address 03 04; its last byte is filled in next.
                aPacketToReceive = new byte[] { 0x42, 3, 4, 3, 0xAA, 0xBB, 0xCC, 0x00 };
                // One more than the low byte of the sum of the first seven bytes, so the checksum
                // never matches.
                aPacketToReceive[7] = (byte)(CalculateCheckSum(aPacketToReceive, 7) + 1);
                return new SCommunicationError(ECommunicationError.OK, aPacketToReceive.Length);
            }
        }

        [Fact]
        public void ReplyWithAWrongChecksumIsAnError()
        {
            SCommunicationError oError = new BadChecksumCanBox().TransferData(new byte[] { 0x01 }, 1, out byte[] aData, 3, 0);
            // TransferData checks the reply checksum and turns the mismatch into an error,
            // although the raw transfer returned OK.
            Assert.True(oError.IsError);
        }
    }

    public class TestDeviceTests
    {
        [Fact]
        public void ConnectModeKeepsTheChosenMode()
        {
            var oDevice = new UART.TestDevice.TestDevice("COM3");
            oDevice.ConnectMode = UART.TestDevice.TestDevice.EConnectModeTT.AutoDisconnectOnTimeout;
            // The setter keeps the mode it is given.
            Assert.Equal(UART.TestDevice.TestDevice.EConnectModeTT.AutoDisconnectOnTimeout, oDevice.ConnectMode);
        }

        [Fact]
        public void ProductInfoWriteWithoutAManualConnectConnectsFirst()
        {
            var oDevice = new UART.TestDevice.TestDevice("COM99") { ConnectRetries = 0 };
            // Without a manual connect, the write first connects on its own. On COM99 with no
            // retries that connect fails, and the error is DIRECT_CONNECT_ERROR, not one from the
            // write itself.
            Assert.Equal(ECommunicationError.DIRECT_CONNECT_ERROR, oDevice.WriteInternalProductInfo("0123456789ABCDEF").ErrorCode);
        }
    }

    public class ProductTableTests
    {
        [Fact]
        public void SingleHallAndHomeCareBoxesGetTheirOwnProductInfo()
        {
            Dictionary<EDevice, SProduct> dicProducts = ControlBox.GetSupportedProducts();
            // The single hall variant belongs to the SGA V2 box, not the plain V2 one.
            Assert.Contains(EInternalProductVariant.COMPACT_SINGLE_HALL, dicProducts[EDevice.SMARTneoSgaV2].ProductVariants);
            Assert.DoesNotContain(EInternalProductVariant.COMPACT_SINGLE_HALL, dicProducts[EDevice.SMARTneoV2].ProductVariants);
            // VICI_ABF is listed under home care.
            Assert.Equal(EProductLine.HOME_CARE, dicProducts[EDevice.VICI_ABF].ProductLine);
        }
    }
}
