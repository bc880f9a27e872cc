/*
 * Tests the communication library against simulated control boxes, in two ways. LinDeviceTests
 * drives the library's classes in-process. xUnit builds a new instance for each test, so each test
 * gets its own pair of boxes attached to SimLinBus and its own Communication object, and Dispose
 * closes and detaches them. Most tests first open LIN1 and then search for slaves or run Detect
 * before sending commands. UartDeviceTests runs CommExample.exe under mono in a child process and
 * checks only its exit code and console text. Parallel test runs are switched off because the bus
 * and adapter are per process.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using ControlBoxSim;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Fault;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.Wrapper.DataTypes;
using Xunit;

// the simulated LIN bus and the BabyLIN adapter are one per process
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarroVik.Communication.DeviceTests
{
    /// <summary>
    /// The communication jobs through the library's own classes, against simulated control boxes
    /// on the BabyLIN stand-in's LIN bus (nodes 0 and 1) and, for UART, on a pseudo-terminal.
    /// </summary>
    public class LinDeviceTests : IDisposable
    {
        /// <summary>
        /// Nodes 0 and 1 carry distinct hashes, so a search can tell them apart.
        /// ReadsVersionAndIdData expects box0's hash back as UniqueIDHash.
        /// </summary>
        private readonly SimControlBox box0 = new SimControlBox(0, 0x11223344);
        private readonly SimControlBox box1 = new SimControlBox(1, 0x55667788);
        private readonly Communication comm = new Communication();

        public LinDeviceTests()
        {
            // Tests that change Answering or NodeAddress on a box do so after this call; they work
            // on the same box objects the bus holds.
            SimLinBus.Attach(box0, box1);
        }

        public void Dispose()
        {
            comm.Close();
            // Calling Attach with no boxes leaves the next test's constructor to decide which
            // boxes are on the bus.
            SimLinBus.Attach();
        }

        private void Open()
        {
            // Every helper and test that sends frames to the boxes depends on this open
            // succeeding.
            Assert.False(comm.Open("LIN1").IsError);
        }

        private List<byte[]> Search(out SCommunicationError error, out EMultiDeviceErrors multi)
        {
            // The returned error carries the search result, and the slave list comes back through
            // the out parameter. In each entry, byte 0 is the node address and bytes 1 to 4 are
            // read as the hash with BitConverter at offset 1.
            error = UnknownXCPOnLINControlbox.Search4Slaves(out List<byte[]> slaves, comm.SerialPort, out multi, out _);
            return slaves;
        }

        [Fact]
        public void PortListHoldsTheBabyLinAdapter()
        {
            // Port detection by WMI_PnPEntity must list the adapter under the name Open uses.
            Assert.Contains("LIN1", comm.DetectCommunicationPorts(EPortDetectionMethod.WMI_PnPEntity).ToPortNameList());
        }

        [Fact]
        public void UnknownPortNameDoesNotOpen()
        {
            Assert.Equal(ECommunicationError.ERR_OPEN_PORT_FAILED, comm.Open("XYZ9").ErrorCode);
            // A failed open must leave no device recorded as connected.
            Assert.Equal(EDevice.None, comm.GetConnectedDevice());
        }

        [Fact]
        public void PortNameOfAnotherTypeClosesTheOpenPort()
        {
            Open();
            // This keeps the LIN port object, because setting PortName to a name of another kind
            // ("USB-LL0") must close that earlier object.
            var oLinPort = comm.SerialPort;
            comm.PortName = "USB-LL0";
            Assert.False(oLinPort.IsOpen);
        }

        [Fact]
        public void SearchFindsEachSlaveWithItsHash()
        {
            Open();
            List<byte[]> slaves = Search(out SCommunicationError error, out _);
            Assert.False(error.IsError);
            // AffectedDataBytesOrElements holds the number of slaves found, here both boxes.
            Assert.Equal(2, error.AffectedDataBytesOrElements);
            Assert.Equal(new byte[] { 0, 1 }, slaves.Select(s => s[0]));
            Assert.Equal(new uint[] { 0x11223344, 0x55667788 }, slaves.Select(s => BitConverter.ToUInt32(s, 1)));
        }

        [Fact]
        public void SlaveThatDoesNotAnswerIsLeftOut()
        {
            // With box1 silent, the search still reports no error and lists only address 0, and a
            // direct ping of address 1 returns false.
            box1.Answering = false;
            Open();
            List<byte[]> slaves = Search(out SCommunicationError error, out _);
            Assert.False(error.IsError);
            Assert.Equal(new byte[] { 0 }, slaves.Select(s => s[0]));
            Assert.False(UnknownXCPOnLINControlbox.PingNode(comm.SerialPort, new byte[] { 1 }, out _, out _));
        }

        [Fact]
        public void TwoSlavesOnOneAddressCollide()
        {
            // both answer the ping at once: the frame on the bus fails its checksum
            box1.NodeAddress = 0;
            Open();
            var port = (Wrapper.LIN.ISharedPortWrapperLIN)comm.SerialPort;
            // The raw Write and Read below are sent as LIN master, so the shared port is switched
            // to that mode first.
            Assert.False(port.SwitchMode(Wrapper.LIN.DataTypes.ELINType.LIN_Master).IsError);
            port.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[] { 0, 5 }, 0, 2);
            // The test expects -2 from this 7-byte read of the colliding answer, and expects
            // BusCollisionDetected to be set afterwards.
            Assert.Equal(-2, port.Read(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_REQUEST, out _, 0, 7));
            Assert.True(port.BusCollisionDetected);
            Assert.False(UnknownXCPOnLINControlbox.PingNode(comm.SerialPort, new byte[] { 0 }, out _, out _));
        }

        [Fact]
        public void ReassignMovesASlaveOnlyToAFreeAddress()
        {
            Open();
            // After this search the boxes sit at 0 and 1. Moving node 1 to 5 succeeds, and the
            // next search lists 0 and 5.
            Search(out _, out _);
            Assert.False(UnknownXCPOnLINControlbox.ReAssigenNode(comm.SerialPort, 1, 5).IsError);
            Assert.Equal(new byte[] { 0, 5 }, Search(out _, out _).Select(s => s[0]));
            // address 0 is taken: the slave refuses
            Assert.Equal(ECommunicationError.TIMEOUT_OCCURED, UnknownXCPOnLINControlbox.ReAssigenNode(comm.SerialPort, 5, 0).ErrorCode);
            // After the refused move, box1 still has the address it was given by the successful
            // reassign.
            Assert.Equal(5, box1.NodeAddress);
        }

        [Fact]
        public void PdpHandsetDrivesTheBoxAndShowsItsHeight()
        {
            // Here the port is chosen by setting PortName instead of calling Open. The handset
            // uses the same shared LIN port, and its PIDs 34 and 35 match the pair handed to
            // StartHandsetMaster.
            comm.PortName = "LIN1";
            var handset = new VirtualHandset.PDP.PDPVirtualHandsetLIN((Wrapper.LIN.ISharedPortWrapperLIN)comm.SerialPort)
            {
                SendPID = new byte[] { 34 },
                ReceivePID = new byte[] { 35 },
            };
            short shown = -1;
            // The handler keeps the last DisplayHeight parsed from received packages, and -1 means
            // none has arrived yet.
            handset.ReceivedPackage += (sender, e) =>
            {
                if (handset.Parse(e.Data) is VirtualHandset.PDP.DataTypes.DisplayHeight height) shown = height.Height;
            };
            Assert.False(handset.Connect("LIN1").IsError);
            // The handset master starts only after Connect succeeds. It is stopped in the finally
            // block, so a failed assert does not leave it running for the next test.
            SimLinBus.StartHandsetMaster(box0, 34, 35);
            try
            {
                var group = VirtualHandset.DataTypes.EMotorGroups.MotorGroup1;
                Assert.False(handset.SendUp(100, group, false, false).IsError);
                System.Threading.Thread.Sleep(600);
                // The first SendUp runs for 600 ms, then SendUp is called again with the fourth
                // argument true. The box must then stand above 500 and stay there, and the shown
                // height must equal that position.
                Assert.False(handset.SendUp(100, group, true, false).IsError);
                System.Threading.Thread.Sleep(200);
                int top = box0.Position;
                Assert.True(top > 500);
                System.Threading.Thread.Sleep(200);
                Assert.Equal(top, box0.Position);          // released: the box stands
                Assert.Equal(top, shown);
                // Moving down for 300 ms and then stopping must leave the box below the top
                // reached earlier.
                Assert.False(handset.SendDown(100, group, false, false).IsError);
                System.Threading.Thread.Sleep(300);
                Assert.False(handset.StopCommandExecution().IsError);
                System.Threading.Thread.Sleep(200);
                Assert.True(box0.Position < top);
            }
            finally
            {
                SimLinBus.StopHandsetMaster();
                handset.Disconnect();
            }
        }

        /// <summary>
        /// Detect requires a device and exactly two control boxes, then connects comm.ControlBox.
        /// The tests that use it check box0's state afterwards, so that control box is expected to
        /// be box0.
        /// </summary>
        private ControlBox Detect()
        {
            Open();
            Assert.NotEqual(EDevice.None, comm.GetConnectedDevice());
            Assert.Equal(2, comm.ControlBoxes.Count);
            ControlBox cb = comm.ControlBox;
            Assert.False(cb.Connect().IsError);
            return cb;
        }

        [Fact]
        public void DetectsConnectsAndDisconnectsTheBoxes()
        {
            ControlBox cb = Detect();
            Assert.True(box0.Connected);
            Assert.False(cb.Disconnect().IsError);
            // Disconnecting must clear both the connection flag and the XCP flag on the box.
            Assert.False(box0.Connected || box0.XcpOn);
        }

        [Fact]
        public void SlaveNumberThatDoesNotAnswerFailsToConnect()
        {
            Open();
            Search(out _, out _);
            // None of the slave bytes 8, 9 and 5 gets an answer, so Connect ends in
            // RECEIVE_TIMEOUT and not in a protocol error.
            var cb = new UnknownXCPOnLINControlbox(comm.SerialPort, new byte[] { 8, 9, 5 });
            Assert.Equal(ECommunicationError.RECEIVE_TIMEOUT, cb.Connect().ErrorCode);
        }

        [Fact]
        public void ReadsVersionAndIdData()
        {
            ControlBox cb = Detect();
            Assert.False(cb.GetVersion(out StructVersionInfo info).IsError);
            Assert.Equal(new Version(2, 5, 1, 7), info.FirmwareVersion);
            Assert.Equal(new Version(1, 4, 0, 0), info.BootloaderVersion);
            Assert.Equal(0x11223344u, info.UniqueIDHash);
            Assert.False(cb.ReadID(out byte[] name, ECBIDData.DISPLAYED_PRODUCT_NAME, 7).IsError);
            // The seven bytes of the displayed product name are decoded as ASCII.
            Assert.Equal("SIM-DMS", System.Text.Encoding.ASCII.GetString(name));
        }

        [Fact]
        public void CommittedParameterReadsBackAndOutOfRangeIsRefused()
        {
            ControlBox cb = Detect();
            // The value 42 commits with XCP_COMMIT_OK and no error. The value 150 returns
            // ParameterError and sets the error. Both passes read back 42, so a refused commit
            // keeps the value committed before it.
            foreach (byte value in new byte[] { 42, 150 })
            {
                Assert.False(cb.BeginParameterDownload(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION).IsError);
                Assert.False(cb.Write(EDataLocation.FACTORY_PARAMETER, new[] { value }, 0x10, 1).IsError);
                SCommunicationError error = cb.ParameterCommit(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, true, out ControlBoxXCP.EXCPCommitErrors result);
                Assert.Equal(value == 42 ? ControlBoxXCP.EXCPCommitErrors.XCP_COMMIT_OK : ControlBoxXCP.EXCPCommitErrors.ParameterError, result);
                Assert.Equal(value != 42, error.IsError);
                Assert.False(cb.Read(EDataLocation.FACTORY_PARAMETER, out byte[] back, 0x10, 1).IsError);
                Assert.Equal(42, back[0]);
            }
        }

        [Fact]
        public void ReadsProductionDataAndResets()
        {
            ControlBox cb = Detect();
            Assert.False(cb.ReadProductionData(out string production).IsError);
            // The production string is box0's ID data at 0x10 as two-digit uppercase hex per byte
            // with no separator, so bytes 0x0A and 0xFF give "0AFF".
            Assert.Equal(string.Concat(box0.IdData[0x10].Select(b => b.ToString("X2"))), production);
            Assert.False(cb.SendS0ResetCommand().IsError);
            Assert.False(cb.RestartDevice().IsError);
            // After these two calls the box counts one S0 reset and two resets.
            Assert.Equal((1, 2), (box0.S0Resets, box0.Resets));
        }

        [Fact]
        public void ReadsDecodesAndClearsTheFaultLog()
        {
            ControlBox cb = Detect();
            Assert.False(cb.ReadFaultEntries(out List<StructFaultEntry> faults).IsError);
            // The decoded fault numbers must come back in the log's order, 10 and then 13.
            Assert.Equal(new[] { 10, 13 }, faults.Select(f => f.FaultNumber));
            Assert.False(cb.ClearFaultMemory().IsError);
            Assert.Empty(box0.FaultLog);
        }

        [Fact]
        public void UnknownCommandGetsAnErrorPacket()
        {
            ControlBox cb = Detect();
            // The command byte 0x7E is answered with an error packet, so UserCommand reports an
            // error.
            Assert.True(cb.UserCommand(new byte[] { 0x7E }).IsError);
        }
    }

    /// <summary>
    /// UART and CAN jobs: the example program serves a simulated UART box, or a USB2LOGICdrive adapter
    /// with CAN boxes, on a pseudo-terminal linked as the COM name; Mono's SerialPort opens it with the
    /// modem-line stand-in preloaded, so the program runs in its own process.
    /// </summary>
    public class UartDeviceTests
    {
        /// <summary>
        /// Arguments are joined with single spaces into one command line, so each argument must be
        /// free of spaces. The process runs from the test assembly's folder, where CommExample.exe
        /// and libptyserial.so are looked up.
        /// </summary>
        private static (int Code, string Output) Example(params string[] args)
        {
            string folder = Path.GetDirectoryName(typeof(UartDeviceTests).Assembly.Location);
            var start = new ProcessStartInfo("mono", "CommExample.exe " + string.Join(" ", args))
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            // LD_PRELOAD loads libptyserial.so into the mono process, and MONO_IOMAP=all turns on
            // Mono's mapping of Windows-style paths.
            start.EnvironmentVariables["LD_PRELOAD"] = Path.Combine(folder, "libptyserial.so");
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(start))
            {
                // Standard output is read to its end before WaitForExit, so a child filling the
                // pipe cannot block while the test waits for it to exit.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return (p.ExitCode, output);
            }
        }

        [Fact]
        public void ComPortOnThePseudoTerminalOpens()
        {
            var (code, output) = Example("COM7", "detect");
            // Only the open line is checked here; the exit code is not.
            Assert.Contains("open COM7 (SERIALPORT): ok", output);
        }

        [Fact]
        public void DetectsTheUartBoxAndReadsItsIdData()
        {
            var (code, output) = Example("COM7", "id");
            Assert.Equal(0, code);
            Assert.Contains("device: UnknownXCP", output);
            Assert.Contains("firmware 2.5.1.7, bootloader 1.4.0.0, config 1.0.0.0, diag 1.2.0.0", output);
            Assert.Contains("SIM-DMS", output);
        }

        [Fact]
        public void ReadsMemoryOfTheUartBox()
        {
            var (code, output) = Example("COM7", "memory");
            Assert.Equal(0, code);
            Assert.Contains("position 500, current 0, temperature 25", output);
            Assert.Contains("32-78-7E-85", output);
        }

        [Theory]
        [InlineData("42", "commit: ok", "after: 42")]
        [InlineData("150", "commit result: ParameterError", "after: 50")]
        public void CommittedParameterReadsBackAndOutOfRangeIsRefused(string value, string commit, string after)
        {
            // Both rows must print "before: 50". The row with 42 commits and reads 42 back. The
            // row with 150 gets ParameterError and reads back 50, the value it started with.
            var (_, output) = Example("COM7", "commit", value);
            Assert.Contains("before: 50", output);
            Assert.Contains(commit, output);
            Assert.Contains(after, output);
        }

        [Fact]
        public void FactoryImageWrittenToTheBoxReadsBackAndParses()
        {
            var (code, output) = Example("COM7", "image");
            Assert.Equal(0, code);
            // The built factory image must be 256 bytes with a valid MFT header, and it must parse
            // the same way after being read back.
            Assert.Contains("built: 256 bytes, MFT header valid True", output);
            Assert.Contains("read back: MFT header valid True, mode DUMMY, voltage 0.7 V", output);
        }

        [Fact]
        public void RefusedCommandsAndADisturbedLineAreErrors()
        {
            var (code, output) = Example("COM7", "errors");
            Assert.Equal(0, code);
            Assert.Contains("user command 0x7E: error", output);
            Assert.Contains("write ID data: error", output);
            // A disturbed line must show up as RECEIVE_INVALIDCHECKSUM, not as a timeout.
            Assert.Contains("read RAM over a disturbed line: error RECEIVE_INVALIDCHECKSUM", output);
        }

        [Fact]
        public void ReadsDecodesAndClearsTheFaultLog()
        {
            var (code, output) = Example("COM7", "faults");
            Assert.Equal(0, code);
            Assert.Contains("#0: fault 258 FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M2", output);
            Assert.Contains("#1: fault 513 FLT_MOSFET_DEFECT_M3", output);
            Assert.Contains("faults left: 0", output);
        }

        [Fact]
        public void RestartReachesTheBox()
        {
            var (code, output) = Example("COM7", "s0");
            Assert.Equal(0, code);
            // The box counts exactly one reset after the s0 job.
            Assert.Contains("box resets: 1", output);
        }

        [Fact]
        public void DorterioHandsetKeysDriveTheUartBox()
        {
            var (code, output) = Example("COM7", "dorterio");
            Assert.Equal(0, code);
            Assert.Contains("up (held 1 s): ok", output);
            Assert.Contains("position 500 -> ", output);
        }

        [Fact]
        public void FindsTheCanBoxesBehindTheAdapterAndReadsTheirIdData()
        {
            // A CAN-COM8 port name must be recognised as a USB2LOGICdrive adapter with two CAN
            // boxes behind it.
            var (code, output) = Example("CAN-COM8", "id");
            Assert.Equal(0, code);
            Assert.Contains("USB2LOGICdrive: True", output);
            Assert.Contains("device: UnknownXCPOnCAN, control boxes: 2", output);
            Assert.Contains("firmware 2.5.1.7", output);
            Assert.Contains("bus CAN", output);
        }

        [Fact]
        public void ReadsTheFaultLogOfACanBox()
        {
            var (code, output) = Example("CAN-COM8", "faults");
            Assert.Equal(0, code);
            Assert.Contains("#0: fault 1 FLT_OVERSPEED", output);
            Assert.Contains("#1: fault 4 FLT_SLAVE_LOST", output);
        }

        [Fact]
        public void HandsetScriptDrivesThroughTheDongle()
        {
            // The script "up1,pause1" is passed as a single argument to the handset job on
            // LOGICLINKHS0.
            var (code, output) = Example("LOGICLINKHS0", "handset", "up1,pause1");
            Assert.Equal(0, code);
            // The text after the first "height " is split on " -> " into integers. For example,
            // "height 500 -> 612" gives [500, 612], and the test needs the second height to be
            // larger than the first.
            string heights = output.Substring(output.IndexOf("height ") + 7).Trim();
            int[] h = heights.Split(new[] { " -> " }, StringSplitOptions.None).Select(int.Parse).ToArray();
            Assert.True(h[1] > h[0]);
        }

        [Theory]
        [InlineData("COM7")]
        [InlineData("CAN-COM8")]
        public void DaqListDeliversTheBoxValues(string port)
        {
            // one ODT: position (2 bytes) and time (4 bytes) of the box, sampled every DAQ cycle; each block is the XCP packet, PID first
            var (code, output) = Example(port, "daq");
            Assert.Equal(0, code);
            // Both the UART and the CAN port must report 0 as the PID of the first DAQ block.
            Assert.Contains("first PID 0", output);
            Assert.Contains("  00-F4-01-", output);
        }
    }
}
