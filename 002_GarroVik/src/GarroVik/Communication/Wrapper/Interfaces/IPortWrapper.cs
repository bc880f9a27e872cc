using System.Text;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using System.IO.Ports;

namespace GarroVik.Communication.Wrapper.Interfaces
{
    /// <summary>
    /// This Interface defines the method that can be invoked on the wrapper for the port dll
    /// </summary>
    public interface IPortWrapper:IPortIdentifier
    {
        #region Properties

        /// <summary>
        /// EPortMode.NONE is the invalid mode and also the enum's zero value.
        /// </summary>
        EPortMode ActivePortMode { get; set; }

        /// <summary>
        /// Gets or sets the port to use (for example, COM1)
        /// </summary>
        new string PortName { get; set; }

        /// <summary>
        /// Gets a value indicating the open or closed status of the System.IO.Ports.SerialPort object.
        /// </summary>
        bool IsOpen { get; }

        /// <summary>
        /// Gets or sets the serial baud rate.
        /// </summary>
        int BaudRate { get; set; }

        /// <summary>
        /// Gets or sets the standard length of data bits per byte.
        /// </summary>
        int DataBits { get; set; }

        /// <summary>
        /// Gets or sets the parity-checking protocol.
        /// </summary>
        Parity Parity { get; set; }

        /// <summary>
        /// Gets or sets the standard number of stopbits per byte.
        /// </summary>
        StopBits StopBits { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to enable the Data Terminal Ready (DTR) signal during serial communication.
        /// </summary>
        bool DtrEnable { get; set; }

        /// <summary>
        /// ParityReplace and Encoding mirror the System.IO.Ports.SerialPort members of the same
        /// names.
        /// </summary>
        byte ParityReplace { get; set; }

        System.Text.Encoding Encoding { get; set; }

        int BytesToRead { get; }

        int ReadTimeout { get; set; }

        int WriteTimeout { get; set; }

        int ReadBufferSize { get; set; }

        int WriteBufferSize { get; set; }

        #endregion

        #region Methods
        /// <summary>
        /// Opens a new serial port connection.
        /// </summary>
        void Open();

        /// <summary>
        /// Closes the port connection, sets the System.IO.Ports.SerialPort.IsOpen property to false, and disposes of the internal System.IO.Stream object
        /// </summary>
        void Close();

        void DiscardInBuffer();

        void DiscardOutBuffer();

        /// <summary>
        /// Returns an array of serial port names.
        /// </summary>
        string[] GetPortNames();

        string[] GetAvailablePorts();

        /// <summary>
        /// buffer is an out parameter, so the caller cannot pass in a preallocated array. The
        /// variable receives whatever array the method assigns.
        /// </summary>
        int Read(out byte[] buffer, int offset, int count);

        int Read(out char[] buffer, int offset, int count);

        /// <summary>
        /// Same out-buffer rule as above, with a target address added. The int result is the only
        /// count the caller gets back.
        /// </summary>
        int Read(byte[] address, out byte[] buffer, int offset, int count);

        byte ReadByte();

        void Write(byte[] buffer, int offset, int count);

        void Write(char[] buffer, int offset, int count);

        /// <summary>
        /// Unlike the other Write overloads, the address variant returns an int.
        /// </summary>
        int Write(byte[] address,byte[] buffer, int offset, int count);

        /// <summary>
        /// Writes a byte array to the serial port and read's the answer (optional) in a single transaction
        /// </summary>
        /// <param name="WriteBuffer">The byte array that contains the data to write</param>
        /// <param name="ReadBuffer">The byte array that should be filled with the readed data</param>
        int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount);

        int Identify();
        #endregion

    }
}
