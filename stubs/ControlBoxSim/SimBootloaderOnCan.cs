// Stand-in for the bootloader channel on CAN (part of stubs/ControlBoxSim, called by SimUsb2LogicDrive):
// box n's LD bootloader (SimLDBootloader) takes the CAN frames on identifier 0x0020 + n; their data,
// one frame after the other, carry the bootloader's byte protocol (a command, or a page command split
// over frames of up to 8 bytes), and each answer goes back as one frame on identifier 0x0010 + n.
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public static class SimBootloaderOnCan
    {
        private const byte CAN_FRAME = 0x42;
        private static readonly Dictionary<SimControlBox, List<byte>> received = new Dictionary<SimControlBox, List<byte>>();

        /// <summary>
        /// A CAN frame from the adapter: false when no running bootloader listens on its identifier; else
        /// its data are taken and replies holds the adapter frames of the answers.
        /// </summary>
        internal static bool Received(IEnumerable<SimControlBox> boxes, byte idHi, byte idLo, byte[] data, out List<byte[]> replies)
        {
            replies = new List<byte[]>();
            SimControlBox box = boxes.FirstOrDefault(b => b.Bootloader is SimLDBootloader && b.Bootloader.Active && idHi == 0x00 && idLo == 0x20 + b.NodeAddress);
            if (box == null) return false;
            if (!received.TryGetValue(box, out List<byte> bytes)) received[box] = bytes = new List<byte>();
            bytes.AddRange(data);
            for (int used; bytes.Count > 0 && (used = box.Bootloader.Take(bytes, out byte[] answer)) > 0; bytes.RemoveRange(0, used))
            {
                if (answer == null) continue;
                byte[] frame = new byte[] { CAN_FRAME, 0x00, (byte)(0x10 + box.NodeAddress), (byte)answer.Length }.Concat(answer).Concat(new byte[1]).ToArray();
                frame[frame.Length - 1] = SimSerialPort.Checksum(frame, frame.Length - 1);
                replies.Add(frame);
            }
            return true;
        }
    }
}
