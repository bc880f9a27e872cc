/*
 * Runs a serial bootloader protocol over the wrapped port. InitSerialInterface sets the port to
 * 115200 baud 8N1 with the inherited timeouts. TransferData turns one bootloader command into a
 * packet, sends it through TransferRawPacket with retries and maps the result to an
 * SCommunicationError. Write commands frame a page as command bytes, a two-byte page number, the
 * page data and a two-byte CRC16-CCITT, while the info and ready commands send only their command
 * constant. Each transfer sets a command-specific timeout before sending and restores it before it
 * returns. Debug output passes through a chain of helpers that ends in
 * Communication.ShowAndLogDebugMessage, and the message text is built lazily.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using GarroVik.Communication.Base.DataTypes.Debug;

namespace GarroVik.Communication.Base.BL
{
    /// <summary>
    /// Bootloader for the device family reported by GetDeviceType; all port access goes through the
    /// inherited Serial wrapper that the constructors set.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LDBootloader : UnknownLDBootloader
    {
        /// <summary>
        /// Instance shortcut that tags the message with this instance's Serial port; the
        /// caller-info values are filled at the call site and passed on explicitly, so the log
        /// names the original caller rather than this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the finished string in a Lazy so both static overloads share the one path
            // below.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The debug name and thread ID are also wrapped in Lazy, so they are produced only
            // when the logger reads them.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Overload for packet dumps that builds "text : 01-02-03" with BitConverter.ToString, or
        /// "text : null|empty" for a null or zero-length array; calls that pass a byte array pick
        /// this overload instead of the exception one.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length != 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        public LDBootloader(IPortWrapper oSerialInterfaceInstance)
        {
            Serial = oSerialInterfaceInstance;
        }

        /// <summary>
        /// Same as the one-argument constructor, but also stores callbacks for text and percentage
        /// progress.
        /// </summary>
        public LDBootloader(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
        {
            Serial = oSerialInterfaceInstance;
            InfoUpdateDelegate = dInfoUpdate;
            PercentageUpdateDelegate = dPercentageUpdate;
        }

        // Konstanten
        private static string C_DEBUG_NAME = "LD_BL";

        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.LD__R8C_STM32_FM4_STM8;
        }

        /// <summary>
        /// Any exception while clearing buffers or setting port properties is logged as CRITICAL
        /// and returned as BLC_COMMUNICATION_INIT_SERIAL_INTERFACE_FAILED with the exception
        /// attached; otherwise NO_ERROR.
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            try
            {
                // Both buffers are cleared before the settings change, so bytes left from earlier
                // traffic are not read as part of the next response.
                Serial.DiscardOutBuffer();
                Serial.DiscardInBuffer();

                Serial.DtrEnable = false;
                Serial.BaudRate = 115200;
                Serial.Parity = Parity.None;
                Serial.DataBits = 8;
                Serial.StopBits = StopBits.One;
                Serial.ReadTimeout = iTimeoutRead;
                Serial.WriteTimeout = iTimeoutWrite;
            }
            catch (Exception exc)
            {
                ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, exc);
                return new SCommunicationError(ECommunicationError.BLC_COMMUNICATION_INIT_SERIAL_INTERFACE_FAILED, exc);
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Sends one command and returns its response in aDataToReceive, which always has
        /// iDataBytesToReceive bytes but is filled only on a complete, error-free receive and
        /// otherwise stays zeros. The result gives precedence to a driver error, then a bootloader
        /// error message, then a wrong byte count, and otherwise NO_ERROR with the byte count.
        /// </summary>
        internal override SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataOffsetToSend, int iDataPageSizeOrDataBytesToSend, int iDataPageNumToSend, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            int iReceivedDataBytes = 0;
            bool bReceiveDataError = false, bReceiveDataErrorHint = false;

            aDataToReceive = new byte[iDataBytesToReceive];

            byte[] aExpectedResponseCode;
            // A receive count of zero means no response is expected, so the retry loop returns
            // right after the first send.
            int iExpectedResponseBytes = iDataBytesToReceive;
            if (iExpectedResponseBytes <= 0)
            {
                iExpectedResponseBytes = 0;
                aExpectedResponseCode = null;
            }
            else
            {
                aExpectedResponseCode = new byte[iExpectedResponseBytes];
            }

            int iPageNumSize = 2;       // da Command Flasher-Device ein 2-Byte-Wort erwartet
            int iChecksumSize = 2;      // da Command Flasher-Device ein 2-Byte-Wort erwartet

            byte[] aDataToSendToDevice;
            // For write commands this argument is the page size; the switch replaces it with the
            // full packet length, e.g. page size 128 gives command length + 2 + 128 + 2 bytes.
            int iPacketSize = iDataPageSizeOrDataBytesToSend;

            switch (oBootloaderCommand)
            {
                case EBootloaderCommand.CMD_BOOTLOADER_INFO:
                    // Info and ready send only their command constant; the data, offset and page
                    // number arguments are ignored.
                    iPacketSize = CMD_BOOTLOADER_INFO.Length;
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                    iPacketSize = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + iPageNumSize + iPacketSize + iChecksumSize;
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                    iPacketSize = CMD_BOOTLOADER_WRITE_PAGE.Length + iPageNumSize + iPacketSize + iChecksumSize;
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                    iPacketSize = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + iPageNumSize + iPacketSize + iChecksumSize;
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_READY:
                    iPacketSize = CMD_BOOTLOADER_READY.Length;
                    break;

                default:
                    // Any other command is rejected before anything is sent.
                    return new SCommunicationError(ECommunicationError.VALIDATION_COMMAND_INVALID);
            }

            aDataToSendToDevice = new byte[iPacketSize];

            // Data must start on a page boundary: offset 256 with page size 128 passes, offset 100
            // fails. A size of zero skips the check, which also avoids a division by zero.
            if (iDataPageSizeOrDataBytesToSend > 0
                && iDataOffsetToSend % iDataPageSizeOrDataBytesToSend != 0)
            {
                return new SCommunicationError(ECommunicationError.VALIDATION_FAILED);
            }

            // These stay zero-filled unless one of the three write commands fills them below.
            byte[] aPageNumToSendEndianConverted = new byte[2];
            byte[] aChecksumEndianConverted = new byte[2];

            if (oBootloaderCommand == EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                || oBootloaderCommand == EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE
                || oBootloaderCommand == EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER)
            {
                // Convert.ToUInt16 throws OverflowException for a page number below 0 or above
                // 65535.
                byte[] aPageNumToSend = BitConverter.GetBytes(Convert.ToUInt16(iDataPageNumToSend));
                byte[] aPageNumToSendValidation = new byte[aPageNumToSend.Length];

                // sowohl die Seitennummer als auch die Checksum werden für das Flashen immer in Little-Endian erwartet
                aPageNumToSendEndianConverted = new byte[aPageNumToSend.Length];
                // Both branches give the same result on either host: aPageNumToSendEndianConverted
                // holds the high byte first and aPageNumToSendValidation the low byte first. For
                // example, page 258 (0x0102) becomes 01 02 for the packet and 02 01 for the
                // checksum input.
                for (int i = 0; i <= aPageNumToSend.Length - 1; i++)
                {
                    if (BitConverter.IsLittleEndian == true)
                    {
                        aPageNumToSendEndianConverted[aPageNumToSendEndianConverted.Length - 1 - i] = aPageNumToSend[i];  // little-endian
                        aPageNumToSendValidation[i] = aPageNumToSend[i];                                                    // little-endian
                    }
                    else
                    {
                        aPageNumToSendValidation[aPageNumToSendValidation.Length - 1 - i] = aPageNumToSend[i];            // big-endian
                        aPageNumToSendEndianConverted[i] = aPageNumToSend[i];                                              // big-endian
                    }
                }

                // The checksum input is the two page-number bytes followed by the page data.
                byte[] aChecksumValidation = new byte[aPageNumToSendValidation.Length + iDataPageSizeOrDataBytesToSend];

                // oEndian only decides the page-number byte order inside the CRC input (BigEndian
                // high byte first; LittleEndian and UNKNOWN low byte first); the packet itself
                // carries the high byte first in every case.
                switch (oEndian)
                {
                    case EEndian.BigEndian:
                        Array.Copy(aPageNumToSendEndianConverted, 0, aChecksumValidation, 0, aPageNumToSendEndianConverted.Length);
                        break;

                    case EEndian.LittleEndian:
                    case EEndian.UNKNOWN:
                        Array.Copy(aPageNumToSendValidation, 0, aChecksumValidation, 0, aPageNumToSendValidation.Length);
                        break;
                }

                // Array.Copy throws if aDataToSend holds fewer than offset plus page-size bytes.
                Array.Copy(aDataToSend, iDataOffsetToSend, aChecksumValidation, aPageNumToSendValidation.Length, iDataPageSizeOrDataBytesToSend);
                // The CRC runs over the whole validation buffer from index 0, with UInt16.MaxValue
                // passed as the last argument; GetBytes then yields the CRC in host byte order.
                byte[] aChecksum = BitConverter.GetBytes(Convert.ToUInt16(CalculateChecksumCRC16CCITT(aChecksumValidation, 0, aChecksumValidation.Length, UInt16.MaxValue))); // Berechnung der CRC erfolgt IMMER aufsteigend adressiert - Endian-Byte-order vom Flash-Programmer ist HIER nicht relevant!!!
                aChecksumEndianConverted = new byte[aChecksum.Length];
                // On a little-endian host the bytes are reversed, so the checksum goes out high
                // byte first, like the page number.
                if (BitConverter.IsLittleEndian == true)
                {
                    for (int i = 0; i <= aChecksum.Length - 1; i++)
                    {
                        // übertrage die Bytes des Arrays der Reihe nach und konvertiere dabei in das LittleEndianFormat!
                        // Normalbyte-Reihenfolge: 197 234, die CRC ergibt sich also als 197+(234*256) - d.h. rückwärts übertragen n diesem Beispiel also erst 234 danach 197
                        // dieses Muster wird nun wiederholt
                        aChecksumEndianConverted[aChecksumEndianConverted.Length - 1 - i] = aChecksum[i];
                    }
                }
            }


            // konstante Teile der Pakete zusammenbauen
            switch (oBootloaderCommand)
            {
                // The second switch fills the packet and picks the command-specific timeout; its
                // default branch mirrors the first switch.
                case EBootloaderCommand.CMD_BOOTLOADER_INFO:
                    Array.Copy(CMD_BOOTLOADER_INFO, 0, aDataToSendToDevice, 0, iPacketSize);
                    SetTimeout(CMDBL_BLINF_Timeout);
                    break;
                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                    // Each write command uses this layout: command bytes, page number, page data,
                    // checksum, each placed at the sum of the lengths before it.
                    Array.Copy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, aDataToSendToDevice, 0, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length);
                    Array.Copy(aPageNumToSendEndianConverted, 0, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, aPageNumToSendEndianConverted.Length);
                    Array.Copy(aDataToSend, iDataOffsetToSend, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aPageNumToSendEndianConverted.Length, iDataPageSizeOrDataBytesToSend);
                    Array.Copy(aChecksumEndianConverted, 0, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aPageNumToSendEndianConverted.Length + iDataPageSizeOrDataBytesToSend, aChecksumEndianConverted.Length);
                    SetTimeout(CMDBL_WRITE_RESETV_Timeout);
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                    Array.Copy(CMD_BOOTLOADER_WRITE_PAGE, 0, aDataToSendToDevice, 0, CMD_BOOTLOADER_WRITE_PAGE.Length);
                    Array.Copy(aPageNumToSendEndianConverted, 0, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_PAGE.Length, aPageNumToSendEndianConverted.Length);
                    Array.Copy(aDataToSend, iDataOffsetToSend, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_PAGE.Length + aPageNumToSendEndianConverted.Length, iDataPageSizeOrDataBytesToSend);
                    Array.Copy(aChecksumEndianConverted, 0, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_PAGE.Length + aPageNumToSendEndianConverted.Length + iDataPageSizeOrDataBytesToSend, aChecksumEndianConverted.Length);
                    SetTimeout(CMDBL_WRITEFLASHPAGE_Timeout);
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                    Array.Copy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, aDataToSendToDevice, 0, CMD_BOOTLOADER_WRITE_APP_HEADER.Length);
                    Array.Copy(aPageNumToSendEndianConverted, 0, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_APP_HEADER.Length, aPageNumToSendEndianConverted.Length);
                    Array.Copy(aDataToSend, iDataOffsetToSend, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aPageNumToSendEndianConverted.Length, iDataPageSizeOrDataBytesToSend);
                    Array.Copy(aChecksumEndianConverted, 0, aDataToSendToDevice, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aPageNumToSendEndianConverted.Length + iDataPageSizeOrDataBytesToSend, aChecksumEndianConverted.Length);
                    // The app header uses the same timeout as a page write.
                    SetTimeout(CMDBL_WRITEFLASHPAGE_Timeout);
                    break;

                case EBootloaderCommand.CMD_BOOTLOADER_READY:
                    Array.Copy(CMD_BOOTLOADER_READY, 0, aDataToSendToDevice, 0, iPacketSize);
                    SetTimeout(CMDBL_COMMAND_READY_Timeout);
                    break;

                default:
                    return new SCommunicationError(ECommunicationError.VALIDATION_COMMAND_INVALID);
            }

            Communication.GUIUpdate();

            // Kommunikation: mehrere Versuche bzw. Retries zulassen
            for (int i = 0; i <= iTransferRetriesData; i++)
            {
                // The loop makes iTransferRetriesData + 1 attempts in total, so 3 retries give 4
                // sends; the 50 ms pause applies only between attempts.
                if (i > 0)
                {
                    // Wartezeit von 50 ms zwischen Versuchen
                    Thread.Sleep(50);
                }

                // Transfer ausführen
                oError = TransferRawPacket(aDataToSendToDevice, aDataToSendToDevice.Length, out aExpectedResponseCode, iExpectedResponseBytes);
                // The received byte count is read from the returned error structure, even when the
                // transfer failed.
                iReceivedDataBytes = oError.AffectedDataBytesOrElements;

                Communication.GUIUpdate();

                if (i > 0)
                {
                    // From the second attempt on, the 1-based attempt number goes to the info
                    // callback.
                    DoInvokeInfoUpdate("  Attempt: " + (i + 1).ToString());
                }

                // wenn keine Antwort/Daten erwartet wurden, dann hier Transferversuche abbrechen
                if (iExpectedResponseBytes == 0)
                {
                    // The timeout is restored on this early exit too, and the driver result is
                    // returned as is, with no response check.
                    RestoreTimeout();
                    return oError;
                }

                // wenn DI: Antwort vom Gerät ist fehlerfrei (also keine Error-Bits vom Treiber gesetzt) und genau empfangene Datenbytes = erwartete Datenbytes...
                if (oError.IsError == false && iReceivedDataBytes == iExpectedResponseBytes)
                {
                    bReceiveDataError = false;
                    // A complete response can still carry a bootloader error message; this flag is
                    // turned into BLC_BOOTLOADER_ERROR after the loop.
                    bReceiveDataErrorHint = CheckBootloaderCommandResultForErrorMessage(aExpectedResponseCode);
                    // This is the only path that copies the response into aDataToReceive.
                    Array.Copy(aExpectedResponseCode, 0, aDataToReceive, 0, iReceivedDataBytes);
                    break;
                }

                // alles andere ist ein Fehler und wird mit Retries beantwortet:
                bReceiveDataError = true;
                // A driver error and a wrong byte count are handled the same way: the dump is
                // logged as WARNING and the command is resent.
                ShowAndLogDebugMessage("TransferData(): Invalid number of bytes received. Expected " + iExpectedResponseBytes.ToString() + ", received " + iReceivedDataBytes.ToString() + ", dump", EDebugLevel.WARNING, aExpectedResponseCode);

                // No retry message is logged after the last attempt.
                if (i < iTransferRetriesData)
                {
                    ShowAndLogDebugMessage("TransferData(): Retry " + (i + 1).ToString(), EDebugLevel.VERBOSE);
                }
            }

            // Restored here so that every return below runs with the previous timeout.
            RestoreTimeout();

            // Only the last attempt counts: its driver error wins, and bReceiveDataError is
            // reported only when that attempt had no driver error but the wrong byte count.
            if (oError.IsError == true)
            {
                return oError;
            }

            if (bReceiveDataErrorHint == true)
            {
                // The response bytes are attached so the caller can read the device's error
                // message.
                return new SCommunicationError(ECommunicationError.BLC_BOOTLOADER_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aDataToReceive));
            }

            if (bReceiveDataError == true)
            {
                return new SCommunicationError(ECommunicationError.BLC_INVALID_NUMBER_OF_RESPONSE_BYTES);
            }

            // On success the count equals iDataBytesToReceive.
            return new SCommunicationError(ECommunicationError.NO_ERROR, iReceivedDataBytes);
        }
    }
}
