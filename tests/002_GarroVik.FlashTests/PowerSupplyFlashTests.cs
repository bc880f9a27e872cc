using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>
    /// The LD bootloader of the LOGICpower power supply on the HS bus of the USB2LOGICdrive adapter, through
    /// the example program: the CAN flasher (device class PowerSupply) finds the running unit (LOGICpower),
    /// has it enter its bootloader, finds that (LDOnCANBootloaderPS, the adapter in its PS bootloader mode)
    /// and flashes an image whose app header names the power supply with LDFlasher.
    /// </summary>
    public class PowerSupplyFlashTests
    {
        [Fact]
        public void RunningPowerSupplyIsSwitchedToItsBootloaderAndFlashed()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("CAN-COM61", "firmware/app_ps.hex");
            Assert.Contains("bootloader: LDOnCANBootloaderPS, version 1.4.0, STM8 (STM8S003F3), page size 64", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, pages programmed 7, checksum errors 0", output);
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("flash CRC " + image, output);
            Assert.Equal(0, code);
        }
    }
}
