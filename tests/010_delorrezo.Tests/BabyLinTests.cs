/*
 * Exercises the BabyLIN wrapper against the simulated adapter: finding and opening its port,
 * locating the LIN channel, starting direct mode, sending a frame and reading it back, timeouts,
 * and reading names of codes and bit fields. BabyLinException.EnableExceptions is a static switch.
 * The tests that turn it on reset it in finally, so the next test again gets plain return codes
 * instead of exceptions. Each port that is opened is closed in finally, so the next test can
 * reopen the same adapter.
 */
using System;
using System.Linq;
using de.lorrezo.BabyLIN;
using de.lorrezo.BLC;
using Xunit;

namespace de.lorrezo.Tests
{
    /// <summary>
    /// The BabyLIN wrapper over the adapter stand-in (libBabyLIN.so). One class, so the tests
    /// share the one simulated adapter one after the other.
    /// </summary>
    public class BabyLinTests
    {
        private static BabyLin.BLC_portInfo_t FirstPort()
        {
            // count goes in as the array's capacity and comes back as the number of ports found;
            // exactly one adapter is expected.
            var ports = new BabyLin.BLC_portInfo_t[10];
            int count = ports.Length;
            Assert.Equal(1, BabyLin.BLC_getBabyLinPortsTimout(ports, ref count, 1000));
            Assert.Equal(1, count);
            return ports[0];
        }

        /// <summary>Opens the port and returns the handle of its LIN channel in direct mode.</summary>
        private static IntPtr OpenLinDirectMode(out IntPtr port)
        {
            port = BabyLin.BLC_openPort(FirstPort());
            Assert.NotEqual(IntPtr.Zero, port);
            IntPtr lin = IntPtr.Zero;
            // A channel whose info.type is 0 is taken as the LIN channel; if several match, the
            // last one found wins.
            for (int i = 0; i < BabyLin.BLC_getChannelCount(port); i++)
            {
                var info = new BabyLin.BLC_channelInfo_t();
                IntPtr channel = BabyLin.BLC_getChannelHandle(port, i);
                Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_getChannelInfo(channel, ref info));
                if (info.type == 0)
                {
                    lin = channel;
                }
            }
            Assert.NotEqual(IntPtr.Zero, lin);
            // Direct mode must be started before the prepare, pulse, write and read calls below.
            Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_dmStart(lin, 19200, 0, 0, 0));
            return lin;
        }

        // Example (README): list the ports, open the first, start direct mode, send a LIN frame
        // and read it back from the bus, close.
        [Fact]
        public void DirectModeFrameComesBackOverTheBus()
        {
            IntPtr lin = OpenLinDirectMode(out IntPtr port);
            try
            {
                // The protected id is the 6-bit frame id with the LIN parity bits added.
                byte pid = BabyLin.ConvertMessageIdToProtectedId(0x10);
                // A LIN frame starts with the 0x55 sync byte, followed here by the protected id
                // and four data bytes.
                byte[] frame = { 0x55, pid, 0x01, 0x02, 0x03, 0x04 };
                Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_dmPrepare(lin, 1));
                Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_dmPulse(lin, 650, 50));
                Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_dmWrite(lin, frame, (uint)frame.Length));

                byte[] back = new byte[16];
                // The read returns the number of bytes received (6 here) into a larger buffer, so
                // only that many bytes are compared.
                Assert.Equal(frame.Length, BabyLin.BLC_dmReadTimeout(lin, ref back, (uint)back.Length, 100));
                Assert.Equal(frame, back.Take(frame.Length));
                Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_dmStop(lin));
            }
            finally
            {
                // Closing in finally frees the shared adapter for the next test even when an
                // assertion fails.
                Assert.Equal(BabyLin.BLC_OK, BabyLin.BLC_close(port));
            }
        }

        [Fact]
        public void OpeningAMissingPortFails()
        {
            var missing = FirstPort();
            // Port number 7 is not among the listed ports; with exceptions off the open gives
            // IntPtr.Zero, with them on it throws.
            missing.portNr = 7;
            Assert.Equal(IntPtr.Zero, BabyLin.BLC_openPort(missing));

            BabyLinException.EnableExceptions = true;
            try
            {
                var e = Assert.Throws<BabyLinException>(() => BabyLin.BLC_openPort(missing));
                Assert.Equal("BLC_openPort", e.MethodName);
                // The exception records the failing method and marks the result as a special error
                // code rather than a plain return value.
                Assert.True(e.IsSpecialErrorCode);
            }
            finally
            {
                BabyLinException.EnableExceptions = false;
            }
        }

        [Fact]
        public void ReadOnAQuietBusTimesOutAndKeepsTheBuffer()
        {
            IntPtr lin = OpenLinDirectMode(out IntPtr port);
            try
            {
                byte[] buffer = { 0xAA, 0xAA, 0xAA };
                // With nothing sent, the read ends with BLC_TIMEOUT and leaves the caller's bytes
                // untouched.
                Assert.Equal(BabyLin.BLC_TIMEOUT, BabyLin.BLC_dmReadTimeout(lin, ref buffer, (uint)buffer.Length, 30));
                Assert.Equal(new byte[] { 0xAA, 0xAA, 0xAA }, buffer);

                BabyLinException.EnableExceptions = true;
                try
                {
                    var e = Assert.Throws<BabyLinException>(() => BabyLin.BLC_dmReadTimeout(lin, ref buffer, (uint)buffer.Length, 30));
                    Assert.Equal(BabyLin.BLC_TIMEOUT, e.ReturnCode);
                    Assert.Equal("A sendCommand message timed out.", e.Message);
                }
                finally
                {
                    BabyLinException.EnableExceptions = false;
                }
            }
            finally
            {
                // No assertion on close here, so a close error cannot hide the result of the test
                // itself.
                BabyLin.BLC_close(port);
            }
        }

        [Fact]
        public void ReturnCodesAndBusStatesHaveTheirNames()
        {
            Assert.Equal("BL_HANDLE_INVALID", BabyLin.ReturnValueToString(BabyLin.BLC_HANDLE_INVALID));
            Assert.Equal("connected to bus", BabyLin.StatusToString(BabyLin.BL_LIN_CONNECTED));
            Assert.Equal("disconnected from bus", BabyLin.StatusToString(BabyLin.BL_LIN_DISCONNECTED));
        }

        [Fact]
        public void PackedFlagFieldsKeepTheirNeighbours()
        {
            var flags = new BabyLin.BLC_ADHOC_PROTOCOL_FLAGS_LIN_t();
            flags.IsSlaveProtocol = 1;        // bit 18
            // 7 needs three bits, but the field holds two, so it reads back as 3.
            flags.ExpectShortenedSF = 7;      // bits 19-20: only 3 fits
            flags.ExpectShortenedLCF = 2;     // bits 21-22
            flags.ProtocolType = BabyLin.AdHocProtocolType.WEBASTO_STD;

            Assert.Equal(3u, flags.ExpectShortenedSF);
            // Clearing this field must leave the flag below it and the fields above it unchanged.
            flags.ExpectShortenedSF = 0;
            Assert.Equal(0u, flags.ExpectShortenedSF);
            Assert.Equal(1u, flags.IsSlaveProtocol);
            Assert.Equal(2u, flags.ExpectShortenedLCF);
            Assert.Equal(BabyLin.AdHocProtocolType.WEBASTO_STD, flags.ProtocolType);
        }
    }
}
