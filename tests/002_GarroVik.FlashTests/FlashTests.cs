using System.Diagnostics;
using System.IO;
using Xunit;

// the example program serves its simulated box on one pseudo-terminal link at a time
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarroVik.Communication.FlashTests
{
    /// <summary>
    /// Flashing through the LD bootloader on UART: the example program (CommExample flash) runs the
    /// library's parser, bootloader and flasher against a simulated box in its bootloader on a
    /// pseudo-terminal; Mono's SerialPort needs the modem-line stand-in preloaded, so it runs in its
    /// own process.
    /// </summary>
    public class LdBootloaderOnUartTests
    {
        internal static (int Code, string Output) Flash(params string[] args) => FlashOn("COM8", args);

        internal static (int Code, string Output) FlashOn(string port, params string[] args)
        {
            string folder = Path.GetDirectoryName(typeof(LdBootloaderOnUartTests).Assembly.Location);
            var start = new ProcessStartInfo("mono", "CommExample.exe " + port + " flash " + string.Join(" ", args))
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            start.EnvironmentVariables["LD_PRELOAD"] = Path.Combine(folder, "libptyserial.so");
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(start))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return (p.ExitCode, output);
            }
        }

        [Fact]
        public void IntelHexImageIsFlashedAndStarted()
        {
            var (code, output) = Flash("firmware/app.hex");
            Assert.Contains("bootloader: LDBootloader, version 1.4.0, STM32 (STM32F103RB), page size 256", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, pages programmed 5, checksum errors 0", output);
            // what the box holds is the image
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("flash CRC " + image, output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void PageWithWrongCrcIsRefused()
        {
            var (code, output) = Flash("firmware/app.hex", "noise");
            Assert.Contains("flash: REPLY_UNEXPECTED", output);
            Assert.Contains("device: in its bootloader, pages programmed 0, checksum errors 1", output);
            Assert.Equal(2, code);
        }

        [Fact]
        public void SilentDeviceIsReportedUnknown()
        {
            // neither the control box nor a bootloader answers: the COM flasher reports the device type unknown
            var (code, output) = Flash("firmware/app.hex", "silent");
            Assert.Contains("bootloader: none found", output);
            Assert.Contains("flash: UNKNOWN_DEVICE_TYPE", output);
            Assert.Equal(2, code);
        }
    }

    /// <summary>Flashing a .cyacd image through the Cypress bootloader on UART (row by row, each row's checksum read back).</summary>
    public class CypressBootloaderOnUartTests
    {
        [Fact]
        public void CypressImageIsProgrammedRowByRow()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app.cyacd");
            Assert.Contains("bootloader: CypressBootloaderOnUART, version 1.30.0, Cypress (CY8C4126AZI_455), rows 32..255", output);
            Assert.Contains("device: left its bootloader, runs the application, rows programmed 4, checksum errors 0", output);
            // the exit command is not answered: the run ends with the rows programmed
            Assert.Contains("flash: ok", output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void RowWhoseChecksumDiffersFromTheFileIsRefused()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app_corrupt.cyacd");
            Assert.Contains("flash: BL_CRC_CHECK_FAILED", output);
            Assert.Contains("device: in its bootloader", output);
            Assert.Equal(2, code);
        }

        [Fact]
        public void PacketWithWrongChecksumIsAnsweredWithAnErrorStatus()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app.cyacd", "noise");
            Assert.Contains("flash: BL_COMMAND_FAILED", output);
            Assert.Contains("rows programmed 0, checksum errors 1", output);
            Assert.Equal(2, code);
        }
    }

    /// <summary>Flashing an encrypted (TEA) container image through the MISADEX XModem bootloader on UART.</summary>
    public class MisadexBootloaderOnUartTests
    {
        [Fact]
        public void EncryptedImageIsSentBlockByBlockAndStarted()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app_tea.jos");
            Assert.Contains("bootloader: UnknownMISADEXBootloaderOnUART, version 2.1.0, MISADEX (GD32L233KB), page size 128, 64 application pages, HANDSET", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, blocks programmed 8, checksum errors 0", output);
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("flash CRC " + image, output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void BlockWithWrongCrcIsNacked()
        {
            var (code, output) = LdBootloaderOnUartTests.Flash("firmware/app_tea.jos", "noise");
            Assert.Contains("flash: BOOTLOADER_CMDWRITEPAGE_ERROR", output);
            Assert.Contains("device: in its bootloader, blocks programmed 0, checksum errors 1", output);
            Assert.Equal(2, code);
        }
    }

    /// <summary>The same encrypted image through the MISADEX bootloader on the BabyLIN bus (PID 0x0A/0x0B, blocks as long frames).</summary>
    public class MisadexBootloaderOnLinTests
    {
        [Fact]
        public void NodeIsFoundAndFlashedOverLin()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("LIN1", "firmware/app_tea.jos");
            Assert.Contains("bootloader: MISADEXBootloaderXModemHS, version 2.1.0", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, blocks programmed 8, checksum errors 0", output);
            Assert.Equal(0, code);
        }

        [Fact]
        public void SilentNodeTimesOut()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("LIN1", "firmware/app_tea.jos", "silent");
            Assert.Contains("bootloader: none found", output);
            // no answer frame after the header: the read finds no response
            Assert.Contains("bootloader info: error UNEXPECTED_RESPONSE", output);
            Assert.Equal(2, code);
        }
    }

    /// <summary>Flashing through the LD bootloader on CAN: the USB2LOGICdrive adapter, a CAN box in its bootloader, the CAN flasher.</summary>
    public class LdBootloaderOnCanTests
    {
        [Fact]
        public void IntelHexImageIsFlashedInCanFrames()
        {
            var (code, output) = LdBootloaderOnUartTests.FlashOn("CAN-COM9", "firmware/app.hex");
            Assert.Contains("bootloader: LDCANBootloader, version 1.4.0, FM3 (MB9BF504N), page size 64", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("device: left its bootloader, runs the application, pages programmed 20, checksum errors 0", output);
            string image = output.Substring(output.IndexOf("image CRC ") + 10, 4);
            Assert.Contains("flash CRC " + image, output);
            Assert.Equal(0, code);
        }
    }
}
