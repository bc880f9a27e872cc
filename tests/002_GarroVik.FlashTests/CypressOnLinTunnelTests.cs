using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>
    /// The Cypress bootloader on LIN through the LOGIClink dongle's LIN tunnel LIN-LL0 (direct mode,
    /// even parity): each packet's answer read back without the dongle's own bytes.
    /// </summary>
    public class CypressOnLinTunnelTests
    {
        [Fact]
        public void CypressImageIsFlashedThroughTheTunnel()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("LIN-LL0", "firmware/app.cyacd");
            Assert.Contains("bootloader: CypressBootloaderOnLIN, version 1.30.0, Cypress (CY8C4126AZI_455), rows 32..255", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, rows programmed 4, checksum errors 0", output);
            Assert.Equal(0, code);
        }
    }
}
