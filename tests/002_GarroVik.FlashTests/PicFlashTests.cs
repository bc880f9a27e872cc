using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>
    /// The PIC bootloader of a handset (a PIC18F46K22, SimPICBootloader) through the example program:
    /// on the HS bus of the USB2LOGICdrive adapter the CAN flasher finds it (PICOnCANBootloaderHSBUS) and
    /// flashes it with PICFlasher; on UART the legacy bootloader detection finds it (PICBootloader).
    /// </summary>
    public class PicBootloaderTests
    {
        private static void ImageIsInTheDevice(string output)
        {
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("flash CRC " + image, output);
        }

        [Fact]
        public void IntelHexImageIsFlashedOnTheHsBus()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("CAN-COM10", "firmware/app_pic.hex");
            Assert.Contains("bootloader: PICOnCANBootloaderHSBUS, version 1.5.0, PIC (MCU_MODEL_PIC18), PIC18F46K22, boot block FC00..FFFF", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, pages programmed 24, checksum errors 0", output);
            ImageIsInTheDevice(output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void PacketWithWrongCrcIsDroppedAndSentAgain()
        {
            // the bootloader does not answer a write packet whose CRC does not fit; the library times out and sends it again
            var (code, output) = LdBootloaderOnUartTests.FlashOn("CAN-COM10", "firmware/app_pic.hex", "noise");
            Assert.Contains("flash: ok", output);
            Assert.Contains("pages programmed 24, checksum errors 1", output);
            ImageIsInTheDevice(output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void BootloaderIsDetectedOnUart()
        {
            var (_, output) = LdBootloaderOnUartTests.FlashOn("COM10", "firmware/app_pic.hex");
            Assert.Contains("bootloader: PICBootloader, version 1.5.0, PIC (MCU_MODEL_PIC18), PIC18F46K22, boot block FC00..FFFF", output);
        }
    }
}
