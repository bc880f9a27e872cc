/*
 * Drives a page-based bootloader over a serial-style port: commands go out through the abstract
 * TransferData, and each short reply is compared with fixed command byte arrays. GetBootloaderInfo
 * must run first. It decodes the version, MCU model, page size, page count and reset-vector
 * timeout, stores them in an SLDBootloaderInfo boxed in StructBootloaderInfo, and the
 * StructBootloaderInfo overloads later unbox it for the page size. Writing then goes through
 * WriteResetVector, WritePages or WriteSinglePage and WriteAppHeader, and SendReadyCommand ends
 * the sequence. Each public call first stores its timeout in a shared protected property, so the
 * value set by one call persists into later ones.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using GarroVik.Communication;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Interfaces;
using Communication = GarroVik.Communication.Communication;

#endregion

namespace GarroVik.Communication.Base.BL {
    /// <summary>
    /// Base for bootloaders whose subclasses supply the port setup and the framing in TransferData,
    /// while the info decoding, page loop and reply checks live here.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class UnknownLDBootloader : UnknownBootloader {
        #region Constants

        private const int WAIT_THREAD_SLEEP_TIME = 10;
        private const int RECEIVE_THREAD_SLEEP_TIME = 5;

        private const int TIMEOUT_READ = 100;
        private const int TIMEOUT_WRITE = 100;

        private const int TIMEOUT_CONNECTION_CHECK = 100;
        /// <summary>
        /// Multiplier for byte 7 of the info reply: a raw value of 20 becomes a reset-vector
        /// timeout of 20 * 1000 = 20000.
        /// </summary>
        private const int TIMEOUT_PARAMETER_COMMIT = 1000;

        private const int TRANSFER_RETRIES_RAW_PACKET = 0;
        /// <summary>
        /// Value that WriteResetVector puts back into TransferRetriesData after temporarily
        /// lowering it to 1.
        /// </summary>
        private const int TRANSFER_RETRIES_DATA = 2;
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 5;

        private const int DISCONNECT_DELAY = 500;

        /// <summary>
        /// Fallback timeouts. Every public method swaps its iTimeout argument for one of these
        /// whenever that argument is zero or less.
        /// </summary>
        protected const int BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF            = 150;
        protected const int BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY       = 8000;
        /// <summary>
        /// Reset-vector timeout used when the info reply is older than version 1.3.0, when the
        /// caller gives no positive timeout, or when the info path fails.
        /// </summary>
        protected const int WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT = 18000;
        protected const int WRITEFLASHPAGE_TIMEOUT_GENERAL                 = 150;
        protected const int WRITEFLASHPAGE_TIMEOUT_CAN_GENERAL             = 200;
        #endregion

        #region Enums

        /// <summary>
        /// Selects what the subclass's TransferData sends and which reply
        /// CheckBootloaderCommandResultForSuccessMessage accepts for it.
        /// </summary>
        public enum EBootloaderCommand {
            CMD_BOOTLOADER_INFO,
            CMD_BOOTLOADER_WRITE_RESET_VECTOR,
            CMD_BOOTLOADER_WRITE_PAGE,
            CMD_BOOTLOADER_WRITE_APP_HEADER,
            CMD_BOOTLOADER_READY
        }
        #endregion

        #region Structs

        /// <summary>
        /// Device parameters decoded by GetBootloaderInfo. PageSize is a power of two from 8 to
        /// 8192, and Max_WRITERESETV_Timeout is -1 when the reply predates version 1.3.0.
        /// </summary>
        public struct SLDBootloaderInfo {
            public EMCUModel MCUModel;
            public int PageSize;
            public int PagesNum;
            public int Max_WRITERESETV_Timeout;
        }
        #endregion

        #region Variables

        private static string C_DEBUG_NAME = "UNKNOWN_LD_BL";

        /// <summary>
        /// The write commands' arrays double as their expected one-byte echo. READY instead expects
        /// the separate one-byte READY_RESULT, and a one-byte ERROR reply marks a rejected command.
        /// The fields are protected and writable, so subclasses can replace them.
        /// </summary>
        protected byte[] CMD_BOOTLOADER_INFO                    = new byte[] { 0x60, 0x00 };
        protected byte[] CMD_BOOTLOADER_WRITE_RESET_VECTOR      = new byte[] { 0x30 };
        protected byte[] CMD_BOOTLOADER_WRITE_PAGE              = new byte[] { 0x20 };
        protected byte[] CMD_BOOTLOADER_WRITE_APP_HEADER         = new byte[] { 0x38 };
        protected byte[] CMD_BOOTLOADER_READY                   = new byte[] { 0x40, 0x00 };
        protected byte[] CMD_BOOTLOADER_READY_RESULT            = new byte[] { 0x40 };
        protected byte[] CMD_BOOTLOADER_ERROR                   = new byte[] { 0x00 };

        /* Command parameters */

        protected int CMDBL_BLINF_Timeout { get; set; } = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF;
        /// <summary>
        /// Holds the timeout chosen by the most recent public call, whether its argument or the
        /// fallback, where protected overrides of TransferData can read it.
        /// </summary>
        protected int CMDBL_WRITE_RESETV_Timeout { get; set; } = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT;
        protected int CMDBL_WRITEFLASHPAGE_Timeout { get; set; } = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF;
        protected int CMDBL_COMMAND_READY_Timeout { get; set; } = BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY;
        #endregion

        #region Methods
        #region Constructors

        protected UnknownLDBootloader() : base() {
        }
        #endregion

        #region Methods

        /// <summary>
        /// Subclasses open and configure the port here; TransferRawPacket depends on Serial and
        /// Port being usable afterwards.
        /// </summary>
        public abstract override SCommunicationError InitSerialInterface();

        #region Read/Write
        #region Command helpers

        /// <summary>
        /// Instance shortcut that attaches this object's Serial port to the log entry. The caller
        /// attributes fill in the source location automatically.
        /// </summary>
        private void ShowAndLogDebugMessage(
            String s,
            GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel,
            Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1) {
            ShowAndLogDebugMessageStatic(
                s,
                iDebugLevel,
                Serial,
                e,
                filePath,
                memberName,
                callingLineNum);
        }

        /// <summary>
        /// Wraps an already-built string in a Lazy so every logging path ends in the single Lazy
        /// overload below.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(
            String s,
            GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel,
            IPortIdentifier port,
            Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1) {
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s),
                iDebugLevel,
                port,
                e,
                filePath,
                memberName,
                callingLineNum);
        }

        /// <summary>
        /// Adds the fixed "UNKNOWN_LD_BL" tag and the current thread ID, both as Lazy values, so
        /// neither is computed until Communication reads it.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(
            Lazy<string> s,
            EDebugLevel iDebugLevel,
            IPortIdentifier port,
            Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1) {
            Communication.ShowAndLogDebugMessage(
              new Lazy<string>(() => C_DEBUG_NAME),
              new Lazy<string>(() => Communication.GetThreadID()),
              s,
              iDebugLevel,
              port,
              e,
              filePath,
              memberName,
              callingLineNum
            );
        }

        /// <summary>
        /// Appends a hex dump of data inside the Lazy. For example, {0x20, 0x01} yields "msg :
        /// 20-01", while a null or empty array yields "msg : null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(
            String s,
            GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel,
            byte[] data,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1) {

            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s + " : " + (data == null || data.Length == 0 ? "null|empty" : BitConverter.ToString(data))),
                iDebugLevel,
                Serial,
                null,
                filePath,
                memberName,
                callingLineNum);
        }
        #endregion

        /// <summary>
        /// Sends one packet and reads back exactly iBytesToReceive bytes, making up to
        /// iTransferRetriesRawPacket + 1 attempts. It returns NONE with the byte count, RD_TIMEOUT
        /// if the last attempt did not complete, or COMM_ERROR carrying any exception. The out
        /// array is allocated first so it is assigned on every return path.
        /// </summary>
        internal virtual SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);
            aPacketToReceive = new byte[iBytesToReceive];

            int iRcvdDataWaiting = 0;

            int i_read_data_cnt = 0;

            int read_data_cnt;

            bool timeout = false;

            try {
                // The loop uses <=, so a retry count of 0 still makes exactly one attempt.
                for (read_data_cnt = 0; read_data_cnt <= iTransferRetriesRawPacket; read_data_cnt++) {
                    // Clearing both buffers before each attempt keeps leftover bytes from an
                    // earlier attempt from being read as this reply.
                    Serial.DiscardInBuffer();
                    Serial.DiscardOutBuffer();

                    Serial.Write(aPacketToSend, 0, iBytesToSend);

                    // A receive count of zero or less means send-only: the loop exits with timeout
                    // still false, and the call returns NONE with a count of 0.
                    if (iBytesToReceive <= 0) {
                        break;
                    }
                    // Any result of zero or more from WaitForBytesReceived is taken to mean the
                    // reply has arrived.
                    if (WaitForBytesReceived(iBytesToReceive) >= 0) {
                        iRcvdDataWaiting = Port.BytesToRead;

                        // If the port reports nothing waiting, it falls back to asking Read for
                        // the expected count.
                        if (iRcvdDataWaiting == 0) {
                            iRcvdDataWaiting = iBytesToReceive;
                        }

                        var tmp_arr = new byte[iRcvdDataWaiting];

                        i_read_data_cnt = Serial.Read(out tmp_arr, 0, iRcvdDataWaiting);

                        // Exactly the amount of bytes we wanted to receive:
                        if (i_read_data_cnt == iBytesToReceive) {
                            // Exact length: the buffer that was read is handed back as is.
                            aPacketToReceive = tmp_arr;
                        } else {
                            // Check if unread data in buffer is 0, should be 99% of all times:
                            bool has_unused_bytes = false;
                            // More bytes than expected: the extra bytes count as padding only if
                            // every one is 0x00. For example, with 1 expected and {0x20, 0x00,
                            // 0x00} read, the reply becomes {0x20} with a count of 1; a nonzero
                            // trailing byte instead makes the attempt a timeout.
                            for (int i = iBytesToReceive; i < tmp_arr.Length; i++) {
                                if (tmp_arr[i] != 0x00) {
                                    has_unused_bytes = true;
                                    break;
                                }
                            }

                            // Is 0, so we can use the data we want,
                            // and throw the rest away:
                            if (!has_unused_bytes) {
                                Array.Copy(tmp_arr, 0, aPacketToReceive, 0, aPacketToReceive.Length);
                                i_read_data_cnt = iBytesToReceive;
                            }
                        }

                        // Everything has been read:
                        if (i_read_data_cnt == iBytesToReceive) {
                            // A complete reply ends the retry loop at once.
                            timeout = false;
                            break;
                        } else {
                            // Otherwise run as regular timeout
                            timeout = true;
                        }
                    } else {
                        // Nothing arrived in time: the attempt is marked as timed out, the GUI
                        // update hook runs and an error is logged.
                        timeout = true;

                        Communication.GUIUpdate();

                        ShowAndLogDebugMessage("TransferRawPacket(): Receive-timeout of " + iTimeoutRead + "ms exceeded.", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.ERROR);
                    }
                    // The retry message is logged only when another attempt will actually follow.
                    if (read_data_cnt < iTransferRetriesRawPacket) {
                        ShowAndLogDebugMessage("TransferRawPacket(): Retry " + (read_data_cnt + 1), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
                    }
                }

                // Only the outcome of the final attempt decides the result; earlier failures are
                // not reported once a later attempt succeeds.
                if (timeout) {
                    return new SCommunicationError(ECommunicationError.RD_TIMEOUT);
                } else {
                    return new SCommunicationError(ECommunicationError.NONE, i_read_data_cnt);
                }
            } catch (Exception e) {
                // Port exceptions are logged as CRITICAL and returned as COMM_ERROR instead of
                // propagating.
                ShowAndLogDebugMessage("TransferRawPacket()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.COMM_ERROR, e);
            }
        }

        /// <summary>
        /// Subclass hook that frames and sends one command with its payload slice and page number
        /// and fills aDataToReceive. AffectedDataBytesOrElements in its result is read by callers
        /// as the received byte count.
        /// </summary>
        internal abstract SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataOffsetToSend, int iDataPageSizeOrDataBytesToSend, int iDataPageNumToSend, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive);

        /// <summary>
        /// Works out the page number from a byte offset. For example, with a page size of 512 and
        /// BaseAddressForPageNum at 4096, offset 5120 gives page (5120 - 4096) / 512 = 2. The
        /// alignment test uses the raw offset, not offset minus base, so 5000 fails with
        /// GENERAL_MISMATCH. A page size of zero or less skips both steps and uses page 0.
        /// </summary>
        internal SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataOffsetToSend, int iDataPageSizeOrDataBytesToSend, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive) {
            int i_pageNumDiff = 0;

            aDataToReceive = new byte[iDataBytesToReceive];

            if ((iDataPageSizeOrDataBytesToSend > 0) && ((iDataOffsetToSend % iDataPageSizeOrDataBytesToSend) != 0)) {
                return new SCommunicationError(ECommunicationError.GENERAL_MISMATCH);
            }

            if (iDataPageSizeOrDataBytesToSend > 0) {
                i_pageNumDiff = (iDataOffsetToSend - BaseAddressForPageNum) / iDataPageSizeOrDataBytesToSend;
            }

            return TransferData(oBootloaderCommand, aDataToSend, iDataOffsetToSend, iDataPageSizeOrDataBytesToSend, i_pageNumDiff, oEndian, out aDataToReceive, iDataBytesToReceive);

        }

        /// <summary>
        /// Forwards offset 0, the whole array length as the size, and its own third argument in the
        /// page-number position.
        /// </summary>
        internal SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataPageSizeOrDataBytesToSend, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive) {
            return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeOrDataBytesToSend, oEndian, out aDataToReceive, iDataBytesToReceive);
        }

        /// <summary>
        /// Command-only form: an empty payload, with offset, size and page number all zero.
        /// </summary>
        internal SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive) {
            byte[] aDataToSend = new byte[0];

            return TransferData(oBootloaderCommand,
                aDataToSend,
                0,
                0,
                0,
                oEndian,
                out aDataToReceive,
                iDataBytesToReceive);
        }

        /// <summary>
        /// The reply length is taken from the array passed in by ref, which is then replaced
        /// through the out parameter. The third argument lands in the page-number position here
        /// too.
        /// </summary>
        internal SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataPageSizeToSend, EEndian oEndian, ref byte[] aDataToReceive) {
            return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeToSend, oEndian, out aDataToReceive, aDataToReceive.Length);
        }

        #endregion

        #region Bootloader Info
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo) {
            return GetBootloaderInfo(
                out oBootloaderInfo,
                BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
            );
        }

        /// <summary>
        /// iTimeout only sets CMDBL_BLINF_Timeout. The decoding below expects this 8-byte layout:
        /// bytes 0-1 version, 2-3 model, 4 page-size shift, 5-6 page count, 7 reset-vector timeout
        /// in units of TIMEOUT_PARAMETER_COMMIT.
        /// </summary>
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);

            oBootloaderInfo = new StructBootloaderInfo(true);

            byte[] aDataRecvTmp = new byte[1];

            int recv_bytes = 0;

            SLDBootloaderInfo oSLDBootloaderInfo = new SLDBootloaderInfo();

            aDataRecvTmp = new byte[8];
            recv_bytes = 0;

            DoInvokeInfoUpdate($"Reading bootloader info {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

            // Non-positive timeouts fall back to 150.
            if (iTimeout > 0) {
                CMDBL_BLINF_Timeout = iTimeout;
            } else {
                CMDBL_BLINF_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF;
            }

            oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_INFO, EEndian.UNKNOWN, out aDataRecvTmp, aDataRecvTmp.Length);
            recv_bytes = oERRComState.AffectedDataBytesOrElements;

            // Resend command if nothing or an error reply was received
            if ((GetDeviceType() != EBootloaderClasses.LD_CAN__FM3
                 && recv_bytes <= 0)
                || (recv_bytes == CMD_BOOTLOADER_ERROR.Length
                    && Tools.ConvertByteArray2Int(aDataRecvTmp, 0, recv_bytes, false, false) == Tools.ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length, false, false))) {
                // The command is resent once when the reply is exactly the one-byte error value.
                // It is also resent when no bytes came back, unless the device type is
                // LD_CAN__FM3; for that type an empty reply is not retried.
                Communication.GUIUpdate();

                // The second attempt asks for only 7 bytes, one fewer than the first request.
                aDataRecvTmp = new byte[7];
                recv_bytes = 0;

                oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_INFO, EEndian.UNKNOWN, out aDataRecvTmp, aDataRecvTmp.Length);
                recv_bytes = oERRComState.AffectedDataBytesOrElements;
            }

            Communication.GUIUpdate();

            // A transport error is returned as is, before any decoding.
            if (oERRComState.IsError) {
                return oERRComState;
            }

            // Decoding goes ahead on any non-empty reply but the one-byte error reply. A reply
            // shorter than the offsets read below surfaces as an exception from indexing or from
            // the conversion helper.
            if (recv_bytes > 0
                && !(recv_bytes == CMD_BOOTLOADER_ERROR.Length
                    && Tools.ConvertByteArray2Int(aDataRecvTmp, 0, recv_bytes, false, false) == Tools.ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length, false, false))) {
                // Bytes 0 and 1 become major.minor; for example, {0x01, 0x03} gives 1.3.0, which
                // selects the newer layout below.
                oBootloaderInfo.SWVersion = new Version(aDataRecvTmp[0], aDataRecvTmp[1], 0);
                if (oBootloaderInfo.SWVersion >= new Version("1.3.0")) {
                    // From 1.3.0 on, bytes 2-3 are converted together into the EMCUModel value,
                    // with the helper's third flag set as for the page count.
                    oBootloaderInfo.MCUModel = (EMCUModel)(Tools.ConvertByteArray2Int(aDataRecvTmp, 2, 2, true, false));
                } else {
                    // Before 1.3.0, bytes 2 and 3 form a pair: {0, 0} and {0, 1} map to the two
                    // models tested below, and any other pair becomes UNKNOWN.
                    var processor = new Version(aDataRecvTmp[2], aDataRecvTmp[3], 0);
                    if (processor == new Version(0 + "." + 0 + ".0")) {
                        oBootloaderInfo.MCUModel = EMCUModel.RENESAS21257;
                    } else if (processor == new Version(0 + "." + 1 + ".0")) {
                        oBootloaderInfo.MCUModel = EMCUModel.RENESAS21258;
                    } else {
                        oBootloaderInfo.MCUModel = EMCUModel.UNKNOWN;
                    }
                }

                oSLDBootloaderInfo.MCUModel = (EMCUModel)oBootloaderInfo.MCUModel;

                // Calculate the page size and number of pages
                int i_pageShiftFactor = 0;
                byte arg = 1; // 0x01;

                try {
                    if (!oERRComState.IsError) {
                        i_pageShiftFactor = Tools.ConvertByteArray2Int(aDataRecvTmp, 4, 1, false, false);

                        // Page size is 1 shifted left by byte 4; for example, 9 gives 512. Only
                        // shifts 3 to 13, giving 8 to 8192, pass; anything else sets
                        // GENERAL_MISMATCH and stops the remaining fields.
                        oSLDBootloaderInfo.PageSize = (arg) << i_pageShiftFactor;

                        if (oSLDBootloaderInfo.PageSize < 8 || oSLDBootloaderInfo.PageSize > 8192) {
                            oERRComState = new SCommunicationError(ECommunicationError.GENERAL_MISMATCH);
                        }
                    }
                } catch (Exception e) {
                    oERRComState = new SCommunicationError(ECommunicationError.COMM_ERROR, e);
                }

                try {
                    if (!oERRComState.IsError) {
                        // Bytes 5-6 give the page count; it is read only if the page size passed.
                        oSLDBootloaderInfo.PagesNum = Tools.ConvertByteArray2Int(aDataRecvTmp, 5, 2, true, false);
                    }
                } catch (Exception e) {
                    oERRComState = new SCommunicationError(ECommunicationError.COMM_ERROR, e);
                }

                if (!oERRComState.IsError && oBootloaderInfo.SWVersion >= new Version("1.3.0")) {
                    try {
                        // For example, byte 7 = 18 gives 18000. The value goes both into the
                        // struct and into CMDBL_WRITE_RESETV_Timeout.
                        oSLDBootloaderInfo.Max_WRITERESETV_Timeout = Tools.ConvertByteArray2Int(aDataRecvTmp, 7, 1, false, false) * TIMEOUT_PARAMETER_COMMIT;
                        CMDBL_WRITE_RESETV_Timeout = oSLDBootloaderInfo.Max_WRITERESETV_Timeout;
                    } catch (Exception e) {
                        oERRComState = new SCommunicationError(ECommunicationError.COMM_ERROR, e);
                    }

                } else {
                    // This branch also runs when an earlier step set an error; that error is
                    // returned just below, after the default timeout has been restored.
                    oSLDBootloaderInfo.Max_WRITERESETV_Timeout = -1;
                    CMDBL_WRITE_RESETV_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT;
                }
            } else {
                // An empty reply, or one that is just the error byte, counts as a read error.
                oERRComState = new SCommunicationError(ECommunicationError.RD_ERROR);
            }

            if (oERRComState.IsError) {
                return oERRComState;
            }

            // Determine the bootloader type
            switch (oBootloaderInfo.MCUModel) {
                // Groups the decoded models into bootloader families; several models share a
                // family, and any model not listed falls to Unknown.
                case EMCUModel.UNKNOWN:
                    oBootloaderInfo.BootloaderType = EBootloader.Unknown;
                    break;

                case EMCUModel.RENESAS21257:
                case EMCUModel.RENESAS21258:
                    oBootloaderInfo.BootloaderType = EBootloader.R8C;
                    break;

                case EMCUModel.RENESAS96333:
                case EMCUModel.RENESAS96335:
                case EMCUModel.RENESAS96336:
                case EMCUModel.RENESAS96337:
                    oBootloaderInfo.BootloaderType = EBootloader.RL78;
                    break;

                case EMCUModel.RENESAS96385:
                case EMCUModel.RENESAS96386:
                case EMCUModel.RENESAS96387:
                case EMCUModel.RENESAS96388:
                    oBootloaderInfo.BootloaderType = EBootloader.RL78;
                    break;

                case EMCUModel.STM32_100RE_MVLLQ:
                case EMCUModel.STM32F051R6:
                case EMCUModel.STM32F051:
                case EMCUModel.STM32F091:
                    oBootloaderInfo.BootloaderType = EBootloader.STM32;
                    break;

                case EMCUModel.STM32F103RB:
                case EMCUModel.STM32F103RE: //reused
                case EMCUModel.STM32F302:
                    oBootloaderInfo.BootloaderType = EBootloader.STM32;
                    break;

                case EMCUModel.R5F10PPC:
                case EMCUModel.R5F10PRA:
                case EMCUModel.R5F10PPL:
                    oBootloaderInfo.BootloaderType = EBootloader.PIC;
                    break;

                case EMCUModel.MB9AF135K:
                case EMCUModel.MB9AF137M:
                case EMCUModel.MB9AF143L:
                case EMCUModel.MB9AF143M:
                case EMCUModel.MB9AF143N:
                case EMCUModel.MB9AF143S:
                case EMCUModel.MB9AF144K:
                case EMCUModel.MB9AF144L:
                case EMCUModel.MB9AF144M:
                case EMCUModel.MB9AF144N:
                case EMCUModel.MB9AF144S:
                case EMCUModel.MB9AF156K:
                case EMCUModel.MB9AF156L:
                case EMCUModel.MB9AF156M:
                case EMCUModel.MB9AF156N:
                case EMCUModel.MB9AF156S:
                case EMCUModel.MB9B120T: // reused
                case EMCUModel.MB9B120U: // reused
                    oBootloaderInfo.BootloaderType = EBootloader.FM4;
                    break;

                case EMCUModel.MB9BF504N:
                case EMCUModel.MB9BF504Q:
                case EMCUModel.MB9BF504T:
                    oBootloaderInfo.BootloaderType = EBootloader.FM3;
                    break;

                case EMCUModel.STM8S003F3: //reused
                    oBootloaderInfo.BootloaderType = EBootloader.STM8;
                    break;

                case EMCUModel.STM8S005K6:
                    oBootloaderInfo.BootloaderType = EBootloader.MISADEX;
                    break;

                case EMCUModel.NRF51822_CEAA:
                case EMCUModel.NRF51822_CDAB:
                case EMCUModel.NRF51822_CFAC:
                    oBootloaderInfo.BootloaderType = EBootloader.NRF51;
                    break;
                case EMCUModel.CY8C4126AZI_455:
                    oBootloaderInfo.BootloaderType = EBootloader.Cypress;
                    break;
                case EMCUModel.GD32L233KB:
                case EMCUModel.GD32L233KBT:
                case EMCUModel.GD32L233KC:
                    oBootloaderInfo.BootloaderType = EBootloader.MISADEX;
                    break;
                default:
                    oBootloaderInfo.BootloaderType = EBootloader.Unknown;
                    break;
            }

            // The LD-specific values travel boxed in SpecificBootloaderInfo; the
            // StructBootloaderInfo overloads below unbox them and throw InvalidCastException if
            // another type was stored there.
            oBootloaderInfo.SpecificBootloaderInfo = oSLDBootloaderInfo;

            // The decoded info is also kept in the BootloaderVersionInfo member.
            BootloaderVersionInfo = oBootloaderInfo;

            return oERRComState;
        }
        #endregion

        #region Command Result Check
        /// <summary>
        /// Picks the expected echo for each command. CMD_BOOTLOADER_INFO has no entry, so it always
        /// yields false here.
        /// </summary>
        protected virtual bool CheckBootloaderCommandResultForSuccessMessage(EBootloaderCommand oCommand, byte[] btarResultBytes) {
            byte[] btarSuccessBytes = new byte[0];

            switch (oCommand) {
                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                    btarSuccessBytes = CMD_BOOTLOADER_WRITE_RESET_VECTOR;
                    break;
                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                    btarSuccessBytes = CMD_BOOTLOADER_WRITE_PAGE;
                    break;
                case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                    btarSuccessBytes = CMD_BOOTLOADER_WRITE_APP_HEADER;
                    break;
                case EBootloaderCommand.CMD_BOOTLOADER_READY:
                    btarSuccessBytes = CMD_BOOTLOADER_READY_RESULT;
                    break;
                default:
                    return false;
            }

            return CheckBootloaderCommandResultForSuccessMessage(btarSuccessBytes, btarResultBytes);
        }

        /// <summary>
        /// True only for a non-empty reply of the same length whose converted integer equals the
        /// expected one. For example, expected {0x20} with reply {0x20} is true, while reply {0x00}
        /// or {0x20, 0x00} is false.
        /// </summary>
        protected virtual bool CheckBootloaderCommandResultForSuccessMessage(byte[] btExpectedResult, byte[] btarResultBytes) {
            return ((btarResultBytes.Length != 0)
                    && (btarResultBytes.Length == btExpectedResult.Length)
                    && (Tools.ConvertByteArray2Int(btarResultBytes, 0, btarResultBytes.Length) == Tools.ConvertByteArray2Int(btExpectedResult, 0, btExpectedResult.Length)));
        }

        /// <summary>
        /// Recognizes the one-byte error reply; a longer reply starting with 0x00 does not match.
        /// </summary>
        protected virtual bool CheckBootloaderCommandResultForErrorMessage(byte[] btarResultBytes) {
            return ((btarResultBytes.Length == CMD_BOOTLOADER_ERROR.Length)
                    && (Tools.ConvertByteArray2Int(btarResultBytes, 0, btarResultBytes.Length) == Tools.ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length)));
        }
        #endregion

        #region Reset Vector (Overwrites base class)

        /// <summary>
        /// Takes the page size from the decoded info. The bootloader info must come from
        /// GetBootloaderInfo so that the unbox succeeds.
        /// </summary>
        public SCommunicationError WriteResetVector(byte[] btarFlashData, int iTimeout, EEndian oEndian, int iStartOffset, StructBootloaderInfo oBootloaderInfo) {
            return WriteResetVector(btarFlashData, iTimeout, oEndian, iStartOffset, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize);
        }

        /// <summary>
        /// Passes the reported reset-vector timeout. When it is -1, from a reply older than 1.3.0,
        /// the core overload switches to the 18000 default because the value is not positive.
        /// </summary>
        public SCommunicationError WriteResetVector(byte[] btarFlashData, EEndian oEndian, int iStartOffset, StructBootloaderInfo oBootloaderInfo) {
            return WriteResetVector(btarFlashData, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).Max_WRITERESETV_Timeout, oEndian, iStartOffset, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize);
        }

        public SCommunicationError WriteResetVector(byte[] btarFlashData, EEndian oEndian, int iStartOffset, int iPageSize) {
            return WriteResetVector(btarFlashData, WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT, oEndian, iStartOffset, iPageSize);
        }

        /// <summary>
        /// Writes the reset-vector data starting at iStartOffset, rounded down to a page boundary,
        /// and succeeds only if the reply echoes the command byte. A null or empty array gives
        /// PARAM_ERROR. iPageSize must be nonzero, since it is used as a divisor below.
        /// </summary>
        public virtual SCommunicationError WriteResetVector(byte[] btarFlashData, int iTimeout, EEndian oEndian, int iStartOffset, int iPageSize) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);
            if (btarFlashData == null || btarFlashData.Length == 0) {
                return new SCommunicationError(ECommunicationError.PARAM_ERROR);
            }

            DoInvokeInfoUpdate($"Writing reset vectors {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

            if (iTimeout > 0) {
                CMDBL_WRITE_RESETV_Timeout = iTimeout;
            } else {
                CMDBL_WRITE_RESETV_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT;
            }

            // Aligns down: offset 1300 with 512-byte pages gives 1300 % 512 = 276, so the offset
            // becomes 1024. A negative offset that cannot be aligned to zero or above is clamped
            // to 0.
            int iOffsetError = iStartOffset % iPageSize;
            if (iOffsetError != 0) {
                if (iStartOffset - iOffsetError >= 0) {
                    iStartOffset -= iOffsetError;
                } else {
                    iStartOffset = 0;
                }
            }

            byte[] barr_dataRecvTmp = new byte[CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length];
            // Retries for this command are set to 1 and put back to TRANSFER_RETRIES_DATA after
            // the transfer returns without error.
            TransferRetriesData = 1;
            // The offset is already aligned, so the page-number overload's alignment check passes,
            // and the page number comes from offset minus BaseAddressForPageNum.
            oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarFlashData, iStartOffset, iPageSize, oEndian, out barr_dataRecvTmp, barr_dataRecvTmp.Length);
            int iRcvdDataCnt = oERRComState.AffectedDataBytesOrElements;
            if (oERRComState.IsError) {
                return oERRComState;
            }
            TransferRetriesData = TRANSFER_RETRIES_DATA;

            // A transfer without error is not enough: the reply must also equal the command's own
            // byte, otherwise REPLY_UNEXPECTED is returned.
            if (iRcvdDataCnt > -1 && CheckBootloaderCommandResultForSuccessMessage(EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR, barr_dataRecvTmp)) {
                oERRComState = new SCommunicationError(ECommunicationError.NONE);
            } else {
                oERRComState = new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED);
            }

            return oERRComState;
        }

        #endregion

        #region Write Pages

        public virtual SCommunicationError WriteSinglePage(byte[] btarSingleFlashPageData, EEndian oEndian, int iPageSize, int iPageNum) {
            return WriteSinglePage(btarSingleFlashPageData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, iPageSize, iPageNum);
        }

        /// <summary>
        /// Uses whatever CMDBL_WRITEFLASHPAGE_Timeout the last write call stored, not a fixed
        /// default.
        /// </summary>
        public SCommunicationError WriteSinglePage(byte[] btarFlashPageData, EEndian oEndian, StructBootloaderInfo oBootloaderInfo, int iPageNum) {
            return WriteSinglePage(btarFlashPageData, CMDBL_WRITEFLASHPAGE_Timeout, oEndian, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize, iPageNum);
        }

        /// <summary>
        /// Sends one page with the caller's page number and offset 0, bypassing the offset-to-page
        /// calculation. The data length must equal iPageSize exactly, otherwise GENERAL_MISMATCH.
        /// </summary>
        public virtual SCommunicationError WriteSinglePage(byte[] btarSingleFlashPageData, int iTimeout, EEndian oEndian, int iPageSize, int iPageNum) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);

            if (btarSingleFlashPageData == null || btarSingleFlashPageData.Length == 0) {
                return new SCommunicationError(ECommunicationError.PARAM_ERROR);
            }

            if (btarSingleFlashPageData.Length != iPageSize) {
                return new SCommunicationError(ECommunicationError.GENERAL_MISMATCH);
            }

            DoInvokeInfoUpdate($"Writing flash page {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

            if (iTimeout > 0) {
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout;
            } else {
                CMDBL_WRITEFLASHPAGE_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF;
            }
            byte[] barr_dataRecvTmp = new byte[CMD_BOOTLOADER_WRITE_PAGE.Length];
            oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE, btarSingleFlashPageData, 0, iPageSize, iPageNum, oEndian, out barr_dataRecvTmp, barr_dataRecvTmp.Length);
            int iRcvdDataCnt = oERRComState.AffectedDataBytesOrElements;
            if (oERRComState.IsError) {
                return oERRComState;
            }

            if (iRcvdDataCnt > -1 && CheckBootloaderCommandResultForSuccessMessage(EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE, barr_dataRecvTmp)) {
                oERRComState = new SCommunicationError(ECommunicationError.NONE);
            } else {
                oERRComState = new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED);
            }

            return oERRComState;
        }


        public virtual SCommunicationError WritePages(byte[] btarFlashData, EEndian oEndian, int iPageSize, int iStartAddressResetVectorsOffset, int iLengthResetVectors, int iStartAddressAppHeaderOffset, int iLengthAppHeader, List<SFlashDataRange> lstExcludeFlashDataAddressRange, int iStartOffset, int iLength, int iSendWakeUpTime = -1) {
            return WritePages(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, iPageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength, iSendWakeUpTime);
        }

        /// <summary>
        /// Walks the image page by page from the aligned start offset. It skips the app-header
        /// page, the reset-vector page and any excluded range, sends the rest, and stops at the
        /// first failed page. lstExcludeFlashDataAddressRange must be non-null because it is
        /// scanned on every iteration.
        /// </summary>
        public virtual SCommunicationError WritePages(byte[] btarFlashData, int iTimeout, EEndian oEndian, int iPageSize, int iStartAddressResetVectorsOffset, int iLengthResetVectors, int iStartAddressAppHeaderOffset, int iLengthAppHeader, List<SFlashDataRange> lstExcludeFlashDataAddressRange, int iStartOffset, int iLength, int iSendWakeUpTime = -1) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);

            int iCurPercentageUpdate = 0;

            if (btarFlashData == null || btarFlashData.Length == 0) {
                return new SCommunicationError(ECommunicationError.PARAM_ERROR);
            }

            DoInvokeInfoUpdate($"Writing flash page {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

            if (iTimeout > 0) {
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout;
            } else {
                CMDBL_WRITEFLASHPAGE_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF;
            }

            // Start time for the wake-up check at the bottom of the loop.
            var start_time = DateTime.Now;

            byte[] barr_dataRecvTmp = new byte[CMD_BOOTLOADER_WRITE_PAGE.Length];

            // Same align-down rule as in WriteResetVector.
            int iOffsetError = iStartOffset % iPageSize;

            if (iOffsetError != 0) {
                if (iStartOffset - iOffsetError >= 0) {
                    iStartOffset -= iOffsetError;
                } else {
                    iStartOffset = 0;
                }
            }

            // An iLength of 0 means everything from the page-aligned start offset up to, but not
            // including, the last page of the image.
            if (iLength == 0) {
                iLength = btarFlashData.Length - iStartOffset - iPageSize;
            }

            // Page total used only for progress, and rounded: a length of 2600 with 512-byte pages
            // gives 5.08, so 5.
            int i_totalPages = (int)Math.Round((double)(iLength) / iPageSize);

            int iOffsetCnt = 0;

            int iPagesWrittenCnt = 0;
            int iPagesSucceededCnt = 0;
            // Both bounds are inclusive, and a page is visited only if it lies wholly inside the
            // image. With start 0, length 1024 and 512-byte pages, offsets 0, 512 and 1024 are all
            // visited.
            while (((iStartOffset + iOffsetCnt) <= (iStartOffset + iLength))
                   && ((iStartOffset + iOffsetCnt) <= (btarFlashData.Length - iPageSize))) {
                // A page is skipped when its start address lies within one page of the app-header
                // offset, within one page of the reset-vector offset, or inside any exclude range
                // with inclusive ends. Those two regions are written separately by WriteAppHeader
                // and WriteResetVector.
                if (!((((iStartOffset + iOffsetCnt) >= iStartAddressAppHeaderOffset) && ((iStartOffset + iOffsetCnt) <= (iStartAddressAppHeaderOffset + iPageSize - 1)))
                      || (((iStartOffset + iOffsetCnt) >= iStartAddressResetVectorsOffset) && ((iStartOffset + iOffsetCnt) <= (iStartAddressResetVectorsOffset + iPageSize - 1)))
                      || ((lstExcludeFlashDataAddressRange.TrueForAll(delegate (SFlashDataRange x) {
                          return !(((iStartOffset + iOffsetCnt) >= x.StartAddress) && ((iStartOffset + iOffsetCnt) <= x.EndAddress));
                      }) == false)))) {
                    // The page is sent only if FlashEmptyPages is set or CheckForNonFF returns
                    // true for this page's bytes.
                    if (FlashEmptyPages || CheckForNonFF(btarFlashData, (iStartOffset + iOffsetCnt), iPageSize)) {
                        // The page-number overload derives the page from the offset relative to
                        // BaseAddressForPageNum.
                        oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE, btarFlashData, (iStartOffset + iOffsetCnt), iPageSize, oEndian, out barr_dataRecvTmp, barr_dataRecvTmp.Length);

                        int iRcvdDataCnt = oERRComState.AffectedDataBytesOrElements;

                        // This counts attempted sends, including failed ones, for the final log
                        // line; the info text shows successes counted before this page.
                        iPagesWrittenCnt++;
                        DoInvokeInfoUpdate($"Writing flash page " + iPagesSucceededCnt
                            + $" pages {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

                        // Progress is based on successful pages: 2 of 5 gives 40. A total of 0
                        // shows 100.
                        var iNewPercentageUpdate = i_totalPages != 0
                            ? (int)Math.Round((double)iPagesSucceededCnt / i_totalPages * 100) : 100;

                        // The percentage event fires only when the rounded value changes.
                        if (iCurPercentageUpdate != iNewPercentageUpdate) {
                            iCurPercentageUpdate = iNewPercentageUpdate;

                            DoInvokePercentageUpdate(iCurPercentageUpdate);
                        }

                        if (iRcvdDataCnt > -1 && CheckBootloaderCommandResultForSuccessMessage(EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE, barr_dataRecvTmp)) {
                            oERRComState = new SCommunicationError(ECommunicationError.NONE);

                            iPagesSucceededCnt++;
                        } else {
                            oERRComState = new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED);
                        }
                    }
                }

                // oERRComState changes only when a page is sent, so skipped pages keep the last
                // result, and the first failed page ends the loop.
                if (oERRComState.IsError) {
                    break;
                }

                iOffsetCnt += iPageSize;

                // Once the elapsed time reaches iSendWakeUpTime, SendWakeUp runs after every
                // following page. With the default of -1 it runs after every page from the start.
                if ((int)Math.Round(DateTime.Now.Subtract(start_time).TotalMilliseconds) >= iSendWakeUpTime) {
                    SendWakeUp();
                }
            }

            // 100% is reported only when the whole run succeeded.
            if (!oERRComState.IsError) {
                DoInvokePercentageUpdate(100);
            }

            ShowAndLogDebugMessage("WritePages(): Pages written: " + iPagesWrittenCnt, EDebugLevel.INFORMATION);

            return oERRComState;
        }

        /// <summary>
        /// No-op hook that WritePages calls once the wake-up interval has passed; subclasses
        /// override it to keep the device awake.
        /// </summary>
        protected virtual void SendWakeUp() { }

        /// <summary>
        /// iSendWakeUpTime is not passed through, so the -1 default applies.
        /// </summary>
        public SCommunicationError WritePages(byte[] btarFlashData, int iTimeout, EEndian oEndian, StructBootloaderInfo oBootloaderInfo, int iStartAddressResetVectorsOffset, int iLengthResetVectors, int iStartAddressAppHeaderOffset, int iLengthAppHeader, List<SFlashDataRange> lstExcludeFlashDataAddressRange, int iStartOffset, int iLength) {
            return WritePages(btarFlashData, iTimeout, oEndian, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength);
        }

        public SCommunicationError WritePages(byte[] btarFlashData, EEndian oEndian, StructBootloaderInfo oBootloaderInfo, int iStartAddressResetVectorsOffset, int iLengthResetVectors, int iStartAddressAppHeaderOffset, int iLengthAppHeader, List<SFlashDataRange> lstExcludeFlashDataAddressRange, int iStartOffset, int iLength) {
            return WritePages(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength);
        }

        #endregion

        #region App Header

        public SCommunicationError WriteAppHeader(byte[] btarFlashData, int iTimeout, EEndian oEndian, StructBootloaderInfo oBootloaderInfo, int iStartAddressAppHeaderOffset) {
            return WriteAppHeader(btarFlashData, iTimeout, oEndian, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize, iStartAddressAppHeaderOffset);
        }

        public SCommunicationError WriteAppHeader(byte[] btarFlashData, EEndian oEndian, StructBootloaderInfo oBootloaderInfo, int iStartAddressAppHeaderOffset) {
            return WriteAppHeader(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, ((SLDBootloaderInfo)(oBootloaderInfo.SpecificBootloaderInfo)).PageSize, iStartAddressAppHeaderOffset);
        }

        public SCommunicationError WriteAppHeader(byte[] btarFlashData, EEndian oEndian, int iPageSize, int iStartAddressAppHeaderOffset) {
            return WriteAppHeader(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, iPageSize, iStartAddressAppHeaderOffset);
        }

        /// <summary>
        /// No alignment is done here, unlike WriteResetVector. An offset that is not a multiple of
        /// iPageSize comes back as GENERAL_MISMATCH from the page-number overload.
        /// </summary>
        public virtual SCommunicationError WriteAppHeader(byte[] btarFlashData, int iTimeout, EEndian oEndian, int iPageSize, int iStartAddressAppHeaderOffset) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);

            if (btarFlashData == null || btarFlashData.Length == 0) {
                return new SCommunicationError(ECommunicationError.PARAM_ERROR);
            }

            DoInvokeInfoUpdate($"Writing application header {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

            if (iTimeout > 0) {
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout;
            } else {
                CMDBL_WRITEFLASHPAGE_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF;
            }
            byte[] barr_dataRecvTmp = new byte[CMD_BOOTLOADER_WRITE_APP_HEADER.Length];
            // The page number is taken from the header offset relative to BaseAddressForPageNum.
            oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER, btarFlashData, iStartAddressAppHeaderOffset, iPageSize, oEndian, out barr_dataRecvTmp, barr_dataRecvTmp.Length);
            int iRcvdDataCnt = oERRComState.AffectedDataBytesOrElements;
            if (oERRComState.IsError) {
                return oERRComState;
            }

            if (iRcvdDataCnt > -1 && CheckBootloaderCommandResultForSuccessMessage(EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER, barr_dataRecvTmp)) {
                oERRComState = new SCommunicationError(ECommunicationError.NONE);
            } else {
                oERRComState = new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED);
            }

            return oERRComState;
        }

        #endregion

        #region Bootloader Restart

        public virtual SCommunicationError SendReadyCommand() {
            return SendReadyCommand(BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY);
        }

        /// <summary>
        /// Success requires the one-byte CMD_BOOTLOADER_READY_RESULT as the reply, not the two-byte
        /// CMD_BOOTLOADER_READY array. Non-positive timeouts fall back to 8000.
        /// </summary>
        public virtual SCommunicationError SendReadyCommand(int iTimeout) {
            SCommunicationError oERRComState = new SCommunicationError(ECommunicationError.NONE);

            DoInvokeInfoUpdate($"Sending ready command {(HasDeviceNumber ? "(Device: " + iDeviceNumber + ")" : "")}...");

            if (iTimeout > 0) {
                CMDBL_COMMAND_READY_Timeout = iTimeout;
            } else {
                CMDBL_COMMAND_READY_Timeout = BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY;
            }

            byte[] barr_dataRecvTmp = new byte[CMD_BOOTLOADER_READY_RESULT.Length];
            // Command-only transfer: no payload, offset or page number.
            oERRComState = TransferData(EBootloaderCommand.CMD_BOOTLOADER_READY, EEndian.UNKNOWN, out barr_dataRecvTmp, barr_dataRecvTmp.Length);
            int iRcvdDataCnt = oERRComState.AffectedDataBytesOrElements;
            if (oERRComState.IsError) {
                return oERRComState;
            }

            if (iRcvdDataCnt > -1 && CheckBootloaderCommandResultForSuccessMessage(EBootloaderCommand.CMD_BOOTLOADER_READY, barr_dataRecvTmp)) {
                oERRComState = new SCommunicationError(ECommunicationError.NONE);
            } else {
                oERRComState = new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED);
            }

            return oERRComState;
        }

        #endregion
        #endregion
        #endregion
    }
}
