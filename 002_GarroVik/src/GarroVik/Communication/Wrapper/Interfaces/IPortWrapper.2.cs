using System.IO.Ports;
using System.Text;
using GarroVik.Communication.Wrapper.Base.DataTypes;


namespace GarroVik.Communication.Wrapper.Interfaces
{
    /// <summary>
    /// Basic Interface for all communcuation drivers
    /// Extends IPortIdentifier
    /// </summary>
    public interface IPortWrapper : IPortIdentifier
    {
        /// <summary>
        /// Must match the PortType of the wrapper, e.g. the USB2LD modes for USB2LOGICDRIVE.
        /// </summary>
        EPortMode ActivePortMode
        {
            get;
            set;
        }

        /// <summary>
        /// Hides the read-only PortName of IPortIdentifier with a settable one. Casting to
        /// IPortIdentifier gives only the getter.
        /// </summary>
        string PortName
        {
            get;
            set;
        }

        bool IsOpen
        {
            get;
        }

        /// <summary>
        /// Gets or sets the serial baud rate.
        /// The baud rate for the System.IO.Ports.SerialPort.
        /// </summary>
        int BaudRate
        {
            get;
            set;
        }

        int DataBits
        {
            get;
            set;
        }

        Parity Parity
        {
            get;
            set;
        }

        StopBits StopBits
        {
            get;
            set;
        }

        bool DtrEnable
        {
            get;
            set;
        }

        byte ParityReplace
        {
            get;
            set;
        }

        Encoding Encoding
        {
            get;
            set;
        }

        int BytesToRead
        {
            get;
        }

        /// <summary>
        /// The number of milliseconds before a time-out occurs when a read operation does not finish,
        /// or -1 if infinite timeout
        /// </summary>
        int ReadTimeout
        {
            get;
            set;
        }

        /// <summary>
        /// The number of milliseconds before a time-out occurs when a write operation does not finish,
        /// or -1 to never time-out.
        /// </summary>
        int WriteTimeout
        {
            get;
            set;
        }

        int ReadBufferSize
        {
            get;
            set;
        }

        int WriteBufferSize
        {
            get;
            set;
        }
            
        /// <summary>
        /// Opens the connection to this port.
        /// </summary>
        void Open();
           
        /// <summary>
        /// Stream.Close is called. The connection to this port is closed
        /// </summary>
        void Close();

        void DiscardInBuffer();

        void DiscardOutBuffer();

        /// <summary>
        /// Returns a list of plugged-in port names
        /// </summary>
        /// <returns>port name list</returns>
        string[] GetPortNames();

        string[] GetAvailablePorts();

        int Read(out byte[] buffer, int offset, int count);

        int Read(out char[] buffer, int offset, int count);

        /// <summary>
        /// Address-based overloads are for bus wrappers that address a node. A plain serial port
        /// has no address.
        /// </summary>
        int Read(byte[] address, out byte[] buffer, int offset, int count);

        byte ReadByte();

        void Write(byte[] buffer, int offset, int count);

        void Write(char[] buffer, int offset, int count);

        int Write(byte[] address, byte[] buffer, int offset, int count);

        /// <summary>
        /// Writes and then reads in one call, so no other traffic can come between request and
        /// reply. The int returned is a count or a status code, set by the implementation.
        /// </summary>
        int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount);

        int Identify();
    }
}
