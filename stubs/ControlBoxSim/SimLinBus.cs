// Stand-in for control boxes on a LIN bus: plugs simulated boxes (SimControlBox) into the simulated
// LIN bus of the BabyLIN stand-in library (libBabyLIN.so, stubs/BabyLIN) through its slave seam
// SimLinBus_setSlave. It follows each frame (break, sync 0x55, protected identifier, 8 data bytes,
// enhanced checksum) and answers the headers the master sends:
//  - service channel (PID 4 command, PID 5 answer): node address + PING, XCP_ON, XCP_OFF, S0,
//    IDENTIFY, REASSIGN; the answer is node address, ACK/NACK, unique ID hash, flags; boxes that
//    share an address answer at once and collide (the bus carries the AND of their frames, so the
//    checksum fails); a broadcast (node 255) S0 resets every box;
//  - XCP (PID 8 command, PID 9 answer) for the one box whose XCP channel is on; while its DAQ lists
//    run, a PID 9 header with no answer pending gets the next DAQ packet.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace ControlBoxSim
{
    public static class SimLinBus
    {
        private const byte PID_SERVICE_SEND = 4, PID_SERVICE_REQUEST = 5, PID_XCP_SEND = 8, PID_XCP_REQUEST = 9;
        private const byte CMD_XCP_ON = 3, CMD_XCP_OFF = 4, CMD_PING = 5, CMD_REASSIGNED = 7, CMD_S0 = 10, CMD_IDENTIFY = 11;
        private const byte ACK = 255, NACK = 254, BROADCAST = 255;

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate int SlaveFn(int isBreak, IntPtr data, int len, IntPtr reply, int replyMax);

        [DllImport("BabyLIN")] private static extern void SimLinBus_setSlave(SlaveFn fn);
        [DllImport("BabyLIN")] private static extern void SimLinBus_attach(int listener, int on);
        [DllImport("BabyLIN")] private static extern void SimLinBus_break();
        [DllImport("BabyLIN")] private static extern void SimLinBus_write(byte[] data, int len);
        [DllImport("BabyLIN")] private static extern int SimLinBus_read(int listener, byte[] buf, int size, int timeoutMs);

        private const int MASTER_LISTENER = 2;
        private const byte PDP_UP = 0x00, PDP_DOWN = 0x01, PDP_RELEASE = 0x0B, PDP_DISPLAY_HEIGHT = 0x60;
        private static Thread master;
        private static volatile bool mastering;

        private static readonly List<SimControlBox> boxes = new List<SimControlBox>();
        private static readonly SlaveFn slave = OnBus;   // kept alive while registered
        private static int state;                        // 0 idle, 1 break, 2 sync, 3 frame data
        private static byte pid;
        private static readonly List<byte> frame = new List<byte>();
        private static byte[] serviceAnswer, xcpAnswer;
        private static readonly Queue<byte[]> daqPackets = new Queue<byte[]>();

        /// <summary>Puts the boxes on the bus (replacing those before); none takes them off.</summary>
        public static void Attach(params SimControlBox[] onBus)
        {
            lock (boxes)
            {
                boxes.Clear();
                boxes.AddRange(onBus);
                serviceAnswer = xcpAnswer = null;
                daqPackets.Clear();
                state = 0;
            }
            SimLinBus_setSlave(onBus.Length > 0 ? slave : null);
        }

        /// <summary>
        /// The box as LIN master of a PDP handset: every 20 ms it sends the header commandId, which the
        /// handset answers with its key ([any, 0, command, 0, 0, speed, state, motor groups]); while Up
        /// or Down is held (not released, still answered) the box drives, and after each cycle it sends
        /// its height as a DisplayHeight frame ([0, 0, 0x60, height high, low, percent, format, 0]) on statusId.
        /// </summary>
        public static void StartHandsetMaster(SimControlBox box, byte commandId, byte statusId)
        {
            StopHandsetMaster();
            SimLinBus_attach(MASTER_LISTENER, 1);
            mastering = true;
            master = new Thread(() =>
            {
                byte command = ProtectedId(commandId), status = ProtectedId(statusId);
                byte[] buf = new byte[64];
                while (mastering)
                {
                    SimLinBus_break();
                    SimLinBus_write(new byte[] { 0x55 }, 1);
                    SimLinBus_write(new[] { command }, 1);
                    // the bus carries sync, identifier, then the handset's 8 bytes and checksum
                    int n = SimLinBus_read(MASTER_LISTENER, buf, 11, 15);
                    byte[] key = buf.Skip(2).Take(8).ToArray();
                    bool answered = n == 11 && buf[1] == command && buf[10] == Checksum(command, key);
                    box.Drive = !answered || key[6] == PDP_RELEASE ? 0 : key[2] == PDP_UP ? 1 : key[2] == PDP_DOWN ? -1 : box.Drive;
                    box.Tick();
                    int height = box.Position;
                    byte[] frame = { 0, 0, PDP_DISPLAY_HEIGHT, (byte)(height >> 8), (byte)height, (byte)(height / 10), 0, 0 };
                    SimLinBus_break();
                    SimLinBus_write(new byte[] { 0x55 }, 1);
                    SimLinBus_write(new[] { status }.Concat(frame).Concat(new[] { Checksum(status, frame) }).ToArray(), 10);
                    SimLinBus_read(MASTER_LISTENER, buf, buf.Length, 5);
                    Thread.Sleep(20);
                }
            }) { IsBackground = true, Name = "SimLinBus handset master" };
            master.Start();
        }

        public static void StopHandsetMaster()
        {
            mastering = false;
            master?.Join(1000);
            master = null;
        }

        public static byte ProtectedId(byte id)
        {
            int b(int n) => (id >> n) & 1;
            int p0 = b(0) ^ b(1) ^ b(2) ^ b(4);
            int p1 = 1 - (b(1) ^ b(3) ^ b(4) ^ b(5));
            return (byte)(id | (p0 << 6) | (p1 << 7));
        }

        public static byte Checksum(byte protectedId, IList<byte> data)
        {
            int sum = protectedId;
            foreach (byte d in data) { sum += d; if (sum > 0xFF) sum -= 0xFF; }
            return (byte)~sum;
        }

        private static int OnBus(int isBreak, IntPtr data, int len, IntPtr reply, int replyMax)
        {
            try
            {
                lock (boxes)
                {
                    if (isBreak != 0) { state = 1; return 0; }
                    byte[] bytes = new byte[len];
                    Marshal.Copy(data, bytes, 0, len);
                    byte[] answer = state == 0 ? SimBootloaderOnLin.Uart(boxes, bytes) : null;   // UART mode: no break
                    foreach (byte b in answer == null ? bytes : new byte[0])
                    {
                        switch (state)
                        {
                            case 1: state = b == 0x55 ? 2 : 0; break;
                            case 2:
                                pid = b;
                                frame.Clear();
                                state = 0;
                                if ((b & 0x3F) == PID_SERVICE_SEND || (b & 0x3F) == PID_XCP_SEND) state = 3;
                                else if ((b & 0x3F) == SimBootloaderOnLin.PID_SEND) state = 4;   // a bootloader frame: the rest of this block
                                else answer = Header((byte)(b & 0x3F));
                                break;
                            case 3:
                                frame.Add(b);
                                if (frame.Count == 9) { state = 0; Received(); }
                                break;
                            case 4:
                                frame.Add(b);
                                break;
                        }
                    }
                    if (state == 4) { state = 0; SimBootloaderOnLin.Received(boxes, pid, frame); }
                    if (answer == null || answer.Length > replyMax) return 0;
                    Marshal.Copy(answer, 0, reply, answer.Length);
                    return answer.Length;
                }
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("SimLinBus: " + e);
                return 0;
            }
        }

        /// <summary>A master frame: checked, then handed to the service channel or the open XCP channel.</summary>
        private static void Received()
        {
            byte[] data = frame.Take(8).ToArray();
            if (frame[8] != Checksum(pid, data)) return;   // a corrupted frame is ignored, as by a LIN slave
            if ((pid & 0x3F) == PID_SERVICE_SEND) Service(data);
            else
            {
                SimControlBox box = boxes.FirstOrDefault(x => x.XcpOn && x.Answering);
                xcpAnswer = Frame(PID_XCP_REQUEST, box?.Handle(data));
            }
        }

        private static void Service(byte[] data)
        {
            serviceAnswer = null;
            if (data[0] == BROADCAST)
            {
                if (data[1] == CMD_S0) foreach (SimControlBox each in boxes) each.ServiceS0();
                return;   // nobody answers a broadcast
            }
            if (data[1] == CMD_XCP_ON)
                foreach (SimControlBox other in boxes.Where(x => x.NodeAddress != data[0])) other.XcpOn = false;
            // every box with that address answers; two at once collide on the wired-AND bus
            foreach (SimControlBox box in boxes.Where(x => x.NodeAddress == data[0] && x.Answering).ToList())
                serviceAnswer = Collide(serviceAnswer, Frame(PID_SERVICE_REQUEST, ServiceCommand(box, data)));
        }

        private static byte[] ServiceCommand(SimControlBox box, byte[] data)
        {
            byte node = box.NodeAddress;
            byte ack = ACK;
            switch (data[1])
            {
                case CMD_PING:
                case CMD_IDENTIFY:
                    break;
                case CMD_XCP_ON:
                    box.XcpOn = true;
                    break;
                case CMD_XCP_OFF:
                    box.XcpOn = false;
                    break;
                case CMD_S0:
                    box.ServiceS0();
                    break;
                case CMD_REASSIGNED:
                    if (boxes.Any(x => x != box && x.NodeAddress == data[2])) ack = NACK;
                    else box.NodeAddress = data[2];
                    break;
                default:
                    ack = NACK;
                    break;
            }
            byte[] hash = BitConverter.GetBytes(box.UniqueIdHash);
            // byte 6: ping extensions (bit 0 multicast supported: no; bit 1 XCP channel open)
            return new byte[] { node, ack, hash[0], hash[1], hash[2], hash[3], (byte)(box.XcpOn ? 2 : 0), 0 };
        }

        /// <summary>The answer frame for a request PID: 8 data bytes (padded) and the checksum.</summary>
        private static byte[] Frame(byte id, byte[] answer)
        {
            if (answer == null) return null;
            byte[] frame = new byte[9];
            Array.Copy(answer, frame, Math.Min(8, answer.Length));
            frame[8] = Checksum(ProtectedId(id), frame.Take(8).ToList());
            return frame;
        }

        /// <summary>Two slaves sending at once: a dominant (0) bit wins, so the bus carries the AND of both frames.</summary>
        private static byte[] Collide(byte[] a, byte[] b)
        {
            if (a == null) return b;
            return a.Zip(b, (x, y) => (byte)(x & y)).ToArray();
        }

        /// <summary>A header that asks the slaves for an answer: the answer frame, or null when none is due.</summary>
        private static byte[] Header(byte id)
        {
            byte[] answer = null;
            if (id == PID_SERVICE_REQUEST) { answer = serviceAnswer; serviceAnswer = null; }
            if (id == SimBootloaderOnLin.PID_REQUEST) answer = SimBootloaderOnLin.Answer();
            if (id == PID_XCP_REQUEST)
            {
                answer = xcpAnswer;
                xcpAnswer = null;
                SimControlBox box = boxes.FirstOrDefault(x => x.XcpOn);
                if (answer == null && box != null)
                {
                    if (daqPackets.Count == 0) foreach (byte[] p in box.SampleDaq()) daqPackets.Enqueue(p);
                    if (daqPackets.Count > 0) answer = Frame(PID_XCP_REQUEST, daqPackets.Dequeue());
                }
            }
            return answer;
        }
    }
}
