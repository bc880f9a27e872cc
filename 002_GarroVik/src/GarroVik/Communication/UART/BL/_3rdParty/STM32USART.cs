/*
 * Drives a bootloader reached over a serial port through a command-and-reply protocol. Most
 * operations send a one-byte command code, then an address or payload packet, and the protection
 * commands read one more byte that must equal ACK. InitSerialInterface sets the port to 115200
 * baud, even parity, 8 data bits and one stop bit before any transfer. Command helpers go through
 * TransferData and ReadData, while TransferRawPacket writes, waits and retries on the raw port.
 * Debug output goes through shared helpers that tag each entry with C_DEBUG_NAME and the caller's
 * file, member and line.
 */
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Runtime.CompilerServices;
namespace GarroVik.Communication.UART.BL._3rdParty
{
	public class STM32USART : UnknownBootloader
	{
		/// <summary>
		/// Each value is the command byte itself, because TransferData(EBootloaderCommand, ...)
		/// sends the value cast to byte as a one-byte packet. Get, GetVersion and GetID take 0, 1
		/// and 2 by default numbering.
		/// </summary>
		private enum EBootloaderCommand : byte
		{
			Get,
			GetVersion,
			GetID,
			ReadMemory = 17,
			Go = 33,
			WriteMemory = 49,
			EraseMemory = 67,
			ExtendErase = 68,
			Special = 80,
			ExtendedSpecial = 81,
			WriteProtect = 99,
			WriteUnprotect = 115,
			ReadoutProtect = 130,
			ReadoutUnprotect = 146,
			GetChecksum = 161
		}

		/// <summary>
		/// Source tag that the Lazy overload attaches to every log entry from this class.
		/// </summary>
		private static string C_DEBUG_NAME = "STM32_USART";

		/// <summary>
		/// Expected value of the extra byte read by the unprotect and readout-protection commands;
		/// any other value gives NACK_RECEIVED.
		/// </summary>
		private const int ACK = 121;

		private const int NACK = 31;

        /// <summary>
        /// Instance shortcut that supplies the current Serial port. The caller-info values are
        /// forwarded explicitly, so the logged location is the original call site and not one of
        /// these helpers.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            STM32USART.ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the finished text in a Lazy, so the string and Lazy overloads share one
            // logging path.
            STM32USART.ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The name and thread ID are also wrapped in Lazy, so none of the parts is produced
            // until the logger reads its Value.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump is built inside the Lazy, so formatting happens only when the logger
            // reads it. Data 01 02 0A gives "msg : 01-02-0A", and null or empty data gives "msg :
            // null|empty".
            STM32USART.ShowAndLogDebugMessageStatic(new Lazy<string>(delegate
            {
                return s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty");
            }), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

		public override SCommunicationError InitSerialInterface()
		{
			try
			{
				// Pending input and output are dropped first, so bytes from before the
				// reconfiguration are not mixed into later replies.
				Serial.DiscardOutBuffer();
				Serial.DiscardInBuffer();
				Serial.DtrEnable = false;
				Serial.BaudRate = 115200;
				Serial.Parity = Parity.Even;
				Serial.DataBits = 8;
				Serial.StopBits = StopBits.One;
				// Timeouts come from the base fields iTimeoutRead and iTimeoutWrite, and
				// TransferRawPacket quotes iTimeoutRead in its timeout message.
				Serial.ReadTimeout = iTimeoutRead;
				Serial.WriteTimeout = iTimeoutWrite;
			}
			catch (Exception ex)
			{
				// A failure on any setting skips the remaining ones and is returned as
				// GENERAL_EXCEPTION carrying the exception.
				ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, ex);
				return new SCommunicationError(ECommunicationError.GENERAL_EXCEPTION, ex);
			}
			return new SCommunicationError(ECommunicationError.OK);
		}

		public override EBootloaderClasses GetDeviceType()
		{
			return EBootloaderClasses.STM32_USART;
		}

