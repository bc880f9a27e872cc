/*
 * Drives a device bootloader over an IPortWrapper. Every request goes through
 * TransferRawDataShared, which frames it as start byte, payload, two checksum bytes and end byte,
 * then checks the reply frame and strips its framing before the caller reads the status byte.
 * GetBootloaderInfo runs ReadVersion, asks for the flash size and stores the row range in
 * BootloaderVersionInfo. TransferImage checks the image against that stored range, then for each
 * row sends data chunks, programs the row and compares its checksum, and finally sends the exit
 * command. The Serial read timeout changes during the transfer and is restored afterwards.
 */
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.Base.BL
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public abstract partial class CypressBootloader : UnknownBootloader
    {
        private const int WAIT_THREAD_SLEEP_TIME = 1;
        private const int RECEIVE_THREAD_SLEEP_TIME = 1;
        /// <summary>
        /// Both constructors copy these default read and write timeouts into iTimeoutRead and
        /// iTimeoutWrite.
        /// </summary>
        protected const int TIMEOUT_READ = 100;
        protected const int TIMEOUT_WRITE = 50;
        private const int TIMEOUT_CONNECTION_CHECK = 1;
        private const int TIMEOUT_PARAMETER_COMMIT = 1;

        private const int TRANSFER_RETRIES_RAW_PACKET = 0;
        private const int TRANSFER_RETRIES_DATA = 2;
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 5;

        /// <summary>
        /// TransferRawDataShared puts StartOfPacket before the payload and EndOfPacket after the
        /// checksum. It rejects any reply whose first or last byte differs from these.
        /// </summary>
        private const byte StartOfPacket = 0x01;
        private const byte EndOfPacket = 0x17;

        private const int DISCONNECT_DELAY = 500;

        /// <summary>
        /// When true, TransferImage sizes the chunk read timeout without the 1.75 factor. It also
        /// uses a fixed read timeout of 40 for the ProgramRow and GetRowChecksum replies.
        /// </summary>
        protected bool CommunicationLayerLIN = false;

        protected abstract void SetCommunicationTimeout(int iLinesToSend);

        /// <summary>
        /// Forwards to the static logger with this object's Serial port, so each message carries
        /// its port. The compiler fills in the caller file, member and line.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the ready string in a Lazy so that both overloads reach
            // Communication.ShowAndLogDebugMessage by one path.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private const string C_DEBUG_NAME = "CYPRESS_BL";
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Tags each message with the C_DEBUG_NAME label and the current thread ID. Both are
            // Lazy, so they are only produced if the logger reads them.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Appends the bytes as hyphenated hex, so {0x01, 0xA2} gives "01-A2", or appends
            // "null|empty" instead. The concatenation runs inside the Lazy, so the formatting is
            // skipped when the message is never read.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length != 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// CypressBootloader Constructor
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Instance of a Serial interface to communicate</param>
        public CypressBootloader(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
            // Serial is set here as well as being passed to the base constructor. Every transfer
            // in this class reads it.
            this.Serial = oSerialInterfaceInstance;
            this.FlashEmptyPages = true;
            iTimeoutRead = TIMEOUT_READ;
            iTimeoutWrite = TIMEOUT_WRITE;
        }

        /// <summary>
        /// CypressBootloader Constructor
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Instance of a Serial interface to communicate</param>
        /// <param name="dInfoUpdate">Delegate function for informational output</param>
        /// <param name="dPercentageUpdate">Delegate function for percentage visulaization</param>
        public CypressBootloader(IPortWrapper oSerialInterfaceInstance, System.Action<string> dInfoUpdate, System.Action<int> dPercentageUpdate) : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            // Same setup as the single-argument constructor. The two delegates are passed only to
            // the base constructor.
            this.Serial = oSerialInterfaceInstance;
            this.FlashEmptyPages = true;
            iTimeoutRead = TIMEOUT_READ;
            iTimeoutWrite = TIMEOUT_WRITE;
        }

        /// <summary>
        /// Disconnect runs on the finalizer thread. Any exception is swallowed, because an
        /// exception escaping a finalizer would terminate the process.
        /// </summary>
        ~CypressBootloader()
        {
            // make sure thread has been stopped and that serial connection is closed
            try
            {
                Disconnect();
            }
            catch (Exception)
            {
                // just ignore
            }
        }
                
        /// <summary>
        /// Returns the bootloader type
        /// </summary>
        /// <returns>Enum of the bootloader type</returns>
        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.LD_CYPRESS;
        } //GetDeviceType

        /// <summary>
        /// Returns the bootloader information
        /// </summary>
        /// <param name="oBootloaderInfo">Struct of the bootloder information</param>
        /// <returns>Communication errorIDs</returns>
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout)
        {
            // The out parameter must be assigned on every path, and the private overload assigns
            // it again.
            oBootloaderInfo = new StructBootloaderInfo(true);

            DoInvokeInfoUpdate("Reading bootloader info ...");
            return GetBootloaderInfo(out oBootloaderInfo, false, iTimeout);
        }

        /// <summary>
        /// Works in a fixed order: ReadVersion enters the bootloader and yields the versions,
        /// GetFlashSize yields the row range, and then the result is published. Any transfer error
        /// or non-success status returns early and leaves BootloaderVersionInfo unchanged.
        /// </summary>
        private SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, bool bReadExtendedBootloaderInfo, int iTimeout)
        {
            var eError = new SCommunicationError(ECommunicationError.ALL_OK);
            byte[] TransferToData = new byte[4];
            byte[] TransferFromData = new byte[11];
            byte[] aPagesData = new byte[7];
            Version vDeviceVersion = new Version(0, 0), vBootloaderVersion = new Version(0, 0);
            oBootloaderInfo = new StructBootloaderInfo(true);

            eError = ReadVersion(Serial, out vDeviceVersion, out vBootloaderVersion);
            if (eError.IsError)
            {
                return eError;
            }

            // The request is the command, the sub-command FlashArrayID and two zero bytes. The
            // reply has seven payload bytes, with the status first.
            TransferToData[0] = (byte)ECypressCommand.GetFlashSize;
            TransferToData[1] = (byte)ECypressSubCommand.FlashArrayID;
            TransferToData[2] = 0;
            TransferToData[3] = 0;
            eError = TransferRawDataShared(Serial, TransferToData, 4, out aPagesData, 7);
            if (eError.IsError)
            {
                return eError;
            }

            // The first payload byte is the device status. Any non-zero value is returned as
            // BL_COMMAND_FAILED with that byte attached.
            if (aPagesData[0] != (int)ECypressStatusCode.CYRET_SUCCESS)
            {
                return new SCommunicationError(ECommunicationError.BL_COMMAND_FAILED, new SCommunicationError.SErrorSpecifier<int>(aPagesData[0]));
            }

            try
            {
                // Row numbers arrive low byte first: the start row comes from bytes 3 and 4, the
                // end row from bytes 5 and 6. For example, bytes 3..6 = 0x20,0x00,0xFF,0x01 give
                // rows 32 to 511. PageSize is fixed at 256 and is not read from the device.
                var oBootloaderSpecific = new SCypressBootloaderInfo
                {
                    MCUModel = EMCUModel.CY8C4126AZI_455,
                    PageSize = 256,
                    PagesStartNum = (aPagesData[4] << 8) + aPagesData[3],
                    PagesEndNum = (aPagesData[6] << 8) + aPagesData[5],

                    Max_WRITERESETV_Timeout = 1,
                };
                oBootloaderInfo = new StructBootloaderInfo(true)
                {
                    BootloaderType = EBootloader.Cypress,
                    MCUModel = EMCUModel.CY8C4126AZI_455,
                    MultiDeviceSupport = false,
                    MultiCastSupport = false,
                    SWVersion = vBootloaderVersion,
                    SpecificBootloaderInfo = oBootloaderSpecific
                };
                // Stored for TransferImage, which checks the image's first and last row against
                // PagesStartNum and PagesEndNum.
                BootloaderVersionInfo = oBootloaderInfo;

            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.UNKOWN_ERROR, e);
            }

            return eError;
        }

        /// <summary>
        /// Static so that it can run on any port. It sends EnterBootloader with a fixed eight-byte
        /// argument and expects an eleven-byte reply whose first byte is the status.
        /// </summary>
        protected static SCommunicationError ReadVersion(IPortWrapper oSerial, out Version vDeviceVersion, out Version vBootloaderVersion)
        {
            var eError = new SCommunicationError(ECommunicationError.ALL_OK);
            vDeviceVersion = new Version(0, 0, 0);
            vBootloaderVersion = new Version(0, 0, 0);
            byte[] aTransferToData = new byte[9];
            byte[] aTransferFromData = new byte[11];

            // The eight bytes after the command are sent unchanged on every call.
            aTransferToData[0] = (byte)ECypressCommand.EnterBootloader;
            aTransferToData[1] = 0x06;
            aTransferToData[2] = 0x00;
            aTransferToData[3] = 0xA9;
            aTransferToData[4] = 0x5C;
            aTransferToData[5] = 0x70;
            aTransferToData[6] = 0xC4;
            aTransferToData[7] = 0x87;
            aTransferToData[8] = 0xC4;
            eError = TransferRawDataShared(oSerial, aTransferToData, 9, out aTransferFromData, 11);
            if (eError.IsError)
            {
                return eError;
            }

            if (aTransferFromData[0] != (int)ECypressStatusCode.CYRET_SUCCESS)
            {
                return new SCommunicationError(ECommunicationError.BL_COMMAND_FAILED, new SCommunicationError.SErrorSpecifier<int>(aTransferFromData[0]));
            }

            // The device version uses only reply byte 7, as the major number. The bootloader
            // version takes bytes 10, 9 and 8 as major, minor and build, so bytes 8..10 = 3,2,1
            // give 1.2.3.
            vDeviceVersion = new Version(aTransferFromData[7], 0, 0);
            vBootloaderVersion = new Version(aTransferFromData[10], aTransferFromData[9], aTransferFromData[8]);

            if (eError.IsError)
            {
                return eError;
            }

            return new SCommunicationError(ECommunicationError.ALL_OK);
        }

        /// <summary>
        /// Read/write packaging data to/from the bootloader
        /// </summary>
        /// <param name="aDataToWrite">Data package to write to the bootloader</param>
        /// <param name="iBytesToWrite">Bytes to write to the bootloader</param>
        /// <param name="aDataToRead">Data package to read from the bootloader</param>
        /// <param name="iBytesToRead">Bytes to read to the bootloader</param>
        /// <returns>Communication error IDs</returns>
        internal SCommunicationError TransferRawData(byte[] aDataToWrite, int iBytesToWrite, out byte[] aDataToRead, int iBytesToRead)
        {
            // Instance entry point for the frame exchange, bound to this object's Serial port.
            return TransferRawDataShared(Serial, aDataToWrite, iBytesToWrite, out aDataToRead, iBytesToRead);
        }

        /// <summary>
        /// The outgoing frame is the payload plus 4 bytes (start, two checksum bytes, end). The
        /// expected reply is iBytesToRead plus 4 bytes, or nothing when iBytesToRead is 0. Reply
        /// delimiters and checksum are checked, and the bytes after the start byte are copied into
        /// aDataToRead. Exceptions come back as UNKOWN_ERROR instead of being thrown.
        /// </summary>
        private static SCommunicationError TransferRawDataShared(IPortWrapper oSerial, byte[] aDataToWrite, int iBytesToWrite, out byte[] aDataToRead, int iBytesToRead)
        {
            var eError = new SCommunicationError(ECommunicationError.ALL_OK);
            int i32CRC = 0;
            // Allocated before the try, so the out array has length iBytesToRead on every return,
            // including the error returns.
            aDataToRead = new byte[iBytesToRead];
            byte[] aInputPacket = new byte[iBytesToWrite + 4];
            byte[] aOutputPacket;
            // With iBytesToRead at 0 the request is write-only, and the reply length passed to
            // TransferData is 0.
            if (iBytesToRead != 0)
            {
                aOutputPacket = new byte[iBytesToRead + 4];
            }
            else
            {
                aOutputPacket = new byte[0];
            }
            try
            {
                aInputPacket[0] = CypressBootloader.StartOfPacket;
                Array.Copy(aDataToWrite, 0, aInputPacket, 1, iBytesToWrite);
                // The checksum covers the start byte and the payload, iBytesToWrite + 1 bytes, and
                // is stored high byte first. For example, a 4-byte payload gives an 8-byte frame,
                // summed over bytes 0..4, with the checksum at bytes 5 and 6 and the end byte at
                // 7.
                i32CRC = CalculateChecksumCRC16X25(aInputPacket, 0, iBytesToWrite + 1);
                aInputPacket[aInputPacket.Length - 3] = (byte)(i32CRC >> 8 & 0xFF); //CRC MSB
                aInputPacket[aInputPacket.Length - 2] = (byte)(i32CRC & 0xFF);      //CRC LSB
                aInputPacket[aInputPacket.Length - 1] = CypressBootloader.EndOfPacket;
                // A negative TransferData result counts as a transfer failure, and so does an
                // empty reply when one was expected. The out argument replaces aOutputPacket, so
                // all later length checks use what the port actually returned.
                if (oSerial.TransferData(aInputPacket, 0, aInputPacket.Length, out aOutputPacket, 0, aOutputPacket.Length) < 0 || (iBytesToRead > 0 && aOutputPacket.Length == 0))
                {
                    return new SCommunicationError(ECommunicationError.BL_TRANSFER_FAILED);
                }
                else if (iBytesToRead == 0)
                {
                    // Write-only request: success means the frame was sent, and no reply is
                    // parsed.
                    return eError;
                }
                // The reply must start and end with the delimiters, otherwise the result is
                // BL_RECEIVE_INVALID.
                if (aOutputPacket[0] != CypressBootloader.StartOfPacket || aOutputPacket[aOutputPacket.Length - 1] != CypressBootloader.EndOfPacket)
                {
                    return new SCommunicationError(ECommunicationError.BL_RECEIVE_INVALID);
                }
                // The reply checksum is recomputed over everything before the two checksum bytes,
                // start byte included. It is then compared high byte first, then low byte.
                i32CRC = CalculateChecksumCRC16X25(aOutputPacket, 0, aOutputPacket.Length - 3);
                if ((byte)(i32CRC >> 8 & 0xFF) != aOutputPacket[aOutputPacket.Length - 3] ||
                    (byte)(i32CRC & 0xFF) != aOutputPacket[aOutputPacket.Length - 2])
                {
                    return new SCommunicationError(ECommunicationError.BL_CRC_CHECK_FAILED);
                }
                // On a non-success status, the copy length becomes the reply's own payload length,
                // so a short error reply copies only the bytes it has. On success, the requested
                // count is copied.
                if (aOutputPacket[1] != (int)ECypressStatusCode.CYRET_SUCCESS)
                {
                    iBytesToRead = aOutputPacket.Length - 4;
                }
                // Copying from index 1 skips the start byte, so aDataToRead[0] is the device
                // status that every caller tests.
                Array.Copy(aOutputPacket, 1, aDataToRead, 0, iBytesToRead);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.UNKOWN_ERROR, e);
            }
            return eError;
        }

        /// <summary>
        /// Write a complete Hex image
        /// </summary>
        /// <param name="bImage">Image which has to be written</param>
        /// <returns>Communication error IDs</returns>
        public SCommunicationError TransferImage(List<SCypressDataLine> bImage)
        {
            // The first error from any step ends the transfer and is returned. The finally block
            // restores the read timeout on every exit from the row loop. ExitBootloader is sent
            // only after all rows succeed.
            var eError = new SCommunicationError(ECommunicationError.ALL_OK);
            // bImage must hold at least one line, since indexing [0] on an empty list throws.
            var oDataLine = bImage[0];
            var oDataLineLAST = bImage[bImage.Count - 1];
            int iPacketSize = 64;
            byte[] aTransferToData = new byte[1];
            byte[] aTransferFromData = new byte[3];
            int iCurrPecentage = 0, iLastPercentage = 0;
            // Saved so that the finally block can restore the port's timeout after the per-row
            // changes.
            int iTimeoutBackupBL = Serial.ReadTimeout;

            // Time for one 11-bit character in ms at the port's baud rate. At 19200 baud this is
            // 11000 / 19200 ≈ 0.573 ms.
            double dTimeStampTimer_RowTimout_Default_ms = (1.0 / Serial.BaudRate) * (1000 /*ms*/) * 11 /*bit*/;
            double dTimeStampTimer_RowTimout_Min_ms = dTimeStampTimer_RowTimout_Default_ms;

            // The row number is read high byte first from the first two aInfo bytes, so 0x01,0x00
            // gives 256. This is the opposite byte order to the flash-size reply.
            int iStartRowNumber = (oDataLine.aInfo[0] << 8) + oDataLine.aInfo[1];
            var vBootloaderVersion = BootloaderVersionInfo;
            // Only the first and last lines are checked against the stored range; rows in between
            // are not.
            if (iStartRowNumber < ((SCypressBootloaderInfo)vBootloaderVersion.SpecificBootloaderInfo).PagesStartNum)
            {
                return new SCommunicationError(ECommunicationError.BL_INVALID_ROW);
            }
            int iEndRowNumber = (oDataLineLAST.aInfo[0] << 8) + oDataLineLAST.aInfo[1];
            vBootloaderVersion = BootloaderVersionInfo;
            if (iEndRowNumber > ((SCypressBootloaderInfo)vBootloaderVersion.SpecificBootloaderInfo).PagesEndNum)
            {
                return new SCommunicationError(ECommunicationError.BL_INVALID_ROW);
            }

            Version vDeviceVersion = new Version(), vBootloaderVersion1 = new Version();
            // ReadVersion sends EnterBootloader, so the device receives that command again just
            // before the rows are written.
            var readVersionResult = ReadVersion(Serial, out vDeviceVersion, out vBootloaderVersion1);

            try
            {
                foreach (var oataLine in bImage)
                {
                    this.DoInvokeInfoUpdate("Writing flash memory (" + bImage.IndexOf(oataLine) + ") ...");

                    ShowAndLogDebugMessage("Program row: " + (bImage.IndexOf(oataLine)).ToString(), EDebugLevel.INFORMATION);

                    // Percentage is the zero-based row index over the row count. For example, row
                    // 2 of 3 gives 66.67, rounded to 67. The callback fires only when the rounded
                    // value changes.
                    iCurrPecentage = (int)Math.Round(((double)bImage.IndexOf(oataLine) / bImage.Count) * 100.0);
                    if (iLastPercentage != iCurrPecentage)
                    {
                        iLastPercentage = iCurrPecentage;
                        this.DoInvokePercentageUpdate(iLastPercentage);
                    }

                    // set the timeout based on the character time on the baudrate to ensure response time and an timeout upon no transfer
                    if (CommunicationLayerLIN)
                    {
                        // LIN case:
                        Serial.ReadTimeout = (int)Math.Round(dTimeStampTimer_RowTimout_Min_ms * (iPacketSize + 3 + 5));
                    }
                    else
                    {
                        // INST (C1) case:
                        Serial.ReadTimeout = (int)Math.Round(dTimeStampTimer_RowTimout_Min_ms * (iPacketSize + 3 + 5) * 1.75);
                    }

                    // The read timeout set above allows 72 characters (64 data, 3 command, 5
                    // more). At 0.573 ms per character that is about 41, or about 72 with the 1.75
                    // factor. The chunk count is the rounded quotient of the aData length by 64,
                    // so 256 bytes give 4 SendData requests, each with a 3-byte reply.
                    for (int j = 0; j < (int)Math.Round(oataLine.aData.Length / (double)iPacketSize); j++)
                    {
                        aTransferToData = new byte[iPacketSize + 3];
                        aTransferFromData = new byte[3];
                        aTransferToData[0] = (byte)ECypressCommand.SendData;
                        // The length field goes low byte first.
                        aTransferToData[1] = (byte)(iPacketSize & 0xFF);
                        aTransferToData[2] = (byte)((iPacketSize >> 8) & 0xFF);
                        Array.Copy(oataLine.aData, j * 64, aTransferToData, 3, iPacketSize);
                        eError = TransferRawDataShared(Serial, aTransferToData, aTransferToData.Length, out aTransferFromData, aTransferFromData.Length);
                        if (eError.IsError)
                        {
                            return eError;
                        }

                        // A non-success status in a chunk reply is logged with the row and the
                        // 1-based chunk number before returning.
                        if (aTransferFromData[0] != (int)ECypressStatusCode.CYRET_SUCCESS)
                        {
                            ShowAndLogDebugMessage("Download Image failed with: " + ((ECypressStatusCode)aTransferFromData[0]).ToString() + " Row: " + bImage.IndexOf(oataLine).ToString() + " Package: " + (j + 1).ToString(), EDebugLevel.ERROR);
                            return new SCommunicationError(ECommunicationError.BL_COMMAND_FAILED, new SCommunicationError.SErrorSpecifier<ECypressStatusCode>((ECypressStatusCode)aTransferFromData[0]));
                        }
                    }

                    // ProgramRow is sent only after every chunk of the row succeeded. Its payload
                    // is aInfo, after the command and a low-byte-first length.
                    aTransferToData = new byte[oataLine.aInfo.Length + 3];
                    aTransferFromData = new byte[3];
                    aTransferToData[0] = (byte)ECypressCommand.ProgramRow;
                    aTransferToData[1] = (byte)(oataLine.aInfo.Length & 0xFF);
                    aTransferToData[2] = (byte)((oataLine.aInfo.Length >> 8) & 0xFF);
                    // With CommunicationLayerLIN set, the read timeout for this reply is fixed at
                    // 40. Otherwise the chunk timeout stays in force.
                    if (CommunicationLayerLIN)
                    {
                        // LIN case:
                        Serial.ReadTimeout = 40;
                    }
                    Array.Copy(oataLine.aInfo, 0, aTransferToData, 3, oataLine.aInfo.Length);
                    eError = TransferRawDataShared(Serial, aTransferToData, aTransferToData.Length, out aTransferFromData, aTransferFromData.Length);
                    if (eError.IsError)
                    {
                        return eError;
                    }

                    if (aTransferFromData[0] != (int)ECypressStatusCode.CYRET_SUCCESS)
                    {
                        ShowAndLogDebugMessage("Program row failed with: " + ((ECypressStatusCode)aTransferFromData[0]).ToString(), EDebugLevel.ERROR);
                        return new SCommunicationError(ECommunicationError.BL_COMMAND_FAILED, new SCommunicationError.SErrorSpecifier<ECypressStatusCode>((ECypressStatusCode)aTransferFromData[0]));
                    }

                    // GetRowChecksum sends aInfo again with a fixed length field of 3, 0. It reads
                    // a 4-byte reply whose last byte is the device's row checksum.
                    aTransferToData = new byte[oataLine.aInfo.Length + 3];
                    aTransferFromData = new byte[4];
                    aTransferToData[0] = (byte)ECypressCommand.GetRowChecksum;
                    aTransferToData[1] = 0x03;
                    aTransferToData[2] = 0x00;
                    if (CommunicationLayerLIN)
                    {
                        // LIN case:
                        Serial.ReadTimeout = 40;
                    }
                    Array.Copy(oataLine.aInfo, 0, aTransferToData, 3, oataLine.aInfo.Length);
                    eError = TransferRawDataShared(Serial, aTransferToData, aTransferToData.Length, out aTransferFromData, aTransferFromData.Length);
                    if (eError.IsError)
                    {
                        return eError;
                    }

                    if (aTransferFromData[0] != (int)ECypressStatusCode.CYRET_SUCCESS)
                    {
                        ShowAndLogDebugMessage("Program row failed with: " + ((ECypressStatusCode)aTransferFromData[0]).ToString(), EDebugLevel.ERROR);
                        return new SCommunicationError(ECommunicationError.BL_COMMAND_FAILED, new SCommunicationError.SErrorSpecifier<ECypressStatusCode>((ECypressStatusCode)aTransferFromData[0]));
                    }

                    // The expected value is bCS plus every aInfo byte plus 1, kept to 8 bits. For
                    // example, bCS 0xF0 with aInfo 0x00,0x10 gives 0xF0 + 0x10 + 1 = 0x101, which
                    // masks to 0x01.
                    int iChecksum = oataLine.bCS;
                    foreach (var ibyte in oataLine.aInfo)
                    {
                        iChecksum += ibyte;
                    }
                    iChecksum++;
                    iChecksum = iChecksum & 0xFF;

                    // A mismatch with reply byte 3 ends the transfer as BL_CRC_CHECK_FAILED before
                    // the next row is sent.
                    if (iChecksum != aTransferFromData[3])
                    {
                        return new SCommunicationError(ECommunicationError.BL_CRC_CHECK_FAILED);
                    }
                }

                // ExitBootloader is write-only (reply length 0), so only a failed send sets an
                // error here.
                aTransferToData = new byte[3];
                aTransferToData[0] = (byte)ECypressCommand.ExitBootloader;
                aTransferToData[1] = 0;
                aTransferToData[2] = 0;
                eError = TransferRawDataShared(Serial, aTransferToData, aTransferToData.Length, out aTransferFromData, 0);

                // 100 is reported even if the exit command failed; that error is returned after
                // the finally block.
                DoInvokePercentageUpdate(100);
            }
            finally
            {
                // Runs on every exit from the try, including early returns and exceptions, so the
                // caller's timeout is never left changed.
                Serial.ReadTimeout = iTimeoutBackupBL;
            }
            if (eError.IsError)
            {
                return eError;
            }

            return new SCommunicationError(ECommunicationError.ALL_OK);
        }

        /// <summary>
        /// Device-specific part of StructBootloaderInfo. Its setters are internal, so only this
        /// assembly fills it in.
        /// </summary>
        public struct SCypressBootloaderInfo
        {
            private EMCUModel oMCUModel;
            private int iPageSize;
            private int iPagesStartNum;
            private int iPagesEndNum;
            private int iMax_WRITERESETV_Timeout;
            private bool bHasExtendedBootloaderInfo;
            private SCypressExtendedBootloaderInfo oExtendedBootloaderInfo;

            public EMCUModel MCUModel { get { return oMCUModel; } internal set { oMCUModel = value; } }

            public int PageSize { get { return iPageSize; } internal set { iPageSize = value; } }

            public int PagesStartNum { get { return iPagesStartNum; } internal set { iPagesStartNum = value; } }

            public int PagesEndNum { get { return iPagesEndNum; } internal set { iPagesEndNum = value; } }

            public int Max_WRITERESETV_Timeout { get { return iMax_WRITERESETV_Timeout; } internal set { iMax_WRITERESETV_Timeout = value; } }

            public bool HasExtendedBootloaderInfo { get { return bHasExtendedBootloaderInfo; } internal set { bHasExtendedBootloaderInfo = value; } }

            public SCypressExtendedBootloaderInfo ExtendedBootloaderInfo { 
                get 
                { 
                    return this.oExtendedBootloaderInfo; 
                } 
                // Assigning any value, even a default one, also sets HasExtendedBootloaderInfo to
                // true.
                set 
                { 
                    this.oExtendedBootloaderInfo = value;
                    this.HasExtendedBootloaderInfo = true;
                } 
            }
        }

        /// <summary>
        /// One flash row of an image. aData is sent in 64-byte SendData chunks, aInfo starts with
        /// the row number and goes out with ProgramRow and GetRowChecksum, and bCS feeds the
        /// checksum comparison.
        /// </summary>
        public struct SCypressDataLine
        {
            public byte[] aData { get; internal set; }
            public byte bCS { get; internal set; }
            public byte[] aInfo { get; internal set; }
        }

        /// <summary>
        /// The command value is the first payload byte of each request frame.
        /// </summary>
        private enum ECypressCommand : byte
        {
            EnterBootloader = 0x38,
            GetFlashSize = 0x32,
            ProgramRow = 0x39,
            EraseRow = 0x34,
            GetRowChecksum = 0x3A,
            VerifyApplicationChecksum = 0x31,
            SendData = 0x37,
            SyncBootloader = 0x35,
            ExitBootloader = 0x3B,
            GetMetadata = 0x3C,
            GetApplicationStatus = 0x36,
            VerifyRow = 0x45,
        }

        /// <summary>
        /// The status value is the first payload byte of each reply; only CYRET_SUCCESS (0) counts
        /// as success.
        /// </summary>
        private enum ECypressStatusCode : byte
        {
            CYRET_SUCCESS = 0x00,                   // Operation completed successfully
            BOOTLOADER_ERR_VERIFY = 0x02,           // Application verification failed
            BOOTLOADER_ERR_LENTGH = 0x03,           // The amount of data available is outside the expected range
            BOOTLOADER_ERR_DATA = 0x04,             // The data is not of the proper form
            BOOTLOADER_ERR_CMD = 0x05,              // Command is unrecognized
            BOOTLOADER_ERR_CHECKSUM = 0x08,         // Checksum does not match the expected value
            BOOTLOADER_ERR_ARRAY = 0x09,            // The flash array is not valid
            BOOTLOADER_ERR_ROW = 0x0A,              // The flash row is not valid
            BOOTLOADER_ERR_APP = 0x0C,              // The App Verification failed in the beginning of the Bootloader
            BOOTLOADER_ERR_ACTIVE = 0x0D,           // By default Bootloader is always active
            BOOTLOADER_ERR_CALLBACK = 0x0E,         // No Callback is called if Verify App failed
            BOOTLOADER_ERR_UNK = 0x0F               // Unknown error occurred
        }

        /// <summary>
        /// FlashArrayID is sent as the second byte of the GetFlashSize request.
        /// </summary>
        private enum ECypressSubCommand : byte
        {
            FlashArrayID = 0x01,
            FlashRowNumber = 0x02,
            SecurityKey = 0x06
        }
    }
}
