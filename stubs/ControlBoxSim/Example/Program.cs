// Example program of the communication library (002 GarroVik.Communication) against the control
// box stand-in (stubs/ControlBoxSim): it puts simulated boxes behind the port named (LIN1: two
// boxes on the BabyLIN bus, node addresses 0 and 1; LIN-LL0: the same bus through the LOGIClink
// tunnel; COMn: one UART box on a pseudo-terminal linked as COMn) and runs one job through the
// library's own classes, printing what the library computed.
// Usage: mono CommExample.exe <port> <action> [argument]
//   ports: LIN1, LIN-LL0, COMn (UART box), CAN-COMn (USB2LOGICdrive adapter on COMn, two CAN boxes),
//          LOGICLINKHS0 (handset action)
//   actions: ports, detect, search, connect [node], id, memory, commit [value], production, s0,
//            faults, daq, handset <script>, pdp (LIN: PDP virtual handset drives the box),
//            dorterio (UART: DORTERIO virtual handset keys through XCP), errors (error packets, a disturbed line),
//            image (COMPACTneo factory image built, written, committed, read back, parsed)
// COM ports need LD_PRELOAD=libptyserial.so (see SimSerialPort).
using System;
using System.Collections.Generic;
using System.Linq;
using ControlBoxSim;
using GarroVik.Communication;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Fault;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.VirtualHandset;
using LIN = GarroVik.Communication.LIN;
using UART = GarroVik.Communication.UART;
using GarroVik.Communication.Wrapper.DataTypes;