        /// <summary>
        /// Sends iBytesToSend bytes and expects exactly iBytesToReceive back, making up to
        /// iTransferRetriesRawPacket + 1 attempts. On success the result carries the byte count. If
        /// the last attempt fails, the result is RECEIVE_TIMEOUT, even when bytes arrived but their
        /// count was wrong. An exception ends all attempts with GENERAL_EXCEPTION.
        /// </summary>
        private SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            // A negative expected count gives an empty array instead of throwing.
            aPacketToReceive = new byte[Math.Max(iBytesToReceive, 0)];
            int iBytesRead = 0;
            int iRetry;
            bool bError = false;
            try
            {
                for (iRetry = 0; iRetry <= iTransferRetriesRawPacket; iRetry++)
                {
                    // Each attempt starts from empty buffers, so a late reply to an earlier
                    // attempt is not taken as this attempt's reply.
                    Serial.DiscardInBuffer();
                    Serial.DiscardOutBuffer();
                    Serial.Write(aPacketToSend, 0, iBytesToSend);
                    // A count of zero or less means send only: the loop stops after one write, and
                    // OK is returned with a count of 0.
                    if (iBytesToReceive <= 0)
                    {
                        break;
                    }
                    if (WaitForBytesReceived(iBytesToReceive) >= 0)
                    {
                        // Reads everything waiting, which may be more than expected. If
                        // BytesToRead reports 0 after a successful wait, the expected count is
                        // requested instead.
                        int iBytesAvailable = Port.BytesToRead;
                        if (iBytesAvailable == 0)
                        {
                            iBytesAvailable = iBytesToReceive;
                        }
                        byte[] aBuffer = new byte[iBytesAvailable];
                        iBytesRead = Serial.Read(out aBuffer, 0, iBytesAvailable);
                        if (iBytesRead == iBytesToReceive)
                        {
                            aPacketToReceive = aBuffer;
                        }
                        else
                        {
                            // Extra bytes are accepted only when all of them are zero. Expecting 3
                            // and reading 79 01 02 00 00 keeps 79 01 02, while reading 79 01 02 05
                            // fails this attempt.
                            bool bTrailingData = false;
                            for (int i = iBytesToReceive; i < aBuffer.Length; i++)
                            {
                                if (aBuffer[i] != 0)
                                {
                                    bTrailingData = true;
                                    break;
                                }
                            }
                            if (!bTrailingData)
                            {
                                Array.Copy(aBuffer, 0, aPacketToReceive, 0, aPacketToReceive.Length);
                                iBytesRead = iBytesToReceive;
                            }
                        }
                        // An exact length or zero-padded data ends the loop; otherwise the attempt
                        // is marked failed and the next one starts.
                        if (iBytesRead == iBytesToReceive)
                        {
                            bError = false;
                            break;
                        }
                        bError = true;
                    }
                    else
                    {
                        bError = true;
                        Communication.GUIUpdate();
                        ShowAndLogDebugMessage("TransferRawPacket(): Receive-timeout of " + iTimeoutRead + "ms exceeded.", EDebugLevel.ERROR);
                    }
                    // No retry message is logged after the final attempt.
                    if (iRetry < iTransferRetriesRawPacket)
                    {
                        ShowAndLogDebugMessage("TransferRawPacket(): Retry " + (iRetry + 1), EDebugLevel.VERBOSE);
                    }
                }
                if (bError)
                {
                    return new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
                }
                return new SCommunicationError(ECommunicationError.OK, iBytesRead);
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("TransferRawPacket()", EDebugLevel.CRITICAL, ex);
                return new SCommunicationError(ECommunicationError.GENERAL_EXCEPTION, ex);
            }
        }

        /// <summary>
        /// Send-only form: it asks for 0 reply bytes and discards the reply array.
        /// </summary>
        private SCommunicationError TransferCommand(EBootloaderCommand eBootloaderCommand)
        {
            byte[] aReceiveData;
            return TransferData(eBootloaderCommand, 0, out aReceiveData);
        }

