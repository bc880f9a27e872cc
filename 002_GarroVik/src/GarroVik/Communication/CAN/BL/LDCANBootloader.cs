/*
 * Drives a bootloader on a CAN bus through a USB-to-CAN adapter that is reached as a serial port.
 * Callers build the object with an address offset, which picks the CAN IDs for one device, and
 * then call InitSerialInterface so the adapter is configured before any transfer. The base-class
 * operations (info, page writes, app header, ready) all reach the wire through TransferData.
 * TransferData splits each command into framed packets of at most 8 data bytes, adds a page
 * checksum, sends them one after another and reads a single reply at the end. The public overrides
 * send a system wake-up to the adapter and then delegate to the base class.
 */
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Adapter;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Ports;

namespace GarroVik.Communication.CAN.BL
{
    /// <summary>
    /// CAN flavour of the LD bootloader: the framing, CAN IDs and adapter setup live here, while
    /// the page sequencing lives in UnknownLDBootloader.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LDCANBootloader : UnknownLDBootloader
    {
        /// <summary>
        /// Offset last passed to setTransmitReceiveAddress, returned by AddressOffset; it stays 0
        /// when a constructor without an offset is used.
        /// </summary>
        private byte oCurrentAddressOffset;
        /// <summary>
        /// Public limits on the device address offset. Nothing in this class checks an offset
        /// against them; setTransmitReceiveAddress ORs in whatever byte it gets.
        /// </summary>
        public const byte C_NUMBER_OF_SUPPORTED_DEVICES_MAX = 15;
        public const byte C_NUMBER_OF_SUPPORTED_DEVICES = 8;
        public const byte C_MIN_ADDRESS_OFFSET = (byte)0;

        //This function adds every parameter of the caller
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // Fills in the port this instance talks to, so each log entry can be tied to a
            // specific adapter.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        //This function adds every parameter of the caller
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1) => ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        /// <summary>
        /// Source tag attached to every log entry written by this class.
        /// </summary>
        private static string C_DEBUG_NAME = "LD_BL_CAN";
        /// <summary>
        /// Both the tag and the thread ID are wrapped in Lazy, so they are only built if the logger
        /// reads them; callers pass the message as Lazy for the same reason.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1) => Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);