namespace CommExample
{
    /// <summary>
    /// Main splits the arguments into port, action and optional argument, hands the actions
    /// FlashExample claims to FlashExample.Run, and otherwise puts simulated boxes behind the port
    /// by its prefix before calling Run. A CAN- prefix is stripped and two CAN boxes sit behind a
    /// simulated adapter, LIN attaches two boxes to the simulated bus, and COM gives one UART box.
    /// Main returns 1 for too few arguments, 0 when Run succeeds and 2 when it fails, and disposes
    /// any simulated serial port in a finally block. Run does the handset, ports and pdp actions
    /// without opening the port. For the other actions it opens the port, finds the device (on CAN
    /// it recognises the adapter first), connects unless the action is detect, passes the connected
    /// box to a helper and closes the Communication in a finally block. Show prints ok, or the
    /// error code followed by the box's own error code when the error carries an error packet.
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: CommExample.exe <port> <action> [argument]");
                Console.WriteLine("  port: LIN1 | LIN-LL0 | COMn | CAN-COMn | LOGICLINKHS0; actions: ports, detect, search, connect [node], id, memory, commit [value], production, s0, faults, daq, handset <script>, pdp, dorterio, errors, image");
                return 1;
            }
            string port = args[0];
            string action = args[1].ToLowerInvariant();
            string argument = args.Length > 2 ? args[2] : null;
            if (FlashExample.Handles(action)) return FlashExample.Run(args);

            // the simulated boxes behind the port
            var boxes = new List<SimControlBox> { new SimControlBox(0, 0x11223344), new SimControlBox(1, 0x55667788) };
            SimSerialPort uart = null;
            bool can = port.StartsWith("CAN-", StringComparison.OrdinalIgnoreCase);
            if (can)
            {
                // a USB2LOGICdrive adapter with two XCP-on-CAN boxes
                port = port.Substring(4);
                boxes = new List<SimControlBox> { new SimControlBox(0, 0x11223344, SimControlBox.EFamily.Can), new SimControlBox(1, 0x55667788, SimControlBox.EFamily.Can) };
                uart = new SimUsb2LogicDrive(boxes, port);
            }
            else if (port.StartsWith("LIN", StringComparison.OrdinalIgnoreCase))
            {
                SimLinBus.Attach(boxes.ToArray());
            }
            else if (port.StartsWith("COM", StringComparison.OrdinalIgnoreCase))
            {
                boxes = new List<SimControlBox> { new SimControlBox(0, 0x5EED0001, SimControlBox.EFamily.Uart) };
                uart = new SimSerialPort(boxes[0], port);
            }

            try
            {
                return Run(port, action, argument, boxes, can, uart) ? 0 : 2;
            }
            finally
            {
                uart?.Dispose();
            }
        }

        private static void Show(string what, SCommunicationError error)
        {
            // an error packet of the box: the XCP error code it sent
            Console.WriteLine(what + ": " + (error.IsError ? "error " + error.ErrorCode + (error.HasInternalPacketInfo && error.InternalPacketInfo.IsErrorPacket ? " " + error.InternalPacketInfo.ErrorCode : "") : "ok"));
        }

        private static bool Run(string port, string action, string argument, List<SimControlBox> boxes, bool can, SimSerialPort line)
        {
            if (action == "handset")
            {
                // the script simulator drives through a LOGIClink dongle (port LOGICLINKHS0, the name its scan
                // gives, or USB-LL + the dongle's address): "up1,down2,pause1,reset"
                var commands = new List<Tuple<HandsetSimulator.EHSSimCmd, int>>();
                if (!HandsetSimulator.TryParseStringInput(argument ?? "", ref commands))
                {
                    Console.WriteLine("script not understood: " + argument);
                    return false;
                }
                Console.WriteLine("script: " + string.Join(", ", commands.Select(c => c.Item1 + " " + c.Item2 + " s")));
                // the dongle's desk height before and after the script
                var handset = new GarroVik.Communication.VirtualHandset.LogicLink.LOGIClinkVirtualHandset();
                Show("handset connect " + port, handset.Connect(port));
                handset.GetHeight(out ushort before, out _);
                handset.Disconnect();
                bool done = new HandsetSimulator(port).ExecuteList(commands);
                handset.Connect(port);
                handset.GetHeight(out ushort after, out _);
                handset.Disconnect();
                Console.WriteLine("executed: " + done + ", height " + before + " -> " + after);
                return done;
            }

            var comm = new Communication();
            if (action == "ports")
            {
                var ports = comm.DetectCommunicationPorts(EPortDetectionMethod.WMI_PnPEntity);
                Console.WriteLine("ports: " + string.Join(", ", ports.ToPortNameList()));
                return ports.Contains(port);
            }

            if (action == "pdp")
            {
                return Pdp(comm, port, boxes[0]);
            }

            SCommunicationError error = comm.Open(port);
            Show("open " + port + " (" + comm.SerialPort.PortType + ")", error);
            if (error.IsError) return false;
            try
            {
                if (action == "search")
                {
                    error = UnknownXCPOnLINControlbox.Search4Slaves(out List<byte[]> slaves, comm.SerialPort, out EMultiDeviceErrors multi, out bool broadcast);
                    Show("search", error);
                    foreach (byte[] slave in slaves)
                        Console.WriteLine("  node " + slave[0] + " hash " + BitConverter.ToUInt32(slave, 1).ToString("X8"));
                    return !error.IsError && slaves.Count > 0;
                }
                if (action == "connect" && argument != null)
                {
                    // one node by its address (send PID, receive PID, node address), after the search
                    // that puts the adapter into LIN master mode; on CAN by its command and response
                    // identifiers (0x600 + 2n, 0x601 + 2n) behind the recognised adapter
                    byte node = byte.Parse(argument);
                    ControlBox box;
                    if (can)
                    {
                        GarroVik.Communication.Wrapper.Adapter.USB2LOGICdrive.Connect(comm.SerialPort);
                        box = new GarroVik.Communication.CAN.Base.UnknownXCPOnCANControlbox(comm.SerialPort, new byte[] { 0x06, (byte)(2 * node), 0x06, (byte)(2 * node + 1) });
                    }
                    else
                    {
                        UnknownXCPOnLINControlbox.Search4Slaves(out _, comm.SerialPort, out _, out _);
                        box = new UnknownXCPOnLINControlbox(comm.SerialPort, new byte[] { 8, 9, node });
                    }
                    error = box.Connect();
                    Show("connect node " + argument, error);
                    if (!error.IsError) Show("disconnect", box.Disconnect());
                    return !error.IsError;
                }

                EDevice device;
                if (can)
                {
                    // the adapter is recognised first, then the CAN boxes behind it are searched
                    Console.WriteLine("USB2LOGICdrive: " + GarroVik.Communication.Wrapper.Adapter.USB2LOGICdrive.Connect(comm.SerialPort) + " (" + comm.SerialPort.PortType + ")");
                    device = comm.GetConnectedDevice(EDeviceClasses.XCPOnCANDevices, false, out _);
                }
                else
                {
                    device = comm.GetConnectedDevice();
                }
                Console.WriteLine("device: " + device + ", control boxes: " + comm.ControlBoxes.Count);
                if (device == EDevice.None) return false;
                ControlBox cb = comm.ControlBox;
                if (action != "detect")
                {
                    error = cb.Connect();
                    Show("connect", error);
                    if (error.IsError) return false;
                }
                switch (action)
                {
                    case "detect":
                        return true;
                    case "connect":
                        Show("disconnect", error = cb.Disconnect());
                        return !error.IsError;
                    case "id":
                        return Id(cb, argument);
                    case "memory":
                        return Memory(cb);
                    case "commit":
                        return Commit(cb, argument == null ? (byte)42 : byte.Parse(argument));
                    case "production":
                        error = cb.ReadProductionData(out string production);
                        Show("production data", error);
                        Console.WriteLine("  " + production);
                        return !error.IsError;
                    case "s0":
                        Show("S0 reset", error = cb.SendS0ResetCommand());
                        Show("restart", cb.RestartDevice());
                        Console.WriteLine("  box resets: " + boxes.Sum(b => b.Resets) + ", S0: " + boxes.Sum(b => b.S0Resets));
                        return !error.IsError;
                    case "faults":
                        return Faults(cb, argument);
                    case "daq":
                        return Daq(cb, argument);
                    case "image":
                        return Image(cb, argument);
                    case "errors":
                        // an unknown user command (the box answers with an error packet), a write to
                        // its ID data (refused), then a read over a line that corrupts the box's frames
                        Show("user command 0x7E", cb.UserCommand(new byte[] { 0x7E }));
                        Show("write ID data", cb.Write(EDataLocation.ID, new byte[] { 1 }, 0x00, 1));
                        if (line != null) line.CorruptAnswers = true;
                        Show("read RAM over a disturbed line", error = cb.Read(EDataLocation.RAM, out _, SimControlBox.RAM_POSITION, 2));
                        return error.IsError;
                    case "dorterio":
                        return Dorterio(cb, port, boxes[0]);
                    default:
                        Console.WriteLine("unknown action " + action);
                        return false;
                }
            }
            finally
            {
                comm.Close();
            }
        }

        /// <summary>Version and ID data; item: the name of the ID item to read instead of the product name.</summary>
        private static bool Id(ControlBox cb, string item)
        {
            SCommunicationError error = cb.GetVersion(out StructVersionInfo info);
            Show("version", error);
            if (error.IsError) return false;
            Console.WriteLine("  firmware " + info.FirmwareVersion + ", bootloader " + info.BootloaderVersion + ", config " + info.ConfigVersion
                + ", diag " + info.DiagVersion + ", user command protocol " + info.UserCMDProtocolVersion);
            Console.WriteLine("  product type " + info.InternalProductType + ", bus " + info.BusType + ", unique ID hash " + info.UniqueIDHash.ToString("X8"));
            ECBIDData id = item == null ? ECBIDData.DISPLAYED_PRODUCT_NAME : (ECBIDData)Enum.Parse(typeof(ECBIDData), item);
            error = cb.ReadID(out byte[] name, id, 8);
            Show(item == null ? "product name" : "ID " + id, error);
            Console.WriteLine("  " + System.Text.Encoding.ASCII.GetString(name).TrimEnd('\0'));
            return !error.IsError;
        }

        private static bool Memory(ControlBox cb)
        {
            SCommunicationError error = cb.Read(EDataLocation.RAM, out byte[] ram, SimControlBox.RAM_POSITION, 6);
            Show("read RAM", error);
            if (error.IsError) return false;
            Console.WriteLine("  position " + BitConverter.ToUInt16(ram, 0) + ", current " + BitConverter.ToUInt16(ram, 2) + ", temperature " + BitConverter.ToInt16(ram, 4));
            error = cb.Read(EDataLocation.FACTORY_PARAMETER, out byte[] parameters, 0x10, 4);
            Show("read parameters", error);
            Console.WriteLine("  " + BitConverter.ToString(parameters));
            return !error.IsError;
        }

        /// <summary>Writes value into the parameter at image offset 0x10 (limits 0..100 in the box), commits, reads back.</summary>
        private static bool Commit(ControlBox cb, byte value)
        {
            SCommunicationError error = cb.Read(EDataLocation.FACTORY_PARAMETER, out byte[] before, 0x10, 1);
            Show("read parameter 0x10", error);
            Console.WriteLine("  before: " + before[0]);
            Show("begin download", error = cb.BeginParameterDownload(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION));
            if (error.IsError) return false;
            Show("write " + value, error = cb.Write(EDataLocation.FACTORY_PARAMETER, new[] { value }, 0x10, 1));
            if (error.IsError) return false;
            error = cb.ParameterCommit(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, true, out ControlBoxXCP.EXCPCommitErrors commit);
            Show("commit", error);
            Console.WriteLine("  commit result: " + commit);
            Show("read back", cb.Read(EDataLocation.FACTORY_PARAMETER, out byte[] after, 0x10, 1));
            Console.WriteLine("  after: " + after[0]);
            return !error.IsError;
        }

        /// <summary>Fault log read, decoded and cleared; entry: one entry number to read first.</summary>
        private static bool Faults(ControlBox cb, string entry)
        {
            SCommunicationError error;
            if (entry != null)
            {
                int length = 0;
                Show("read fault entry " + entry, error = cb.ReadFaultEntry(out byte[] data, int.Parse(entry), ref length));
                if (error.IsError) return false;
                Console.WriteLine("  " + BitConverter.ToString(data));
            }
            error = cb.ReadFaultEntries(out List<StructFaultEntry> faults);
            Show("read fault log", error);
            if (error.IsError) return false;
            foreach (StructFaultEntry fault in faults)
                Console.WriteLine("  #" + fault.CurrentFaultEntryNumber + ": fault " + fault.FaultNumber + " "
                    + (fault.DeviceClass == EDeviceClasses.XCPOnLINDevices ? ((LIN.DataTypes.Fault.EFaultNumberDiagDMS)fault.FaultNumber).ToString()
                        : fault.DeviceClass == EDeviceClasses.XCPOnCANDevices ? ((GarroVik.Communication.CAN.DataTypes.Fault.EFaultNumberDiagLOGICDrive)fault.FaultNumber).ToString()
                        : ((UART.DataTypes.Fault.EFaultNumberDiag)fault.FaultNumber).ToString())
                    + " (diag " + fault.DiagVersion + "), data " + BitConverter.ToString(fault.Data));
            Show("clear fault log", error = cb.ClearFaultMemory());
            cb.ReadNumberOfLoggedFaults(out int left);
            Console.WriteLine("  faults left: " + left);
            return !error.IsError;
        }

        /// <summary>
        /// PDP virtual handset on LIN: the adapter answers the box's key header (PID 34) with the
        /// handset's command and reports the box's DisplayHeight frames (PID 35); up for a second,
        /// release, down for half a second, release.
        /// </summary>
        private static bool Pdp(Communication comm, string port, SimControlBox box)
        {
            comm.PortName = port;
            if (!(comm.SerialPort is GarroVik.Communication.Wrapper.LIN.ISharedPortWrapperLIN lin))
            {
                Console.WriteLine("not a LIN port: " + port);
                return false;
            }
            var handset = new GarroVik.Communication.VirtualHandset.PDP.PDPVirtualHandsetLIN(lin)
            {
                SendPID = new byte[] { 34 },
                ReceivePID = new byte[] { 35 },
            };
            short height = -1;
            handset.ReceivedPackage += (sender, e) =>
            {
                if (handset.Parse(e.Data) is GarroVik.Communication.VirtualHandset.PDP.DataTypes.DisplayHeight shown) height = shown.Height;
            };
            SCommunicationError error = handset.Connect(port);
            Show("handset connect " + port, error);
            if (error.IsError) return false;
            SimLinBus.StartHandsetMaster(box, 34, 35);
            try
            {
                var group = GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups.MotorGroup1;
                System.Threading.Thread.Sleep(300);
                Console.WriteLine("  display height: " + height);
                Show("up", handset.SendUp(100, group, false, false));
                System.Threading.Thread.Sleep(1000);
                Show("release", handset.SendUp(100, group, true, false));
                System.Threading.Thread.Sleep(300);
                Console.WriteLine("  display height: " + height + ", box position " + box.Position);
                int top = box.Position;
                Show("down", handset.SendDown(100, group, false, false));
                System.Threading.Thread.Sleep(500);
                Show("stop", handset.StopCommandExecution());
                System.Threading.Thread.Sleep(300);
                Console.WriteLine("  display height: " + height + ", box position " + box.Position);
                return top > 500 && box.Position < top && height == box.Position;
            }
            finally
            {
                SimLinBus.StopHandsetMaster();
                handset.Disconnect();
            }
        }

        /// <summary>
        /// Factory image of the COMPACTneo family: built from PC values (FactoryPCtoFWConverter, with its
        /// MFT header), written to the box's image area (EEPROM 0x100), committed, read back and parsed
        /// (FactoryFWtoPCConverter).
        /// </summary>
        private static bool Image(ControlBox cb, string voltage)
        {
            const int C_IMAGE_AREA = 0x100;
            var pc = new GarroVik.Communication.UART.Parameter.COMAPCTneo_FactoryPCParameter_V100 { Mode = GarroVik.Communication.UART.Parameter.EDeviceMode.DUMMY, Voltage = voltage == null ? 0.7 : double.Parse(voltage, System.Globalization.CultureInfo.InvariantCulture) };
            if (!pc.Validate(out List<string> refused))
            {
                Console.WriteLine("  PC parameters refused: " + string.Join("; ", refused));
                return false;
            }
            var image = (GarroVik.Communication.UART.Parameter.COMAPCTneo_FactoryFWImage_V100)GarroVik.Communication.UART.Parameter.FactoryPCtoFWConverter<GarroVik.Communication.UART.Parameter.COMAPCTneo_FactoryPCParameter_V100>.ToFwImage(pc);
            Console.WriteLine("  built: " + image.RawData.Length + " bytes, MFT header valid " + image.ValidMFTHeader);
            SCommunicationError error;
            Show("begin download", error = cb.BeginParameterDownload(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION));
            if (error.IsError) return false;
            Show("write image", error = cb.Write(EDataLocation.FACTORY_PARAMETER, image.RawData, C_IMAGE_AREA, image.RawData.Length));
            if (error.IsError) return false;
            Show("commit", error = cb.ParameterCommit(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, true, out _));
            if (error.IsError) return false;
            Show("read image", error = cb.Read(EDataLocation.FACTORY_PARAMETER, out byte[] back, C_IMAGE_AREA, image.RawData.Length));
            if (error.IsError) return false;
            var read = new GarroVik.Communication.UART.Parameter.COMAPCTneo_FactoryFWImage_V100(back);
            var parsed = (GarroVik.Communication.UART.Parameter.COMAPCTneo_FactoryPCParameter_V100)GarroVik.Communication.UART.Parameter.FactoryFWtoPCConverter<GarroVik.Communication.UART.DataTypes.Parameter.FactoryFwImage>.ToPcParameters(read);
            Console.WriteLine("  read back: MFT header valid " + read.ValidMFTHeader + ", mode " + parsed.Mode + ", voltage " + parsed.Voltage.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) + " V");
            return read.ValidMFTHeader && parsed.Mode == pc.Mode;
        }

        /// <summary>DORTERIO virtual handset through XCP (UART box): up held for a second, then stop.</summary>
        private static bool Dorterio(ControlBox cb, string port, SimControlBox box)
        {
            if (!(cb is GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox xcp))
            {
                Console.WriteLine("not a UART XCP box");
                return false;
            }
            var handset = new GarroVik.Communication.VirtualHandset.DORTERIO.DORTERIOVirtualHandsetXCP(xcp, false);
            SCommunicationError error = handset.Connect(port);
            Show("handset connect", error);
            if (error.IsError) return false;
            int start = box.Position;
            DateTime end = DateTime.Now.AddSeconds(1);
            while (DateTime.Now < end && !(error = handset.SendMoveUpCmd(0)).IsError) System.Threading.Thread.Sleep(50);
            Show("up (held 1 s)", error);
            Show("stop", handset.SendStopMovement());
            System.Threading.Thread.Sleep(100);
            Show("read position", cb.Read(EDataLocation.RAM, out byte[] position, SimControlBox.RAM_POSITION, 2));
            Console.WriteLine("  position " + start + " -> " + BitConverter.ToUInt16(position, 0));
            Show("handset disconnect", handset.Disconnect());
            return BitConverter.ToUInt16(position, 0) > start;
        }

        /// <summary>A DAQ list of the box's position and time; address: where the position entry points instead.</summary>
        private static bool Daq(ControlBox cb, string address)
        {
            if (!(cb is ControlBoxXCP xcp))
            {
                Console.WriteLine("not an XCP box");
                return false;
            }
            SCommunicationError error = xcp.XCPGetDAQProcessorInfo(out ControlBoxXCP.StructGetDAQProcessorInfo processor);
            Show("DAQ processor info", error);
            if (error.IsError) return false;
            Console.WriteLine("  max DAQ lists " + processor.Max_DAQLists + ", events " + processor.Max_EventChannels);
            Show("free DAQ", xcp.XCPFreeDAQ());
            Show("alloc DAQ", xcp.XCPAllocDAQ(1));
            Show("alloc ODT", xcp.XCPAllocODT(0, 1));
            Show("alloc ODT entries", xcp.XCPAllocODTEntries(0, 0, 2));
            Show("set DAQ pointer", xcp.XCPSetDAQPtr(0, 0, 0));
            Show("write DAQ position", error = xcp.XCPWriteDAQ(new ControlBoxXCP.StructReadWriteDAQODTEntry { Address = address == null ? SimControlBox.RAM_POSITION : Convert.ToInt32(address, 16), DAQElementSize = 2, BitOffset = 0xFF }));
            if (error.IsError) return false;
            Show("write DAQ ticks", xcp.XCPWriteDAQ(new ControlBoxXCP.StructReadWriteDAQODTEntry { Address = SimControlBox.RAM_TICKS, DAQElementSize = 4, BitOffset = 0xFF }));
            Show("select list", xcp.XCPStartStopDAQList(ControlBoxXCP.EStartStopDAQList.SELECT, 0, out int firstPid));
            Show("start", error = xcp.XCPStartStopSynch(ControlBoxXCP.EStartStopSynchDAQList.START_SELECTED, true, false));
            System.Threading.Thread.Sleep(200);
            xcp.ReadDataAll(out ControlBoxXCP.StructBlockData[] blocks, out int count);
            Show("stop", xcp.XCPStartStopSynch(ControlBoxXCP.EStartStopSynchDAQList.STOP_ALL, false, true));
            Console.WriteLine("  first PID " + firstPid + ", packets " + count);
            foreach (var block in blocks.Take(5))
                Console.WriteLine("  " + BitConverter.ToString(block.DataBlock));
            return !error.IsError && count > 0;
        }
    }
}
