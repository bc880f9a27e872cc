/*
 * An IPortWrapper that has no device behind it. The port type is UNKNOWN, and the port never
 * reports being open or having bytes to read. Every read returns -1 with an empty buffer, every
 * write that returns a count gives -1, and the void writes and discards do nothing. The settings
 * are plain stored properties that affect nothing, and closing only resets the active mode.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO.Ports;
using System.Text;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Wrapper.Base
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DummyPortWrapper: PortIdentifier, IPortWrapper
    {
        public override EPortType PortType
        {
            get { return EPortType.UNKNOWN; }
        }

        public EPortMode ActivePortMode { get; set; }
        public override string PortName { get; set; }
        /// <summary>
        /// Stays false even after Open, so code that checks IsOpen treats this port as closed.
        /// </summary>
        public bool IsOpen    { get { return false; } }
        public int BaudRate { get; set; }
        public int DataBits { get; set; }
        public bool DtrEnable { get; set; }
        public Parity Parity { get; set; }
        public StopBits StopBits { get; set; }
        public byte ParityReplace { get; set; }
        public Encoding Encoding { get; set; }
        public void DiscardInBuffer()
        {
        }
        public void DiscardOutBuffer()
        {
        }
        public int ReadBufferSize { get; set; }
        public int WriteBufferSize { get; set; }
        public int ReadTimeout { get; set; }
        public int WriteTimeout { get; set; }
        /// <summary>
        /// Always 0, so a caller that polls this value until enough bytes arrive waits until its
        /// own time limit runs out.
        /// </summary>
        public int BytesToRead { get { return 0; } }

        public void Open()
        {
        }
        public void Close()
        {
            // Resetting the mode is the only effect of closing.
            ActivePortMode = EPortMode.NONE;
        }
        public string[] GetAvailablePorts()
        {
            return new string[0];
        }
        public string[] GetPortNames()
        {
            return new string[0];
        }
        /// <summary>
        /// Returns -1 with an empty array; a caller that indexes the buffer without checking the
        /// count gets an index exception.
        /// </summary>
        public int Read(out byte[] buffer, int offset, int count)
        {
            buffer = new byte[0];
            return -1;
        }
        public int Read(out char[] buffer, int offset, int count)
        {
            buffer = new char[0];
            return -1;
        }
        public int Read(byte[] address, out byte[] buffer, int offset, int count)
        {
            buffer = new byte[0];
            return -1;
        }
        public byte ReadByte()
        {
            return 0;
        }

        public void Write(byte[] buffer, int offset, int count)
        {
        }
        public void Write(char[] buffer, int offset, int count)
        {
        }
        public int Write(byte[] address, byte[] buffer, int offset, int count)
        {
            return -1;
        }

        /// <summary>
        /// No data is exchanged; the read buffer is empty and the result is -1.
        /// </summary>
        public int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount)
        {
            ReadBuffer = new byte[0];
            return -1;
        }

        /// <summary>
        /// Always -1, the same failure value that the read and write members return.
        /// </summary>
        public int Identify()
        {
            return -1;
        }
    }
}
