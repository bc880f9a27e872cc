using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// Common XCP base of the XCP control boxes (UnknownXCPOnUART/LIN/CANControlbox). It holds the XCP
    /// command set (CONNECT, GET_STATUS, SET_MTA, UPLOAD, DOWNLOAD, SHORT_UPLOAD, PROGRAM, user commands)
    /// framed as "command byte + parameters"; the subclasses put the frames on their bus through
    /// XCPCommand/Command.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public partial class ControlBoxXCP : ControlBox
    {
        #region "Nested types"

        /// <summary>Result of a parameter commit as the box reports it (sub error of COMLIB_COMMITSUBERRORS).</summary>
        public enum EXCPCommitErrors : byte
        {
            XCP_COMMIT_OK = 0x00,
            NoError = 0x00,
            NONE = 0x00,
            EXCP_ERR_RESERVED_00 = 0x01,
            ParameterError = 0x02,
            NoConfig = 0x04,
            SWVersion = 0x08,
            EXCP_ERR_RESERVED_10 = 0x10,
            EXCP_ERR_RESERVED_20 = 0x20,
            EXCP_ERR_RESERVED_40 = 0x40,
        }

        /// <summary>XCP error packet codes (ERR packet, PID 0xFE, byte 1).</summary>
        public enum EXCPErrorPacketCode : int
        {
            ERR_CMD_SYNCH = 0x00,
            ERR_CMD_BUSY = 0x10,
            ERR_DAQ_ACTIVE = 0x11,
            ERR_PGM_ACTIVE = 0x12,
            ERR_CMD_UNKNOWN = 0x20,
            ERR_CMD_SYNTAX = 0x21,
            ERR_OUT_OF_RANGE = 0x22,
            ERR_WRITE_PROTECTED = 0x23,
            ERR_ACCESS_DENIED = 0x24,
            ERR_ACCESS_LOCKED = 0x25,
            ERR_PAGE_NOT_VALID = 0x26,
            ERR_MODE_NOT_VALID = 0x27,
            ERR_SEGMENT_NOT_VALID = 0x28,
            ERR_SEQUENCE = 0x29,
            ERR_DAQ_CONFIG = 0x2A,
            ERR_MEMORY_OVERFLOW = 0x30,
            ERR_GENERIC = 0x31,
            ERR_VERIFY = 0x32,
            ERR_MEM_ACCESS_DENIED = ERR_ACCESS_DENIED,
            ACCESS_LOCKED_E = ERR_ACCESS_LOCKED,
            WRITE_ACCESS_DENIED_READONLY = ERR_WRITE_PROTECTED,
            PACKET_ERROR_ILLEGAL_ADDRESS = ERR_OUT_OF_RANGE,
            STATUS_MEMMORY_BUSY = ERR_CMD_BUSY,
            STATUS_VERIFY_ACTIVE = ERR_VERIFY,
            COMMAND_SPECIFIC_E = 0x40,
            ERR_CP_READ_IDDATA = 0x41,
            ERR_ID_NOT_AVAILABLE = 0x42,
            ID_UNKNOWN = ERR_ID_NOT_AVAILABLE,
            PAR_UNKNOWN = 0x43,
            ERR_PAG_UNDEFINED = 0x44,
            CMD_TIMEOUT_E = 0xF0,
            InvalidDataReceived = 0xF1,
            UNDEFINED_E = 0xFD,
            Undefined = UNDEFINED_E,
            UNKNOWN = 0xFE,
            UNKNOWN_ERROR = UNKNOWN,
            NOT_SET = 0xFF,
            ERR_NONE = -1,
            ERR_NO_ERROR = ERR_NONE,
            NONE = ERR_NONE,
            NO_ERROR = ERR_NONE,
            NoError = ERR_NONE,
        }

        /// <summary>XCP resources (CONNECT response / GET_SEED).</summary>
        [Flags]
        public enum ERESOURCE : byte
        {
            CalibrationAndPaging = 0x01,
            DAQ = 0x04,
            STIM = 0x08,
            Programming = 0x10,
            LOGICDRIVE = 0x80,
        }

        /// <summary>Address extension of SET_MTA.</summary>
        public enum EAddressExtension : byte
        {
            RAM = 0x00,
            EEPROM = 0x01,
            FLASH = 0x02,
            ID = 0x03,
            FAULT_MEMORY = 0x04,
        }

        public enum EIdentificationFieldType : byte
        {
            ABSOLUTE_ODT_NUMBER = 0x00,
            RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE = 0x01,
            RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD = 0x02,
            RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED = 0x03,
        }

        public enum ETimeStampUnit : byte
        {
            DAQ_TIMESTAMP_UNIT_1NS = 0x00,
            DAQ_TIMESTAMP_UNIT_10NS = 0x01,
            DAQ_TIMESTAMP_UNIT_100NS = 0x02,
            DAQ_TIMESTAMP_UNIT_1US = 0x03,
            DAQ_TIMESTAMP_UNIT_10US = 0x04,
            DAQ_TIMESTAMP_UNIT_100US = 0x05,
            DAQ_TIMESTAMP_UNIT_1MS = 0x06,
            DAQ_TIMESTAMP_UNIT_10MS = 0x07,
            DAQ_TIMESTAMP_UNIT_100MS = 0x08,
            DAQ_TIMESTAMP_UNIT_1S = 0x09,
        }

        public enum ETimeStampSize : byte
        {
            NO_TIMESTAMP = 0x00,
            ONE_BYTE = 0x01,
            TWO_BYTES = 0x02,
            FOUR_BYTES = 0x04,
        }

        public enum EConnectMode : byte
        {
            Normal = 0x00,
            UserDefined = 0x01,
        }

        public enum ECMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE : byte
        {
            SetOperationModeActive = 0x01,
            MANAGE_ADAPTER_INTERFACE_BRIDGE = 0x02,
            HANDLE_ADAPTER_INTERFACE_SETTINGS = 0x03,
        }

        public enum ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS : byte
        {
            MANAGE_ADAPTER_INTERFACE_BRIDGE_DISABLE = 0x00,
            MANAGE_ADAPTER_INTERFACE_BRIDGE_ENABLE = 0x01,
        }

        public enum EXCPStyle
        {
            Serial,
            LIN,
        }

        public enum EStartStopSynchDAQList : byte
        {
            STOP_ALL = 0x00,
            START_SELECTED = 0x01,
            STOP_SELECTED = 0x02,
        }

        public enum EStartStopDAQList : byte
        {
            STOP = 0x00,
            START = 0x01,
            SELECT = 0x02,
        }


        /// <summary>
        /// Internal product info of an XCP box (ECBIDData.INTERNAL_PRODUCT_INFO) as the test device
        /// reads it: product type and variant and the number of channels of each kind.
        /// </summary>
        public struct StructInternalProductInfo
        {
            public StructInternalProductInfo(SInternalProductInfo oInfo)
            {
                this.ProductInfo = oInfo;
                this.NumMultiFunctionalHardwareChannels = oInfo.MFChannels;
                this.NumPWMHardwareChannels = oInfo.PWMChannels;
            }

            public SInternalProductInfo ProductInfo { get; }

            public int NumMultiFunctionalHardwareChannels { get; }

            public int NumPWMHardwareChannels { get; }
        }

        /// <summary>Reads the internal product info from the box.</summary>
        public SCommunicationError GetInternalProductInfo(out StructInternalProductInfo oInternalProductInfo)
        {
            oInternalProductInfo = new StructInternalProductInfo();
            SCommunicationError oError = ReadID(out byte[] aData, ECBIDData.INTERNAL_PRODUCT_INFO, SInternalProductInfo.C_INTERNAL_PRODUCT_INFO_SIZE);
            if (!oError.IsError)
            {
                oInternalProductInfo = new StructInternalProductInfo(new SInternalProductInfo(BitConverter.ToString(aData).Replace("-", "")));
            }
            return oError;
        }

        /// <summary>The production data items a PC tool writes into the box's ID data (the box adds their CRC).</summary>
        public override SCommunicationError WriteInternalProductInfo(byte[] aInternalProductInfo)
        {
            return Write(EDataLocation.ID, aInternalProductInfo, (long)ECBIDData.INTERNAL_PRODUCT_INFO, aInternalProductInfo.Length);
        }

        public override SCommunicationError WriteIUCharacteristic(byte[] aIUCharacteristic)
        {
            return Write(EDataLocation.ID, aIUCharacteristic, (long)ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE, aIUCharacteristic.Length);
        }

        public override SCommunicationError WriteHWCalibrationData(byte[] aHWCalibrationData)
        {
            return Write(EDataLocation.ID, aHWCalibrationData, (long)ECBIDData.HW_CALIBRATION_DATA_TABLE, aHWCalibrationData.Length);
        }

        #endregion

        #region "XCP constants"

        /// <summary>XCP command codes (CTO PID of a command packet).</summary>
        protected const byte CC_CONNECT = 0xFF;
        protected const byte CC_DISCONNECT = 0xFE;
        protected const byte CC_GET_STATUS = 0xFD;
        protected const byte CC_SYNCH = 0xFC;
        protected const byte CC_GET_COMM_MODE_INFO = 0xFB;
        protected const byte CC_GET_ID = 0xFA;
        protected const byte CC_GET_SEED = 0xF8;
        protected const byte CC_UNLOCK = 0xF7;
        protected const byte CC_SET_MTA = 0xF6;
        protected const byte CC_UPLOAD = 0xF5;
        protected const byte CC_SHORT_UPLOAD = 0xF4;
        protected const byte CC_BUILD_CHECKSUM = 0xF3;
        protected const byte CC_USER_CMD = 0xF1;
        protected const byte CC_DOWNLOAD = 0xF0;
        protected const byte CC_DOWNLOAD_NEXT = 0xEF;
        protected const byte CC_SHORT_DOWNLOAD = 0xED;
        protected const byte CC_PROGRAM_START = 0xD2;
        protected const byte CC_PROGRAM_CLEAR = 0xD1;
        protected const byte CC_PROGRAM = 0xD0;
        protected const byte CC_PROGRAM_RESET = 0xCF;

        /// <summary>First byte of a positive response / of an error packet.</summary>
        protected const byte PID_RES = 0xFF;
        protected const byte PID_ERR = 0xFE;

        public const int DISCONNECT_DELAY = 50;

        #endregion

        #region "Construction"

        protected ControlBoxXCP(EDeviceClasses oDeviceClass, EDevice oCBType, string sCBName)
            : base(oDeviceClass, oCBType, sCBName)
        {
        }

        #endregion

        #region "Timeouts"

        protected virtual int BeginParameterDownloadTimeout { get; set; } = 1000;

        protected virtual int ParameterCommitTimeout { get; set; } = 3000;

        #endregion

        #region "Transport (overridden per bus)"

        /// <summary>
        /// Sends one XCP command packet and reads the response. The bus classes frame it; the base has no
        /// bus of its own.
        /// </summary>
        internal virtual SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive, int intBurstCount)
        {
            aDataToReceive = new byte[0];
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        internal SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive)
        {
            return TransferData(aDataToSend, iDataBytesToSend, out aDataToReceive, iDataBytesToReceive, 0);
        }

        /// <summary>
        /// Raw packet exchange on the port below TransferData: writes iBytesToSend bytes and reads
        /// iBytesToReceive bytes within the read timeout (the count read is AffectedDataBytesOrElements).
        /// An XCP error frame ([2][0xFE][code][sum]; on CAN behind 0x42 and the two address bytes) is read
        /// whole, whatever length was asked for, and is reported as ERROR_MESSAGE packet info with its code. The LIN classes put their own bus below.
        /// </summary>
        internal virtual SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            aPacketToReceive = new byte[Math.Max(0, iBytesToReceive)];
            try
            {
                if (!this.DontClearBuffer)
                {
                    Serial.DiscardInBuffer();
                }
                if (iBytesToSend > 0)
                {
                    Serial.Write(aPacketToSend, 0, iBytesToSend);
                }
                if (iBytesToReceive <= 0)
                {
                    return new SCommunicationError(ECommunicationError.OK, 0);
                }
                int iNeed = iBytesToReceive;
                int iGot = 0;
                int iErr = LengthByteAt;
                bool bErrorPacket = false;
                DateTime dtDeadline = DateTime.Now.AddMilliseconds(this.iTimeoutRead);
                while (iGot < iNeed && DateTime.Now < dtDeadline)
                {
                    int iAvailable = Serial.BytesToRead;
                    if (iAvailable <= 0)
                    {
                        System.Threading.Thread.Sleep(1);
                        continue;
                    }
                    int iRead = Serial.Read(out byte[] aChunk, 0, Math.Min(iAvailable, iNeed - iGot));
                    Array.Copy(aChunk, 0, aPacketToReceive, iGot, iRead);
                    iGot += iRead;
                    if (!bErrorPacket && iGot >= iErr + 2 && aPacketToReceive[iErr] == 2 && aPacketToReceive[iErr + 1] == PID_ERR)
                    {
                        // the error packet, shorter or longer than the answer asked for, is read whole
                        bErrorPacket = true;
                        iNeed = iErr + 4;
                        Array.Resize(ref aPacketToReceive, iNeed);
                    }
                }
                if (bErrorPacket && iGot >= iErr + 3)
                {
                    SPacketInfo oInfo = new SPacketInfo(this.DeviceClassType, EPacketType.ERROR_MESSAGE, (EXCPErrorPacketCode)aPacketToReceive[iErr + 2], new byte[] { aPacketToReceive[iErr + 2] });
                    return new SCommunicationError(ECommunicationError.RECEIVE_ERRORPACKET, iGot, oInfo);
                }
                if (iGot < iNeed)
                {
                    return new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT, iGot);
                }
                return new SCommunicationError(ECommunicationError.OK, iGot);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.GeneralIOError, e);
            }
        }

        /// <summary>Where the length byte of a framed packet stands: first on UART, after 0x42 and the two address bytes on CAN.</summary>
        protected int LengthByteAt => (this.DeviceClassType == EDeviceClasses.XCPOnCANDevices) ? 3 : 0;

        /// <summary>Waits until the port holds iBytesToReceive bytes: the ms waited, or -1 after the read timeout.</summary>
        public override long WaitForBytesReceived(int iBytesToReceive)
        {
            return WaitForBytesReceived(iBytesToReceive, this.iTimeoutRead);
        }

        public override long WaitForBytesReceived(int iBytesToReceive, int iTimeout)
        {
            DateTime dtStart = DateTime.Now;
            while (Serial.BytesToRead < iBytesToReceive)
            {
                if ((DateTime.Now - dtStart).TotalMilliseconds >= iTimeout)
                {
                    return -1;
                }
                System.Threading.Thread.Sleep(1);
            }
            return (long)(DateTime.Now - dtStart).TotalMilliseconds;
        }

        /// <summary>Reads one packet the box sends on its own (DAQ/event packets).</summary>
        internal virtual SCommunicationError ReadRawXCPPacket(out byte[] aPacketToReceiveBuf)
        {
            aPacketToReceiveBuf = new byte[0];
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        /// <summary>Sets the timeouts for user commands; the bus classes adapt them.</summary>
        internal virtual void UserCmdCommunicationTiming()
        {
        }

        /// <summary>True when the bus needs a pause after iBytesWritten of a download in packages of iPackageSize.</summary>
        protected virtual bool XCPCheckDownloadTiming(int iBytesWritten, int iPackageSize)
        {
            return false;
        }

        protected virtual void XCPSetDownloadTiming(bool bReadTimeout)
        {
        }

        #endregion

        #region "Hooks"

        protected virtual SCommunicationError PreXCPConnectHook()
        {
            return new SCommunicationError(ECommunicationError.OK);
        }

        protected virtual SCommunicationError PostXCPDisconnectHook()
        {
            return new SCommunicationError(ECommunicationError.OK);
        }

        protected virtual SCommunicationError ParameterBeginPostHook()
        {
            return new SCommunicationError(ECommunicationError.OK);
        }

        protected virtual SCommunicationError ParameterCommitSuccessPostHook(EParameterTypes EParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            oCommitError = EXCPCommitErrors.XCP_COMMIT_OK;
            return new SCommunicationError(ECommunicationError.OK);
        }

        #endregion

        #region "XCP commands"

        /// <summary>
        /// Checks a response: a positive response starts with 0xFF; an error packet (0xFE, code) is
        /// turned into ERROR_RESPONCE_FROM_HW.
        /// </summary>
        protected static SCommunicationError CheckResponse(SCommunicationError oError, byte[] aResponse)
        {
            if (oError.IsError) return oError;
            if (aResponse == null || aResponse.Length == 0) return new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            if (aResponse[0] == PID_RES) return new SCommunicationError(ECommunicationError.OK);
            if (aResponse[0] == PID_ERR) return new SCommunicationError(ECommunicationError.ERROR_RESPONCE_FROM_HW);
            return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR);
        }

        /// <summary>
        /// Sends one command (code + parameters; on a serial port iBurstCount copies in a row) and checks
        /// the response of iBytesToReceive bytes.
        /// </summary>
        protected SCommunicationError XCPCommand(byte bCommand, byte[] aParameters, out byte[] aResponse, int iBytesToReceive, int iBurstCount = 0)
        {
            aParameters ??= new byte[0];
            byte[] aPacket = new byte[aParameters.Length + 1];
            aPacket[0] = bCommand;
            aParameters.CopyTo(aPacket, 1);
            // On LIN every answer is one full frame of eight bytes.
            int iReceive = (this.DeviceClassType == EDeviceClasses.XCPOnLINDevices && iBytesToReceive > 0) ? 8 : iBytesToReceive;
            SCommunicationError oError = TransferData(aPacket, aPacket.Length, out aResponse, iReceive, iBurstCount);
            return CheckResponse(oError, aResponse);
        }

        /// <summary>SET_MTA: sets the memory transfer address for the next UPLOAD/DOWNLOAD/PROGRAM.</summary>
        internal virtual SCommunicationError XCPSetMTA(EAddressExtension eAddressExtension, long lAddress)
        {
            byte[] aParam = new byte[7];
            aParam[2] = (byte)eAddressExtension;
            WriteAddress(aParam, 3, lAddress);
            return XCPCommand(CC_SET_MTA, aParam, out _, 1);
        }

        /// <summary>UNLOCK: sends the key for the seed of the last GET_SEED; the box answers with its protection status.</summary>
        internal virtual SCommunicationError XCPUnlock(byte[] aKey, out ERESOURCE EResourceProtectionStatus)
        {
            EResourceProtectionStatus = 0;
            byte[] aParam = new byte[aKey.Length + 1];
            aParam[0] = (byte)aKey.Length;
            aKey.CopyTo(aParam, 1);
            SCommunicationError oError = XCPCommand(CC_UNLOCK, aParam, out byte[] aResponse, 2);
            if (!oError.IsError && aResponse.Length > 1)
            {
                EResourceProtectionStatus = (ERESOURCE)aResponse[1];
            }
            return oError;
        }

        /// <summary>Unlocks a resource for this box; the bus classes choose seed pattern and seed type.</summary>
        internal virtual SCommunicationError UnlockProtectedRessource(ERESOURCE ERessourceToUnlock)
        {
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>Unlocks what a data location needs (calibration for parameters, programming for flash).</summary>
        internal virtual SCommunicationError UnlockProtectedRessourceDataLocation(EDataLocation EDataLocation)
        {
            return UnlockProtectedRessource(ERESOURCE.CalibrationAndPaging);
        }

        /// <summary>
        /// Unlocks programming and sends PROGRAM_START: the box leaves its application for its
        /// bootloader (the answer may take up to EnterBootloaderTimeout).
        /// </summary>
        public override SCommunicationError EnterBootloader()
        {
            SCommunicationError oError = UnlockProtectedRessource(ERESOURCE.Programming);
            if (oError.IsError) return oError;
            int iOldTimeout = this.ReadTimeout;
            try
            {
                this.ReadTimeout = this.EnterBootloaderTimeout;
                return XCPCommand(CC_PROGRAM_START, null, out _, 7);
            }
            finally
            {
                this.ReadTimeout = iOldTimeout;
            }
        }

        protected virtual SCommunicationError BeginParameterDownloadFactory()
        {
            return BeginParameterDownloadInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION);
        }

        protected virtual SCommunicationError BeginParameterDownloadAdaptive()
        {
            return BeginParameterDownloadInternal(EParameterTypes.PARAMETER_ADAPTIVE);
        }

        protected virtual SCommunicationError ParameterCommitFactory(bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            return ParameterCommitInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, out oCommitError);
        }

        protected virtual SCommunicationError ParameterCommitAdaptive(out EXCPCommitErrors oCommitError)
        {
            return ParameterCommitInternal(EParameterTypes.PARAMETER_ADAPTIVE, true, out oCommitError);
        }

        /// <summary>
        /// Reads a block whose length the box stores in front of it: the first iNumOfSizeBytes bytes at
        /// lAddress give the size (little endian); at least iMinBytesToRead are read.
        /// </summary>
        protected virtual SCommunicationError ReadDynamic(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iMinBytesToRead, int iNumOfSizeBytes)
        {
            SCommunicationError oError = Read(EDataLocation, out byte[] aSize, lAddress, iNumOfSizeBytes);
            aReadData = new byte[0];
            if (oError.IsError) return oError;
            int iSize = 0;
            for (int i = iNumOfSizeBytes - 1; i >= 0; i--)
            {
                iSize = (iSize << 8) | aSize[i];
            }
            return Read(EDataLocation, out aReadData, lAddress, Math.Max(iSize, iMinBytesToRead));
        }

        /// <summary>Writes the address in the byte order of the box (little endian).</summary>
        protected static void WriteAddress(byte[] aTarget, int iOffset, long lAddress)
        {
            aTarget[iOffset] = (byte)(lAddress & 0xFF);
            aTarget[iOffset + 1] = (byte)((lAddress >> 8) & 0xFF);
            aTarget[iOffset + 2] = (byte)((lAddress >> 16) & 0xFF);
            aTarget[iOffset + 3] = (byte)((lAddress >> 24) & 0xFF);
        }

        #endregion

        #region "Checksums"

        /// <summary>Checksum of a UART XCP frame: the low byte of the sum of the first iLength bytes.</summary>
        public static byte CalculateCheckSum(byte[] aData, int iLength)
        {
            int iSum = 0;
            for (int i = 0; i < iLength; i++)
            {
                iSum += aData[i];
            }
            return (byte)(iSum & 0xFF);
        }

        /// <summary>CRC-16/CCITT (polynomial 0x1021, start 0xFFFF) over aData[iStart..iEnd).</summary>
        public static ushort CalculateCRC16CCITT1021(byte[] aData, int iStart, int iEnd)
        {
            ushort uiCrc = 0xFFFF;
            for (int i = iStart; i < iEnd; i++)
            {
                uiCrc ^= (ushort)(aData[i] << 8);
                for (int b = 0; b < 8; b++)
                {
                    uiCrc = (ushort)(((uiCrc & 0x8000) != 0) ? ((uiCrc << 1) ^ 0x1021) : (uiCrc << 1));
                }
            }
            return uiCrc;
        }

        public static ushort CalculateCRC16CCITT1021(byte[] aData)
        {
            return CalculateCRC16CCITT1021(aData, 0, aData.Length);
        }

        /// <summary>CRC over the first iLength bytes (the form CommHigh (001) calls for the EEPROM image).</summary>
        public static ushort CalculateCRC16CCITT1021(byte[] aData, int iLength)
        {
            return CalculateCRC16CCITT1021(aData, 0, Math.Min(iLength, aData.Length));
        }

        /// <summary>CRC over the blocks one after the other.</summary>
        public static ushort CalculateCRC16CCITT1021(List<byte[]> lstData)
        {
            List<byte> lstAll = new List<byte>();
            foreach (byte[] aBlock in lstData)
            {
                lstAll.AddRange(aBlock);
            }
            byte[] aData = lstAll.ToArray();
            return CalculateCRC16CCITT1021(aData, 0, aData.Length);
        }

        #endregion
    }
}
