using System;
using System.IO;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool;
using GarroVik.FlashTool.Parser;
using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>
    /// The LOGIClink dongle's own firmware update: a .bin file read by LOGIClinkHexFileParser (through the
    /// LOGIClink API), flashed by clsFlasher on the USB-LL port (FlasherLOGIClink, LOGIClinkFlasher).
    /// </summary>
    public class LOGIClinkFlashTests
    {
        private static readonly string Firmware = Path.Combine(Path.GetDirectoryName(typeof(LOGIClinkFlashTests).Assembly.Location), "firmware");

        [Fact]
        public void DongleRunsTheFirmwareFlashedIntoIt()
        {
            var flasher = new clsFlasher(new LOGIClinkHexFileParser());
            Assert.Equal(ECommunicationError.OK, flasher.ReadFlashImageFile(Path.Combine(Firmware, "logiclink.bin")));
            var header = ((LOGIClinkHexFileParser)flasher.FlashImageParser).LOGIClinkAppHeader;
            Assert.Equal(new Version(1, 3, 2), header.AppVersion);
            Assert.Equal(7, header.Version);

            var comm = new Communication();
            Assert.False(comm.Open("USB-LL0").IsError);
            try
            {
                flasher.CBCommunicationObject = comm;
                Assert.Equal(ECommunicationError.OK, flasher.FlashFirmware());
                // the flash closes the API connection: connect again and ask the dongle what it runs
                var dongle = new GarroVik.Communication.Accessory.LOGIClink(comm.SerialPort);
                Assert.False(dongle.Connect().IsError);
                Assert.True(dongle.GetVersion(out Version version));
                Assert.Equal(new Version(1, 3, 2, 7), version);
            }
            finally
            {
                comm.Close();
            }
        }

        [Fact]
        public void FileWhoseCrcDoesNotFitIsRefused()
        {
            // one image byte changed, the file's CRC-32 kept
            var flasher = new clsFlasher(new LOGIClinkHexFileParser());
            Assert.Equal(ECommunicationError.FLASHIMAGE_READ_ERROR, flasher.ReadFlashImageFile(Path.Combine(Firmware, "logiclink_corrupt.bin")));
        }
    }
}
