// Stand-in for the USB2LOGICdrive adapter with XCP-on-CAN control boxes behind it: like
// SimSerialPort it serves a pseudo-terminal linked as a COM name, and speaks the adapter's serial
// protocol as the library (002, Wrapper/Adapter/USB2LOGICdrive.cs, CAN/Base) sends it:
//  - adapter commands 0xCF, command, parameters, checksum (low byte of the sum): mode switch, filter,
//    HS bus mode, system wake-up are answered 0xCF 0xFC; connect is answered "usb2logicdrive";
//  - CAN frames 0x42, CAN identifier (2 bytes), length, data, checksum. A frame to the broadcast
//    identifier 0x03E0 with GET_SLAVE_ID (0xF2 0xFF 'X' 'C' 'P' mode) is answered by every box with
//    its response identifier and [0xFF 'X' 'C' 'P' 0 0 command identifier] ('XCP' inverted for mode 1);
//    a frame to a box's command identifier goes to that box (SimControlBox) and its answer comes
//    back under its response identifier.
// Box n (its NodeAddress) listens on 0x0600 + 2n and answers on 0x0601 + 2n.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public class SimUsb2LogicDrive : SimSerialPort
    {
        private const byte ADAPTER = 0xCF, CAN_FRAME = 0x42;
        private static readonly byte[] OK = { ADAPTER, 0xFC };
        private static readonly Dictionary<byte, int> commandLength = new Dictionary<byte, int>
        {
            { 0x01, 4 }, { 0x02, 5 }, { 0x03, 4 }, { 0x04, 3 }, { 0x05, 6 }, { 0x06, 4 }, { 0x42, 5 },
        };

        public List<SimControlBox> Boxes { get; }
        /// <summary>Adapter mode (command 0x03); in its HS bootloader mode (5) all but its own commands go to the HS bus (a box's or the handset's PIC bootloader).</summary>
        private byte mode;
        /// <summary>A handset on the HS bus (SimHsTouch): in the HS bus mode (2) all but the adapter's own commands go to it.</summary>
        public SimHsTouch Handset { get; set; }
        /// <summary>A power supply on the HS bus (SimPowerSupply, SimAccessoryPowerSupply.cs), answering in the HS bus mode like a handset; in the PS bootloader mode (6) all but the adapter's own commands go to its LD bootloader.</summary>
        public SimPowerSupply PowerSupply { get; set; }

        public SimUsb2LogicDrive(IEnumerable<SimControlBox> boxes, string portName) : base(portName)
        {
            Boxes = boxes.ToList();
            thread.Start();
        }

        private static (byte, byte) CommandId(SimControlBox box) => (0x06, (byte)(2 * box.NodeAddress));
        private static (byte, byte) ResponseId(SimControlBox box) => (0x06, (byte)(2 * box.NodeAddress + 1));

        protected override void Cycle()
        {
            foreach (SimControlBox box in Boxes) box.Tick();
            foreach (SimControlBox box in Boxes.Where(b => b.DaqRunning))
                foreach (byte[] dto in box.SampleDaq()) Reply(box, dto);
        }

        protected override void Frames()
        {
            while (received.Count > 0)
            {
                if (mode == 5 && !AdapterCommand())
                {
                    SimPICBootloader.HsBus(Boxes.Select(b => b.Bootloader).Append(Handset?.Bootloader), received[0], Write);
                    received.RemoveAt(0);
                    continue;
                }
                if (mode == 2 && (Handset != null || PowerSupply != null) && !AdapterCommand())
                {
                    // HS bus mode: the handset, else the power supply, gets each byte
                    byte[] answer = Handset != null ? Handset.Receive(received[0]) : PowerSupply.Receive(received[0]);
                    received.RemoveAt(0);
                    if (answer != null) Write(answer);
                    continue;
                }
                if (mode == 6 && PowerSupply != null && !AdapterCommand())
                {
                    // PS bootloader mode: the bus goes to the power supply's LD bootloader while it runs
                    if (!PowerSupply.Bootloader.Active) { received.RemoveAt(0); continue; }
                    int used = PowerSupply.Bootloader.Take(received, out byte[] reply);
                    if (used == 0) return;                // the rest of the command is still to come
                    received.RemoveRange(0, used);
                    if (reply != null) Write(reply);
                    continue;
                }
                int length;
                if (received[0] == ADAPTER && received.Count >= 2)
                    length = commandLength.TryGetValue(received[1], out int n) ? n : 0;
                else if (received[0] == CAN_FRAME && received.Count >= 4)
                    length = received[3] + 5;
                else if (received[0] == ADAPTER || received[0] == CAN_FRAME)
                    return;                              // the rest of the frame is still to come
                else
                    length = 0;
                if (length == 0) { received.RemoveAt(0); continue; }   // not a frame start: skipped
                if (received.Count < length) return;
                byte[] frame = received.Take(length).ToArray();
                received.RemoveRange(0, length);
                if (frame[length - 1] != Checksum(frame, length - 1)) continue;
                if (frame[0] == ADAPTER) Adapter(frame);
                else Can(frame);
            }
        }

        /// <summary>A whole adapter command at the start of what was received, its checksum fitting (the adapter's commands arrive in one piece).</summary>
        private bool AdapterCommand()
        {
            int length = received[0] == ADAPTER && received.Count >= 2 && commandLength.TryGetValue(received[1], out int n) ? n : 0;
            return length > 0 && received.Count >= length && received[length - 1] == Checksum(received.Take(length).ToArray(), length - 1);
        }

        private void Adapter(byte[] frame)
        {
            if (frame[1] == 0x03) mode = frame[2];
            Write(frame[1] == 0x04 ? System.Text.Encoding.ASCII.GetBytes("usb2logicdrive") : OK);
        }

        private void Can(byte[] frame)
        {
            byte[] data = frame.Skip(4).Take(frame[3]).ToArray();
            if (frame[1] == 0x03 && frame[2] == 0xE0)
            {
                if (data.Length == 6 && data[0] == 0xF2 && data[1] == 0xFF && data[2] == 'X' && data[3] == 'C' && data[4] == 'P')
                    foreach (SimControlBox box in Boxes.Where(b => b.Answering && b.Bootloader?.Active != true))   // XCP runs in the application only
                    {
                        var (hi, lo) = CommandId(box);
                        byte[] xcp = data[5] == 1 ? new byte[] { 0xA7, 0xBC, 0xAF } : new byte[] { 0x58, 0x43, 0x50 };
                        Reply(box, new byte[] { 0xFF, xcp[0], xcp[1], xcp[2], 0, 0, hi, lo });
                    }
                return;
            }
            // a box in its bootloader takes the frames on its bootloader identifier
            if (SimBootloaderOnCan.Received(Boxes, frame[1], frame[2], data, out List<byte[]> replies)) { replies.ForEach(Write); return; }
            SimControlBox target = Boxes.FirstOrDefault(b => CommandId(b) == (frame[1], frame[2]));
            byte[] answer = target?.Handle(data);
            if (answer != null) Reply(target, answer);
        }

        private void Reply(SimControlBox box, byte[] data)
        {
            var (hi, lo) = ResponseId(box);
            byte[] frame = new byte[] { CAN_FRAME, hi, lo, (byte)data.Length }.Concat(data).Concat(new byte[1]).ToArray();
            frame[frame.Length - 1] = (byte)(Checksum(frame, frame.Length - 1) ^ (CorruptAnswers ? 0x5A : 0));
            Write(frame);
        }
    }
}
