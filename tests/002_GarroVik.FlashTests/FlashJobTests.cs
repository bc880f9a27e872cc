using System.IO;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool;
using GarroVik.FlashTool.Parser;
using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>The flash job as the programs run it (clsFlasher and the flasher of the port type).</summary>
    public class FlashJobTests
    {
        private static readonly string Firmware = Path.Combine(Path.GetDirectoryName(typeof(FlashJobTests).Assembly.Location), "firmware");

        [Fact]
        public void CypressImageWithoutAppHeaderGoesThroughTheComFlasher()
        {
            // a .cyacd file carries no app header: the COM flasher takes that as "no header" and
            // looks for the device, which a port that is not open does not have
            var flasher = new clsFlasher(new CypressParser());
            Assert.Equal(ECommunicationError.OK, flasher.ReadFlashImageFile(Path.Combine(Firmware, "app.cyacd"), true));
            var comm = new Communication { PortName = "COM99" };
            flasher.CBCommunicationObject = comm;
            Assert.Equal(ECommunicationError.UNKNOWN_DEVICE_TYPE, flasher.FlashFirmware());
        }

        [Fact]
        public void RunningBoxIsSwitchedToItsBootloaderAndFlashed()
        {
            // the box answers XCP until the flasher unlocks programming and sends PROGRAM_START
            var (code, output) = LdBootloaderOnUartTests.FlashOn("COM8", "firmware/app.hex", "running");
            Assert.Contains("bootloader: LDBootloader, version 1.4.0", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, pages programmed 5", output);
            Assert.Equal(0, code);
        }
    }
}

namespace GarroVik.Communication.FlashTests
{
    /// <summary>
    /// The LD bootloader on LIN: the BabyLIN adapter switched to UART mode, the bootloader found by
    /// Communication's detection (FlasherLIN hands no LD bootloader on) and flashed by the LD flasher;
    /// the image's app header names an STM8, whose header page lies above the LIN page base 0x8400.
    /// </summary>
    public class LdBootloaderOnLinTests
    {
        [Fact]
        public void ImageWithAppHeaderIsFlashedOverLin()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("LIN1", "firmware/app_lin.hex");
            Assert.Contains("bootloader: LDBootloaderOnLIN, version 1.4.0", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, pages programmed 9, checksum errors 0", output);
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("flash CRC " + image, output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void PageWithWrongCrcIsAnsweredWithTheLinErrorByte()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("LIN1", "firmware/app_lin.hex", "noise");
            Assert.Contains("flash: REPLY_UNEXPECTED", output);
            Assert.Contains("device: in its bootloader, pages programmed 0, checksum errors 1", output);
            Assert.Equal(2, code);
        }

        [Fact]
        public void SilentBootloaderIsAPortError()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("LIN1", "firmware/app_lin.hex", "silent");
            Assert.Contains("bootloader: none found", output);
            Assert.Contains("bootloader info: error SERIAL_PORT_ERROR", output);
            Assert.Equal(2, code);
        }
    }
}

namespace GarroVik.Communication.FlashTests
{
    /// <summary>The other image formats through the bootloader they are for: a plain TEA file (MISADEX), a SolleDex container with Cypress rows.</summary>
    public class ImageFormatFlashTests
    {
        [Fact]
        public void TeaFileIsFlashedThroughTheMisadexBootloader()
        {
            // the parser hands the encrypted image whole; it is sent from its first byte, padded to whole pages
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app.tea");
            Assert.Contains("read app.tea (TeaHexFileParser): ok", output);
            Assert.Contains("bootloader: UnknownMISADEXBootloaderOnUART, version 2.1.0", output);
            Assert.Contains("flash: ok", output);
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("left its bootloader, runs the application, blocks programmed 8, checksum errors 0, flash CRC " + image, output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void ContainersWithAppHeaderAreFlashedThroughTheLdBootloader()
        {
            // the container's app header (revision 6, STM32) gives the application, reset vector and header
            // blocks; the image as Intel hex and as base64 binary
            foreach (string file in new[] { "firmware/app_ld.jos", "firmware/app_bin.jos" })
            {
                var (code, output) = LdBootloaderOnUartTests.Flash(file);
                Assert.Contains("bootloader: LDBootloader, version 1.4.0", output);
                Assert.Contains("flash: ok", output);
                string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
                Assert.Contains("left its bootloader, runs the application, pages programmed 4, checksum errors 0, flash CRC " + image, output);
                Assert.Equal(0, code);
            }
        }

        [Fact]
        public void ContainerWithCypressRowsIsFlashedThroughTheCypressBootloader()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app.jos");
            Assert.Contains("read app.jos (SolleDex): ok", output);
            Assert.Contains("bootloader: CypressBootloaderOnUART, version 1.30.0", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, rows programmed 4, checksum errors 0", output);
            Assert.Equal(0, code);
        }
    }
}

namespace GarroVik.Communication.FlashTests
{
    /// <summary>Timeouts and refusals of the bootloaders the other tests flash through.</summary>
    public class BootloaderErrorPathTests
    {
        [Fact]
        public void SilentCypressBootloaderTimesOut()
        {
            // the read of the answer times out; the Cypress transfer reports the exception as an unknown error
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app.cyacd", "silent");
            Assert.Contains("bootloader: none found", output);
            Assert.Contains("bootloader info: error UNKOWN_ERROR", output);
            Assert.Equal(2, code);
        }

        [Fact]
        public void SilentMisadexBootloaderOnUartTimesOut()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app_tea.jos", "silent");
            Assert.Contains("bootloader info: error E_TIMEOUT", output);
            Assert.Equal(2, code);
        }

        [Fact]
        public void CanBoxWithARefusedPageIsNotCountedBack()
        {
            // the page's CRC does not fit; after the restart the box is still in its bootloader, so the
            // CAN flasher counts fewer boxes than it flashed
            var (code, output) = LdBootloaderOnUartTests.FlashOn("CAN-COM9", "firmware/app.hex", "noise");
            Assert.Contains("flash: COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR", output);
            Assert.Contains("device: in its bootloader, pages programmed 0, checksum errors 1", output);
            Assert.Equal(2, code);
        }
    }
}
