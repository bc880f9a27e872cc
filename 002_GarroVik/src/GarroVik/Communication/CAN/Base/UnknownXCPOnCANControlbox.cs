/*
 * Drives a LOGICdrive control box over XCP on CAN, reached through a USB2LOGICdrive adapter that
 * appears as a serial port wrapper. InitSerialInterface puts the adapter into its CAN mode and
 * tags the port so later calls skip that setup. TransferData and XCPonCanSendOnly frame each
 * request as 0x42, a two-byte CAN address, a length byte, the data and a trailing checksum, and
 * replies are read back and checked in the same layout. Search4Slaves broadcasts two
 * identification requests, gathers replies until a read fails, and cross-checks both lists into
 * four-byte address pairs that the address constructor accepts. Parameter read, write and commit
 * build user commands with a big-endian parameter ID, and
 * ControlboxVersionInfo.UserCMDProtocolVersion picks newer or legacy commands.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Ports;
using System.Linq;
using System.Text;
using System.Threading;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using static GarroVik.Communication.Base.CB.DataTypes.StructVersionInfo;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Wrapper.Adapter;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.CAN.Base
{
    /// <summary>
    /// Class to communicate with a LOGICdrive running firmware that uses the XCP on CAN protocol,<br />
    /// it's also possible to communicate with older LOGICdrive firmware that uses a MCD-on-CAN emulation.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownXCPOnCANControlbox : ControlBoxXCP, IMultiDeviceControlBox
    {
        #region Constants
    
        /// <summary>
        /// TIMEOUT_READ is measured in milliseconds, because WaitForBytesReceivedStatic compares it
        /// against elapsed milliseconds. The constructor copies these defaults into the instance
        /// settings, but the static receive path always uses TIMEOUT_READ directly, whatever the
        /// instance ReadTimeout is.
        /// </summary>
        private const int TIMEOUT_READ = 100;
        private const int TIMEOUT_WRITE = 100;
        private const int TIMEOUT_CONNECTION_CHECK = 100;
        private const int TIMEOUT_BEGIN_PARAMETER_DOWNLOAD = 200;
        /// <summary>
        /// Used by SingleParameterCommitInternal as the read timeout for the single commit
        /// exchange, replacing the normal ReadTimeout only for that call.
        /// </summary>
        private const int TIMEOUT_PARAMETER_COMMIT = 1000;
        private const int TIMEOUT_ENTER_BOOTLOADER = 500;
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.UnknownXCPOnCAN;
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.XCPOnCANDevices;
        /// <summary>
        /// IsAlive(int, int) falls back to this retry count when the caller passes a negative
        /// number of retries.
        /// </summary>
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 2;
        /// <summary>
        /// Poll interval for WaitForBytesReceivedStatic, passed to Thread.Sleep in milliseconds;
        /// with TIMEOUT_READ of 100 a wait polls about twenty times before it gives up.
        /// </summary>
        private const int RECEIVE_THREAD_SLEEP_TIME_STATIC = 5;

        /// <summary>
        /// Reported through ReconnectAfterFirmwareFlashTimeoutMax.
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX = 10000;

        #endregion

        #region Debug-Logging

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Forwards to the static overload with this instance's Serial port, so every message
            // carries the port it concerns.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps an already built string in a Lazy so that both string and deferred callers go
            // through one logging path.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
       }
        
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Both the class prefix and the thread ID are passed as Lazy values, so neither is
            // evaluated unless the central logger reads it.
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump of data is built inside the Lazy, so BitConverter.ToString runs only if
            // the logger evaluates the message. A null or empty array is shown as "null|empty"
            // instead of a dump.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion

        /// <summary>
        /// No slave address is given here, so TransferData returns ErrMissedControlBoxInfo until
        /// ControlboxVersionInfo has send and receive addresses of at least two bytes each.
        /// </summary>
        public UnknownXCPOnCANControlbox(IPortWrapper oSerialInterfaceInstance) : this(oSerialInterfaceInstance, EDevice.UnknownXCPOnCAN, "Unknown")
        {

        }

#region Commands

        byte[] CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE = new byte[] { 0xCF, 0x02 };
        byte[] CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER = new byte[] { 0xCF, 0xFC };

        // UserProgrammable

        // XSAVE ==> application parameters
        protected new byte[] CMD_PARAMETER_XSAVE = new byte[] { 0x00, 0xD2 };
        /// <summary>
        /// These four-byte subcommands follow the two XSAVE bytes in SingleParameterCommitInternal.
        /// Because they are declared with new, code in this class uses these arrays, while
        /// base-class code naming the same members uses its own.
        /// </summary>
        protected new byte[] CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x0B };
        protected new byte[] CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x03 };
        protected new byte[] CMD_XSAVE_SUBCMD_FACTORY_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x0A };
        protected new byte[] CMD_XSAVE_SUBCMD_APPLICATION_AND_FACTORY_PARAMETER = new byte[] { 0x00, 0x00, 0x00, 0x01 };

        protected UnknownXCPOnCANControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName)
            : base(EDeviceClasses.XCPOnCANDevices, oCBType, sCBName)
        {
            // The port must be stored before anything else, because InitSerialInterface and all
            // transfers read it through Serial.
            Serial = oSerialInterfaceInstance;
            // The timeout defaults are copied into the instance settings; IsAlive and
            // SingleParameterCommitInternal later narrow them for one exchange and then restore
            // them.
            ReadTimeout = TIMEOUT_READ;
            WriteTimeout = TIMEOUT_WRITE;
            ParameterCommitTimeout = TIMEOUT_PARAMETER_COMMIT;
            BeginParameterDownloadTimeout = TIMEOUT_BEGIN_PARAMETER_DOWNLOAD;
            EnterBootloaderTimeout = TIMEOUT_ENTER_BOOTLOADER;
            ConnectionCheckTimeout = TIMEOUT_CONNECTION_CHECK;
            // Fills the supported-product properties from the static table, so instances and
            // static callers see the same data.
            InitSupportedProducts();
        }

        protected UnknownXCPOnCANControlbox(IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress, EDevice oCBType, string sCBName) : this(oSerialInterfaceInstance, oCBType, sCBName)
        {
            // aSlaveAddress must hold at least four bytes, or the indexing throws. Bytes 0 and 1
            // become the send address and bytes 2 and 3 the receive address, the same layout that
            // Search4Slaves returns, so a list entry can be passed in directly.
            StructVersionInfo aInfo = new StructVersionInfo(true)
            {
                SendAddress = new byte[] { aSlaveAddress[0], aSlaveAddress[1] },
                ReceiveAddress = new byte[] { aSlaveAddress[2], aSlaveAddress[3] }
            };
            ControlboxVersionInfo = aInfo;
        }

        /// <summary>
        /// c'tor
        /// </summary>
        /// <param name="oSerialInterfaceInstance"></param>
        /// <param name="aSlaveAddress"></param>
        public UnknownXCPOnCANControlbox(IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress) : this(oSerialInterfaceInstance, aSlaveAddress, EDevice.UnknownXCPOnCAN, "Unknown")
        {
            
        }

        /// <summary>
        /// Init the supported products
        /// </summary>
        private void InitSupportedProducts()
        {
            Dictionary<string, EDevice> dicSupportedCBNameEnum = new Dictionary<string, EDevice>();
            Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantsNames = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            // GetSupportedProducts replaces both dictionaries through its out parameters, so the
            // empty instances created just above are discarded.
            SupportedCBType2ProdInfo = GetSupportedProducts(out dicSupportedCBNameEnum, out dicSupportedCBVariantsNames);
            SupportedDeviceNameEnums = dicSupportedCBNameEnum;
            SupportedDeviceTypeDeviceVariantDisplayNames = dicSupportedCBVariantsNames;
        }

        public static Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            // Builds three views of the same two products: type and variant to display entries,
            // device to product info, and display name to device.
            Dictionary<EDevice, SProduct> dicSupportedProdInfo = new Dictionary<EDevice, SProduct>();
            Dictionary<EInternalProductVariant, List<SDeviceDisplay>> dicVariantVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>();
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();

            #region Supported CB Variants

            // Variant: LOGICDRIVE
            dicVariantVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                { EInternalProductVariant.STANDARD, new List<SDeviceDisplay>() { new SDeviceDisplay(EDevice.LOGICdrive, "LOGICdrive", "LOGICdrive") }}
            };
            dicSupportedCBVariantName.Add(EInternalProductType.LOGICDRIVE, dicVariantVariant);
            // Variant: LOGICDRIVE-KB
            dicVariantVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                { EInternalProductVariant.STANDARD, new List<SDeviceDisplay>() { new SDeviceDisplay(EDevice.LOGICdrive_KB, "LOGICdrive-KB", "LOGICdrive-KB") }}
            };
            dicSupportedCBVariantName.Add(EInternalProductType.LOGICDRIVE_KB, dicVariantVariant);
           
            #endregion

            #region Supported CB Types

            // Walks type, then variant, then display entry. Each device gets one SProduct on first
            // sight, with the office platform and product line, and every variant it appears under
            // is added to that product. For example, LOGICdrive becomes SProduct(LOGICDRIVE,
            // [STANDARD], OFFICE_PLATFORM, OFFICE).
            dicSupportedProdInfo = new Dictionary<EDevice, SProduct>();
            foreach (var kvpDevices in dicSupportedCBVariantName)
            {
                var kvpDeviceType = kvpDevices.Key;
                foreach (var kvpDevice in kvpDevices.Value)
                {
                    var kvpDevType = kvpDevice.Key;
                    foreach (var kvpDev in kvpDevice.Value)
                    {
                        EDevice type = kvpDev.DeviceType;
                        if (!dicSupportedProdInfo.ContainsKey(type))
                        {
                            EFWPlatformType fwPlatformType = EFWPlatformType.OFFICE_PLATFORM;
                            EProductLine productLine = EProductLine.OFFICE;
                            dicSupportedProdInfo.Add(type, new SProduct(kvpDeviceType, new List<EInternalProductVariant>(), fwPlatformType, productLine));
                        }
                        if (dicSupportedProdInfo.ContainsKey(type))
                        {
                            dicSupportedProdInfo[type].ProductVariants.Add(kvpDevType);
                        }
                    }
                }
            }

            #endregion

            // The name map is keyed by the same display strings used for the SDeviceDisplay
            // entries above.
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>();
            if (dicSupportedCBNameEnum.ContainsKey("LOGICdrive") == false)
                dicSupportedCBNameEnum.Add("LOGICdrive", EDevice.LOGICdrive);
            if (dicSupportedCBNameEnum.ContainsKey("LOGICdrive-KB") == false)
                dicSupportedCBNameEnum.Add("LOGICdrive-KB", EDevice.LOGICdrive_KB);

            // Placeholder product types are stripped from the variant map before it is returned,
            // so callers never see NotDefined or UNKNOWN as keys.
            if (dicSupportedCBVariantName.ContainsKey(EInternalProductType.NotDefined))
                dicSupportedCBVariantName.Remove(EInternalProductType.NotDefined);
            if (dicSupportedCBVariantName.ContainsKey(EInternalProductType.UNKNOWN))
                dicSupportedCBVariantName.Remove(EInternalProductType.UNKNOWN);

            return dicSupportedProdInfo;
        }


        public static List<SDeviceClassification> SupportedDevices
        {
            get
            {
                // A new list is built on every read, so callers may change the returned list
                // without affecting later reads.
                return new List<SDeviceClassification>()
                {
                    new SDeviceClassification(EDeviceClasses.XCPOnCANDevices, EInternalProductType.LOGICDRIVE, EDevice.LOGICdrive, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnCANDevices, EInternalProductType.LOGICDRIVE_KB, EDevice.LOGICdrive_KB, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, true)
                };
            }
        }

        #endregion

        public override EBootloaderClasses SupportedBootloader
        {
            // Forwards to the static property, so code without an instance gets the same
            // bootloader class.
            get { return SupportedBootloaderStatic; }
        }


        public static EBootloaderClasses SupportedBootloaderStatic
        {
            get { return EBootloaderClasses.LD_CAN__FM3; }
        }

        public override int ReconnectAfterFirmwareFlashTimeoutMax
        {
            get { return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX; }
        }

        #region SerialPort-Interface

        internal static long WaitForBytesReceivedStatic(int iBytesToReceive, IPortWrapper oSerial)
        {
            // Polls BytesToRead every RECEIVE_THREAD_SLEEP_TIME_STATIC ms until iBytesToReceive
            // bytes are buffered. It returns the elapsed milliseconds, or -1 once TIMEOUT_READ has
            // passed; for example, if the bytes are already there it returns 0 without sleeping.
            // Callers treat any negative value as a timeout.
            long iTimestamp = DateTime.Now.Ticks;
            while (oSerial.BytesToRead < iBytesToReceive)
            {
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME_STATIC);
                if ((DateTime.Now.Ticks - iTimestamp) / TimeSpan.TicksPerMillisecond >= TIMEOUT_READ)
                    return -1;
            }
            return (DateTime.Now.Ticks - iTimestamp) / TimeSpan.TicksPerMillisecond;
        }

        public override SCommunicationError InitSerialInterface()
        {
            // Passes the instance timeouts rather than the constants, so a narrowed ReadTimeout is
            // applied to the port on setup.
            return InitSerialInterface(Serial, iTimeoutRead, iTimeoutWrite);
        }

        private static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort, int iReadTimeout = TIMEOUT_READ, int iWriteTimeout = TIMEOUT_WRITE)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            try
            {
                // Setup runs once per port: when the port is already tagged as being in CAN mode,
                // nothing is reconfigured. IsAlive calls this method on every check, so this early
                // return keeps repeated checks from resending the filter, mode and wake-up.
                if (oSerialPort.ActivePortMode == EPortMode.USB2LD_CAN_MCD)
                    return new SCommunicationError(ECommunicationError.OK);
                // Both buffers are cleared before the line settings change, so no bytes sent or
                // received under the previous configuration are misread as CAN frames.
                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();

                oSerialPort.DtrEnable = false;
                oSerialPort.BaudRate = 115200;
                oSerialPort.Parity = Parity.Even;
                oSerialPort.DataBits = 8;
                oSerialPort.StopBits = StopBits.One;
                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;

                // The receive filter is set before the mode switch, and either failure returns
                // before the port is tagged, so the next call runs the whole setup again.
                oRetVal = USB2LOGICdrive.SetFilter(oSerialPort, USB2LOGICdrive.EUSB2LogicDriveFilter.XCP_RX);
                if (oRetVal.IsError)
                    return oRetVal;

                oRetVal = USB2LOGICdrive.SwitchMode(oSerialPort, USB2LOGICdrive.EUSB2LogicDriveMode.CAN_SNIFFER);
                if (oRetVal.IsError)
                    return oRetVal;

                USB2LOGICdrive.SendSystemWakeUp(oSerialPort, 20000);

                // The port is tagged only after every step has run, so an exception caught below
                // leaves the port untagged.
                oSerialPort.ActivePortMode = EPortMode.USB2LD_CAN_MCD;
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic("InitSerialInterface()", EDebugLevel.CRITICAL, oSerialPort, e);
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        #endregion

        #region TransferData with internal packet-info

        /// <summary>
        /// Reads one raw XCP frame in two steps: a four-byte header, then header byte 3 plus one
        /// more byte for the data and checksum. For example, a header ending in 0x03 leads to a
        /// second read of 4 bytes, 8 in total. The out buffer holds whatever was collected, even
        /// when the method fails.
        /// </summary>
        internal override SCommunicationError ReadRawXCPPacket(out byte[] aPacketToReceiveBuf)
        {
            List<byte> lbReceived = new List<byte>();
            int iBytesReceived = 0;
            bool bReadAbort = false;
            // The first read always asks for the four header bytes; iBytesToRead then switches to
            // the body length and drops to 0 once the body has arrived.
            int iBytesToRead = 4;
            try
            {
                for (int i = 0; (iBytesToRead > 0 & !bReadAbort); i++)
                {
                    byte[] aPacketToReceive = new byte[iBytesToRead];
                    if (WaitForBytesReceived(iBytesToRead) >= 0)
                    {
                        iBytesReceived = Serial.Read(out aPacketToReceive, 0, iBytesToRead);
                        if (iBytesReceived == iBytesToRead)
                        {
                            if (lbReceived.Count == 0 && iBytesReceived == 4)
                            {
                                // Byte 3 of the header is the data length; one is added for the
                                // trailing checksum byte.
                                iBytesToRead = aPacketToReceive[3] + 1;
                            }
                            else
                            {
                                ShowAndLogDebugMessage("ReadRawXCPPacket(): ToRecieve: " + (iBytesToRead + 1).ToString() + " / Received: " + (iBytesReceived + 1).ToString(), EDebugLevel.INFORMATION);
                                // The body has arrived, so setting the count to 0 ends the loop.
                                iBytesToRead = 0;
                            }
                            lbReceived.AddRange(aPacketToReceive);
                        }
                        else
                        {
                            // After a short read, the bytes from that read are not kept and the
                            // same count is requested again on the next pass.
                            ShowAndLogDebugMessage("ReadRawXCPPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " + (iBytesToRead + 1).ToString() + " / Received: " + (iBytesReceived + 1).ToString(), EDebugLevel.INFORMATION);
                        }
                    }
                    else
                    {
                        ShowAndLogDebugMessage("ReadRawXCPPacket(): Receive-timeout of " + iTimeoutRead.ToString() + "ms exceeded.", EDebugLevel.ERROR);
                        // The loop index counts every pass, including successful header reads, so
                        // the abort point depends on how many passes have already run, compared
                        // with TransferRetriesRawPacket.
                        bReadAbort = (i >= TransferRetriesRawPacket);
                    }

                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("ReadRawXCPPacket()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            finally
            {
                // Running in finally means the out parameter is assigned on the exception path
                // too, with the bytes gathered so far.
                aPacketToReceiveBuf = lbReceived.ToArray();
            }
            if (bReadAbort)
            {
                return new SCommunicationError(ECommunicationError.ErrTimeoutReceive);
            }
            else
            {
                // The OK result carries the total frame length, header and checksum included,
                // which TransferData reads back as AffectedDataBytesOrElements.
                return new SCommunicationError(ECommunicationError.OK, aPacketToReceiveBuf.Length);
            }
        }

        /// <summary>
        /// Frames aDataToSend for the slave in ControlboxVersionInfo, sends it through
        /// TransferRawPacket, and checks the reply for length, the 0x42 marker, the receive
        /// address, the declared data length and the checksum, retrying up to TransferRetriesData
        /// more times. On success it copies the reply's data into aDataToReceive and returns the
        /// data byte count.
        /// </summary>
        internal override SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive, int intBurstCount)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aReceive;
            int iBytesReceived = 0;
            int iBytesToReceive = 0;
            bool bErrLoop1 = false;                     // loop1: until data-telegramm, maximum 5 frames out of bounds
            bool bErrReturnedError = false;
            bool bErrLoop2 = false;                     // loop2: until error-telegramm, maximum 10 frames out of bounds
            bool bErrPacketFormat = false;
            bool bErrTargetAddress = false;
            SPacketInfo oPackInf = new SPacketInfo(DeviceClassType);

            // The out array is allocated before the checks, so it is assigned even on the
            // ArgumentOutOfRange and missing-address returns.
            aDataToReceive = new byte[iDataBytesToReceive];
            // Parameter-Check
            if (iDataBytesToSend < 0 || iDataBytesToSend > 8)
            {
                return new SCommunicationError(ECommunicationError.ArgumentOutOfRange);
            }
            if (iDataBytesToReceive < 0 || iDataBytesToReceive > 13)
            {
                return new SCommunicationError(ECommunicationError.ArgumentOutOfRange);
            }
            // Both addresses must hold at least two bytes, because the send address goes into the
            // frame and the receive address is compared with bytes 1 and 2 of the reply.
            if (ControlboxVersionInfo.SendAddress is null || ControlboxVersionInfo.SendAddress.Length < 2)
            {
                // unbekannter Empfaenger
                return new SCommunicationError(ECommunicationError.ErrMissedControlBoxInfo);
            }
            if (ControlboxVersionInfo.ReceiveAddress is null || ControlboxVersionInfo.ReceiveAddress.Length < 2)
            {
                // unbekannter Absender
                return new SCommunicationError(ECommunicationError.ErrMissedControlBoxInfo);
            }
            // Vorberechnung
            byte[] aSend;
            if (iDataBytesToReceive <= 0)
            {
                iBytesToReceive = 0;
                aReceive = null;
            }

            else
            {
                // A reply carries five bytes around its data: marker, two address bytes, length
                // and checksum. So 8 data bytes mean 13 bytes expected.
                iBytesToReceive = iDataBytesToReceive + 5;
                aReceive = new byte[iBytesToReceive];
            }
            // The frame is 0x42, two address bytes, the length byte, the data and one checksum
            // byte, so 2 data bytes give a 7-byte frame.
            aSend = new byte[(3 + iDataBytesToSend) + 1 + 1];

            // Verpacken                    
            aSend[0] = 0x42;                    // PacketID
            aSend[1] = ControlboxVersionInfo.SendAddress[0];     // Slave-Addresse
            aSend[2] = ControlboxVersionInfo.SendAddress[1];
            aSend[3] = Convert.ToByte(iDataBytesToSend);    // SendLength
            // aDataToSend must not be longer than iDataBytesToSend, or CopyTo throws because the
            // frame has no room. A shorter array leaves zeros before the checksum byte.
            aDataToSend.CopyTo(aSend, 4);                   // Data
            aSend[aSend.Length - 1] = CalculateCheckSum(aSend, aSend.Length); // Checksum

            // When RaiseDoEvents is set, the GUI gets one update before the possibly blocking
            // exchange.
            if (RaiseDoEvents)
            {
                GarroVik.Communication.Communication.GUIUpdate();
            }

            // Senden und Empfangen                
            for (int iRetryCounter = 0; iRetryCounter <= TransferRetriesData; iRetryCounter++)
            {
                ShowAndLogDebugMessage("TransferData(): SEND , send " + aSend[0].ToString() + ", dump", EDebugLevel.RAW_DEVICE, aSend);
                // TransferRawPacket overwrites aReceive, so the buffer sized above only decides
                // iBytesToReceive. Without internal packet info, an empty SPacketInfo stands in,
                // so the error-packet test below is false.
                oRetVal = TransferRawPacket(aSend, aSend.Length, out aReceive, iBytesToReceive);
                iBytesReceived = oRetVal.AffectedDataBytesOrElements;
                oPackInf = ((oRetVal.HasInternalPacketInfo) ? oRetVal.InternalPacketInfo : new SPacketInfo(EDeviceClasses.None));
                // With no reply expected, the first attempt's result is returned as is, without
                // any checks or retries.
                if (iBytesToReceive == 0)
                {
                    return oRetVal;
                }

                #region Error-Return?
                if (oPackInf.PacketType == EPacketType.ERROR_MESSAGE)
                {
                    // Memory access denied is not logged, but it still sets bErrReturnedError and
                    // ends as an error.
                    if ((EXCPErrorPacketCode)oPackInf.ErrorCode != EXCPErrorPacketCode.ERR_MEM_ACCESS_DENIED)
                    {
                        ShowAndLogDebugMessage("TransferData(): Error packet received: " + oPackInf.ToString(), EDebugLevel.WARNING);
                    }
                    bErrReturnedError = true;
                    // Unless retries on error packets are enabled, the first error packet ends the
                    // loop at once.
                    if (TransferRetriesDataOnErrorReturn == false)
                    {
                        break;
                    }
                }
                #endregion
                else
                {

                    #region CRC-Checks
                    // A normal reply clears the error-packet flag, so an error packet on an
                    // earlier attempt is not reported if a later attempt gives a normal reply.
                    bErrReturnedError = false;
                    if (iBytesReceived == iBytesToReceive)
                    {
                        // LengthCheck(1.): Stimmt die Laenge überein?
                        bErrLoop1 = false;

                        // PacketFormatCheck(2.): Stimmt das Paket-Format, d.h. der Identifyer
                        if (aReceive[0] == 0x42)
                            bErrPacketFormat = false;
                        else
                        {
                            // The reply must start with the same 0x42 marker that the sent frame
                            // carries.
                            bErrPacketFormat = true;
                            ShowAndLogDebugMessage("TransferData(): The packet isn't signed with 0x42", EDebugLevel.ERROR);
                        }

                        // AddressTargetCheck(3.): Stimmt die Zieladresse?
                        if (aReceive[1] == ControlboxVersionInfo.ReceiveAddress[0] && aReceive[2] == ControlboxVersionInfo.ReceiveAddress[1])
                            bErrTargetAddress = false;
                        else
                        {
                            // The answering address in bytes 1 and 2 must match the receive
                            // address, so a reply from another slave on the bus is rejected.
                            bErrTargetAddress = true;
                            ShowAndLogDebugMessage("TransferData(): A wrong slave answers: " + aReceive[1].ToString() + " / " + aReceive[2].ToString(), EDebugLevel.WARNING);
                        }

                        // DataLengthCheck(4.): Stimmt die Datenlänge, Ist die Datenlaenge = der im Paket angegebenen Laenge
                        if (aReceive[3] == iDataBytesToReceive)
                        {
                            // Byte 3 must equal the requested data count; a slave returning, say,
                            // 6 bytes when 8 were asked for sets bErrLoop2.
                            bErrLoop2 = false;
                        }
                        else
                        {
                            bErrLoop2 = true;
                            ShowAndLogDebugMessage("TransferData(): Invalid packet-length. Expected " + iDataBytesToReceive.ToString() + ", received " + aReceive[3].ToString() + "(" + (aReceive.Length - 1).ToString() + "), dump", EDebugLevel.RAW_DEVICE, aReceive);
                        }
                    }
                    else
                    {
                        // On a wrong total length the other flags are cleared, because the reply
                        // bytes cannot be trusted for those checks and only the length error
                        // should be reported.
                        bErrLoop1 = true;
                        bErrLoop2 = false;
                        bErrPacketFormat = false;
                        bErrTargetAddress = false;
                        ShowAndLogDebugMessage("TransferData(): Invalid number of bytes received. Expected " + iBytesToReceive.ToString() + ", received " + iBytesReceived.ToString() + ", dump", EDebugLevel.RAW_DEVICE, aReceive);
                    }
                    #endregion
                }
                // The retry message is logged only when another attempt follows, judged against
                // the iTransferRetriesData field.
                if (iRetryCounter < iTransferRetriesData)
                {
                    ShowAndLogDebugMessage("TransferData(): Retry " + (iRetryCounter + 1).ToString(), EDebugLevel.VERBOSE);
                }
                // A reply is accepted only when every check passes and the trailing byte equals
                // the checksum over the preceding bytes; a checksum mismatch counts as a wrong
                // packet length. If none passes, the flags of the last attempt decide the error
                // returned.
                if (bErrPacketFormat == false && bErrLoop2 == false && bErrLoop1 == false && bErrTargetAddress == false)
                {
                    // The checksum covers every byte before the last one and is compared with that
                    // last byte.
                    if (CalculateCheckSum(aReceive, aReceive.Length - 1) != aReceive[aReceive.Length - 1])
                    {
                        bErrLoop2 = true;
                    }
                    else
                    {
                        // CRCCheck(5.): Stimmt die Prüfsumme? Dieser Fall darf nur einmal auftreten, ansonsten wird ein Integritaetsfehler angenommen                            
                        Array.Copy(aReceive, 4, aDataToReceive, 0, aReceive[3]);
                        // The five framing bytes are subtracted, so the result reports data bytes;
                        // 13 received gives 8.
                        iBytesReceived -= 5;
                        break;
                    }
                }
            }

            #region Error-Behandlung

            // The error flags are checked in a fixed order after the loop: transport error first,
            // then error packet, wrong total length, wrong data length or checksum, wrong marker,
            // and wrong slave. Only the first flag that is set is reported.
            if (oRetVal.IsError)
                return oRetVal;

            if (bErrReturnedError)
            {
                // Error-Packet received with unexpected or invalid ErrorCode
                return new SCommunicationError(ECommunicationError.OtherErrCodeString, new SCommunicationError.SErrorSpecifier<EXCPErrorPacketCode>(((EXCPErrorPacketCode)oPackInf.ErrorCode)), oPackInf);
            }
            if (bErrLoop1)
            {
                return new SCommunicationError(ECommunicationError.ErrMissedResponseNotApplicable, oPackInf);
            }

            if (bErrLoop2)
            {
                return new SCommunicationError(ECommunicationError.ErrInvalidResponseLength, oPackInf);
            }

            if (bErrPacketFormat)
            {
                return new SCommunicationError(ECommunicationError.ErrInvPacketFormatKommRoute, oPackInf);
            }

            if (bErrTargetAddress)
            {
                return new SCommunicationError(ECommunicationError.ErrInvalidSlaveResponded, oPackInf);
            }
            #endregion
            return new SCommunicationError(ECommunicationError.OK, iBytesReceived);
        }

        #endregion

        #region Search4Slaves

        /// <summary>
        /// Uses Serial with its current settings and neither initializes nor restores the port, so
        /// the caller must have run InitSerialInterface first; the static overload does both.
        /// </summary>
        public SCommunicationError Search4Slaves(out List<byte[]> lbSlaveList, out EMultiDeviceErrors oResult)
        {
            oResult = EMultiDeviceErrors.NONE;          // Select CAN bus error to avoid problems in CBTool
            return Search4SlavesInternal(out lbSlaveList, Serial, out oResult);
        }

        public static SCommunicationError Search4Slaves(out List<byte[]> lbSlaveList, IPortWrapper oSerial, out EMultiDeviceErrors oResult)
        {
            oResult = EMultiDeviceErrors.NONE;          // Select CAN bus error to avoid problems in CBTool
            lbSlaveList = new List<byte[]>();

            // Every line setting and the port mode are saved before setup, so the finally block
            // can return the port to the state the caller had.
            bool dtrEnable = oSerial.DtrEnable;
            int baudRate = oSerial.BaudRate;
            Parity parity = oSerial.Parity;
            int dataBits = oSerial.DataBits;
            StopBits stopBits = oSerial.StopBits;
            int readTimeout = oSerial.ReadTimeout;
            int writeTimeout = oSerial.WriteTimeout;
            EPortMode activePortMode = oSerial.ActivePortMode;
            
            try
            {
                // The static InitSerialInterface overload runs with the TIMEOUT_READ and
                // TIMEOUT_WRITE defaults, not with any instance settings.
                SCommunicationError comError = InitSerialInterface(oSerial);
                if (comError.IsError)
                    return comError;

                return Search4SlavesInternal(out lbSlaveList, oSerial, out oResult);

            }
            finally
            {
                oSerial.DtrEnable = dtrEnable;
                oSerial.BaudRate = baudRate;
                oSerial.Parity = parity;
                oSerial.DataBits = dataBits;
                oSerial.StopBits = stopBits;
                oSerial.ReadTimeout = readTimeout;
                oSerial.WriteTimeout = writeTimeout;
                // With the old settings back the port is set up for CAN only if it was before; the
                // adapter may have left another mode, so that mode is not restored either.
                oSerial.ActivePortMode = activePortMode == EPortMode.USB2LD_CAN_MCD ? activePortMode : EPortMode.NONE;
            }
            
        }

        /// <summary>
        /// Broadcasts GET_SLAVE_ID and collects each reply until a receive fails, then does the
        /// same with GET_SLAVE_ID_INVERSED. Both lists must match in length and content after
        /// sorting by send address, and no two entries may share a send or receive address. Each
        /// returned entry holds four bytes: send address, then receive address.
        /// </summary>
        private static SCommunicationError Search4SlavesInternal(out List<byte[]> lbSlaveList, IPortWrapper oSerial, out EMultiDeviceErrors oResult)
        {
            oResult = EMultiDeviceErrors.NONE;          // Select CAN bus error to avoid problems in CBTool
            lbSlaveList = new List<byte[]>();
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aReceiveBuffer;
            List<SSlaveAddress> lClassIDSlaveAddressList = new List<SSlaveAddress>();
            List<SSlaveAddress> lClassIDInversedSlaveAddressList = new List<SSlaveAddress>();
            SSlaveAddress oSlaveAddressBefore = new SSlaveAddress();
            // oResult stays UNKNOWN on every early return except the mismatch and duplicate cases,
            // and becomes NONE only at the end on success.
            oResult = EMultiDeviceErrors.UNKNOWN;

            // Auf Masteradresse das Kommando GET SLAVE ID aussenden
            try
            {
                // A closed port returns PortNotOpen before anything is sent.
                if (oSerial.IsOpen == false)
                {
                    ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Serialport isn't open!", EDebugLevel.ERROR, oSerial);
                    return new SCommunicationError(ECommunicationError.PortNotOpen);
                }
                // Stale bytes are dropped before the broadcast, so every frame read afterwards is
                // a reply to it.
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer();
                oRetVal = XCPonCanSendOnly(GET_SLAVE_ID, oSerial);
                if (oRetVal.IsError)
                {
                    ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Sending failed!", EDebugLevel.ERROR, oSerial);
                    return oRetVal;
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            // Empfangen
            try
            {
                do
                {
                    aReceiveBuffer = new byte[12];
                    // Collection ends at the first failed receive, usually the TIMEOUT_READ wait
                    // once no slave answers, so a pass always ends on an error that is not
                    // reported. Any checksum or marker failure also ends collection silently.
                    oRetVal = XCPonCanReceiveOnly(out aReceiveBuffer, 12, oSerial);
                    if (oRetVal.IsError == false)
                    {
                        // After XCPonCanReceiveOnly strips the marker, data starts at index 3, so
                        // indices 4 to 6 are data bytes 1 to 3. They must equal bytes 2 to 4 of
                        // GET_SLAVE_ID, and any mismatch aborts the whole search.
                        if (aReceiveBuffer[4] != 0x58)
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Wrong response[0x58]!", EDebugLevel.ERROR, oSerial);
                            return new SCommunicationError(ECommunicationError.OtherErrCodeInt, new SCommunicationError.SErrorSpecifier<int>(0x58));
                        }
                        if (aReceiveBuffer[5] != 0x43)
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Wrong response[0x43]!", EDebugLevel.ERROR, oSerial);
                            return new SCommunicationError(ECommunicationError.OtherErrCodeInt, new SCommunicationError.SErrorSpecifier<int>(0x43));
                        }
                        if (aReceiveBuffer[6] != 0x50)
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Wrong response[0x50]!", EDebugLevel.ERROR, oSerial);
                            return new SCommunicationError(ECommunicationError.OtherErrCodeInt, new SCommunicationError.SErrorSpecifier<int>(0x50));
                        }
                        // Data bytes 6 and 7 (indices 9 and 10) become the send address, and the
                        // frame's source address at indices 0 and 1 becomes the receive address,
                        // matching the layout of the four-byte constructor.
                        oSlaveAddressBefore.aSlaveAddress = new byte[] { aReceiveBuffer[9], aReceiveBuffer[10], aReceiveBuffer[0], aReceiveBuffer[1] };
                        // SSlaveAddress is a struct, so Add stores a copy, and the fresh array
                        // built for each reply keeps the entries from sharing storage.
                        lClassIDSlaveAddressList.Add(oSlaveAddressBefore);
                    }
                } while (oRetVal.IsError == false);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            // An empty first pass is reported as ErrNoSlaveRespondedInRange, while an empty second
            // pass gives ErrTimeoutReceive.
            if (lClassIDSlaveAddressList.Count == 0)
            {
                ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: No slave responds!", EDebugLevel.ERROR, oSerial);
                return new SCommunicationError(ECommunicationError.ErrNoSlaveRespondedInRange);  //kein Slave respondiert
            }

            // Auf Masteradresse das Kommando GET SLAVE ID INVERSED aussenden
            try
            {
                // The buffers are cleared again so that late replies to the first broadcast are
                // not counted in the inverted pass.
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer();
                // Auf Masteradresse GET_SLAVE_ID_INVERSED aussenden
                oRetVal = XCPonCanSendOnly(GET_SLAVE_ID_INVERSED, oSerial);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            // The send error is checked outside the try, unlike the first pass, but with the same
            // result.
            if (oRetVal.IsError)
            {
                ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Sending failed!", EDebugLevel.ERROR, oSerial);
                return oRetVal;
            }
            // Empfangen
            try
            {
                do
                {
                    aReceiveBuffer = new byte[12];
                    oRetVal = XCPonCanReceiveOnly(out aReceiveBuffer, 12, oSerial);
                    if (oRetVal.IsError == false)
                    {
                        // The inverted pass expects the bitwise complements of the first pass's
                        // check bytes: 0xA7, 0xBC and 0xAF are the complements of 0x58, 0x43 and
                        // 0x50.
                        if (aReceiveBuffer[4] != 0xA7)
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Wrong response[0xA7]!", EDebugLevel.ERROR, oSerial);
                            return new SCommunicationError(ECommunicationError.OtherErrCodeInt, new SCommunicationError.SErrorSpecifier<int>(0xA7));
                        }
                        if (aReceiveBuffer[5] != 0xBC)
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Wrong response[0xBC]!", EDebugLevel.ERROR, oSerial);
                            return new SCommunicationError(ECommunicationError.OtherErrCodeInt, new SCommunicationError.SErrorSpecifier<int>(0xBC));
                        }
                        if (aReceiveBuffer[6] != 0xAF)
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: Wrong response[0xAF]!", EDebugLevel.ERROR, oSerial);
                            return new SCommunicationError(ECommunicationError.OtherErrCodeInt, new SCommunicationError.SErrorSpecifier<int>(0xAF));
                        }
                        // The address pair is taken from the same positions as in the first pass,
                        // so matching slaves produce equal entries in both lists.
                        oSlaveAddressBefore.aSlaveAddress = new byte[] { aReceiveBuffer[9], aReceiveBuffer[10], aReceiveBuffer[0], aReceiveBuffer[1] };
                        lClassIDInversedSlaveAddressList.Add(oSlaveAddressBefore);
                    }
                } while (oRetVal.IsError == false);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            if (lClassIDInversedSlaveAddressList.Count == 0)
            {
                ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: No slave responds!", EDebugLevel.ERROR, oSerial);
                return new SCommunicationError(ECommunicationError.ErrTimeoutReceive);  //kein Slave respondiert
            }
            // A slave that answered only one of the two broadcasts makes the counts differ, for
            // example 3 against 2.
            if (lClassIDSlaveAddressList.Count != lClassIDInversedSlaveAddressList.Count())
            {
                ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: The slave lists are of different length!", EDebugLevel.ERROR, oSerial);
                return new SCommunicationError(ECommunicationError.ErrClassInvalidSlaveAddresses);
            }
            // Listen vergleichen
            lClassIDSlaveAddressList.Sort();
            // Both lists are sorted through SSlaveAddress.CompareTo, which orders by the two
            // send-address bytes only, so entries are compared pairwise by send address.
            lClassIDInversedSlaveAddressList.Sort();
            for (int i = 0; i <= lClassIDSlaveAddressList.Count - 1; i++)
            {
                // Every entry is built from a four-byte array, so this check guards the four-byte
                // indexing below.
                if (!(lClassIDSlaveAddressList[i].aSlaveAddress.Length == 4) | !(lClassIDInversedSlaveAddressList[i].aSlaveAddress.Length == 4))
                {
                    ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: The slave receive address is missed!", EDebugLevel.ERROR, oSerial);
                    return new SCommunicationError(ECommunicationError.ErrClassInvalidSlaveAddressesSecond);
                }
                // All four bytes must agree at each sorted position, and any difference is
                // reported as DIFFERENT_NUMBER_OF_SLAVES_DETECTED. The & operators evaluate every
                // comparison, without short-circuiting.
                if (!(lClassIDSlaveAddressList[i].aSlaveAddress[0] == lClassIDInversedSlaveAddressList[i].aSlaveAddress[0] & lClassIDSlaveAddressList[i].aSlaveAddress[1] == lClassIDInversedSlaveAddressList[i].aSlaveAddress[1] & lClassIDSlaveAddressList[i].aSlaveAddress[2] ==
                   lClassIDInversedSlaveAddressList[i].aSlaveAddress[2] & lClassIDSlaveAddressList[i].aSlaveAddress[3] == lClassIDInversedSlaveAddressList[i].aSlaveAddress[3]))
                {
                    ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: The slave lists are different!", EDebugLevel.ERROR, oSerial);
                    oResult = EMultiDeviceErrors.DIFFERENT_NUMBER_OF_SLAVES_DETECTED;
                    return new SCommunicationError(ECommunicationError.ErrClassInvalidSlaveAddresses);
                }
                // The first entry has no predecessor, so it only seeds oSlaveAddressBefore.
                if (i == 0)
                {
                    //Temp-Schritt
                    oSlaveAddressBefore = lClassIDSlaveAddressList[0];
                }
                else
                {
                    // After sorting, equal send addresses sit next to each other, so comparing
                    // with the previous entry is enough to find a duplicate.
                    if (oSlaveAddressBefore.aSlaveAddress[0] == lClassIDSlaveAddressList[i].aSlaveAddress[0] & oSlaveAddressBefore.aSlaveAddress[1] == lClassIDSlaveAddressList[i].aSlaveAddress[1])
                    {
                        ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: In the Slave list 2 Slaves has the same send address!", EDebugLevel.ERROR, oSerial);
                        oResult = EMultiDeviceErrors.DUPLICATE_TX_ADDRESS_ERROR;
                        return new SCommunicationError(ECommunicationError.ErrDeviceRespondedInRangeSameAdress);
                    }

                    // Receive addresses are compared with every earlier entry, because equal
                    // receive addresses need not be neighbours in send-address order.
                    for (int j = 0; j < i; j++)
                    {
                        if (lClassIDSlaveAddressList[j].aSlaveAddress[2] == lClassIDSlaveAddressList[i].aSlaveAddress[2] & lClassIDSlaveAddressList[j].aSlaveAddress[3] == lClassIDSlaveAddressList[i].aSlaveAddress[3])
                        {
                            ShowAndLogDebugMessageStatic("Search4SlavesInternal(): Error occurred: In the Slave list 2 Slaves has the same receive address!", EDebugLevel.ERROR, oSerial);
                            oResult = EMultiDeviceErrors.DUPLICATE_RX_ADDRESS_ERROR;
                            return new SCommunicationError(ECommunicationError.ErrDeviceRespondedInRangeSameAdress);
                        }
                    }

                    // The current entry becomes the predecessor for the next send-address
                    // comparison.
                    oSlaveAddressBefore = lClassIDSlaveAddressList[i];
                }
            }

            // The returned arrays are in send-address order, and the result reports how many
            // slaves were found.
            for (int i = 0; i < lClassIDSlaveAddressList.Count; i++)
            {
                lbSlaveList.Add(lClassIDSlaveAddressList[i].aSlaveAddress);
            }
            oResult = EMultiDeviceErrors.NONE;
            return new SCommunicationError(ECommunicationError.OK, lbSlaveList.Count);
        }

        #endregion

        #region Commands

        // Only sends, doesn't check the end of the transmission
        internal static SCommunicationError XCPonCanSendOnly(byte[] aToSend, IPortWrapper oSerial)
        {
            // The header names BROADCAST_ADDRESS, so every slave on the bus receives the command.
            // The length byte is converted outside the try, so a payload longer than 255 bytes
            // throws OverflowException straight to the caller.
            byte[] aSend = new byte[] { 0x42, BROADCAST_ADDRESS[0], BROADCAST_ADDRESS[1], Convert.ToByte(aToSend.Length) };
            try
            {
                // The header grows to the full frame: three address bytes, a length byte, the
                // payload and a checksum. The 6-byte GET_SLAVE_ID gives an 11-byte frame.
                Array.Resize(ref aSend, 3 + aToSend.Length + 1 + 1); // Packet + Length + CMD + CheckSum
                aToSend.CopyTo(aSend, 4);
                // Here the checksum covers every byte before the last slot.
                aSend[aSend.Length - 1] = CalculateCheckSum(aSend, aSend.Length - 1); // Checksum
                oSerial.Write(aSend, 0, aSend.Length);
                // The reported count is the frame length minus four, so 7 for an 11-byte frame.
                return new SCommunicationError(ECommunicationError.OK, aSend.Length - 4);
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic("XCPonCanSendOnly()", EDebugLevel.CRITICAL, oSerial, e);
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
        }

        /// <summary>
        /// Reads one reply of iLength bytes plus the leading 0x42 marker, checks its checksum, and
        /// strips the marker. The caller gets the address, length, data and checksum starting at
        /// index 0.
        /// </summary>
        internal static SCommunicationError XCPonCanReceiveOnly(out byte[] aReceive, int iLength, IPortWrapper oSerial)
        {
            int PortCounter = 0;
            aReceive = new byte[iLength];
            try
            {
                // One byte is added for the 0x42 marker, so a caller asking for 12 bytes makes
                // this read 13.
                iLength++;
                aReceive = new byte[iLength];
                // The wait uses the fixed TIMEOUT_READ, not the instance ReadTimeout, so static
                // callers get the same 100 ms limit.
                if (WaitForBytesReceivedStatic(iLength, oSerial) < 0)
                {
                    ShowAndLogDebugMessageStatic("XCPonCanReceiveOnly(): Error occurred: Timeout!", EDebugLevel.ERROR, oSerial);
                    return new SCommunicationError(ECommunicationError.ErrTimeoutReceive);
                }
                // The wait just returned, so the buffered count is normally at least iLength here;
                // otherwise the reply counts as missing.
                if (oSerial.BytesToRead >= iLength)
                {
                    PortCounter = oSerial.Read(out aReceive, 0, iLength);
                    if (PortCounter != iLength)
                    {
                        ShowAndLogDebugMessageStatic("XCPonCanReceiveOnly(): Error occurred: Wrong length of the message received!", EDebugLevel.ERROR, oSerial);
                        return new SCommunicationError(ECommunicationError.ErrMissedResponseNotApplicable);
                    }
                }
                else
                {
                    ShowAndLogDebugMessageStatic("XCPonCanReceiveOnly(): Error occurred: Wrong length of the message is buffered!", EDebugLevel.ERROR, oSerial);
                    return new SCommunicationError(ECommunicationError.ErrMissedResponseNotApplicable);
                }

                // The last byte must equal the checksum over all bytes before it; on a mismatch
                // the frame is discarded with ErrInvalidResponseRouteCRC.
                if (aReceive[aReceive.Length - 1] != CalculateCheckSum(aReceive, aReceive.Length - 1))
                {
                    ShowAndLogDebugMessageStatic("XCPonCanReceiveOnly(): Error occurred: Checksum fail!", EDebugLevel.ERROR, oSerial);
                    return new SCommunicationError(ECommunicationError.ErrInvalidResponseRouteCRC);
                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic("XCPonCanReceiveOnly()", EDebugLevel.CRITICAL, oSerial, e);
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
            // Only frames that start with the marker are accepted, and anything else returns
            // ErrInvPacketFormatKommRoute.
            if (aReceive[0] == 0x42)
            {
                // Shifts the frame one byte left, moving address, length, data and checksum to
                // index 0. The count comes from the length byte at index 3, read before the shift
                // overwrites it.
                Array.Copy(aReceive, 1, aReceive, 0, 3 + aReceive[3] + 1);
                // After the shift the length byte is at index 2, so the frame is cut to address,
                // length, data and checksum. For 8 data bytes, 13 read bytes become 12.
                Array.Resize(ref aReceive, 3 + aReceive[2] + 1);
                // The reported count excludes the stripped marker byte.
                return new SCommunicationError(ECommunicationError.OK, PortCounter - 1);
            }
            return new SCommunicationError(ECommunicationError.ErrInvPacketFormatKommRoute);
        }
        #endregion

        #region ParameterCommit
        // In case of UnknownXCPOnCAN is the ParameterCommit-Success for global
        // parameters and factory/ production parameters the same as XCP-PostHooks
        protected override SCommunicationError ParameterCommitSuccessPostHook(EParameterTypes EParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            // S0 is sent only for global or factory parameters when bAvoidS0 is false; adaptive
            // parameters and avoided resets return OK without sending anything.
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            oCommitError = EXCPCommitErrors.NONE;
            // If the reset is not avoided and EParameterType is Global or Factory --> Send S0
            if (bAvoidS0 == false && (EParameterType == EParameterTypes.PARAMETER_GLOBAL | EParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION))
            {
                oRetVal = SendS0ResetCommand();
            }
            else
            {
                return new SCommunicationError(ECommunicationError.OK);
            }
            if (oRetVal.IsError)
            {
                return oRetVal;
            }
            return oRetVal;
        }
        #endregion

        #region ReadParameter

        /// <summary>
        /// Reads a global parameter
        /// </summary>
        /// <param name="iParameterID">ID of da Parameter</param>
        /// <param name="aReadData">Returns the read data</param>
        /// <param name="iBytesToRead">Amount of bytes to read</param>
        /// <param name="bFirstRead">Is this the first consecutive read? Used to perform an unlock on the first read.</param>
        /// <returns></returns>
        public SCommunicationError Read(int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            // Reads as a global parameter, forwarding bFirstRead so the first read of a sequence
            // still unlocks.
            return Read(EParameterTypes.PARAMETER_GLOBAL, iParameterID, out aReadData, iBytesToRead, bFirstRead);
        }

        /// <summary>
        /// Reads a parameter
        /// </summary>
        /// <param name="oParameterType">Type of the parameter</param>
        /// <param name="iParameterID">ID of da Parameter</param>
        /// <param name="aReadData">Returns the read data</param>
        /// <param name="iBytesToRead">Amount of bytes to read</param>
        /// <param name="bFirstRead">Is this the first consecutive read? Used to perform an unlock on the first read.</param>
        /// <returns></returns>
        public override SCommunicationError Read(EParameterTypes oParameterType, int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            // The out array is assigned before any exchange, so a failed unlock still leaves a
            // zero-filled buffer of iBytesToRead bytes.
            aReadData = new byte[iBytesToRead];
            byte[] aSend = new byte[CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length + 2]; //[CMD][PID][PID]
            Array.Copy(CMD_USER_COMMAND_READ_SINGLE_PARAMETER, aSend, CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length);
            // On a little-endian host, reversing makes the ID big-endian, and bytes 2 and 3 are
            // its low 16 bits. For example, ID 0x1234 gives 34 12 00 00, then 00 00 12 34, and
            // sends 12 34. Bits above 0xFFFF are dropped.
            byte[] aPid = BitConverter.GetBytes(iParameterID);
            Array.Reverse(aPid);
            Array.Copy(aPid, 2, aSend, CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length, 2);

            // UnlockProtectedResource
            if (bFirstRead)
            {
                // Only the first read of a sequence unlocks the LOGICdrive resource; later reads
                // rely on that unlock still holding.
                oRetVal = UnlockProtectedRessource(ERESOURCE.LOGICDRIVE);
            }
            if (oRetVal.IsError)
            {
                return oRetVal;
            }
            oRetVal = XCPUserCommand(aSend, out aReadData, iBytesToRead);
            if (oRetVal.IsError)
            {
                return oRetVal;
            }

            // Success returns a plain OK, so the byte count from XCPUserCommand is not passed on.
            return new SCommunicationError(ECommunicationError.OK);
        }

        #endregion

        #region WriteParameter
        /// <summary>
        /// writes a global parameter
        /// </summary>
        /// <param name="iParameterID">id of par</param>
        /// <param name="aWriteData">bytes to write</param>
        /// <param name="bFirstWrite">is this the first write consecutive write? Used to to an unlock</param>
        /// <returns></returns>
        public SCommunicationError Write(int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            // Writes as a global parameter, passing bFirstWrite through so the first write of a
            // sequence unlocks.
            return Write(EParameterTypes.PARAMETER_GLOBAL, iParameterID, aWriteData, bFirstWrite);
        }
        /// <summary>
        /// writes a parameter
        /// </summary>
        /// <param name="oParameterType"> type of parameter</param>
        /// <param name="iParameterID">id of par</param>
        /// <param name="aWriteData">bytes to write</param>
        /// <param name="bFirstWrite">is this the first write? Used to to an unlock</param>
        /// <returns></returns>
        public override SCommunicationError Write(EParameterTypes oParameterType, int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);

            // The command is the write command bytes, then the two-byte big-endian ID built as in
            // Read, then the data. aWriteData must not be null, because its length is read first.
            byte[] aSend = new byte[CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length + 2 + aWriteData.Length]; //[CMD][PID][PID][Data]
            Array.Copy(CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER, aSend, CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length);
            byte[] aPid = BitConverter.GetBytes(iParameterID);
            Array.Reverse(aPid);
            Array.Copy(aPid, 2, aSend, CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length, 2);

            // Array aWriteData.Length into aData
            Array.Copy(aWriteData, 0, aSend, CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length + 2, aWriteData.Length);
            // As in Read, only the first write of a sequence unlocks.
            if (bFirstWrite)
            {
                oRetVal = UnlockProtectedRessource(ERESOURCE.LOGICDRIVE);
            }
            if (oRetVal.IsError)
            {
                return oRetVal;
            }
            oRetVal = XCPUserCommand(aSend);
            if (oRetVal.IsError)
            {
                return oRetVal;
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        #endregion

        #region SingleParameterCommit

        /// <summary>
        /// Commits all single parameters and rerform a S0-Reset
        /// </summary>
        /// <returns>Error code</returns>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType)
        {
            EXCPCommitErrors oCommitError = EXCPCommitErrors.NONE;

            // The detailed commit error is discarded; callers needing it use the overload with the
            // out parameter.
            return SingleParameterCommit(EParameterType, out oCommitError);
        }

        /// <summary>
        /// Commits all single parameters and rerform a S0-Reset
        /// </summary>
        /// <param name="oCommitError">Error code</param>
        /// <returns>Error code</returns>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType, out EXCPCommitErrors oCommitError)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            oCommitError = EXCPCommitErrors.NONE;
            // EParameterType is treated as a set of flags, and global, factory and adaptive are
            // committed in that order. The first failure stops the sequence, so later types are
            // not committed.
            if ((EParameterType & EParameterTypes.PARAMETER_GLOBAL) == EParameterTypes.PARAMETER_GLOBAL)
            {

                oRetVal = SingleParameterCommitInternal(EParameterTypes.PARAMETER_GLOBAL);
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }
            }
            if ((EParameterType & EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION) == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
            {
                oRetVal = SingleParameterCommitInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION);
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }
            }
            if ((EParameterType & EParameterTypes.PARAMETER_ADAPTIVE) == EParameterTypes.PARAMETER_ADAPTIVE)
            {
                oRetVal = SingleParameterCommitInternal(EParameterTypes.PARAMETER_ADAPTIVE);
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }
            }
            // When none of the three flags is set, no commit has run and ArgumentInvalid is
            // returned without anything being sent.
            if ((EParameterType & EParameterTypes.PARAMETER_GLOBAL) != EParameterTypes.PARAMETER_GLOBAL && (EParameterType & EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION) != EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION && (EParameterType & EParameterTypes.PARAMETER_ADAPTIVE) != EParameterTypes.PARAMETER_ADAPTIVE)
            {
                return new SCommunicationError(ECommunicationError.ArgumentInvalid);
            }
            if (oRetVal.IsError)
            {
                return oRetVal;
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        protected virtual SCommunicationError SingleParameterCommitInternal(EParameterTypes EParameterType)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            int iReadTimeout = 0;
            int iTransferRetriesRawPacket = 0;
            int iTransferRetriesData = 0;
            bool bTransferRetriesDataOnErrorReturn = false;
            byte[] aToSend = new byte[4];
            // Each parameter type maps to one XSAVE subcommand, and any other type returns
            // ErrClassParameterTypeNotSupported before anything is sent.
            switch (EParameterType)
            {
                case EParameterTypes.PARAMETER_GLOBAL:
                    aToSend = CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER;
                    break;
                case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION:
                    aToSend = CMD_XSAVE_SUBCMD_FACTORY_PARAMETER;
                    break;
                case EParameterTypes.PARAMETER_ADAPTIVE:
                    aToSend = CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER;
                    break;
                default:
                    return new SCommunicationError(ECommunicationError.ErrClassParameterTypeNotSupported);
            }
            // The frame is the commit command, the two XSAVE bytes and the four-byte subcommand,
            // in that order.
            byte[] aSend = new byte[CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + CMD_PARAMETER_XSAVE.Length + aToSend.Length];
            Array.Copy(CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER, aSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length);
            Array.Copy(CMD_PARAMETER_XSAVE, 0, aSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length, 2);
            Array.Copy(aToSend, 0, aSend, (CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + 2), aToSend.Length);

            // UnlockProtectedRessource  LOGICDRIVE
            oRetVal = UnlockProtectedRessource(ERESOURCE.LOGICDRIVE);
            if (oRetVal.IsError)
            {
                return oRetVal;
            }
            {
                // The current timeout and retry settings are saved so they can be put back after
                // the one commit exchange.
                iReadTimeout = ReadTimeout;
                iTransferRetriesRawPacket = TransferRetriesRawPacket;
                iTransferRetriesData = TransferRetriesData;
                bTransferRetriesDataOnErrorReturn = TransferRetriesDataOnErrorReturn;

                try
                {
                    // If the longer timeout cannot be applied, the method returns before the
                    // commit is sent and the saved settings were never changed.
                    ReadTimeout = ParameterCommitTimeout;
                }
                catch (Exception e)
                {
                    return new SCommunicationError(ECommunicationError.GeneralIOError, e);
                }
                // Retries are turned off for the commit, so a slow commit is not resent; it waits
                // up to ParameterCommitTimeout for a single reply.
                TransferRetriesRawPacket = 0;
                TransferRetriesData = 0;
                TransferRetriesDataOnErrorReturn = false;
                oRetVal = XCPUserCommand(aSend);

                try
                {
                    // The settings are restored before the commit result is examined, so a failed
                    // commit still leaves the normal timeout and retries in place.
                    ReadTimeout = iReadTimeout;
                }
                catch (Exception e)
                {
                    return new SCommunicationError(ECommunicationError.GeneralIOError, e);
                }
                TransferRetriesRawPacket = iTransferRetriesRawPacket;
                TransferRetriesData = iTransferRetriesData;
                TransferRetriesDataOnErrorReturn = bTransferRetriesDataOnErrorReturn;
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }
            }

            return new SCommunicationError(ECommunicationError.OK);
        }
        #endregion

        #region UnlockProtectedRessource

        /// <summary>
        /// Unlocks the ressource - safetys the read and write command against programming.
        /// Only needed after reset.
        /// </summary>
        /// <param name="ERessourceToUnlock">Ressource to unlock</param>
        /// <returns></returns>
        internal override SCommunicationError UnlockProtectedRessource(ERESOURCE ERessourceToUnlock)
        {
            if (ERessourceToUnlock == ERESOURCE.Programming)
            {
                // Programming uses the UART class's seed pattern with the standard XCP seed type;
                // every other resource uses this class's pattern with the LOGICDRIVE seed type.
                return XCPUnlockProtectedRessource(ERessourceToUnlock, UnknownXCPOnUARTControlbox.SEED_PATTERN, ESeedType.STANDARDXCP);
            }
            else
            {
                return XCPUnlockProtectedRessource(ERessourceToUnlock, SEED_PATTERN, ESeedType.LOGICDRIVE);
            }
        }
        #endregion

        #region Adaptive Parameter

        protected override SCommunicationError BeginParameterDownloadAdaptive()
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            // Any protocol version above 0.0, such as 1.0, takes the newer typed download; version
            // 0.0 falls back to the legacy adaptive download command.
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) > 0)
            {
                oRetVal = BeginParameterDownloadInternal(EParameterTypes.PARAMETER_ADAPTIVE);
            }
            else
            {
                oRetVal = BeginParameterDownloadBase(CMD_USER_COMMAND_BEGIN_ADAPTIVE_PARAMETER_DOWNLOAD);
            }
            return oRetVal;
        }

        protected override SCommunicationError ParameterCommitAdaptive(out EXCPCommitErrors oCommitError)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) > 0)
            {
                // Both branches use the same version split as the download above, so a download
                // and its commit go through the same command family.
                oRetVal = ParameterCommit(EParameterTypes.PARAMETER_ADAPTIVE, true, out oCommitError);
            }
            else
            {
                oRetVal = ParameterCommitBase(CMD_USER_COMMAND_COMMIT_ADAPTIVE_PARAMETERS, false, out oCommitError);
            }
            return oRetVal;
        }
        #endregion


        #region Factory Parameter

        /// <summary>
        /// Begins a factory paramter download
        /// </summary>
        /// <returns></returns>
        protected override SCommunicationError BeginParameterDownloadFactory()
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) > 0)
            {
                oRetVal = BeginParameterDownloadInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION);
            }
            else
            {
                oRetVal = BeginParameterDownloadBase(CMD_USER_COMMAND_BEGIN_FACTORY_PARAMETER_DOWNLOAD);
            }
            return oRetVal;
        }

        /// <summary>
        /// Commits the factory parameter
        /// </summary>
        /// <param name="bAvoidS0">If true: Avoids a S0-Reset /Reinitialization after setting parameter into filesystem (user parameters)</param>
        /// <param name="oCommitError">Returns the commit error</param>
        /// <returns></returns>
        protected override SCommunicationError ParameterCommitFactory(bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            // DeviceUnlocked is cleared before the commit whatever the outcome, so the next
            // protected access goes through the unlock step again.
            DeviceUnlocked = false;
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) > 0)
            {
                oRetVal = ParameterCommitInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, out oCommitError);
            }
            else
            {
                // The legacy path commits with the old factory command and then calls the post
                // hook explicitly, so S0 follows unless bAvoidS0 is set; a failed commit returns
                // before the hook.
                oRetVal = ParameterCommitBase(CMD_USER_COMMAND_COMMIT_FACTORY_PARAMETERS, true, out oCommitError);
                if (oRetVal.IsError)
                {
                    return oRetVal;
                }
                oRetVal = ParameterCommitSuccessPostHook(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, out oCommitError);
            }
            if (oRetVal.IsError)
            {
                return oRetVal;
            }
            return oRetVal;
        }
        #endregion

        #region GetVersion(), SendBurst(), IsOnline(), IsAlive(), SendS0ResetCommand(), SendS0ReloadDefault(), SendSystemWakeUp()
        public sealed override SCommunicationError GetVersion(out StructVersionInfo oSVersionInfo)
        {
            // Fields not set below come from GetVersionInternal unchanged.
            SCommunicationError oRetVal = GetVersionInternal(out oSVersionInfo);

            if (!oRetVal.IsError)
            {
                // The firmware's answer is copied and overlaid with fixed CAN traits: multi-device
                // support, CAN bus, big-endian data and native single-parameter access.
                oSVersionInfo = new StructVersionInfo(oSVersionInfo)
                {
                    DeviceClass = EDeviceClasses.XCPOnCANDevices,
                    MultiDeviceSupport = true,
                    CANDevice = true,
                    BusType = EBUSType.CAN,
                    DongleSupport = false,
                    ShowSecretLevel = true,
                    Endianess = EEndian.BigEndian,
                    SingleParameterParameterization = ESingleParameterParameterizations.NATIVE
                };
                // The cached info is replaced only on success, so a failed query keeps the
                // previous addresses and protocol version.
                ControlboxVersionInfo = oSVersionInfo;
            }
            return oRetVal;
        }

        public override bool SendBurst()
        {
            // The wake-up result is not checked; the connection check alone decides the return
            // value.
            SendSystemWakeUp(20000);
            return IsOnline();
        }

        public override bool IsOnline()
        {
            // Negative arguments select the defaults, ConnectionCheckTimeout and
            // TRANSFER_RETRIES_CONNECTION_CHECK.
            return IsAlive(-1, -1);
        }


        public override bool IsAlive()
        {
            // Up to three checks in a row: a plain check, a wake-up followed by a check, and a
            // check after a 150 ms pause. Each later step runs only if the one before failed.
            DateTime t = DateTime.Now;
            try
            {
                if (IsAlive(-1, -1))
                {
                    return true;
                }
                if (SendBurst())
                {
                    return true;
                }
                System.Threading.Thread.Sleep(150);
                if (IsOnline())
                {
                    return true;
                }
            }
            finally
            {
                // Logged in finally, so the elapsed time is recorded whichever path returns.
                ShowAndLogDebugMessage("IsAlive(): Time [ms]: " + DateTime.Now.Subtract(t).TotalMilliseconds, EDebugLevel.INFORMATION);
            }
            return false;
        }

        public bool IsAlive(int intNumberOfRetries, int intTimeout)
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);
            // Do Init in special function
            oRetVal = InitSerialInterface();
            if (oRetVal.IsError)
            {
                return false;
            }
            // The settings are saved here and restored after XCPConnect, so a connection check
            // does not change the timeouts used by later transfers.
            int iReadTimeout = ReadTimeout;
            int iTransferRetriesRawPacket = TransferRetriesRawPacket;
            int iTransferRetriesData = TransferRetriesData;
            bool bTransferRetriesDataOnErrorReturn = TransferRetriesDataOnErrorReturn;

            try
            {
                // A timeout of 0 or more replaces ReadTimeout; a negative value selects
                // ConnectionCheckTimeout.
                if (intTimeout >= 0)
                {
                    ReadTimeout = intTimeout;
                }
                else
                {
                    ReadTimeout = ConnectionCheckTimeout;
                }
            }
            catch (Exception)
            {
                return false;
            }
            // Raw-packet retries are off and data retries are bounded, so a box that is not
            // connected fails quickly instead of going through the normal retry counts.
            TransferRetriesRawPacket = 0;
            if (intNumberOfRetries >= 0)
            {
                TransferRetriesData = intNumberOfRetries;
            }
            else
            {
                TransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK;
            }
            // Error packets are retried during the check instead of ending it at the first one.
            TransferRetriesDataOnErrorReturn = true;
            oRetVal = XCPConnect(oConnectMode, out SConnectInfo);
            try
            {
                // If restoring the timeout throws, the method returns false and the retry settings
                // stay at the check values.
                ReadTimeout = iReadTimeout;
            }
            catch (Exception)
            {
                return false;
            }
            TransferRetriesRawPacket = iTransferRetriesRawPacket;
            TransferRetriesData = iTransferRetriesData;
            TransferRetriesDataOnErrorReturn = bTransferRetriesDataOnErrorReturn;
            if (oRetVal.IsError)
            {
                return false;
            }
            return true;
        }

        public SCommunicationError SendSystemWakeUp(int iTime)
        {
            return USB2LOGICdrive.SendSystemWakeUp(Serial, iTime);
        }

        /// <summary>
        /// Sends a S0 Reset Command
        /// </summary>  
        public override SCommunicationError SendS0ResetCommand()
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);

            // Protocol 1.1 or later uses the generic reset command with subcode 0x00; older
            // firmware, such as 1.0, gets the dedicated S0 command.
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 1)) >= 0)
            {
                byte[] aCmd = new byte[2];
                aCmd[0] = CMD_USER_COMMAND_RESET[0];
                aCmd[1] = 0x00;
                oRetVal = XCPUserCommand(aCmd);
            }
            else
            {
                oRetVal = XCPUserCommand(CMD_USER_COMMAND_DO_S0);
            }

            if (oRetVal.IsError)
            {
                return oRetVal;
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Sends a S0 command where all user parameter except of the static ones are beeing reseted to default and a S0 Reset is performed
        /// </summary>
        public override SCommunicationError SendS0ReloadDefault()
        {
            SCommunicationError oRetVal = new SCommunicationError(ECommunicationError.OK);

            // The version split matches SendS0ResetCommand, but subcode 0x01 asks for a reload of
            // defaults instead of a plain reset.
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 1)) >= 0)
            {
                byte[] aCmd = new byte[2];
                aCmd[0] = CMD_USER_COMMAND_RESET[0];
                aCmd[1] = 0x01;
                oRetVal = XCPUserCommand(aCmd);
            }
            else
            {
                oRetVal = XCPUserCommand(CMD_USER_COMMAND_RELOAD_DEFAULT_ADAPTIVE_PARAMETERS);
            }

            if (oRetVal.IsError)
            {
                return oRetVal;
            }
#region LCM1AllInOneFirmware
            // The reconnect result is ignored, so OK is returned once the reset command itself
            // succeeded.
            ReconnectAfterFlashing();
#endregion
            return new SCommunicationError(ECommunicationError.OK);
        }

        #endregion

        #region Static data

        /// <summary>
        /// Prefix passed to the central logger for every message from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "UNKNOWN_XCP_CAN";
        /// <summary>
        /// The two identification requests differ only in their last byte, which selects the normal
        /// or the inverted reply that Search4SlavesInternal checks.
        /// </summary>
        private static byte[] GET_SLAVE_ID = new byte[] { 0xF2, 0xFF, 0x58, 0x43, 0x50, 0x00 };
        private static byte[] GET_SLAVE_ID_INVERSED = new byte[] { 0xF2, 0xFF, 0x58, 0x43, 0x50, 0x01 };
        /// <summary>
        /// Address used in the header of every frame sent by XCPonCanSendOnly.
        /// </summary>
        private static byte[] BROADCAST_ADDRESS = new byte[] { 0x03, 0xE0 };
        /// <summary>
        /// Seed pattern passed to XCPUnlockProtectedRessource for every resource except
        /// Programming.
        /// </summary>
        private static byte[] SEED_PATTERN = new byte[] { 0x00, 0x00, 0x00, 0x00 }; // placeholder

        #endregion

        #region SSlaveAddress

        /// <summary>
        /// Slave address (send address, receive address), ordered by the send address
        /// </summary>
        public struct SSlaveAddress : IComparable, IComparer
        {
            /// <summary>
            /// Four bytes: send address in 0 and 1, receive address in 2 and 3.
            /// </summary>
            public byte[] aSlaveAddress;

            /// <summary>
            /// Orders by the two send-address bytes only, byte 0 first. Two entries with equal send
            /// addresses compare as 0 even when their receive addresses differ. Arguments must be
            /// SSlaveAddress values with arrays of at least two bytes, or the cast or the indexing
            /// throws.
            /// </summary>
            public int Compare(object x, object y)
            {
                SSlaveAddress oFirst = (SSlaveAddress)x;
                SSlaveAddress oSecond = (SSlaveAddress)y;
                int iResult = 0;
                if (oFirst.aSlaveAddress[0] < oSecond.aSlaveAddress[0])
                {
                    iResult = -1;
                }
                else if (oFirst.aSlaveAddress[0] == oSecond.aSlaveAddress[0])
                {
                    if (oFirst.aSlaveAddress[1] < oSecond.aSlaveAddress[1])
                    {
                        iResult = -1;
                    }
                    else if (oFirst.aSlaveAddress[1] > oSecond.aSlaveAddress[1])
                    {
                        iResult = 1;
                    }
                    else
                    {
                        iResult = 0;
                    }
                }
                else
                {
                    iResult = 1;
                }
                return iResult;
            }

            public int CompareTo(object obj)
            {
                // Boxes this value and delegates to Compare, which List.Sort reaches through the
                // non-generic IComparable.
                return Compare(this, obj);
            }
        }

        #endregion
    }
}
