using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using ControlBoxSim;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.CAN.BL;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Interfaces;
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

        /// <summary>The adapter's CAN frames (0x42, ID, length, data, checksum) handed to the bootloader stand-in, its answers sent back as frames.</summary>
        private sealed class CanFramePort : DummyPortWrapper, IPortWrapper
        {
            public readonly SimLDBootloader Bootloader = new SimLDBootloader(0x1017, 2, 16);
            private readonly List<byte> received = new List<byte>();
            private readonly Queue<byte> rx = new Queue<byte>();
            public new bool IsOpen => true;
            public new int BytesToRead => rx.Count;
            public new void DiscardInBuffer() => rx.Clear();

            public new void Write(byte[] buffer, int offset, int count)
            {
                if (buffer[offset] != 0x42) return;   // the adapter's own wake-up command
                for (int i = 0; i < buffer[offset + 3]; i++) received.Add(buffer[offset + 4 + i]);
                int used = Bootloader.Take(received, out byte[] answer);
                received.RemoveRange(0, used);
                if (answer == null) return;
                byte[] frame = { 0x42, 0x00, 0x10, (byte)answer.Length, answer[0], 0 };
                frame[5] = SimSerialPort.Checksum(frame, 5);
                foreach (byte b in frame) rx.Enqueue(b);
            }

            public new int Read(out byte[] buffer, int offset, int count)
            {
                buffer = new byte[offset + count];
                int n = 0;
                while (n < count && rx.Count > 0) buffer[offset + n++] = rx.Dequeue();
                return n;
            }
        }

        [Fact]
        public void PageShorterThanOneFrameIsWrittenWithItsCrc()
        {
            var port = new CanFramePort();
            var bootloader = new LDCANBootloader(port);
            SCommunicationError error = bootloader.WriteSinglePage(new byte[] { 1, 2, 3, 4 }, EEndian.LittleEndian, 4, 2);
            Assert.False(error.IsError, error.ToString());
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, new[] { port.Bootloader.Flash[8], port.Bootloader.Flash[9], port.Bootloader.Flash[10], port.Bootloader.Flash[11] });
        }
    }
}
