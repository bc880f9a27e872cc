// Stand-in for the serial cable to a UART control box: a pseudo-terminal whose far end this class
// serves, reachable under a "COMn" name (a symbolic link to the terminal in the working folder,
// which Mono's SerialPort opens as a relative path). It reads the XCP-on-UART frames the library
// sends ([length][command packet][checksum: low byte of the sum]), hands each good frame to the
// simulated box (SimControlBox) and writes its answer framed the same way; while DAQ lists run,
// it sends the box's data packets once per DAQ cycle. Mono sets the DTR/RTS lines of a port it opens,
// which a pseudo-terminal refuses: libptyserial.so (pty_modem_shim.c, LD_PRELOAD) answers those
// requests for it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace ControlBoxSim
{
    public class SimSerialPort : IDisposable
    {
        [DllImport("libc", SetLastError = true)] private static extern int posix_openpt(int flags);
        [DllImport("libc", SetLastError = true)] private static extern int grantpt(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int unlockpt(int fd);
        [DllImport("libc")] private static extern IntPtr ptsname(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int open(string path, int flags);
        [DllImport("libc", SetLastError = true)] private static extern int close(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int poll(ref PollFd fds, uint nfds, int timeout);
        [DllImport("libc", SetLastError = true)] private static extern IntPtr read(int fd, byte[] buf, IntPtr count);
        [DllImport("libc", SetLastError = true)] private static extern IntPtr write(int fd, byte[] buf, IntPtr count);
        [DllImport("libc")] private static extern int tcgetattr(int fd, byte[] termios);
        [DllImport("libc")] private static extern int tcsetattr(int fd, int when, byte[] termios);
        [DllImport("libc")] private static extern void cfmakeraw(byte[] termios);
        [DllImport("libc", SetLastError = true)] private static extern int symlink(string target, string link);

        [StructLayout(LayoutKind.Sequential)]
        private struct PollFd { public int fd; public short events; public short revents; }

        private const int O_RDWR = 2, O_NOCTTY = 0x100, POLLIN = 1;
        private readonly int master, slave;
        protected readonly Thread thread;
        private volatile bool running = true;
        /// <summary>Bytes received and not yet taken as a frame.</summary>
        protected readonly List<byte> received = new List<byte>();
        private DateTime lastConnect;

        public SimControlBox Box { get; }
        public string PortName { get; }
        public string Device { get; }

        /// <summary>Serves the box on a new pseudo-terminal linked as portName (e.g. "COM7") in the working folder.</summary>
        public SimSerialPort(SimControlBox box, string portName) : this(portName)
        {
            Box = box;
            thread.Start();
        }

        /// <summary>The pseudo-terminal and its link; serving begins with thread.Start().</summary>
        protected SimSerialPort(string portName)
        {
            PortName = portName;
            master = posix_openpt(O_RDWR | O_NOCTTY);
            if (master < 0 || grantpt(master) != 0 || unlockpt(master) != 0) throw new IOException("no pseudo-terminal");
            Device = Marshal.PtrToStringAnsi(ptsname(master));
            // the far end stays open here too, so reading never fails while the library has the port closed
            slave = open(Device, O_RDWR | O_NOCTTY);
            byte[] termios = new byte[128];
            tcgetattr(slave, termios);
            cfmakeraw(termios);
            tcsetattr(slave, 0, termios);
            if (File.Exists(portName) || Directory.Exists(portName) || IsLink(portName)) File.Delete(portName);
            if (symlink(Device, portName) != 0) throw new IOException("cannot link " + portName);
            thread = new Thread(Serve) { IsBackground = true, Name = "SimSerialPort " + portName };
        }

        private static bool IsLink(string path)
        {
            try { return (File.GetAttributes(path) & FileAttributes.ReparsePoint) != 0; } catch { return false; }
        }

        private void Serve()
        {
            byte[] buf = new byte[512];
            while (running)
            {
                var pfd = new PollFd { fd = master, events = POLLIN };
                int ready = poll(ref pfd, 1, 10);
                if (ready > 0 && (pfd.revents & POLLIN) != 0)
                {
                    int n = (int)read(master, buf, (IntPtr)buf.Length);
                    if (n > 0) { received.AddRange(buf.Take(n)); Frames(); }
                }
                Cycle();
            }
        }

        /// <summary>Once per cycle of the serving thread: the box runs on, the DAQ packets that are due go out.</summary>
        protected virtual void Cycle()
        {
            Box.Tick();
            if (Box.DaqRunning)
                foreach (byte[] dto in Box.SampleDaq()) Send(dto);
        }

        /// <summary>Takes the complete frames out of what was received; a frame with a bad checksum is dropped.</summary>
        protected virtual void Frames()
        {
            // a box in its bootloader speaks the bootloader's byte protocol (SimBootloader)
            for (int used; Box.Bootloader?.Active == true; received.RemoveRange(0, used))
            {
                if ((used = Box.Bootloader.Take(received, out byte[] reply)) == 0) return;
                if (reply != null) write(master, reply, (IntPtr)reply.Length);
            }
            while (received.Count > 0 && received.Count >= received[0] + 2)
            {
                int length = received[0];
                byte[] frame = received.Take(length + 2).ToArray();
                received.RemoveRange(0, length + 2);
                if (length == 0 || frame[length + 1] != Checksum(frame, length + 1)) continue;
                byte[] packet = frame.Skip(1).Take(length).ToArray();
                // the connect burst of a wake-up: one answer for the run of connects
                if (packet[0] == 0xFF && Box.Connected && (DateTime.Now - lastConnect).TotalMilliseconds < 50) continue;
                if (packet[0] == 0xFF) lastConnect = DateTime.Now;
                byte[] answer = Box.Handle(packet);
                if (answer != null) Send(answer);
            }
        }

        public static byte Checksum(byte[] data, int count)
        {
            int sum = 0;
            for (int i = 0; i < count; i++) sum += data[i];
            return (byte)sum;
        }

        protected void Write(byte[] bytes)
        {
            write(master, bytes, (IntPtr)bytes.Length);
        }

        private void Send(byte[] packet)
        {
            byte[] frame = new byte[packet.Length + 2];
            frame[0] = (byte)packet.Length;
            packet.CopyTo(frame, 1);
            frame[frame.Length - 1] = (byte)(Checksum(frame, frame.Length - 1) ^ (CorruptAnswers ? 0x5A : 0));
            Write(frame);
        }

        /// <summary>A disturbed line: the box's frames arrive with a wrong checksum.</summary>
        public bool CorruptAnswers { get; set; }

        public void Dispose()
        {
            running = false;
            thread.Join(1000);
            close(slave);
            close(master);
            try { if (IsLink(PortName)) File.Delete(PortName); } catch (IOException) { }
        }
    }
}
