/*
 * Implements a UART transport for a bootloader; each command is a fixed 9-byte frame whose last
 * byte is a carry-folded checksum, and each flash package is a frame of any length plus a trailing
 * checksum, answered by a 9-byte reply. The port runs at 115200 baud, 8N1, with 200 ms default
 * timeouts. RecalcTimeoutForTranferData derives new timeouts from FlashBaudRate and the block size
 * and stores them on the port and in the fields. TransferFlashPackage115KBPageSize then sleeps for
 * whatever write timeout is in effect after every package. IsOnline probes the device by sending a
 * recognition command through TransferRawData.
 */
using System;
using System.Linq;
using System.IO.Ports;
using System.ComponentModel;
using System.Threading;
using System.Runtime.CompilerServices;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.BL;

namespace GarroVik.Communication.UART.BL
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownMISADEXBootloaderOnUART : UnknownMISADEXBootloader
    {
        /// <summary>
        /// Tag that prefixes every log entry written by this class.
        /// </summary>
        private static string C_DEBUG_NAME = "UNKNOWN_MISADEX_BL_UART";


        /// <summary>
        /// Instance logging entry point; it passes this object's Serial as the port and forwards
        /// the caller info, so entries show the original caller's location.
        /// </summary>
        private void ShowAndLogDebugMessage(string s,
                                   EDebugLevel iDebugLevel,
                                   Exception? e = null,
                                   [CallerFilePath] string filePath = "",
                                   [CallerMemberName] string memberName = "",
                                   [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s,
                                   iDebugLevel,
                                   Serial,
                                   e,
                                   filePath,
                                   memberName,
                                   callingLineNum);
        }

        /// <summary>
        /// Wraps a ready string in a Lazy so all logging ends in the single Lazy-based overload.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s,
                                   EDebugLevel iDebugLevel,
                                   IPortIdentifier port,
                                   Exception? e = null,
                                   [CallerFilePath] string filePath = "",
                                   [CallerMemberName] string memberName = "",
                                   [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s),
                                   iDebugLevel,
                                   port,
                                   e,
                                   filePath,
                                   memberName,
                                   callingLineNum);
        }

        /// <summary>
        /// Final funnel for this class's logging; the tag and the thread ID are only produced when
        /// the Value of each Lazy is read.
        /// </summary>
        private static
            void ShowAndLogDebugMessageStatic(Lazy<string> s,
                                              EDebugLevel iDebugLevel,
                                              IPortIdentifier port,
                                              Exception? e = null,
                                              [CallerFilePath] string filePath = "",
                                              [CallerMemberName] string memberName = "",
                                              [CallerLineNumber] int callingLineNum = -1)
        {
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME),
                                   new Lazy<string>(() => Communication.GetThreadID()),
                                   s,
                                   iDebugLevel,
                                   port,
                                   e,
                                   filePath,
                                   memberName,
                                   callingLineNum);
        }

        /// <summary>
        /// Builds "s : " plus a dash-separated hex dump of data, or "null|empty" when data has no
        /// bytes, inside the Lazy, so the dump only costs time when the message is read.
        /// </summary>
        private void ShowAndLogDebugMessage(string s,
                                   EDebugLevel iDebugLevel,
                                   byte[]? data,
                                   [CallerFilePath] string filePath = "",
                                   [CallerMemberName] string memberName = "",
                                   [CallerLineNumber] int callingLineNum = -1)
        {

            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty")),
                                   iDebugLevel,
                                   Serial,
                                   null,
                                   filePath,
                                   memberName,
                                   callingLineNum);

        }


        private const int WAIT_THREAD_SLEEP_TIME = 10;
        private const int RECEIVE_THREAD_SLEEP_TIME = 5;

        /// <summary>
        /// 200 ms default for reads and writes; it seeds the Flash timeout properties, both
        /// constructors and the default arguments of the static InitSerialInterface.
        /// </summary>
        private const int TIMEOUT_READ = 200;
        private const int TIMEOUT_WRITE = 200;

        private const int TIMEOUT_CONNECTION_CHECK = 100;
        private const int TIMEOUT_PARAMETER_COMMIT = 1000;

        private const int TRANSFER_RETRIES_RAW_PACKET = 0;
        private const int TRANSFER_RETRIES_DATA = 2;
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 5; ////IDENTIFY IC detection will fail if this parameter is higher

        private const int DISCONNECT_DELAY = 500;


        protected override int FlashDataRetries
        {
            get
            {
                // due to garrovik board hardware glitches, allow up to 3 retries on flashing
                return 3;
            }
        }

        #region Members

        /// <summary>
        /// Bit rate used by RecalcTimeoutForTranferData to compute transfer times;
        /// InitSerialInterface sets 115200 on the port directly, so changing this property alters
        /// only the computed timeouts, not the line speed.
        /// </summary>
        internal override int FlashBaudRate { get; set; } = 115200;
        internal override int FlashReadTimeout { get; set; } = TIMEOUT_READ;
        internal override int FlashWriteTimeout { get; set; } = TIMEOUT_WRITE;

        #endregion


        #region constructors

        /// <summary>
        /// Passes the node address to the base constructor and then also calls SetAddress with it;
        /// both read and write timeouts are reset to 200 ms after the base constructor has run.
        /// </summary>
        public UnknownMISADEXBootloaderOnUART(IPortWrapper oSerialInterfaceInstance, byte bNodeAddress)
            : base(oSerialInterfaceInstance, bNodeAddress)
        {
            SetAddress(bNodeAddress);

            iTimeoutRead = TIMEOUT_READ;
            iTimeoutWrite = TIMEOUT_WRITE;
        }

        /// <summary>
        /// This overload takes progress callbacks but no node address, so SetAddress is not called
        /// here; the timeouts are set to 200 ms as in the other constructor.
        /// </summary>
        public UnknownMISADEXBootloaderOnUART(IPortWrapper oSerialInterfaceInstance, Action<string>? dInfoUpdate, Action<int>? dPercentageUpdate)
            : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            iTimeoutRead = TIMEOUT_READ;
            iTimeoutWrite = TIMEOUT_WRITE;
        }

        /// <summary>
        /// The finalizer tries to disconnect from the device; every exception is swallowed, because
        /// an exception escaping a finalizer would terminate the process.
        /// </summary>
        ~UnknownMISADEXBootloaderOnUART()
        {
            try
            {
                Disconnect();
            }
            catch(Exception)
            {
            }
        }
        #endregion

        #region GetDeviceType

        public override EBootloaderClasses GetDeviceType()
        {
            // Reports a fixed class identifier for this transport, independent of what the device
            // answers.
            return EBootloaderClasses.MISADEX_UART;
        }
        #endregion


        #region SerialInterfaceInits
        public override SCommunicationError InitSerialInterface()
        {
            // Uses the current instance timeouts, which may already have been replaced by
            // RecalcTimeoutForTranferData.
            return InitSerialInterface(Serial, iTimeoutRead, iTimeoutWrite);
        }

        /// <summary>
        /// Inits the used serial interface
        /// </summary>
        public static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort,
                                                              int iReadTimeout = TIMEOUT_READ,
                                                              int iWriteTimeout = TIMEOUT_WRITE)
        {
            // Discards both buffers, then sets 115200 baud, no parity, 8 data bits and one stop
            // bit; any exception is returned as E_FAILED with the exception attached and, unlike
            // the Cypress transport, is not logged, and ActivePortMode is left unchanged.
            try
            {
                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();

                oSerialPort.BaudRate = 115200;
                oSerialPort.Parity = Parity.None;
                oSerialPort.DataBits = 8;
                oSerialPort.StopBits = StopBits.One;

                // Set the read/write timeouts
                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.E_FAILED, e);
            }

            return new SCommunicationError(ECommunicationError.E_SUCCESS);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Writes the specified data to the serial port, and reads a response.
        /// </summary>
        /// <param name="aDataToWrite">Data to write.</param>
        /// <param name="iBytesToWrite">Number of bytes to write from the write buffer.</param>
        /// <param name="aDataToRead">Data to read (out).</param>
        /// <param name="iBytesToRead">Number of bytes to read.</param>
        internal override SCommunicationError TransferRawData(byte[] aDataToWrite, int iBytesToWrite, out byte[] aDataToRead, int iBytesToRead)
        {
            SCommunicationError errno = new SCommunicationError(ECommunicationError.E_SUCCESS);
            int iBytesRead = 0;
            aDataToRead = new byte[iBytesToRead];


            // Commands always go out as 9 bytes: the caller's iBytesToWrite bytes fill the start
            // and the rest stay zero, so a 3-byte command is sent as bytes 0-2, five zero bytes
            // and the checksum in byte 8; iBytesToWrite must be at most 8, or the payload reaches
            // into the checksum slot.
            byte[] aWriteBuffer = new byte[9];
            byte[] aReadBuffer = new byte[9];
            bool bReadFailed = false;

            System.Array.Copy(aDataToWrite, 0, aWriteBuffer, 0, iBytesToWrite); 
            aWriteBuffer[8] = CalcCheckSum(aWriteBuffer);

            try
            {
                // Taken before the write, so the write-only branch can subtract the time the write
                // itself took from the write timeout.
                DateTime oLastRun = DateTime.Now;

                Serial.Write(aWriteBuffer, 0, aWriteBuffer.Length);

                if (iBytesToRead > 0)
                {
                    // Waits for a full 9-byte reply; a negative result from WaitForBytesReceived
                    // is treated as a timeout and reported as E_TIMEOUT.
                    if (WaitForBytesReceived(aWriteBuffer.Length) >= 0)
                    {
                        // The reply's checksum in byte 8 must match the one computed over bytes
                        // 0-7; if it does not, aDataToRead stays the zeroed array allocated above
                        // and the returned byte count stays 0.
                        int iBytesReadInternal = Serial.Read(out aReadBuffer, 0, aReadBuffer.Length);

                        // see if it was valid
                        if (iBytesReadInternal >= 0 && aReadBuffer[8] == CalcCheckSum(aReadBuffer))
                        {
                            // we found our response, yeah
                            aDataToRead = new byte[iBytesToRead];
                            // Only the first iBytesToRead bytes are handed back; with 8 requested,
                            // the trailing checksum byte is dropped.
                            Array.Copy(aReadBuffer, 0, aDataToRead, 0, iBytesToRead);
                            iBytesRead = iBytesReadInternal;
                        }
                    }
                    else
                    {
                        bReadFailed = true; // no echo received
                    }
                }
                else
                {
                    // Sleeps out the rest of the write timeout when no reply is expected; for
                    // example, with iTimeoutWrite 200 and a write that took 12 ms, the wait is 200
                    // - (12 + 1) = 187 ms.
                    int iDeltaTime = iTimeoutWrite - (int)Math.Round((DateTime.Now - oLastRun).TotalMilliseconds + 1);
                    if (iDeltaTime > 0)
                    {
                        Thread.Sleep(iDeltaTime);
                    }
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.E_FAILED, e);
            }

            // Any exception has already returned E_FAILED; a missing reply maps to E_TIMEOUT, and
            // every other path returns E_SUCCESS carrying the number of bytes read.
            if (bReadFailed)
            {
                return new SCommunicationError(ECommunicationError.E_TIMEOUT);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.E_SUCCESS, iBytesRead);
            }
        }


        protected override void RecalcTimeoutForTranferData(int iFlashBlockSize, bool bLastRunWasRead, int iMinTime)
        {
            int iWriteTimeout = 0;
            int iReadTimeout = 0;

            // 1000 / FlashBaudRate is the duration of one bit in milliseconds, and the factor 10
            // below counts the start bit, 8 data bits and stop bit of each byte; at 115200 baud
            // with a 128-byte block and iMinTime 0, the write is 10 × 134 × 0.00868 ≈ 11.6 ms and
            // the 9-byte ack is about 0.78 ms.
            double dSingleByteDuration = 1000.0 / FlashBaudRate;

            //Data
            double dFlashDuration = dSingleByteDuration * 10.0 * (iFlashBlockSize + 5 + 1) + iMinTime;

            //Ack
            double dAckDuration = dSingleByteDuration * 10.0 * (8 + 1) + iMinTime;

            // Ceiling rounding keeps both timeouts at or above the computed time, so the example
            // above gives 12 ms for writing and 1 ms for reading.
            iWriteTimeout = (int)Math.Ceiling(dFlashDuration);
            iReadTimeout = (int)Math.Ceiling(dAckDuration);

            ShowAndLogDebugMessage($"Timings W: {iWriteTimeout} R:{iReadTimeout}",
                                   EDebugLevel.INFORMATION);

            // Applied both to the port and to the fields, because
            // TransferFlashPackage115KBPageSize sleeps for iTimeoutWrite and logs iTimeoutRead
            // from the fields.
            Serial.ReadTimeout = iReadTimeout;
            Serial.WriteTimeout = iWriteTimeout;

            this.iTimeoutWrite = iWriteTimeout;
            this.iTimeoutRead = iReadTimeout;
        }


        protected override void ResetPortWrapperBaudRate(bool bClearBuffers)
        {
            // Despite the name, the baud rate is not touched here; when asked, the method only
            // empties both buffers, and any exception while doing so is ignored.
            if (bClearBuffers)
            {
                try
                {
                    Serial.DiscardInBuffer();
                    Serial.DiscardOutBuffer();
                }
                catch (Exception)
                {

                }
            }
        }

        internal override SCommunicationError TransferFlashPackage115KBPageSize(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            SCommunicationError errno = new SCommunicationError(ECommunicationError.E_SUCCESS);
            int iBytesRead = 0;
            aReadBuffer = new byte[iBytesToRead];


            // One extra byte for the trailing checksum; a 128-byte page is sent as a 129-byte
            // frame, while the reply buffer has the fixed 9-byte command size.
            byte[] aWriteBufferInternal = new byte[iBytesToWrite + 1] ;
            byte[] aReadBufferInternal = new byte[9];

            // A null or empty package is rejected with E_INVALID_PARAMETER_VALUE before anything
            // is sent; aReadBuffer has already been set to a zeroed array of the requested length.
            if (aWriteBuffer == null || aWriteBuffer.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.E_INVALID_PARAMETER_VALUE);
            }

            System.Array.Copy(aWriteBuffer, 0, aWriteBufferInternal, 0, iBytesToWrite);
            // CalcCheckSum skips the last element, so it covers exactly the copied payload and
            // then fills the slot it skipped.
            aWriteBufferInternal[aWriteBufferInternal.Length - 1] = CalcCheckSum(aWriteBufferInternal); ;

            ShowAndLogDebugMessage($"Write: {iTimeoutWrite} Read:{iTimeoutRead} SendCnt:{aWriteBufferInternal.Length}",
                                   EDebugLevel.INFORMATION);

            try
            {
                // Leftover bytes are discarded before sending, so an earlier, stale reply cannot
                // be read as the answer to this package.
                Serial.DiscardInBuffer();
                Serial.DiscardOutBuffer();

                DateTime oStartTime = DateTime.Now;
                Serial.Write(aWriteBufferInternal, 0, aWriteBufferInternal.Length);
                // After every write the full write timeout is slept, and then the optional break
                // time on top, before any reply is awaited.
                Thread.Sleep(iTimeoutWrite);

                if (iBreakTime > 0)
                {
                    Thread.Sleep(iBreakTime);
                }

                // With no reply requested, the method succeeds after waiting out any remaining
                // part of the write timeout, measured from just before the write.
                if (iBytesToRead < 1)
                {
                    // Calculate amount of time to sleep to consume remaining write timeout
                    int iTimeToWait = iTimeoutWrite - (int)Math.Ceiling((DateTime.Now - oStartTime).TotalMilliseconds);
                    if (iTimeToWait > 0)
                    {
                        ShowAndLogDebugMessage($"Wait for: {iTimeToWait}",
                                               EDebugLevel.INFORMATION);

                        Thread.Sleep(iTimeToWait);
                    }

                    return new SCommunicationError(ECommunicationError.E_SUCCESS);
                }

                // Waits for a full 9-byte reply before reading; a negative result leads to
                // E_TIMEOUT below.
                long j = WaitForBytesReceived(aReadBufferInternal.Length);
                iBytesRead = 0;
                if (j >= 0)
                {
                    try
                    {
                        // A failing read is caught here, logged and returned as E_FAILED at once,
                        // so the outer catch does not handle it.
                        iBytesRead = Serial.Read(out aReadBufferInternal, 0, aReadBufferInternal.Length);

                    }
                    catch(Exception e)
                    {
                        ShowAndLogDebugMessage($"-",
                                               EDebugLevel.ERROR);
                        return new SCommunicationError(ECommunicationError.E_FAILED, e);
                    }

                        // A short read gives E_UNEXPECTED_DATA, and a full reply with a wrong
                        // checksum in byte 8 gives E_INCORRECT_CS; only a full, valid reply
                        // returns success.
                        if (iBytesRead >= aReadBufferInternal.Length)
                    {
                        if (aReadBufferInternal[8] == CalcCheckSum(aReadBufferInternal))
                        {
                            aReadBuffer = new byte[iBytesToRead];
                            // Only the first iBytesToRead bytes of the 9-byte reply are copied
                            // back to the caller.
                            Array.Copy(aReadBufferInternal, 0, aReadBuffer, 0, iBytesToRead);
                            return new SCommunicationError(ECommunicationError.E_SUCCESS);
                        }

                        ShowAndLogDebugMessage($"CS was wrong: {errno}",
                                               EDebugLevel.ERROR);

                        errno = new SCommunicationError(ECommunicationError.E_INCORRECT_CS);
                    }
                    else
                    {
                        ShowAndLogDebugMessage($"Block read failed: {errno}",
                                               EDebugLevel.ERROR);

                        errno = new SCommunicationError(ECommunicationError.E_UNEXPECTED_DATA);
                    }
                }
                else
                {
                    ShowAndLogDebugMessage($"Receive-timeout of {iTimeoutRead}ms exceeded.",
                                           EDebugLevel.ERROR);

                    errno = new SCommunicationError(ECommunicationError.E_TIMEOUT);
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.E_FAILED, e);
            }

            return errno;
        }



        /// <summary>
        /// Identify the IC in recognition mode.
        /// </summary>
        /// <returns>true if the IC answered in recognition mode</returns>
        protected override bool IsOnline()
        {
            SCommunicationError errno = new SCommunicationError(ECommunicationError.E_SUCCESS);

            // The 3-byte command is padded to a 9-byte frame by TransferRawData, and 8 of the 9
            // reply bytes are requested.
            byte[] aWriteBuffer = new byte[3];
            byte[] aReadBuffer = new byte[8];

            // Prepare command
            aWriteBuffer[0] = 0xC1; // Start byte for recognition mode
            aWriteBuffer[1] = 0x00; // Dont care
            aWriteBuffer[2] = 0x00; // Dont care

            // Write command
            errno = TransferRawData(aWriteBuffer, 3, out aReadBuffer, 8);

            // A transfer error or timeout means the device is not considered online.
            if (errno.IsError)
                return false;

            // Clear the stop bit and check first byte of response
            if ((aReadBuffer[0] & 0x7F) != 0x42) // Hex for B
                return false;

            if (aReadBuffer.Length < 8)
                return false;

            // IC in recognition mode will not send 9th byte
            // 8 bytes have been received earlier so return true

            return true;
        }




        /// <summary>
        /// Adds every byte except the last, which is the checksum slot, folding any carry above 8
        /// bits back into the low byte, and returns the bitwise complement; for 0xFF then 0x02, the
        /// sum 0x101 folds to 0x01 + 1 = 0x02, and the result is 0xFD.
        /// </summary>
        private byte CalcCheckSum(byte[] aPackage)
        {
            uint iOldSum, iNewSum;
            byte bOverflow;

            iOldSum = 0;

            for (int i = 0; i < aPackage.Length - 1; i++)
            {
                // Add the next number in the longer sum
                iNewSum = iOldSum + aPackage[i];

                // Check for overflow
                if (iNewSum > 255)
                {
                    // Hex 0F00
                    bOverflow = (byte)((iNewSum & 0xF00) >> 8);
                    // Hex 00FF
                    iOldSum = (iNewSum & 0xFF) + bOverflow;

                    if (iOldSum == 0x0100)
                    {
                        iOldSum = 0x0001;
                    }
                }
                else
                {
                    iOldSum = iNewSum;
                }
            }

            // Return complement
            return (byte)(~iOldSum & 0xFF);
        }

        /// <summary>
        /// Does nothing for this transport; it is overridden with an empty body.
        /// </summary>
        protected override void StartAppInternal()
        {
        }


        #endregion Private Methods

    }
}
