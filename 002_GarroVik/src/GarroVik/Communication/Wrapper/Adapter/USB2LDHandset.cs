/*
 * Drives a serial adapter as an emulated handset, with every exchange going through the one port
 * wrapper passed to the constructor. Construction switches the adapter into handset-emulation mode
 * and sets an XCP receive filter through static USB2LOGICdrive calls. TransferData checks the
 * sizes, then calls TransferRawPacket up to four times until the reply has the expected length.
 * TransferRawPacket clears the port buffers, writes the request, waits for bytes and reads two
 * leading bytes, then either decodes an adapter error reply or reads the rest of the data packet.
 * WaitForBytesReceived polls the port's pending byte count in 5 ms steps for at most about 50 ms.
 */
using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Wrapper.Adapter
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class USB2LDHandset
    {
        #region Enumerations
        /// <summary>
        /// Error codes the adapter reports in the third byte of an error reply; the byte is cast
        /// directly, so a value outside this list still becomes an unnamed enum value.
        /// </summary>
        public enum EUSB2LogicDriveHSError : int
        {
            NONE_ERROR = 0x00,               // No Error
            WRONG_MODE = 0x01,               // Wrong Mode or HW-Settings
            WRONG_ARGUMENT = 0x02,           // Wrong Argument or Header
            TIMEOUT_ERROR = 0x03,            // Timeout unpack send data
            UNKNOW_ERROR = 0xFF              // Other Error
        }
        #endregion

        #region Fields
        /// <summary>
        /// The class never opens or closes this port; it only clears, writes and reads it.
        /// </summary>
        private IPortWrapper oSerialPort;
        #endregion

        #region Constructors and destructors
        public USB2LDHandset(IPortWrapper oSerialPort)
        {
            this.oSerialPort = oSerialPort;    
            // The result of the mode switch is not kept, so a caller that needs it must call
            // SetHandsetModeActive again.
            SetHandsetModeActive();
        }
        #endregion

        #region Methods
        public SCommunicationError InitSerialInterface()
        {
            return USB2LOGICdrive.InitSerialInterface(oSerialPort, 100, 100);
        }

        public SCommunicationError SetHandsetModeActive()
        {
            SCommunicationError vsErrorInfo;

            vsErrorInfo = USB2LOGICdrive.SwitchMode(oSerialPort, USB2LOGICdrive.EUSB2LogicDriveMode.USB2HSEMULATION_CANSNIFFER, USB2LOGICdrive.EUSB2LogicDriveHSBusMode.NONE);

            // The filter is set only when the mode switch succeeded, so the first error met is the
            // one returned.
            if (!vsErrorInfo.IsError)
            {
                vsErrorInfo = USB2LOGICdrive.SetFilter(oSerialPort, USB2LOGICdrive.EUSB2LogicDriveFilter.XCP_RX);
            }

            return vsErrorInfo;
        }

        /// <summary>
        /// The send count must be 0 to 255 and the receive count 0 to 254; anything else returns
        /// INVALID_PARAMETER before anything is written.
        /// </summary>
        public SCommunicationError TransferData(Byte[] aDataToSend, int iDataBytesToSend, out Byte[] aDataToReceive, int iDataBytesToReceive)
        {
            SCommunicationError vsErrorInfo = new SCommunicationError(0);
            Boolean vbTransferFaultFlag = false;

            // The out buffer is allocated before validation so that it is assigned on every return
            // path.
            aDataToReceive = new Byte[iDataBytesToReceive];

            if ((iDataBytesToSend < 0) || (iDataBytesToSend > 255))
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }
            if ((iDataBytesToReceive < 0) || (iDataBytesToReceive > 254))
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }

            // At most four attempts are made; a reply whose count differs from the expected length
            // leads to another attempt.
            for (int iRetry = 0; iRetry < 4; iRetry++)
            {
                // Sends only the first iDataBytesToSend bytes of the array.
                vsErrorInfo = TransferRawPacket(aDataToSend, iDataBytesToSend, out aDataToReceive, aDataToReceive.Length);

                // A count of zero ends the retries at once and returns that attempt's result
                // unchanged.
                if (vsErrorInfo.AffectedDataBytesOrElements == 0)
                {
                    // No response
                    return vsErrorInfo;
                }

                if (vsErrorInfo.AffectedDataBytesOrElements != aDataToReceive.Length)
                {
                    vbTransferFaultFlag = true;
                }
                else
                {
                    vbTransferFaultFlag = false;
                    break;
                }
            }

            // An error from the last attempt takes priority over the timeout report below.
            if (vsErrorInfo.IsError)
                return vsErrorInfo;

            // For example, when 8 bytes are expected and all four attempts report some other
            // non-zero count, TIMEOUT is returned.
            if (vbTransferFaultFlag)
            {
                // Response timeout
                return new SCommunicationError(ECommunicationError.TIMEOUT);
            } 
            return vsErrorInfo;
        }

        /// <summary>
        /// Sends one request and reads one reply: two leading bytes, then either one error-code
        /// byte or the remaining bytes up to iBytesToReceive.
        /// </summary>
        internal SCommunicationError TransferRawPacket(Byte[] aPacketToSend, int iBytesToSend, out Byte[] aPacketToReceive, int iBytesToReceive)
        {
            SPacketInfo vsPacketInfo = new SPacketInfo(EDeviceClasses.None);
            // The first two bytes of a reply are read before it is known whether the reply is an
            // error or data.
            int viMinApplicationByteReceive = 2;

            byte[] viBytesReceived = new byte[3];
            aPacketToReceive = new Byte[iBytesToReceive];
            try
            {
                // Daten an den Adapter senden und Antwort holen
                oSerialPort.DiscardInBuffer();
                // Both buffers are cleared so that leftover bytes from an earlier exchange are not
                // read as part of this reply.
                oSerialPort.DiscardOutBuffer();
                oSerialPort.Write(aPacketToSend, 0, iBytesToSend);
                // The wait result is ignored, so after a timeout the read still runs, and its
                // short count is what reports the failure.
                WaitForBytesReceived(viMinApplicationByteReceive);

                //Read Leading characters
                if (oSerialPort.Read(out viBytesReceived, 0, 2) < 2) return new SCommunicationError(ECommunicationError.INVALID_RESPONSE);

                // Error Message vom TransceiverAdapter    
                if (viBytesReceived[1] == 0xFE)
                {
                    // 0xFE in the second byte marks an adapter error reply; for example, bytes xx
                    // FE 03 give DRIVER_FAULT with TIMEOUT_ERROR as the specifier.
                    WaitForBytesReceived(1);
                    // On an error reply the caller receives null, not a buffer.
                    aPacketToReceive = null;
                    oSerialPort.Read(out viBytesReceived, 2, 1);
                    vsPacketInfo.RawDataPacket = viBytesReceived;
                    vsPacketInfo.PacketType = EPacketType.ERROR_MESSAGE;
                    vsPacketInfo.ErrorCode = (EUSB2LogicDriveHSError)viBytesReceived[2];

                    return new SCommunicationError(ECommunicationError.DRIVER_FAULT, new SCommunicationError.SErrorSpecifier<EUSB2LogicDriveHSError>((EUSB2LogicDriveHSError)viBytesReceived[2]), vsPacketInfo);
                }

                // Datenpaket
                WaitForBytesReceived(iBytesToReceive - viMinApplicationByteReceive);
                // Resizing keeps the two leading bytes; with iBytesToReceive 10, eight more bytes
                // are read and copied from index 2 of the returned buffer into indices 2 to 9.
                Array.Resize(ref viBytesReceived, iBytesToReceive);
                byte[] viRemainingBytes;
                if (oSerialPort.Read(out viRemainingBytes, 2, iBytesToReceive - 2) < iBytesToReceive - 2) return new SCommunicationError(ECommunicationError.INVALID_RESPONSE);
                Array.Copy(viRemainingBytes, 2, viBytesReceived, 2, iBytesToReceive - 2);
                aPacketToReceive = viBytesReceived;
                vsPacketInfo.PacketType = EPacketType.DATA_PACKET;

                // The count is the length of the buffer, which the reads above filled.
                return new SCommunicationError(ECommunicationError.NONE, viBytesReceived.Length);
            }
            catch (Exception e)
            {
                // Any exception from the port is turned into an OTHER error that carries the
                // exception.
                vsPacketInfo.PacketType = EPacketType.UNKNOWN;
                //undefined error
                return new SCommunicationError(ECommunicationError.OTHER, e);
            }
        }

        /// <summary>
        /// Returns the elapsed milliseconds (ticks are 100 ns, so dividing by 10000 gives ms), or
        /// -1 once 50 ms pass with too few bytes; a count of zero or less returns at once.
        /// </summary>
        private long WaitForBytesReceived(int iBytesToReceive)
        {
            // Zeitlimit in millisenkunden
            const int viTiemlimit = 50;
            const int viStepTime = 5;
            long viStime;
            viStime = DateTime.Now.Ticks;
            while (oSerialPort.BytesToRead < iBytesToReceive)
            {
                System.Threading.Thread.Sleep(viStepTime);
                if ((int)((DateTime.Now.Ticks - viStime) / 10000) >= viTiemlimit)
                {
                    // Time limit exceeded
                    return -1;
                }
            }
            return ((DateTime.Now.Ticks - viStime) / 10000);
        }
        #endregion
    }
}
