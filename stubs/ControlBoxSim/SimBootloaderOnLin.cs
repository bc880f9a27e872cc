// Stand-in for the bootloader channel of the LIN bus (part of stubs/ControlBoxSim, called by SimLinBus):
// a master frame on PID 0x0A (a MISADEX command, or an XModem block as one long frame) goes, its
// checksum checked, to each box whose bootloader (SimMISADEXBootloader on LIN) runs; their answer is
// the frame of the next PID 0x0B header (boxes that answer at once collide on the wired-AND bus).
// Bytes without a break (the adapter switched to UART mode) go to a box's LD or Cypress bootloader.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ControlBoxSim
{
    public static class SimBootloaderOnLin
    {
        public const byte PID_SEND = 0x0A, PID_REQUEST = 0x0B;
        private static byte[] answer;

        /// <summary>A complete frame on PID_SEND: its data bytes and the checksum as the last byte.</summary>
        internal static void Received(IList<SimControlBox> boxes, byte pid, IList<byte> frame)
        {
            answer = null;
            if (frame.Count < 2) return;
            byte[] data = frame.Take(frame.Count - 1).ToArray();
            if (frame[frame.Count - 1] != SimLinBus.Checksum(pid, data)) return;   // a corrupted frame is ignored
            foreach (SimControlBox box in boxes)
            {
                if (!(box.Bootloader is SimMISADEXBootloader bootloader)) continue;
                byte[] reply = bootloader.Lin((byte[])data.Clone());
                if (reply == null) continue;
                byte[] next = new byte[9];
                Array.Copy(reply, next, 8);
                next[8] = SimLinBus.Checksum(SimLinBus.ProtectedId(PID_REQUEST), next.Take(8).ToList());
                answer = answer == null ? next : answer.Zip(next, (a, b) => (byte)(a & b)).ToArray();
            }
        }

        private static readonly List<byte> uart = new List<byte>();

        /// <summary>
        /// Bytes outside a LIN frame (no break: the adapter in UART mode) go to a box whose LD or
        /// Cypress bootloader runs; its answers follow them on the bus (null: no such box).
        /// </summary>
        internal static byte[] Uart(IList<SimControlBox> boxes, IList<byte> bytes)
        {
            SimBootloader bootloader = boxes.Select(b => b.Bootloader).FirstOrDefault(b => (b is SimLDBootloader || b is SimCypressBootloader) && b.Active);
            if (bootloader == null) return null;
            uart.AddRange(bytes);
            var replies = new List<byte>();
            int used;
            while (uart.Count > 0 && (used = bootloader.Take(uart, out byte[] reply)) > 0)
            {
                uart.RemoveRange(0, used);
                if (reply != null) replies.AddRange(reply);
            }
            return replies.ToArray();
        }

        /// <summary>The answer frame for a PID_REQUEST header (once), or null.</summary>
        internal static byte[] Answer()
        {
            byte[] a = answer;
            answer = null;
            return a;
        }
    }
}
