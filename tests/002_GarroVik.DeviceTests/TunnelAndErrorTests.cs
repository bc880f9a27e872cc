/*
 * Runs device jobs against simulated control boxes. The first two classes attach two SimControlBox
 * instances to the static SimLinBus in their constructors, and their Dispose methods close the
 * Communication and call Attach again with no boxes. xUnit creates a new class instance for each
 * test, so each test gets fresh boxes and a fresh Communication. The last class starts
 * CommExample.exe under mono as a separate process and checks what it prints.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ControlBoxSim;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.Base;
using Xunit;

namespace GarroVik.Communication.DeviceTests
{
    /// <summary>
    /// The LIN jobs through the LOGIClink dongle's LIN tunnel (LIN-LL0), whose frames go over the
    /// same simulated bus as the BabyLIN's.
    /// </summary>
    public class LogiclinkTunnelTests : IDisposable
    {
        /// <summary>
        /// The first constructor argument is the node address. The second is the unique ID hash,
        /// which the tests read back as UniqueIDHash and as the four bytes from offset 1 of each
        /// search result.
        /// </summary>
        private readonly SimControlBox box0 = new SimControlBox(0, 0x11223344);
        private readonly SimControlBox box1 = new SimControlBox(1, 0x55667788);
        private readonly Communication comm = new Communication();

        public LogiclinkTunnelTests()
        {
            SimLinBus.Attach(box0, box1);
        }

        public void Dispose()
        {
            comm.Close();
            // Attach is called with no boxes after the port is closed. The bus is static, so this
            // stops this test's boxes from carrying over to the next test.
            SimLinBus.Attach();
        }

        [Fact]
        public void SearchThroughTheTunnelFindsEachSlave()
        {
            Assert.False(comm.Open("LIN-LL0").IsError);
            SCommunicationError error = UnknownXCPOnLINControlbox.Search4Slaves(out List<byte[]> slaves, comm.SerialPort, out _, out bool broadcast);
            Assert.False(error.IsError);
            Assert.False(broadcast);
            // Node 0 is expected before node 1. Each slave entry's byte 0 is skipped, and bytes 1
            // to 4 are read as the hash.
            Assert.Equal(new uint[] { 0x11223344, 0x55667788 }, slaves.Select(s => BitConverter.ToUInt32(s, 1)));
        }

        [Fact]
        public void DetectsAndReadsTheBoxThroughTheTunnel()
        {
            Assert.False(comm.Open("LIN-LL0").IsError);
            Assert.Equal(EDevice.UnknownXCPOnLIN, comm.GetConnectedDevice());
            ControlBox cb = comm.ControlBox;
            Assert.False(cb.Connect().IsError);
            Assert.False(cb.GetVersion(out StructVersionInfo info).IsError);
            Assert.Equal(0x11223344u, info.UniqueIDHash);
            Assert.False(cb.Disconnect().IsError);
        }

        [Fact]
        public void PdpHandsetThroughTheTunnelDrivesTheBox()
        {
            // the dongle as LIN slave: it answers the box's key header (34) and reports its height frames (35)
            comm.PortName = "LIN-LL0";
            // PortName is set before the cast so that comm.SerialPort refers to the tunnel. The
            // handset then uses that same port as a LIN slave.
            var handset = new VirtualHandset.PDP.PDPVirtualHandsetLIN((Wrapper.LIN.ISharedPortWrapperLIN)comm.SerialPort)
            {
                SendPID = new byte[] { 34 },
                ReceivePID = new byte[] { 35 },
            };
            // A value of -1 means no DisplayHeight frame has been parsed yet.
            short shown = -1;
            handset.ReceivedPackage += (sender, e) =>
            {
                if (handset.Parse(e.Data) is VirtualHandset.PDP.DataTypes.DisplayHeight height) shown = height.Height;
            };
            Assert.False(handset.Connect("LIN-LL0").IsError);
            // The simulated master is started only after the handset has connected. It sends the
            // headers for frames 34 and 35 on box0's behalf.
            SimLinBus.StartHandsetMaster(box0, 34, 35);
            try
            {
                Assert.False(handset.SendUp(100, VirtualHandset.DataTypes.EMotorGroups.MotorGroup1, false, false).IsError);
                // The sleeps give the master time to poll. After 600 ms of moving up, the box is
                // expected to be above 500.
                System.Threading.Thread.Sleep(600);
                Assert.False(handset.StopCommandExecution().IsError);
                System.Threading.Thread.Sleep(200);
                Assert.True(box0.Position > 500);
                // The last height the handset received must equal the box's position once the
                // movement has stopped.
                Assert.Equal(box0.Position, shown);
            }
            finally
            {
                // The master is stopped before the handset disconnects, even when an assertion has
                // failed.
                SimLinBus.StopHandsetMaster();
                handset.Disconnect();
            }
        }
    }

    /// <summary>The slave search on the BabyLIN when two slaves share a node address.</summary>
    public class LinCollisionTests : IDisposable
    {
        private readonly SimControlBox box0 = new SimControlBox(0, 0x11223344);
        /// <summary>
        /// Both boxes share node address 0, and the search is expected to report this as a
        /// collision.
        /// </summary>
        private readonly SimControlBox box1 = new SimControlBox(0, 0x55667788);
        private readonly Communication comm = new Communication();

        public LinCollisionTests()
        {
            SimLinBus.Attach(box0, box1);
        }

        public void Dispose()
        {
            comm.Close();
            SimLinBus.Attach();
        }

        [Fact]
        public void SearchWithTwoSlavesOnOneAddressReportsTheCollision()
        {
            Assert.False(comm.Open("LIN1").IsError);
            SCommunicationError error = UnknownXCPOnLINControlbox.Search4Slaves(out List<byte[]> slaves, comm.SerialPort, out EMultiDeviceErrors multi, out _);
            Assert.Equal(ECommunicationError.BUS_COLLISION, error.ErrorCode);
            Assert.Equal(EMultiDeviceErrors.DUPLICATE_NODE_ADDRESS_ERROR, multi);
        }
    }

    /// <summary>
    /// A two-byte XCP error packet (0xFE, code) as the answer to a command that expects a
    /// positive response of another length, on UART and on CAN (through the example, which serves
    /// the pseudo-terminal; its output names the error code the library took from the packet).
    /// </summary>
    public class ShortErrorPacketTests
    {
        [Theory]
        [InlineData("COM7")]
        [InlineData("CAN-COM8")]
        public void ShortErrorPacketIsTheBoxsXcpError(string port)
        {
            // CommExample.exe and libptyserial.so are looked up next to the test assembly.
            string folder = System.IO.Path.GetDirectoryName(typeof(ShortErrorPacketTests).Assembly.Location);
            var start = new System.Diagnostics.ProcessStartInfo("mono", "CommExample.exe " + port + " errors")
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            // The preloaded library lets Mono's SerialPort work on the pseudo-terminal.
            start.EnvironmentVariables["LD_PRELOAD"] = System.IO.Path.Combine(folder, "libptyserial.so");
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = System.Diagnostics.Process.Start(start))
            {
                // Standard output is read to its end before WaitForExit. Waiting first could block
                // if the child fills the pipe.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                // The same two lines are expected for both the UART port and the CAN port.
                Assert.Contains("user command 0x7E: error RECEIVE_ERRORPACKET ERR_CMD_UNKNOWN", output);
                Assert.Contains("write ID data: error RECEIVE_ERRORPACKET ERR_MEM_ACCESS_DENIED", output);
            }
        }
    }
}
