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
        private static (int Code, string Output) Flash(params string[] args)
        {
            string folder = Path.GetDirectoryName(typeof(LdBootloaderOnUartTests).Assembly.Location);
            var start = new ProcessStartInfo("mono", "CommExample.exe COM8 flash " + string.Join(" ", args))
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
            Assert.Contains("bootloader info: version 1.4.0, STM32 (STM32F103RB), page size 256", output);
            Assert.Contains("flash: ok", output);
            Assert.Contains("box: left its bootloader, runs the application, pages programmed 5, CRC errors 0", output);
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
            Assert.Contains("box: in its bootloader, pages programmed 0, CRC errors 1", output);
            Assert.Equal(2, code);
        }

        [Fact]
        public void SilentBootloaderTimesOut()
        {
            var (code, output) = Flash("firmware/app.hex", "silent");
            Assert.Contains("bootloader info: error RD_TIMEOUT", output);
            Assert.Equal(2, code);
        }
    }
}
