/*
 * Opens the named COM port directly through kernel32, reads its device control block, clears one
 * flag bit and writes the block back. It then closes the handle so that a later open can take the
 * port. On platforms other than Win32NT, or for a null or empty name, Execute returns at once.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;

namespace GarroVik.Communication.Wrapper.UART
{
    /// <summary>
    /// Clears the "abort on error" flag (fAbortOnError) in the DCB of a Windows COM port before the
    /// SerialPort opens it; some USB-to-serial drivers leave it set, and every read then fails after the
    /// first line error. Other systems have no such flag: nothing to do there.
    /// </summary>
    internal static class SerialPortFixer
    {
        /// <summary>
        /// This is the bit position of fAbortOnError in the packed Flags word, so 1 &lt;&lt; 14
        /// gives the mask 0x4000.
        /// </summary>
        private const int DCB_FLAG_ABORT_ON_ERROR = 14;
        /// <summary>
        /// GENERIC_READ combined with GENERIC_WRITE.
        /// </summary>
        private const uint GENERIC_READ_WRITE = 0xC0000000;
        private const int OPEN_EXISTING = 3;

        /// <summary>
        /// Field order and sizes follow the Win32 DCB. The one-bit fields share the Flags int, so
        /// the layout must not change.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct DCB
        {
            public int DCBlength;
            public int BaudRate;
            public int Flags;
            public short wReserved;
            public short XonLim;
            public short XoffLim;
            public byte ByteSize;
            public byte Parity;
            public byte StopBits;
            public byte XonChar;
            public byte XoffChar;
            public byte ErrorChar;
            public byte EofChar;
            public byte EvtChar;
            public short wReserved1;
        }

        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern SafeFileHandle CreateFile(string lpFileName, uint dwDesiredAccess, int dwShareMode, IntPtr securityAttrs, int dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool GetCommState(SafeFileHandle hFile, ref DCB lpDcb);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool SetCommState(SafeFileHandle hFile, ref DCB lpDcb);

        public static void Execute(string sPortName)
        {
            if (Environment.OSVersion.Platform != PlatformID.Win32NT || string.IsNullOrEmpty(sPortName))
            {
                return;
            }
            // The \\.\ device prefix also reaches ports named above COM9. Share mode 0 asks for
            // exclusive access, so a port already open elsewhere yields an invalid handle and the
            // IOException below.
            using (SafeFileHandle oHandle = CreateFile(@"\\.\" + sPortName, GENERIC_READ_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero))
            {
                if (oHandle.IsInvalid)
                {
                    throw new IOException("Cannot open " + sPortName, Marshal.GetLastWin32Error());
                }
                DCB oDcb = new DCB();
                // GetCommState needs DCBlength set to the struct size before the call.
                oDcb.DCBlength = Marshal.SizeOf(oDcb);
                // If the state cannot be read, the port is left unchanged and no error is raised.
                if (GetCommState(oHandle, ref oDcb))
                {
                    oDcb.Flags &= ~(1 << DCB_FLAG_ABORT_ON_ERROR);
                    SetCommState(oHandle, ref oDcb);
                }
            }
        }
    }
}