        private SCommunicationError TransferCommand(byte[] aSendData)
        {
            byte[] aReceiveData;
            return TransferData(aSendData, 0, out aReceiveData);
        }

        /// <summary>
        /// Passes -1 instead of a fixed count. Get and GetID use it and then take the reply length
        /// from the returned array.
        /// </summary>
        private SCommunicationError TransferDynamicCommand(EBootloaderCommand eBootloaderCommand, out byte[] aReceiveData)
        {
            return TransferData(eBootloaderCommand, -1, out aReceiveData);
        }

        private SCommunicationError TransferData(EBootloaderCommand eBootloaderCommand, int iBytesToReceive, out byte[] aReceiveData)
        {
            return TransferData(new byte[1] { (byte)eBootloaderCommand }, iBytesToReceive, out aReceiveData);
        }

        private SCommunicationError TransferData(byte[] aSendData, int iBytesToReceive, out byte[] aReceiveData)
        {
            aReceiveData = null;
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        private SCommunicationError ReadData(int iBytesToRead, out byte[] aReceivedData)
        {
            aReceivedData = null;
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        /// <summary>
        /// Parses the Get reply. Byte 0 becomes the major version, and the bytes between the first
        /// and the last are read as command codes. A 6-byte reply [v, a, b, c, d, e] gives version
        /// v.0.0 and commands a to d; e is not read.
        /// </summary>
        private SCommunicationError Get(out Version vProtocolVersion, out List<EBootloaderCommand> liSupportedCommands)
        {
            // The outputs start as 0.0.0 and an empty list, and callers get these values when the
            // transfer fails.
            vProtocolVersion = new Version(0, 0, 0);
            liSupportedCommands = new List<EBootloaderCommand>();
            byte[] aReceiveData;
            SCommunicationError result = TransferDynamicCommand(EBootloaderCommand.Get, out aReceiveData);
            if (result.IsError)
            {
                return result;
            }
            vProtocolVersion = new Version((int)aReceiveData[0], 0, 0);
            for (int i = 1; i < aReceiveData.Length - 1; i++)
            {
                liSupportedCommands.Add((EBootloaderCommand)aReceiveData[i]);
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        private SCommunicationError GetSTMVersion(out Version vProtocolVersion)
        {
            vProtocolVersion = new Version(0, 0, 0);
            byte[] aReceiveData;
            // The fixed three-byte reply maps to major, minor and build, so bytes 1, 0, 0 give
            // 1.0.0.
            SCommunicationError result = TransferData(EBootloaderCommand.GetVersion, 3, out aReceiveData);
            if (result.IsError)
            {
                return result;
            }
            vProtocolVersion = new Version((int)aReceiveData[0], (int)aReceiveData[1], (int)aReceiveData[2]);
            return new SCommunicationError(ECommunicationError.OK);
        }

        private SCommunicationError GetID(out int iProductID)
        {
            iProductID = 0;
            byte[] aReceiveData;
            SCommunicationError result = TransferDynamicCommand(EBootloaderCommand.GetID, out aReceiveData);
            if (result.IsError)
            {
                return result;
            }
            // Index 2 is read below, so shorter replies are rejected before they are indexed.
            if (aReceiveData.Length < 3)
            {
                return new SCommunicationError(ECommunicationError.INVALID_DATA_LENGTH);
            }
            // Byte 1 is the high byte and byte 2 the low byte. For example, bytes 1 and 2 of 0x04
            // and 0x10 give 0x410.
            iProductID = (aReceiveData[1] << 8) + aReceiveData[2];
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Runs three steps and stops at the first error: the command byte, the 4-byte address,
        /// then a read of iBytesToRead bytes. The count is limited to 0–255.
        /// </summary>
        private SCommunicationError ReadMemory(int iAddress, int iBytesToRead, out byte[] aData)
        {
            aData = new byte[0];
            if (iBytesToRead < 0 || iBytesToRead > 255)
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }
            SCommunicationError result = TransferCommand(EBootloaderCommand.ReadMemory);
            if (result.IsError)
            {
                return result;
            }
            // BitConverter uses the machine's byte order. On a little-endian machine the address
            // 0x12345678 goes out as 78 56 34 12.
            byte[] bytes = BitConverter.GetBytes(iAddress);
            result = TransferCommand(bytes);
            if (result.IsError)
            {
                return result;
            }
            result = ReadData(iBytesToRead, out aData);
            return result;
        }

        private SCommunicationError GoCommand(int iStartAddress)
        {
            // Sends the command byte, then the start address in the same BitConverter byte order
            // as ReadMemory. The address is not sent if the command step fails.
            SCommunicationError result = TransferCommand(EBootloaderCommand.Go);
            if (result.IsError)
            {
                return result;
            }
            byte[] bytes = BitConverter.GetBytes(iStartAddress);
            result = TransferCommand(bytes);
            return result;
        }

        private SCommunicationError WriteMemory(int iAddress, int iBytesToWrite, byte[] aData)
        {
            // The count must be 0–255 and a multiple of 4. aData must hold at least that many
            // bytes, or Array.Copy throws out of this method, which has no catch.
            if (iBytesToWrite < 0 || iBytesToWrite > 255 || iBytesToWrite % 4 != 0)
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }
            SCommunicationError result = TransferCommand(EBootloaderCommand.WriteMemory);
            if (result.IsError)
            {
                return result;
            }
            byte[] bytes = BitConverter.GetBytes(iAddress);
            result = TransferCommand(bytes);
            if (result.IsError)
            {
                return result;
            }
            // The payload packet is the count byte followed by the data, so writing 8 bytes sends
            // 9 bytes, starting with 0x08.
            bytes = new byte[iBytesToWrite + 1];
            bytes[0] = (byte)(iBytesToWrite & 0xFF);
            Array.Copy(aData, 0, bytes, 1, iBytesToWrite);
            result = TransferCommand(bytes);
            return result;
        }

        private SCommunicationError EraseMemory(List<int> liPagesToErase)
        {
            // Each page number must fit in one byte (0–255), and the list must hold 1 to 254
            // entries.
            if (liPagesToErase.Count < 1 || liPagesToErase.Count > 255 || liPagesToErase.Count == 255 || liPagesToErase.Any((int x) => x < 0 || 255 < x))
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }
            SCommunicationError result = TransferCommand(EBootloaderCommand.EraseMemory);
            if (result.IsError)
            {
                return result;
            }
            byte[] aSendData = new byte[1 + liPagesToErase.Count];
            // The first byte holds the page count minus one, so 3 pages send 2. An empty list is
            // rejected above, since it would send 0xFF, the same byte EraseGlobalMemory uses.
            aSendData[0] = (byte)(liPagesToErase.Count - 1 & 0xFF);
            for (int i = 0; i < liPagesToErase.Count; i++)
            {
                aSendData[i + 1] = (byte)liPagesToErase[i];
            }
            result = TransferCommand(aSendData);
            return result;
        }

        private SCommunicationError EraseGlobalMemory()
        {
            SCommunicationError result = default(SCommunicationError);
            // Uses the same erase command as EraseMemory, but follows it with the single byte 0xFF
            // instead of a count and page list. EraseMemory never sends 0xFF as its count.
            byte[] aSendData = new byte[1] { 255 };
            result = TransferCommand(EBootloaderCommand.EraseMemory);
            if (result.IsError)
            {
                return result;
            }
            result = TransferCommand(aSendData);
            return result;
        }

        private SCommunicationError ExtendedEraseMemory(List<ushort> liPagesToErase)
        {
            // Allows up to 65520 pages, and each page number and the count go out as two bytes.
            if (liPagesToErase.Count < 0 || liPagesToErase.Count > 65520)
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }
            SCommunicationError result = TransferCommand(EBootloaderCommand.ExtendErase);
            if (result.IsError)
            {
                return result;
            }
            // The count goes in bytes 0–1 as it is, not minus one as in EraseMemory, and page i
            // goes in bytes 2(i+1) and 2(i+1)+1, both in BitConverter order. On a little-endian
            // machine, pages 5 and 300 give the 6-byte packet 02 00 05 00 2C 01.
            byte[] aSendData = new byte[2 + liPagesToErase.Count * 2];
            Array.Copy(BitConverter.GetBytes((ushort)liPagesToErase.Count), 0, aSendData, 0, 2);
            int iPage = 0;
            while (iPage < liPagesToErase.Count)
            {
                Array.Copy(BitConverter.GetBytes(liPagesToErase[iPage]), 0, aSendData, (iPage + 1) * 2, 2);
                iPage++;
            }
            result = TransferCommand(aSendData);
            return result;
        }

        private SCommunicationError WriteProtectCommand(List<int> liSectorsToProtect)
        {
            // Each sector number must fit in one byte. The first byte sent is the count minus one,
            // as in EraseMemory.
            if (liSectorsToProtect.Count < 0 || liSectorsToProtect.Count > 255 || liSectorsToProtect.Any((int x) => x < 0 || 255 < x))
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER);
            }
            SCommunicationError result = TransferCommand(EBootloaderCommand.WriteProtect);
            if (result.IsError)
            {
                return result;
            }
            byte[] aSendData = new byte[1 + liSectorsToProtect.Count];
            aSendData[0] = (byte)(liSectorsToProtect.Count - 1 & 0xFF);
            for (int i = 0; i < liSectorsToProtect.Count; i++)
            {
                aSendData[i + 1] = (byte)liSectorsToProtect[i];
            }
            result = TransferCommand(aSendData);
            return result;
        }

        /// <summary>
        /// Involves two replies: the command transfer, then one more byte from ReadData that must
        /// equal ACK. Any other byte gives NACK_RECEIVED.
        /// </summary>
        private SCommunicationError WriteUnprotectCommand()
        {
            SCommunicationError result = TransferCommand(EBootloaderCommand.WriteUnprotect);
            if (result.IsError)
            {
                return result;
            }
            byte[] aReceiveData;
            result = ReadData(1, out aReceiveData);
            if (result.IsError)
            {
                return result;
            }
            if (aReceiveData[0] != ACK)
            {
                return new SCommunicationError(ECommunicationError.NACK_RECEIVED);
            }
            return result;
        }

        private SCommunicationError ReadoutProtectCommand()
        {
            // Uses the same command-then-ACK-byte sequence as WriteUnprotectCommand.
            SCommunicationError result = TransferCommand(EBootloaderCommand.ReadoutProtect);
            if (result.IsError)
            {
                return result;
            }
            byte[] aReceiveData;
            result = ReadData(1, out aReceiveData);
            if (result.IsError)
            {
                return result;
            }
            if (aReceiveData[0] != ACK)
            {
                return new SCommunicationError(ECommunicationError.NACK_RECEIVED);
            }
            return result;
        }

        private SCommunicationError ReadoutUnprotectCommand()
        {
            // Uses the same command-then-ACK-byte sequence as WriteUnprotectCommand; a transfer or
            // read error is returned before the byte is checked.
            SCommunicationError result = TransferCommand(EBootloaderCommand.ReadoutUnprotect);
            if (result.IsError)
            {
                return result;
            }
            byte[] aReceiveData;
            result = ReadData(1, out aReceiveData);
            if (result.IsError)
            {
                return result;
            }
            if (aReceiveData[0] != ACK)
            {
                return new SCommunicationError(ECommunicationError.NACK_RECEIVED);
            }
            return result;
        }

        private SCommunicationError GetChecksumCommand()
        {
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        private SCommunicationError SpecialCommand()
        {
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        private SCommunicationError ExtendedSpecialCommand()
        {
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }
    }
}