        //This function adds every parameter of the caller
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1) => ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + @" : " + (data?.Length > 0 ? BitConverter.ToString(data) : @"null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);


        /// <summary>
        /// Leading byte of every frame sent to the adapter, ahead of the 2-byte CAN ID.
        /// </summary>
        private byte[] CMD_MAGICNUMBER = new byte[] { 0x42 };
        /// <summary>
        /// CAN ID placed in bytes 1–2 of every outgoing frame. Each instance has its own array, so
        /// the address offset ORed into it affects this instance only.
        /// </summary>
        private byte[] CMD_BOOTLOADER_CAN_TRANSMIT_ID = new byte[] { 0x00, 0x20 };
        /// <summary>
        /// Receive-side CAN ID; it gets the same address offset as the transmit ID, but the frames
        /// built here only carry the transmit ID.
        /// </summary>
        private byte[] CMD_BOOTLOADER_CAN_RECEIVE_ID = new byte[] { 0x00, 0x10 };

        /// <summary>
        /// Without an offset the IDs stay at their base values and AddressOffset reports 0.
        /// </summary>
        public LDCANBootloader(IPortWrapper oSerialInterfaceInstance)
        {
            Serial = oSerialInterfaceInstance;
        }
        /// <summary>
        /// Applies the offset right away, so every frame this instance builds targets that device's
        /// CAN IDs.
        /// </summary>
        public LDCANBootloader(IPortWrapper oSerialInterfaceInstance, byte oAddressOffset)
        {
            Serial = oSerialInterfaceInstance;
            setTransmitReceiveAddress(oAddressOffset);
        }

        /// <summary>
        /// The two delegates are stored for the base class, which uses them to report text messages
        /// and percentage progress.
        /// </summary>
        public LDCANBootloader(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
        {
            Serial = oSerialInterfaceInstance;
            InfoUpdateDelegate = dInfoUpdate;
            PercentageUpdateDelegate = dPercentageUpdate;
        }

        /// <summary>
        /// Combines the offset form with the progress delegates; the offset is applied after the
        /// delegates are set.
        /// </summary>
        public LDCANBootloader(IPortWrapper oSerialInterfaceInstance, byte oAddressOffset, Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
        {
            Serial = oSerialInterfaceInstance;
            InfoUpdateDelegate = dInfoUpdate;
            PercentageUpdateDelegate = dPercentageUpdate;
            setTransmitReceiveAddress(oAddressOffset);
        }


        /// <summary>
        /// Call this once per instance. The arrays start at 0x20 and 0x10, so for offsets 0–15 the
        /// OR acts like an addition; for example, offset 3 gives transmit ID 00 23 and receive ID
        /// 00 13. A second call would OR into the IDs that are already changed.
        /// </summary>
        private void setTransmitReceiveAddress(byte oAddressOffset)
        {
            oCurrentAddressOffset = oAddressOffset;
            CMD_BOOTLOADER_CAN_TRANSMIT_ID[1] = (byte)(CMD_BOOTLOADER_CAN_TRANSMIT_ID[1] | oAddressOffset);
            CMD_BOOTLOADER_CAN_RECEIVE_ID[1] = (byte)(CMD_BOOTLOADER_CAN_RECEIVE_ID[1] | oAddressOffset);
        }

        /// <summary>
        /// Reports the offset this instance was built with, so a caller can tell which of several
        /// devices on the bus it addresses.
        /// </summary>
        public override byte AddressOffset
        {
            get
            {
                return oCurrentAddressOffset;
            }
        }

        /// <summary>
        /// Fixed device class; the base class or its callers use it to identify this bootloader.
        /// </summary>
        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.LD_CAN__FM3;
        }

        /// <summary>
        /// Puts the adapter into bootloader mode. It returns NO_ERROR on success, the adapter's own
        /// error if the filter or mode switch fails, and SERIAL_INTERFACE_INIT_ERROR if anything
        /// throws.
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.NO_ERROR, new SCommunicationError.SErrorSpecifier<object>());

            try
            {
                // ActivePortMode is only set at the end of a successful run, so a port that has
                // already been set up skips the reset below. A run that failed part way leaves the
                // mode unchanged and is redone in full next time.
                if (Serial.ActivePortMode == EPortMode.USB2LD_CAN_BOOTLOADER)
                {
                    return new SCommunicationError(ECommunicationError.NO_ERROR, new SCommunicationError.SErrorSpecifier<object>());
                }
                //Reset Serial-Port
                Serial.DiscardOutBuffer();
                // Clearing both buffers first keeps stale bytes from an earlier mode from being
                // read as a reply.
                Serial.DiscardInBuffer();
                //Finally Reset every port setting
                Serial.DtrEnable = false;
                // The link is fixed at 115200 baud, 8 data bits, even parity, 1 stop bit; the
                // timeouts come from the base class fields.
                Serial.BaudRate = 115200;
                Serial.Parity = Parity.Even;
                Serial.DataBits = 8;
                Serial.StopBits = StopBits.One;
                Serial.ReadTimeout = iTimeoutRead;
                Serial.WriteTimeout = iTimeoutWrite;

                // The adapter is woken before it is sent any configuration command.
                USB2LOGICdrive.SendSystemWakeUp(Serial, 65000);

                // The filter is set before the mode switch; if it fails, the mode switch is
                // skipped and the port mode stays unset.
                oRetVal = USB2LOGICdrive.SetFilter(Serial, USB2LOGICdrive.EUSB2LogicDriveFilter.XCP_RX);
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }

                // Switches the adapter to its CAN sniffer mode; any error is returned as it is.
                oRetVal = USB2LOGICdrive.SwitchMode(Serial, USB2LOGICdrive.EUSB2LogicDriveMode.CAN_SNIFFER);
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }

                // Recording the mode makes later calls return early instead of reconfiguring the
                // adapter.
                Serial.ActivePortMode = EPortMode.USB2LD_CAN_BOOTLOADER;
            }
            catch (Exception ex)
            {
                // The exception is logged and then returned inside the error, so the caller can
                // inspect it as well.
                ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, ex);
                return new SCommunicationError(ECommunicationError.SERIAL_INTERFACE_INIT_ERROR, ex);

            }
            return new SCommunicationError(ECommunicationError.NO_ERROR, new SCommunicationError.SErrorSpecifier<object>());
        }
        /// <summary>
        /// Sends one bootloader command as a series of frames and reads the reply. Every frame has
        /// this layout: 1 magic byte, 2 CAN ID bytes, 1 length byte, the data, and 1 extra checksum
        /// byte. Write commands send a header frame, an init frame holding the page number and up
        /// to 6 data bytes, then 8-byte payload frames; the last frame adds the 2-byte CRC of the
        /// page, and only that frame expects a reply. On success the returned count excludes the 5
        /// framing bytes.
        /// </summary>
        internal override SCommunicationError TransferData(EBootloaderCommand oBootloaderCommand, byte[] aDataToSend, int iDataOffsetToSend, int iDataPageSizeOrDataBytesToSend, int iDataPageNumToSend, EEndian oEndian, out byte[] aDataToReceive, int iDataBytesToReceive)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.NO_ERROR, new SCommunicationError.SErrorSpecifier<object>());
            bool bResend = false;
            int iRetry = 0;
            int iWholeRetry = 0;
            byte[] btarTransmitData; byte[] btarReceiveData;
            int iReceivedLength = 0;
            bool bDataReceivingError = false;
            bool bWriteFailure = false;
            int iBytesToReceive;
            // The caller's reply size is saved here because iDataBytesToReceive is reused below to
            // hold the full reply size, framing included.
            int iExpectedMinimumDataBytesToReceive = iDataBytesToReceive;
            // Copy used to reset the expected size at the start of each whole-sequence retry.
            int iMinimumDataBytesToReceiveWholeRetry = iDataBytesToReceive;
            bool bGoToNextWholeRetry = false;

            // Allocated before validation, so the out parameter is always a buffer of the
            // requested size, even when an argument error is returned.
            aDataToReceive = new byte[iDataBytesToReceive];

            int iLength = iDataPageSizeOrDataBytesToSend;
            // The send length may be anywhere from 0 to MaxDataSize + 1; outside that range
            // nothing is sent.
            if ((iLength < 0) | (iLength > MaxDataSize + 1))
            {
                return new SCommunicationError(ECommunicationError.FUNCTION_INVALID_ARGUMENT, new SCommunicationError.SErrorSpecifier<object>());
            }
            // The requested reply size may be anywhere from 0 to MaxDataSize - 1.
            if (iDataBytesToReceive < 0 | iDataBytesToReceive > (MaxDataSize - 1))
            {
                return new SCommunicationError(ECommunicationError.FUNCTION_INVALID_ARGUMENT, new SCommunicationError.SErrorSpecifier<object>());
            }
            // bResend starts false and nothing in this method sets it. So iRetry stays 0, each
            // frame is sent once per pass, and a failed reply restarts the whole frame sequence up
            // to iTransferRetriesData more times.
            if (bResend)
            {
                iRetry = iTransferRetriesData;
            }
            else
            {
                iWholeRetry = iTransferRetriesData;
            }

            // Framing per packet, 5 bytes in all: magic (1), CAN ID (2), length (1) and the
            // trailing extra checksum (1).
            int iCMDHeadLength = CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + 1;
            // Init frame prefix: the 2-byte page number.
            int iCMDInitLength = 2;
            // Size of the CRC16 page checksum carried in the last payload frame.
            int iCMDChecksum = 2;
            Communication.GUIUpdate();
            // Each pass rebuilds and resends the full frame sequence from the header frame on, so
            // a device that missed a frame starts clean.
            for (int iWRetry = 0; iWRetry <= iWholeRetry; iWRetry++)
            {
                //resending shouldnt be necessary for the Boot loader
                bGoToNextWholeRetry = false;
                // Per-pass state is reset so that the results of a failed pass do not carry into
                // the next one.
                iExpectedMinimumDataBytesToReceive = iMinimumDataBytesToReceiveWholeRetry;
                iLength = iDataPageSizeOrDataBytesToSend;
                bWriteFailure = false;
                bDataReceivingError = false;
                btarTransmitData = Array.Empty<byte>();
                btarReceiveData = Array.Empty<byte>();
                iBytesToReceive = 0;
                // Turns the caller's byte count into the length that decides the frame count;
                // commands not listed here are rejected before anything is sent.
                switch (oBootloaderCommand)
                {
                    case EBootloaderCommand.CMD_BOOTLOADER_INFO:
                        _ = CMD_BOOTLOADER_INFO.Length;
                        break;
                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                        _ = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length;
                        if (iLength > 6)
                        {
                            Math.Ceiling((iLength - 6) / 8d);
                        }
                        // Write commands count at least 6 data bytes plus the 2 page-number bytes
                        // and 2 CRC bytes, e.g. a 256-byte page gives 256 + 4 = 260; a 4-byte
                        // write still gives 6 + 4 = 10.
                        iLength = Math.Max(iLength, 6) + iCMDInitLength + iCMDChecksum;
                        break;
                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                        _ = CMD_BOOTLOADER_WRITE_PAGE.Length;
                        if (iLength > 6)
                        {
                            Math.Ceiling((iLength - 6) / 8d);
                        }
                        iLength = Math.Max(iLength, 6) + iCMDInitLength + iCMDChecksum;
                        break;
                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                        _ = CMD_BOOTLOADER_WRITE_APP_HEADER.Length;
                        if (iLength > 6)
                        {
                            Math.Ceiling((iLength - 6) / 8d);
                        }
                        iLength = Math.Max(iLength, 6) + iCMDInitLength + iCMDChecksum;
                        break;
                    case EBootloaderCommand.CMD_BOOTLOADER_READY:
                        _ = CMD_BOOTLOADER_READY.Length;
                        break;
                    default:
                        return new SCommunicationError(ECommunicationError.FUNCTION_NOT_SUPPORTED, new SCommunicationError.SErrorSpecifier<object>());
                }


                // One frame for the command header plus one per started 8 bytes; for 260 this is
                // 33 + 1 = 34 frames, and for the minimum write length of 10 it is 3. INFO and
                // READY sent with length 0 give a single frame.
                int iFrameCount = (int)Math.Round(Math.Ceiling(iLength / 8d)) + 1;
                // The offset must fall on a page boundary; with page size 256, offset 512 is
                // accepted and 300 is rejected. A size of 0 skips the check.
                if ((iDataPageSizeOrDataBytesToSend > 0) && (iDataOffsetToSend % iDataPageSizeOrDataBytesToSend) != 0)
                {
                    return new SCommunicationError(ECommunicationError.FUNCTION_INVALID_ARGUMENT, new SCommunicationError.SErrorSpecifier<object>());
                }

                byte[] btarCheckSumPreparation;
                byte[] btarCheckSumLong = new byte[] { 0x00, 0x00 };
                byte[] btarCheckSum = new byte[] { 0x00, 0x00 };
                //oBootloaderCommand has some several cases where it has an updatefunction before sending the specialBytes.
                //Has always the same contents, so just summarize it into one
                if (oBootloaderCommand == EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER || oBootloaderCommand == EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE || oBootloaderCommand == EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR)
                {
                    // Convert.ToUInt16 throws if the page number is outside 0–65535. GetBytes
                    // returns the bytes in host order.
                    btarCheckSumPreparation = BitConverter.GetBytes(Convert.ToUInt16(iDataPageNumToSend));
                    byte[] temp = new byte[btarCheckSumPreparation.Length];
                    btarCheckSumLong = new byte[btarCheckSumPreparation.Length];
                    for (int i = 0; i < btarCheckSumPreparation.Length; i++)
                    {
                        // Whatever the host order, btarCheckSumLong ends up big-endian and temp
                        // little-endian; for page 0x0102 they are 01 02 and 02 01.
                        if (BitConverter.IsLittleEndian)
                        {
                            btarCheckSumLong[btarCheckSumLong.Length - 1 - i] = btarCheckSumPreparation[i];
                            temp[i] = btarCheckSumPreparation[i];
                        }
                        else
                        {
                            temp[temp.Length - 1 - i] = btarCheckSumPreparation[i];
                            btarCheckSumLong[i] = btarCheckSumPreparation[i];
                        }
                    }

                    // CRC input: the 2 page-number bytes followed by the page data.
                    byte[] btarCheckSumPreparation2 = new byte[temp.Length + iDataPageSizeOrDataBytesToSend];
                    // The target's endianness only chooses the byte order of the page number
                    // inside the CRC input; the init frame always carries it big-endian.
                    switch (oEndian)
                    {
                        case EEndian.BigEndian:
                            Buffer.BlockCopy(btarCheckSumLong, 0, btarCheckSumPreparation2, 0, btarCheckSumLong.Length);
                            break;
                        case EEndian.LittleEndian:
                        case EEndian.UNKNOWN:
                            Buffer.BlockCopy(temp, 0, btarCheckSumPreparation2, 0, temp.Length);
                            break;
                    }

                    // Copies exactly the page-size bytes from the offset, so aDataToSend must hold
                    // offset plus page size, or BlockCopy throws.
                    Buffer.BlockCopy(aDataToSend, iDataOffsetToSend, btarCheckSumPreparation2, temp.Length, iDataPageSizeOrDataBytesToSend);
                    // CRC16-CCITT over page number and data, starting from 0xFFFF.
                    byte[] btarCheckSumCRC16 = BitConverter.GetBytes(Convert.ToUInt16(UnknownBootloader.CalculateChecksumCRC16CCITT(btarCheckSumPreparation2, 0, btarCheckSumPreparation2.Length, 0xFFFF)));

                    btarCheckSum = new byte[btarCheckSumCRC16.Length];
                    // On a little-endian host the CRC bytes are reversed so the high byte is sent
                    // first.
                    if (BitConverter.IsLittleEndian)
                    {
                        for (int i = 0; i < btarCheckSumCRC16.Length; i++)
                        {
                            btarCheckSum[btarCheckSum.Length - 1 - i] = btarCheckSumCRC16[i];
                        }
                    }
                }
                // Number of page bytes already framed. The init frame sets it and each payload
                // frame adds to it, and it picks the next slice of aDataToSend.
                int totalBytesWritten = 0;
                // Each index is one frame: 0 is the command header, 1 is the init frame (write
                // commands only), and the rest are payload frames.
                for (int iSWRetry = 0; iSWRetry <= iFrameCount - 1; iSWRetry++)
                {
                    switch (oBootloaderCommand)
                    {
                        case EBootloaderCommand.CMD_BOOTLOADER_INFO:
                            // INFO is a single frame: framing around the command bytes, with a
                            // reply expected straight away.
                            iLength = CMD_BOOTLOADER_INFO.Length + iCMDHeadLength;
                            btarTransmitData = new byte[iLength];
                            Buffer.BlockCopy(CMD_MAGICNUMBER, 0, btarTransmitData, 0, CMD_MAGICNUMBER.Length);
                            Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, btarTransmitData, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length);
                            // The length byte is the first byte of the UInt16 form, which is the
                            // low byte on a little-endian host.
                            Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CMD_BOOTLOADER_INFO.Length)), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                            Buffer.BlockCopy(CMD_BOOTLOADER_INFO, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_INFO.Length);
                            // The extra checksum is computed over the frame with its length minus
                            // one, and only its first byte fills the final slot.
                            Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_INFO.Length, 1);
                            // Reply size is the caller's data plus the 5 framing bytes.
                            iDataBytesToReceive = iExpectedMinimumDataBytesToReceive + iCMDHeadLength;
                            SetTimeout(CMDBL_BLINF_Timeout);
                            break;
                        case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                        case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                        case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                            // The header frame only announces the command; no reply is read for
                            // it.
                            if (iSWRetry == 0) //Header
                            {
                                switch (oBootloaderCommand)
                                {
                                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                                        iLength = (CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length) + iCMDHeadLength;
                                        SetTimeout(CMDBL_WRITE_RESETV_Timeout);
                                        break;
                                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                                        iLength = (CMD_BOOTLOADER_WRITE_PAGE.Length) + iCMDHeadLength;
                                        // Page and app header writes use a fixed timeout, while
                                        // the reset vector write has its own field. RestoreTimeout
                                        // after the loop undoes all of these.
                                        SetTimeout(200);
                                        break;
                                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                                        iLength = (CMD_BOOTLOADER_WRITE_APP_HEADER.Length) + iCMDHeadLength;
                                        SetTimeout(200);
                                        break;
                                }
                                // Only the last payload frame waits for a reply.
                                iDataBytesToReceive = 0;
                            }
                            else if (iSWRetry == 1) //Initialization
                            {
                                // The initialization frame carries the 2-byte page number and up
                                // to 6 data bytes.
                                iLength = iCMDInitLength + Math.Min(6, iDataPageSizeOrDataBytesToSend) + iCMDHeadLength;
                                iDataBytesToReceive = 0;
                            }
                            else //Payload
                            {
                                // Payload frames carry at most 8 bytes; a short tail carries what
                                // is left, e.g. 2 bytes for a 256-byte page.
                                iLength = ((iDataPageSizeOrDataBytesToSend - totalBytesWritten >= 8) ? 8 : iDataPageSizeOrDataBytesToSend - totalBytesWritten) + iCMDHeadLength;
                                // The last frame also carries the 2 CRC bytes and is the one that
                                // waits for the reply.
                                if (iSWRetry == iFrameCount - 1) //Last payload
                                {
                                    iDataBytesToReceive = iExpectedMinimumDataBytesToReceive + iCMDHeadLength;
                                    iLength = iLength + iCMDChecksum;
                                }
                                else
                                {
                                    iDataBytesToReceive = 0;
                                }
                            }
                            // Buffer size follows the iLength set just above, so the trailing
                            // checksum always lands in the final byte.
                            btarTransmitData = new byte[iLength];
                            Buffer.BlockCopy(CMD_MAGICNUMBER, 0, btarTransmitData, 0, CMD_MAGICNUMBER.Length);
                            Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, btarTransmitData, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length);
                            // Header frame layout: length byte, then command bytes, then the extra
                            // checksum. Convert.ToByte throws if the command is longer than 255.
                            if (iSWRetry == 0)
                            {
                                switch (oBootloaderCommand)
                                {
                                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_RESET_VECTOR:
                                        //basically the same as every other command, they appear together so they are together
                                        //Header
                                        Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToInt16(Convert.ToByte(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                                        Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length);
                                        //Footer
                                        Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, 1);
                                        // Header frames differ only in the command bytes they
                                        // carry.
                                        break;
                                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_PAGE:
                                        //Header
                                        Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToInt16(Convert.ToByte(CMD_BOOTLOADER_WRITE_PAGE.Length))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                                        Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_PAGE, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_PAGE.Length);
                                        //Footer
                                        Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_PAGE.Length, 1);
                                        break;
                                    case EBootloaderCommand.CMD_BOOTLOADER_WRITE_APP_HEADER:
                                        //Header
                                        Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToInt16(Convert.ToByte(CMD_BOOTLOADER_WRITE_APP_HEADER.Length))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                                        Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_APP_HEADER.Length);
                                        //Footer
                                        Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_APP_HEADER.Length, 1);
                                        break;
                                }
                            }
                            else if (iSWRetry == 1)
                            {
                                //Header for initial parameters
                                //2 = initialization, subtype for initialization = page number in bytes
                                //pagenum in bytes is calculated into btarCheckSumLong already so use it to get its length
                                Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToInt16(Convert.ToByte(iCMDInitLength + Math.Min(6, iDataPageSizeOrDataBytesToSend)))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                                // Page number goes in big-endian, whatever oEndian says.
                                Buffer.BlockCopy(btarCheckSumLong, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, btarCheckSumLong.Length);
                                totalBytesWritten = Math.Min(6, iDataPageSizeOrDataBytesToSend); //for beginning it's not 6 so it has to be set new in case it is smaller than 6
                                // Up to 6 data bytes follow the page number; a 4-byte page puts
                                // all 4 here, so the later frames carry no data.
                                Buffer.BlockCopy(aDataToSend, iDataOffsetToSend, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + btarCheckSumLong.Length, totalBytesWritten);
                                Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length +
                                                                                                                                                                CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length +
                                                                                                                                                                1 +
                                                                                                                                                                btarCheckSumLong.Length +
                                                                                                                                                                totalBytesWritten, 1);
                            }
                            else if (iSWRetry < iFrameCount - 1)
                            {
                                // Middle payload frames take the next slice of up to 8 bytes; the
                                // length byte is written after the data copy, which is fine
                                // because the two never overlap.
                                int iFrameBytesWritten = (iDataPageSizeOrDataBytesToSend - totalBytesWritten) >= 8 ? 8 : iDataPageSizeOrDataBytesToSend - totalBytesWritten;
                                Buffer.BlockCopy(aDataToSend, iDataOffsetToSend + totalBytesWritten, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, iFrameBytesWritten);
                                Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToInt16(Convert.ToByte(iFrameBytesWritten))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                                totalBytesWritten += iFrameBytesWritten;
                                // The extra checksum sits right after the data bytes of this
                                // frame.
                                Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iFrameBytesWritten, 1);
                            }
                            else
                            {
                                //Last frame contains the remaining data and the page checksum
                                int iFrameBytesWritten = (iDataPageSizeOrDataBytesToSend - totalBytesWritten) >= 8 ? 8 : iDataPageSizeOrDataBytesToSend - totalBytesWritten;
                                //Putting the data into the frame
                                Buffer.BlockCopy(aDataToSend, iDataOffsetToSend + totalBytesWritten, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, iFrameBytesWritten);
                                //Set in the right position in the frame the size of the data
                                Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToInt16(Convert.ToByte(iFrameBytesWritten + (iSWRetry == iFrameCount - 1 ? iCMDChecksum : 0)))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                                // Once this is added, totalBytesWritten equals the page size, e.g.
                                // 6 + 31×8 + 2 = 256.
                                totalBytesWritten += iFrameBytesWritten;
                                int sendBtarCheckSum = 0;
                                if (iSWRetry == iFrameCount - 1)
                                {
                                    // CRC bytes follow the last data bytes, e.g. for 2 tail bytes
                                    // the frame is 5 framing bytes + 2 data bytes + 2 CRC bytes =
                                    // 9 bytes.
                                    Buffer.BlockCopy(btarCheckSum, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iFrameBytesWritten, btarCheckSum.Length);
                                    sendBtarCheckSum = btarCheckSum.Length;
                                }
                                // The offset takes in the CRC bytes, so the extra checksum always
                                // fills the last byte of the frame.
                                Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iFrameBytesWritten + sendBtarCheckSum, 1); // 1 size of checksum
                            }
                            break;
                        case EBootloaderCommand.CMD_BOOTLOADER_READY:
                            // READY follows the same single-frame layout as INFO but with its own
                            // timeout.
                            iLength = CMD_BOOTLOADER_READY.Length + iCMDHeadLength;
                            btarTransmitData = new byte[iLength];
                            Buffer.BlockCopy(CMD_MAGICNUMBER, 0, btarTransmitData, 0, CMD_MAGICNUMBER.Length);
                            Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, btarTransmitData, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length);
                            Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CMD_BOOTLOADER_READY.Length)), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1);
                            Buffer.BlockCopy(CMD_BOOTLOADER_READY, 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_READY.Length);
                            Buffer.BlockCopy(BitConverter.GetBytes(Convert.ToUInt16(CalculateAdditionalCheckSum(btarTransmitData, btarTransmitData.Length - 1))), 0, btarTransmitData, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_READY.Length, 1);
                            iDataBytesToReceive = iExpectedMinimumDataBytesToReceive + iCMDHeadLength;
                            SetTimeout(CMDBL_COMMAND_READY_Timeout);
                            break;
                        default:
                            return new SCommunicationError(ECommunicationError.FUNCTION_NOT_SUPPORTED, new SCommunicationError.SErrorSpecifier<object>());
                    }

                    // A size of 0 means this frame is only sent; the buffer is replaced anyway by
                    // TransferRawPacket's out parameter.
                    if (iDataBytesToReceive <= 0)
                    {
                        iBytesToReceive = 0;
                        btarReceiveData = null;
                    }
                    else
                    {
                        iBytesToReceive = iDataBytesToReceive;
                        btarReceiveData = new byte[iBytesToReceive];
                    }


                    // With iRetry 0 this runs once; recovery comes from the outer whole-sequence
                    // loop.
                    for (int i = 0; i <= iRetry; i++)
                    {
                        // Sends the frame and reads iBytesToReceive bytes; the reported count is
                        // compared with the expected size below.
                        oRetVal = TransferRawPacket(btarTransmitData, btarTransmitData.Length, out btarReceiveData, iBytesToReceive);
                        iReceivedLength = oRetVal.AffectedDataBytesOrElements;
                        if (i > 0)
                        {
                            DoInvokeInfoUpdate("  Attempt: " + (i + 1).ToString());
                        }
                        if (iBytesToReceive == 0 && iFrameCount == 0)
                        {
                            RestoreTimeout();
                            return oRetVal;
                        }

                        // Frames that expect no reply move straight on to the next frame.
                        if (iBytesToReceive == 0)
                        {
                            break;
                        }

                        // Only an exact byte count counts as a reply; a short or long read is
                        // treated as a receive error.
                        if (iReceivedLength == iBytesToReceive)
                        {
                            bDataReceivingError = false;
                            // A reply of the right length can still report that the write failed;
                            // that flag is returned once the loops end.
                            bWriteFailure = CheckBootloaderCommandResultForErrorMessage(btarReceiveData);
                            // The caller's data starts after magic, ID and length, offset 4
                            // (iCMDInitLength + 2); with 3 requested bytes the reply is 8 bytes
                            // and bytes 4–6 are copied.
                            Buffer.BlockCopy(btarReceiveData, iCMDInitLength + 2, aDataToReceive, 0, iExpectedMinimumDataBytesToReceive);
                            break;
                        }
                        else
                        {
                            // A wrong length marks this pass as failed so the outer loop sends the
                            // whole sequence again.
                            bDataReceivingError = true;
                            bGoToNextWholeRetry = true;
                            ShowAndLogDebugMessage("TransferData(): Invalid number of bytes received. Expected " + iBytesToReceive + ", received " + iReceivedLength + ", dump", EDebugLevel.RAW_DEVICE, btarReceiveData);
                        }

                        if (bResend && i < iTransferRetriesData)
                        {
                            ShowAndLogDebugMessage("TransferData(): Retry " + (i + 1) + " for CMD: " + oBootloaderCommand, EDebugLevel.VERBOSE);
                        }
                    }
                }

                // A pass with a good reply, or with no reply expected, ends the retries.
                if (!bGoToNextWholeRetry)
                {
                    break;
                }

                Communication.GUIUpdate();

                // Logged only while further passes remain.
                if (!bResend && iWRetry < iTransferRetriesData)
                {
                    ShowAndLogDebugMessage("TransferData(): Retry " + (iWRetry + 1) + " for CMD: " + oBootloaderCommand, EDebugLevel.VERBOSE);
                }
            }

            // Undoes the SetTimeout calls made for the command frames.
            RestoreTimeout();

            // Checks run in this order: transport error, device-reported write failure (with the
            // reply data attached), wrong reply length, and only then success.
            if (oRetVal.IsError)
            {
                return oRetVal;
            }

            if (bWriteFailure)
            {
                return new SCommunicationError(ECommunicationError.REPLY_SAID_THAT_WRITE_CMD_DID_NOT_WORK, new SCommunicationError.SErrorSpecifier<byte[]>(aDataToReceive));
            }
            else if (bDataReceivingError)
            {
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_READ_TIMEOUT, new SCommunicationError.SErrorSpecifier<object>());
            }
            else
            {
                // The count excludes the 5 framing bytes, e.g. 8 bytes received gives 3.
                return new SCommunicationError(oRetVal, iReceivedLength > 0 ? iReceivedLength - iCMDHeadLength : iReceivedLength, new SCommunicationError.SErrorSpecifier<object>());
            }
        }

        /// <summary>
        /// The info comes from the base class after a wake-up, with two capability flags forced for
        /// this CAN variant.
        /// </summary>
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo)
        {
            oBootloaderInfo = new StructBootloaderInfo(true);
            USB2LOGICdrive.SendSystemWakeUp(Serial, 65000);
            try
            {
                return base.GetBootloaderInfo(out oBootloaderInfo);
            }
            finally
            {
                // Because this runs in finally, the flags are set on whatever the base call left
                // in oBootloaderInfo, including the placeholder made before the call.
                oBootloaderInfo = new StructBootloaderInfo(oBootloaderInfo)
                {
                    MultiDeviceSupport = true,
                    MultiCastSupport = false
                };
            }
        }

        /// <summary>
        /// Wakes the adapter before a single page write; the page framing itself happens in
        /// TransferData.
        /// </summary>
        public override SCommunicationError WriteSinglePage(byte[] btarSingleFlashPageData, EEndian oEndian, int iPageSize, int iPageNum)
        {
            USB2LOGICdrive.SendSystemWakeUp(Serial, 10000);
            return base.WriteSinglePage(btarSingleFlashPageData, oEndian, iPageSize, iPageNum);
        }

        /// <summary>
        /// Wakes the adapter, then delegates the page loop to the base class with a wake-up time.
        /// </summary>
        public override SCommunicationError WritePages(byte[] btarFlashData, EEndian oEndian, int iPageSize, int iStartAddressResetVectorsOffset, int iLengthResetVectors, int iStartAddressAppHeaderOffset, int iLengthAppHeader, List<SFlashDataRange> lstExcludeFlashDataAddressRange, int iStartOffset, int iLength, int iSendWakeUpTime = -1)
        {
            USB2LOGICdrive.SendSystemWakeUp(Serial, 65000);
            // A negative iSendWakeUpTime means the caller gave none, so 50000 is passed to the
            // base class instead.
            if (iSendWakeUpTime < 0)
            {
                iSendWakeUpTime = 50000;
            }
            return base.WritePages(btarFlashData, oEndian, iPageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength, iSendWakeUpTime);
        }
        /// <summary>
        /// Replaces the base class wake-up hook with the adapter's system wake-up.
        /// </summary>
        protected override void SendWakeUp()
        {
            USB2LOGICdrive.SendSystemWakeUp(Serial, 65000);
        }


        /// <summary>
        /// Wakes the adapter before the app header write that the base class performs.
        /// </summary>
        public override SCommunicationError WriteAppHeader(byte[] btarFlashData, int iTimeout, EEndian oEndian, int iPageSize, int iStartAddressAppHeaderOffset)
        {
            USB2LOGICdrive.SendSystemWakeUp(Serial, 65000);
            return base.WriteAppHeader(btarFlashData, iTimeout, oEndian, iPageSize, iStartAddressAppHeaderOffset);
        }
        /// <summary>
        /// Wakes the adapter before the READY frame is sent through TransferData.
        /// </summary>
        public override SCommunicationError SendReadyCommand()
        {
            USB2LOGICdrive.SendSystemWakeUp(Serial, 10000);
            return base.SendReadyCommand();
        }
    }
}
